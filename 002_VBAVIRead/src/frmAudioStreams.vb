' Keeps a list of AudioStream objects gathered from audio and AVI files and shows them in
' lstStream, one row per stream in the same order. Files come from the Add dialog or a drag onto
' the form; readFile probes each file's first 512 bytes against a fixed sequence of format checks,
' appends the matching streams to streamList and keeps the open BinaryReader in readerList, since
' the streams read through it later. updList rebuilds the list box from streamList, so list rows
' and streamList indices stay aligned. Cancel closes every kept reader, and View opens a
' WAVControl window for the selected stream.
Option Strict Off
Option Explicit On 
Imports System.Windows.Forms
Imports System.IO
Imports Microsoft.Win32

Public Class frmAudioStreams

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        streamList = New ArrayList
        frmList = New ArrayList
        readerList = New ArrayList

    End Sub

    ''' <summary>
    ''' frmList holds the viewer windows opened by View; readerList holds the readers of files whose
    ''' streams were added.
    ''' </summary>
    Public streamList As ArrayList
    Public frmList As ArrayList
    Public readerList As ArrayList

    ''' <summary>
    ''' Set by DragEnter and consumed in DragLeave, where the dropped files are actually read.
    ''' </summary>
    Private blnDragDrop As Boolean
    Private dropSource As DragEventArgs

    Public Sub addStream(ByVal stm As AudioStream)
        streamList.Add(stm)
        updList()
    End Sub

    Private Sub btnRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemove.Click
        If lstStream.SelectedIndex <> -1 Then
            ' Only the stream entry is removed; its reader stays in readerList.
            streamList.RemoveAt(lstStream.SelectedIndex)
            updList()
        End If
    End Sub

    Private Sub frmAudioStreams_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        updList()
    End Sub

    Private Sub updList()
        lstStream.Items.Clear()
        Dim i As Integer
        For i = 0 To streamList.Count - 1
            With CType(streamList(i), AudioStream)
                ' Comparing a String to Nothing with = is also true for an empty string, so such
                ' streams show only the format name.
                If .getName = Nothing Then
                    lstStream.Items.Add(WAVEFORMATEX.getFormatString(.getFormat.wFormatTag))
                Else
                    lstStream.Items.Add(.getName & " - " & WAVEFORMATEX.getFormatString(.getFormat.wFormatTag))
                End If
            End With
        Next
    End Sub

    Private Sub btnView_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnView.Click
        If lstStream.SelectedIndex = -1 Then Exit Sub
        Dim aFRMCTL As New WAVControl("Stream " & lstStream.SelectedIndex.ToString, CType(streamList(lstStream.SelectedIndex), AudioStream))
        aFRMCTL.Show()
        ' The new window becomes a child of the same MDI parent as this form.
        aFRMCTL.MdiParent = Me.ParentForm
        frmList.Add(aFRMCTL)
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Removing index 0 until empty closes each kept reader once and leaves the list empty.
        Do While readerList.Count > 0
            CType(readerList(0), BinaryReader).Close()
            readerList.RemoveAt(0)
        Loop
    End Sub

    Private Sub readFile(ByVal fname As String)
        Dim header(511) As Byte
        Dim reader As BinaryReader = Nothing
        Try
            ' The StreamReader only supplies its underlying file stream; all reads go through the
            ' BinaryReader.
            reader = New BinaryReader((New StreamReader(fname)).BaseStream)
            ' A file shorter than 512 bytes leaves the rest of header as zeros.
            reader.Read(header, 0, header.Length)
            ' The parsers start from position 0, so the probe read is undone.
            reader.BaseStream.Seek(0, SeekOrigin.Begin)
            ' Probes run in this order and the first that accepts the header wins, so a header
            ' several formats accept is treated as the earliest one.
            If MP3File.isThisSupported(header, 0) Then
                '=======================Add a new MP3 File========================
                streamList.Add(New MP3File(New FileData(reader, 0, reader.BaseStream.Length), percent).getAudioStream(0))
                percent.close()
                ' The reader stays open because the FileData window reads through it later;
                ' single-stream formats contribute only stream 0.
                readerList.Add(reader)
            ElseIf WAVFile.isThisSupported(header, 0) Then
                '=======================Add a new WAV File========================
                streamList.Add(New WAVFile(reader, percent).getAudioStream(0))
                percent.close()
                readerList.Add(reader)
            ElseIf AC3File.isThisSupported(header, 0) Then
                '=======================Add a new AC3 File========================
                streamList.Add(New AC3File(New FileData(reader, 0, reader.BaseStream.Length), percent).getAudioStream(0))
                percent.close()
                readerList.Add(reader)
            ElseIf MP2File.isThisSupported(header, 0) Then
                '=======================Add a new MP2 File========================
                streamList.Add(New MP2File(New FileData(reader, 0, reader.BaseStream.Length), percent).getAudioStream(0))
                percent.close()
                readerList.Add(reader)
            ElseIf DTSFile.isThisSupported(header, 0) Then
                '=======================Add a new DTS File========================
                streamList.Add(New DTSFile(New FileData(reader, 0, reader.BaseStream.Length), percent).getAudioStream(0))
                percent.close()
                readerList.Add(reader)
            ElseIf ADXFile.isThisSupported(header, 0) Then
                '=======================Add a new ADX File========================
                streamList.Add(New ADXFile(New FileData(reader, 0, reader.BaseStream.Length), percent).getAudioStream(0))
                percent.close()
                readerList.Add(reader)
            ElseIf PSSAFile.isThisSupported(header, 0) Then
                '=======================Add a new PSSA File========================
                streamList.Add(New PSSAFile(New FileData(reader, 0, reader.BaseStream.Length), percent).getAudioStream(0))
                percent.close()
                readerList.Add(reader)
            ElseIf AVIFileNew.isThisSupported(header, 0) Then
                '=======================Add a new AVI File========================
                Dim aviFile As New AVIFileNew(reader, percent)
                percent.close()
                Dim i As Integer
                ' An AVI contributes all its audio streams, or none if the count is 0.
                For i = 0 To aviFile.getAudioStreamCount - 1
                    streamList.Add(aviFile.getAudioStream(i))
                Next
                readerList.Add(reader)
            Else
                '==================Unidentified File, close it=================
                reader.Close()
            End If
        Catch e As Exception
            ' Any exception while probing or parsing closes the progress view and the file. The
            ' file is skipped without a message.
            percent.close()
            If reader IsNot Nothing Then reader.Close()
        End Try
    End Sub

    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        Dim aDiag As New MyFileDialog(False)
        aDiag.Multiselect = True
        aDiag.CheckFileExists = True
        aDiag.addFilter("AVI File", "*.AVI")
        aDiag.addFilter("WAV File", "*.WAV")
        aDiag.addFilter("AC3 File", "*.AC3")
        aDiag.addFilter("MP2 File", "*.MP2")
        aDiag.addFilter("MP3 File", "*.MP3")
        aDiag.addFilter("DTS File", "*.DTS")
        aDiag.addFilter("CRI ADX File", "*.ADX")
        '=============Set The Defaulf Diag Directory to the previous one============
        Dim key As RegistryKey = MyRegistry.getProgramKey("AVIRead")
        ' The last chosen file name presets the dialog; any failure reading it is ignored.
        If Not (key Is Nothing) Then
            Try
                Dim pth As Object = key.GetValue("AudioPath")
                If Not (pth Is Nothing) Then
                    aDiag.FileName = pth.ToString
                End If
            Catch ex As Exception
            End Try
        End If

        If aDiag.showDialog(Me) = Windows.Forms.DialogResult.OK Then
            Try
                ' If key is Nothing this call throws and the empty Catch swallows it, so the path
                ' is simply not remembered.
                key.SetValue("AudioPath", aDiag.FileName)
            Catch ex As Exception
            End Try
            ' The form is disabled while files are parsed, and the list box is rebuilt once after
            ' all of them.
            Me.Enabled = False
            Dim fname As String
            For Each fname In aDiag.filenames
                readFile(fname)
            Next
            Me.Enabled = True
            updList()
        End If
    End Sub

    Private Sub frmAudioStream_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles MyBase.DragEnter
        ' Only drags offering a FileName format are remembered; others leave blnDragDrop
        ' unchanged.
        If Not e.Data.GetDataPresent("FileName") Then
        Else
            blnDragDrop = True
            dropSource = e
        End If
    End Sub

    ''' <summary>
    ''' Files are read only when the drag ends with the cursor inside the form's rectangle after a
    ''' matching DragEnter; any other DragLeave just resets the flag.
    ''' </summary>
    Private Sub frmAudioStream_DragLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.DragLeave
        ' Test to see whether the mouse is actually within the Form
        If (mouseInForm() And blnDragDrop) Then

            Dim obj As Object ' temp object to get the data from the DragEventArgs
            obj = dropSource.Data.GetData("FileNameW") 'get the "FileNameW" file list (for unicode file names)
            Dim strFileNameList() As String = CType(obj, String()) ' Convert the object to a string array

            Dim strFileName As String
            For Each strFileName In strFileNameList
                ' For each filename in the list, read the file
                readFile(strFileName)
            Next
        End If
        blnDragDrop = False
    End Sub

    Private Function mouseInForm() As Boolean
        ' Compares the screen cursor position with the form's bounds; the left and top edges count
        ' as inside, the right and bottom edges do not.
        mouseInForm = ((Me.Left <= MousePosition.X) And (Me.Left + Me.Width > MousePosition.X) And (Me.Top <= MousePosition.Y) And (Me.Top + Me.Height > MousePosition.Y))
    End Function
End Class
