''' <summary>
''' Supplies writable registry keys under the current user for keeping program settings.
''' getProgramKey returns the shared base key for a null or empty name, or else a per-program subkey
''' of it, creating it when missing. Failures come back as Nothing rather than as exceptions.
''' </summary>
Public Class MyRegistry
    ''' <summary>
    ''' Opens HKCU\Software\dallalix for writing and creates it if missing. Returns Nothing on any
    ''' failure.
    ''' </summary>
    Public Shared Function getBaseKey() As Microsoft.Win32.RegistryKey
        Try
            Dim item As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser
            item = item.OpenSubKey("Software", True)
            ' Without a writable Software key, no base key can be opened or made.
            If item Is Nothing Then getBaseKey = Nothing : Exit Function
            Dim softwareKey As Microsoft.Win32.RegistryKey = item
            item = item.OpenSubKey("dallalix", True)
            If item Is Nothing Then
                item = softwareKey.CreateSubKey("dallalix")
            End If
            getBaseKey = item
        Catch ex As Exception
            getBaseKey = Nothing
        End Try
    End Function

    Public Shared Function getProgramKey(ByVal progName As String) As Microsoft.Win32.RegistryKey
        ' A null or empty name selects the base key itself.
        If progName Is Nothing Then
            getProgramKey = getBaseKey()
        ElseIf progName = "" Then
            getProgramKey = getBaseKey()

        Else
            Dim base As Microsoft.Win32.RegistryKey = getBaseKey()
            Dim item As Microsoft.Win32.RegistryKey
            Try
                ' If no base key was obtained, this call throws and the Catch returns Nothing. An
                ' existing subkey is reused; otherwise it is created.
                item = base.OpenSubKey(progName, True)
                If item Is Nothing Then
                    item = base.CreateSubKey(progName)
                End If
                getProgramKey = item

            Catch ex As Exception
                getProgramKey = Nothing
            End Try
        End If
    End Function
End Class
