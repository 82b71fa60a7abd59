' Test helper: runs the editor's main form on one UI thread, as the program does, and answers the
' message boxes that the program shows, keeping their texts.
Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Friend Module Editor

    Private UiThread As Thread
    Private Host As Control
    Private WithEvents Dismisser As Windows.Forms.Timer
    Public Messages As New List(Of String)
    Public Answer As DialogResult = DialogResult.OK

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

    ''' <summary>A key press as Windows Forms hands it to the main form.</summary>
    Public Sub Press(ByVal Key As Keys)
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Main, {New KeyEventArgs(Key)})
    End Sub

    ''' <summary>Calls a private member of the main form, such as a menu item's handler.</summary>
    Public Function CallMain(ByVal Name As String, ParamArray Args() As Object) As Object
        Return GetType(frmMain).GetMethod(Name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).Invoke(Main, Args)
    End Function

    ''' <summary>Replaces the listing by the given lines, read as the program reads a text file.</summary>
    Public Sub Listing(ParamArray Lines() As String)
        Dim Name As String = Path.Combine(Path.GetTempPath(), "basedit-listing.txt")
        File.WriteAllText(Name, String.Join(vbCrLf, Lines) & vbCrLf)
        CallMain("LoadAnyFile", Name, True, False)
    End Sub

    Public Function Text() As String()
        Return modUtility.EditLines.Take(modUtility.MaxEditLine + 1).Select(Function(l) l.Line).ToArray()
    End Function

    Private Sub Dismisser_Tick(sender As Object, e As EventArgs) Handles Dismisser.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
            If f.Modal AndAlso f IsNot Main Then
                Dim Field = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                Messages.Add(If(Field Is Nothing, f.Name, CStr(Field.GetValue(f))))
                f.DialogResult = If(Field Is Nothing, DialogResult.Cancel, Answer)
            End If
        Next
    End Sub

End Module
