Imports System.Reflection

''' <summary>
''' The ツール menu's jobs (変換/逆変換, テーブル合成, フィルター作成, バージョン情報, 操作説明書), each
''' opened through frmMain's menu handler and driven through its window's own buttons.
''' </summary>
Public Class ToolTests
    Implements IDisposable

    ''' <summary>
    ''' Tab-separated table, written with "\t" placeholders that are swapped for real tabs. Its
    ''' columns are the tag, a letter code and y/n. The open test's assertion shows that p and c
    ''' become 段 and 字, and y and n become 必須 and 省略可.
    ''' </summary>
    Private Shared ReadOnly Pmb As String = String.Join(vbCrLf, {"# table 1", "doc\tp\ty", "p\tp\tn", "b\tc\ty", ""}).Replace("\t", vbTab)
    ''' <summary>
    ''' Rules paired with Pmb: a Para-rule for p's content and an Inline-rule for b. The conversion
    ''' test asserts their output as &lt;"本文"&gt;Tokyo &lt;S 太字&gt;world.
    ''' </summary>
    Private Const P2s As String = "<Para-rule>" & vbCrLf & "<""p""><M p>$1 : <""本文"">$1" & vbCrLf & "</Para-rule>" & vbCrLf & vbCrLf &
        "<Inline-rule>" & vbCrLf & "<M b>$1 : <S 太字>$1" & vbCrLf & "</Inline-rule>" & vbCrLf
    ''' <summary>
    ''' Input document shared by the conversion and table tests; its 東京 is the text the string-table
    ''' filter replaces.
    ''' </summary>
    Private Const Doc As String = "<?xml version=""1.0"" encoding=""UTF-8""?>" & vbLf & "<doc><p>東京 <b>world</b></p></doc>" & vbLf

    ''' <summary>
    ''' Read before the constructor prepends Folder, so Dispose can put PATH back as it was.
    ''' </summary>
    Private ReadOnly OldPath As String = Environment.GetEnvironmentVariable("PATH")
    ''' <summary>
    ''' xUnit builds one instance per test, so each test gets a new folder and an empty Log, and
    ''' Opened(1) sees only that test's launches.
    ''' </summary>
    Private ReadOnly Folder As String = NewFolder()
    Private ReadOnly Log As String = Path.Combine(Folder, "opened")

    ''' <summary>frmMain behind the licence check; recording stand-ins for Notepad and xdg-open first on PATH.</summary>
    Public Sub New()
        For Each Name As String In {"Notepad", "xdg-open"}
            ' Each script appends its own name and its first argument as one line to Log, so a
            ' launch of the editor or the opener leaves a record instead of a window.
            WriteText(Folder, Name, "#!/bin/sh" & vbLf & "echo """ & Name & " $1"" >> """ & Log & """" & vbLf)
            ' Waited on so that both scripts are executable before the program can launch them.
            Process.Start("chmod", "+x """ & Path.Combine(Folder, Name) & """").WaitForExit()
        Next
        ' Folder comes first so these scripts are found before any real editor or opener; ':' is
        ' the Unix PATH separator.
        Environment.SetEnvironmentVariable("PATH", Folder & ":" & OldPath)
        ' Brings frmMain to its started state on the UI thread before every test.
        OnUi(AddressOf StartMain)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.SetEnvironmentVariable("PATH", OldPath)
    End Sub

    ''' <summary>What the editor and the file opener were given ("Notepad file", "xdg-open file"), once Count have come.</summary>
    Private Function Opened(ByVal Count As Integer) As String()
        Dim Lines() As String = {}
        ' Polls up to 100 times at 50 ms, about 5 seconds, because the scripts are separate
        ' processes and may write after the program's call returns. It then returns whatever lines
        ' it has, so a short array fails the caller's assertion instead of hanging.
        For I As Integer = 1 To 100
            If File.Exists(Log) Then Lines = File.ReadAllLines(Log)
            If Lines.Length >= Count Then Exit For
            Threading.Thread.Sleep(50)
        Next
        Return Lines
    End Function

    ''' <summary>
    ''' Calls frmMain's menu handler; once the window of type T it opens shows, runs Act on it (Act
    ''' ends with the window's close button). Dialogs are answered with Given; returns the messages.
    ''' </summary>
    Private Shared Function Tool(Of T As Form)(ByVal Handler As String, ByVal Act As Action(Of T), ByVal ParamArray Given() As Object) As List(Of String)
        ' Act runs inside a timer tick, where an exception would go to the message loop rather
        ' than to this method. It is kept here and rethrown once WithAnswers returns.
        Dim Failure As Exception = Nothing
        Dim Shown As Boolean = False
        Dim Messages As List(Of String) = WithAnswers(
            Sub()
                ' The window is looked for by a timer started before the handler is called, so it
                ' can be found while the handler's call is still running.
                Using Tick As New System.Windows.Forms.Timer With {.Interval = 50}
                    AddHandler Tick.Tick,
                        Sub()
                            Dim F As T = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(X) X.Visible)
                            If F Is Nothing Then Return
                            ' Stopped first so that no later tick runs Act again on the same
                            ' window, even if Act pumps messages.
                            Tick.Stop()
                            Shown = True
                            Try
                                Act(F)
                            Catch ex As Exception
                                Failure = ex
                            End Try
                            ' Closes the window if Act threw before pressing its close button, so
                            ' the handler's call can return and the UI thread is not left waiting.
                            If F.Visible Then F.Close()
                        End Sub
                    Tick.Start()
                    Menu(Handler)
                End Using
            End Sub, Given)
        ' Checked before Shown, so a failure inside Act is reported as itself, with the original
        ' as the inner exception.
        If Failure IsNot Nothing Then Throw New Exception(Failure.Message, Failure)
        Assert.True(Shown, GetType(T).Name & " was not shown")
        Return Messages
    End Function

    Private Shared Sub Menu(ByVal Handler As String)
        ' Calls the private handler by name on frmMain's default instance, with a null sender, as
        ' a menu click would.
        GetType(frmMain).GetMethod(Handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Main, {Nothing, EventArgs.Empty})
    End Sub

    ''' <summary>Fills the change window's fields of the chosen direction through its browse buttons (answers in that order).</summary>
    Private Shared Sub Fill(ByVal F As frmChange, ByVal Direction As Integer, ByVal Filter As Boolean)
        ' FilterCheckBox belongs to index 0 and FilterCheckBox2 to index 1. In these tests, 0
        ' converts XML to text and 1 converts text back to XML.
        F.ChangeComboBox.SelectedIndex = Direction
        ' ClButton takes no answer; each answer list holds one path per browse button after it.
        ' Its empty-field result is what the refusal test relies on.
        F.ClButton.PerformClick()
        F.xmlAbstButton.PerformClick()
        F.TableAbstButton.PerformClick()
        If Filter Then
            If Direction = 0 Then F.FilterCheckBox.Checked = True Else F.FilterCheckBox2.Checked = True
            F.FilterAbstButton.PerformClick()
        End If
        F.SaveAbstButton.PerformClick()
    End Sub

    <Fact>
    Public Sub ConvertAndConvertBackWithFilters()
        Dim Xml As String = WriteText(Folder, "doc.xml", Doc)
        Dim B2x As String = WriteText(Folder, "doc.b2x", Pmb & vbCrLf & P2s)
        Dim Rep As String = WriteText(Folder, "rep.txt", "東京" & vbTab & "Tokyo" & vbLf)
        Dim Back As String = WriteText(Folder, "back.pl", "while (<STDIN>) { s/Tokyo/大阪/g; print }" & vbLf)
        Dim Txt As String = Path.Combine(Folder, "doc.txt")
        ' Exists with old content, so the reverse save asks before overwriting; that question is
        ' answered Yes.
        Dim Xml2 As String = WriteText(Folder, "doc2.xml", "old")
        Dim Sjis As String = Path.Combine(Folder, "sjis.xml")
        ' Answers in order: forward fill Xml, B2x, Rep, Txt, then Yes to show the result. Reverse
        ' fill Txt, B2x, Back, Xml2, then Yes to overwrite and No to show. Last, No for the
        ' Shift_JIS run.
        Dim Messages As List(Of String) = Tool(Of frmChange)("ChangeMenu_Click",
            Sub(F)
                Fill(F, 0, True)
                F.ChangeDoButton.PerformClick()
                Fill(F, 1, True)
                ' Index 1 saves the reverse result as UTF-8 and index 0 as Shift_JIS, judged by
                ' the declarations asserted for the two files.
                F.RSaveComboBox.SelectedIndex = 1
                F.ChangeDoButton.PerformClick()
                F.RSaveComboBox.SelectedIndex = 0
                ' Only the save path changes; the other reverse fields stay from the last fill.
                ' Sjis does not exist yet, so no overwrite question is asked.
                F.SaveFileText2.Text = Sjis
                F.ChangeDoButton.PerformClick()
                F.CloseButton.PerformClick()
            End Sub, Xml, B2x, Rep, Txt, DialogResult.Yes, Txt, B2x, Back, Xml2, DialogResult.Yes, DialogResult.No, DialogResult.No)

        Assert.Equal({"変換処理が終了しました。" & vbCrLf & "変換結果を表示しますか？",
                      "保存ファイル名が既に存在します。" & vbCrLf & "このまま処理を続けますか？",
                      "逆変換処理が終了しました。" & vbCrLf & "変換結果を表示しますか？",
                      "逆変換処理が終了しました。" & vbCrLf & "変換結果を表示しますか？"}, Messages)
        ' Only the first run answered Yes to showing its result, so exactly one launch is logged,
        ' and it is by the opener.
        Assert.Equal({"xdg-open " & Txt}, Opened(1))
        ' The string table became a Perl filter, applied to the output and kept beside the table as rep.pl.
        Assert.Equal("<""本文"">Tokyo <S 太字>world" & vbCrLf, File.ReadAllText(Txt))
        Assert.True(File.Exists(Path.Combine(Folder, "rep.pl")))
        ' The .pl filter was applied as it is to the input of the reverse conversion, saved in UTF-8 and in Shift_JIS.
        Dim Body As String = vbCrLf & "<doc>" & vbCrLf & "<p>大阪 <b>world</b></p>" & vbCrLf & "</doc>" & vbCrLf
        Assert.Equal("<?xml version=""1.0"" encoding=""utf-8""?>" & Body, File.ReadAllText(Xml2))
        ' Compared as bytes, because reading the file back as text would hide whether it was
        ' really written in Shift_JIS.
        Assert.Equal(Encoding.GetEncoding("shift_jis").GetBytes("<?xml version=""1.0"" encoding=""shift_jis""?>" & Body), File.ReadAllBytes(Sjis))
    End Sub
    <Fact>
    Public Sub ChangeWindowRefusesAnEmptyFieldAndOffersTheConverterLog()
        ' An unclosed element after the root makes the converter fail, so the error log it offers
        ' can be checked.
        Dim Bad As String = WriteText(Folder, "bad.xml", "<doc><p>x</p></doc><東京>")
        Dim B2x As String = WriteText(Folder, "doc.b2x", Pmb & P2s)
        Dim Messages As List(Of String) = Tool(Of frmChange)("ChangeMenu_Click",
            Sub(F)
                F.ChangeComboBox.SelectedIndex = 0
                F.ClButton.PerformClick()
                ' With every field empty, the check complains about the XML document; that message
                ' takes the first answer, OK.
                F.ChangeDoButton.PerformClick()
                Fill(F, 0, False)
                F.ChangeDoButton.PerformClick()
                F.CloseButton.PerformClick()
            End Sub, DialogResult.OK, Bad, B2x, Path.Combine(Folder, "bad.txt"), DialogResult.Yes)
        Assert.Equal({"XML文書が指定されていません。", "変換に失敗しました。" & vbCrLf & "エラー内容を表示しますか？"}, Messages)
        ' Built from the program's temp-folder variable with backslashes turned into slashes, to
        ' match the path the editor script logged.
        Dim Henkan As String = (g_B2xmlUTLTempFolder & "Henkan.log").Replace("\", "/")
        Assert.Equal({"Notepad " & Henkan}, Opened(1))
        Assert.Contains("XML error: <東京> is not closed", File.ReadAllText(Henkan))
    End Sub

    <Fact>
    Public Sub TableJoinMakesATableThatOpenReads()
        ' Has no .p2s beside it, unlike T1, whose t.p2s is written next; choosing it brings the
        ' table-2 message.
        Dim Lone As String = WriteText(Folder, "lone.pmb", Pmb)
        Dim T1 As String = WriteText(Folder, "t.pmb", Pmb)
        WriteText(Folder, "t.p2s", P2s)
        Dim B2x As String = Path.Combine(Folder, "t.b2x")
        Const Made As String = "合成したテーブルが作成されました。" & vbCrLf & "ファイルを開いて確認しますか？"
        Dim Messages As List(Of String) = Tool(Of frmTable)("TableMenu_Click",
            Sub(F)
                ' Sequence: an empty join, a join with Lone, a join with T1 answered No to
                ' opening, then a join over the existing t.b2x, answered Yes and Yes.
                F.CompButton.PerformClick()
                F.TableAbstButton.PerformClick()
                F.CompButton.PerformClick()
                F.TableAbstButton.PerformClick()
                F.CompButton.PerformClick()
                F.CompButton.PerformClick()
                F.CclButton.PerformClick()
            End Sub, DialogResult.OK, Lone, DialogResult.OK, T1, DialogResult.No, DialogResult.Yes, DialogResult.Yes)
        Assert.Equal({"テーブル１が指定されていません。", "テーブル２が存在しません。", Made,
                      "合成後に生成されるファイルが既に存在します。" & vbCrLf & "このまま処理を続けますか？", Made}, Messages)
        Assert.Equal({"Notepad " & B2x}, Opened(1))
        ' The joined file is the two tables' texts back to back, named after T1 with the .b2x
        ' extension.
        Assert.Equal(Pmb & P2s, File.ReadAllText(B2x))
        ' File > 開く reads the joined table: p's end tag may be left out, b is inline.
        Dim Xml As String = WriteText(Folder, "doc.xml", Doc)
        ' The open handler takes the table path, then the document path; an empty result means no
        ' message box appeared.
        Assert.Empty(WithAnswers(Sub() Menu("OpenMenu_Click"), B2x, Xml))
        ' Only visible cells are joined, so each row reads tag|kind|required as the grid shows it.
        OnUi(Sub() Assert.Equal({"doc|段|必須", "p|段|省略可", "b|字|必須"},
                                Main.BaseDGV.Rows.Cast(Of DataGridViewRow).Select(Function(R) String.Join("|", R.Cells.Cast(Of DataGridViewCell).Where(Function(C) C.OwningColumn.Visible).Select(Function(C) C.Value)))))
    End Sub

    ''' <summary>Runs a Perl program on Input (UTF-8) and returns its output.</summary>
    Private Shared Function Perl(ByVal Program As String, ByVal Input As String) As String
        ' Output is decoded as UTF-8 without a BOM, matching the raw bytes the filters print.
        Dim Info As New ProcessStartInfo("perl", """" & Program & """") With {.UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True, .StandardOutputEncoding = New UTF8Encoding(False)}
        Using P As Process = Process.Start(Info)
            Dim Bytes() As Byte = Encoding.UTF8.GetBytes(Input)
            ' Writing to BaseStream bypasses the StandardInput writer's own encoding, so the
            ' Japanese text reaches Perl as UTF-8.
            P.StandardInput.BaseStream.Write(Bytes, 0, Bytes.Length)
            ' Closing the input gives Perl end of file, so its read loop ends and ReadToEnd can
            ' return.
            P.StandardInput.Close()
            Return P.StandardOutput.ReadToEnd()
        End Using
    End Function

    <Fact>
    Public Sub MakeFilterFromAStringTable()
        ' Rows: a # comment, two usable pairs, a line with no tab, and one searching a lone "(".
        ' The last two are the fourth and fifth lines, which the check file lists.
        Dim Rep As String = WriteText(Folder, "rep.txt", String.Join(vbLf, {"# 置換表", "東京\tTokyo", "\u2014\t—", "no tab", "(\tbad", ""}).Replace("\t", vbTab))
        ' Here \n is a literal backslash and n in the file; with 逆変換用 and 複数行 set, it matches
        ' across two input lines.
        Dim Rev As String = WriteText(Folder, "rev.txt", "AB" & vbTab & "a\nb" & vbLf)
        Dim Pl As String = Path.Combine(Folder, "f.pl")
        Dim First As String = ""
        Dim Messages As List(Of String) = Tool(Of frmMakeFilter)("MakeFilterMenu_Click",
            Sub(F)
                F.ReverseCheck.Checked = False
                F.MultiLineCheck.Checked = False
                F.FilterNameButton.PerformClick()
                F.RepTableButton.PerformClick()
                F.MakeButton.PerformClick()
                ' Run between the two makes, because the second make overwrites Pl.
                First = Perl(Pl, "東京 \u2014 2014" & vbLf & "a" & vbLf & "b" & vbLf)
                ' 逆変換用 searches the second column; 複数行 lets a search span lines.
                F.RepTableButton.PerformClick()
                F.ReverseCheck.Checked = True
                F.MultiLineCheck.Checked = True
                F.MakeButton.PerformClick()
                F.CancelBtn.PerformClick()
            End Sub, Pl, Rep, DialogResult.Yes, Rev, DialogResult.Yes, DialogResult.No)
        Assert.Equal({"フィルタープログラムが作成されました。" & vbCrLf & "変換テーブルに問題がある可能性があります。" & vbCrLf & "チェック結果を開いて確認しますか？",
                      "指定されているフィルターファイル名は既に存在します。" & vbCrLf & "このまま処理を続けますか？",
                      "フィルタープログラムが作成されました。" & vbCrLf & "ファイルを開いて確認しますか？"}, Messages)
        Assert.Equal("Tokyo — 2014" & vbLf & "a" & vbLf & "b" & vbLf, First)
        ' The reverse multi-line filter replaces the two lines "a" and "b" with AB and leaves c
        ' alone.
        Assert.Equal("AB" & vbLf & "c" & vbLf, Perl(Pl, "a" & vbLf & "b" & vbLf & "c" & vbLf))
        ' The lines it could not use are listed in the check file it offered.
        Dim CheckFile As String = Assert.Single(Opened(1)).Substring("Notepad ".Length)
        ' Lines are numbered from the table's first line, the comment included, and the check file
        ' uses CRLF.
        Assert.Equal("4行目" & vbTab & "no tab" & vbCrLf & "5行目" & vbTab & "(" & vbTab & "bad" & vbCrLf, File.ReadAllText(CheckFile))
    End Sub

    <Fact>
    Public Sub VersionWindowClosesAndPdfGuideOpens()
        Dim Closed As Boolean = False
        Dim ClosedByOk As Boolean = False
        Assert.Empty(Tool(Of frmVer)("VerMenu_Click", Sub(F)
                                                         AddHandler F.FormClosed, Sub() Closed = True
                                                         F.OkButton.PerformClick()
                                                         ' Read right after the click, so it is true only if
                                                         ' OkButton closed the window itself, not the
                                                         ' fallback Close in Tool.
                                                         ClosedByOk = Closed
                                                     End Sub))
        Assert.True(ClosedByOk)
        OnUi(Sub() Menu("PDFGuideMenu_Click"))
        ' The guide is handed to the opener script, with the help file's backslashes as slashes.
        Assert.Equal({"xdg-open " & g_HelpFile.Replace("\", "/")}, Opened(1))
        Assert.True(File.Exists(g_HelpFile.Replace("\", "/")))
    End Sub
End Class
