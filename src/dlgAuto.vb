''' <summary>
''' Sets up automatic line numbering. OK reads the start, the step and the intelli option into
''' shared settings, clamping the start and step to 0..63999. If the cursor line is blank, it writes
''' the start number there and advances the start by one step, then enables numbering and ticks the
''' main menu item. Cancel turns numbering off, and Load shows the current values only while
''' numbering is enabled.
''' </summary>
Public Class dlgAuto

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK

        Try
            AutoIntelli = Me.chkIntelli.Checked
            ' Val reads only the leading number, so "10abc" gives 10 and non-numeric text gives 0.
            ' A value too large for CInt throws and lands in the Catch.
            AutoStart = CInt(Val(Me.txtStart.Text))
            AutoStep = CInt(Val(Me.txtStep.Text))
            If (AutoStart < 0) Then
                AutoStart = 0
            End If
            If (AutoStart > 63999) Then
                AutoStart = 63999
            End If
            If (AutoStep < 0) Then
                AutoStep = 0
            End If
            If (AutoStep > 63999) Then
                AutoStep = 63999
            End If

            ' check if current line is empty - then add the line#
            Dim Block As String = EditLines(EditInfo.Y + EditInfo.OffY).Line.Trim
            If Block = "" Then
                ' With start 100 and step 10, the line becomes "100 ", the cursor goes to column
                ' 4, and the next number is 110.
                Block = AutoStart.ToString + " "
                AutoStart += AutoStep
                EditLines(EditInfo.Y + EditInfo.OffY).Line = Block
                EditInfo.X = Block.Length
                EditInfo.OffX = 0
                EditInfo.ShowLine = True
            End If
            frmMain.AutoNumberingToolStripMenuItem1.Checked = True
            AutoEnabled = True
        Catch ex As Exception
            MsgBox("Illegal value for Start or Step!")
            AutoEnabled = False
            frmMain.AutoNumberingToolStripMenuItem1.Checked = False
        End Try
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        AutoEnabled = False
        frmMain.AutoNumberingToolStripMenuItem1.Checked = False
        Me.Close()
    End Sub

    Private Sub dlgAuto_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        If (AutoEnabled) Then
            txtStart.Text = AutoStart.ToString
            txtStep.Text = AutoStep.ToString
        End If
    End Sub
End Class
