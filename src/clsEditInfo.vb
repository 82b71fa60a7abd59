''' <summary>
''' Holds one editor's cursor position, scroll offsets, block selection, search-highlight state,
''' redraw flags and the visible grid size in characters. The FontSize setter derives MaxX and MaxY
''' from WinX and WinY, so the window size must be assigned before the font size for those limits to
''' be right. Init resets cursor, selection and flags for a fresh text but keeps an already chosen
''' font size.
''' </summary>
Public Class clsEditInfo
    Public X As Integer
    Public Y As Integer
    Public Inv As Boolean       ' found string invers
    Public InvCnt As Integer    ' found string lenght
    Public OffX As Integer
    Public OffY As Integer
    Public Insert As Boolean
    Public HasBlock As Boolean
    Public BlockLines As Integer
    Public BlockStartX As Integer
    Public BlockStartY As Integer
    Public BlockEndX As Integer
    Public BlockEndY As Integer
    Public IsLabel As Boolean
    Public Changed As Boolean
    Public ShowAll As Boolean
    Public ShowLine As Boolean
    Public MoveUp As Boolean
    Public MoveDown As Boolean
    Public MoveLeft As Boolean
    Public MoveRight As Boolean
    Public LastCurLine As Integer
    Public FontNr As Integer
    Public mFontSize As Integer
    Public MaxX As Integer
    Public MaxY As Integer
    Public WinX As Integer
    Public WinY As Integer
    Public HasSuperExpander As Boolean

    Public Property FontSize() As Integer
        Get
            Return mFontSize
        End Get
        Set(value As Integer)
            mFontSize = value
            ' CInt rounds to the nearest whole number, so a partial column counts when the
            ' fraction is at least half: WinX 650 at size 16 gives 40.625, which becomes 41.
            MaxX = CInt(WinX / mFontSize)
            ' A partial last row is dropped by subtracting one before rounding: WinY 650 at size
            ' 16 gives 40.625 - 1 = 39.625, which becomes 40. The value must be non-zero, since
            ' the Mod divides by it.
            MaxY = CInt(WinY / mFontSize - CInt(IIf(WinY Mod mFontSize <> 0, 1, 0)))
            ShowAll = True
        End Set
    End Property

    Public Sub Init(ByVal ClearName As Boolean)

        Me.X = 0
        Me.Y = 0
        Me.Inv = False
        Me.InvCnt = 0
        Me.OffX = 0
        Me.OffY = 0
        Me.Insert = True
        Me.HasBlock = False
        Me.BlockLines = 0
        Me.BlockStartX = 0
        Me.BlockStartY = 0
        Me.BlockEndX = 0
        Me.BlockEndY = 0
        Me.IsLabel = False
        Me.FontNr = 0
        ' Only an unset size falls back to 16, so a user-chosen size survives Init; going through
        ' the property also recomputes MaxX and MaxY.
        If Me.FontSize = 0 Then
            Me.FontSize = 16
        End If
        Me.ShowAll = False
        Me.ShowLine = False
        ' The file name lives in the shared FileInfo, not in this object, so it is cleared only on
        ' request.
        If ClearName Then
            FileInfo.FName = ""
        End If
        Me.LastCurLine = -1
    End Sub
End Class
