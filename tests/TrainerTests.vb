Imports System.Reflection

' Jobs 1 to 5: the 點字CAI window, driven through its menu items and through window messages to
' its typing box, so that the form's own Handles wiring runs.
Public Class TrainerTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets a fresh form that Dispose
    ''' closes.
    ''' </summary>
    Private ReadOnly Cai As New Form_CAI

    Public Sub New()
        ' Showing the form creates the handles that Send reads from Thebox.
        Cai.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Cai.Close()
    End Sub

    ' Hands the typing box one window message, as the keyboard does.
    Private Sub Send(msg As Integer, key As Integer)
        Dim args As Object() = {Message.Create(Cai.Thebox.Handle, msg, New IntPtr(key), IntPtr.Zero)}
        ' The protected WndProc is invoked through reflection, so the message is handled before
        ' Send returns.
        GetType(Control).GetMethod("WndProc", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Cai.Thebox, args)
    End Sub

    ' Each key goes down (WM_KEYDOWN) and types its character (WM_CHAR).
    Private Sub Down(ParamArray keys As Keys())
        For Each k In keys
            Send(&H100, k)
            ' The character sent is the key code lower-cased, so Keys.F types 'f'.
            Send(&H102, AscW(LCase(ChrW(k))))
        Next
    End Sub

    Private Sub Up(ParamArray keys As Keys())
        For Each k In keys
            ' Only WM_KEYUP (&H101) is sent; the chord tests need every key released before a cell
            ' is written.
            Send(&H101, k)
        Next
    End Sub

    ' Clicks the menu item and answers the dialogs it opens: an input box gets the text and is
    ' accepted; a message box is closed, and its message returned.
    Private Function Answer(item As ToolStripMenuItem, input As String) As List(Of String)
        Dim messages As New List(Of String)
        ' A Forms timer ticks on the UI thread while the dialog opened by the click pumps
        ' messages, so it can answer the dialog that the click is waiting on.
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick,
            Sub()
                ' Every open form other than the trainer counts as a dialog, and ToList copies
                ' them first because closing a form changes the collection.
                For Each dialog In Application.OpenForms.Cast(Of Form).Where(Function(f) Not TypeOf f Is Form_CAI).ToList()
                    Dim box = dialog.Controls.OfType(Of TextBox).FirstOrDefault()
                    If box IsNot Nothing Then
                        box.Text = input
                        dialog.AcceptButton.PerformClick()
                    Else
                        messages.Add(CStr(dialog.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(dialog)))
                        dialog.Close()
                    End If
                Next
            End Sub
        timer.Start()
        item.PerformClick()
        ' Disposing stops the timer only after the click and every dialog it opened have returned.
        timer.Dispose()
        Return messages
    End Function

    Private Sub AssertShows(question As String, answer As String)
        Assert.Equal(question, Cai.RichTextBox1.Text)
        Assert.Equal(answer, Cai.RichTextBox2.Text)
    End Sub

    <Fact>
    Public Sub Start_OpensTheTrainerWithItsMenus()
        ' The assembly's entry point is declared on Form_CAI itself.
        Assert.Equal(GetType(Form_CAI), GetType(Form_CAI).Assembly.EntryPoint.DeclaringType)
        Assert.Equal({"國語點字", "英文點字", "數學點字", "設定"}, Cai.MenuStrip1.Items.Cast(Of ToolStripItem).Select(Function(i) i.Text))
        Assert.Equal({"題目", "請輸入點字", "正確解答"}, {Cai.Label1.Text, Cai.Label2.Text, Cai.Label3.Text})
    End Sub

    <Fact>
    Public Sub Lesson_LoadsTheInitialsAndShowsTheFirstQuestion()
        Cai.聲符ToolStripMenuItem.PerformClick()
        Assert.Equal("共 21 題 / 第 1 題", Cai.Label1.Text)
        AssertShows("ㄅ", "o")
    End Sub

    <Fact>
    Public Sub Chord_TypesOneCellWhenAllKeysAreUp_AndEscapeDropsIt()
        ' Held keys type nothing; the cell appears only once every key of the chord is up.
        Down(Keys.F, Keys.S, Keys.K)
        Assert.Equal("", Cai.Thebox.Text)
        Up(Keys.F, Keys.S, Keys.K)
        Assert.Equal("o", Cai.Thebox.Text)

        ' A chord that includes Escape adds no cell.
        Down(Keys.F, Keys.S, Keys.Escape)
        Up(Keys.F, Keys.S, Keys.Escape)
        Assert.Equal("o", Cai.Thebox.Text)
        Down(Keys.D) : Up(Keys.D)
        Assert.Equal("o1", Cai.Thebox.Text)
    End Sub

    <Fact>
    Public Sub Enter_MovesOnOnlyWhenTheCellsMatchTheAnswer()
        ' With no lesson loaded, Enter changes nothing.
        Down(Keys.Enter) : Up(Keys.Enter)
        Assert.Equal({"", "", ""}, {Cai.Thebox.Text, Cai.RichTextBox1.Text, Cai.RichTextBox2.Text})

        Cai.聲符ToolStripMenuItem.PerformClick()
        ' F alone makes 'a', which is not the answer o, so the question stays and the cell is
        ' kept.
        Down(Keys.F) : Up(Keys.F)
        Down(Keys.Enter) : Up(Keys.Enter)
        Assert.Equal("a", Cai.Thebox.Text)
        AssertShows("ㄅ", "o")

        Cai.Thebox.Text = ""
        ' F, S and K make o, so Enter clears the box and moves to the next question.
        Down(Keys.F, Keys.S, Keys.K) : Up(Keys.F, Keys.S, Keys.K)
        Down(Keys.Enter) : Up(Keys.Enter)
        Assert.Equal("", Cai.Thebox.Text)
        AssertShows("ㄆ", "p")
    End Sub

    <Fact>
    Public Sub StartQuestion_ShowsTheNumberAsked_UpToTheLast_ThenStartsAgain()
        Cai.聲符ToolStripMenuItem.PerformClick()
        Assert.Empty(Answer(Cai.開始題數ToolStripMenuItem, "5"))
        AssertShows("ㄉ", "d")
        ' Non-numeric input leaves the current question in place.
        Assert.Empty(Answer(Cai.開始題數ToolStripMenuItem, "abc"))
        AssertShows("ㄉ", "d")
        ' 22 is past the 21 questions, so a message box is shown and the lesson goes back to
        ' question 1.
        Assert.Equal({"太多題了，從重新輸入，或預設成第1題"}, Answer(Cai.開始題數ToolStripMenuItem, "22"))
        AssertShows("ㄅ", "o")
        Assert.Empty(Answer(Cai.開始題數ToolStripMenuItem, "21"))
        AssertShows("ㄙ", "e")
        Assert.True(Cai.Thebox.Focused)
        ' F and K make e, the last answer, and Enter wraps around to question 1.
        Down(Keys.F, Keys.K) : Up(Keys.F, Keys.K)
        Down(Keys.Enter) : Up(Keys.Enter)
        AssertShows("ㄅ", "o")
    End Sub
End Class
