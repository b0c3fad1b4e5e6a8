' Displays the fields of an M2VFile's video sequence header in text boxes and turns the coded
' aspect ratio, frame rate, bit rate and VBV buffer values into readable text. It also shows the
' intra and inter quantization matrices. It can write them to a 128-byte .matrix file, either as
' they are or scaled by a user formula, and can give them a name in the registry. Named matrices
' are stored as 128-byte values under the program key's "Matrix" subkey. findMatrix recovers a
' name by comparing those stored bytes with the current matrices.
Option Strict On
Public Class M2VHdr

	Public Sub New(ByVal obj As M2VFile)
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call

        thefile = obj
        ' thefile must be assigned before this call, because updateUI reads every field from it.
        updateUI()
    End Sub

    ''' <summary>
    ''' Set once in the constructor and only read afterwards; every handler takes its header and
    ''' matrix data from it.
    ''' </summary>
    Private thefile As M2VFile

    Private Sub updateUI()
        txtWidth.Text = thefile.width.ToString
        txtHeight.Text = thefile.height.ToString
        txtAR.Text = thefile.aspect_ratio.ToString
        txtFrameRate.Text = thefile.frame_rate.ToString
        txtBitRate.Text = thefile.bit_rate.ToString
        txtVBVBuffer.Text = thefile.vbv_buffer.ToString

        Select Case (thefile.aspect_ratio)
            Case 1
                txtARVal.Text = "1:1 (Square Pixel)"
            Case 2
                txtARVal.Text = "4:3"
            Case 3
                txtARVal.Text = "16:9"
            Case 4
                txtARVal.Text = "2.21:1"
            Case 0
                txtARVal.Text = "forbidden"
            Case Else
                txtARVal.Text = "Reserved"
        End Select

        ' The codes 1 to 8 follow the MPEG video frame_rate_code table, and 9 to 15 fall to
        ' "reserved".
        Select Case (thefile.frame_rate)
            Case 0
                txtFRVal.Text = "forbidden"
            Case 1
                txtFRVal.Text = "23.976fps"
            Case 2
                txtFRVal.Text = "24fps"
            Case 3
                txtFRVal.Text = "25fps"
            Case 4
                txtFRVal.Text = "29.97fps"
            Case 5
                txtFRVal.Text = "30fps"
            Case 6
                txtFRVal.Text = "50fps"
            Case 7
                txtFRVal.Text = "59.94fps"
            Case 8
                txtFRVal.Text = "60fps"
            Case Else
                txtFRVal.Text = "reserved"
        End Select
        ' bit_rate is counted in units of 400 bps, so a field value of 15000 shows as 6000000bps.
        txtBRVal.Text = CStr(thefile.bit_rate * 400) & "bps"
        ' vbv_buffer counts 2 kByte units, so 112 shows as 224kByte.
        txtVBVVal.Text = CStr(thefile.vbv_buffer * 2) & "kByte"

        Dim i, j As Integer
        Dim s As String
        txtIntraQuant.Text = ""
        For i = 0 To 7
            For j = 0 To 7
                ' Reading intraQ(j)(i) with j varying along a text row shows the transpose of the
                ' outer-index layout. Padding single digits to two characters keeps the columns
                ' aligned for values below 100.
                s = CStr(thefile.intraQ(j)(i))
                If s.Length = 1 Then s = "0" & s
                txtIntraQuant.Text = txtIntraQuant.Text & s & " "
            Next
            txtIntraQuant.Text = txtIntraQuant.Text & vbCrLf
        Next

        txtInterQuant.Text = ""
        For i = 0 To 7
            For j = 0 To 7
                s = CStr(thefile.interQ(j)(i))
                If s.Length = 1 Then s = "0" & s
                txtInterQuant.Text = txtInterQuant.Text & s & " "
            Next
            txtInterQuant.Text = txtInterQuant.Text & vbCrLf
        Next

        txtMatrixName.Text = findMatrix()
    End Sub

    ' Returns the name of the saved matrix from the Registry
    ' If not found a null string is returned (The checking is not robust, but 
    ' should be OK in most cases.)
    Private Function findMatrix() As String
        Try
            Dim gkey As Microsoft.Win32.RegistryKey
            gkey = MyRegistry.getProgramKey("AVIRead")

            Dim key As Microsoft.Win32.RegistryKey
            key = gkey.OpenSubKey("Matrix", True)
            gkey.Close()
            Dim i, j As Integer
            i = 0
            j = 0
            Dim entries() As String = key.GetValueNames()
            Dim matrix() As Byte
            ReDim matrix(127)
            While (i < 8)
                j = 0
                While j < 8
                    ' Byte index is i + 8j, so intraQ(2)(1) lands at byte 10 and the inter copy of
                    ' it at byte 74.
                    matrix(i + j * 8) = CByte(thefile.intraQ(i)(j))
                    matrix(i + j * 8 + 64) = CByte(thefile.interQ(i)(j))
                    j = j + 1
                End While
                i = i + 1
            End While

            Dim count As Integer
            count = key.ValueCount
            i = 0
            While (i < count)
                Dim cur_matrix() As Byte = CType(key.GetValue(entries(i)), Byte())
                j = 0
                While (j < 128)
                    ' Leaving early keeps j below 128, which marks this entry as a mismatch.
                    If matrix(j) <> cur_matrix(j) Then Exit While
                    j = j + 1
                End While
                If j = 128 Then
                    key.Close()
                    Return entries(i)
                End If
                i = i + 1
            End While
            key.Close()
            Return ""
        Catch e As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' File layout is 64 intra bytes followed by 64 inter bytes, with i as the outer loop (index 8i
    ''' + j). This is transposed relative to the registry layout. CByte throws for values above 255,
    ''' and that is reported as a save error.
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Dim fd As New MyFileDialog(True)
        fd.addFilter("Quantization Matrix", "*.matrix")
        If fd.showDialog(Me) = DialogResult.OK Then
            Try
                Dim bw As New System.IO.BinaryWriter(New System.IO.StreamWriter(fd.FileName).BaseStream)
                Dim i, j As Integer
                For i = 0 To 7
                    For j = 0 To 7
                        bw.Write(CByte(thefile.intraQ(i)(j)))
                    Next
                Next
                For i = 0 To 7
                    For j = 0 To 7
                        bw.Write(CByte(thefile.interQ(i)(j)))
                    Next
                Next
                bw.Close()
            Catch ex As Exception
                MessageBox.Show("Error in saving matrix", "Error")
                Exit Sub
            End Try
        End If

    End Sub

    Private Sub btnSaveName_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSaveName.Click
        If txtMatrixName.Text = "" Then
            MessageBox.Show("Please enter a name")
            Exit Sub
        End If

        Dim o As String
        ' The existing name is looked up before writing, so renaming a matrix removes its old
        ' entry and leaves one name per matrix.
        o = findMatrix()
        Try
            Dim gkey As Microsoft.Win32.RegistryKey
            gkey = MyRegistry.getProgramKey("AVIRead")
            Dim key As Microsoft.Win32.RegistryKey
            key = gkey.OpenSubKey("Matrix", True)
            If key Is Nothing Then
                key = gkey.CreateSubKey("Matrix")
            End If

            ' Delete the old name of this matrix (if any, if not then null string is returned)
            If Not (o = "") Then
                key.DeleteValue(o)
            End If

            Dim i, j As Integer
            i = 0
            j = 0
            Dim matrix() As Byte
            ReDim matrix(127)
            While (i < 8)
                j = 0
                While j < 8
                    matrix(i + j * 8) = CByte(thefile.intraQ(i)(j))
                    matrix(i + j * 8 + 64) = CByte(thefile.interQ(i)(j))
                    j = j + 1
                End While
                i = i + 1
            End While
            ' If the name already holds a different matrix, SetValue replaces it.
            key.SetValue(txtMatrixName.Text, matrix)
            key.Close()
            gkey.Close()
        Catch e2 As Exception
            MessageBox.Show("Error in saving the name")
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' Clamps to 0..255 and rounds halves upward. For example, 12.5 gives floor 12 with remainder
    ''' 0.5, so the result is 13, while 12.49 gives 12, 300 gives 255 and -3 gives 0.
    ''' </summary>
    Private Function toByte(ByVal val As Double) As Byte
        If (val >= 255) Then Return 255
        If (val <= 0) Then Return 0
        Dim bval As Byte
        bval = CByte(Math.Floor(val))
        val = val - bval
        If (val < 0.5) Then
            Return bval
        Else
            Return CByte(bval + 1)
        End If
    End Function

    Private Sub btnSaveFormula_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveFormula.Click
        Dim fd As MyFileDialog

        Dim intra_mul, inter_mul As Double
        Dim intra_add, inter_add As Integer

        ' Inputs are parsed before the dialog opens, so bad input aborts without creating a file.
        Try
            intra_mul = CDbl(txtIntraMul.Text)
            intra_add = CInt(txtIntraAdd.Text)
            inter_mul = CDbl(txtInterMul.Text)
            inter_add = CInt(txtInterAdd.Text)
        Catch e1 As Exception
            MessageBox.Show("Error in parsing the input values of the formula", "Error")
            Exit Sub
        End Try

        fd = New MyFileDialog(True)
        fd.addFilter("Quantization Matrix", "*.matrix")
        If fd.showDialog(Me) = DialogResult.OK Then
            Try
                Dim bw As New System.IO.BinaryWriter(New System.IO.StreamWriter(fd.FileName).BaseStream)
                Dim i, j As Integer
                For i = 0 To 7
                    For j = 0 To 7
                        ' The intra entry at (0,0) is written unchanged; every other entry becomes
                        ' old * mul + add. For example, 16 with mul 1.5 and add 2 becomes 26.
                        If i + j = 0 Then
                            bw.Write(CByte(thefile.intraQ(i)(j)))
                        Else
                            bw.Write(toByte(CDbl(thefile.intraQ(i)(j)) * intra_mul + intra_add))
                        End If
                    Next
                Next
                For i = 0 To 7
                    For j = 0 To 7
                        ' The inter matrix has no exempt entry, and the bytes are written in the
                        ' same order as btnSave_Click.
                        bw.Write(toByte(CDbl(thefile.interQ(i)(j)) * inter_mul + inter_add))
                    Next
                Next
                bw.Close()
            Catch ex As Exception
                MessageBox.Show("Error in saving matrix", "Error")
                Exit Sub
            End Try
        End If

    End Sub
End Class
