' Test helper: runs the editor's main form on one UI thread, as the program does, and answers the
' message boxes and dialogs that the program shows, keeping the messages' texts.
Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Friend Module Editor

    Private UiThread As Thread
    Private Host As Control
    Private WithEvents Dismisser As Windows.Forms.Timer
    Public Messages As New List(Of String)
    Public Answer As DialogResult
    ''' <summary>Fills in and closes a dialog of the program; without it, dialogs are cancelled.</summary>
    Public Dialog As Action(Of Form)

    ''' <summary>Runs Action on the UI thread with the main form loaded and shown.</summary>
    Public Sub Run(ByVal Action As Action)
        If UiThread Is Nothing Then
            Dim Ready As New ManualResetEvent(False)
            UiThread = New Thread(Sub()
                                      Host = New Control
                                      Host.CreateControl()
                                      Dismisser = New Windows.Forms.Timer With {.Interval = 50, .Enabled = True}
                                      Ready.Set()
                                      Application.Run()
                                  End Sub)
            UiThread.SetApartmentState(ApartmentState.STA)
            UiThread.IsBackground = True
            UiThread.Start()
            Ready.WaitOne()
            Host.Invoke(Sub() Main.Show())
        End If
        Dim Failure As Exception = Nothing
        Host.Invoke(Sub()
                        Messages.Clear()
                        Answer = DialogResult.OK
                        Dialog = Nothing
                        Try
                            Action()
                            Application.DoEvents()
                        Catch ex As Exception
                            Failure = ex
                        End Try
                    End Sub)
        If Failure IsNot Nothing Then Throw New Exception(Failure.Message, Failure)
    End Sub

    Public ReadOnly Property Main As frmMain
        Get
            Return BasEdit.My.MyProject.Forms.frmMain
        End Get
    End Property

    ''' <summary>An event as Windows Forms raises it on a form, such as "OnKeyDown" or "OnMouseWheel".</summary>
    Public Sub Raise(ByVal Target As Control, ByVal Name As String, ByVal Args As EventArgs)
        GetType(Control).GetMethod(Name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Target, {Args})
    End Sub

    ''' <summary>A key press as Windows Forms hands it to the main form, or to another form.</summary>
    Public Sub Press(ByVal Key As Keys, Optional ByVal Target As Control = Nothing)
        Raise(If(Target, Main), "OnKeyDown", New KeyEventArgs(Key))
    End Sub

    ''' <summary>A double click on the character cell of the listing at column x, row y.</summary>
    Public Sub DoubleClick(ByVal x As Integer, ByVal y As Integer)
        Dim Size As Integer = modUtility.EditInfo.FontSize
        Dim Where As New MouseEventArgs(MouseButtons.Left, 2, x * Size + 1, Field("MinY") + y * Size + 1, 0)
        For Each Name In {"OnMouseClick", "OnMouseDoubleClick"}
            Raise(Main, Name, Where)
        Next
    End Sub

    ''' <summary>Calls a private member of the main form, such as a menu item's handler.</summary>
    Public Function CallMain(ByVal Name As String, ParamArray Args() As Object) As Object
        Return GetType(frmMain).GetMethod(Name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).Invoke(Main, Args)
    End Function

    ''' <summary>A private field of the main form, or of another form.</summary>
    Public Function Field(ByVal Name As String, Optional ByVal Target As Object = Nothing) As Object
        Target = If(Target, Main)
        Return Target.GetType().GetField(Name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Target)
    End Function

    ''' <summary>Replaces the listing by the given lines, read as the program reads a text file.</summary>
    Public Sub Listing(ParamArray Lines() As String)
        Dim Name As String = Path.Combine(Path.GetTempPath(), "basedit-listing.txt")
        File.WriteAllBytes(Name, (String.Join(vbCrLf, Lines) & vbCrLf).Select(Function(c) CByte(Asc(c))).ToArray())
        CallMain("LoadAnyFile", Name, True, False)
    End Sub

    Public Function Text() As String()
        Return modUtility.EditLines.Take(modUtility.MaxEditLine + 1).Select(Function(l) l.Line.TrimEnd).Where(Function(l) l <> "").ToArray()
    End Function

    ''' <summary>The row of the cursor in the listing.</summary>
    Public Function Row() As Integer
        Return modUtility.EditInfo.Y + modUtility.EditInfo.OffY
    End Function

    Private Sub Dismisser_Tick(sender As Object, e As EventArgs) Handles Dismisser.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
            If f.Modal AndAlso f IsNot Main Then
                Dim Text = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                If Text IsNot Nothing Then
                    Messages.Add(CStr(Text.GetValue(f)))
                    f.DialogResult = Answer
                ElseIf Dialog IsNot Nothing Then
                    Dialog(f)
                Else
                    f.DialogResult = DialogResult.Cancel
                End If
            End If
        Next
    End Sub

End Module
