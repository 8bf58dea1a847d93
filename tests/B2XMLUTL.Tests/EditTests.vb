Imports System.Reflection

''' <summary>Editing the settings of a loaded XML file: the grids' double-clicks, attributes, hierarchy use, names, the replace window.</summary>
Public Class EditTests
    Implements IDisposable

    ' 段 rows: 0 doc, 1 sec, 2 title, 3 /title, 4 p, 5 /p, 6 p, 7 /p, 8 /sec, 9 sec, 10 title, 11 /title, 12 p, 13 /p, 14 /sec, 15 /doc; 字 rows: 0 em, 1 /em.
    Private Const Xml As String = "<?xml version=""1.0"" encoding=""UTF-8""?>" & vbLf & "<doc>" & vbLf &
        "<sec id=""1""><title>One</title><p>Hello <em lang=""en"">big</em> world</p><p>Second</p></sec>" & vbLf &
        "<sec id=""2""><title>Two</title><p>Third</p></sec>" & vbLf & "</doc>" & vbLf

    ' A subtree before two like secs. 段 rows: 0 doc, 1 front, 2 note, 3 /note, 4 /front, 5 sec, 6 h, 7 /h, 8 para, 9 /para, 10 /sec, 11 sec, … 17 /doc.
    Private Const Front As String = "<doc><front><note>n</note></front><sec><h>A</h><para>a</para></sec><sec><h>B</h><para>b</para></sec></doc>"

    ' Two paras after a subtree. 段 rows: 0 doc, 1 front, 2 note, 3 /note, 4 /front, 5 sec, 6 para, 7 /para, 8 para, 9 /para, 10 /sec, 11 /doc.
    Private Const Paras As String = "<doc><front><note>n</note></front><sec><para>a</para><para>b</para></sec></doc>"

    ' Several inline children. 段 rows: 0 doc, 1 p, 2 /p, 3 p, 4 /p, 5 /doc; 字 rows: 0 em, 1 /em, 2 b, 3 /b, 4 em, 5 i, 6 /i, 7 u, 8 /u, 9 /em.
    Private Const Several As String = "<doc><p>付録の段落。<em>注意</em>と<b kind=""x"">太字</b>です。</p><p>x<em>強<i>い</i>と<u>弱</u>い</em>。</p></doc>"

    ' Inline rows before the last ones. 段 rows: 0 doc, 1 a, 2 /a, 3 b, 4 /b, 5 /doc; 字 rows: 0 i, 1 /i.
    Private Const Tail As String = "<doc><a>x<i>y</i></a><b>y</b></doc>"

    Private Const Sty As String = "PARA 見出し {" & vbLf & "NEXT 本文" & vbLf & "}" & vbLf & "STYLE 太字 {" & vbLf & "}" & vbLf & "MACRO ruby(a,b) {" & vbLf & "}" & vbLf

    ''' <summary>Leaves no replace window and the hierarchy button as a new start finds it.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Closing the replace window and restoring g_PUSHName matter because a test can end after
        ' a start press, which leaves 階層終了 on UsedButton. The button-text checks in the next test
        ' start from this state.
        OnUi(Sub()
                 If g_ReplaceFormFlG Then g_frmRep.Close()
                 Main.UsedButton.Text = g_PUSHName
             End Sub)
    End Sub

    ''' <summary>Loads the test XML through File > New; returns its folder.</summary>
    Private Shared Function Load(Optional ByVal Text As String = Xml) As String
        ' Each load writes doc.xml into the folder NewFolder returns. That folder goes back to the
        ' caller so .sty, .mcd and .b2x files can sit beside it.
        Dim Folder As String = NewFolder()
        Dim XmlFile As String = WriteText(Folder, "doc.xml", Text)
        OnUi(AddressOf StartMain)
        ' The XML path goes to WithAnswers after the action, just as later calls hand it dialog
        ' results and paths. An empty list is expected back.
        Assert.Empty(WithAnswers(Sub() Handler(Main, "NewMenu_Click"), XmlFile))
        Return Folder
    End Function

    ''' <summary>Runs a private handler of Target.</summary>
    Private Shared Sub Handler(ByVal Target As Object, ByVal Name As String, Optional ByVal E As EventArgs = Nothing)
        ' NonPublic Or Instance is what lets GetMethod find private handlers such as
        ' NewMenu_Click. The handler is called as (sender = Target, e), with EventArgs.Empty when
        ' E is Nothing. A wrong name makes GetMethod return Nothing, and Invoke then throws.
        Target.GetType().GetMethod(Name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Target, {Target, If(E, EventArgs.Empty)})
    End Sub

    Private Shared Sub DoubleClick(ByVal Grid As String, ByVal Col As Integer, ByVal Row As Integer)
        ' "Dan" becomes DanDGV_CellDoubleClick. DataGridViewCellEventArgs takes the column first,
        ' so DoubleClick("Dan", 0, 1) is the tree column of row 1.
        Handler(Main, Grid & "DGV_CellDoubleClick", E:=New DataGridViewCellEventArgs(Col, Row))
    End Sub

    ''' <summary>Selects the 階層利用 cell of Row and presses a button of the 段 tab.</summary>
    Private Shared Sub Press(ByVal Row As Integer, Optional ByVal Button As String = "UsedButton")
        ' Column 3 is the 階層利用 column that Used reads. The button handler acts on this current
        ' cell.
        Main.DanDGV.CurrentCell = Main.DanDGV(3, Row)
        Handler(Main, Button & "_Click")
    End Sub

    ''' <summary>Sets Text as the replacement of Row of the 段 or 字 grid, through the replace window's 設定.</summary>
    Private Shared Sub SetRule(ByVal Grid As DataGridView, ByVal Row As Integer, ByVal Text As String)
        ' The text is set before the cell is chosen and 設定 is pressed. Column 5 on the 段 grid and
        ' column 4 on the 字 grid are the columns Col(1, 5) and Col(2, 4) read back as rules.
        g_frmRep.ReplaceTextBox.Text = Text
        Grid.CurrentCell = Grid(If(Grid Is Main.DanDGV, 5, 4), Row)
        g_frmRep.SetUpButton.PerformClick()
    End Sub

    ''' <summary>Loads Front, makes h and /h a block, folds front and marks the first sec's h to /para (grid rows 3 to 6).</summary>
    Private Shared Sub FoldAndMark()
        Load(Front)
        Assert.Empty(WithAnswers(
            Sub()
                Main.TabControl.SelectedIndex = 1
                ' The rule goes on rows 6 and 7 while front is still open, because folding row 1
                ' hides note and /note. After the fold, h and /para are rows 3 and 6.
                g_frmRep.ReplaceTextBox.Text = "<""H"">$1"
                Main.DanDGV.CurrentCell = Main.DanDGV(5, 6)
                ' Selecting /h together with h makes one block.
                ' ReplaceWindowSetsReleasesAndMarksOutOfScope shows such a pair as ● and ○ in
                ' column 4.
                Main.DanDGV(5, 7).Selected = True
                g_frmRep.SetUpButton.PerformClick()
                DoubleClick("Dan", 0, 1)
                Press(3) : Press(6)
            End Sub))
    End Sub

    ''' <summary>Types Text into Box, a character message each, as the keyboard does.</summary>
    Private Shared Sub Type(ByVal Box As TextBox, ByVal Text As String)
        ' &H102 is WM_CHAR. Sending it through WndProc lets the form's key handling refuse
        ' characters, which setting Text would bypass. For "(▼ -", all four are refused, so the
        ' box stays "" and four messages appear.
        For Each C As Char In Text
            GetType(TextBox).GetMethod("WndProc", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Box, {Message.Create(Box.Handle, &H102, New IntPtr(AscW(C)), IntPtr.Zero)})
        Next
    End Sub

    ''' <summary>Runs Act on form T once it shows (inside WithAnswers).</summary>
    Private Shared Sub WhenShown(Of T As Form)(ByVal Act As Action(Of T))
        ' A WinForms timer ticks on the UI thread, every 50 ms here, and only once it is started.
        ' Registering before the action that opens the form means polling is already running when
        ' the form appears.
        Dim Tick As New System.Windows.Forms.Timer() With {.Interval = 50}
        AddHandler Tick.Tick, Sub()
                                  ' Only a visible instance counts, so a hidden form of the same
                                  ' type left open is passed over.
                                  Dim F As T = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(X) X.Visible)
                                  If F Is Nothing Then Return
                                  ' The timer is disposed before Act runs. Otherwise, if Act's
                                  ' clicks pump messages, a later tick would find the same form
                                  ' and run Act a second time.
                                  Tick.Dispose()
                                  Act(F)
                              End Sub
        Tick.Start()
    End Sub

    ''' <summary>Once frmAttri shows (inside WithAnswers): adds its items to Items, ticks the first and presses 設定.</summary>
    Private Shared Sub TickFirstAttribute(ByVal Items As List(Of String))
        WhenShown(Of frmAttri)(
            Sub(F)
                ' The offered items are copied before the first one is ticked, so Items shows what
                ' the window listed.
                Items.AddRange(F.Attri_CheckList.Items.Cast(Of String))
                F.Attri_CheckList.SetItemChecked(0, True)
                F.SetButton.PerformClick()
            End Sub)
    End Sub

    ''' <summary>Column Col of grid 0 (基本), 1 (段) or 2 (字), full-width indents trimmed.</summary>
    Private Shared Function Col(ByVal Tab As Integer, ByVal C As Integer) As String()
        Dim Result As String() = Nothing
        OnUi(Sub() Result = {Main.BaseDGV, Main.DanDGV, Main.JiDGV}(Tab).Rows.Cast(Of DataGridViewRow).Select(Function(R) Convert.ToString(R.Cells(C).Value).Trim("　"c)).ToArray())
        Return Result
    End Function

    Private Shared Function Used() As String()
        ' Column 3 of the 段 grid holds the marks, such as ×, ○, ↑, "×(▼p)" and "p(▲p)".
        Return Col(1, 3)
    End Function

    Private Shared Function Names() As String()
        ' The names come in list order. After a rename, the new name sits after the older ones:
        ' {"title", "para"}.
        Return g_ALLKaisoNAMEList.Cast(Of String).ToArray()
    End Function

    <Fact>
    Public Sub BaseGridTogglesKindAndEndTagAndTheOtherGridsFollow()
        Load()
        Assert.Empty(WithAnswers(
            Sub()
                ' Base row 2 (title) is switched to 字, and the end-tag column of row 3 (p) becomes
                ' 省略可. As a result, the 段 grid loses the title rows and every /p, and the 字 grid
                ' gains the title pairs.
                DoubleClick("Base", 1, 2)
                DoubleClick("Base", 2, 3)
                Main.TabControl.SelectedIndex = 1
                ' The replace window is expected on the 段 tab here, and hidden again on the 基本 tab
                ' at the end.
                Assert.True(g_frmRep.Visible)
            End Sub))
        Assert.Equal({"段", "段", "字", "段", "字"}, Col(0, 1))
        Assert.Equal({"必須", "必須", "必須", "省略可", "必須"}, Col(0, 2))
        Assert.Equal({"- doc", "- sec", "p", "p", "/sec", "- sec", "p", "/sec", "/doc"}, Col(1, 0))
        OnUi(Sub() Main.TabControl.SelectedIndex = 2)
        Assert.Equal({"title", "/title", "em", "/em", "title", "/title"}, Col(2, 0))
        ' Back again; a tag with a hierarchy mark stays 段, with F_ErrCheck_Kihon's message.
        Dim Shown As List(Of String) = WithAnswers(
            Sub()
                DoubleClick("Base", 1, 2)
                DoubleClick("Base", 2, 3)
                Main.TabControl.SelectedIndex = 1
                ' With both changes undone, the 段 grid is back to 16 rows. Row 1 (sec) and row 8
                ' (/sec) are marked, so the 字 switch of sec asked for next is refused.
                Press(1) : Press(8)
                DoubleClick("Base", 1, 1)
                Main.TabControl.SelectedIndex = 2
            End Sub)
        Assert.StartsWith("「sec」は、階層利用の開始マーク「▼」", Assert.Single(Shown))
        Assert.Equal({"段", "段", "段", "段", "字"}, Col(0, 1))
        Assert.Equal({"em", "/em"}, Col(2, 0))
        ' The refused switch leaves sec a 段 tag, so all 16 rows stay.
        Assert.Equal(16, Col(1, 0).Length)
        OnUi(Sub()
                 Main.TabControl.SelectedIndex = 0
                 Assert.False(g_frmRep.Visible)
             End Sub)
    End Sub

    <Fact>
    Public Sub DanGridDoubleClicksFoldShowTextTickAttributesAndMarkHierarchy()
        Load()
        Dim Items As New List(Of String)
        Assert.Empty(WithAnswers(
            Sub()
                Main.TabControl.SelectedIndex = 1
                ' The first sec gets a rule before folding, so the folded row carries a 置換 that
                ' the second sec can copy.
                SetRule(Main.DanDGV, 1, "<""S"">")
                DoubleClick("Dan", 0, 1)
            End Sub))
        ' Folding row 1 shows "+ sec" and hides its seven rows. The second sec then moves up to
        ' row 2, and its 階層利用 cell reads －.
        Assert.Equal({"- doc", "+ sec", "- sec", "title", "/title", "p", "/p", "/sec", "/doc"}, Col(1, 0))
        Assert.Equal({"×", "－", "×", "×", "×", "×", "×", "×", "×"}, Used())
        ' Folded, the second sec's own attribute makes its 置換 (a copy of the first's) a rule of its own.
        Assert.Empty(WithAnswers(
            Sub()
                TickFirstAttribute(New List(Of String))
                ' Column 2 of row 2 is the second sec's 属性 cell. id="2" is ticked there through
                ' TickFirstAttribute.
                DoubleClick("Dan", 2, 2)
            End Sub))
        ' g_DanNo is indexed by unfolded 段 order, so index 9 is the second sec. Colour "0" is
        ' asserted, not the "1" that UnusedCancelsAStartOrRemovesARowOrAName shows for an unsaved
        ' copy of an earlier rule.
        Assert.Equal("0", g_XMLData(g_DanNo(9)).F16_CellColor)
        Dim Shown As List(Of String) = WithAnswers(
            Sub()
                DoubleClick("Dan", 0, 1)
                DoubleClick("Dan", 1, 2)
                ' Unfolded again, row 2 is title and row 4 is p. Column 1 double-clicks give "One"
                ' and "Hello big world".
                DoubleClick("Dan", 1, 4)
                TickFirstAttribute(Items)
                DoubleClick("Dan", 2, 1)
                Main.DanDGV.CurrentCell = Main.DanDGV(3, 4)
                ' A double-click on the 階層利用 cell of row 4 leaves ○ there and switches the button
                ' to 階層終了, just as a start press does.
                DoubleClick("Dan", 3, 4)
            End Sub)
        Assert.Equal(16, Col(1, 0).Length)
        ' The text of an element goes on after its inline child.
        Assert.Equal({"One", "Hello big world"}, Shown)
        Assert.Equal({"id=""1"""}, Items)
        Assert.Equal({"－", "id=""1""", "－", "－", "－"}, Col(1, 2).Take(5))
        Assert.Equal("id=""1""", g_XMLData(1).F7_Zokusei)
        Assert.Equal("○", Used()(4))
        OnUi(Sub() Assert.Equal("階層終了", Main.UsedButton.Text))
        ' ... and after the second one.
        Load(Several)
        ' The text of Several's first p is expected after both em and b.
        Assert.Equal({"付録の段落。注意と太字です。"}, WithAnswers(Sub() DoubleClick("Dan", 1, 1)))
    End Sub

    <Fact>
    Public Sub JiGridDoubleClicksShowTextAndTickAttributes()
        Load()
        Dim Items As New List(Of String)
        Dim Shown As List(Of String) = WithAnswers(
            Sub()
                Main.TabControl.SelectedIndex = 2
                ' Row 0 of the 字 grid is em. Column 1 gives its text, and column 2 opens the
                ' attribute window that ticks lang="en".
                DoubleClick("Ji", 1, 0)
                TickFirstAttribute(Items)
                DoubleClick("Ji", 2, 0)
            End Sub)
        Assert.Equal({"big"}, Shown)
        Assert.Equal({"lang=""en"""}, Items)
        Assert.Equal({"lang=""en""", "－"}, Col(2, 2))
        Assert.Equal("lang=""en""", g_XMLData(g_JINo(0)).F7_Zokusei)
        Load(Several)
        ' 字 row 4 is the second em, which holds i and u. Its text is read across both children as
        ' "強いと弱い".
        Assert.Equal({"強いと弱い"}, WithAnswers(Sub() DoubleClick("Ji", 1, 4)))
    End Sub

    <Fact>
    Public Sub StartAndEndMarkANamedRangeAndItsLikes()
        Load()
        Assert.Empty(WithAnswers(
            Sub()
                Main.TabControl.SelectedIndex = 1
                ' The start goes on the first p (row 4) and the end on the second /p (row 7). The
                ' second sec's single p pair, rows 12 and 13, takes the like marks.
                Press(4)
                Assert.Equal("階層終了", Main.UsedButton.Text)
                Press(7)
                Assert.Equal("利用する", Main.UsedButton.Text)
            End Sub))
        Assert.Equal({"×", "×", "×", "×", "×(▼p)", "p", "p", "p(▲p)", "×", "×", "×", "×", "×(▼p)", "p(▲p)", "×", "×"}, Used())
        Assert.Equal({"p"}, Names())
        ' g_DanNo(7) is the first sec's second /p. Its F17_KaisoName holds the name in brackets.
        Assert.Equal("(p)", g_XMLData(g_DanNo(7)).F17_KaisoName)
        Assert.Empty(WithAnswers(
            Sub()
                ' Rows 2 and 3 are the first title pair. Both secs' titles are marked, and title
                ' joins the names after p.
                Press(2) : Press(3)
            End Sub))
        Assert.Equal({"×(▼title)", "title(▲title)"}, Used().Skip(2).Take(2))
        Assert.Equal({"×(▼title)", "title(▲title)"}, Used().Skip(10).Take(2))
        Assert.Equal({"p", "title"}, Names())
        ' With a subtree folded above, as unfolded: the likes follow, and the block's /h takes the start.
        FoldAndMark()
        ' After FoldAndMark, rows 3 to 6 are h, /h, para and /para. The block continuation /h
        ' shows ↑, and the second sec repeats the pattern from row 9.
        Assert.Equal({"×(▼h)", "↑", "h", "h(▲h)", "×", "×", "×(▼h)", "↑", "h", "h(▲h)", "×", "×"}, Used().Skip(3))
        Assert.Equal("×(▼h)", g_XMLData(g_DanNo(7)).F15_KaisoUsed)
        ' Rows taken out of a range come back, with their likes, when a start is set on one and the end on a row still in it.
        Load()
        Assert.Empty(WithAnswers(
            Sub()
                Main.TabControl.SelectedIndex = 1
                ' Rows 1 and 8 mark the first sec. Rows 5 and 6 (second p, /p) are then taken out
                ' together.
                Press(1) : Press(8)
                Main.DanDGV.CurrentCell = Main.DanDGV(3, 5)
                Main.DanDGV(3, 6).Selected = True
                Handler(Main, "UnUsedButton_Click")
                ' The new start is on row 5, a row taken out, and the end is on row 4, a row still
                ' in the range. The expected marks show rows 5 and 6 back inside and the second
                ' sec fully marked.
                Press(5) : Press(4)
                Assert.Equal("利用する", Main.UsedButton.Text)
            End Sub))
        Assert.Equal({"×", "×(▼sec)", "sec", "sec", "sec", "sec", "sec", "sec", "sec(▲sec)", "×(▼sec)", "sec", "sec", "sec", "sec", "sec(▲sec)", "×"}, Used())
    End Sub

    <Fact>
    Public Sub HierarchyRefusals()
        Load()
        Dim Shown As List(Of String) = WithAnswers(
            Sub()
                Main.TabControl.SelectedIndex = 1
                ' The expected messages, in order, come from: the root row, the same row pressed
                ' twice, a press on folded row 1, and two selected cells. The UnUsed press in
                ' between only cancels the pending start.
                Press(0)
                Press(2) : Press(2)
                Press(2, "UnUsedButton")
                DoubleClick("Dan", 0, 1)
                Press(1)
                DoubleClick("Dan", 0, 1)
                Main.DanDGV.CurrentCell = Main.DanDGV(3, 2)
                Main.DanDGV(3, 3).Selected = True
                Handler(Main, "UsedButton_Click")
            End Sub)
        Assert.Equal({"ルートは階層指定できません。", "階層利用の開始と終了を同じ位置に設定できません。",
                      "ツリーが閉じられているタグの階層利用は設定できません。", "複数セルは処理できません。" & vbCrLf & "１つだけ選択してください。"}, Shown)
        Assert.All(Used(), Sub(U) Assert.Equal("×", U))
        Assert.Empty(Names())
    End Sub

    <Fact>
    Public Sub UnusedCancelsAStartOrRemovesARowOrAName()
        Load()
        Assert.Empty(WithAnswers(
            Sub()
                Main.TabControl.SelectedIndex = 1
                Press(2)
                ' UnUsed on the row of a pending start only cancels it. No range was made, so row
                ' 2 stays ×.
                Press(2, "UnUsedButton")
                Assert.Equal("利用する", Main.UsedButton.Text)
            End Sub))
        Assert.Equal("×", Used()(2))
        Assert.Empty(WithAnswers(
            Sub()
                Press(4) : Press(7)
                ' UnUsed on the middle row 5 of the p range removes that row alone. The start on
                ' row 4 and the end on row 7 keep their marks.
                Press(5, "UnUsedButton")
            End Sub))
        Assert.Equal({"×(▼p)", "×", "p", "p(▲p)"}, Used().Skip(4).Take(4))
        ' UnUsed on the start row asks whether to clear every range named p. DialogResult.Yes,
        ' handed to WithAnswers, accepts.
        Dim Shown As List(Of String) = WithAnswers(Sub() Press(4, "UnUsedButton"), DialogResult.Yes)
        Assert.StartsWith("「p」の階層利用を全て""利用しない""にしますか？", Assert.Single(Shown))
        Assert.All(Used(), Sub(U) Assert.Equal("×", U))
        ' Appending "" makes a Nothing name compare equal to "".
        Assert.All(g_XMLData, Sub(D) Assert.Equal("", D.F17_KaisoName & ""))
        Assert.Empty(Names())
        ' Folded above, as unfolded: a middle row, then the rows from the end down to the next block's start, with their likes.
        FoldAndMark()
        Assert.Empty(WithAnswers(
            Sub()
                Press(5, "UnUsedButton")
                Main.DanDGV.CurrentCell = Main.DanDGV(3, 6)
                ' Rows 6 to 9 are /para (the end), /sec, sec and h. Clearing them leaves the end
                ' row as "×(▲h)", and the second sec's block follows in the same way.
                For Each R As Integer In {7, 8, 9}
                    Main.DanDGV(3, R).Selected = True
                Next
                Handler(Main, "UnUsedButton_Click")
            End Sub))
        Assert.Equal({"×(▼h)", "↑", "×", "×(▲h)", "×", "×", "×(▼h)", "↑", "×", "×(▲h)", "×", "×"}, Used().Skip(3))
        ' Index 13 of unfolded 段 order is the second sec's /h, the row in that block that holds
        ' the start.
        Assert.Equal("×(▼h)", g_XMLData(g_DanNo(13)).F15_KaisoUsed)
        ' Folded above, the rows whose context changes are recoloured: a copy of an earlier rule is not saved (colour 1).
        Dim Colours As Func(Of String) = Function() String.Join("", g_DanNo.Select(Function(N) g_XMLData(N).F16_CellColor))
        Load(Paras)
        Assert.Empty(WithAnswers(
            Sub()
                Main.TabControl.SelectedIndex = 1
                SetRule(Main.DanDGV, 6, "<""P"">$1")
                ' Rows 6 and 7 get separate rules rather than a block. Folding front then moves
                ' the paras to rows 3 to 6, and the range runs from row 3 to row 5.
                SetRule(Main.DanDGV, 7, "<C />")
                DoubleClick("Dan", 0, 1)
                Press(3) : Press(5)
            End Sub))
        Assert.Equal("000000000000", Colours())
        Assert.Empty(WithAnswers(
            Sub()
                Main.DanDGV.CurrentCell = Main.DanDGV(3, 3)
                Main.DanDGV(3, 4).Selected = True
                Main.DanDGV(3, 5).Selected = True
                Handler(Main, "UnUsedButton_Click")
            End Sub))
        ' Clearing rows 3 to 5 leaves index 9, the second para's /para, with colour 1. It is the
        ' only row whose rule becomes an unsaved copy when its context changes.
        Assert.Equal("000000000100", Colours())
        ' The end of a range on a block start whose block runs to the last row: the block takes the change.
        Load(Tail)
        Assert.Empty(WithAnswers(
            Sub()
                Main.TabControl.SelectedIndex = 1
                g_frmRep.ReplaceTextBox.Text = "<C />"
                ' Rows 4 and 5 (/b and /doc) become one block, and that block runs to the last
                ' row.
                Main.DanDGV.CurrentCell = Main.DanDGV(5, 4)
                Main.DanDGV(5, 5).Selected = True
                g_frmRep.SetUpButton.PerformClick()
                Press(1) : Press(4)
                ' Clearing the end on row 4 moves the "×(▲a)" mark onto /doc, g_DanNo(5), which
                ' the block's ↑ row continues.
                Press(4, "UnUsedButton")
            End Sub))
        Assert.Equal({"×", "×(▼a)", "a", "a", "×(▲a)", "↑"}, Used())
        Assert.Equal("×(▲a)", g_XMLData(g_DanNo(5)).F15_KaisoUsed)
    End Sub

    <Fact>
    Public Sub RenameRefusesUsedNamesAndBlockedCharacters()
        Load()
        Dim Combo As String() = Nothing
        Dim Typed As String = Nothing
        Dim Shown As List(Of String) = WithAnswers(
            Sub()
                Main.TabControl.SelectedIndex = 1
                ' The presses set up two ranges, p (rows 4 to 7) and title (rows 2 and 3), so
                ' title is a name already in use.
                Press(4) : Press(7) : Press(2) : Press(3)
                Press(0, "CNameButton")
                ' Column 5 is not the 階層利用 column, which gives the second message.
                Main.DanDGV.CurrentCell = Main.DanDGV(5, 4)
                Handler(Main, "CNameButton_Click")
                WhenShown(Of frmKaiName)(
                    Sub(F)
                        Combo = F.KaisoTaisyoCombo.Items.Cast(Of String).ToArray()
                        ' All four characters are refused one by one, so Typed stays "" and the
                        ' first 設定 finds no new name. "title" is then refused as a name in use,
                        ' and "para" is accepted.
                        Type(F.KaisoNewNameText, "(▼ -")
                        Typed = F.KaisoNewNameText.Text
                        F.SetButton.PerformClick()
                        Type(F.KaisoNewNameText, "title")
                        F.SetButton.PerformClick()
                        F.KaisoNewNameText.Text = ""
                        Type(F.KaisoNewNameText, "para")
                        F.SetButton.PerformClick()
                    End Sub)
                ' Row 4 carries p, so the combo offers only {"p"}.
                Press(4, "CNameButton")
            End Sub)
        Assert.Equal({"「×」の階層名は変更できません。", "階層利用以外の列を選択している場合は、階層名の変更はできません。" & vbCrLf & "階層利用の列を選択してください。",
                      """(""は使用できません。", """▼""は使用できません。", """スペース""は使用できません。", """-""は使用できません。",
                      "変更後の階層名が指定されていません。", "既に使用されている階層名には変更できません。"}, Shown)
        Assert.Equal({"p"}, Combo)
        Assert.Equal("", Typed)
        Assert.Equal({"×(▼para)", "para", "para", "para(▲para)"}, Used().Skip(4).Take(4))
        Assert.Equal({"×(▼para)", "para(▲para)"}, Used().Skip(12).Take(2))
        Assert.Equal("(para)", g_XMLData(g_DanNo(7)).F17_KaisoName)
        Assert.Equal({"title", "para"}, Names())
    End Sub

    <Fact>
    Public Sub ReplaceWindowListsStylesAndInsertsItems()
        Dim Folder As String = Load()
        Dim StyFile As String = WriteText(Folder, "a.sty", Sty)
        ' Traced through GetStyFromDocument, "本文" and "終わり" are dropped. Neither is inside a
        ' block, ends with "{", contains MACRO or starts with STYLE. The renamed blocks, the NEXT
        ' line and the MACRO line are kept.
        Dim DocFile As String = WriteText(Folder, "a.mcd", "本文" & vbLf & Sty.Replace("見出し", "題").Replace("太字", "斜体") & "終わり" & vbLf)
        Dim Mcl As String = g_MYBasePath.Replace("\", "/") & "MCL一覧.txt"
        ' The blank line between the two entries turns into a third list item, "<C >", in the
        ' expected lists.
        File.WriteAllText(Mcl, "<C br>" & vbLf & vbLf & "<C np>" & vbLf)
        Dim Lists As New List(Of String)
        Try
            Assert.Empty(WithAnswers(
                Sub()
                    F_LoadMCLFile()
                    Main.TabControl.SelectedIndex = 1
                    ' StyFile and DocFile are handed to WithAnswers in the same order as the two
                    ' AbstButton presses.
                    For Each Chosen As String In {StyFile, DocFile}
                        Handler(g_frmRep, "AbstButton_Click")
                        For I As Integer = 0 To 3
                            g_frmRep.LeftComboBox.SelectedIndex = I
                            Lists.Add(String.Join(",", g_frmRep.LeftListBox.Items.Cast(Of String)))
                        Next
                    Next
                    With g_frmRep
                        .ReplaceTextBox.Text = ""
                        ' Left list item 4 is the fifth paragraph style. The document was loaded
                        ' last, so that item is <"題">.
                        .LeftComboBox.SelectedIndex = 0 : .LeftListBox.SelectedIndex = 4 : .LeftDownButton.PerformClick()
                        .RightComboBox.SelectedIndex = 3 : .RightListBox.SelectedIndex = 1
                        Handler(g_frmRep, "RightListBox_DoubleClick")
                        Main.DanDGV.CurrentCell = Main.DanDGV(5, 1)
                        ' Row 1 is sec, so the attribute buttons insert $ATTRVAL[sec/id] and
                        ' $ATTRS. Row 2 is title, so MojiButton adds $1.
                        .ZokuseiButton.PerformClick() : .ZokuCommentButton.PerformClick()
                        Main.DanDGV.CurrentCell = Main.DanDGV(5, 2)
                        .MojiButton.PerformClick()
                    End With
                End Sub, StyFile, DocFile))
        Finally
            ' The list file is removed and reloaded even when an assertion fails, so later tests
            ' see no MC list.
            File.Delete(Mcl)
            OnUi(AddressOf F_LoadMCLFile)
        End Try
        Dim Mc As String = "<C br>,<C np>,<C >"
        Assert.Equal({"<""標準"">,<""小組終了"">,<""組替え終了"">,<""組替え区切り"">,<""見出し"">", "<S 太字>", "<M ruby a,b>", Mc,
                      "<""標準"">,<""小組終了"">,<""組替え終了"">,<""組替え区切り"">,<""題"">", "<S 斜体>", "<M ruby a,b>", Mc}, Lists)
        OnUi(Sub() Assert.Equal("<""題""><C np>$ATTRVAL[sec/id]$ATTRS$1", g_frmRep.ReplaceTextBox.Text))
    End Sub

    <Fact>
    Public Sub ReplaceWindowSetsReleasesAndMarksOutOfScope()
        Load()
        Dim Shown As List(Of String) = WithAnswers(
            Sub()
                Main.TabControl.SelectedIndex = 1
                SetRule(Main.DanDGV, 2, "<""H"">$1")
                ' Only one overwrite question comes up, and DialogResult.Yes answers it. The
                ' expected columns show every p pair out of scope as a block, and the rule on row
                ' 10 applied to both titles.
                g_frmRep.OutSubjectButton.PerformClick()
                Main.DanDGV.CurrentCell = Main.DanDGV(5, 4)
                Main.DanDGV(5, 5).Selected = True
                g_frmRep.SetUpButton.PerformClick()
                SetRule(Main.DanDGV, 10, "<""T"">$1")
            End Sub, DialogResult.Yes)
        Assert.Equal({"設定済みのタグを上書きしますか？"}, Shown)
        ' Both titles take the rule, every p with its end tag becomes a block.
        Assert.Equal({"", "", "<""T"">$1", "", "【×】対象外", "↑", "【×】対象外", "↑", "", "", "<""T"">$1", "", "【×】対象外", "↑", "", ""}, Col(1, 5))
        Assert.Equal({"－", "●", "○", "●", "○"}, Col(1, 4).Skip(3).Take(5))
        Assert.Empty(WithAnswers(
            Sub()
                Main.DanDGV.CurrentCell = Main.DanDGV(5, 13)
                ' Releasing row 13, the ↑ row of the second sec's p block, and then the title on
                ' row 2 is expected to empty the whole 置換 and block columns.
                g_frmRep.ReleaseButton.PerformClick()
                Main.DanDGV.CurrentCell = Main.DanDGV(5, 2)
                g_frmRep.ReleaseButton.PerformClick()
                Main.TabControl.SelectedIndex = 2
                g_frmRep.ReplaceTextBox.Text = "<S B>$1"
                Main.JiDGV.CurrentCell = Main.JiDGV(4, 0)
                Main.JiDGV(4, 1).Selected = True
                ' On the 字 grid, rows 0 and 1 (em, /em) make one block, shown as ● and ○.
                g_frmRep.SetUpButton.PerformClick()
            End Sub))
        Assert.All(Col(1, 5), Sub(R) Assert.Equal("", R))
        Assert.All(Col(1, 4), Sub(B) Assert.Equal("－", B))
        Assert.Equal({"<S B>$1", "↑"}, Col(2, 4))
        Assert.Equal({"●", "○"}, Col(2, 3))
        ' The block is released; two 字 rules are not released at once, as on the 段 grid.
        Shown = WithAnswers(
            Sub()
                g_frmRep.ReleaseButton.PerformClick()
                SetRule(Main.JiDGV, 0, "<S 0>")
                SetRule(Main.JiDGV, 1, "<S 1>")
                Main.JiDGV(4, 0).Selected = True
                ' Two separate 字 rules are selected together, so the release is refused and both
                ' stay.
                g_frmRep.ReleaseButton.PerformClick()
            End Sub)
        Assert.Equal({"複数の設定を解除することはできません。"}, Shown)
        Assert.Equal({"<S 0>", "<S 1>"}, Col(2, 4))
    End Sub

    <Fact>
    Public Sub SavedTableCarriesTheRulesAndOpenBringsThemBack()
        Dim Folder As String = Load()
        Dim B2x As String = Path.Combine(Folder, "t.b2x")
        Assert.Empty(WithAnswers(
            Sub()
                Main.TabControl.SelectedIndex = 1
                TickFirstAttribute(New List(Of String))
                ' Row 9 is the second sec, so id="2" gives it a rule line of its own in the table.
                DoubleClick("Dan", 2, 9)
                Press(1) : Press(8)
                SetRule(Main.DanDGV, 2, "<""H"">$1")
                SetRule(Main.DanDGV, 9, "<""S"">$ATTRVAL[sec/id]")
                SetRule(Main.DanDGV, 4, g_TAISYOGAI)
                Main.TabControl.SelectedIndex = 2
                SetRule(Main.JiDGV, 0, "<S B>$1")
            End Sub))
        Dim Before As String()() = {Col(1, 2), Col(1, 3), Col(1, 5), Col(2, 4)}
        ' Yes answers the save question, and B2x is the file chosen. The final message is expected
        ' to report the saved table.
        Dim Shown As List(Of String) = WithAnswers(Sub() Handler(Main, "SaveMenu_Click"), DialogResult.Yes, B2x)
        Assert.StartsWith("テーブルを保存しました。", Shown.Last())
        Dim Table As String() = File.ReadAllLines(B2x)
        ' Rows inside the sec range are written with a "/ sec /" prefix. The out-of-scope p line
        ' starts with #. The range's start and end push and pop the context.
        For Each Rule As String In {"<""sec""><M sec> : { pushContext sec }", "<""sec""><M sec id=""2""> : <""S"">$ATTRVAL[sec/id]",
                                    "/ sec / <""title""><M title>$1 : <""H"">$1", "#/ sec / <""p""><M p>$1 : 【×】対象外",
                                    "/ sec / <""sec_end""><M sec_end> : { popContext }", "<M em>$1 : <S B>$1"}
            Assert.Contains(Rule, Table)
        Next
        Shown = WithAnswers(
            Sub()
                Handler(Main, "OpenMenu_Click")
                Main.TabControl.SelectedIndex = 1
            End Sub, DialogResult.No, B2x, Path.Combine(Folder, "doc.xml"))
        Assert.Equal({"現在設定中の内容を保存しますか？"}, Shown)
        Assert.Equal(Before, {Col(1, 2), Col(1, 3), Col(1, 5), Col(2, 4)})
    End Sub
End Class
