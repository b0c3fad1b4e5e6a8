''' <summary>
''' Wraps a native colour-conversion library. The constructor loads it and runs its initializer,
''' each conversion method looks up a named export and passes source, destination, width and height
''' through DLL.Invoke, and close or finalization runs the teardown and unloads the library. hModule
''' is the only state: while it is 0, because loading failed or the object was closed, every method
''' returns without doing anything and without raising an error.
''' </summary>
Public Class ColorSpace
    Private hModule As Integer

    Public Sub New()
        hModule = DLL.LoadLibrary("ColSpace.dll")
        If hModule <> 0 Then
            ' The second Invoke argument is 0 here and 4 or 5 in the conversion calls, matching
            ' how many of the five parameter slots carry values; unused slots get Nothing,
            ' IntPtr.Zero or 0.
            DLL.Invoke(DLL.GetProcAddress(hModule, "initColorSpace"), 0, 0, Nothing, IntPtr.Zero, 0, 0, 0)
        End If
    End Sub

    Public Sub close()
        If hModule <> 0 Then
            DLL.Invoke(DLL.GetProcAddress(hModule, "destroyColorSpace"), 0, 0, Nothing, IntPtr.Zero, 0, 0, 0)
            DLL.FreeLibrary(hModule)
            ' Zeroing the handle makes a later close or the finalizer skip the teardown, so the
            ' library is released only once.
            hModule = 0
        End If
    End Sub

    Protected Overrides Sub Finalize()
        If hModule <> 0 Then
            DLL.Invoke(DLL.GetProcAddress(hModule, "destroyColorSpace"), 0, 0, Nothing, IntPtr.Zero, 0, 0, 0)
            DLL.FreeLibrary(hModule)
            hModule = 0
        End If
        MyBase.Finalize()
    End Sub

    Public Sub yuy2mypix(ByVal src() As Byte, ByVal dest() As Byte, ByVal width As Integer, ByVal height As Integer)
        If hModule <> 0 Then
            ' The export address is looked up by name on every call, and whether byte arrays or
            ' pointers are passed decides which DLL.Invoke overload is used.
            DLL.Invoke(DLL.GetProcAddress(hModule, "yuy2mypix"), 4, 0, src, dest, width, height, 0)
        End If
    End Sub

    Public Sub rgbmypix(ByVal src() As Byte, ByVal dest() As Byte, ByVal width As Integer, ByVal height As Integer)
        If hModule <> 0 Then
            DLL.Invoke(DLL.GetProcAddress(hModule, "rgbmypix"), 4, 0, src, dest, width, height, 0)
        End If
    End Sub

    Public Sub bmpmypix(ByVal src As System.IntPtr, ByVal dest() As Byte, ByVal width As Integer, ByVal height As Integer, ByVal bitdepth As Integer)
        If hModule <> 0 Then
            ' This is the only call that fills all five slots: bitdepth goes in the last one, and
            ' the source is a pointer rather than a byte array.
            DLL.Invoke(DLL.GetProcAddress(hModule, "bmpmypix"), 5, 0, src, dest, width, height, bitdepth)
        End If
    End Sub

    Public Sub yv12mypix(ByVal src() As Byte, ByVal dest() As Byte, ByVal width As Integer, ByVal height As Integer)
        If hModule <> 0 Then
            DLL.Invoke(DLL.GetProcAddress(hModule, "yv12mypix"), 4, 0, src, dest, width, height, 0)
        End If
    End Sub

    Public Sub yv12bmp(ByVal src() As Byte, ByVal dest As System.IntPtr, ByVal width As Integer, ByVal height As Integer)
        If hModule <> 0 Then
            DLL.Invoke(DLL.GetProcAddress(hModule, "yv12bmp"), 4, 0, src, dest, width, height, 0)
        End If
    End Sub

    Public Sub yv12rgb(ByVal src() As Byte, ByVal dest As System.IntPtr, ByVal width As Integer, ByVal height As Integer)
        If hModule <> 0 Then
            DLL.Invoke(DLL.GetProcAddress(hModule, "yv12rgb"), 4, 0, src, dest, width, height, 0)
        End If
    End Sub

    Public Sub mypix2rgb(ByVal src() As Byte, ByVal dest As System.IntPtr, ByVal width As Integer, ByVal height As Integer)
        If hModule <> 0 Then
            DLL.Invoke(DLL.GetProcAddress(hModule, "mypix2rgb"), 4, 0, src, dest, width, height, 0)
        End If
    End Sub

    Public Sub mypix2bmp(ByVal src() As Byte, ByVal dest As System.IntPtr, ByVal width As Integer, ByVal height As Integer)
        If hModule <> 0 Then
            DLL.Invoke(DLL.GetProcAddress(hModule, "mypix2bmp"), 4, 0, src, dest, width, height, 0)
        End If
    End Sub

End Class
