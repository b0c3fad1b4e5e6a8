''' <summary>
''' Dialog for editing a video stream's crop margins and aspect pair. setInitPar fills the boxes
''' from an existing RIFFvpar and selects the preset radio button whose pair matches, otherwise the
''' custom one. btnOK_Click parses and checks the six boxes into private fields and closes with OK
''' only if every check passes. setPar then writes those fields into the stream, so call it only
''' after an OK result, or the fields may hold zero or partly updated values.
''' </summary>
Public Class frmPAR

    ''' <summary>
    ''' Set only in btnOK_Click; margins are accepted when zero or greater.
    ''' </summary>
    Private valTop As Integer
    Private valBottom As Integer
    Private valLeft As Integer
    Private valRight As Integer

    ''' <summary>
    ''' Aspect terms, each accepted only when greater than zero.
    ''' </summary>
    Private valARH As Integer
    Private valARV As Integer

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub radCustom_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radCustom.CheckedChanged
        ' Only the custom option lets the user type the pair; presets keep both boxes read-only.
        Dim bChecked As Boolean = radCustom.Checked

        txtARH.ReadOnly = Not bChecked
        txtARV.ReadOnly = Not bChecked

    End Sub

    Private Sub radSquare_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radSquare.CheckedChanged

        ' Acting only when checked ignores the event raised for the button being cleared.
        If radSquare.Checked Then

            txtARH.Text = "1"
            txtARV.Text = "1"

        End If

    End Sub

    Private Sub radNTSC43_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radNTSC43.CheckedChanged

        If radNTSC43.Checked Then

            txtARH.Text = "72"
            txtARV.Text = "79"

        End If

    End Sub

    Private Sub radNTSC169_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radNTSC169.CheckedChanged

        If radNTSC169.Checked Then

            txtARH.Text = "96"
            txtARV.Text = "79"

        End If

    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        ' Non-numeric or out-of-range text makes CInt throw; the empty Catch leaves the dialog
        ' open with no message.
        Try

            valTop = CInt(txtTop.Text)
            valBottom = CInt(txtBottom.Text)
            valLeft = CInt(txtLeft.Text)
            valRight = CInt(txtRight.Text)
            valARH = CInt(txtARH.Text)
            valARV = CInt(txtARV.Text)

            ' A failed check returns without setting DialogResult, so the form stays open while
            ' earlier fields already hold new values.
            If valTop < 0 Then
                Exit Sub
            End If

            If valBottom < 0 Then
                Exit Sub
            End If

            If valLeft < 0 Then
                Exit Sub
            End If

            If valRight < 0 Then
                Exit Sub
            End If

            If valARH <= 0 Then
                Exit Sub
            End If

            If valARV <= 0 Then
                Exit Sub
            End If

            MyBase.DialogResult = DialogResult.OK

        Catch ex As Exception

        End Try

    End Sub

    Public Sub setInitPar(ByVal par As RIFFvpar)

        ' With no parameters, the designer defaults stay in place.
        If par Is Nothing Then

            Exit Sub

        End If

        Me.txtTop.Text = par.cropTop.ToString
        Me.txtBottom.Text = par.cropBottom.ToString
        Me.txtLeft.Text = par.cropLeft.ToString
        Me.txtRight.Text = par.cropRight.ToString

        ' A matching pair checks its preset, whose handler rewrites the same text, e.g. 72 and 79
        ' checks radNTSC43.
        If par.arh = 1 And par.arv = 1 Then

            Me.radSquare.Checked = True

        ElseIf par.arh = 72 And par.arv = 79 Then

            Me.radNTSC43.Checked = True

        ElseIf par.arh = 96 And par.arv = 79 Then

            Me.radNTSC169.Checked = True

        Else

            ' Checking radCustom first makes the boxes editable before the stored values are
            ' shown.
            Me.radCustom.Checked = True
            Me.txtARH.Text = par.arh.ToString
            Me.txtARV.Text = par.arv.ToString

        End If

    End Sub

    Public Sub setPar(ByVal vs As VideoStream)

        ' Existing parameters are changed in place; otherwise a new RIFFvpar is built from the
        ' same six values.
        If Not (vs.par Is Nothing) Then

            vs.par.chgAr(Me.valTop, Me.valBottom, Me.valLeft, Me.valRight, Me.valARH, Me.valARV)

        Else

            vs.par = New RIFFvpar(Me.valTop, Me.valBottom, Me.valLeft, Me.valRight, Me.valARH, Me.valARV)

        End If

    End Sub

End Class
