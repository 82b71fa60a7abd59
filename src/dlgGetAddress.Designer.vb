<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dlgGetAddress
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.OK_Button = New System.Windows.Forms.Button
        Me.Cancel_Button = New System.Windows.Forms.Button
        Me.txtAddress1 = New System.Windows.Forms.TextBox
        Me.optStart1 = New System.Windows.Forms.RadioButton
        Me.optStart2 = New System.Windows.Forms.RadioButton
        Me.txtAddress2 = New System.Windows.Forms.TextBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.chkAddLoop = New System.Windows.Forms.CheckBox
        Me.optData1 = New System.Windows.Forms.RadioButton
        Me.optData2 = New System.Windows.Forms.RadioButton
        Me.optData3 = New System.Windows.Forms.RadioButton
        Me.TableLayoutPanel1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(219, 134)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(3, 3)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(67, 23)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(76, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Cancel"
        '
        'txtAddress1
        '
        Me.txtAddress1.Location = New System.Drawing.Point(241, 14)
        Me.txtAddress1.Name = "txtAddress1"
        Me.txtAddress1.Size = New System.Drawing.Size(100, 20)
        Me.txtAddress1.TabIndex = 2
        '
        'optStart1
        '
        Me.optStart1.AutoSize = True
        Me.optStart1.Location = New System.Drawing.Point(12, 15)
        Me.optStart1.Name = "optStart1"
        Me.optStart1.Size = New System.Drawing.Size(223, 17)
        Me.optStart1.TabIndex = 3
        Me.optStart1.Text = "Skip first 2 bytes and use them as address"
        Me.optStart1.UseVisualStyleBackColor = True
        '
        'optStart2
        '
        Me.optStart2.AutoSize = True
        Me.optStart2.Checked = True
        Me.optStart2.Location = New System.Drawing.Point(12, 49)
        Me.optStart2.Name = "optStart2"
        Me.optStart2.Size = New System.Drawing.Size(186, 17)
        Me.optStart2.TabIndex = 4
        Me.optStart2.TabStop = True
        Me.optStart2.Text = "Use complete file and this address"
        Me.optStart2.UseVisualStyleBackColor = True
        '
        'txtAddress2
        '
        Me.txtAddress2.Location = New System.Drawing.Point(241, 48)
        Me.txtAddress2.Name = "txtAddress2"
        Me.txtAddress2.Size = New System.Drawing.Size(100, 20)
        Me.txtAddress2.TabIndex = 5
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.optData3)
        Me.GroupBox1.Controls.Add(Me.optData2)
        Me.GroupBox1.Controls.Add(Me.optData1)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 88)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(200, 72)
        Me.GroupBox1.TabIndex = 7
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Datas per line"
        '
        'chkAddLoop
        '
        Me.chkAddLoop.AutoSize = True
        Me.chkAddLoop.Checked = True
        Me.chkAddLoop.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkAddLoop.Location = New System.Drawing.Point(241, 88)
        Me.chkAddLoop.Name = "chkAddLoop"
        Me.chkAddLoop.Size = New System.Drawing.Size(96, 17)
        Me.chkAddLoop.TabIndex = 8
        Me.chkAddLoop.Text = "Add Poke loop"
        Me.chkAddLoop.UseVisualStyleBackColor = True
        '
        'optData1
        '
        Me.optData1.AutoSize = True
        Me.optData1.Checked = True
        Me.optData1.Location = New System.Drawing.Point(16, 24)
        Me.optData1.Name = "optData1"
        Me.optData1.Size = New System.Drawing.Size(65, 17)
        Me.optData1.TabIndex = 0
        Me.optData1.TabStop = True
        Me.optData1.Text = "8 values"
        Me.optData1.UseVisualStyleBackColor = True
        '
        'optData2
        '
        Me.optData2.AutoSize = True
        Me.optData2.Location = New System.Drawing.Point(87, 24)
        Me.optData2.Name = "optData2"
        Me.optData2.Size = New System.Drawing.Size(71, 17)
        Me.optData2.TabIndex = 1
        Me.optData2.Text = "16 values"
        Me.optData2.UseVisualStyleBackColor = True
        '
        'optData3
        '
        Me.optData3.AutoSize = True
        Me.optData3.Location = New System.Drawing.Point(16, 49)
        Me.optData3.Name = "optData3"
        Me.optData3.Size = New System.Drawing.Size(120, 17)
        Me.optData3.TabIndex = 2
        Me.optData3.Text = "as much as possible"
        Me.optData3.UseVisualStyleBackColor = True
        '
        'dlgGetAddress
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(377, 175)
        Me.Controls.Add(Me.chkAddLoop)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.txtAddress2)
        Me.Controls.Add(Me.optStart2)
        Me.Controls.Add(Me.optStart1)
        Me.Controls.Add(Me.txtAddress1)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dlgGetAddress"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Set address"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents txtAddress1 As System.Windows.Forms.TextBox
    Friend WithEvents optStart1 As System.Windows.Forms.RadioButton
    Friend WithEvents optStart2 As System.Windows.Forms.RadioButton
    Friend WithEvents txtAddress2 As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents chkAddLoop As System.Windows.Forms.CheckBox
    Friend WithEvents optData3 As System.Windows.Forms.RadioButton
    Friend WithEvents optData2 As System.Windows.Forms.RadioButton
    Friend WithEvents optData1 As System.Windows.Forms.RadioButton

End Class
