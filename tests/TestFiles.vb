Imports System.Windows.Forms
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Test helpers: input files written to a temporary folder, the main window made as AVIRead.main
''' makes it, and modal dialogs answered while a job runs.
''' </summary>
Public Module TestFiles
    Private dir As String
    Private mainWindow As BaseForm

    Public Function write(ByVal name As String, ByVal bytes() As Byte) As String
        If dir Is Nothing Then
            dir = Path.Combine(Path.GetTempPath(), "avirtests" & Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(dir)
        End If
        Dim f As String = Path.Combine(dir, name)
        File.WriteAllBytes(f, bytes)
        Return f
    End Function

    ''' <summary>The whole file as the program opens it (BaseForm.testFile).</summary>
    Public Function open(ByVal f As String) As FileData
        Dim reader As New BinaryReader(New FileStream(f, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
        Return New FileData(reader, 0, reader.BaseStream.Length)
    End Function

    Public Function window() As BaseForm
        If mainWindow Is Nothing OrElse mainWindow.IsDisposed Then
            mainWindow = New BaseForm()
            AVIRead.percent = mainWindow
            mainWindow.Show()
        End If
        Return mainWindow
    End Function

    ''' <summary>
    ''' Runs the action; each modal dialog it opens is answered with the given result (Cancel by
    ''' default) and its title and text are returned.
    ''' </summary>
    Public Function answerDialogs(ByVal action As Action, Optional ByVal answer As DialogResult = DialogResult.Cancel) As List(Of String)
        Dim seen As New List(Of String)
        Dim t As New Timer()
        t.Interval = 100
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms
                                   If f.Modal Then
                                       Dim text As String = f.Text
                                       For Each c As Control In f.Controls
                                           text &= " " & c.Text
                                       Next
                                       Dim fld = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                       If fld IsNot Nothing Then text &= " " & CStr(fld.GetValue(f))
                                       seen.Add(text)
                                       f.DialogResult = answer
                                       Exit For
                                   End If
                               Next
                           End Sub
        t.Start()
        Try
            action()
        Finally
            t.Stop()
            t.Dispose()
        End Try
        Return seen
    End Function
End Module
