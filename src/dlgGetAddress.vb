Public Class dlgGetAddress

    Public StartAddress As Integer

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK

        Dim tmp As String

        If optStart1.Checked = True Then
            tmp = txtAddress1.Text.Trim
        Else
            tmp = txtAddress2.Text.Trim
        End If

        If tmp.Length > 0 AndAlso tmp.Substring(0, 1) = "$" Then
            ' Leading $ means hex, read by Val as &h. Val gives a value of up to 16 bits as a
            ' signed one, so $8000 to $FFFF come back negative and are moved up by 65536.
            StartAddress = CInt(Val("&h" & tmp.Substring(1)))
            If StartAddress < 0 Then StartAddress += 65536
        Else
            ' Val stops at the first unreadable character; empty text gives 0.
            StartAddress = CInt(Val(tmp))
        End If

        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        ' -1 marks cancel for the caller.
        StartAddress = -1
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class
