''' <summary>
''' Drills six-key Braille entry: the F, D, S, J, K and L keys act as dots worth 1, 2, 4, 8, 16 and
''' 32, and a chord's sum picks one character from the 63-character BRL table once every pressed key
''' is released. KeyDown records each pressed key's value, KeyUp copies it into the matching
''' released field, and KeyPress swallows the plain letters so only the looked-up character reaches
''' Thebox. Exercises come from an RTF file loaded into RichTextBox3 and are read as line pairs of
''' prompt and expected answer, with Ps and PL tracking the current and total question. Pressing
''' Enter compares Thebox with the answer and, on a match, moves to the next pair, wrapping to the
''' first.
''' </summary>
Public Class Form_CAI
    ''' <summary>
    ''' Ps is the 1-based current question and PL the number of prompt/answer pairs loaded; while PL
    ''' is 0 the Enter check does nothing.
    ''' </summary>
    Dim Pr, Ps, PL As Integer
    ''' <summary>
    ''' Each holds its key's dot value once that key has gone down in the current chord, otherwise
    ''' 0.
    ''' </summary>
    Dim kdf, kdd, kds, kdj, kdk, kdl As Short
    ''' <summary>
    ''' Each takes the matching kd value when its key goes up, so the two sums agree only after
    ''' every pressed key is released.
    ''' </summary>
    Dim kuf, kud, kus, kuj, kuk, kul As Short
    Dim kd, ku, kn, nn As Short
    Dim BRL, brl1 As String
    Dim Phone1, Phone2 As String
    Dim brl_exit As Short
    Dim S_Lx, S_ly As Integer
    Dim S_LSt As String

    Dim S_Ph1, S_Ph2, S_ph3, S_BRL1, S_BRL2, S_BRL3 As String



    Private Sub MenuStrip1_ItemClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles MenuStrip1.ItemClicked

    End Sub

    Private Sub Form_CAI_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Indexed 1 to 63 by the chord sum, so position n is the character for dot pattern n.
        BRL = "a1b'k2l`cif/msp" & Chr(34) & "e3h9o6r~djg>ntq,*5<-u8v.%{$+x!&;:4|0z7(_?w}#y)="
        kdf = 0 : kdd = 0 : kds = 0 : kdj = 0 : kdk = 0 : kdl = 0
        kuf = 0 : kud = 0 : kus = 0 : kuj = 0 : kuk = 0 : kul = 0
        kn = 0 : kd = 0 : ku = 0
        S_BRL1 = "opmqdfncklrkjeabighje"
        S_Ph1 = "1qaz2wsxedcrfv5tgbyhn"
        S_BRL2 = ">" & Chr(60) & "!5w0%(vuxz:*/|)0+5{st?.y937$}=_&8~46"
        S_Ph2 = "8ik,9ol.0p;/-ujmu8uiu,u9ulu.u0upu;u/j8jij9joj0jpj;j/m,m0mpm/"
        S_BRL3 = Chr(39) & "1" & Chr(96) & Chr(34) & "a"
        S_ph3 = " 6347"
        Phone1 = "1qaz2wsxedcrfv5tgbyhnujm8ik,9ol.0p;/- 6347<>" & Chr(34) & ":" & Chr(39) & "[]{}!？()"
        Phone2 = "ㄅㄆㄇㄈㄉㄊㄋㄌㄍㄎㄏㄐㄑㄒㄓㄔㄕㄖㄗㄘㄙㄧㄨㄩㄚㄛㄜㄝㄞㄟㄠㄡㄢㄣㄤㄥㄦ" & ChrW(&H3000) & "ˊˇˋ˙，。；：、「」『』！﹖（）"

        RichTextBox1.Width = Me.Width - 60
        RichTextBox2.Width = Me.Width - 60
        Thebox.Width = Me.Width - 60

        Me.WindowState = FormWindowState.Maximized
    End Sub

    Private Sub Thebox_KeyDown(sender As Object, e As KeyEventArgs) Handles Thebox.KeyDown
        '碰到Esc 整個Raz
        If e.KeyCode = Keys.Escape Then
            ' Clears a half-entered chord as well as the P_ flags.
            kdf = 0 : kdd = 0 : kds = 0 : kdj = 0 : kdk = 0 : kdl = 0
            kuf = 0 : kud = 0 : kus = 0 : kuj = 0 : kuk = 0 : kul = 0
            kn = 0 : ku = 0 : nn = 0
            P_唸國字 = False : P_唸點字 = False : P_括號 = False
            P_底線 = False : P_刪除線 = False
        End If
        '整合KeyDown 整合
        If e.KeyCode = Keys.F Then kdf = 1
        If e.KeyCode = Keys.D Then kdd = 2
        If e.KeyCode = Keys.S Then kds = 4
        If e.KeyCode = Keys.J Then kdj = 8
        If e.KeyCode = Keys.K Then kdk = 16
        If e.KeyCode = Keys.L Then kdl = 32
    End Sub

    Private Sub Thebox_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Thebox.KeyPress
        ' The chord letters (and g, h) are swallowed so they never appear as typed text.
        If e.KeyChar = "f" Then e.Handled = True
        If e.KeyChar = "d" Then e.Handled = True
        If e.KeyChar = "s" Then e.Handled = True
        If e.KeyChar = "j" Then e.Handled = True
        If e.KeyChar = "k" Then e.Handled = True
        If e.KeyChar = "l" Then e.Handled = True
        If e.KeyChar = "g" Then e.Handled = True
        If e.KeyChar = "h" Then e.Handled = True
    End Sub

    Private Sub Thebox_KeyUp(sender As Object, e As KeyEventArgs) Handles Thebox.KeyUp
        If e.KeyCode = Keys.F Then kuf = kdf
        If e.KeyCode = Keys.D Then kud = kdd
        If e.KeyCode = Keys.S Then kus = kds
        If e.KeyCode = Keys.J Then kuj = kdj
        If e.KeyCode = Keys.K Then kuk = kdk
        If e.KeyCode = Keys.L Then kul = kdl

        kn = kdf + kdd + kds + kdj + kdk + kdl
        ku = kuf + kud + kus + kuj + kuk + kul

        ' Example: F and D down gives kn 3; releasing only F makes ku 1 and nothing is written;
        ' once D is up too ku is 3, the third BRL character is inserted at the caret, and all
        ' chord state resets.
        If kn = ku And ku > 0 Then
            Thebox.SelectedText = Mid(BRL, ku, 1)
            kdf = 0 : kdd = 0 : kds = 0 : kdj = 0 : kdk = 0 : kdl = 0
            kuf = 0 : kud = 0 : kus = 0 : kuj = 0 : kuk = 0 : kul = 0
            kn = 0 : ku = 0 : nn = 0
        End If
        If e.KeyCode = Keys.Enter Then
            Dim typed As String
            typed = Thebox.Text
            ' Line breaks are removed so the comparison with RichTextBox2 sees only the typed
            ' characters.
            typed = typed.Replace(vbCr, "")
            typed = typed.Replace(vbLf, "")
            Thebox.Text = typed
            Thebox.SelectionStart = Len(typed)
            If typed = RichTextBox2.Text And PL > 0 Then
                Thebox.Text = ""
                Ps = Ps + 1
                If Ps > PL Then Ps = 1
                RichTextBox1.Text = RichTextBox3.Lines(2 * Ps - 2)
                RichTextBox2.Text = RichTextBox3.Lines(2 * Ps - 1)
                Label1.Text = "共 " & CStr(PL) & " 題 / 第 " & CStr(Ps) & " 題"
            End If
        End If
    End Sub


    Private Sub Thebox_TextChanged(sender As Object, e As EventArgs) Handles Thebox.TextChanged

    End Sub

    Private Sub 聲符ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles 聲符ToolStripMenuItem.Click
        Dim kq As Integer
        RichTextBox3.LoadFile(App_Path() & "\cai\c01聲符.rtf", RichTextBoxStreamType.RichText)
        kq = RichTextBox3.Lines.Length
        ' Integer division pairs the lines, e.g. 21 lines gives 10 questions and the unpaired last
        ' line is ignored.
        PL = kq \ 2
        Label1.Text = "共 " & CStr(PL) & " 題 / 第 1 題"
        Ps = 1
        RichTextBox1.Text = RichTextBox3.Lines(0)
        RichTextBox2.Text = RichTextBox3.Lines(1)


    End Sub

    Private Sub 開始題數ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles 開始題數ToolStripMenuItem.Click
        Dim st As String = "1"
        Dim ns As Integer
        ' Non-numeric input makes CInt throw, so control jumps to L0 and the question and label
        ' are left as they were.
        On Error GoTo L0
        st = InputBox("共有 " & PL & " 題", "請輸入開始題號", "1")
        ns = CInt(st)
        ' A number beyond PL falls back to the first pair instead.
        If ns > PL Then
            MsgBox("太多題了，從重新輸入，或預設成第1題")
            Ps = 1
            RichTextBox1.Text = RichTextBox3.Lines(0)
            RichTextBox2.Text = RichTextBox3.Lines(1)
        Else
            Ps = ns
            RichTextBox1.Text = RichTextBox3.Lines(2 * ns - 2)
            RichTextBox2.Text = RichTextBox3.Lines(2 * ns - 1)
        End If
        Label1.Text = "共 " & CStr(PL) & " 題 / 第 " & CStr(Ps) & " 題"

L0:
        ' Focus returns to Thebox so chord typing can continue.
        Thebox.Focus()
    End Sub

    Private Sub Label3_Click(sender As Object, e As EventArgs) Handles Label3.Click

    End Sub
End Class
