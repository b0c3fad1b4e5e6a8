''' <summary>
''' Wraps the Windows Forms open and save dialogs. Filters added through addFilter are joined into
''' one filter string. On each showDialog, the option fields are copied onto a fresh dialog, and the
''' chosen names are copied back afterwards. When a registry value name is given, the folder of the
''' last accepted file becomes the starting directory, and each new accepted choice is stored back.
''' </summary>
Public Class MyFileDialog
    Implements IFileBrowser
    Private isSave As Boolean
    Private initDir As String
    ''' <summary>
    ''' Holds one fileFilter per distinct extension, in the order they were added.
    ''' </summary>
    Private filterList As ArrayList
    'Fields
    Public CheckPathExists, CheckFileExists, OverwritePrompt, CreatePrompt As Boolean
    Public FileName As String
    Public filenames() As String
    Public Multiselect As Boolean
    Public othName As String
    ' The registry place (program key, value name) that keeps the last path; Nothing for none.
    Private regProgram, regValue As String
    ''' <summary>
    ''' Save mode allows new files and asks before overwriting; open mode requires an existing file.
    ''' </summary>
    Public Sub New(ByVal saveDialog As Boolean)
        isSave = saveDialog
        initDir = "."
        filterList = New ArrayList()
        Multiselect = False

        If saveDialog Then
            CheckPathExists = True
            CheckFileExists = False
            OverwritePrompt = True
            CreatePrompt = False
        Else
            CheckPathExists = True
            CheckFileExists = True
            OverwritePrompt = False
            CreatePrompt = False
        End If
    End Sub
    Public Sub New(ByVal saveDialog As Boolean, ByVal company As String, ByVal program As String, ByVal key As String)
        Me.New(saveDialog)
        regProgram = program
        regValue = key
    End Sub
    ''' <summary>
    ''' A repeated extension is ignored, so the first name given for it is kept.
    ''' </summary>
    Public Sub addFilter(ByVal name As String, ByVal extension As String) Implements IFileBrowser.addFilter
        If filterList.Count > 0 Then
            Dim i As Integer
            For i = 0 To filterList.Count - 1
                If DirectCast(filterList.Item(i), fileFilter).exten.Equals(extension) Then
                    Exit Sub
                End If
            Next
        End If
        filterList.Add(New fileFilter(name, extension))
    End Sub
    Public Property InitialDirectory() As String
        Get
            Return initDir
        End Get
        Set(ByVal value As String)
            ' Nothing or an empty path keeps the previous directory, which starts as the current
            ' one.
            If value IsNot Nothing Then
                If value.Length > 0 Then
                    initDir = value
                End If
            End If
        End Set
    End Property
    Public Function showDialog(ByVal owner As Form) As DialogResult
        Dim filter As String = ""
        Dim i As Integer
        If filterList.Count > 0 Then
            Dim temp As fileFilter
            For i = 0 To filterList.Count - 1
                temp = CType(filterList.Item(i), fileFilter)
                ' Each pass appends a "name (ext)|ext|" pair and puts the extension in front. With
                ' *.avi then *.wav added, the string becomes "*.wav;*.avi;AVI (*.avi)|*.avi|WAV
                ' (*.wav)|*.wav|", so the last ";" divides the joined pattern from the pairs.
                filter = filter + temp.name + " (" + temp.exten + ")|" + temp.exten + "|"
                filter = temp.exten + ";" + filter
            Next
            ' Save dialogs keep only the pairs. Open dialogs also get a leading "Supported
            ' formats" entry with the joined pattern. The trailing "|" lets "All Files" be
            ' appended, and with no filters that is the only entry.
            If isSave Then
                filter = filter.Substring(filter.LastIndexOf(";") + 1)
            Else
                filter = "Supported formats|" + filter.Substring(0, filter.LastIndexOf(";")) + "|" + filter.Substring(filter.LastIndexOf(";") + 1)
            End If
        End If
        filter = filter + "All Files (*.*)|*.*"
        If regValue IsNot Nothing Then
            Try
                ' The stored value is a full file name, so its folder is taken. Any registry or
                ' path failure is swallowed and the current directory is kept.
                InitialDirectory = Path.GetDirectoryName(CStr(MyRegistry.getProgramKey(regProgram).GetValue(regValue, "")))
            Catch ex As Exception
            End Try
        End If
        If isSave Then
            Dim saveDlg As New SaveFileDialog()

            saveDlg.CheckFileExists = CheckFileExists
            saveDlg.CheckPathExists = CheckPathExists
            saveDlg.CreatePrompt = CreatePrompt
            saveDlg.InitialDirectory = initDir
            saveDlg.OverwritePrompt = OverwritePrompt
            saveDlg.FileName = FileName
            saveDlg.Filter = filter

            showDialog = saveDlg.ShowDialog(owner)
            FileName = saveDlg.FileName
            filenames = CType(saveDlg.FileNames.Clone(), String())
        Else
            Dim openDlg As New OpenFileDialog()

            openDlg.CheckFileExists = CheckFileExists
            openDlg.CheckPathExists = CheckPathExists
            openDlg.Multiselect = Multiselect
            openDlg.InitialDirectory = initDir
            openDlg.FileName = FileName
            openDlg.Filter = filter

            showDialog = openDlg.ShowDialog(owner)
            FileName = openDlg.FileName
            filenames = CType(openDlg.FileNames.Clone(), String())
        End If
        ' Only an OK result updates the stored file name.
        If regValue IsNot Nothing And showDialog = DialogResult.OK Then
            Try
                MyRegistry.getProgramKey(regProgram).SetValue(regValue, FileName)
            Catch ex As Exception
            End Try
        End If
    End Function
End Class
''' <summary>
''' One filter entry, made of a display name and a wildcard pattern; the parameterless form matches
''' all files.
''' </summary>
Class fileFilter
    Public name As String
    Public exten As String
    Public Sub New(ByVal nam As String, ByVal ext As String)
        name = nam
        exten = ext
    End Sub
    Public Sub New()
        name = ""
        exten = "*.*"
    End Sub
End Class
