''' <summary>
''' Lets the user pick a start address from six preset options or a typed number, and stores it in
''' myConfig and FileInfo.StartPos when OK is pressed. On load, FileInfo.StartPos is preferred over
''' myConfig.StartAdr unless it is zero. The matching preset button is then checked, and any other
''' value selects the custom option. StartAdrInfo records which option was picked, with 0 meaning a
''' typed address.
''' </summary>
Public Class dlgStartAddress

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        If RadioButton1.Checked Then
            myConfig.StartAdr = &H401
            myConfig.StartAdrInfo = 1
        ElseIf RadioButton2.Checked Then
            myConfig.StartAdr = &H801
            myConfig.StartAdrInfo = 2
        ElseIf RadioButton3.Checked Then
            myConfig.StartAdr = &H1001
            myConfig.StartAdrInfo = 3
        ElseIf RadioButton4.Checked Then
            myConfig.StartAdr = &H1201
            myConfig.StartAdrInfo = 4
        ElseIf RadioButton5.Checked Then
            myConfig.StartAdr = &H1C01
            myConfig.StartAdrInfo = 5
        ElseIf RadioButton6.Checked Then
            myConfig.StartAdr = 3
            myConfig.StartAdrInfo = 6
        ElseIf RadioButton7.Checked Then
            ' Val reads only the leading number, so text such as "2049x" stores 2049.
            myConfig.StartAdr = Val(txtAddress.Text)
            myConfig.StartAdrInfo = 0
        End If
        ' Copying the value here is what makes the Load handler show this choice the next time the
        ' dialog opens.
        FileInfo.StartPos = myConfig.StartAdr

        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub dlgStartAddress_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        Dim Start As Integer
        ' A StartPos of zero falls back to the configured default.
        If FileInfo.StartPos = 0 Then
            Start = myConfig.StartAdr
        Else
            Start = FileInfo.StartPos
        End If
        txtAddress.Text = Start.ToString()
        ' An address that matches no preset selects the custom button, so 4096 checks RadioButton7
        ' while 4097 (&H1001) checks RadioButton3.
        Select Case Start
            Case &H401
                RadioButton1.Checked = True
            Case &H801
                RadioButton2.Checked = True
            Case &H1001
                RadioButton3.Checked = True
            Case &H1201
                RadioButton4.Checked = True
            Case &H1C01
                RadioButton5.Checked = True
            Case 3
                RadioButton6.Checked = True
            Case Else
                RadioButton7.Checked = True
        End Select
    End Sub

    Private Sub txtAddress_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txtAddress.Validating

        Try
            ' A number too large for Integer makes this conversion throw, and the Catch cancels
            ' validation without changing the text.
            Dim myAdr As Integer = Val(txtAddress.Text)
            ' An out-of-range value such as 70000 is reported, reset to 0, and e.Cancel keeps the
            ' focus in the box.
            If myAdr < 0 Or myAdr > &HFFFF Then
                MsgBox(myAdr.ToString + " = Invalid address - must be in the range from 0 to 65535!")
                myAdr = 0
                e.Cancel = True
            End If
            ' Rewrites the box in decimal, so "&H801" becomes "2049".
            txtAddress.Text = myAdr.ToString()
        Catch ex As Exception
            e.Cancel = True
        End Try
    End Sub
End Class
