' Stand-in for GetKeyboardState of user32.dll, a Windows DLL that is not to be had under Mono.
' It fills the key-state buffer from what Windows Forms reports: Control.ModifierKeys for Shift,
' Control and Alt (left and right keys cannot be told apart, so both count as down) and
' Control.IsKeyLocked for the toggle keys.
Friend Module User32

    ''' <summary>
    ''' GetKeyboardState fills a buffer of at least 256 bytes, one per virtual-key code. The high
    ''' bit of each byte is set while that key is down, and the low bit holds the toggle state of
    ''' keys such as NUMLOCK. A smaller array risks a write past its end. The call returns False on
    ''' failure.
    ''' </summary>
    Public Function GetKeyboardState(ByVal ParamArray KeyStates As Byte()) As Boolean
        If KeyStates Is Nothing OrElse KeyStates.Length < 256 Then Return False
        Array.Clear(KeyStates, 0, KeyStates.Length)

        Dim Modifiers As Keys = Control.ModifierKeys
        For Each Group In {({Keys.Shift, Keys.ShiftKey, Keys.LShiftKey, Keys.RShiftKey}),
                          ({Keys.Control, Keys.ControlKey, Keys.LControlKey, Keys.RControlKey}),
                          ({Keys.Alt, Keys.Menu, Keys.LMenu, Keys.RMenu})}
            If (Modifiers And Group(0)) = Group(0) Then
                For i As Integer = 1 To 3
                    KeyStates(Group(i)) = &H80
                Next
            End If
        Next

        For Each Toggle In {Keys.CapsLock, Keys.NumLock, Keys.Scroll}
            If Control.IsKeyLocked(Toggle) Then KeyStates(Toggle) = KeyStates(Toggle) Or 1
        Next
        Return True
    End Function

End Module
