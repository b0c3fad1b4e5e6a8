''' <summary>
''' A specialized copy of RIFFFile for the 'data' chunk. It
''' only contains 1 other class property that behaves different from the
''' main class.
''' </summary>
''' <remarks>
''' The 'data' chunk contains the raw wavedata. If the file is a '.wav' file then
''' it will only contain one chunk of data. However if it is contained in a
''' 'RIFF' file it should be split into smaller chunks for database-reasons.
''' 
''' To keep the chunks from getting addressed at the same time we don't want to
''' load the chunks for every open 'RIFFdata' object. So when reading the file
''' we read all the 'data' chunks, put the at the Array structure <c>dataList</c>.
''' When setting them we will only save them to the <c>System.IO.BinaryWriter</c>
''' </remarks>
Public Class RIFFdata
    Implements IRIFFFormat

#Region "Class Members"
    Public dataList As ArrayList
    Private filterList As ArrayList
#End Region


#Region "Constructors"
    Public Sub New(ByVal dataList As ArrayList, ByVal filterlist As ArrayList)

        Me.dataList = dataList
        Me.filterList = filterlist
    End Sub
    Public Sub New(ByVal percent As IProgressionViewer, ByVal reader As System.IO.BinaryReader, ByVal length As Long)
        filterList = New ArrayList
        dataList = New ArrayList
        dataList.Add(New FileData(reader, reader.BaseStream.Position, length))
        reader.BaseStream.Seek(length + (length And 1), IO.SeekOrigin.Current)
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Save this chunk to the stream <c>writer</c>
    ''' </summary>
    ''' <param name="percent">how far have we saved the data....</param>
    ''' <param name="reader">the source </param>
    ''' <param name="writer">What we write to...</param>
    ''' <remarks>
    ''' Shortsighted code for now. The output of the data IS different than the input. We calculate
    ''' this in the call to getSize and rely on that the source before finishing is appropriately set.
    ''' </remarks>
    Public Sub saveChunk(ByVal percent As IProgressionViewer, ByVal reader As System.IO.BinaryReader, ByVal writer As System.IO.BinaryWriter) Implements IRIFFFormat.saveChunk
        Dim buffer(7) As Byte
        Dim j As Integer
        If filterList.Count = 0 Then
            DataConverter.string2Byte(getRIFFType, buffer, 0)
            DataConverter.writeUInt32(buffer, 4, getSize() - 8)
            writer.Write(buffer, 0, 8)
            j = 0
            While j < dataList.Count
                CType(dataList.Item(j), IStreamData).saveToFile(writer)
                percent.changePercentage(writer.BaseStream.Position)
                j += 1
            End While
            If (getSize() And 1) = 1 Then
                buffer(0) = 0
                writer.Write(buffer, 0, 1)
            End If

        Else
            DataConverter.string2Byte(getRIFFType, buffer, 0)
            DataConverter.writeUInt32(buffer, 4, getSize() - 8)
            writer.Write(buffer, 0, 8)
            Dim theData() As Byte
            Dim count As Integer = CType(filterList.Item(0), IAudioFilter).getSourceFormat.nAvgBytesPerSec
            j = 0
            Dim i As Integer
            While j < filterList.Count
                CType(filterList.Item(j), IAudioFilter).start()
                j += 1
            End While

            j = 0
            While j < dataList.Count
                i = 0
                While i < CType(dataList.Item(j), IStreamData).getSize()
                    If CType(dataList.Item(j), IStreamData).getSize() - i >= count Then
                        theData = CType(dataList.Item(j), IStreamData).getRealData(i, count)
                        i += count
                    Else
                        theData = CType(dataList.Item(j), IStreamData).getRealData(i, CType(dataList.Item(j), IStreamData).getSize - i)
                        i += CType(dataList.Item(j), IStreamData).getSize - i
                    End If
                    For k As Integer = 0 To filterList.Count - 1
                        theData = CType(filterList.Item(k), IAudioFilter).filterData(theData)
                    Next k
                    writer.Write(theData, 0, theData.Length)
                    percent.changePercentage(writer.BaseStream.Position)
                End While
                j += 1
            End While
            If (getSize() And 1) = 1 Then
                buffer(0) = 0
                writer.Write(buffer, 0, 1)
            End If
        End If

    End Sub
    Public Function getRIFFType() As String Implements IRIFFFormat.getRIFFType
        Return "data"
    End Function

    Public Function getSize() As Long Implements IRIFFFormat.getSize
        Dim len As Long = 0
        Dim j As Integer = 0
        If filterList.Count = 0 Then

            While j < dataList.Count
                len += CType(dataList.Item(j), IStreamData).getSize
                j += 1
            End While
        Else
            len = CType(filterList.Item(filterList.Count - 1), IAudioFilter).getSize()
        End If

        Return len + 8
    End Function

    Public Function isAudioFrame() As Boolean Implements IRIFFFormat.isAudioFrame
        Return False
    End Function

    Public Function isList() As Boolean Implements IRIFFFormat.isList
        Return False
    End Function

    Public Function isVideoFrame() As Boolean Implements IRIFFFormat.isVideoFrame
        Return False
    End Function

    Public Overrides Function toString() As String
        Return "Wave Data" + vbCrLf + "Length = " + (getSize() - 8).ToString
    End Function

#End Region
#Region "Class Functions and subs"

    Public Shared Function isThisChunk(ByVal buffer() As Byte, ByVal offset As Integer) As Boolean
        Return DataConverter.byte2String(buffer, offset, 4) = "data"
    End Function

    Public Sub close() Implements IRIFFFormat.close
        GC.SuppressFinalize(Me)
    End Sub

#End Region
End Class
