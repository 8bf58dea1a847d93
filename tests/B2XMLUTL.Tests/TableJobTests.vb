Imports System.Reflection

''' <summary>The main window's table jobs: New, Open, Save / Save As, the save prompt, tabs, Check.</summary>
Public Class TableJobTests
    Implements IDisposable

    ''' <summary>Leaves the temp folder empty, as the program's start does, the editor and no replace window.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' xUnit makes a new instance for each test and disposes it afterwards, so this reset runs
        ' after every test in the class.
        OnUi(Sub()
                 g_TextEditorPath = "Notepad"
                 ' The replace window is closed only while its flag is set. The tab test leaves
                 ' the window open.
                 If g_ReplaceFormFlG Then g_frmRep.Close()
                 ' Deleting and then recreating the folder leaves it existing and empty, which is
                 ' the state StartupTests asserts after StartMain.
                 F_DeleteDirectory(g_B2xmlUTLTempFolder)
                 F_MakeFolder(g_B2xmlUTLTempFolder)
             End Sub)
    End Sub

    ''' <summary>
    ''' String.Format fills {0} with the encoding name, and the document has no other braces. The
    ''' &amp;co; entity is declared only in doc.dtd, so its text appears only when the DTD is read.
    ''' The p with id="a" and the two em elements produce the rows expected in Tree and in the 字
    ''' grid.
    ''' </summary>
    Private Const Doc As String = "<?xml version=""1.0"" encoding=""{0}""?>" & vbLf & "<!DOCTYPE doc SYSTEM ""doc.dtd"">" & vbLf &
        "<doc><title>見出し</title><sec><title>節</title><p id=""a"">本文の<em>強調</em>です。</p>" & vbLf & "<p>二つ目<em>語</em></p></sec><p>結び&co;</p></doc>"

    ''' <summary>
    ''' VB has no "\t" escape, so the backslash-t pairs are turned into tabs by the final Replace.
    ''' The trailing "" makes the join end in a CRLF. The note lines and the strong rule match
    ''' nothing in Doc, and they are what Open later lists as unmatched.
    ''' </summary>
    Private Shared ReadOnly Table As String = String.Join(vbCrLf, {"# table", "doc\tp\ty", "title\tp\ty", "sec\tp\ty", "p\tp\ty", "em\tc\ty", "note\tp\ty", "",
        "<Para-rule>", "<""doc""><M doc> : <C doc>", "<""doc_end""><M doc_end> : <C /doc>",
        "<""sec""><M sec> : { pushContext sec }<C sec>", "<""sec_end""><M sec_end> : { popContext }<C /sec>",
        "/ sec / <""title""><M title>$1¶<""title_end""><M title_end> : <""節見出し"">$1", "<""title""><M title>$1 : <""見出し"">$1",
        "<""title_end""><M title_end> : <C />", "<""p""><M p id=""a"">$1 : <""本文A"">$1", "<""p""><M p>$1 : <""本文"">$1",
        "<""p_end""><M p_end> : <C />", "<""note""><M note>$1 : <""注"">$1", "</Para-rule>",
        "<Inline-rule>", "<M em>$1 : <S 強調>$1", "<M em_end> : <S>", "<M strong>$1 : <S 太字>$1", "</Inline-rule>", ""}).Replace("\t", vbTab)

    ''' <summary>Calls a frmMain handler as its menu does, answering its dialogs; returns the messages.</summary>
    Private Shared Function Run(ByVal Name As String, ParamArray Answers() As Object) As List(Of String)
        ' The menu handlers are private instance methods, so the lookup needs NonPublic Or
        ' Instance. Each handler is invoked with a Nothing sender and EventArgs.Empty. The answers
        ' (paths, Nothing, DialogResult values) feed its dialogs.
        Dim M As MethodInfo = GetType(frmMain).GetMethod(Name, BindingFlags.NonPublic Or BindingFlags.Instance)
        Return WithAnswers(Sub() M.Invoke(Main, New Object() {Nothing, EventArgs.Empty}), Answers)
    End Function

    ''' <summary>Each row of grid 0 (基本), 1 (段) or 2 (字) as its visible cells joined by "|".</summary>
    Private Shared Function Rows(ByVal Tab As Integer) As String()
        Dim Result As New List(Of String)
        OnUi(Sub()
                 ' Tab indexes this array: 0 is BaseDGV, 1 is DanDGV and 2 is JiDGV.
                 For Each R As DataGridViewRow In {Main.BaseDGV, Main.DanDGV, Main.JiDGV}(Tab).Rows
                     Result.Add(String.Join("|", R.Cells.Cast(Of DataGridViewCell).Where(Function(C) C.OwningColumn.Visible).Select(Function(C) Convert.ToString(C.Value).Trim("　"c))))
                 Next
             End Sub)
        Return Result.ToArray()
    End Function

    ''' <summary>A fresh start, a folder with the XML (and its DTD) and the table.</summary>
    Private Shared Function Prepare(Optional ByVal Enc As String = "utf-8") As String
        OnUi(AddressOf StartMain)
        Dim Folder As String = NewFolder()
        ' The XML bytes are written in the encoding its declaration names, so the shift_jis case
        ' really is Shift-JIS on disk.
        WriteText(Folder, "doc.xml", String.Format(Doc, Enc), Encoding.GetEncoding(Enc))
        WriteText(Folder, "doc.dtd", "<!ELEMENT doc ANY><!ENTITY co ""（完）"">")
        WriteText(Folder, "t.b2x", Table)
        Return Folder
    End Function

    ''' <summary>Lets the text editor record the file it is given; returns where the copy lands.</summary>
    Private Shared Function RecordEditor(ByVal Folder As String) As String
        Dim Copy As String = Path.Combine(Folder, "opened.txt")
        ' The script copies its first argument to opened.txt, so whatever file the program hands
        ' to the editor can be read back. chmod makes the script executable for /bin/sh.
        Dim Script As String = WriteText(Folder, "editor", "#!/bin/sh" & vbLf & "cp ""$1"" """ & Copy & """" & vbLf)
        Process.Start("chmod", "+x " & Script).WaitForExit()
        g_TextEditorPath = Script
        Return Copy
    End Function

    Private Shared Function Opened(ByVal Copy As String) As String
        ' Polls up to 100 times at 50 ms, about 5 seconds. Once the copy exists, it waits another
        ' 100 ms so cp can finish writing. If the copy never appears, ReadAllText throws
        ' FileNotFoundException.
        For I As Integer = 1 To 100
            If File.Exists(Copy) Then Threading.Thread.Sleep(100) : Exit For
            Threading.Thread.Sleep(50)
        Next
        Return File.ReadAllText(Copy)
    End Function

    ''' <summary>
    ''' These are the 14 段 rows for Doc in document order, with each start row followed later by its
    ''' "/" end row. doc and sec carry a "- " prefix, and the p with id="a" has ○ in its third
    ''' column. em is absent because it is a 字 tag.
    ''' </summary>
    Private Shared ReadOnly Tree() As String = {"- doc|無|－", "title|有|－", "/title|－|－", "- sec|無|－", "title|有|－", "/title|－|－", "p|有|○",
                                                 "/p|－|－", "p|有|－", "/p|－|－", "/sec|－|－", "p|有|－", "/p|－|－", "/doc|－|－"}

    <Theory>
    <InlineData("utf-8")>
    <InlineData("shift_jis")>
    Public Sub NewFillsTheGridsFromTheXml(ByVal Enc As String)
        Dim Folder As String = Prepare(Enc)
        Dim Xml As String = Path.Combine(Folder, "doc.xml")
        ' The only answer is the XML path for the file dialog, and no message may appear.
        Assert.Empty(Run("NewMenu_Click", Xml))
        Assert.Equal(New String() {"doc|段|必須", "title|段|必須", "sec|段|必須", "p|段|必須", "em|字|必須"}, Rows(0))
        ' With no table loaded, every 段 row gains "×|－|" and an empty replacement.
        Assert.Equal(Tree.Select(Function(R) R & "|×|－|").ToArray(), Rows(1))
        ' Each of the two em elements yields a start row and an end row.
        Assert.Equal(New String() {"em|有|－|－|", "/em|－|－|－|", "em|有|－|－|", "/em|－|－|－|"}, Rows(2))
        OnUi(Sub() Assert.Equal(g_AppliTitle & " - 新規[" & Xml & "]", Main.Text))
        ' A Shift-JIS file is read through a copy in this machine's ANSI code page (UTF-8), beside its DTD.
        Dim Temp As String = g_B2xmlUTLTempFolder.Replace("\", "/")
        ' The temp path is built with backslashes, which are turned into "/" before File.Exists is
        ' called. The copies must exist for shift_jis and must not exist for utf-8.
        Assert.Equal(Enc <> "utf-8", File.Exists(Temp & "ANSIXML.xml"))
        Assert.Equal(Enc <> "utf-8", File.Exists(Temp & "doc.dtd"))
        ' The DTD is read: its entity's text is in the element's content.
        Assert.Contains("結び（完）／■□■／", g_XMLData.Select(Function(D) D.F18_NaiyoSyosai))
    End Sub

    ''' <summary>
    ''' These are the columns the table adds to each Tree row, in the same order. The pushContext
    ''' and popContext rules mark sec's rows as ▼sec and ▲sec. The title inside sec matches the
    ''' two-tag "/ sec /" rule, so it starts a block (sec|●) and its /title continues it (↑|○|↑).
    ''' The outer title and the p rows match the single-tag rules.
    ''' </summary>
    Private Shared ReadOnly Merged() As String = {"×|－|<C doc>", "×|－|<""見出し"">$1", "×|－|<C />", "×(▼sec)|－|<C sec>", "sec|●|<""節見出し"">$1", "↑|○|↑",
        "×|－|<""本文A"">$1", "×|－|<C />", "×|－|<""本文"">$1", "×|－|<C />", "×(▲sec)|－|<C /sec>", "×|－|<""本文"">$1", "×|－|<C />", "×|－|<C /doc>"}

    <Fact>
    Public Sub OpenMergesTheTableAndOffersWhatMatchesNothing()
        Dim Folder As String = Prepare()
        Dim Copy As String = RecordEditor(Folder)
        ' The answers are, in order, the table, the XML, and Yes to showing the unmatched tags,
        ' which sends the list to the recording editor.
        Dim Shown As List(Of String) = Run("OpenMenu_Click", Path.Combine(Folder, "t.b2x"), Path.Combine(Folder, "doc.xml"), DialogResult.Yes)
        Assert.EndsWith("編集できないタグを表示しますか？", Assert.Single(Shown))
        Assert.Equal(New String() {"doc|段|必須", "title|段|必須", "sec|段|必須", "p|段|必須", "em|字|必須"}, Rows(0))
        ' After Open, the ○ of the p with id="a" is replaced by the attribute condition taken from
        ' the table.
        Assert.Equal(Tree.Zip(Merged, Function(T, M) T & "|" & M).Select(Function(R) R.Replace("p|有|○", "p|有|id=""a""")).ToArray(), Rows(1))
        Assert.Equal(New String() {"em|有|－|－|<S 強調>$1", "/em|－|－|－|<S>", "em|有|－|－|<S 強調>$1", "/em|－|－|－|<S>"}, Rows(2))
        OnUi(Sub() Assert.Equal(g_AppliTitle & " - t[" & Path.Combine(Folder, "doc.xml") & "]", Main.Text))
        ' Only the note basic line, the note paragraph rule and the strong inline rule are listed.
        ' A leading U+FEFF is trimmed before the comparison.
        Assert.Equal(String.Join(vbCrLf, {"note" & vbTab & "p" & vbTab & "y", "<Para-rule>", "<""note""><M note>$1 : <""注"">$1", "</Para-rule>",
                                          "<Inline-rule>", "<M strong>$1 : <S 太字>$1", "</Inline-rule>", ""}), Opened(Copy).TrimStart(ChrW(&HFEFF)))
        ' An inline block rule whose second tag names another attribute value matches nothing.
        Dim Nested As String = WriteText(Folder, "nested.xml", "<doc><p>y<b>z</b>w</p><p>x<em><b kind=""x"">c</b></em>v</p></doc>")
        ' The block rule needs em followed by a b with kind="y". The only b inside an em has
        ' kind="x", so the rule matches nothing.
        Dim Block As String = WriteText(Folder, "block.b2x", String.Join(vbCrLf, {"doc\tp\ty", "p\tp\ty", "b\tc\ty", "em\tc\ty", "<Para-rule>", "</Para-rule>", "<Inline-rule>", "<M em>$1<M b kind=""y"">$2 : <S E>$1$2", "</Inline-rule>", ""}).Replace("\t", vbTab))
        ' The first No answers the prompt to save the open table. The last No declines to show the
        ' unmatched tags.
        Run("OpenMenu_Click", DialogResult.No, Block, Nested, DialogResult.No)
        ' Rows 0 and 1 of 字 are the b of the first p. Rows 2 and 3 are the em and b of the second
        ' p, and both are left without a replacement.
        Assert.Equal(New String() {"em|無|－|－|", "b|有|○|－|"}, Rows(2).Skip(2).Take(2))
    End Sub

    <Fact>
    Public Sub SavedTableOpensToTheSameSettings()
        Dim Folder As String = Prepare()
        Dim Xml As String = Path.Combine(Folder, "doc.xml"), Saved As String = Path.Combine(Folder, "saved.b2x")
        ' Unset replacements: the grammar prompt, answered No, saves nothing.
        Run("NewMenu_Click", Xml)
        ' With the replacements unset, Save As gives one grammar prompt, and answering No writes
        ' nothing.
        Assert.StartsWith("設定内容に文法エラーもしくは、未設定の箇所があります。", Assert.Single(Run("SaveAsMenu_Click", DialogResult.No)))
        Run("OpenMenu_Click", DialogResult.No, Path.Combine(Folder, "t.b2x"), Xml, DialogResult.No)
        Dim Before() As String = Rows(1).Concat(Rows(2)).ToArray()
        ' Save As: keep the rules that match nothing, name the file.
        Assert.Equal("テーブルを保存しました。" & vbCrLf & vbCrLf & Saved, Run("SaveAsMenu_Click", DialogResult.Yes, Saved, DialogResult.OK).Last())
        OnUi(Sub() Assert.Equal(g_AppliTitle & " - saved[" & Xml & "]", Main.Text))
        ' Save overwrites the named table without asking for a name; this time without those rules.
        Assert.Equal(2, Run("SaveMenu_Click", DialogResult.No, DialogResult.OK).Count)
        Assert.DoesNotContain("note", File.ReadAllText(Saved))
        ' Saving again with Yes puts the note rules back, so the reopen below still finds rules
        ' that match nothing.
        Run("SaveAsMenu_Click", DialogResult.Yes, Saved, DialogResult.OK)
        Assert.Contains("<""note""><M note>$1 : <""注"">$1", File.ReadAllText(Saved))
        ' A fresh start leaves nothing to save, so Open asks no save prompt and its first answer
        ' is the table path.
        OnUi(Sub() StartMain())
        Run("OpenMenu_Click", Saved, Xml, DialogResult.No)
        Assert.Equal(Before, Rows(1).Concat(Rows(2)).ToArray())
        Assert.True(g_NonTagFLG)
        ' Only a basic line matches nothing: it is offered and kept; replacements keep their ':'.
        Dim Lone As String = WriteText(Folder, "lone.b2x", Table.Replace("<""note""><M note>$1 : <""注"">$1", "").Replace("<M strong>$1 : <S 太字>$1", "").
                                       Replace("<S 強調>$1", "<B:x>$1</B>").Replace("<""本文"">$1", "<""本文"">http://x/$1"))
        Assert.EndsWith("編集できないタグを表示しますか？", Run("OpenMenu_Click", DialogResult.No, Lone, Xml, DialogResult.No).Last())
        ' Rows(1)(11) is the p after sec. Substring(6) drops its first three cells "p|有|－|", which
        ' are exactly 6 characters.
        Assert.Equal({"×|－|<""本文"">http://x/$1", "em|有|－|－|<B:x>$1</B>"}, {Rows(1)(11).Substring(6), Rows(2)(0)})
        ' Yes keeps the unmatched basic line. The file is written over lone.b2x without a dialog.
        Assert.EndsWith("編集不可能なタグも保存しますか？", Run("SaveMenu_Click", DialogResult.Yes, DialogResult.OK)(0))
        Dim Kept() As String = File.ReadAllLines(Lone)
        For Each Line As String In {"note" & vbTab & "p" & vbTab & "y", "<M em>$1 : <B:x>$1</B>", "<""p""><M p>$1 : <""本文"">http://x/$1"}
            Assert.Contains(Line, Kept)
        Next
    End Sub

    <Fact>
    Public Sub SavePromptSavesDiscardsOrKeepsTheWindow()
        Dim Folder As String = Prepare()
        Dim B2x As String = Path.Combine(Folder, "t.b2x")
        ' Ask runs F_SaveKakunin(1) with the given answers and returns its Boolean result.
        Dim Ask As Func(Of Object(), Boolean) = Function(A)
                                                   Dim R As Boolean
                                                   WithAnswers(Sub() R = Main.F_SaveKakunin(1), A)
                                                   Return R
                                               End Function
        ' With nothing loaded and no answers, the prompt returns True.
        Assert.True(Ask({}))
        Run("OpenMenu_Click", B2x, Path.Combine(Folder, "doc.xml"), DialogResult.No)
        ' Cancel keeps the window and its table: closing is refused, New asks for no file.
        Dim Closing As New FormClosingEventArgs(CloseReason.UserClosing, False)
        ' The closing handler is invoked by reflection. Its one message, answered Cancel, must set
        ' Closing.Cancel.
        Assert.Equal("現在設定中の内容を保存しますか？", Assert.Single(WithAnswers(Sub() GetType(frmMain).GetMethod("frmMain_FormClosing", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Main, {Main, Closing}), DialogResult.Cancel)))
        Assert.True(Closing.Cancel)
        ' New shows its save prompt, and Cancel stops it there, so exactly one message appears and
        ' the XML answer goes unused.
        Assert.Single(Run("NewMenu_Click", DialogResult.Cancel, Path.Combine(Folder, "doc.xml")))
        Assert.Equal(14, Rows(1).Length)
        Assert.False(Ask({DialogResult.Cancel}))
        Assert.True(Ask({DialogResult.No}))
        ' No returns True and leaves the table file byte-for-byte as written by Prepare.
        Assert.Equal(Table, File.ReadAllText(B2x))
        ' Yes saves over the open table (dropping the rules that match nothing).
        Assert.True(Ask({DialogResult.Yes, DialogResult.No}))
        Assert.StartsWith("# DOCTYPE", File.ReadAllText(B2x).TrimStart(ChrW(&HFEFF)))
        Assert.DoesNotContain("note", File.ReadAllText(B2x))
    End Sub

    <Fact>
    Public Sub TabsRebuildAfterABasicChangeAndShowTheReplaceWindow()
        Dim Folder As String = Prepare()
        Run("NewMenu_Click", Path.Combine(Folder, "doc.xml"))
        OnUi(Sub()
                 ' 基本: p's end tag becomes optional (double-click on its 終了タグ cell).
                 GetType(frmMain).GetMethod("BaseDGV_CellDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Main, {Main.BaseDGV, New DataGridViewCellEventArgs(2, 3)})
                 Assert.Equal("省略可", Main.BaseDGV(2, 3).Value)
                 Assert.Equal(14, Main.DanDGV.Rows.Count)
                 ' A mouse click raises Click while the rebuild of SelectedIndexChanged waits in DoEvents.
                 Main.TabControl.BeginInvoke(New Action(Sub() GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Main.TabControl, {EventArgs.Empty})))
                 Main.TabControl.SelectedIndex = 1
                 Assert.Empty(Main.OwnedForms.OfType(Of frmProgress))
                 Assert.True(g_ReplaceFormFlG AndAlso g_frmRep.Visible)
             End Sub)
        ' The rebuild drops the three /p rows, leaving 11. Substring removes the last 5
        ' characters, "|×|－|", because the replacement is empty.
        Assert.Equal(Tree.Where(Function(R) Not R.StartsWith("/p")).ToArray(), Rows(1).Select(Function(R) R.Substring(0, R.Length - 5)).ToArray())
        OnUi(Sub()
                 Main.TabControl.SelectedIndex = 2
                 Assert.True(g_frmRep.Visible)
                 Assert.Equal(4, Main.JiDGV.Rows.Count)
                 Main.TabControl.SelectedIndex = 0
                 ' The replace window is visible on the 段 and 字 tabs and hidden on 基本.
                 Assert.False(g_frmRep.Visible)
             End Sub)
    End Sub

    Private Shared Function Selected(ByVal Grid As DataGridView) As Integer()
        ' Returns the distinct row indices of the selected cells in ascending order, so a row with
        ' several selected cells counts once.
        Return Grid.SelectedCells.Cast(Of DataGridViewCell).Select(Function(C) C.RowIndex).Distinct().OrderBy(Function(R) R).ToArray()
    End Function

    <Fact>
    Public Sub CheckSelectsTheFaultyRowsAndWritesItsReport()
        Dim Folder As String = Prepare()
        Run("OpenMenu_Click", Path.Combine(Folder, "t.b2x"), Path.Combine(Folder, "doc.xml"), DialogResult.No)
        Dim Copy As String = RecordEditor(Folder)
        OnUi(Sub()
                 ' The second </p> in sec and the second <em> get other replacements than their twins.
                 g_XMLData(g_DanNo(9)).F9_ReplaceText = "<C x>"
                 g_XMLData(g_JINo(2)).F9_ReplaceText = "<S 別>$1"
                 Main.TabControl.SelectedIndex = 1
                 ' Row 8 is current, so a search from below it reaches row 9 first.
                 Main.DanDGV.CurrentCell = Main.DanDGV(0, 8)
             End Sub)
        ' チェック実行 on 段, from below the selected row: row 9 differs from row 7.
        Dim Shown As List(Of String) = Run("CheckDoMenu_Click", DialogResult.Yes)
        Assert.Equal("同じ条件で「置換文字列」が異なる箇所があります。" & vbCrLf & "エラーの詳細を表示しますか？", Assert.Single(Shown))
        OnUi(Sub() Assert.Equal({9}, Selected(Main.DanDGV)))
        Dim Report As String = Opened(Copy)
        Assert.Contains("9　行目のタグ「/p」の置換文字列「<C x>」", Report)
        Assert.Contains("7　行目のタグ「/p」の置換文字列「<C />」", Report)
        ' With sec folded, from the selected row (the last p): its /p, on the opened grid; by チェック実行, then by チェック… through frmCheck.
        Dim Fold As Action = Sub() OnUi(Sub()
                                             ' Double-clicking row 3, which is sec, folds it. Row
                                             ' 4 then becomes current, and the check selects row
                                             ' 12 on the unfolded grid.
                                             GetType(frmMain).GetMethod("DanDGV_CellDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Main, {Main.DanDGV, New DataGridViewCellEventArgs(0, 3)})
                                             Main.DanDGV.CurrentCell = Main.DanDGV(0, 4)
                                         End Sub)
        Fold()
        Assert.Single(Run("CheckDoMenu_Click", DialogResult.No))
        OnUi(Sub() Assert.Equal({12}, Selected(Main.DanDGV)))
        Fold()
        Run("Check2Menu_Click")
        Dim Check As frmCheck = Nothing
        ' Press clicks frmCheck's run button by reflection, using the options its radio buttons
        ' select.
        Dim Press As Func(Of Object, List(Of String)) = Function(A) WithAnswers(Sub() GetType(frmCheck).GetMethod("CheckDoButton_Click", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Check, {Nothing, EventArgs.Empty}), A)
        OnUi(Sub()
                 Check = Main.OwnedForms.OfType(Of frmCheck).Single()
                 ' While frmCheck is open, Main is disabled. It is enabled again once frmCheck
                 ' closes.
                 Assert.False(Main.Enabled)
                 Check.CheckNowRadio.Checked = True
             End Sub)
        Assert.StartsWith("同じ条件で「置換文字列」が異なる箇所があります。", Assert.Single(Press(DialogResult.No)))
        ' From the top: on 段 a block whose rows differ in context, then on 字.
        OnUi(Sub()
                 Assert.Equal({12}, Selected(Main.DanDGV))
                 Assert.Equal(14, Main.DanDGV.Rows.Count)
                 Check.CheckSentoRadio.Checked = True
                 ' Row 5 continues the block that row 4 starts under the context sec. Setting its
                 ' context to × makes the two rows differ, and the check selects both.
                 g_XMLData(g_DanNo(5)).F15_KaisoUsed = "×"
             End Sub)
        Assert.StartsWith("ブロック指定するタグは、同じ階層名である必要があります。", Assert.Single(Press(DialogResult.No)))
        OnUi(Sub()
                 Assert.Equal({4, 5}, Selected(Main.DanDGV))
                 Check.CheckJIRadio.Checked = True
             End Sub)
        ' The check on 字 switches to tab 2, selects row 2 (the second em, changed earlier) and
        ' writes its report to g_CheckFile.
        Assert.Single(Press(DialogResult.No))
        OnUi(Sub()
                 Assert.Equal(2, Main.TabControl.SelectedIndex)
                 Assert.Equal({2}, Selected(Main.JiDGV))
                 Assert.Contains("「置換設定(字)」タブをチェックしました。", File.ReadAllText(g_CheckFile.Replace("\", "/")))
                 Check.Close()
                 Assert.True(Main.Enabled)
             End Sub)
        ' Set right again, nothing is found below the selection, nor from the top when asked.
        OnUi(Sub() g_XMLData(g_JINo(2)).F9_ReplaceText = "<S 強調>$1")
        ' Nothing is found below the selection. Yes starts again from the top, and the final
        ' message reports that nothing was found.
        Shown = Run("CheckDoMenu_Click", DialogResult.Yes)
        Assert.Equal(2, Shown.Count)
        Assert.EndsWith("もう一度、先頭行からチェックしますか？", Shown(0))
        Assert.Equal("「置換設定(字)」にチェック箇所はありませんでした。", Shown(1))
        ' A block on the last 字 rows fills its like left blank above it.
        OnUi(Sub()
                 ' Rows 0 and 1 are left blank, while rows 2 and 3 form a ● / ○ block whose second
                 ' row uses ↑. The check fills the blank rows from that block, giving ●<S 強調>$1
                 ' and ○↑.
                 g_XMLData(g_JINo(0)).F9_ReplaceText = ""
                 g_XMLData(g_JINo(1)).F9_ReplaceText = ""
                 g_XMLData(g_JINo(2)).F8_Block = "●"
                 g_XMLData(g_JINo(3)).F8_Block = "○"
                 g_XMLData(g_JINo(3)).F9_ReplaceText = "↑"
             End Sub)
        Assert.Equal("「置換設定(字)」にチェック箇所はありませんでした。", Run("CheckDoMenu_Click", DialogResult.Yes).Last())
        Assert.Equal({"●<S 強調>$1", "○↑"}, {0, 1}.Select(Function(N) g_XMLData(g_JINo(N)).F8_Block & g_XMLData(g_JINo(N)).F9_ReplaceText))
    End Sub

    <Fact>
    Public Sub JobsRefuseWhatTheyCannotUseAndKeepOrClearTheData()
        Dim Folder As String = Prepare()
        Dim Xml As String = Path.Combine(Folder, "doc.xml")
        ' Save and Check refuse to run until an XML file is given.
        Assert.Equal("XMLファイルが指定されていないため、保存できません。", Assert.Single(Run("SaveMenu_Click")))
        Assert.Equal("XMLファイルが指定されていないため、チェックできません。", Assert.Single(Run("Check2Menu_Click")))
        ' The p is never closed, so the XML cannot be read and the base grid stays empty.
        Assert.Equal("XMLファイルを読み込めませんでした。", Assert.Single(Run("NewMenu_Click", WriteText(Folder, "bad.xml", "<doc><p>x</doc>"))))
        Assert.Empty(Rows(0))
        Run("NewMenu_Click", Xml)
        ' Checking is refused while the 基本 tab is selected.
        Assert.StartsWith("「基本設定」はチェックできません。", Assert.Single(Run("CheckDoMenu_Click")))
        ' Cancelling the XML file after the table keeps what is loaded; a table that can't be read clears it.
        Run("OpenMenu_Click", DialogResult.No, Path.Combine(Folder, "t.b2x"), Nothing)
        Assert.Equal(Xml, g_XMLFileName)
        Assert.Equal(14, Rows(1).Length)
        ' The inline rule loses its "<M ...>" form, so parsing the table fails. Open then clears
        ' the grids and g_XMLFileName.
        Dim Bad As String = WriteText(Folder, "bad.b2x", Table.Replace("<M em>$1 : <S 強調>$1", "em : <S 強調>$1"))
        Assert.Equal("変換テーブルファイルのデータ解析に失敗しました。", Run("OpenMenu_Click", DialogResult.No, Bad, Xml).Last())
        Assert.Empty(Rows(1))
        Assert.Equal("", g_XMLFileName)
    End Sub
End Class
