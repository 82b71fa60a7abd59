''' <summary>
''' Draws a 16 by 16 grid of 16-pixel character images for the font in EditInfo.FontNr, with the
''' cell at column x and row y holding poke code y*16+x. Moving the mouse shows the poke and ASCII
''' codes of the cell underneath. A double-click stores that cell's ASCII value in EditInsChar. Cx
''' and Cy remember the last reported cell, so the label only changes when the mouse enters a new
''' cell.
''' </summary>
Public Class frmCharSet

    Private Cx As Integer
    Private Cy As Integer

    Private Sub ShowCharset()

        Dim gr As Graphics = Graphics.FromHwnd(Me.Handle)

        For y As Integer = 0 To 15
            For x As Integer = 0 To 15
                ' Row 2, column 1 holds code 33, drawn at pixel (16, 32).
                gr.DrawImage(imgChars(y * 16 + x, EditInfo.FontNr, 0, 0), x * 16, y * 16)
            Next
        Next
        gr.Dispose()

    End Sub

    Private Sub frmCharSet_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        ShowCharset()
    End Sub

    Public Sub ShowCharInfo(ByVal X As Integer, ByVal Y As Integer)

        Dim Cxt As Integer = Math.Truncate(X / 16)
        Dim Cyt As Integer = Math.Truncate(Y / 16)
        ' Positions past row or column 15 are ignored.
        If Cxt < 16 And Cyt < 16 Then
            If Cxt <> Cx Or Cyt <> Cy Then
                lblInfo.Text = "Poke: " & Cxt + (Cyt * 16) & "  -  ASCII: " & GetAsciiFromPoke(Cxt + (Cyt * 16))
                Cx = Cxt
                Cy = Cyt
            End If
        End If

    End Sub

    Public Sub InsertChar(ByVal X As Integer, ByVal Y As Integer)

        Dim Cxt As Integer = Math.Truncate(X / 16)
        Dim Cyt As Integer = Math.Truncate(Y / 16)

        ' Nothing is stored while inTimer is True, so EditInsChar stays -1, as set on load, until
        ' a cell is chosen.
        If Cxt < 16 And Cyt < 16 And inTimer = False Then EditInsChar = GetAsciiFromPoke(Cxt + (Cyt * 16))

    End Sub

    Private Sub frmCharSet_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        Cx = 0
        Cy = 0
        EditInsChar = -1
    End Sub

    Private Sub frmCharSet_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove

        Call ShowCharInfo(e.Location.X, e.Location.Y)

    End Sub

    Private Sub frmCharSet_MouseDoubleClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDoubleClick

        Call InsertChar(e.Location.X, e.Location.Y)

    End Sub

End Class
