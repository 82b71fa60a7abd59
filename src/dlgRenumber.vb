''' <summary>
''' Collects and checks the settings for renumbering lines. On load, From and To default to the
''' lowest and highest line numbers, and Start and Step default to 100 and 10. OK closes the dialog
''' with an OK result only when all four values convert and are in range.
''' </summary>
Public Class dlgRenumber


    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Dim n As Integer
        Dim result As Boolean
        result = True
        ' Each field is checked in turn, so every out-of-range value shows its own message. Text
        ' that CInt cannot convert jumps to the Catch and skips the checks after it.
        Try
            n = CInt(txtFrom.Text)
            If n < 0 Or n > 63999 Then
                MsgBox("From must be in the range from 0 to 63999!")
                result = False
            End If
            n = CInt(txtTo.Text)
            If n < 0 Or n > 63999 Then
                MsgBox("To must be in the range from 0 to 63999!")
                result = False
            End If
            n = CInt(txtStart.Text)
            If n < 0 Or n > 63999 Then
                MsgBox("Start must be in the range from 0 to 63999!")
                result = False
            End If
            n = CInt(txtStep.Text)
            ' Step is the only field whose lower bound is 1, so it rejects 0, which the other
            ' three fields accept.
            If n < 1 Or n > 63999 Then
                MsgBox("Step must be in the range from 1 to 63999!")
                result = False
            End If
        Catch ex As Exception
            'Conversion error
            result = False
        End Try
        ' On failure the dialog stays open with the entered values, so the user can correct them.
        If result Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub dlgRenumber_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Set default values
        txtFrom.Text = EditGetMinLineNo(True).ToString
        txtTo.Text = EditGetMaxLineNo(True).ToString
        txtStart.Text = "100"
        txtStep.Text = "10"

    End Sub
End Class
