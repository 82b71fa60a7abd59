''' <summary>
''' Cross-reference window whose trees list jump targets and variables, where double-clicking a node
''' opens the number in its text with EditJumpTo. Its buttons close the form, switch its width
''' between a narrow and a wide layout, and copy sClip to the clipboard.
''' </summary>
Public Class frmXRef
    Private Sub tvJumps_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles tvJumps.MouseDoubleClick
        If tvJumps.SelectedNode IsNot Nothing Then
            EditJumpTo(CInt(tvJumps.SelectedNode.Text))
        End If
    End Sub

    Private Sub tvVars_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles tvVars.MouseDoubleClick, tvVars6.MouseDoubleClick, tvVars5.MouseDoubleClick, tvVars4.MouseDoubleClick, tvVars3.MouseDoubleClick, tvVars2.MouseDoubleClick, tvVars1.MouseDoubleClick
        If CType(sender, TreeView).SelectedNode IsNot Nothing Then
            ' Level 0 nodes are roots, so they are skipped. Val reads only the leading number of a
            ' child's text, so "120 X" gives 120.
            If CType(sender, TreeView).SelectedNode.Level > 0 Then
                EditJumpTo(CInt(Val(CType(sender, TreeView).SelectedNode.Text)))
            End If
        End If
    End Sub

    Private Sub cmdClose_Click(sender As Object, e As EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    Private Sub cmdDetails_Click(sender As Object, e As EventArgs) Handles cmdDetails.Click
        ' Any width over 400 counts as expanded. Any other width, including exactly 400, widens
        ' the form to 1226.
        If Me.Size.Width > 400 Then
            Me.Width = 400
        Else
            Me.Width = 1226
        End If
    End Sub

    Private Sub cmdClip_Click(sender As Object, e As EventArgs) Handles cmdClip.Click
        Clipboard.Clear()
        Clipboard.SetText(sClip)
    End Sub
End Class
