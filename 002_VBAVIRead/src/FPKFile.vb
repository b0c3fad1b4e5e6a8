''' <summary>
''' Accepts only names ending in .FPK in any letter case, and registers the *.fpk filter with the
''' file browser. The first 32-bit value is the entry count and must be positive. It is followed by
''' 32-byte records, each holding a data offset, a size and a name of up to 24 bytes. A data offset
''' must not fall inside the record table or before the previous item's end, so with 3 entries the
''' first offset must be at least 100. A negative size, or any exception during parsing, returns
''' Nothing.
''' </summary>
Class FPKFile
    Implements IFileHandler

    Public Sub addFilter(ByVal mfd As IFileBrowser) Implements IFileHandler.addFilter
        mfd.addFilter("FPK file", "*.fpk")
    End Sub

    Public Function handleData(ByVal name As String, ByVal data As IStreamData, ByVal percent As IProgressionViewer) As IFile Implements IFileHandler.handleData
        If Not name.ToUpper().EndsWith(".FPK") Then
            Return Nothing
        End If
        Dim buff(31) As Byte, fileentry As Integer
        data.getRealData(buff, 0, 0, 4)
        fileentry = DataConverter.readInt32(buff, 0)
        If fileentry <= 0 Then
            Return Nothing
        End If

        Dim f As New PackageFile(name)

        Dim i As Integer = fileentry
        Dim lastoc As Integer = 4
        Dim cnt As Integer = fileentry * 32 + 4
        Try
            While i > 0
                i -= 1
                lastoc += data.getRealData(buff, 0, lastoc, 32)
                If Not (DataConverter.readInt32(buff, 0) >= cnt) Then
                    Return Nothing
                End If
                If Not (DataConverter.readInt32(buff, 4) >= 0) Then
                    Return Nothing
                End If
                Dim item As New PackageItem()
                item.name = DataConverter.byte2String(buff, 8, 24)
                item.itemData = data.getPartialData(DataConverter.readInt32(buff, 0), DataConverter.readInt32(buff, 4))
                f.add(item)
                cnt = DataConverter.readInt32(buff, 0) + DataConverter.readInt32(buff, 4)
            End While
            Return f
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

End Class
