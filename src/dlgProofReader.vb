''' <summary>
''' Records the chosen proof-reading mode. OK sets ProofFunction from the checked option and sets
''' ProofEnabled to True; Cancel sets ProofEnabled to False.
''' </summary>
Public Class dlgProofReader


    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        ' If neither option is checked, ProofFunction keeps the value it already had.
        If optProof1.Checked Then
            ProofFunction = 1
        End If
        If optProof2.Checked Then
            ProofFunction = 2
        End If
        ProofEnabled = True
        Me.Close()

    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        ProofEnabled = False
        Me.Close()
    End Sub

End Class
