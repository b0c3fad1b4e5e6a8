''' <summary>
''' Declares the Win32 calls that load a library, resolve an export by name and unload it, plus a
''' native Invoke entry point that calls a function address with up to five arguments.
''' </summary>
Public Class DLL
    Public Declare Auto Function LoadLibrary Lib "Kernel32" (ByVal fileName As String) As Integer
    Public Declare Function FreeLibrary Lib "Kernel32" (ByVal hModule As Integer) As Integer
    Public Declare Function GetProcAddress Lib "Kernel32" (ByVal hModule As Integer, ByVal procName As String) As IntPtr
    ''' <summary>
    ''' The three Invoke overloads differ only in whether the first two arguments are byte arrays or
    ''' pointers, so the argument types at each call site pick the declaration.
    ''' </summary>
    Public Declare Function Invoke Lib "Invoke" (ByVal procAddr As IntPtr, ByVal nParam As Integer, ByVal retVal As Integer, ByVal para1() As Byte, ByVal para2() As Byte, ByVal para3 As Integer, ByVal para4 As Integer, ByVal para5 As Integer) As IntPtr
    Public Declare Function Invoke Lib "Invoke" (ByVal procAddr As IntPtr, ByVal nParam As Integer, ByVal retVal As Integer, ByVal para1() As Byte, ByVal para2 As IntPtr, ByVal para3 As Integer, ByVal para4 As Integer, ByVal para5 As Integer) As IntPtr
    Public Declare Function Invoke Lib "Invoke" (ByVal procAddr As IntPtr, ByVal nParam As Integer, ByVal retVal As Integer, ByVal para1 As IntPtr, ByVal para2() As Byte, ByVal para3 As Integer, ByVal para4 As Integer, ByVal para5 As Integer) As IntPtr

End Class
