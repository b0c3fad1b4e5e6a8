''' <summary>
''' Interface for any package file containing multiple files.
''' </summary>
Public Interface IPackageFile
    ''' <summary>
    ''' Get the information of a file in the package file give the index 
    ''' to match array index.
    ''' </summary>
    Function item(ByVal index As Integer) As PackageItem
    ''' <summary>
    ''' Retrieve how many file this package file contains
    ''' </summary>
    ''' <returns>The number of file in the package file</returns>
    Function itemCount() As Integer
End Interface
