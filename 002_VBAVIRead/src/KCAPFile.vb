''' <summary>
''' Accepts data whose first Int32 equals a fixed signature value and whose second Int32 is the
''' entry count. It then reads 36-byte entries from byte 8 into a PackageFile. Each entry holds a
''' 24-byte name from byte 4, an offset at byte 28 and a length at byte 32.
''' </summary>
Friend Class KCAPFile
    Implements IFileHandler

#Region "IFileHandler Members"

    Public Sub addFilter(ByVal mfd As IFileBrowser) Implements IFileHandler.addFilter
    End Sub

    Public Function handleData(ByVal name As String, ByVal data As IStreamData, ByVal percent As IProgressionViewer) As IFile Implements IFileHandler.handleData
        Dim bg(35) As Byte
        data.getRealData(bg, 0, 0, 8)
        Dim offset As Long = 8
        If DataConverter.readInt32(bg, 0) <> &H5041434B Then
            Return Nothing
        End If
        Dim count As Integer = DataConverter.readInt32(bg, 4)
        Dim pkf As New PackageFile(name)
        Dim minOff As Long = 0
        ' A count of zero or less skips the loop and returns an empty package.
        While count > 0
            count -= 1
            data.getRealData(bg, 0, offset, 36)
            offset += 36
            ' Entries must be stored in offset order without overlap: after an entry at offset 100
            ' with length 50, the next may not start before 150.
            If DataConverter.readInt32(bg, 28) < minOff Then
                'File location error
                Return Nothing
            End If
            If DataConverter.readInt32(bg, 32) < 0 Then
                'length error
                Return Nothing
            End If
            minOff = DataConverter.readInt32(bg, 28) + DataConverter.readInt32(bg, 32)
            Dim pi As New PackageItem
            pi.name = DataConverter.byte2String(bg, 4, 24)
            pi.itemData = data.getPartialData(DataConverter.readInt32(bg, 28), DataConverter.readInt32(bg, 32))
            pkf.add(pi)
        End While
        Return pkf
    End Function

#End Region
End Class
