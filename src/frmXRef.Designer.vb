<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmXRef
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmXRef))
        Me.tvJumps = New System.Windows.Forms.TreeView()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.tvVars1 = New System.Windows.Forms.TreeView()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.tvVars2 = New System.Windows.Forms.TreeView()
        Me.tvVars3 = New System.Windows.Forms.TreeView()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.tvVars6 = New System.Windows.Forms.TreeView()
        Me.tvVars5 = New System.Windows.Forms.TreeView()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.tvVars4 = New System.Windows.Forms.TreeView()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.tvVars = New System.Windows.Forms.TreeView()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.cmdDetails = New System.Windows.Forms.Button()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.cmdClip = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'tvJumps
        '
        Me.tvJumps.Location = New System.Drawing.Point(12, 25)
        Me.tvJumps.Name = "tvJumps"
        Me.tvJumps.Size = New System.Drawing.Size(123, 593)
        Me.tvJumps.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(9, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(42, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Jumps"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(410, 9)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(100, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Simple Variables"
        '
        'tvVars1
        '
        Me.tvVars1.Location = New System.Drawing.Point(413, 42)
        Me.tvVars1.Name = "tvVars1"
        Me.tvVars1.Size = New System.Drawing.Size(123, 576)
        Me.tvVars1.TabIndex = 3
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(410, 26)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(34, 13)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Reals"
        '
        'tvVars2
        '
        Me.tvVars2.Location = New System.Drawing.Point(542, 42)
        Me.tvVars2.Name = "tvVars2"
        Me.tvVars2.Size = New System.Drawing.Size(123, 576)
        Me.tvVars2.TabIndex = 5
        '
        'tvVars3
        '
        Me.tvVars3.Location = New System.Drawing.Point(671, 42)
        Me.tvVars3.Name = "tvVars3"
        Me.tvVars3.Size = New System.Drawing.Size(123, 576)
        Me.tvVars3.TabIndex = 6
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(542, 26)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(45, 13)
        Me.Label4.TabIndex = 7
        Me.Label4.Text = "Integers"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(668, 26)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(39, 13)
        Me.Label5.TabIndex = 8
        Me.Label5.Text = "Strings"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(823, 9)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(92, 13)
        Me.Label6.TabIndex = 9
        Me.Label6.Text = "Array Variables"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(1081, 26)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(39, 13)
        Me.Label7.TabIndex = 15
        Me.Label7.Text = "Strings"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(955, 26)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(45, 13)
        Me.Label8.TabIndex = 14
        Me.Label8.Text = "Integers"
        '
        'tvVars6
        '
        Me.tvVars6.Location = New System.Drawing.Point(1084, 42)
        Me.tvVars6.Name = "tvVars6"
        Me.tvVars6.Size = New System.Drawing.Size(123, 576)
        Me.tvVars6.TabIndex = 13
        '
        'tvVars5
        '
        Me.tvVars5.Location = New System.Drawing.Point(955, 42)
        Me.tvVars5.Name = "tvVars5"
        Me.tvVars5.Size = New System.Drawing.Size(123, 576)
        Me.tvVars5.TabIndex = 12
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(823, 26)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(34, 13)
        Me.Label9.TabIndex = 11
        Me.Label9.Text = "Reals"
        '
        'tvVars4
        '
        Me.tvVars4.Location = New System.Drawing.Point(826, 42)
        Me.tvVars4.Name = "tvVars4"
        Me.tvVars4.Size = New System.Drawing.Size(123, 576)
        Me.tvVars4.TabIndex = 10
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(152, 9)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(59, 13)
        Me.Label10.TabIndex = 16
        Me.Label10.Text = "Variables"
        '
        'tvVars
        '
        Me.tvVars.Location = New System.Drawing.Point(155, 25)
        Me.tvVars.Name = "tvVars"
        Me.tvVars.Size = New System.Drawing.Size(123, 593)
        Me.tvVars.TabIndex = 17
        '
        'cmdClose
        '
        Me.cmdClose.Location = New System.Drawing.Point(304, 621)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(75, 23)
        Me.cmdClose.TabIndex = 18
        Me.cmdClose.Text = "Close"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'cmdDetails
        '
        Me.cmdDetails.Location = New System.Drawing.Point(284, 26)
        Me.cmdDetails.Name = "cmdDetails"
        Me.cmdDetails.Size = New System.Drawing.Size(95, 23)
        Me.cmdDetails.TabIndex = 19
        Me.cmdDetails.Text = "Vars by type..."
        Me.cmdDetails.UseVisualStyleBackColor = True
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(9, 626)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(177, 13)
        Me.Label11.TabIndex = 20
        Me.Label11.Text = "(in all lists: DblClick on line# to jump)"
        '
        'cmdClip
        '
        Me.cmdClip.Location = New System.Drawing.Point(203, 621)
        Me.cmdClip.Name = "cmdClip"
        Me.cmdClip.Size = New System.Drawing.Size(75, 23)
        Me.cmdClip.TabIndex = 21
        Me.cmdClip.Text = "->Clipboard"
        Me.cmdClip.UseVisualStyleBackColor = True
        '
        'frmXRef
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(392, 648)
        Me.Controls.Add(Me.cmdClip)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.cmdDetails)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.tvVars)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.tvVars6)
        Me.Controls.Add(Me.tvVars5)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.tvVars4)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.tvVars3)
        Me.Controls.Add(Me.tvVars2)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.tvVars1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.tvJumps)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmXRef"
        Me.Text = "Crossreference"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tvJumps As TreeView
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents tvVars1 As TreeView
    Friend WithEvents Label3 As Label
    Friend WithEvents tvVars2 As TreeView
    Friend WithEvents tvVars3 As TreeView
    Friend WithEvents Label4 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents Label7 As Label
    Friend WithEvents Label8 As Label
    Friend WithEvents tvVars6 As TreeView
    Friend WithEvents tvVars5 As TreeView
    Friend WithEvents Label9 As Label
    Friend WithEvents tvVars4 As TreeView
    Friend WithEvents Label10 As Label
    Friend WithEvents tvVars As TreeView
    Friend WithEvents cmdClose As Button
    Friend WithEvents cmdDetails As Button
    Friend WithEvents Label11 As Label
    Friend WithEvents cmdClip As Button
End Class
