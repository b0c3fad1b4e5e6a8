''' <summary>
''' Parses a packed archive from stream data in one pass in the constructor: a 32-byte header, then
''' one 16-byte entry per item, then a name table, then item bodies whose offsets count from the end
''' of that table. Each entry becomes a PackageItem holding a name and the stream data from
''' getPartialData for its range. item and itemCount only read the resulting list afterwards.
''' isThisSupported lets a caller test the two magic words on a raw buffer before building the
''' object.
''' </summary>
Public Class HABFile
    Implements IPackageFile

    Private dataList As System.Collections.ArrayList
    Private fileSize As Long
    Private dataSize As Long

    Public Sub New(ByVal data As IStreamData, ByVal percent As IProgressionViewer)
        MyBase.New()

        parsePackData(data, percent)
    End Sub

    Private Sub parsePackData(ByVal data As IStreamData, ByVal percent As IProgressionViewer)
        Dim dataList As New System.Collections.ArrayList
        Dim totalSize As Long = data.getSize
        If totalSize < 32 Then
            Throw New Exception("Error in file format")
        End If
        Dim buff() As Byte = data.getRealData(0, 32)
        Me.fileSize = DataConverter.readUInt32(buff, 8)

        Dim fileCount As Integer = DataConverter.readInt16(buff, 20)
        Dim nameSize As Integer = DataConverter.readInt32(buff, 24)
        Me.dataSize = DataConverter.readUInt32(buff, 28)

        ' The sum is done in Long so a large nameSize cannot overflow; for example 2 items and a
        ' 40-byte name table need 32 + 32 + 40 = 104 bytes to be present.
        If fileCount < 0 Or nameSize < 0 OrElse _
           CLng(fileCount) * 16 + 32 + CLng(nameSize) > totalSize Then
            Throw New Exception("Error in file format")
        End If

        ' Base for every item body: in the example above, offsets stored in entries are added to
        ' 104.
        Dim offset As Integer = fileCount * 16 + 32 + nameSize
        Dim nameBuff() As Byte = data.getRealData(fileCount * 16 + 32, nameSize)
        Dim i As Integer
        For i = 0 To fileCount - 1
            'Reading one header data
            buff = data.getRealData(32 + i * 16, 16)
            Dim item As New PackageItem()
            Dim nameOffset As Integer = DataConverter.readInt32(buff, 0)
            ' The name offset must point inside the name table, or the name read below would go
            ' past it.
            If nameOffset < 0 Or nameOffset >= nameSize Then
                Throw New Exception("Error in file format")
            End If
            ' The stored start is relative to the end of the name table, so the body must end
            ' within the total stream size.
            Dim itemStart As Long = DataConverter.readUInt32(buff, 4) + offset
            Dim itemLength As Long = DataConverter.readUInt32(buff, 8)
            If itemStart < 0 Or itemLength < 0 OrElse itemStart + itemLength > totalSize Then
                Throw New Exception("Error in file format")
            End If
            ' Names are read from at most 13 bytes, and fewer when the offset is near the end of
            ' the table.
            item.name = DataConverter.byte2String(nameBuff, nameOffset, Math.Min(13, nameSize - nameOffset))
            item.itemData = data.getPartialData(DataConverter.readUInt32(buff, 4) + offset, DataConverter.readUInt32(buff, 8))
            dataList.Add(item)
        Next i

        'Assign data for the class
        Me.dataList = dataList

    End Sub

    Public Function item(ByVal index As Integer) As PackageItem Implements IPackageFile.item
        If (Me.dataList Is Nothing) Then Return Nothing

        ' An out-of-range index gives Nothing instead of raising an error.
        If (index < 0 Or index >= Me.dataList.Count) Then
            Return Nothing
        Else
            Return CType(Me.dataList(index), PackageItem)
        End If
    End Function

    Public Function itemCount() As Integer Implements IPackageFile.itemCount
        If Me.dataList Is Nothing Then Return 0

        Return Me.dataList.Count
    End Function

    Public Shared Function isThisSupported(ByVal buffer() As Byte, ByVal offset As Integer) As Boolean
        ' Both 32-bit words must match, and both reads always run because And does not
        ' short-circuit, so at least eight bytes from offset are needed.
        Return (DataConverter.readInt32(buffer, offset) = &H30424148 And _
                DataConverter.readInt32(buffer, offset + 4) = &H20001)
    End Function

End Class
