''' <summary>
''' Holds the program's shared state as public module fields, together with text converters for
''' braille and math material. Most functions take a string and return a rewritten copy, built from
''' long ordered chains of Replace calls, so moving one step changes what later steps can match.
''' PDF2WIN1 reflows extracted text and STautoTEST runs it first, while DOStoWin1 and DOStoWin2 join
''' hard-wrapped lines. Braille ASCII math becomes LaTeX through brl2latex and NO_latex, and LaTeX
''' returns to braille through P_Latex2brl, which calls P_Latex2brl2 first and P_Latex2brl1 near its
''' end. Several converters read their replacement tables from module strings such as P_other,
''' P_Brl2Latex, P_MathAscii, P_latexBrl and P_NOlatex, so those fields must be filled before the
''' converters run.
''' </summary>
Module Module1
    ''' <summary>
    ''' Win32 GetKeyState from user32 takes a virtual-key code and returns that key's state. The
    ''' high-order bit is set, making the Short negative, while the key is down, and the low bit
    ''' toggles for keys such as Caps Lock.
    ''' </summary>
    Public Declare Function GetKeyState Lib "user32" Alias "GetKeyState" (ByVal nVirtKey As Integer) As Short
    ''' <summary>
    ''' Win32 Sleep from kernel32 suspends the calling thread for the given number of milliseconds;
    ''' on the UI thread the window stops responding for that time.
    ''' </summary>
    Declare Sub Sleep Lib "kernel32" (ByVal dwMilliseconds As Integer)
    Public WindowNumber As Integer
    ''' <summary>
    ''' Four of these strings are read below as tables of line-feed-terminated lines: P_Brl2Latex by
    ''' brl2latex and P_MathAscii by P_Asci2Latex, both through P_取代字詞, P_latexBrl by P_Latex2brl1,
    ''' and P_NOlatex by NO_latex. A String field starts as Nothing, and calling Replace or Length
    ''' on Nothing throws, so each table must be assigned before its converter runs.
    ''' </summary>
    Public P_findSt, P_Number, P_LatexCh, P_LatexCh全型, P_MathAscii, P_latexBrl, P_LATEX_begin, P_Latex, P_LatexS, P_Brl2Latex, P_NOlatex, P_BegNum, P_PageEnd, P_auto1, P_auto2, P_auto3, P_autoM, TeacherOption1, TeacherOption2, TeacherOption3, TeacherOption4, WebPrefix, P_teacher, P_mathL, ChineseToBrailleMap, P_COPYST, ChineseToPhoneticMap, P_replace, BeginMarker1, P_END1, P_phone As String
    Public CurrentIndex, UserIndex As Integer
    Public P_底線, P_刪除線, P_括號 As Boolean
    Public P_標點對照 As String
    Public XyModeEnabled As Boolean
    Public InsertMode As Integer
    ''' <summary>
    ''' A VB array declared with (n) has n + 1 slots, indexes 0 to n, so InsertTexts holds 11
    ''' strings and BraillePages 1901; every other name on this line is a single string.
    ''' </summary>
    Public InsertTexts(10), BraillePages(1900), P_Err1, P_Err2, P_Err3, CustomText5, CustomText6, CustomText7, CustomText8, CustomText9, CustomText10, CustomText11, CustomText12, SystemText1, SystemText2, SystemText3 As String
    Public P_mouseS As Integer
    ''' <summary>
    ''' AltTexts, P_Altn, CombinedAltTexts and P_CAltn each have 51 slots, indexes 0 to 50, and
    ''' StateTable below is 51 rows by 3 columns.
    ''' </summary>
    Public AltTexts(50) As String
    Public P_Altn(50) As Integer
    Public CombinedAltTexts(50) As String
    Public P_CAltn(50) As Integer
    Public StateTable(50, 2) As Integer
    Public MenuEntries(30) As String
    Public P_open1, P_open2, P_open3, ComPort1, ComPort2, PhoneticBank1, SpecialPhonetic, SpecialPhonetic1, SpecialPhonetic2, P_otherOCR As String
    Public P_balaboca As String
    Public FileName1, FileName2, FileName3, FileName4, FileName5, FileName6 As String
    ''' <summary>
    ''' One speech synthesizer, created when the module's fields are first initialised and shared by
    ''' every caller that uses this field.
    ''' </summary>
    Public voice As New System.Speech.Synthesis.SpeechSynthesizer
    Public TtsEnd, TtsRate, TtsLevel, TtsFlags, TtsTone As Integer 'TTS儲存設定:e英r中l輸入讀法f代讀法t時間文字顯示on
    Public Answer1, Answer2 As String
    Public P_TTSapi As Short
    Public TtsEnabled As Boolean
    Public SelectedText, StatusText As String
    Public SpeechLevel As Integer '設定語速
    Public SpeechText As String '注音輸入法
    Public P_Smenu, P_唸法, P_英文拼音, P_標點 As Boolean
    Public TextBuffer As String
    Public VoiceSpeed As Integer '音量
    Public P_txt As String
    Public P_bpMax As Integer '最大行數
    Public P_校對, P_破音字校對, P_enter As Boolean '讀字元是否校對字元錯誤
    Public P_timer1 As Integer '計數器
    Public P_stop As Boolean '停止跳音
    Public P_Selstart As Integer
    Public P_notspeak As Boolean '不唸字元
    Public SavedObject1, SavedObject2 As Object
    Public SavedString As String
    Public P_underline, P_國點共存 As Boolean
    Public MathCharMode As Boolean
    Public Layer2A, Layer1A, Layer3A As Object
    Public Layer4AEnabled As Boolean
    Public Layer2B, Layer1B, Layer3B As Object
    Public Layer4BEnabled As Boolean
    Public LayerCount As Object
    Public P_前, P_後 As String
    Public P_time As Integer
    Public P_數 As Boolean
    Public P_Scolor As Integer
    Public P_MathS As String
    Public P_math逗, P_math大, P_math空 As Boolean
    Public BigSize As Short
    Public LineLength As Integer
    Public UpperNumber, P_downN As Object
    Public P_音標 As Boolean '不唸 括號內的音標
    Public EnglishSecondary As Boolean
    Public P_前括, P_後括 As String
    Public P_前後括號 As String
    Public P_唸國字 As Boolean
    Public P_點取代 As Boolean
    Public P_唸點字 As Boolean
    Public P_唸標點 As Short
    Public P_前一字, P_後一字 As String
    Public P_模式 As Integer
    Public PageNumber As Integer
    Public Sp_clip As String
    Public P_ST後 As Integer '前後字數
    Public P_ST前 As Integer '前後字數
    Public LineBreak As Integer
    ''' <summary>
    ''' STautoTEST and P_ohterCH read this as a table of lines: the first character of each line is
    ''' the text to find, and the rest of the line up to its line feed is the replacement.
    ''' </summary>
    Public P_other As String '英文字母 修改
    Public P_math As String '數學公式顯示
    Public P_輸入點字模式, P_數學鍵盤, P_注音輸入 As Boolean
    Public P_BrlEdit As Boolean
    Public P_BrlLen, P_PageLine As Integer
    Public P_1空行, P_空行, P_不空行, P_AutoSp As Boolean
    Public P_keyAll As Boolean
    Public SynonymObject As Object
    Public SynonymText As String

    ''' <summary>
    ''' The folder that holds the program's files, with no trailing separator. It is read from the
    ''' assembly's original location, which stays right where a test runner shadow-copies it.
    ''' </summary>
    Public Function App_Path() As String
        ' CodeBase is a file URI, so it is passed through Uri to get LocalPath as an ordinary path
        ' with escapes undone, and GetDirectoryName then drops the assembly's file name.
        Return IO.Path.GetDirectoryName(New Uri(Reflection.Assembly.GetExecutingAssembly().CodeBase).LocalPath)
    End Function

    ''' <summary>
    ''' Turns raw extracted exam text into the program's layout: paragraphs with a two-space indent,
    ''' a blank line before each numbered question, and labels such as (A) or (1) starting their own
    ''' indented lines. It runs PDF2WIN1 first to mark paragraph starts, applies the P_other
    ''' character table, then a fixed sequence of Replace passes. Later passes rely on the shapes
    ''' that earlier ones produce, so the order must be kept. Line endings come out as bare line
    ''' feeds.
    ''' </summary>
    Public Function STautoTEST(ByVal txt As String) As String
        Dim i, I1, j, range1 As Integer
        Dim ST, ST1, ST2 As String
        txt = PDF2WIN1(txt) '修標點符號段落空格
        ' Carriage returns and form feeds are removed so every later pattern can assume that lines
        ' end in a bare line feed; a form feed between pages simply disappears.
        txt = txt.Replace(vbCr, "")
        txt = txt.Replace(Chr(12), "")       '換頁符號換行
        ' Walks P_other one line per pass, replacing the line's first character everywhere with
        ' the rest of that line. With the table "x12" + LF + "yz" + LF, the first pass finds the
        ' line feed at 4, replaces "x" with "12" and sets i to 4 so Next moves to 5; the second
        ' pass replaces "y" with "z". A one-character line deletes that character. A blank line,
        ' or a last line without its line feed, gives Mid a negative length, which throws.
        ST = P_other
        range1 = Len(ST)
        For i = 1 To range1
            I1 = InStr(i, ST, vbLf)
            ST1 = Mid(ST, i, 1)
            ST2 = Mid(ST, i + 1, I1 - i - 1)
            txt = txt.Replace(ST1, ST2)
            i = I1
        Next
        txt = txt.Replace(ChrW(&H3000), " ") '中文空格轉變成ASC空格
        ' Empty answer parentheses, in half-width or full-width form, are removed where they open
        ' an indented line or follow a full stop and a space; the indent or the space stays.
        txt = txt.Replace(vbLf + "  ( )", vbLf + "  ")
        txt = txt.Replace(vbLf + "  ( ) ", vbLf + "  ")
        txt = txt.Replace(vbLf + "  （ ）", vbLf + "  ")
        txt = txt.Replace(vbLf + "  (  ) ", vbLf + "  ")
        txt = txt.Replace(vbLf + "  （  ）", vbLf + "  ")
        txt = txt.Replace(". ( )", ". ")
        txt = txt.Replace(". （ ）", ". ")
        txt = txt.Replace(". (  )", ". ")
        txt = txt.Replace(". （  ）", ". ")

        ' Three passes of three spaces to two: a run of six spaces goes 6, 4, 3, 2, so runs of up
        ' to six end as two spaces, and longer runs keep more.
        txt = txt.Replace("   ", "  ")
        txt = txt.Replace("   ", "  ")
        txt = txt.Replace("   ", "  ")
        ' Zero-padded numbers 01. to 09. at the start of an indented line lose the zero, so the
        ' digit rules below see 1. to 9.
        txt = txt.Replace(vbLf + "  01.", vbLf + "  1.")
        txt = txt.Replace(vbLf + "  02.", vbLf + "  2.")
        txt = txt.Replace(vbLf + "  03.", vbLf + "  3.")
        txt = txt.Replace(vbLf + "  04.", vbLf + "  4.")
        txt = txt.Replace(vbLf + "  05.", vbLf + "  5.")
        txt = txt.Replace(vbLf + "  06.", vbLf + "  6.")
        txt = txt.Replace(vbLf + "  07.", vbLf + "  7.")
        txt = txt.Replace(vbLf + "  08.", vbLf + "  8.")
        txt = txt.Replace(vbLf + "  09.", vbLf + "  9.")
        ' Puts a blank line before every indented line whose first character is a digit from 1 to
        ' 9. This also catches a line that merely begins with a number, and a line starting with 0
        ' is not matched.
        txt = txt.Replace(vbLf + "  1", vbLf + vbLf + "  1")
        txt = txt.Replace(vbLf + "  2", vbLf + vbLf + "  2")
        txt = txt.Replace(vbLf + "  3", vbLf + vbLf + "  3")
        txt = txt.Replace(vbLf + "  4", vbLf + vbLf + "  4")
        txt = txt.Replace(vbLf + "  5", vbLf + vbLf + "  5")
        txt = txt.Replace(vbLf + "  6", vbLf + vbLf + "  6")
        txt = txt.Replace(vbLf + "  7", vbLf + vbLf + "  7")
        txt = txt.Replace(vbLf + "  8", vbLf + vbLf + "  8")
        txt = txt.Replace(vbLf + "  9", vbLf + vbLf + "  9")
        ' Chinese numeral headings from 一、 to 十、 on an indented line also get a blank line before
        ' them.
        txt = txt.Replace(vbLf + "  一、", vbLf + vbLf + "  一、")
        txt = txt.Replace(vbLf + "  二、", vbLf + vbLf + "  二、")
        txt = txt.Replace(vbLf + "  三、", vbLf + vbLf + "  三、")
        txt = txt.Replace(vbLf + "  四、", vbLf + vbLf + "  四、")
        txt = txt.Replace(vbLf + "  五、", vbLf + vbLf + "  五、")
        txt = txt.Replace(vbLf + "  六、", vbLf + vbLf + "  六、")
        txt = txt.Replace(vbLf + "  七、", vbLf + vbLf + "  七、")
        txt = txt.Replace(vbLf + "  八、", vbLf + vbLf + "  八、")
        txt = txt.Replace(vbLf + "  九、", vbLf + vbLf + "  九、")
        txt = txt.Replace(vbLf + "  十、", vbLf + vbLf + "  十、")
        ' The labels (1) to (9) and (A) to (J) move onto a new indented line wherever they occur,
        ' not only at line starts. "(10)" is left alone because ")" must follow the single digit.
        txt = txt.Replace("(1)", vbLf + "  (1)")
        txt = txt.Replace("(2)", vbLf + "  (2)")
        txt = txt.Replace("(3)", vbLf + "  (3)")
        txt = txt.Replace("(4)", vbLf + "  (4)")
        txt = txt.Replace("(5)", vbLf + "  (5)")
        txt = txt.Replace("(6)", vbLf + "  (6)")
        txt = txt.Replace("(7)", vbLf + "  (7)")
        txt = txt.Replace("(8)", vbLf + "  (8)")
        txt = txt.Replace("(9)", vbLf + "  (9)")
        txt = txt.Replace("(A)", vbLf + "  (A)")
        txt = txt.Replace("(B)", vbLf + "  (B)")
        txt = txt.Replace("(C)", vbLf + "  (C)")
        txt = txt.Replace("(D)", vbLf + "  (D)")
        txt = txt.Replace("(E)", vbLf + "  (E)")
        txt = txt.Replace("(F)", vbLf + "  (F)")
        txt = txt.Replace("(G)", vbLf + "  (G)")
        txt = txt.Replace("(H)", vbLf + "  (H)")
        txt = txt.Replace("(I)", vbLf + "  (I)")
        txt = txt.Replace("(J)", vbLf + "  (J)")
        txt = txt.Replace(" " + vbLf, vbLf)
        txt = txt.Replace("　" + vbLf, vbLf)
        ' The labels 甲 to 癸 in full-width parentheses get the same own-line treatment as (A).
        txt = txt.Replace("（甲）", vbLf + "  （甲）")
        txt = txt.Replace("（乙）", vbLf + "  （乙）")
        txt = txt.Replace("（丙）", vbLf + "  （丙）")
        txt = txt.Replace("（丁）", vbLf + "  （丁）")
        txt = txt.Replace("（戊）", vbLf + "  （戊）")
        txt = txt.Replace("（己）", vbLf + "  （己）")
        txt = txt.Replace("（庚）", vbLf + "  （庚）")
        txt = txt.Replace("（辛）", vbLf + "  （辛）")
        txt = txt.Replace("（壬）", vbLf + "  （壬）")
        txt = txt.Replace("（癸）", vbLf + "  （癸）")
        ' A full-width opening parenthesis standing alone on a line after a blank line is pulled
        ' back onto the previous line after one space.
        txt = txt.Replace(vbLf + vbLf + "  （" + vbLf, " （")
        txt = txt.Replace(vbLf + vbLf + "  （" + vbLf, " （")
        txt = txt.Replace(vbLf + vbLf + "  （" + vbLf, " （")

        ' Each of the four passes strips one space before a line feed, so up to four trailing
        ' spaces go. The blank-line collapsing that follows expects lines with no trailing blanks.
        txt = txt.Replace(" " + vbLf, vbLf)
        txt = txt.Replace(" " + vbLf, vbLf)
        txt = txt.Replace(" " + vbLf, vbLf)
        txt = txt.Replace(" " + vbLf, vbLf)
        ' Five passes of three line feeds to two. Each pass rewrites every non-overlapping triple,
        ' so a run of 10 goes 7, 5, 4, 3, 2, and runs of up to 13 end as a single blank line.
        For j = 1 To 5
            txt = txt.Replace(vbLf + vbLf + vbLf, vbLf + vbLf)
        Next
        ' Parenthesized items move back to a single line break after the question they belong to,
        ' undoing the blank line added before them.
        txt = txt.Replace(vbLf + vbLf + "  (", vbLf + "  (")
        txt = txt.Replace(")  ", ") ")
        txt = txt.Replace(") " + vbLf, ")" + vbLf)
        txt = txt.Replace(".  ", ". ")
        txt = txt.Replace(". " + vbLf, "." + vbLf)
        ' A degree sign followed by a space and C or F becomes the single Celsius or Fahrenheit
        ' symbol.
        txt = txt.Replace("° C", "℃")
        txt = txt.Replace("° F", "℉")
        txt = txt.Replace(" ， ", ", ")
        txt = txt.Replace(" 。", "。")
        txt = txt.Replace(" ℃", "℃")
        txt = txt.Replace(" →", "→")
        txt = txt.Replace("→ ", "→")
        ' An answer heading that stands alone on its line is joined to the line after it.
        txt = txt.Replace("  答：" + vbLf, "  答：")
        txt = txt.Replace("  答案：" + vbLf, "  答案：")
        txt = txt.Replace("）" + vbLf + "  （", "） （")
        txt = txt.Replace(vbLf + vbLf + "  （", vbLf + "  （")
        For j = 1 To 0
            txt = txt.Replace("-(", "-")
            txt = txt.Replace("-1", "1")
            txt = txt.Replace("-2", "2")
            txt = txt.Replace("-3", "3")
            txt = txt.Replace("-4", "4")
            txt = txt.Replace("-5", "5")
            txt = txt.Replace("-6", "6")
            txt = txt.Replace("-7", "7")
            txt = txt.Replace("-8", "8")
            txt = txt.Replace("-9", "9")
            txt = txt.Replace("-0", "0")
        Next
        For j = 1 To 0
            txt = txt.Replace(")-", "-")
            txt = txt.Replace("1-", "1--")
            txt = txt.Replace("2-", "2--")
            txt = txt.Replace("3-", "3--")
            txt = txt.Replace("4-", "4--")
            txt = txt.Replace("5-", "5--")
            txt = txt.Replace("6-", "6--")
            txt = txt.Replace("7-", "7--")
            txt = txt.Replace("8-", "8--")
            txt = txt.Replace("9-", "9--")
            txt = txt.Replace("0-", "0--")
        Next
        ' Four passes of five dashes to four: a run of 8 goes 7, 6, 5, 4, so runs of up to eight
        ' end as the four-dash rule that the dash step further down matches.
        For j = 1 To 4
            txt = txt.Replace("-----", "----")
        Next
        ' When an option label is followed on the next line by another parenthesized item, the two
        ' are joined again with one space, undoing the split made above for that case.
        txt = txt.Replace("(A)" + vbLf + "  (", "(A) (")
        txt = txt.Replace("(B)" + vbLf + "  (", "(B) (")
        txt = txt.Replace("(C)" + vbLf + "  (", "(C) (")
        txt = txt.Replace("(D)" + vbLf + "  (", "(D) (")
        txt = txt.Replace("(E)" + vbLf + "  (", "(E) (")
        txt = txt.Replace("(F)" + vbLf + "  (", "(F) (")
        txt = txt.Replace("(G)" + vbLf + "  (", "(G) (")
        txt = txt.Replace("(H)" + vbLf + "  (", "(H) (")
        txt = txt.Replace("(I)" + vbLf + "  (", "(I) (")
        txt = txt.Replace("(J)" + vbLf + "  (", "(J) (")
        ' Every label from (A) to (L) gets a trailing space. The call after this collapses the
        ' double space that results where one was already present, so "(A)x" and "(A) x" both
        ' become "(A) x".
        txt = txt.Replace("(A)", "(A) ")
        txt = txt.Replace("(B)", "(B) ")
        txt = txt.Replace("(C)", "(C) ")
        txt = txt.Replace("(D)", "(D) ")
        txt = txt.Replace("(E)", "(E) ")
        txt = txt.Replace("(F)", "(F) ")
        txt = txt.Replace("(G)", "(G) ")
        txt = txt.Replace("(H)", "(H) ")
        txt = txt.Replace("(I)", "(I) ")
        txt = txt.Replace("(J)", "(J) ")
        txt = txt.Replace("(K)", "(K) ")
        txt = txt.Replace("(L)", "(L) ")
        txt = txt.Replace(")  ", ") ")
        txt = txt.Replace(") 　", ") ")
        ' A comma, a full stop or a closing corner bracket that was wrapped onto its own line is
        ' joined back to the end of the previous line. A half-width comma with spaces becomes a
        ' full-width comma.
        txt = txt.Replace(vbLf + " , ", "，")
        txt = txt.Replace(vbLf + "。", "。")
        txt = txt.Replace(vbLf + "  」", "」")
        ' For question numbers 1 to 100, a number standing alone on its indented line is joined
        ' with the parenthesized item that starts the next line, so "  12." + LF + "  (A)" becomes
        ' "  12. (A)". & turns j into its decimal text.
        For j = 1 To 100
            txt = txt.Replace("  " & j & "." & vbLf & "  (", "  " & j & ". (")
        Next
        txt = txt.Replace("(A)" + vbLf + "  (", "(A) (")
        txt = txt.Replace("(B)" + vbLf + "  (", "(B) (")
        txt = txt.Replace("(C)" + vbLf + "  (", "(C) (")
        txt = txt.Replace("(D)" + vbLf + "  (", "(D) (")
        txt = txt.Replace("(E)" + vbLf + "  (", "(E) (")
        txt = txt.Replace("(F)" + vbLf + "  (", "(F) (")
        txt = txt.Replace("(G)" + vbLf + "  (", "(G) (")
        txt = txt.Replace("(H)" + vbLf + "  (", "(H) (")
        txt = txt.Replace("(I)" + vbLf + "  (", "(I) (")
        ' A four-dash rule at the start of an indented line, before a digit, becomes a paragraph
        ' break. Only the first digit is matched, so "---- 12" turns into a blank line followed by
        ' "  12".
        For j = 1 To 9
            txt = txt.Replace(vbLf & "  ---- " & j, vbLf & vbLf & "  " & j)
        Next
        ' Gives each question number from 1 to 100 one space after it. "  3.Find" becomes "  3.
        ' Find", while "  3. Find" first becomes "  3.  Find" and the second call restores the
        ' single space. "  1." does not match inside "  10." because "0" follows the "1".
        For j = 1 To 100
            txt = txt.Replace("  " & j & ".", "  " & j & ". ")
            txt = txt.Replace("  " & j & ".  ", "  " & j & ". ")
        Next
        ' Runs the blank-line insertion again. Where a blank line already existed this makes three
        ' line feeds, which the final collapse below reduces back to two.
        txt = txt.Replace(vbLf + "  1", vbLf + vbLf + "  1")
        txt = txt.Replace(vbLf + "  2", vbLf + vbLf + "  2")
        txt = txt.Replace(vbLf + "  3", vbLf + vbLf + "  3")
        txt = txt.Replace(vbLf + "  4", vbLf + vbLf + "  4")
        txt = txt.Replace(vbLf + "  5", vbLf + vbLf + "  5")
        txt = txt.Replace(vbLf + "  6", vbLf + vbLf + "  6")
        txt = txt.Replace(vbLf + "  7", vbLf + vbLf + "  7")
        txt = txt.Replace(vbLf + "  8", vbLf + vbLf + "  8")
        txt = txt.Replace(vbLf + "  9", vbLf + vbLf + "  9")
        txt = txt.Replace(" " + vbLf, vbLf)
        txt = txt.Replace(" " + vbLf, vbLf)
        txt = txt.Replace(" " + vbLf, vbLf)
        txt = txt.Replace(" " + vbLf, vbLf)
        txt = txt.Replace(")" + vbLf + "  （", ") （")
        For j = 1 To 5
            txt = txt.Replace(vbLf + vbLf + vbLf, vbLf + vbLf)
        Next

        Return txt
    End Function

    ''' <summary>
    ''' Returns LN line feeds built by repeated concatenation; zero or a negative count gives an
    ''' empty string because the loop body never runs.
    ''' </summary>
    Function ILine(ByVal LN As Integer) As String
        ILine = ""
        For i = 1 To LN
            ILine = ILine + vbLf
        Next
    End Function


    ''' <summary>
    ''' Applies the replacement table ST to TXT. Each line of ST has the form find\replacement
    ''' followed by a line feed. The pairs are applied to the whole text in table order, so a later
    ''' line sees the output of earlier ones. Example: with ST = "ab\xy" + LF + "x\z" + LF, "ab"
    ''' first becomes "xy" and that "x" then becomes "z", giving "zy".
    ''' </summary>
    Public Function P_取代字詞(ByVal TXT As String, ByVal ST As String) As String
        Dim i, I1, I2, j As Integer
        Dim ST1, ST2 As String
        ST = ST.Replace(vbCr, "")                  '去除ENTER
        i = InStr(ST, "===")
        ' Only the text up to and including the first "===" is kept, so no line after that marker
        ' is ever applied.
        If i > 0 Then ST = Mid(ST, 1, i + 2)    '取 ==== 以前字串
        j = Len(ST)
        For i = 1 To j
            I2 = InStr(i, ST, "\")
            I1 = InStr(i, ST, vbLf)
            ' The loop stops at a line that starts with a backslash, at a line with no backslash
            ' before its line feed (including a blank line), or when no backslash or line feed is
            ' left. Lines after that point are not applied, and a last line without a final line
            ' feed never is.
            If Mid(ST, i, 1) = "\" Or I2 = 0 Or I1 = 0 Then Exit For
            If I1 <= I2 Then Exit For            '跳過 省略符號
            ' The find text runs from the line start to the first backslash, and the replacement
            ' runs from there to the line feed. The replacement may therefore contain backslashes,
            ' as LaTeX output does. An empty replacement deletes the find text.
            ST1 = Mid(ST, i, I2 - i)
            ST2 = Mid(ST, I2 + 1, I1 - I2 - 1)
            TXT = TXT.Replace(ST1, ST2)
            ' Jumping to the line feed lets Next land on the first character of the following
            ' line.
            i = I1
        Next
        Return TXT
    End Function

    ''' <summary>
    ''' Decides whether braille ASCII text needs full LaTeX conversion. It applies the same letter,
    ''' bracket and relation rewrites that open brl2latex, then deletes from a copy every character
    ''' listed in tt. If anything is left, the text goes through brl2latex, which pads and rewrites
    ''' the already rewritten text again, and then through NO_latex. Otherwise the rewritten text is
    ''' returned as it is, still padded with one space before and two after.
    ''' </summary>
    Public Function brl2latexIQ(ByVal txt As String) As String
        Dim tt, d As String
        Dim i, len1 As Integer
        ' These characters alone do not call for LaTeX: digits, every lowercase letter, uppercase
        ' A to X, spaces and . ( ) # + -. Y and Z, line feeds and signs such as = ? / are absent,
        ' so text holding any of them is converted; " 12+3 " leaves nothing behind and is not.
        tt = "  01234567890abcdedfghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWX.()#+- "
        txt = " " + txt + "  "
        txt = txt.Replace(" ~ ", " ～ ")
        ' A number sign after a space or a minus is dropped, and so is an underscore before ? or
        ' #.
        txt = txt.Replace(" #", " ")
        txt = txt.Replace("-#", "-")
        txt = txt.Replace("_?", "?")
        txt = txt.Replace("_#", "#")
        ' The ";," forms must be replaced before the plain "," forms. Otherwise ",a" inside ";,a"
        ' would turn into ";A" and leave the semicolon behind. Both forms turn the letter after
        ' the prefix into its uppercase letter.
        txt = txt.Replace(";,a", "A")
        txt = txt.Replace(";,b", "B")
        txt = txt.Replace(";,c", "C")
        txt = txt.Replace(";,d", "D")
        txt = txt.Replace(";,e", "E")
        txt = txt.Replace(";,f", "F")
        txt = txt.Replace(";,g", "G")
        txt = txt.Replace(";,h", "H")
        txt = txt.Replace(";,i", "I")
        txt = txt.Replace(";,j", "J")
        txt = txt.Replace(";,k", "K")
        txt = txt.Replace(";,l", "L")
        txt = txt.Replace(";,m", "M")
        txt = txt.Replace(";,n", "N")
        txt = txt.Replace(";,o", "O")
        txt = txt.Replace(";,p", "P")
        txt = txt.Replace(";,q", "Q")
        txt = txt.Replace(";,r", "R")
        txt = txt.Replace(";,s", "S")
        txt = txt.Replace(";,t", "T")
        txt = txt.Replace(";,u", "U")
        txt = txt.Replace(";,v", "V")
        txt = txt.Replace(";,w", "W")
        txt = txt.Replace(";,x", "X")
        txt = txt.Replace(";,y", "Y")
        txt = txt.Replace(";,z", "Z")
        txt = txt.Replace(",a", "A")
        txt = txt.Replace(",b", "B")
        txt = txt.Replace(",c", "C")
        txt = txt.Replace(",d", "D")
        txt = txt.Replace(",e", "E")
        txt = txt.Replace(",f", "F")
        txt = txt.Replace(",g", "G")
        txt = txt.Replace(",h", "H")
        txt = txt.Replace(",i", "I")
        txt = txt.Replace(",j", "J")
        txt = txt.Replace(",k", "K")
        txt = txt.Replace(",l", "L")
        txt = txt.Replace(",m", "M")
        txt = txt.Replace(",n", "N")
        txt = txt.Replace(",o", "O")
        txt = txt.Replace(",p", "P")
        txt = txt.Replace(",q", "Q")
        txt = txt.Replace(",r", "R")
        txt = txt.Replace(",s", "S")
        txt = txt.Replace(",t", "T")
        txt = txt.Replace(",u", "U")
        txt = txt.Replace(",v", "V")
        txt = txt.Replace(",w", "W")
        txt = txt.Replace(",x", "X")
        txt = txt.Replace(",y", "Y")
        txt = txt.Replace(",z", "Z")
        ' A doubled comma becomes two spaces, and a backquote or a dot before a parenthesis gives
        ' square or curly brackets.
        txt = txt.Replace(",,", "  ")
        txt = txt.Replace("`(", "[")
        txt = txt.Replace("`)", "]")
        txt = txt.Replace(".(", "{")
        txt = txt.Replace(".)", "}")
        txt = txt.Replace(".,(", "{")
        txt = txt.Replace(".,)", "}")
        ' A space goes in before each line feed, so a relation at the end of a line still has a
        ' space on both sides for the next patterns: " .k" + LF becomes " = " + LF.
        txt = txt.Replace(vbLf, " " + vbLf)
        txt = txt.Replace(" .1 ", " > ")
        txt = txt.Replace(" .k ", " = ")
        txt = txt.Replace(" /.1 ", " /> ")
        txt = txt.Replace(" /.k ", " /= ")
        txt = txt.Replace(" ""k ", " < ")
        txt = txt.Replace(" /""k ", " /< ")
        d = txt
        len1 = tt.Length
        For i = 1 To len1
            d = d.Replace(Mid(tt, i, 1), "")
        Next
        ' d > "" holds for any non-empty string, so a single leftover character is enough to
        ' trigger conversion.
        If d > "" Then
            txt = brl2latex(txt)
            txt = NO_latex(txt)
        End If

        Return txt
    End Function

    ''' <summary>
    ''' Converts a braille ASCII math line into inline LaTeX wrapped in \( and \). It first maps
    ''' prefixes and braille signs to letters, brackets, relations and intermediate symbols such as
    ''' ÷ or ∠. It then applies the user table P_Brl2Latex and turns those symbols into LaTeX
    ''' commands. A final walk over the characters builds fractions, scripts, roots and over-marks
    ''' from paired markers, using flags to know which opener a later marker closes.
    ''' </summary>
    Public Function brl2latex(ByVal txt As String) As String
        Dim a, b, c, d As String
        Dim i, len1, i1, i2, i3, i4, i5, i6, i8, i9 As Integer
        i1 = 0
        ' The leading space and the two trailing spaces let space-bounded patterns match at both
        ' ends of the text. They also give the character walk below a neighbour on each side of
        ' every real character; the walk skips the first and last positions.
        txt = " " + txt + "  "
        txt = txt.Replace(" ~ ", " ～ ")
        txt = txt.Replace(" #", " ")
        txt = txt.Replace("-#", "-")
        txt = txt.Replace("_?", "?")
        txt = txt.Replace("_#", "#")
        txt = txt.Replace(";,a", "A")
        txt = txt.Replace(";,b", "B")
        txt = txt.Replace(";,c", "C")
        txt = txt.Replace(";,d", "D")
        txt = txt.Replace(";,e", "E")
        txt = txt.Replace(";,f", "F")
        txt = txt.Replace(";,g", "G")
        txt = txt.Replace(";,h", "H")
        txt = txt.Replace(";,i", "I")
        txt = txt.Replace(";,j", "J")
        txt = txt.Replace(";,k", "K")
        txt = txt.Replace(";,l", "L")
        txt = txt.Replace(";,m", "M")
        txt = txt.Replace(";,n", "N")
        txt = txt.Replace(";,o", "O")
        txt = txt.Replace(";,p", "P")
        txt = txt.Replace(";,q", "Q")
        txt = txt.Replace(";,r", "R")
        txt = txt.Replace(";,s", "S")
        txt = txt.Replace(";,t", "T")
        txt = txt.Replace(";,u", "U")
        txt = txt.Replace(";,v", "V")
        txt = txt.Replace(";,w", "W")
        txt = txt.Replace(";,x", "X")
        txt = txt.Replace(";,y", "Y")
        txt = txt.Replace(";,z", "Z")
        txt = txt.Replace(",a", "A")
        txt = txt.Replace(",b", "B")
        txt = txt.Replace(",c", "C")
        txt = txt.Replace(",d", "D")
        txt = txt.Replace(",e", "E")
        txt = txt.Replace(",f", "F")
        txt = txt.Replace(",g", "G")
        txt = txt.Replace(",h", "H")
        txt = txt.Replace(",i", "I")
        txt = txt.Replace(",j", "J")
        txt = txt.Replace(",k", "K")
        txt = txt.Replace(",l", "L")
        txt = txt.Replace(",m", "M")
        txt = txt.Replace(",n", "N")
        txt = txt.Replace(",o", "O")
        txt = txt.Replace(",p", "P")
        txt = txt.Replace(",q", "Q")
        txt = txt.Replace(",r", "R")
        txt = txt.Replace(",s", "S")
        txt = txt.Replace(",t", "T")
        txt = txt.Replace(",u", "U")
        txt = txt.Replace(",v", "V")
        txt = txt.Replace(",w", "W")
        txt = txt.Replace(",x", "X")
        txt = txt.Replace(",y", "Y")
        txt = txt.Replace(",z", "Z")
        txt = txt.Replace(",,", "  ")
        txt = txt.Replace("`(", "[")
        txt = txt.Replace("`)", "]")
        txt = txt.Replace(".(", "{")
        txt = txt.Replace(".)", "}")
        txt = txt.Replace(".,(", "{")
        txt = txt.Replace(".,)", "}")
        ' Relations match only with a space on each side, so the same braille pairs inside a word
        ' stay untouched. " .1: " is handled separately because the colon stops " .1 " from
        ' matching it.
        txt = txt.Replace(" .k ", " = ")
        txt = txt.Replace(" .1 ", " > ")
        txt = txt.Replace(" ""k ", " < ")
        txt = txt.Replace(" ""1 ", " : ")
        txt = txt.Replace(" /.k ", " /= ")
        txt = txt.Replace(" .1: ", " >= ")
        txt = txt.Replace(" ""k: ", " <= ")
        txt = txt.Replace(" `:.k ", " ~= ")
        ' "~.*" has to become ° before every remaining "*" turns into \times. "./" becomes ÷
        ' before the character walk, where "/" means a fraction divider.
        txt = txt.Replace("~.*", "°")
        txt = txt.Replace("c4c4", "c.c.")
        txt = txt.Replace("'''", "...")
        txt = txt.Replace("±", "+-")
        txt = txt.Replace("`*", "*")
        txt = txt.Replace("./", "÷")
        txt = txt.Replace("÷", "÷")
        txt = txt.Replace("`/", "∵")
        txt = txt.Replace(",*", "∴")
        txt = txt.Replace("`0", "%")
        txt = txt.Replace(" $p ", " ⊥ ")
        txt = txt.Replace(" $l ", " // ")
        txt = txt.Replace("$t ", "△")
        txt = txt.Replace("${ ", "∠")
        ' The user table runs after the braille signs have become plain symbols and before those
        ' symbols become LaTeX. Its entries can therefore match either form, and whatever it
        ' emits, such as a \Sigma marker, reaches the checks below.
        txt = P_取代字詞(txt, P_Brl2Latex)
        txt = txt.Replace(" = ", " = ")
        ' From here the intermediate symbols become LaTeX commands, each ending in a space so it
        ' does not run into the next letter: "a*b" becomes "a\times b".
        txt = txt.Replace(" ~= ", "\cong ")
        txt = txt.Replace("*", "\times ")
        txt = txt.Replace("÷", "\div ")
        txt = txt.Replace("<=", " \le ")
        txt = txt.Replace(">=", "\ge ")
        txt = txt.Replace("/=", "\ne ")
        txt = txt.Replace("+-", "\pm ")
        txt = txt.Replace("∵", "\because ")
        txt = txt.Replace("∴", "\therefore ")
        txt = txt.Replace(" ⊥ ", "\perp ")
        txt = txt.Replace(" // ", "\parallel ")
        txt = txt.Replace("△", "\triangle ")
        txt = txt.Replace("∠", "\angle ")
        txt = txt.Replace("°", "^\circ ")
        txt = txt.Replace("℃", "^\circ C")
        txt = txt.Replace("℉", "^\circ F")

        ' A summation marked by a quote before \Sigma becomes \sum\limits. The text after the
        ' first closing brace is wrapped in braces, with its last character dropped. "%" opens a
        ' subscript for the lower limit. "<" closes that subscript and opens the superscript when
        ' "%" was present, and only opens a superscript when it was not.
        If InStr(txt, """ \Sigma ") > 0 Then     '2019 SIGMA 開放內部有下標上標
            txt = txt.Replace("""" + " \Sigma ", "\sum\limits")
            len1 = txt.Length
            i9 = InStr(txt, "}")
            txt = Mid(txt, 1, i9) + " {" + Mid(txt, i9 + 1, len1 - i9 - 1) + "} "
            len1 = txt.Length
            i8 = InStr(txt, "%")
            txt = txt.Replace("%", "_{")
            If i8 > 0 Then
                txt = txt.Replace("<", "}^{")
            Else
                txt = txt.Replace("<", "^{")
            End If
            txt = txt.Replace(" \_{ ", "_{")
            txt = txt.Replace("^{{}", "^{")
        End If
        ' An integral, marked by a quote and an exclamation mark, gets the same limit handling as
        ' the summation above, using \int\limits.
        If InStr(txt, """!") > 0 Then
            txt = txt.Replace("""!", "\int\limits")
            len1 = txt.Length
            i9 = InStr(txt, "}")
            txt = Mid(txt, 1, i9) + " {" + Mid(txt, i9 + 1, len1 - i9 - 1) + "} "
            len1 = txt.Length
            i8 = InStr(txt, "%")
            txt = txt.Replace("%", "_{")
            If i8 > 0 Then
                txt = txt.Replace("<", "}^{")
            Else
                txt = txt.Replace("<", "^{")
            End If
            txt = txt.Replace(" \_{ ", "_{")
            txt = txt.Replace("^{{}", "^{")
        End If
        ' From here "~" is a superscript opener, just like "^", for the walk below.
        txt = txt.Replace("~", "^")
        ' The walk keeps the padded text in a and rebuilds txt one character at a time from the
        ' current and next characters. VB evaluates a For loop's end value once, so reusing i1 for
        ' searches inside the loop does not change how far it runs, while assigning i inside does
        ' skip characters.
        a = txt
        i1 = txt.Length
        txt = ""
        For i = 2 To i1 - 1
            b = Mid(a, i - 1, 1)
            c = Mid(a, i, 1)
            d = Mid(a, i + 1, 1)
            Select Case c
                ' A "?" followed directly by a non-space opens \frac and sets i2. "/" while i2 is
                ' 1 separates numerator from denominator, and "#" closes the fraction. "?1/2#"
                ' becomes "\frac{1}{2}", while a "?" before a space stays a question mark.
                Case "?" : If d > " " Then
                        txt = txt + "\frac{"
                        i2 = 1
                    Else
                        txt = txt + c
                    End If
                Case "/" : If i2 = 1 Or i2 = 1 Then txt = txt + "}{" Else txt = txt + c
                Case "#" : If i2 = 1 Then
                        txt = txt + "}"
                        i2 = 0
                    Else
                        txt = txt + c
                    End If
                ' A comma before ?, / or # is the complex-fraction form: ",?1,/2,#" becomes
                ' "\cfrac{1}{2}". The marker character is skipped by advancing i, and c is emptied
                ' so the two appends after it add nothing. A comma before anything else is copied
                ' once.
                Case "," : If d = "?" Then
                        txt = txt + "\cfrac{"
                        i = i + 1
                        i3 = 2
                        c = ""
                    End If
                    If d = "/" Then
                        txt = txt + "}{"
                        i = i + 1
                        i3 = 2
                        c = ""
                    End If
                    If d = "#" Then
                        txt = txt + "}"
                        i = i + 1
                        i3 = 0
                        c = ""
                    End If
                    If InStr("?/#", d) > 0 Then txt = txt + c
                    txt = txt + c
                ' "^" opens a superscript and every ";" opens a subscript; both set the single
                ' flag i5. The next space or quote closes whichever opened last, so "x^2 y"
                ' becomes "x^{2} y".
                Case "^" : i5 = 1 : txt = txt + "^{"
                Case ";" : If c > " " Then i5 = 1 : txt = txt + "_{" Else txt = txt + c
                Case " " : If i5 = 1 Then
                        txt = txt + "} "
                        i5 = 0
                    Else
                        txt = txt + c
                    End If
                ' With no script open, a quote starts an over-mark when one of the end markers
                ' begins within eight characters after it, so the marked text is at most seven
                ' characters. A quote followed by AB<:} becomes \overline{AB}, and the other
                ' markers give \overrightarrow, \overleftrightarrow, the arc form and \vec. i
                ' jumps to the marker's last character so the marker is not copied.
                Case """" : If i5 = 0 Then
                        i1 = InStr(i, a, "<:}")
                        If i1 - i > 0 And i1 - i < 9 Then
                            txt = txt + "\overline{" + Mid(a, i + 1, i1 - i - 1) + "}"
                            c = ""
                            i = i1 + 2
                        End If
                        i1 = InStr(i, a, "<$33o}")
                        If InStr(i, a, "<$33o}") > 0 Then
                            If i1 - i > 0 And i1 - i < 9 Then
                                txt = txt + "\overrightarrow{" + Mid(a, i + 1, i1 - i - 1) + "}"
                                c = ""
                                i = i1 + 5
                            End If
                        End If
                        i1 = InStr(i, a, "<${33}")
                        If InStr(i, a, "<${33}") > 0 Then
                            If i1 - i > 0 And i1 - i < 9 Then
                                txt = txt + "\overrightarrow{" + Mid(a, i + 1, i1 - i - 1) + "}"
                                c = ""
                                i = i1 + 5
                            End If
                        End If
                        i1 = InStr(i, a, "<${33o}")
                        If InStr(i, a, "<${33o}") > 0 Then
                            If i1 - i > 0 And i1 - i < 9 Then
                                txt = txt + "\overleftrightarrow {" + Mid(a, i + 1, i1 - i - 1) + "}"
                                c = ""
                                i = i1 + 6
                            End If
                        End If
                        i1 = InStr(i, a, "<$a}")
                        If InStr(i, a, "<$a}") > 0 Then
                            If i1 - i > 0 And i1 - i < 9 Then
                                txt = txt + "\overset{\frown} {" + Mid(a, i + 1, i1 - i - 1) + "}"
                                c = ""
                                i = i1 + 3
                            End If
                        End If
                        i1 = InStr(i, a, "<$33`o}")
                        If InStr(i, a, "<$33`o}") > 0 Then
                            If i1 - i > 0 And i1 - i < 9 Then
                                txt = txt + "\vec{" + Mid(a, i + 1, i1 - i - 1) + "}"
                                c = ""
                                i = i1 + 6
                            End If
                        End If
                        txt = txt + c
                    End If
                    ' With a script open, a quote closes it instead and is itself dropped.
                    If i5 = 1 Then
                        txt = txt + "} "
                        i5 = 0
                        c = ""
                    End If
                ' A "<" followed by a non-space opens a root with an index, and ">" then ends the
                ' index, so "<3>8}" becomes "\sqrt[3]{8}". Without an index, a ">" followed by a
                ' non-space opens a plain root, so ">2}" becomes "\sqrt{2}". "}" closes whichever
                ' root is open. Relations kept their surrounding spaces, so they are copied
                ' unchanged.
                Case "<" : If d > " " Then
                        i6 = 1
                        txt = txt + "\sqrt["
                    Else
                        txt = txt + c
                    End If
                Case ">" : If i6 = 1 Then
                        txt = txt + "]{"
                        c = ""
                    End If
                    If d > " " And i6 <> 1 Then
                        i4 = 1
                        txt = txt + "\sqrt{"
                        c = ""
                    End If
                    txt = txt + c
                Case "}" : If i4 = 1 Or i6 = 1 Then
                        txt = txt + "}"
                        If i4 = 1 Then i4 = 0
                        If i6 = 1 Then i6 = 0
                    Else
                        txt = txt + c
                    End If
                Case Else : txt = txt + c
            End Select
        Next
        ' Six passes each move one leading space from inside \( to before it, and six more move
        ' trailing spaces past \), so up to six spaces at either end end up outside the
        ' delimiters.
        txt = "\(" + txt + "\)"
        txt = txt.Replace("\( ", " \(")
        txt = txt.Replace("\( ", " \(")
        txt = txt.Replace("\( ", " \(")
        txt = txt.Replace("\( ", " \(")
        txt = txt.Replace("\( ", " \(")
        txt = txt.Replace("\( ", " \(")
        txt = txt.Replace(" \)", "\) ")
        txt = txt.Replace(" \)", "\) ")
        txt = txt.Replace(" \)", "\) ")
        txt = txt.Replace(" \)", "\) ")
        txt = txt.Replace(" \)", "\) ")
        txt = txt.Replace(" \)", "\) ")
        ' A number sign at the start of a line is dropped, and two passes of double to single
        ' space shrink runs of up to four spaces to one.
        txt = txt.Replace(vbLf + "#", vbLf)
        txt = txt.Replace("  ", " ")
        txt = txt.Replace("  ", " ")


        Return txt
    End Function
    ''' <summary>
    ''' Turns several lines into one LaTeX cases block. Every "{", every inline delimiter and the
    ''' paragraph tags are removed, each line feed becomes the row separator \\, and the whole is
    ''' wrapped in \(\begin{cases}...\end{cases}\). A separator left at the very start or end is
    ''' removed, so "a" + LF + "b" + LF gives \(\begin{cases}a\\b\end{cases}\).
    ''' </summary>
    Public Function brl2latex1(ByVal st As String) As String
        st = st.Replace("{", "")
        st = st.Replace("\(", "")
        st = st.Replace("\)", "")
        st = st.Replace("<p>", "")
        st = st.Replace("</p>", "")
        st = st.Replace(vbLf, "\\")
        st = "\(\begin{cases}" + st + "\end{cases}\)"
        st = st.Replace("\(\begin{cases}\\", "\(\begin{cases}")
        st = st.Replace("\\\end{cases}\)", "\end{cases}\)")
        Return st
    End Function

    ''' <summary>
    ''' Wraps text in a backslash on each side when it is longer than one character and either holds
    ''' any of the characters quote ? # ~ &gt; } or has its first ";" at positions 1 to 5. Otherwise
    ''' the text is returned unchanged. "x;y" is wrapped because ";" is at position 2, while
    ''' "abcdefg;" is not.
    ''' </summary>
    Public Function Auto_CH_latex(ByVal txt As String) As String
        Dim c, c1 As String
        Dim i, len1, ii As Integer
        c = """?#~>}"
        ii = 0
        len1 = c.Length
        For i = 1 To len1
            c1 = Mid(c, i, 1)
            If InStr(txt, c1) > 0 Then ii = 1
        Next
        If InStr(txt, ";") > 0 And InStr(txt, ";") < c.Length Then ii = 1
        If ii = 1 And txt.Length > 1 Then txt = "\" + txt + "\"
        Return txt
    End Function

    ''' <summary>
    ''' Tidies LaTeX made by brl2latex: it removes empty \(\) pairs, moves list labels out of
    ''' formulas, drops braces around single-digit scripts and unwraps formulas whose whole content
    ''' is listed in P_NOlatex.
    ''' </summary>
    Public Function NO_latex(ByVal txt As String) As String
        Dim i As Integer
        Dim len1 As Integer
        Dim st1, st2 As String
        txt = txt.Replace("\(\)", "")
        ' A label from (A) to (I) or (1) to (10) that sits just inside an opening \( after an
        ' indent moves in front of it, so "  \((B) x" becomes "  (B) \(x".
        txt = txt.Replace("  \((A) ", "  (A) \(")
        txt = txt.Replace("  \((B) ", "  (B) \(")
        txt = txt.Replace("  \((C) ", "  (C) \(")
        txt = txt.Replace("  \((D) ", "  (D) \(")
        txt = txt.Replace("  \((E) ", "  (E) \(")
        txt = txt.Replace("  \((F) ", "  (F) \(")
        txt = txt.Replace("  \((G) ", "  (G) \(")
        txt = txt.Replace("  \((H) ", "  (H) \(")
        txt = txt.Replace("  \((I) ", "  (I) \(")

        txt = txt.Replace("  \((1) ", "  (1) \(")
        txt = txt.Replace("  \((2) ", "  (2) \(")
        txt = txt.Replace("  \((3) ", "  (3) \(")
        txt = txt.Replace("  \((4) ", "  (4) \(")
        txt = txt.Replace("  \((5) ", "  (5) \(")
        txt = txt.Replace("  \((6) ", "  (6) \(")
        txt = txt.Replace("  \((7) ", "  (7) \(")
        txt = txt.Replace("  \((8) ", "  (8) \(")
        txt = txt.Replace("  \((9) ", "  (9) \(")
        txt = txt.Replace("  \((10) ", "  (10) \(")
        ' Braces around a single digit from 1 to 9 in a superscript or subscript are removed, so
        ' x^{2} becomes x^2; multi-digit contents and 0 keep their braces.
        txt = txt.Replace("^{1}", "^1")
        txt = txt.Replace("^{2}", "^2")
        txt = txt.Replace("^{3}", "^3")
        txt = txt.Replace("^{4}", "^4")
        txt = txt.Replace("^{5}", "^5")
        txt = txt.Replace("^{6}", "^6")
        txt = txt.Replace("^{7}", "^7")
        txt = txt.Replace("^{8}", "^8")
        txt = txt.Replace("^{9}", "^9")
        txt = txt.Replace("_{1}", "_1")
        txt = txt.Replace("_{2}", "_2")
        txt = txt.Replace("_{3}", "_3")
        txt = txt.Replace("_{4}", "_4")
        txt = txt.Replace("_{5}", "_5")
        txt = txt.Replace("_{6}", "_6")
        txt = txt.Replace("_{7}", "_7")
        txt = txt.Replace("_{8}", "_8")
        txt = txt.Replace("_{9}", "_9")
        txt = txt.Replace("^{1}", "^1")
        txt = txt.Replace("^{2}", "^2")
        txt = txt.Replace("^{3}", "^3")
        txt = txt.Replace("^{4}", "^4")
        txt = txt.Replace("^{5}", "^5")
        txt = txt.Replace("^{6}", "^6")
        txt = txt.Replace("^{7}", "^7")
        txt = txt.Replace("^{8}", "^8")
        txt = txt.Replace("^{9}", "^9")
        txt = txt.Replace("_{1}", "_1")
        txt = txt.Replace("_{2}", "_2")
        txt = txt.Replace("_{3}", "_3")
        txt = txt.Replace("_{4}", "_4")
        txt = txt.Replace("_{5}", "_5")
        txt = txt.Replace("_{6}", "_6")
        txt = txt.Replace("_{7}", "_7")
        txt = txt.Replace("_{8}", "_8")
        txt = txt.Replace("_{9}", "_9")
        ' P_NOlatex is read one character at a time. Each line, once its line feed is reached,
        ' names a formula whose \( \) wrapping is removed: a line "x" turns "\(x\)" back into "x".
        ' Text after the last line feed is ignored.
        len1 = P_NOlatex.Length
        st1 = ""
        For i = 1 To len1
            st2 = Mid(P_NOlatex, i, 1)
            If st2 = vbLf Then
                txt = txt.Replace("\(" + st1 + "\)", st1)
                st1 = ""
            Else
                st1 = st1 + st2
            End If
        Next
        Return txt
    End Function
    ''' <summary>
    ''' Joins hard-wrapped lines into paragraphs. A line feed followed by a space or an ideographic
    ''' space is kept as a paragraph start. One followed by a printable ASCII character becomes a
    ''' space, and one followed by anything else, such as a Chinese character, is dropped so the
    ''' lines join directly. Two line feeds in a row are kept as a blank line.
    ''' </summary>
    Public Function DOStoWin1(ByVal ST As String) As String 'DOS換行換成WIN換行
        'ST為來源DOS
        'STT為DOS換行轉換為WIN換行
        Dim ST1, ST2, STT As String
        Dim i As Integer
        ' Any runtime error jumps to L0 and returns the text built so far, so a failure gives a
        ' shortened result instead of an exception.
        On Error GoTo L0
        STT = ""
        ST = ST.Replace(vbCr, "")
        ST = ST.Replace(vbTab, " ")
        ' "ab" + LF + "cd" gives "ab cd", and "中" + LF + "文" gives "中文". "a" + LF + LF + "b" gives
        ' "a" + LF + LF + " b", because the second line feed is followed by "b" and becomes a
        ' space. A final line feed is dropped, since Mid past the end returns an empty string.
        For i = 1 To Len(ST)
            ST1 = Mid(ST, i, 1)
            ST2 = Mid(ST, i + 1, 1)
            If ST1 = vbLf Then
                If ST2 = " " Or ST2 = "　" Then
                    STT = STT + ST1
                End If
                ' This is a string comparison; under the default binary comparison it selects the
                ' characters from ! to ~.
                If ST2 > " " And ST2 <= "~" Then STT = STT + " "
            Else
                STT = STT + ST1
            End If
            If ST1 = vbLf And ST2 = vbLf Then STT = STT + vbLf + vbLf
        Next
        STT = STT.Replace(ChrW(&H3000), " ")             '中文空格轉變成ASC空格
        STT = STT.Replace(vbCr, "")
        ' Ten passes each remove one space before a line feed, clearing up to ten trailing spaces
        ' per line.
        For i = 1 To 10
            STT = STT.Replace(" " + vbLf, vbLf)
        Next
L0:
        Return STT
    End Function
    ''' <summary>
    ''' Joins lines the same way for text whose indentation is discarded. One leading line feed is
    ''' removed, spaces are collapsed and taken off line starts before joining, runs of blank lines
    ''' are cut to one, and a final line feed is restored if the input ended with one. Empty input,
    ''' or text whose first character sorts below a space, returns an empty string.
    ''' </summary>
    Public Function DOStoWin2(ByVal ST As String) As String 'DOS換行換成WIN換行
        'ST為來源DOS
        'STT為DOS換行轉換為WIN換行
        Dim ST1, ST2, STT As String
        Dim i As Long
        On Error GoTo L0
        STT = ""
        If Mid(ST, 1, 1) = vbLf Then ST = Mid(ST, 2, ST.Length - 1)
        If ST >= " " Then
            Dim i1 As Boolean
            If Mid(ST, ST.Length, 1) = vbLf Then
                i1 = True
            Else
                i1 = False
            End If
            ST = ST.Replace(vbCr, "")
            ST = ST.Replace(ChrW(&H3000), " ")             '中文空格轉變成ASC空格
            ' Thirty passes turn four spaces into one, then five passes turn two spaces into one.
            ' The second stage alone shrinks a run of up to 32 spaces to one; a run of 5 goes 3,
            ' 2, 1.
            For i = 1 To 30
                ST = ST.Replace("    ", " ")
            Next

            For i = 1 To 5                                '2個空格轉變成1個空格
                ST = ST.Replace("  ", " ")
            Next

            ' This removes the single space that collapsing leaves after a line feed. Single line
            ' feeds therefore become a space or vanish in the loop below, and blank lines are what
            ' remain as paragraph breaks.
            ST = ST.Replace(vbLf + " ", vbLf)
            For i = 1 To Len(ST)
                ST1 = Mid(ST, i, 1)
                ST2 = Mid(ST, i + 1, 1)
                If ST1 = vbLf Then
                    If ST2 = " " Or ST2 = "　" Then                  '換行+空格=空格
                        STT = STT + ST1
                    End If
                    If ST2 > " " And ST2 <= "~" Then STT = STT + " "
                Else
                    STT = STT + ST1
                End If
                If ST1 = vbLf And ST2 = vbLf Then STT = STT + vbLf + vbLf
            Next
            ' As in STautoTEST, five passes of three line feeds to two leave runs of up to 13 as
            ' one blank line.
            STT = STT.Replace(vbLf + vbLf + vbLf, vbLf + vbLf)
            STT = STT.Replace(vbLf + vbLf + vbLf, vbLf + vbLf)
            STT = STT.Replace(vbLf + vbLf + vbLf, vbLf + vbLf)
            STT = STT.Replace(vbLf + vbLf + vbLf, vbLf + vbLf)
            STT = STT.Replace(vbLf + vbLf + vbLf, vbLf + vbLf)
            ' i1 was recorded before the loop, which drops a final line feed because nothing
            ' follows it; this puts it back.
            If i1 = True Then
                STT = STT + vbLf '文後有空行
            Else
            End If
        End If
L0:
        Return STT
    End Function

    ''' <summary>
    ''' Marks paragraph starts in extracted text with a two-space indent, so later joining and
    ''' numbering code can tell them from wrapped lines. A line counts as a new paragraph when the
    ''' previous line ends in sentence punctuation. It also counts when it starts with a list
    ''' number, a heading word, a bullet symbol, an uppercase letter, a bracket or a similar lead
    ''' character, or when it contains "|". Any runtime error jumps to L0 and returns the text
    ''' rewritten so far.
    ''' </summary>
    Public Function PDF2WIN1(ByVal TXT As String) As String
        Dim ST1 As String
        Dim i1, i2 As Integer
        On Error GoTo L0
        TXT = TXT.Replace(vbCr, "")          '刪除CR
        TXT = TXT.Replace(ChrW(&H3000), " ") '轉換成半型空格
        ' Two passes remove up to two trailing spaces so the punctuation-before-line-feed patterns
        ' below can match.
        TXT = TXT.Replace(" " + vbLf, vbLf)
        TXT = TXT.Replace(" " + vbLf, vbLf)
        ' A "(˚C)" unit wrapped onto the next line is pulled back before the indent rules run;
        ' otherwise the rule for lines starting with "(" would treat it as a new paragraph.
        TXT = TXT.Replace(vbLf & "(˚C)", " " + "(˚C)")
        ' After sentence-ending punctuation, full-width or ASCII, the next line gets a two-space
        ' indent. Lines that were already indented end up with three or more spaces, which the
        ' passes at the end cut back to two.
        TXT = TXT.Replace("。" & vbLf, "。" & vbLf & "  ")
        TXT = TXT.Replace("！" + vbLf, "！" + vbLf + "  ")
        TXT = TXT.Replace("』" + vbLf, "』" + vbLf + "  ")
        TXT = TXT.Replace("？" + vbLf, "？" + vbLf + "  ")
        TXT = TXT.Replace("」" + vbLf, "」" + vbLf + "  ")
        TXT = TXT.Replace("）" + vbLf, "）" + vbLf + "  ")
        TXT = TXT.Replace("：" + vbLf, "：" + vbLf + "  ")
        TXT = TXT.Replace("." + vbLf, "." + vbLf + "  ")
        TXT = TXT.Replace("?" + vbLf, "?" + vbLf + "  ")
        TXT = TXT.Replace("!" + vbLf, "!" + vbLf + "  ")
        TXT = TXT.Replace(":" + vbLf, ":" + vbLf + "  ")
        TXT = TXT.Replace(";" + vbLf, ";" + vbLf + "  ")
        TXT = TXT.Replace(")" + vbLf, ")" + vbLf + "  ")
        TXT = TXT.Replace("""" + vbLf, """" + vbLf + "  ")
        ' A line starting with one space gets two, and one starting with two gets three, which is
        ' reduced later.
        TXT = TXT.Replace(vbLf & " ", vbLf & "  ")
        ' Indents list numbers from 1. to 100. at a line start. A line starting with "10." is not
        ' matched by the "1." pass because "0" follows the "1".
        For i1 = 1 To 100
            ST1 = CStr(i1) & "."
            TXT = TXT.Replace(vbLf & ST1, vbLf & "  " & ST1)
        Next
        TXT = TXT.Replace(vbLf + "（", vbLf + "  （")
        TXT = TXT.Replace(vbLf + "圖", vbLf & "  圖")
        TXT = TXT.Replace(vbLf + "表", vbLf & "  表")
        '中國字數字符號換行
        TXT = TXT.Replace(vbLf & "一、", vbLf & "  一、")
        TXT = TXT.Replace(vbLf & "二、", vbLf & "  二、")
        TXT = TXT.Replace(vbLf & "三、", vbLf & "  三、")
        TXT = TXT.Replace(vbLf & "四、", vbLf & "  四、")
        TXT = TXT.Replace(vbLf & "五、", vbLf & "  五、")
        TXT = TXT.Replace(vbLf & "六、", vbLf & "  六、")
        TXT = TXT.Replace(vbLf & "七、", vbLf & "  七、")
        TXT = TXT.Replace(vbLf & "八、", vbLf & "  八、")
        TXT = TXT.Replace(vbLf & "九、", vbLf & "  九、")
        TXT = TXT.Replace(vbLf & "十、", vbLf & "  十、")
        TXT = TXT.Replace(vbLf & "壹、", vbLf & "  壹、")
        TXT = TXT.Replace(vbLf & "貳、", vbLf & "  貳、")
        TXT = TXT.Replace(vbLf & "參、", vbLf & "  參、")
        TXT = TXT.Replace(vbLf & "肆、", vbLf & "  肆、")
        TXT = TXT.Replace(vbLf & "伍、", vbLf & "  伍、")
        TXT = TXT.Replace(vbLf & "陸、", vbLf & "  陸、")
        TXT = TXT.Replace(vbLf & "柒、", vbLf & "  柒、")
        TXT = TXT.Replace(vbLf & "捌、", vbLf & "  捌、")
        TXT = TXT.Replace(vbLf & "玖、", vbLf & "  玖、")
        TXT = TXT.Replace(vbLf & "拾、", vbLf & "  拾、")
        TXT = TXT.Replace(vbLf & "第一", vbLf & "  第一")
        TXT = TXT.Replace(vbLf & "第二", vbLf & "  第二")
        TXT = TXT.Replace(vbLf & "第三", vbLf & "  第三")
        TXT = TXT.Replace(vbLf & "第四", vbLf & "  第四")
        TXT = TXT.Replace(vbLf & "第五", vbLf & "  第五")
        TXT = TXT.Replace(vbLf & "第六", vbLf & "  第六")
        TXT = TXT.Replace(vbLf & "第七", vbLf & "  第七")
        TXT = TXT.Replace(vbLf & "第八", vbLf & "  第八")
        TXT = TXT.Replace(vbLf & "第九", vbLf & "  第九")
        TXT = TXT.Replace(vbLf & "第十", vbLf & "  第十")
        TXT = TXT.Replace(vbLf & "第 ", vbLf & "  第 ")
        TXT = TXT.Replace(vbLf & "表", vbLf & "  表")
        TXT = TXT.Replace(vbLf & "一 ", vbLf & "  一 ")
        TXT = TXT.Replace(vbLf & "二 ", vbLf & "  二 ")
        TXT = TXT.Replace(vbLf & "三 ", vbLf & "  三 ")
        TXT = TXT.Replace(vbLf & "四 ", vbLf & "  四 ")
        TXT = TXT.Replace(vbLf & "五 ", vbLf & "  五 ")
        TXT = TXT.Replace(vbLf & "六 ", vbLf & "  六 ")
        TXT = TXT.Replace(vbLf & "七 ", vbLf & "  七 ")
        TXT = TXT.Replace(vbLf & "八 ", vbLf & "  八 ")
        TXT = TXT.Replace(vbLf & "九 ", vbLf & "  九 ")
        TXT = TXT.Replace(vbLf & "十 ", vbLf & "  十 ")
        TXT = TXT.Replace(vbLf & "壹 ", vbLf & "  壹 ")
        TXT = TXT.Replace(vbLf & "貳 ", vbLf & "  貳 ")
        TXT = TXT.Replace(vbLf & "參 ", vbLf & "  參 ")
        TXT = TXT.Replace(vbLf & "肆 ", vbLf & "  肆 ")
        TXT = TXT.Replace(vbLf & "伍 ", vbLf & "  伍 ")
        TXT = TXT.Replace(vbLf & "陸 ", vbLf & "  陸 ")
        TXT = TXT.Replace(vbLf & "柒 ", vbLf & "  柒 ")
        TXT = TXT.Replace(vbLf & "捌 ", vbLf & "  捌 ")
        TXT = TXT.Replace(vbLf & "玖 ", vbLf & "  玖 ")
        TXT = TXT.Replace(vbLf & "拾 ", vbLf & "  拾 ")

        TXT = TXT.Replace(vbLf + "※", vbLf + "  ※")
        TXT = TXT.Replace(vbLf + "○", vbLf + "  ○")
        TXT = TXT.Replace(vbLf + "⊙", vbLf + "  ⊙")
        TXT = TXT.Replace(vbLf + "◎", vbLf + "  ◎")
        TXT = TXT.Replace(vbLf + "●", vbLf + "  ●")
        TXT = TXT.Replace(vbLf + "☆", vbLf + "  ☆")
        TXT = TXT.Replace(vbLf + "★", vbLf + "  ★")
        TXT = TXT.Replace(vbLf + "□", vbLf + "  □")
        TXT = TXT.Replace(vbLf + "■", vbLf + "  ■")
        TXT = TXT.Replace(vbLf + "◇", vbLf + "  ◇")
        TXT = TXT.Replace(vbLf + "◇", vbLf + "  ◇")
        TXT = TXT.Replace(vbLf + "◆", vbLf + "  ◆")

        TXT = TXT.Replace(vbLf + "圖" + "(", vbLf + "  圖" + "(")
        TXT = TXT.Replace(vbLf + "圖 ", vbLf + "  圖 ")
        TXT = TXT.Replace(vbLf + "表" + "(", vbLf + "  表" + "(")
        TXT = TXT.Replace(vbLf + "表 ", vbLf + "  表 ")
        TXT = TXT.Replace(vbLf + "第 ", vbLf + "  第 ")
        ' Character codes 65 to 90 are the ASCII capitals A to Z, so every line starting with one
        ' is indented as a paragraph start.
        For i1 = 65 To 90
            TXT = TXT.Replace(vbLf & Chr(i1), vbLf & "  " & Chr(i1))
        Next
        TXT = TXT.Replace(vbLf + "http", vbLf + "  http")
        TXT = TXT.Replace(vbLf + "www", vbLf + "  www")
        TXT = TXT.Replace(vbLf + "*", vbLf + "  *")
        TXT = TXT.Replace(vbLf + "(", vbLf + "  (")
        TXT = TXT.Replace(vbLf + "[", vbLf + "  [")
        TXT = TXT.Replace(vbLf + "{", vbLf + "  {")
        TXT = TXT.Replace(vbLf + "#", vbLf + "  #")
        TXT = TXT.Replace(vbLf + "-", vbLf + "  -")
        TXT = TXT.Replace(vbLf + "－", vbLf + "  －")
        TXT = TXT.Replace(vbLf + "=", vbLf + "  =")
        TXT = TXT.Replace(vbLf + "<", vbLf + "  <")
        TXT = TXT.Replace(vbLf + "/", vbLf + "  /")
        ' Indents each line that contains a "|". For each bar found from position 3 on, the
        ' backward scan finds the line feed before it and inserts two spaces after that line feed;
        ' i1 moves by 2 to allow for the insert. Each bar on a line adds two more spaces, which
        ' the passes below trim. When no bar is left, InStr returns 0, the +1 makes i1 1, and the
        ' loop ends.
        i1 = 2
        Do While i1 > 1
            i1 = InStr(i1 + 1, TXT, "|")
            If i1 > 0 Then
                For i2 = i1 - 1 To 2 Step -1
                    ST1 = Mid(TXT, i2, 1)
                    If ST1 = vbLf Then
                        TXT = Mid(TXT, 1, i2) & "  " & Mid(TXT, i2 + 1, TXT.Length - i2)
                        i1 = i1 + 2
                        Exit For
                    End If
                Next
            End If
            i1 = i1 + 1
        Loop
        TXT = TXT.Replace(vbLf & "(", vbLf & "  (")
        TXT = TXT.Replace(vbLf & vbTab, vbLf & "  " & vbTab)
        TXT = TXT.Replace(vbLf & """", vbLf + "  " + """")

        ' The first three passes each remove two spaces from a leading run of four or more, and
        ' the last three each remove one from a run of three or more. Indents of 2 to 11 spaces
        ' therefore end as exactly two; 11 goes 9, 7, 5, 4, 3, 2.
        TXT = TXT.Replace(vbLf + "    ", vbLf + "  ") '4空格換行->2空格
        TXT = TXT.Replace(vbLf + "    ", vbLf + "  ") '4空格換行->2空格
        TXT = TXT.Replace(vbLf + "    ", vbLf + "  ") '4空格換行->2空格
        TXT = TXT.Replace(vbLf + "   ", vbLf + "  ") '3空格換行->2空格
        TXT = TXT.Replace(vbLf + "   ", vbLf + "  ") '3空格換行->2空格
        TXT = TXT.Replace(vbLf + "   ", vbLf + "  ") '3空格換行->2空格
L0:
        Return TXT
    End Function

    ''' <summary>
    ''' Applies the P_other character table to TXT exactly as STautoTEST does. The first character
    ''' of each line is replaced by the rest of that line, in table order, and every line must be
    ''' non-empty and end in a line feed.
    ''' </summary>
    Public Function P_ohterCH(ByVal TXT As String) As String
        Dim i, I1 As Integer
        Dim ST1, ST2 As String
        For i = 1 To Len(P_other)
            I1 = InStr(i, P_other, vbLf)
            ST1 = Mid(P_other, i, 1)
            ST2 = Mid(P_other, i + 1, I1 - i - 1)
            TXT = TXT.Replace(ST1, ST2)
            i = I1
        Next
        Return TXT
    End Function

    ''' <summary>
    ''' Renumbers paragraphs starting from N. Existing "  k. " numbers are removed first, then "N. "
    ''' goes in after the first paragraph's indent, and each later paragraph, found as a blank line
    ''' followed by two spaces, gets the next number. With N = 5, "  alpha beta" + LF + LF + "
    ''' gamma delta" becomes "  5. alpha beta" + LF + LF + "  6. gamma delta".
    ''' </summary>
    Public Function P_autoNUM(ByVal TXT As String, ByVal N As Integer) As String
        Dim ST As String
        Dim i, j, len As Integer
        ST = ""
        j = N
        TXT = TXT.Replace(vbCr, "")
        i = 0
        ' Removing "  1. " before "  10. " is harmless because "  1. " needs a full stop right
        ' after the 1. The two spaces stay as the indent.
        For i = 1 To 300
            TXT = TXT.Replace("  " & i & ". ", "  ")
        Next
        i = 0
        ' Index 2 is the position right after a two-space indent; TXT shorter than two characters
        ' makes Insert throw.
        TXT = TXT.Insert(2, j & ". ")
        j = j + 1
        len = TXT.Length
        ' The scan stops ten characters before the end, so a paragraph that starts within the last
        ' ten characters is not numbered. len is refreshed after each insert, and i skips past the
        ' inserted number.
        While i < len - 10                  '須自動減
            ST = TXT.Substring(i, 4)
            If ST = vbLf + vbLf + "  " Then
                TXT = TXT.Insert(i + 4, j & ". ")
                len = TXT.Length
                j = j + 1
                i = i + 7
            End If
            i += 1
        End While
        Return TXT
    End Function

    ''' <summary>
    ''' Maps each of the 64 six-dot patterns of the Unicode braille block, U+2800 to U+283F, to one
    ''' ASCII character, giving the ASCII form the other converters read. U+2800, the empty cell,
    ''' becomes a space. Every output is ASCII and every search string is a braille character, so no
    ''' replacement can feed a later one and the order of the calls does not matter. Characters
    ''' outside that range, such as eight-dot patterns, pass through unchanged.
    ''' </summary>
    Public Function P_UNICODE2ASC(ByVal ST As String) As String
        ST = ST.Replace(ChrW(&H2800), " ")            ' 空白
        ST = ST.Replace(ChrW(&H2801), "a")
        ST = ST.Replace(ChrW(&H2802), "1")
        ST = ST.Replace(ChrW(&H2803), "b")
        ST = ST.Replace(ChrW(&H2804), "'")
        ST = ST.Replace(ChrW(&H2805), "k")
        ST = ST.Replace(ChrW(&H2806), "2")
        ST = ST.Replace(ChrW(&H2807), "l")
        ST = ST.Replace(ChrW(&H2808), "`")
        ST = ST.Replace(ChrW(&H2809), "c")
        ST = ST.Replace(ChrW(&H280A), "i")
        ST = ST.Replace(ChrW(&H280B), "f")
        ST = ST.Replace(ChrW(&H280C), "/")
        ST = ST.Replace(ChrW(&H280D), "m")
        ST = ST.Replace(ChrW(&H280E), "s")
        ST = ST.Replace(ChrW(&H280F), "p")
        ST = ST.Replace(ChrW(&H2810), """")
        ST = ST.Replace(ChrW(&H2811), "e")
        ST = ST.Replace(ChrW(&H2812), "3")
        ST = ST.Replace(ChrW(&H2813), "h")
        ST = ST.Replace(ChrW(&H2814), "9")
        ST = ST.Replace(ChrW(&H2815), "o")
        ST = ST.Replace(ChrW(&H2816), "6")
        ST = ST.Replace(ChrW(&H2817), "r")
        ST = ST.Replace(ChrW(&H2818), "~")
        ST = ST.Replace(ChrW(&H2819), "d")
        ST = ST.Replace(ChrW(&H281A), "j")
        ST = ST.Replace(ChrW(&H281B), "g")
        ST = ST.Replace(ChrW(&H281C), ">")
        ST = ST.Replace(ChrW(&H281D), "n")
        ST = ST.Replace(ChrW(&H281E), "t")
        ST = ST.Replace(ChrW(&H281F), "q")
        ST = ST.Replace(ChrW(&H2820), ",")
        ST = ST.Replace(ChrW(&H2821), "*")
        ST = ST.Replace(ChrW(&H2822), "5")
        ST = ST.Replace(ChrW(&H2823), "<")
        ST = ST.Replace(ChrW(&H2824), "-")
        ST = ST.Replace(ChrW(&H2825), "u")
        ST = ST.Replace(ChrW(&H2826), "8")
        ST = ST.Replace(ChrW(&H2827), "v")
        ST = ST.Replace(ChrW(&H2828), ".")
        ST = ST.Replace(ChrW(&H2829), "%")
        ST = ST.Replace(ChrW(&H282A), "{")
        ST = ST.Replace(ChrW(&H282B), "$")
        ST = ST.Replace(ChrW(&H282C), "+")
        ST = ST.Replace(ChrW(&H282D), "x")            'ppt 數學公式
        ST = ST.Replace(ChrW(&H282E), "!")
        ST = ST.Replace(ChrW(&H282F), "&")
        ST = ST.Replace(ChrW(&H2830), ";")
        ST = ST.Replace(ChrW(&H2831), ":")
        ST = ST.Replace(ChrW(&H2832), "4")
        ST = ST.Replace(ChrW(&H2833), "|")
        ST = ST.Replace(ChrW(&H2834), "0")
        ST = ST.Replace(ChrW(&H2835), "z")
        ST = ST.Replace(ChrW(&H2836), "7")
        ST = ST.Replace(ChrW(&H2837), "(")
        ST = ST.Replace(ChrW(&H2838), "_")
        ST = ST.Replace(ChrW(&H2839), "?")
        ST = ST.Replace(ChrW(&H283A), "w")
        ST = ST.Replace(ChrW(&H283B), "}")
        ST = ST.Replace(ChrW(&H283C), "#")
        ST = ST.Replace(ChrW(&H283D), "y")
        ST = ST.Replace(ChrW(&H283E), ")")
        ST = ST.Replace(ChrW(&H283F), "=")
        Return ST
    End Function
    ''' <summary>
    ''' The inverse of P_UNICODE2ASC: each of the 64 distinct ASCII characters in the table becomes
    ''' its braille pattern. Running this and then P_UNICODE2ASC returns the original text when it
    ''' holds only those characters. Replace is case-sensitive, so uppercase letters and other
    ''' unlisted characters stay as they are.
    ''' </summary>
    Public Function P_ASC2UNICODE(ByVal ST As String) As String
        ST = ST.Replace(" ", ChrW(&H2800))             ' 空白
        ST = ST.Replace("a", ChrW(&H2801))
        ST = ST.Replace("1", ChrW(&H2802))
        ST = ST.Replace("b", ChrW(&H2803))
        ST = ST.Replace("'", ChrW(&H2804))
        ST = ST.Replace("k", ChrW(&H2805))
        ST = ST.Replace("2", ChrW(&H2806))
        ST = ST.Replace("l", ChrW(&H2807))
        ST = ST.Replace("`", ChrW(&H2808))
        ST = ST.Replace("c", ChrW(&H2809))
        ST = ST.Replace("i", ChrW(&H280A))
        ST = ST.Replace("f", ChrW(&H280B))
        ST = ST.Replace("/", ChrW(&H280C))
        ST = ST.Replace("m", ChrW(&H280D))
        ST = ST.Replace("s", ChrW(&H280E))
        ST = ST.Replace("p", ChrW(&H280F))
        ST = ST.Replace("""", ChrW(&H2810))
        ST = ST.Replace("e", ChrW(&H2811))
        ST = ST.Replace("3", ChrW(&H2812))
        ST = ST.Replace("h", ChrW(&H2813))
        ST = ST.Replace("9", ChrW(&H2814))
        ST = ST.Replace("o", ChrW(&H2815))
        ST = ST.Replace("6", ChrW(&H2816))
        ST = ST.Replace("r", ChrW(&H2817))
        ST = ST.Replace("~", ChrW(&H2818))
        ST = ST.Replace("d", ChrW(&H2819))
        ST = ST.Replace("j", ChrW(&H281A))
        ST = ST.Replace("g", ChrW(&H281B))
        ST = ST.Replace(">", ChrW(&H281C))
        ST = ST.Replace("n", ChrW(&H281D))
        ST = ST.Replace("t", ChrW(&H281E))
        ST = ST.Replace("q", ChrW(&H281F))
        ST = ST.Replace(",", ChrW(&H2820))
        ST = ST.Replace("*", ChrW(&H2821))
        ST = ST.Replace("5", ChrW(&H2822))
        ST = ST.Replace("<", ChrW(&H2823))
        ST = ST.Replace("-", ChrW(&H2824))
        ST = ST.Replace("u", ChrW(&H2825))
        ST = ST.Replace("8", ChrW(&H2826))
        ST = ST.Replace("v", ChrW(&H2827))
        ST = ST.Replace(".", ChrW(&H2828))
        ST = ST.Replace("%", ChrW(&H2829))
        ST = ST.Replace("{", ChrW(&H282A))
        ST = ST.Replace("$", ChrW(&H282B))
        ST = ST.Replace("+", ChrW(&H282C))
        ST = ST.Replace("x", ChrW(&H282D))             'ppt 數學公式
        ST = ST.Replace("!", ChrW(&H282E))
        ST = ST.Replace("&", ChrW(&H282F))
        ST = ST.Replace(";", ChrW(&H2830))
        ST = ST.Replace(":", ChrW(&H2831))
        ST = ST.Replace("4", ChrW(&H2832))
        ST = ST.Replace("|", ChrW(&H2833))
        ST = ST.Replace("0", ChrW(&H2834))
        ST = ST.Replace("z", ChrW(&H2835))
        ST = ST.Replace("7", ChrW(&H2836))
        ST = ST.Replace("(", ChrW(&H2837))
        ST = ST.Replace("_", ChrW(&H2838))
        ST = ST.Replace("?", ChrW(&H2839))
        ST = ST.Replace("w", ChrW(&H283A))
        ST = ST.Replace("}", ChrW(&H283B))
        ST = ST.Replace("#", ChrW(&H283C))
        ST = ST.Replace("y", ChrW(&H283D))
        ST = ST.Replace(")", ChrW(&H283E))
        ST = ST.Replace("=", ChrW(&H283F))
        Return ST
    End Function
    ''' <summary>
    ''' Normalizes spacing in a typed math line. It puts one space on each side of = &lt; &gt; //
    ''' and ⊥, removes one space after ( and before ), and removes the spaces around a binary + or
    ''' -. It adds a space after each comma and between 、 and a following digit or sign.
    ''' </summary>
    Public Function P_mathspace(ByVal txt As String) As String
        txt = txt.Replace("( ", "(")
        txt = txt.Replace(" )", ")")
        txt = txt.Replace("[,", "[")
        txt = txt.Replace(" ]", "]")
        txt = txt.Replace("=", " = ")
        txt = txt.Replace("  =", " =")
        txt = txt.Replace("=  ", "= ")
        txt = txt.Replace(">", " > ")
        txt = txt.Replace("  <", " <")
        txt = txt.Replace("<  ", "< ")
        txt = txt.Replace("<", " < ")
        txt = txt.Replace("  <", " <")
        txt = txt.Replace("<  ", "< ")
        txt = txt.Replace("△", " △")
        txt = txt.Replace("△", " △")
        ' The ≠ ≦ ≧ conversions come after the =, < and > spacing, so their two-character results
        ' stay joined. Done earlier, "<=" would be split into " <  = ".
        txt = txt.Replace("±", "+-")
        txt = txt.Replace("≠", " /= ")
        txt = txt.Replace("≦", " <= ")
        txt = txt.Replace("≧", " >= ")
        txt = txt.Replace("△ ", " △")
        txt = txt.Replace("  △", " △")
        txt = txt.Replace("、1", "、 1")
        txt = txt.Replace("、2", "、 2")
        txt = txt.Replace("、3", "、 3")
        txt = txt.Replace("、4", "、 4")
        txt = txt.Replace("、5", "、 5")
        txt = txt.Replace("、6", "、 6")
        txt = txt.Replace("、7", "、 7")
        txt = txt.Replace("、8", "、 8")
        txt = txt.Replace("、9", "、 9")
        txt = txt.Replace("、0", "、 0")
        txt = txt.Replace("、-", "、 -")
        txt = txt.Replace("、+", "、 +")
        txt = txt.Replace("| 甲", "|甲")
        txt = txt.Replace("| 乙", "|乙")
        txt = txt.Replace("| 丙", "|丙")
        txt = txt.Replace("| 丁", "|丁")
        txt = txt.Replace("| 戊", "|戊")
        txt = txt.Replace("甲 |", "甲|")
        txt = txt.Replace("乙 |", "乙|")
        txt = txt.Replace("丙 |", "丙|")
        txt = txt.Replace("丁 |", "丁|")
        txt = txt.Replace("戊 |", "戊|")
        txt = txt.Replace("數 |", "數|")
        txt = txt.Replace("//", " // ")
        txt = txt.Replace("  //", " //")
        txt = txt.Replace("//  ", "// ")
        txt = txt.Replace("⊥", " ⊥ ")
        txt = txt.Replace("  ⊥", " ⊥")
        txt = txt.Replace("⊥  ", "⊥ ")
        ' Binary minus and plus lose their surrounding spaces. Four passes of double to single
        ' space then shrink runs of up to 16 spaces to one, and "()" gets a space back inside it.
        txt = txt.Replace(" - ", "-")
        txt = txt.Replace(" + ", "+")
        txt = txt.Replace(",", ", ")
        txt = txt.Replace(",  ", ", ")
        txt = txt.Replace("  ", " ")
        txt = txt.Replace("  ", " ")
        txt = txt.Replace("  ", " ")
        txt = txt.Replace("  ", " ")
        txt = txt.Replace("()", "( )")
        Return txt
    End Function

    ''' <summary>
    ''' Converts a line of ASCII math shorthand to inline LaTeX. Two-character markers take the
    ''' token that follows them, up to the next space, as their argument. a//b is a fraction,
    ''' &gt;&gt; a square root, == an overline, =&gt; and &lt;&gt; arrows, =/ a vector, =) an arc,
    ''' and ^^ and __ a braced superscript and subscript. The user table P_MathAscii runs between
    ''' the root and overline steps, and the result is wrapped in \( \) with its spacing cleaned.
    ''' </summary>
    Public Function P_Asci2Latex(ByVal ST As String) As String
        'http://oldfile.tyc.edu.tw/download/medium/mathlatex.pdf
        'http://ctex.org/documents/symbols/symbols.pdf
        'https://www.ntnu.edu.tw/math1/files/article/113/LaTeX.pdf
        'https://ftp.yzu.edu.tw/CTAN/info/short-math-guide/short-math-guide.pdf
        '\frac{分子}{分母}
        '\cfrac{分子}{分母} paper
        '\dfrac{分子}{分母} book用於行內公式
        ' \tfrac{分子}{分母} book用於行內公式
        On Error GoTo L0
        ' Any runtime error, such as a scan position below 1 passed to Mid, jumps to L0, so the
        ' partly converted text is still wrapped and cleaned.
        Dim ST2 As String
        Dim ST1 As String = ""
        Dim i As Integer
        Dim j As Integer = 0
        ' Padding gives every token a space on both sides, which the argument scans below use as
        ' boundaries. Four passes of double to single space shrink runs of up to 16 spaces to one.
        ST = " " & ST & " "
        ST = ST.Replace("  ", " ")
        ST = ST.Replace("  ", " ")
        ST = ST.Replace("  ", " ")
        ST = ST.Replace("  ", " ")
        ' " /// " is turned into \parallel before the fraction step, so the parallel sign is not
        ' read as "//".
        ST = ST.Replace(" /// ", " \parallel ")
        ST = ST.Replace(" /_\ ", " \triangle ")
        ST1 = ""
        Dim i1 As Integer
        Dim l1 As Integer = 0
        Dim m1 As Integer = 0
        i1 = 0
        ' Each marker is handled at most five times, always at its first occurrence, and a sixth
        ' stays as typed. For "//", the numerator runs back to the nearest space and the
        ' denominator forward to the next space, each within about 20 characters. " 1//2 " gives
        ' l1 = 1, i1 = 3 and m1 = 6, and becomes " \frac{1}{2}  ".
        For j = 1 To 5
            i1 = InStr(ST, "//")
            If i1 > 0 Then
                For i = i1 - 2 To i1 - 20 Step -1
                    ST1 = Mid(ST, i, 1)
                    If ST1 = " " Then Exit For
                Next
                l1 = i
                For i = i1 + 3 To i1 + 20
                    ST1 = Mid(ST, i, 1)
                    If ST1 = " " Then Exit For
                Next
                m1 = i
                If l1 > 0 And i1 > l1 And m1 > i1 Then
                    ST2 = Mid(ST, 1, l1) & "\frac{" & Mid(ST, l1 + 1, i1 - l1 - 1) & "}{" & Mid(ST, i1 + 2, m1 - i1 - 2) & "} " & Mid(ST, m1, ST.Length - m1 + 1)
                    ST = ST2
                End If
            End If
        Next
        ' The scan for the end of the argument starts at the marker itself, which is never a
        ' space, and stops at the next space, so " >>2 " becomes " \sqrt{2} ".
        For j = 1 To 5
            i1 = InStr(ST, ">>")
            If i1 > 0 Then
                For i = i1 To i1 + 20
                    ST1 = Mid(ST, i, 1)
                    If ST1 = " " Then Exit For
                Next
                m1 = i
                If i1 > 0 And m1 > 0 Then
                    ST2 = Mid(ST, 1, i1 - 1) & "\sqrt{" & Mid(ST, i1 + 2, m1 - i1 - 2) & "}" & Mid(ST, m1, ST.Length - m1 + 1)
                    ST = ST2
                    ST = ST.Replace("  ", " ")
                End If
            End If
        Next
        ' The user table runs after fractions and roots, so its entries meet \frac and \sqrt
        ' already in place, and before the over-marks, so its output can still use those markers.
        ST = P_取代字詞(ST, P_MathAscii)
        For j = 1 To 5
            ' The remaining markers follow the same pattern: the marker and its argument, up to
            ' the next space, become a LaTeX command with the argument in braces. " ==AB " becomes
            ' "  \overline{AB} ".
            i1 = InStr(ST, "==")
            If i1 > 0 Then
                For i = i1 To i1 + 20
                    ST1 = Mid(ST, i, 1)
                    If ST1 = " " Then Exit For
                Next
                m1 = i
                If i1 > 0 And m1 > 0 Then
                    ST2 = Mid(ST, 1, i1 - 1) & " \overline{" & Mid(ST, i1 + 2, m1 - i1 - 2) & "}" & Mid(ST, m1, ST.Length - m1 + 1)
                    ST = ST2
                End If
            End If
        Next
        For j = 1 To 5
            i1 = InStr(ST, "=>")
            If i1 > 0 Then
                For i = i1 To i1 + 20
                    ST1 = Mid(ST, i, 1)
                    If ST1 = " " Then Exit For
                Next
                m1 = i
                If i1 > 0 And m1 > 0 Then
                    ST2 = Mid(ST, 1, i1 - 1) & " \overrightarrow{" & Mid(ST, i1 + 2, m1 - i1 - 2) & "}" & Mid(ST, m1, ST.Length - m1 + 1)
                    ST = ST2
                End If
            End If
        Next
        For j = 1 To 5
            i1 = InStr(ST, "<>")
            If i1 > 0 Then
                For i = i1 To i1 + 20
                    ST1 = Mid(ST, i, 1)
                    If ST1 = " " Then Exit For
                Next
                m1 = i
                If i1 > 0 And m1 > 0 Then
                    ST2 = Mid(ST, 1, i1 - 1) & " \overleftrightarrow{" & Mid(ST, i1 + 2, m1 - i1 - 2) & "}" & Mid(ST, m1, ST.Length - m1 + 1)
                    ST = ST2
                End If
            End If
        Next
        For j = 1 To 5
            i1 = InStr(ST, "=/")
            If i1 > 0 Then
                For i = i1 To i1 + 20
                    ST1 = Mid(ST, i, 1)
                    If ST1 = " " Then Exit For
                Next
                m1 = i
                If i1 > 0 And m1 > 0 Then
                    ST2 = Mid(ST, 1, i1 - 1) & " \vec{" & Mid(ST, i1 + 2, m1 - i1 - 2) & "}" & Mid(ST, m1, ST.Length - m1 + 1)
                    ST = ST2
                End If
            End If
        Next
        For j = 1 To 5
            i1 = InStr(ST, "=)")
            If i1 > 0 Then
                For i = i1 To i1 + 20
                    ST1 = Mid(ST, i, 1)
                    If ST1 = " " Then Exit For
                Next
                m1 = i
                If i1 > 0 And m1 > 0 Then
                    ST2 = Mid(ST, 1, i1 - 1) & " \overset{\frown} {" & Mid(ST, i1 + 2, m1 - i1 - 2) & "}" & Mid(ST, m1, ST.Length - m1 + 1)
                    ST = ST2
                End If
            End If
        Next
        ' "^^" and "__" give braced scripts with no command name, so " x^^2 " becomes " x^{2} ".
        For j = 1 To 5
            i1 = InStr(ST, "^^")
            If i1 > 0 Then
                For i = i1 To i1 + 20
                    ST1 = Mid(ST, i, 1)
                    If ST1 = " " Then Exit For
                Next
                m1 = i
                If i1 > 0 And m1 > 0 Then
                    ST2 = Mid(ST, 1, i1 - 1) & "^{" & Mid(ST, i1 + 2, m1 - i1 - 2) & "}" & Mid(ST, m1, ST.Length - m1 + 1)
                    ST = ST2
                End If
            End If
        Next
        For j = 1 To 5
            i1 = InStr(ST, "__")
            If i1 > 0 Then
                For i = i1 To i1 + 20
                    ST1 = Mid(ST, i, 1)
                    If ST1 = " " Then Exit For
                Next
                m1 = i
                If i1 > 0 And m1 > 0 Then
                    ST2 = Mid(ST, 1, i1 - 1) & "_{" & Mid(ST, i1 + 2, m1 - i1 - 2) & "}" & Mid(ST, m1, ST.Length - m1 + 1)
                    ST = ST2
                End If
            End If
        Next
L0:
        ' The normal path and the error path both reach this point, so partly converted text is
        ' wrapped too.
        ST = " \(" & ST & "\) "
        ' A comma just before a closing brace moves outside it. Spaces just inside braces and
        ' delimiters are removed, a line feed just before \) moves after it, and runs of spaces
        ' shrink.
        ST = ST.Replace(" ,}", "}, ")
        ST = ST.Replace(",}", "},")
        ST = ST.Replace(" }", "}")
        ST = ST.Replace(" }", "}")
        ST = ST.Replace("{ ", "{")
        ST = ST.Replace("{ ", "{")
        ST = ST.Replace("  ", " ")
        ST = ST.Replace("  ", " ")
        ST = ST.Replace("  ", " ")
        ST = ST.Replace("  ", " ")
        ST = ST.Replace("  ", " ")
        ST = ST.Replace("  ", " ")
        ST = ST.Replace(vbLf & "\)", "\)" & vbLf)
        ST = ST.Replace(vbLf & " \)", " \)" & vbLf)
        ST = ST.Replace(vbLf & " ", vbLf)
        ST = ST.Replace("\( ", "\(")
        ST = ST.Replace("\( ", "\(")
        ST = ST.Replace(" \)", "\)")
        ST = ST.Replace(" \)", "\)")
        ST = ST.Replace("  ", " ")
        Return ST
    End Function
    ''' <summary>
    ''' Converts inline LaTeX back into braille ASCII math, largely the reverse of brl2latex. After
    ''' removing the \( \) delimiters and respacing relations, it rewrites environments into lines
    ''' of braille brackets. It then rewrites text, over-marks, fractions, scripts and roots into
    ''' the marker forms that brl2latex reads, applies P_latexBrl through P_Latex2brl1, and finishes
    ''' with bracket and number-sign rules. Each While loop repeats until its pattern is gone, so
    ''' every rewrite must remove the text it searches for.
    ''' </summary>
    Public Function P_Latex2brl(ByVal txt As String) As String
        Dim i, i1, i2, i3, m1 As Integer
        Dim ST1, ST2, ST3 As String
        P_Latex2brl = ""
        i1 = 0
        i2 = 0
        i3 = 0
        m1 = 0
        txt = txt.Replace("  ", " ")
        txt = txt.Replace("  ", " ")
        txt = txt.Replace("\(", "")
        txt = txt.Replace("\)", "")
        ' Relations first lose their spaces and then get exactly one on each side of their braille
        ' form, so "x = y" and "x=y" both give "x .k y".
        txt = txt.Replace("= ", "=")
        txt = txt.Replace(" =", "=")
        txt = txt.Replace("> ", ">")
        txt = txt.Replace(" >", ">")
        txt = txt.Replace("< ", "<")
        txt = txt.Replace(" <", "<")
        txt = txt.Replace("=", " .k ")
        txt = txt.Replace("<", " ""k ")
        txt = txt.Replace(">", " .1 ")
        ' The ^\circ forms become the braille degree sign before the script loops, which would
        ' otherwise read the ^ as a superscript. A C or F after the sign becomes the capital
        ' letter form.
        txt = txt.Replace("^\circ C", "~.* ;,c")
        txt = txt.Replace("^\circ F", "~.* ;,f")
        txt = txt.Replace("^\circ", "~.*""")
        txt = txt.Replace("^{\circ}", "~.*""")
        ' P_Latex2brl2 first removes doubled braces and the spaces before commands, so the brace
        ' counting below sees single-level groups.
        txt = P_Latex2brl2(txt)
        '\left[\begin{array}{cc} sdfasdfasdf \\ sdfasdfasdf\end{array}\right]
        i1 = 1
        ' Bracket arrays: the first opener and the first end marker after it are found, each row
        ' becomes its own line wrapped in `( and `), and every copy of the block is replaced. The
        ' loop ends when no end marker is left. If an end marker exists but the opener is missing,
        ' i1 is 0 and that ends the loop as well.
        While i1 > 0
            i1 = InStr(txt, "\left[\begin{array}{cc}")
            i2 = InStr(i1 + 2, txt, "\end{array}\right]")
            If i2 = 0 Then Exit While
            If i1 > 0 And i2 - i1 > 0 Then
                ' 18 is the length of "\end{array}\right]", so the end marker is included in the
                ' replaced span.
                ST2 = Mid(txt, i1, i2 + 18 - i1)
                ST1 = ST2.Replace("\\", "`)" & vbLf & "`(")
                ST1 = ST1.Replace("\left[\begin{array}{cc}", vbLf & "`(")
                ST1 = ST1.Replace("\end{array}\right]", "`)") + vbLf
                ST1 = ST1.Replace("  ", " ")
                ST1 = ST1.Replace("  ", " ")
                ST1 = ST1.Replace("  ", " ")
                ST1 = ST1.Replace("  ", " ")
                ST1 = ST1.Replace("  ", " ")
                ST1 = ST1.Replace("  ", " ")
                ST1 = ST1.Replace("  ", " ")
                ST1 = ST1.Replace("`( ", "`(")
                ST1 = ST1.Replace("`( ", "`(")
                ST1 = ST1.Replace("`( ", "`(")
                ST1 = ST1.Replace(" `)", "`)")
                ST1 = ST1.Replace(" `)", "`)")
                ST1 = ST1.Replace(" `)", "`)")
                ST1 = ST1.Replace(" `)", "`)")
                txt = txt.Replace(ST2, ST1)
            End If
        End While

        'line brl
        i1 = 1
        ' Bar arrays get the same handling, with each row becoming a line between "|" characters.
        While i1 > 0
            i1 = InStr(txt, "\left|\begin{array}{ll}")
            i2 = InStr(i1 + 2, txt, "\end{array}\right|")
            If i2 = 0 Then Exit While
            If i1 > 0 And i2 - i1 > 0 Then
                ST2 = Mid(txt, i1, i2 + 18 - i1)
                ST1 = ST2.Replace("\\", "|" + vbLf + "|")
                ST1 = ST1.Replace("\left|\begin{array}{ll}", vbLf + "|")
                ST1 = ST1.Replace("\end{array}\right|", "|") + vbLf
                ST1 = ST1.Replace("  ", " ")
                ST1 = ST1.Replace("  ", " ")
                ST1 = ST1.Replace("  ", " ")
                ST1 = ST1.Replace("  ", " ")
                ST1 = ST1.Replace("  ", " ")
                ST1 = ST1.Replace("  ", " ")
                ST1 = ST1.Replace("  ", " ")
                ST1 = ST1.Replace("| ", "|")
                ST1 = ST1.Replace("| ", "|")
                ST1 = ST1.Replace(" |", "|")
                ST1 = ST1.Replace(" |", "|")
                txt = txt.Replace(ST2, ST1)
            End If
        End While

        '\left\{\begin{array}{c} topic \end{array}\right.
        i1 = 1
        ST2 = ""
        ST1 = ""
        ' In a brace-opened array, each row starts with ".,(" on its own line, and the closing
        ' right delimiter is dropped.
        While i1 > 0
            i1 = InStr(txt, "\left\{\begin{array}{c}")
            i2 = InStr(i1 + 2, txt, "\end{array}\right.")
            If i2 = 0 Then Exit While
            If i1 > 0 And i2 - i1 > 0 Then
                ST2 = Mid(txt, i1, i2 + 18 - i1)
                ST1 = ST2.Replace("\\", vbLf & ".,(")
                ST1 = ST1.Replace("\left\{\begin{array}{c} ", ".,(")
                ST1 = ST1.Replace("\left\{\begin{array}{c}", ".,(")
                ST1 = ST1.Replace("\end{array}\right.", "")
                ST1 = ST1.Replace("  ", " ")
                ST1 = ST1.Replace("  ", " ")
                ST1 = ST1.Replace("  ", " ")
                ST1 = ST1.Replace("  ", " ")
                ST1 = ST1.Replace("  ", " ")
                ST1 = ST1.Replace("  ", " ")
                ST1 = ST1.Replace("  ", " ")
                ST1 = ST1.Replace(".,( ", ".,(")
                ST1 = ST1.Replace(" .,(", ".,(")
                txt = txt.Replace(ST2, ST1)
            End If
        End While

        '\begin{array}{c} 字串 \end{array}
        i1 = 1
        ' Any other array: rows split on " \\ " become lines and \hline is dropped. Bar-separated
        ' column specifications such as {|c|c|} are stripped one "|c" or "|r" per pass, for up to
        ' 20 columns, and the empty braces left behind are removed.
        While i1 > 0
            i1 = InStr(txt, "\begin{array}")
            i2 = InStr(i1 + 2, txt, "\end{array}")
            If i2 = 0 Then Exit While
            If i1 > 0 And i2 - i1 > 0 Then
                ST2 = Mid(txt, i1, i2 + 12 - i1)
                ST1 = ST2.Replace(" \\ ", vbLf)
                ST1 = ST1.Replace("\begin{array}", "")
                ST1 = ST1.Replace("\end{array}", "")
                ST1 = ST1.Replace(" \hline", " ")
                ST1 = ST1.Replace("\hline", " ")
                For i = 1 To 20
                    ST1 = ST1.Replace("{|c", "{")
                    ST1 = ST1.Replace("{|r", "{")
                Next
                ST1 = ST1.Replace("{}", "")
                ST1 = ST1.Replace("{|}", "")
                ST1 = ST1.Replace("  ", " ")
                ST1 = ST1.Replace("  ", " ")
                ST1 = ST1.Replace("  ", " ")
                ST1 = ST1.Replace("  ", " ")
                ST1 = ST1.Replace("  ", " ")
                txt = txt.Replace(ST2, ST1)
            End If
        End While

        '\begin{cases} topic1 \\ topic2 \end{cases}
        i1 = 1
        ' In a cases block, each row split on " \\ " starts a new line with ".,(".
        While i1 > 0
            i1 = InStr(txt, "\begin{cases}")
            i2 = InStr(i1 + 2, txt, "\end{cases}")
            If i2 = 0 Then Exit While
            If i1 > 0 And i2 - i1 > 0 Then
                ST2 = Mid(txt, i1, i2 + 12 - i1)
                ST1 = ST2.Replace(" \\ ", vbLf & ".,(")
                ST1 = ST1.Replace("\begin{cases}", ".,(")
                ST1 = ST1.Replace("\end{cases}", "")
                ST1 = ST1.Replace("  ", " ")
                ST1 = ST1.Replace("  ", " ")
                ST1 = ST1.Replace("  ", " ")
                ST1 = ST1.Replace("  ", " ")
                ST1 = ST1.Replace(".,( ", ".,(")
                ST1 = ST1.Replace(".,( ", ".,(")
                ST1 = ST1.Replace(".,( ", ".,(")
                txt = txt.Replace(ST2, ST1)
            End If
        End While
        '\text {I }
        i1 = 1
        ' \text {…} is replaced by its content: the seven characters of "\text {" and the closing
        ' brace are cut off, so "\text {cm}" becomes "cm". Only the form with a space before the
        ' brace is handled here; a "\text" still present is removed at the end.
        While i1 > 0
            i1 = InStr(txt, "\text {")
            i2 = InStr(i1 + 1, txt, "}")
            If i2 = 0 Then Exit While
            If i1 > 0 And i2 - i1 > 0 Then
                ST1 = Mid(txt, i1, i2 - i1 + 1)
                ST2 = Mid(ST1, 8, ST1.Length - 8)
                ST2 = ST2
                txt = txt.Replace(ST1, ST2)
            End If
        End While

        '\overline{MH}
        i1 = 1
        ' An over-mark becomes a quote, its content and the end marker that brl2latex's walk looks
        ' for, so \overline{MH} becomes a quote followed by MH<:}. The content runs up to the
        ' first closing brace after the command.
        While i1 > 0
            i1 = InStr(txt, "\overline{")
            i2 = InStr(i1 + 1, txt, "}")
            If i2 = 0 Then Exit While
            If i1 > 0 And i2 - i1 > 0 Then
                ST1 = Mid(txt, i1, i2 - i1 + 1)
                ST2 = Mid(ST1, 11, ST1.Length - 11)
                ST2 = """" + ST2 + "<:}"
                txt = txt.Replace(ST1, ST2)
            End If
        End While
        '\overleftrightarrow{MN}
        i1 = 1
        ' The two-way arrow, the right arrow and the vector below get the same rewrite, each with
        ' its own end marker.
        While i1 > 0
            i1 = InStr(txt, "\overleftrightarrow{")
            i2 = InStr(i1 + 1, txt, "}")
            If i2 = 0 Then Exit While
            If i1 > 0 And i2 - i1 > 0 Then
                ST1 = Mid(txt, i1, i2 - i1 + 1)
                ST2 = Mid(ST1, 21, ST1.Length - 21)
                ST2 = """" + ST2 + "<${33o}"
                txt = txt.Replace(ST1, ST2)
            End If
        End While
        '\overrightarrow{AB}
        i1 = 1
        While i1 > 0
            i1 = InStr(txt, "\overrightarrow{")
            i2 = InStr(i1 + 1, txt, "}")
            If i2 = 0 Then Exit While
            If i1 > 0 And i2 - i1 > 0 Then
                ST1 = Mid(txt, i1, i2 - i1 + 1)
                ST2 = Mid(ST1, 17, ST1.Length - 17)
                ST2 = """" + ST2 + "<$33o}"
                txt = txt.Replace(ST1, ST2)
            End If
        End While
        '\vec 向量
        i1 = 1
        While i1 > 0
            i1 = InStr(txt, "\vec{")
            i2 = InStr(i1 + 1, txt, "}")
            If i2 = 0 Then Exit While
            If i1 > 0 And i2 - i1 > 0 Then
                ST1 = Mid(txt, i1, i2 - i1 + 1)
                ST2 = Mid(ST1, 6, ST1.Length - 6)
                ST2 = """" + ST2 + "<$33`o}"
                txt = txt.Replace(ST1, ST2)
            End If
        End While
        '\overset{\frown}{AB}
        i1 = 1
        ' The search for the closing brace starts 18 characters in, past the brace that closes
        ' \frown, so \overset{\frown}{AB} becomes a quote followed by AB<$a}.
        While i1 > 0
            i1 = InStr(txt, "\overset{\frown}{")
            i2 = InStr(i1 + 18, txt, "}")
            If i2 = 0 Then Exit While
            If i1 > 0 And i2 - i1 > 0 Then
                ST1 = Mid(txt, i1, i2 - i1 + 1)
                ST2 = Mid(ST1, 18, ST1.Length - 18)
                ST2 = """" + ST2 + "<$a}"
                txt = txt.Replace(ST1, ST2)
            End If
        End While
        '\triangle{ABC}
        i1 = 1
        ' \triangle{ABC} becomes "$t ABC" and \angle{ABC} becomes "${ ABC", which brl2latex maps
        ' back to △ and ∠.
        While i1 > 0
            i1 = InStr(txt, "\triangle{")
            i2 = InStr(i1 + 1, txt, "}")
            If i2 = 0 Then Exit While
            If i1 > 0 And i2 - i1 > 0 Then
                ST1 = Mid(txt, i1, i2 - i1 + 1)
                ST2 = Mid(ST1, 11, ST1.Length - 11)
                ST2 = "$t " + ST2
                txt = txt.Replace(ST1, ST2)
            End If
        End While
        '\angle{ABC}
        i1 = 1
        While i1 > 0
            i1 = InStr(txt, "\angle{")
            i2 = InStr(i1 + 1, txt, "}")
            If i2 = 0 Then Exit While
            If i1 > 0 And i2 - i1 > 0 Then
                ST1 = Mid(txt, i1, i2 - i1 + 1)
                ST2 = Mid(ST1, 8, ST1.Length - 8)
                ST2 = "${ " + ST2
                txt = txt.Replace(ST1, ST2)
            End If
        End While

        '\frac{a}{b}
        i1 = 1
        ' This must run after the array and \overset conversions, because their openers also
        ' contain "}{". The forward scan counts braces to find the denominator's closing brace
        ' within 100 characters; the backward scan looks up to 50 characters for "\frac{".
        ' Example: \frac{1}{2} becomes ?1/2#. A "}{" that neither scan matches, such as the one in
        ' \cfrac{1}{2}, ends the conversion.
        While i1 > 0
            i1 = InStr(txt, "}{")
            If i1 > 0 Then
                i3 = 0
                m1 = 0
                i2 = 0
                For i = i1 + 2 To i1 + 100
                    ST1 = Mid(txt, i, 1)
                    If ST1 = "{" Then i3 = i3 - 1
                    If ST1 = "}" Then i3 = i3 + 1
                    If i3 = 1 Then
                        m1 = i
                        Exit For
                    End If
                Next
                For i = i1 To Math.Max(1, i1 - 50) Step -1
                    ST1 = Mid(txt, i, 6)
                    If ST1 = "\frac{" Then
                        i2 = i
                        Exit For
                    End If
                Next
                If i2 = 0 Or m1 = 0 Then Exit While
                ST1 = Mid(txt, i2, m1 - i2 + 1)
                ST2 = Mid(ST1, 1, ST1.Length - 1) + "#"
                ST2 = ST2.Replace("\frac{", "?")
                ST2 = ST2.Replace("}{", "/")
                txt = txt.Replace(ST1, ST2)
            End If
        End While
        '^{} 上標
        i1 = 1
        ' Braced superscripts: the closing brace is found by counting braces within 100
        ' characters, and the group becomes "~", the content and a quote, so x^{2} becomes x~2
        ' followed by a quote. Subscripts below take the same shape with ";".
        While i1 > 0
            i1 = InStr(txt, "^{")
            If i1 > 0 Then
                i3 = 0
                For i = i1 + 2 To i1 + 100
                    ST1 = Mid(txt, i, 1)
                    If ST1 = "{" Then i3 = i3 - 1
                    If ST1 = "}" Then i3 = i3 + 1
                    If i3 = 1 Then
                        m1 = i
                        Exit For
                    End If
                Next
                ST1 = Mid(txt, i1, m1 - i1 + 1)
                ST2 = ST1
                ST2 = Mid(ST1, 1, ST1.Length - 1) + """"
                ST2 = ST2.Replace("^{", "~")
                txt = txt.Replace(ST1, ST2)
            End If
        End While
        '__________________________  Latex 上標^01234567890 -----------------
        i1 = 1
        ' Bare scripts: "^" and the next character become "~", that character and a quote, so x^2
        ' becomes x~2 followed by a quote. When the next character is a backslash, only "^" is
        ' replaced, leaving the command intact. Each Replace changes every identical pair, and the
        ' loop runs until no "^" is left.
        While i1 > 0
            i1 = InStr(txt, "^")
            If i1 > 0 Then
                ST1 = Mid(txt, i1 + 1, 1)
                If ST1 <> "{" Then
                    ST2 = Mid(txt, i1, 2)
                    If ST1 = "\" Then
                        txt = txt.Replace(ST2, "~" + ST1)
                    Else
                        txt = txt.Replace(ST2, "~" + ST1 + """")
                    End If
                End If
            End If
        End While

        '____________________________________  Latex 下標_{1111} ---------------------
        i1 = 1
        While i1 > 0

            i1 = InStr(txt, "_{")
            If i1 > 0 Then
                i3 = 0
                For i = i1 + 2 To i1 + 100
                    ST1 = Mid(txt, i, 1)
                    If ST1 = "{" Then i3 = i3 - 1
                    If ST1 = "}" Then i3 = i3 + 1
                    If i3 = 1 Then
                        m1 = i
                        Exit For
                    End If
                Next
                ST1 = Mid(txt, i1, m1 - i1 + 1)
                ST2 = ST1
                ST2 = Mid(ST1, 1, ST1.Length - 1) + """"
                ST2 = ST2.Replace("_{", ";")
                txt = txt.Replace(ST1, ST2)
            End If
        End While
        ' The same bare-script rule for "_", using ";".
        i1 = 1
        While i1 > 0
            i1 = InStr(txt, "_")
            If i1 > 0 Then
                ST1 = Mid(txt, i1 + 1, 1)
                If ST1 <> "{" Then
                    ST2 = Mid(txt, i1, 2)
                    If ST1 = "\" Then
                        txt = txt.Replace(ST2, ";" + ST1)
                    Else
                        txt = txt.Replace(ST2, ";" + ST1 + """")
                    End If
                End If
            End If
        End While
        ' An indexed root moves its index in front, so "\sqrt[3]" becomes "<3\sqrt". After the
        ' next loop, "\sqrt[3]{8}" ends as "<3>8}", which brl2latex reads back as \sqrt[3]{8}.
        i1 = 1
        While i1 > 0
            i1 = InStr(txt, "\sqrt[")
            If i1 > 0 Then
                i2 = InStr(i1 + 6, txt, "]")
                ST1 = Mid(txt, i1, i2 - i1 + 1)
                ST2 = Mid(ST1, 6, ST1.Length - 5) + Mid(ST1, 1, 5)
                ST2 = ST2.Replace("[", "<")
                ST2 = ST2.Replace("]", "")
                txt = txt.Replace(ST1, ST2)
            End If
        End While
        '\sqrt[5342]{344} \sqrt{23}
        i1 = 1
        ' A plain root keeps its braced content and closing brace, and only "\sqrt{" becomes ">",
        ' so \sqrt{2} becomes >2}.
        While i1 > 0
            i1 = InStr(txt, "\sqrt{")
            If i1 > 0 Then
                i3 = 0
                For i = i1 + 6 To i1 + 100
                    ST1 = Mid(txt, i, 1)
                    If ST1 = "{" Then i3 = i3 - 1
                    If ST1 = "}" Then i3 = i3 + 1
                    If i3 = 1 Then
                        m1 = i
                        Exit For
                    End If
                Next
                ST1 = Mid(txt, i1, m1 - i1 + 1)
                ST2 = ST1
                ST2 = ST2.Replace("\sqrt{", ">")
                txt = txt.Replace(ST1, ST2)
            End If
        End While

        '---       .k   .1   "k  :1   /.k   ~= 大於大於等於等於小於小於等於等於不等於不等於
        '°日本角度  °UK角度 °a後面加上a是第一象限角b是第二象限角
        '後面加上c是第三象限角d是第四象限角
        txt = P_Latex2brl1(txt)
        txt = txt.Replace("\%", "%")
        txt = txt.Replace("\left", "")
        txt = txt.Replace("\right", "")
        txt = txt.Replace(" `) ", "`)")
        txt = txt.Replace("+ ", "+")
        txt = txt.Replace(" +", "+")
        txt = txt.Replace("`* ", "`*")
        txt = txt.Replace(" `*", "`*")
        txt = txt.Replace("./ ", "./")
        txt = txt.Replace(" ./", "./")
        txt = txt.Replace(" \\ ", vbLf + "  ")
        ' A digit directly before "?" gets an underscore before the "?", and the loop below puts
        ' an underscore before the next "#", so "2?1/3#" becomes "2_?1/3_#".
        For i = 0 To 9
            ST2 = CStr(i)
            txt = txt.Replace(ST2 + "?", ST2 + "_?")
        Next
        i1 = 1
        i2 = 1
        For i = 1 To txt.Length
            '中文1004#-下標小引號+#短數式
            i1 = InStr(i, txt, "_?")
            If i1 = 0 Then Exit For
            i2 = InStr(i1 + 1, txt, "#")
            If i1 > 0 And i2 - i1 > 0 Then txt = txt.Insert(i2 - 1, "_") '將_?移到#前
            If i2 = 0 Then Exit For
            i = i2
        Next
        ' Escaped braces become the braille brace forms, and all square brackets, escaped or not,
        ' become the braille bracket forms that brl2latex maps back.
        txt = txt.Replace("\{", ".(")
        txt = txt.Replace("\}", ".)")
        txt = txt.Replace("\[", "`(")
        txt = txt.Replace("\]", "`)")
        txt = txt.Replace("[", "`(")
        txt = txt.Replace("]", "`)")
        '1004中文latex轉換中文
        For i = 0 To 9
            ' A digit after a space, or after a space and a minus, gets the number sign. A
            ' subscripted number from 1 to 100 in the form ";n" plus a quote is reduced to the
            ' bare number.
            ST2 = CStr(i)
            txt = txt.Replace(" " + ST2, " #" + ST2)
            txt = txt.Replace(" -" + ST2, " -#" + ST2)
        Next
        For i = 1 To 100
            ST3 = CStr(i)
            '1004 中文latex (1)   ============
            txt = txt.Replace(";" + ST3 + """", ST3)
        Next

        ' A quote before a space is dropped because the space already ends the script or mark, and
        ' any "\text" left over is removed.
        txt = txt.Replace("""" + " ", " ")
        txt = txt.Replace("\text", "") '20180427
        Return txt
    End Function

    ''' <summary>
    ''' Applies the P_latexBrl table in the opposite direction from P_取代字詞. Each line is still split
    ''' at its first backslash, but the part after the backslash is searched for and replaced by the
    ''' part before it. Text after "===" is ignored, and the first line without a backslash ends the
    ''' table. A line with nothing after its backslash makes Replace throw, because .NET rejects an
    ''' empty search string.
    ''' </summary>
    Public Function P_Latex2brl1(ByVal txt As String) As String
        Dim i, i1, i2 As Integer
        Dim ST1, ST2 As String
        Dim st As String
        st = P_latexBrl
        st = st.Replace(vbCr, "")                  '去除ENTER
        i = InStr(st, "===")
        If i > 0 Then st = Mid(st, 1, i + 2)    '取 ==== 以前字串
        For i = 1 To Len(st)
            i2 = InStr(i, st, "\")
            i1 = InStr(i, st, vbLf)
            If Mid(st, i, 1) = "\" Or i2 = 0 Or i1 = 0 Then Exit For
            If i1 <= i2 Then Exit For            '跳過 省略符號
            ST1 = Mid(st, i, i2 - i)
            ST2 = Mid(st, i2 + 1, i1 - i2 - 1)
            txt = txt.Replace(ST2, ST1)
            i = i1
        Next
        txt = txt.Replace("  ", " ")
        Return txt
    End Function


    ''' <summary>
    ''' Prepares LaTeX for P_Latex2brl. It drops an empty root index, removes the space between a
    ''' digit or a closing brace and a following command, unwraps doubled braces after ^, _ and
    ''' \sqrt, and turns {\rm{n}} for n from 100 down to 1 into "(n)".
    ''' </summary>
    Public Function P_Latex2brl2(ByVal txt As String) As String
        Dim i As Integer
        Dim ST1, ST4, ST5 As String
        Dim i3, i4 As Integer
        ST1 = ""
        ST5 = ""
        ST4 = ""
        i3 = 0
        txt = txt.Replace("\sqrt[]", "\sqrt")
        For i = 0 To 9
            ST1 = CStr(i)
            txt = txt.Replace(ST1 + " " + "\", ST1 + "\")
        Next
        txt = txt.Replace("} " + "\", "}" + "\")
        '^{{オオ}}

        i3 = 1
        ' Each doubled group is unwrapped from its opener to the first "}}" after it, so ^{{ab}}
        ' becomes ^{ab}. The loop ends when no opener is left or when no "}}" follows one.
        While i3 > 0
            i3 = InStr(txt, "^{{")
            If i3 > 0 Then
                i4 = InStr(i3 + 3, txt, "}}")
                If i4 = 0 Then Exit While
                ST5 = Mid(txt, i3, i4 - i3 + 2)
                ST4 = ST5.Replace("^{{", "^{")
                ST4 = ST4.Replace("}}", "}")
                txt = txt.Replace(ST5, ST4)
            End If
        End While
        '_{{オオ}}
        i3 = 1
        While i3 > 0
            i3 = InStr(txt, "_{{")
            If i3 > 0 Then
                i4 = InStr(i3 + 3, txt, "}}")
                If i4 = 0 Then Exit While
                ST5 = Mid(txt, i3, i4 - i3 + 2)
                ST4 = ST5.Replace("_{{", "_{")
                ST4 = ST4.Replace("}}", "}")
                txt = txt.Replace(ST5, ST4)
            End If
        End While
        '\sqrt{{オオ}}
        i3 = 1
        While i3 > 0
            i3 = InStr(txt, "\sqrt{{")
            If i3 > 0 Then
                i4 = InStr(i3 + 3, txt, "}}")
                If i4 = 0 Then Exit While
                ST5 = Mid(txt, i3, i4 - i3 + 2)
                ST4 = ST5.Replace("\sqrt{{", "\sqrt{")
                ST4 = ST4.Replace("}}", "}")
                txt = txt.Replace(ST5, ST4)
            End If
        End While

        ' "{\rm{3}}3" and "{\rm{3}}" both become "(3)"; the first form also swallows the copy of
        ' the number written right after it.
        For i = 100 To 1 Step -1
            ST5 = CStr(i)
            txt = txt.Replace("{\rm{" + ST5 + "}}" + ST5, "(" + ST5 + ")")
            txt = txt.Replace("{\rm{" + ST5 + "}}", "(" + ST5 + ")")
        Next i
        Return txt
    End Function


    ''' <summary>
    ''' Wraps text in " \(" and "\) " when it holds any character outside the list in tt, the same
    ''' list brl2latexIQ uses. Otherwise the text comes back unchanged apart from the one leading
    ''' and two trailing spaces added first. "x=1" is wrapped because "=" is not listed, while
    ''' "12+3" is not.
    ''' </summary>
    Public Function math2latexIQ(ByVal txt As String) As String
        Dim tt, f As String
        Dim i, len1 As Integer
        tt = "  01234567890abcdedfghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWX.()#+- "
        txt = " " + txt + "  "
        f = txt
        len1 = tt.Length
        For i = 1 To len1
            f = f.Replace(Mid(tt, i, 1), "")
        Next
        If f > "" Then
            txt = " \(" & txt & "\) "
        End If

        Return txt
    End Function

End Module
