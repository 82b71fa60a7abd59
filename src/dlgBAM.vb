''' <summary>
''' Shows the multi-line text in sMap as one list entry per line. The caller must set sMap before
''' the dialog loads, because Load reads its length.
''' </summary>
Public Class dlgBAM
    Public sMap As String

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub dlgBAM_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim Text As String
        Dim i As Integer
        Dim x As String

        Text = sMap
        lstBAM.Items.Clear()
        Do While (Text.Length > 0)
            ' vbNewLine is the two-character CR LF pair, so the rest starts at i + 2. "A" CR LF
            ' "B" gives the items "A" and "B", and a trailing newline adds no empty last item.
            i = Text.IndexOf(vbNewLine)
            If (i >= 0) Then
                x = Text.Substring(0, i)
                Text = Text.Substring(i + 2)
            Else
                x = Text
                Text = ""
            End If
            lstBAM.Items.Add(x)
        Loop
    End Sub
End Class
