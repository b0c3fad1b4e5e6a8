''' <summary>
''' Indexed collection of package items, read through itemCount and item.
''' </summary>
Public Interface IPackageFile
    Function item(ByVal index As Integer) As PackageItem
    Function itemCount() As Integer
End Interface
