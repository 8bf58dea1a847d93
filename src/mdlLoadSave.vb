' Reads and writes a B2X table file that holds a tab-separated tag section followed by <Para-rule>
' and <Inline-rule> sections, and maps its rules onto the shared g_XMLData rows. On load, rule
' lines become a T_B2XTableData array, and F_UnionXMLTableDan and F_UnionXMLTableJI match them
' against rows reached through the g_DanNo (段) and g_JINo (字) position arrays. F_XMLMatch writes
' block marks, replacements, colours and context values onto the matched rows, and
' F_AddUnusedTable depends on the match counts it leaves. On save, F_SaveB2XAllFile writes the tag
' section, recolours duplicate rows, then builds, counts, decorates and writes the rule lines in
' block-count order. The other functions check the grids for conflicts, expand or collapse the
' tree view, and edit context names held in g_XMLData, g_XMLBaseDataSet and g_ALLKaisoNAMEList,
' all module-level state shared between calls.
Imports System.IO
Imports System.Text

Module mdlLoadSave
    '=============================================================================
    '機能      :基本設定を保存する
    '返り値    :True　 - 正常
    '履歴      :2004/09/24 他社案件参考
    '=============================================================================
    Public Function F_SaveB2xKihon(ByVal B2xTableFile As String, ByVal OpenFlg As Boolean, ByVal result As DialogResult) As Boolean
        ' Writes the tag section that F_LoadB2XKihon reads back: a fixed block of '#' header
        ' lines, then one 'tag TAB p|c TAB y|n' line per row of the first DataSet table, in table
        ' row order. The writer is always opened in append mode. With OpenFlg False the file is
        ' deleted first, so the section starts a fresh file. With OpenFlg True the lines are added
        ' after whatever the file already holds. Returns False when the writer cannot be opened or
        ' a write fails, and the writer is closed in both cases.
        Dim LineText As String
        Dim I As Integer
        Dim DanJi As String
        Dim R As DataRow
        Dim Adp As DataTable
        Dim TagName As String
        Dim SyuryoTag As String
        Dim DanJiText As String
        Dim SyuryoText As String
        '階層構造ファイル生成
        F_MakeFolder(F_GetFolderPath(B2xTableFile))
        If OpenFlg = False Then F_DeleteFile(B2xTableFile, True)

        Try
            ' Every reader and writer in this module uses Encoding.Default, so the load and save
            ' sides agree on the byte encoding of the table file.
            Dim SW As New StreamWriter(B2xTableFile, True, System.Text.Encoding.Default)

            Try

                ' In a VB string literal a doubled quote stands for one quote, so the DOCTYPE
                ' example line is written with backslash-quote pairs around its two identifiers.
                ' Every header line starts with '#', and F_LoadB2XKihon skips such lines when it
                ' reads the tag section back.
                LineText = "# DOCTYPE" & vbCrLf & _
                           "#   次のような形式で DOCTYPEを指定します。" & vbCrLf & _
                           "#       jepax PUBLIC \""-//JEPA//DTD JepaX 0.9//JA\"" \""jepax09.dtd\""" & vbCrLf & vbCrLf & _
                           "# StyleTable" & vbCrLf & _
                           "#   次のような形式で テーブル１を指定します" & vbCrLf & _
                           "#   ＜XML要素名＞TAB＜p or c＞TAB＜y or n＞" & vbCrLf & _
                           "#   （例）jepax p   y"
                SW.Write(LineText & vbCrLf)

                ' The first DataSet table is the one F_MakeDataSetTable creates with the columns
                ' タグ, 段/字 and 終了タグ. Its rows are written in their current order, one line each.
                Adp = g_XMLBaseDataSet.Tables(g_DataTableName(0))
                For I = 0 To Adp.Rows.Count - 1

                    R = Adp.Rows(I)

                    TagName = R("タグ").ToString()
                    DanJi = R("段/字").ToString()
                    SyuryoTag = R("終了タグ").ToString()

                    ' Only the exact value 段 becomes p. Any other value, including an empty cell,
                    ' is written as c.
                    If DanJi = "段" Then
                        DanJiText = "p"
                    Else
                        DanJiText = "c"
                    End If

                    ' Only 省略可 becomes n, and anything else is written as y. F_CheckTagXMLData
                    ' maps these codes back to 段/字 and 必須/省略可, so after a save and reload a cell
                    ' that held some other text comes back as 字 or 必須.
                    If SyuryoTag = "省略可" Then
                        SyuryoText = "n"
                    Else
                        SyuryoText = "y"
                    End If

                    LineText = TagName & vbTab & DanJiText & vbTab & SyuryoText

                    SW.Write(LineText & vbCrLf)

                Next

                ' With DialogResult.Yes, the tag lines that F_LoadB2XKihon could not match to any
                ' XML node are written back unchanged after the known tags, so they survive a
                ' save. Any other answer drops them from the file.
                If result = Windows.Forms.DialogResult.Yes Then
                    For I = 0 To g_UnusedKihonList.Count - 1
                        SW.Write(g_UnusedKihonList(I).ToString() & vbCrLf)
                    Next
                End If

                Return True
            Catch Ex As Exception
                Return False
            Finally
                SW.Close()
            End Try
        Catch Ex As Exception
            Return False

        End Try


    End Function


    '=============================================================================
    '機能      :基本設定を読み込み、配列に設定する
    '返り値    :True　 - 正常
    '履歴      :2004/09/24 他社案件参考
    '=============================================================================
    Public Function F_LoadB2XTable(ByRef B2xTableFile As String, ByRef B2xTableData() As T_B2XTableData) As Boolean

        ' Reads the rule sections in two passes over the same file: the first pass only sizes the
        ' array and the second fills it. KaisoFlg is a small state machine: 1 before <para-rule>,
        ' 2 inside it, 3 after </para-rule>, 4 inside <inline-rule> and 5 after it. The tags are
        ' matched case-insensitively anywhere in a line. An <inline-rule> seen before the
        ' para-rule section has closed is ignored, so inline rules are read only after a para-rule
        ' section.
        Dim LineText As String
        Dim UBnd As Integer
        Dim I As Integer
        Dim DanCount As Integer = 0
        Dim DanRNow As Integer = -1
        Dim Kugiri() As String
        Dim BlockKugiri() As String
        Dim DanJiNow As String
        Dim KaisoNow As String
        Dim KaisoFlg As Integer = 1
        Dim B2xTableKuhakuRemove As String
        Dim B2xTableKaisoName As String
        Dim B2xTableSeto As String
        Dim BlockCount As Integer
        Try
            '段数カウント
            Dim SR As New StreamReader(B2xTableFile, System.Text.Encoding.Default)
            Try
                LineText = SR.ReadLine()
                Do Until LineText Is Nothing
                    ' And binds tighter than Or here. A line counts when it is non-empty and not a
                    ' '#' comment, or when it is a '#' line that holds the g_TAISYOGAI marker.
                    ' Such marked lines are rules that F_DanKakiko and F_JiKakiko wrote behind a
                    ' '#', so they still take a slot.
                    If Not (LineText = "") And Not (Left(LineText, 1) = "#") Or _
                       ((Left(LineText, 1) = "#") And (InStr(1, LineText, g_TAISYOGAI) > 0)) Then
                        ' Closing tags are tested before the counting step and opening tags after
                        ' it. As a result neither the <para-rule> line nor the </para-rule> line
                        ' is counted, and only lines strictly inside a section raise DanRNow.
                        If (InStr(1, LCase(LineText), "</para-rule>") > 0) And KaisoFlg = 2 Then
                            KaisoFlg = 3
                        ElseIf (InStr(1, LCase(LineText), "</inline-rule>") > 0) And KaisoFlg = 4 Then
                            KaisoFlg = 5
                        End If
                        If KaisoFlg = 2 Or KaisoFlg = 4 Then
                            DanRNow = DanRNow + 1
                        End If
                        If (InStr(1, LCase(LineText), "<para-rule>") > 0) And KaisoFlg = 1 Then
                            KaisoFlg = 2
                        ElseIf (InStr(1, LCase(LineText), "<inline-rule>") > 0) And KaisoFlg = 3 Then
                            KaisoFlg = 4
                        End If
                    End If
                    LineText = SR.ReadLine()
                Loop
            Catch ex As Exception
                Return False
            Finally
                SR.Close()
            End Try
        Catch ex As Exception
            Return False
        End Try


        ' DanRNow ends one below the number of counted lines, which is the upper bound ReDim
        ' needs. With no rule lines it stays -1 and ReDim gives an empty array. The first pass
        ' also counts lines without ':', so the array can be longer than the number of rules the
        ' second pass fills.
        DanCount = DanRNow

        ReDim B2xTableData(DanCount)
        ' Both counters are reset so that the second pass indexes from slot 0 and follows the
        ' sections with the same state machine as the first.
        DanRNow = -1
        KaisoFlg = 1
        Try
            Dim SR2 As New StreamReader(B2xTableFile, System.Text.Encoding.Default)
            Try
                LineText = SR2.ReadLine()
                Do Until LineText Is Nothing
                    Kugiri = Strings.Split(LineText, vbTab)
                    ' Strips leading tabs one at a time. A line with n leading tabs splits into at
                    ' least n+1 pieces, so the loop always has enough turns. For example, a line
                    ' starting with two tabs splits into three pieces: two turns each remove a tab
                    ' and the third exits on the first non-tab character.
                    For I = 0 To UBound(Kugiri)
                        If Left(LineText, 1) = vbTab Then
                            LineText = Mid(LineText, 2)
                        Else
                            Exit For
                        End If
                    Next
                    If Not (LineText = "") And Not (Left(LineText, 1) = "#") Or _
                           ((Left(LineText, 1) = "#") And (InStr(1, LineText, g_TAISYOGAI) > 0)) Then
                        ' The leading '#' of a g_TAISYOGAI line is dropped so that the rule parses
                        ' like any other. The marker text itself stays in the line and therefore
                        ' in F8_ORGData.
                        If Left(LineText, 1) = "#" Then
                            LineText = Mid(LineText, 2)
                        End If
                        If (InStr(1, LCase(LineText), "</para-rule>") > 0) And KaisoFlg = 2 Then
                            KaisoFlg = 3
                        ElseIf (InStr(1, LCase(LineText), "</inline-rule>") > 0) And KaisoFlg = 4 Then
                            KaisoFlg = 5
                        End If
                        ' A paragraph rule has the form "[/ctx/] search : [{push/pop list}]
                        ' replacement". The line is split at its first ':' only, so the
                        ' replacement may hold ':' too; F8_ORGData keeps the whole line.
                        ' Lines without ':' are skipped here, and their slot keeps empty fields.
                        If KaisoFlg = 2 And (InStr(1, LineText, ":") > 0) Then

                            DanRNow = DanRNow + 1

                            BlockKugiri = Strings.Split(LineText, ":", 2)
                            ' A search part that starts with '/' carries a context name between
                            ' its first two slashes. For '/ sec / <"p"><M p>', KaisoNow is ' sec '
                            ' and DanJiNow is ' <"p"><M p>', and both are trimmed when stored.
                            ' Without a leading slash the context is empty and the whole search
                            ' part is kept.
                            If Left(BlockKugiri(0), 1) = "/" Then
                                KaisoNow = Mid(BlockKugiri(0), 2, InStr(2, BlockKugiri(0), "/") - 2)
                                DanJiNow = Mid(BlockKugiri(0), InStr(2, BlockKugiri(0), "/") + 1)

                            Else
                                KaisoNow = ""
                                DanJiNow = BlockKugiri(0)
                            End If
                            BlockCount = 1
                            ' BlockCount is the number of '¶'-separated rows the rule spans, so a
                            ' search with one '¶' covers two consecutive 段 rows.
                            Kugiri = Strings.Split(DanJiNow, "¶")
                            BlockCount = UBound(Kugiri) + 1
                            ' The leading tag is the name between the first '<"' and the next '">'
                            ' of the first row. So '<"p"><M p class=a>' gives p, and an end-tag
                            ' row gives p_end. F_UnionXMLTableDan compares this value with node
                            ' names.
                            B2xTableSeto = Kugiri(0)
                            B2xTableSeto = Mid(B2xTableSeto, InStr(1, B2xTableSeto, "<""") + 2)
                            B2xTableSeto = Mid(B2xTableSeto, 1, InStr(1, B2xTableSeto, """>") - 1)

                            ' When both braces are present, the replacement is everything after
                            ' the first '}' and the push/pop list is the text between the first
                            ' '{' and the next '}'. For '{pushContext sec} X' this gives
                            ' replacement X and list 'pushContext sec'. Without braces the whole
                            ' right side is the replacement and the list is empty.
                            If (InStr(1, BlockKugiri(1), "{") > 0) And (InStr(1, BlockKugiri(1), "}") > 0) Then
                                B2xTableKuhakuRemove = Mid(BlockKugiri(1), InStr(1, BlockKugiri(1), "}") + 1)
                            Else
                                B2xTableKuhakuRemove = BlockKugiri(1)
                            End If
                            If (InStr(1, BlockKugiri(1), "{") > 0) And (InStr(1, BlockKugiri(1), "}") > 0) Then
                                B2xTableKaisoName = Mid(BlockKugiri(1), InStr(1, BlockKugiri(1), "{") + 1)
                                B2xTableKaisoName = Mid(B2xTableKaisoName, 1, InStr(1, B2xTableKaisoName, "}") - 1)
                            Else
                                B2xTableKaisoName = ""
                            End If
                            With B2xTableData(DanRNow)
                                .F0_SerchData = Trim(DanJiNow)
                                .F1_ReplaceData = Trim(B2xTableKuhakuRemove)
                                .F2_SentoTag = Trim(B2xTableSeto)
                                .F3_KaisoName = Trim(KaisoNow)
                                .F4_BlockCount = Trim(BlockCount.ToString)
                                ' Match counts start at 0. F_XMLMatch raises a rule's count each
                                ' time it matches, and F_AddUnusedTable treats rules still at 0 as
                                ' unused.
                                .F5_XMLMatchCount = "0"
                                .F6_DanORJi = "段"
                                .F7_PushPop = Trim(B2xTableKaisoName)
                                .F8_ORGData = Trim(LineText)

                            End With

                        ElseIf KaisoFlg = 4 And (InStr(1, LineText, ":") > 0) Then

                            DanRNow = DanRNow + 1

                            ' Inline rules have no context prefix and no brace list. The search is
                            ' split at '<M ', so the number of pieces after the first equals the
                            ' number of inline tags: '<M em>$1<M em_end>' gives three pieces and a
                            ' BlockCount of 2.
                            Kugiri = Strings.Split(LineText, ":", 2)
                            BlockCount = 1
                            BlockKugiri = Strings.Split(Kugiri(0), "<M ")
                            BlockCount = UBound(BlockKugiri)
                            ' The leading tag name is the first element's text up to a space when
                            ' a space comes before '>', otherwise up to '>'. So '<M em class=a>'
                            ' gives em and '<M em_end>' gives em_end. A search with no '<M '
                            ' leaves piece 1 missing, and the resulting exception makes the
                            ' function return False.
                            B2xTableSeto = BlockKugiri(1)
                            If (InStr(1, B2xTableSeto, ">") > InStr(1, B2xTableSeto, " ")) And (InStr(1, B2xTableSeto, " ") > 0) Then
                                B2xTableSeto = Mid(B2xTableSeto, 1, InStr(1, B2xTableSeto, " ") - 1)
                            Else
                                B2xTableSeto = Mid(B2xTableSeto, 1, InStr(1, B2xTableSeto, ">") - 1)
                            End If

                            With B2xTableData(DanRNow)
                                .F0_SerchData = Trim(Kugiri(0))
                                .F1_ReplaceData = Trim(Kugiri(1))
                                .F2_SentoTag = Trim(B2xTableSeto)
                                .F3_KaisoName = ""
                                .F4_BlockCount = Trim(BlockCount.ToString())
                                .F5_XMLMatchCount = "0"
                                .F6_DanORJi = "字"
                                .F7_PushPop = ""
                                .F8_ORGData = Trim(LineText)
                            End With
                        End If
                        ' Opening tags are tested last, so the line that holds <para-rule> or
                        ' <inline-rule> is never parsed as a rule.
                        If (InStr(1, LCase(LineText), "<para-rule>") > 0) And KaisoFlg = 1 Then
                            KaisoFlg = 2
                        ElseIf (InStr(1, LCase(LineText), "<inline-rule>") > 0) And KaisoFlg = 3 Then
                            KaisoFlg = 4
                        End If

                    End If


                    LineText = SR2.ReadLine()
                Loop
                Return True
            Catch ex As Exception
                Return False
            Finally
                SR2.Close()
            End Try
        Catch ex As Exception
            Return False
        End Try

    End Function

    '=============================================================================
    '機能      :基本設定にXMLの情報を転記する
    '返り値    :True　 - 正常
    '履歴      :2004/09/27 他社案件参考
    '=============================================================================
    Public Function F_SetKihonToXMLData() As Boolean

        ' For each tag-section row, the 段/字 and end-tag values are copied onto every g_XMLData row
        ' with the same node name, so repeated elements share one setting. Each pass over
        ' g_XMLData also resets F6_Naiyo from F6_Naiyo_org. That reset repeats once per table row
        ' and does not happen at all when the table is empty. F_MakeXMLDanJiData is called only
        ' after all rows are copied.
        Dim I As Integer
        Dim DanJiNow As String
        Dim DanCount As Integer = 0
        Dim R As DataRow
        Dim Adp As DataTable
        Dim NowI As Integer
        Dim TagName As String
        Dim XMLTagName As String
        Dim SyuryoTag As String


        Try

            Adp = g_XMLBaseDataSet.Tables(g_DataTableName(0))
            For I = 0 To Adp.Rows.Count - 1

                R = Adp.Rows(I)

                TagName = R("タグ").ToString()
                DanJiNow = R("段/字").ToString()
                SyuryoTag = R("終了タグ").ToString()

                For NowI = 0 To UBound(g_XMLData)

                    XMLTagName = g_XMLData(NowI).F3_NodeName
                    If TagName = XMLTagName Then
                        g_XMLData(NowI).F4_DanOrJi = DanJiNow
                        g_XMLData(NowI).F5_EndTag = SyuryoTag
                    End If
                    '置換文字列コピー（初期設定）
                    g_XMLData(NowI).F6_Naiyo = g_XMLData(NowI).F6_Naiyo_org

                Next NowI


            Next I
            'XMLテーブル2の作成
            F_MakeXMLDanJiData()

            Return True
        Catch Ex As Exception
            Return False

        End Try

    End Function

    '=============================================================================
    '機能      :DataSetを作成する
    '返り値    :True　 - 正常
    '機能説明  :本体起動時、一回だけ処理
    '履歴      :2004/09/27 他社案件参考
    '=============================================================================
    Public Function F_MakeDataSetTable() As Boolean


        ' Adds three named tables to g_XMLBaseDataSet, each with string columns only.
        ' DataSet.Tables.Add throws when a table of that name already exists, and the Catch then
        ' returns False, so a second call fails instead of rebuilding the tables.
        Dim Dtbl As DataTable

        Try

            '基本設定用データテーブル定義
            Dtbl = g_XMLBaseDataSet.Tables.Add(g_DataTableName(0))
            Dtbl.Columns.Add("タグ", Type.GetType("System.String"))
            Dtbl.Columns.Add("段/字", Type.GetType("System.String"))
            Dtbl.Columns.Add("終了タグ", Type.GetType("System.String"))
            Dtbl = Nothing
            'XMLデータ用データテーブル定義（段）
            Dtbl = g_XMLBaseDataSet.Tables.Add(g_DataTableName(1))
            Dtbl.Columns.Add("ツリー構造", Type.GetType("System.String"))
            Dtbl.Columns.Add("内容", Type.GetType("System.String"))
            Dtbl.Columns.Add("属性", Type.GetType("System.String"))
            Dtbl.Columns.Add("階層利用", Type.GetType("System.String"))
            Dtbl.Columns.Add("ブロック", Type.GetType("System.String"))
            Dtbl.Columns.Add("置換文字列", Type.GetType("System.String"))
            Dtbl.Columns.Add("DanJiNo", Type.GetType("System.String"))
            Dtbl.Columns.Add("XMLNo", Type.GetType("System.String"))
            Dtbl = Nothing
            'XMLデータ用データテーブル定義（字）
            Dtbl = g_XMLBaseDataSet.Tables.Add(g_DataTableName(2))
            Dtbl.Columns.Add("タグ", Type.GetType("System.String"))
            Dtbl.Columns.Add("内容", Type.GetType("System.String"))
            Dtbl.Columns.Add("属性", Type.GetType("System.String"))
            Dtbl.Columns.Add("ブロック", Type.GetType("System.String"))
            Dtbl.Columns.Add("置換文字列", Type.GetType("System.String"))
            Dtbl.Columns.Add("DanJiNo", Type.GetType("System.String"))
            Dtbl.Columns.Add("XMLNo", Type.GetType("System.String"))
            Dtbl = Nothing

            Return True

        Catch Ex As Exception
            '例外が発生したときの処理

            Return False

        End Try


    End Function

    '=============================================================================
    '機能      :基本設定ファイルを読み込み、XMLに無いタグを出力する
    '返り値    :True　 - 正常終了
    '履歴      :2004/09/27 他社案件参考
    '=============================================================================
    Public Function F_LoadB2XKihon(ByVal B2xTableFile As String, ByVal ErrTagOutFile As String, _
                                   ByRef NonTagFLG As Boolean) As Boolean

        ' Reads only the tag section: the loop stops at the first line that mentions <para-rule>
        ' or <inline-rule> in any case. Each line with exactly three tab-separated fields goes to
        ' F_CheckTagXMLData, which also applies its p/c and y/n values to the matching XML rows.
        ' Lines naming a tag absent from the XML go to ErrTagOutFile and g_UnusedKihonList, and
        ' NonTagFLG reports that at least one was found. Lines with any other field count are
        ' ignored.
        Dim LineText As String
        Dim Kugiri() As String
        Dim UBnd As Integer
        Dim I As Integer
        Dim TagName As String
        Dim DanJi As String
        Dim Syuryo As String

        ' The flag is cleared before any reading, so a file that cannot be opened still leaves
        ' NonTagFLG False.
        NonTagFLG = False
        F_DeleteFile(ErrTagOutFile, True)
        F_MakeFile(ErrTagOutFile)

        Try
            Dim SR As New StreamReader(B2xTableFile, System.Text.Encoding.Default)
            Dim SW As New StreamWriter(ErrTagOutFile, False, System.Text.Encoding.Default)
            Try
                LineText = SR.ReadLine()
                Do Until LineText Is Nothing
                    If Not LineText = "" And Not Left(LineText, 1) = "#" Then
                        Kugiri = Strings.Split(LineText, vbTab)
                        UBnd = UBound(Kugiri)
                        For I = 0 To UBnd
                            If Left(LineText, 1) = vbTab Then
                                LineText = Mid(LineText, 2)
                            Else
                                Exit For
                            End If
                        Next
                        If (InStr(1, LCase(LineText), "<para-rule>") > 0) Or (InStr(1, LCase(LineText), "<inline-rule>") > 0) Then
                            Exit Do
                        Else
                            ' The split is redone after the leading tabs are stripped, so they do
                            ' not count as fields: a line of the form 'p1 TAB p TAB y' gives
                            ' UBound 2.
                            Kugiri = Strings.Split(LineText, vbTab)
                            If (UBound(Kugiri) = 2) Then
                                If F_CheckTagXMLData(Kugiri(0), Kugiri(1), Kugiri(2)) = False Then
                                    SW.Write(LineText & vbCrLf)
                                    g_UnusedKihonList.Add(LineText)

                                    'テーブルに使用通りしない基本設定項目がある
                                    NonTagFLG = True

                                End If
                            End If
                        End If
                    End If
                    LineText = SR.ReadLine()
                Loop
                Return True
            Catch ex As Exception
                Return False
            Finally
                SR.Close()
                SW.Close()
            End Try
        Catch ex As Exception
            Return False
        End Try

    End Function

    '=============================================================================
    ' * 機能      :tagに対する、字／段の値がXMLテーブル側の指定に適しているか調査する
    ' * 返り値    :True　 - 問題無し
    ' *            :False - 問題有り
    ' * パラメタ  :In  - TagName   - タグ名
    ' *            :In  - DANJI     - 字かどうか
    ' *            :In  - SYURYO    - 終了タグかどうか
    '=============================================================================
    Public Function F_CheckTagXMLData(ByVal TagName As String, ByVal DANJI As String, ByVal SYURYO As String) As Boolean

        ' Converts the file codes to grid values, comparing case-insensitively: p becomes 段 and
        ' anything else 字, y becomes 必須 and anything else 省略可. It then writes them to every
        ' g_XMLData row whose node name matches exactly. The loop does not stop at the first
        ' match, so all rows of a repeated tag are updated. Returns False when no row matches or
        ' on an exception.
        Dim I As Integer
        Dim TagExistFLG As Boolean = False
        Dim LargeDANJI As String
        Dim LargeSYURYO As String

        Try
            If LCase(DANJI) = "p" Then
                DANJI = "段"
            Else
                DANJI = "字"
            End If
            If LCase(SYURYO) = "y" Then
                SYURYO = "必須"
            Else
                SYURYO = "省略可"
            End If
            '該当する階層名が項目に存在するかを確認する

            For I = 0 To UBound(g_XMLData)

                If TagName = g_XMLData(I).F3_NodeName Then

                    TagExistFLG = True
                    '同じ項目があれば、それぞれの項目に設定を行う
                    g_XMLData(I).F4_DanOrJi = DANJI
                    g_XMLData(I).F5_EndTag = SYURYO

                End If

            Next I


            If TagExistFLG = False Then
                Return False
            End If

        Catch Ex As Exception

            Return False

        End Try

        Return True

    End Function

    '=============================================================================
    '機能      :テーブルの「段」項目の階層利用、ブロックを統合する
    '返り値    :True　 - 正常
    '履歴      :2004/09/27 他社案件参考
    '=============================================================================
    Public Function F_UnionXMLTableDan(ByRef B2xTableData() As T_B2XTableData) As Boolean

        ' Walks the 段 rows in grid order and tries the rules for each row in file order. The first
        ' rule that passes the tag test and F_XMLMatch wins, and the walk then skips past the rows
        ' its block covered. Contexts are tracked as strings of nested names such as '(a)(b)':
        ' KaisoMin is the live stack, KaisoMAx the stack after this row's push/pop, and
        ' KaisoMinSAVE the stack before it. Each row's F17_KaisoName receives the stack in force
        ' before that row, so a pushing row keeps the outer stack and the new context applies from
        ' the next row.
        Dim KaisoMin As String = ""
        Dim KaisoCurrent As String = ""
        Dim KaisoParent As String
        Dim I As Integer
        Dim J As Integer
        Dim J2 As Integer
        Dim BlockX As Integer
        Dim K As Integer
        Dim S As Integer
        Dim PushPopKugiri() As String
        Dim DanNo As Integer
        Dim X As Integer
        Dim KaisoKugiri() As String
        Dim KaisoNow As String
        Dim DelKaiso As String = ""
        Dim KaisoMinSAVE As String = ""
        Dim KaisoMAx As String = ""
        Dim KaiChar As String = ""
        Dim NowDan As Integer
        Dim NowDan2 As Integer
        Dim NodeName As String
        Dim KaisoRiyou As String
        Dim EndOrStartFlg As String


        Try

            '段で一行ずつテーブルの内容を確認する
            For I = 0 To g_DanMax
                DanNo = g_DanNo(I)
                ' A row with an empty F0_RowNo ends the walk, and rows after it are never matched.
                If g_XMLData(DanNo).F0_RowNo = "" Then
                    Exit For
                End If

                NodeName = g_XMLData(DanNo).F3_NodeName
                EndOrStartFlg = g_XMLData(DanNo).F14_EndOrStartTagFlg

                '各々の置換テーブルの行と比較して、階層、開始終了タグ種類の行である場合、適応する
                For J = 0 To UBound(B2xTableData)
                    DelKaiso = Replace(DelKaiso, "×", "")
                    ' DelKaiso is the current innermost context name with anything from its first
                    ' '(' removed. A rule applies only when its context equals that name or is
                    ' empty. Start rows match a rule whose leading tag equals the node name, and
                    ' end rows match name_end, compared case-insensitively.
                    If (InStr(1, KaisoCurrent, "(") > 0) Then
                        '階層多い項目の場合、押し出し文字を削除
                        DelKaiso = Mid(KaisoCurrent, 1, InStr(1, KaisoCurrent, "(") - 1)
                    Else
                        DelKaiso = KaisoCurrent
                    End If
                    '階層と開始終了タグが適合する場合
                    If B2xTableData(J).F6_DanORJi = "段" And _
                        (B2xTableData(J).F3_KaisoName = DelKaiso Or B2xTableData(J).F3_KaisoName = "") And _
                        (EndOrStartFlg = "0" And B2xTableData(J).F2_SentoTag = NodeName Or _
                        EndOrStartFlg = "1" And LCase(B2xTableData(J).F2_SentoTag) = LCase(NodeName & "_end")) Then
                        '前後にブロックがあるかどうかをチェックする
                        If F_XMLMatch(J, I, DelKaiso, 1, B2xTableData) Then
                            '階層がpopContextの場合は、前の階層を現在の階層からPOPし現在の階層を置き換える
                            '前のテーブル行が空でない（一行目でない）、現在の行にpopcontextがある場合
                            If (KaisoMin <> "") And (InStr(1, LCase(B2xTableData(J).F7_PushPop), "popcontext") > 0) _
                            Or (InStr(1, LCase(B2xTableData(J).F7_PushPop), "pushcontext") > 0) Then
                                ' A popContext is acted on only when a context is open (KaisoMin
                                ' is non-empty), while a pushContext is always acted on. The
                                ' entries of the lower-cased, comma-separated list are handled
                                ' left to right, so '{popContext, pushContext b}' first closes the
                                ' current context and then opens b.
                                KaisoMAx = KaisoMinSAVE
                                ' Because the list is lower-cased before it is split, a pushed
                                ' name is stored in lower case: 'pushContext Sec' records sec.
                                PushPopKugiri = Strings.Split(LCase(B2xTableData(J).F7_PushPop), ",")
                                For K = 0 To UBound(PushPopKugiri)
                                    PushPopKugiri(K) = Trim(PushPopKugiri(K))
                                    'popcontextがある場合
                                    If InStr(1, LCase(PushPopKugiri(K)), "popcontext") > 0 Then
                                        '階層名は、項目にあるためそれを取り出し、さらに階層内専用の段の位置にPOPする

                                        KaisoKugiri = Strings.Split(KaisoMin, "(")
                                        ' Pop example: with KaisoMin '(a)(b)' the split gives '',
                                        ' 'a)' and 'b)'. KaisoNow becomes b, KaisoParent a,
                                        ' KaisoMin '(a)' and KaisoCurrent a. With only '(b)' there
                                        ' is no parent, so KaisoMin becomes empty and KaisoCurrent
                                        ' is set to ×, which a rule's context must then equal
                                        ' unless the rule has none.
                                        KaisoNow = KaisoKugiri(UBound(KaisoKugiri))
                                        KaisoNow = (Mid(KaisoNow, 1, Len(KaisoNow) - 1))

                                        If UBound(KaisoKugiri) > 1 Then
                                            KaisoParent = KaisoKugiri(UBound(KaisoKugiri) - 1)
                                            KaisoParent = (Mid(KaisoParent, 1, Len(KaisoParent) - 1))
                                        Else
                                            KaisoParent = ""
                                        End If

                                        KaisoMin = Replace(KaisoMin, "(" & KaisoNow & ")", "")
                                        KaisoCurrent = KaisoParent
                                        If KaisoMin = "" Then
                                            KaisoCurrent = "×"
                                        End If
                                        NowDan = g_DanNo(I)
                                        KaisoRiyou = g_XMLData(NowDan).F15_KaisoUsed
                                        ' The ▲ marker is appended to this row's F15_KaisoUsed and
                                        ' copied to each further row of the block. F_DanKaisoSet
                                        ' later turns these markers back into popContext when
                                        ' saving.
                                        g_XMLData(NowDan).F15_KaisoUsed = KaisoRiyou & "(▲" & KaisoNow & ")"

                                        If CLng(B2xTableData(J).F4_BlockCount) > 1 Then
                                            For BlockX = 1 To CInt(B2xTableData(J).F4_BlockCount) - 1
                                                NowDan2 = g_DanNo(I + BlockX)
                                                g_XMLData(NowDan2).F15_KaisoUsed = KaisoRiyou & "(▲" & KaisoNow & ")"
                                            Next
                                        End If

                                        KaisoMAx = Replace(KaisoMAx, "(" & KaisoNow & ")", "")

                                    ElseIf InStr(1, LCase(PushPopKugiri(K)), "pushcontext") > 0 Then
                                        '階層名が項目にある場合、現在の階層専用の段にPUSHする

                                        KaiChar = Mid(PushPopKugiri(K), InStr(1, PushPopKugiri(K), "pushcontext ") + Len("pushcontext "))
                                        KaiChar = Trim(KaiChar)
                                        Call F_EditKaisoNameList(1, KaiChar)
                                        KaisoMin = KaisoMin & "(" & KaiChar & ")"
                                        KaisoCurrent = KaiChar
                                        KaisoMAx = KaisoMAx & "(" & KaiChar & ")"
                                        NowDan = g_DanNo(I)
                                        KaisoRiyou = g_XMLData(NowDan).F15_KaisoUsed
                                        g_XMLData(NowDan).F15_KaisoUsed = KaisoRiyou & "(▼" & KaisoCurrent & ")"

                                        If CLng(B2xTableData(J).F4_BlockCount) > 1 Then
                                            For BlockX = 1 To CInt(B2xTableData(J).F4_BlockCount) - 1
                                                NowDan2 = g_DanNo(I + BlockX)
                                                g_XMLData(NowDan2).F15_KaisoUsed = KaisoRiyou & "(▼" & KaisoCurrent & ")"
                                            Next
                                        End If

                                    End If
                                Next
                            End If

                            '階層名の一括設定
                            For S = I To I + CInt(B2xTableData(J).F4_BlockCount) - 2
                                ' Every row of the matched block except the last takes the stack
                                ' from before this row. The last row is set after the rule loop,
                                ' in the same way as an unmatched row.
                                DanNo = g_DanNo(S)
                                g_XMLData(DanNo).F17_KaisoName = KaisoMinSAVE
                            Next

                            '現在の場所をカウンタの位置に移動
                            I = I + CInt(B2xTableData(J).F4_BlockCount) - 1
                            Exit For

                        End If

                    End If

                Next

                ' Runs for every row, matched or not. An unmatched row records the stack in force,
                ' and the last row of a block gets the same value as the rest of its block.
                g_XMLData(g_DanNo(I)).F17_KaisoName = KaisoMinSAVE

                ' KaisoMAx holds the stack after this row's push/pop handling and becomes the
                ' 'before' stack of the next row. When no push/pop happened it already equals
                ' KaisoMinSAVE, because of this same assignment on the previous row.
                KaisoMinSAVE = KaisoMAx

            Next

            Return True
        Catch

            Return False

        End Try

    End Function


    '=============================================================================
    '機能      :前後にブロックがあるかどうかをチェックする
    '返り値    :True　 - 前後においてブロックがある
    '           :False - ブロックなし
    '履歴      :2004/10/09 第一版
    '=============================================================================
    Public Function F_XMLMatch(ByVal TableD As Integer, ByVal XMLD As Integer, ByVal KaisoName As String, _
                               ByVal DJflg As Integer, ByRef B2xTableData() As T_B2XTableData) As Boolean

        ' Decides whether rule TableD matches the BlockCount consecutive grid rows starting at
        ' position XMLD, reading 段 positions through g_DanNo and 字 positions through g_JINo. Each
        ' block element must name its row's tag in one of three ways: start rows by name, with the
        ' element's attribute text found inside the row's attribute content; end rows by name_end;
        ' any row by name_empty. Only a full match writes to g_XMLData and to the rule's match
        ' count. The first mismatch returns False with nothing changed.
        Dim I As Integer
        Dim K As Integer
        Dim XMLDanC As Integer
        Dim XMLJiC As Integer
        Dim BNow As String
        Dim BlockChar() As String
        Dim BlockFLG As Boolean = False
        Dim BSeto As String
        Dim SetoLength As Integer
        Dim RowText As String
        Dim RowNo As Integer
        Dim Syuryo As String
        Dim NodeName As String
        Dim Naiyo As String
        Dim Zokusei() As String
        Dim Z As Integer
        Dim NowJ As Integer
        Dim NowJ2 As Integer
        Dim NowZokusei As String
        Dim EndOrStartFlg As String
        Dim ZokuseiKugiri() As String

        Try
            '段ごとに段ブロックかどうか確認する
            ReDim Zokusei(CInt(B2xTableData(TableD).F4_BlockCount) - 1)

            If B2xTableData(TableD).F0_SerchData = "" Then
                Return False
            End If

            '更に、段数が多い場合もあてはめない
            '現在のＸＭＬテーブルのポインタ番号から、段数加算したもの 字を除いた段のみ
            'が、すでにＸＭＬ項目段の数を超えている場合
            If B2xTableData(TableD).F6_DanORJi = "段" Then
                BlockChar = Strings.Split(B2xTableData(TableD).F0_SerchData, "¶")
            Else
                BlockChar = Strings.Split(B2xTableData(TableD).F0_SerchData, "<M ")

            End If

            If B2xTableData(TableD).F6_DanORJi = "段" And _
                g_DanMax < XMLD + CLng(B2xTableData(TableD).F4_BlockCount) - 1 Then
                Return False
            End If
            If B2xTableData(TableD).F6_DanORJi = "字" And _
                g_JiMax < XMLD + CLng(B2xTableData(TableD).F4_BlockCount) - 1 Then
                Return False
            End If

        Catch Ex As Exception

            Return False

        End Try

        Try
            For I = 0 To CInt(B2xTableData(TableD).F4_BlockCount) - 1

                BlockChar(I) = Strings.Trim(BlockChar(I))
                If B2xTableData(TableD).F6_DanORJi = "段" Then

                    SetoLength = 0
                    ' For a 段 element such as '<"p"><M p class=a>', BSeto is the quoted name with
                    ' spaces removed, here p. Zokusei is the text after '<M p' up to the next '>',
                    ' with one space trimmed from each end, here 'class=a'.
                    SetoLength = InStr(1, BlockChar(I), "<""") + 2
                    BSeto = Mid(BlockChar(I), SetoLength, InStr(SetoLength, BlockChar(I), """>") - SetoLength)
                    BSeto = Replace(BSeto, " ", "")

                    SetoLength = 0
                    SetoLength = InStr(1, BlockChar(I), "<M " & BSeto) + Len("<M " & BSeto)
                    Zokusei(I) = Mid(BlockChar(I), SetoLength, InStr(SetoLength, BlockChar(I), ">") - SetoLength)
                    If Left(Zokusei(I), 1) = " " Then
                        Zokusei(I) = Mid(Zokusei(I), 2)
                    End If
                    If Right(Zokusei(I), 1) = " " Then
                        Zokusei(I) = Mid(Zokusei(I), 1, Len(Zokusei(I)) - 1)
                    End If
                    RowNo = g_DanNo(XMLD + I)
                    EndOrStartFlg = g_XMLData(RowNo).F14_EndOrStartTagFlg
                    NodeName = g_XMLData(RowNo).F3_NodeName
                    Naiyo = g_XMLData(RowNo).F13_ZokuseiNaiyo
                    If EndOrStartFlg = "0" And BSeto = NodeName Then
                        '開始タグの場合は内容があるかチェックする
                        RowText = Naiyo
                        RowText = Strings.Replace(RowText, vbTab, " ")
                        ' An empty attribute pattern accepts any start row of that name. Otherwise
                        ' the pattern must occur as a substring of F13_ZokuseiNaiyo after its tabs
                        ' are turned into spaces, so 'class=a' matches content 'id=x TAB class=a'.
                        If Zokusei(I) = "" Or (Not Zokusei(I) = "" And (InStr(1, RowText, Zokusei(I)) > 0)) Then
                            BlockFLG = True
                        Else
                            BlockFLG = False
                        End If
                    ElseIf EndOrStartFlg = "1" And BSeto = NodeName & "_end" Then
                        BlockFLG = True
                    ElseIf BSeto = NodeName & "_empty" Then
                        BlockFLG = True
                    Else
                        BlockFLG = False
                    End If

                ElseIf B2xTableData(TableD).F6_DanORJi = "字" Then

                    BlockChar(I + 1) = Strings.Trim(BlockChar(I + 1))
                    If (InStr(1, BlockChar(I + 1), " ") > 0) Then

                        BSeto = Mid(BlockChar(I + 1), 1, InStr(1, BlockChar(I + 1), " ") - 1)
                        SetoLength = 0
                        SetoLength = InStr(1, BlockChar(I + 1), BSeto & " ") + Len(BSeto & " ")
                        Zokusei(I) = Mid(BlockChar(I + 1), SetoLength, InStr(SetoLength, BlockChar(I + 1), ">") - SetoLength)
                        Zokusei(I) = Strings.Trim(Zokusei(I))
                    Else
                        BSeto = Mid(BlockChar(I + 1), 1, InStr(1, BlockChar(I + 1), ">") - 1)
                        BSeto = Replace(BSeto, " ", "")
                        Zokusei(I) = ""
                    End If

                    RowNo = g_JINo(XMLD + I)
                    EndOrStartFlg = g_XMLData(RowNo).F14_EndOrStartTagFlg
                    NodeName = g_XMLData(RowNo).F3_NodeName
                    Naiyo = g_XMLData(RowNo).F13_ZokuseiNaiyo

                    '指定行に値が存在するか確認
                    If EndOrStartFlg = "0" And BSeto = NodeName Then
                        '開始タグの場合は内容があるかチェックする
                        RowText = Naiyo
                        RowText = Strings.Replace(RowText, vbTab, " ")
                        If Zokusei(I) = "" Or (Not Zokusei(I) = "" And (InStr(1, RowText, Zokusei(I)) > 0)) Then
                            BlockFLG = True
                        Else
                            BlockFLG = False
                        End If
                    ElseIf EndOrStartFlg = "1" And BSeto = NodeName & "_end" Then
                        BlockFLG = True
                    ElseIf BSeto = NodeName & "_empty" Then
                        BlockFLG = True
                    Else
                        BlockFLG = False
                    End If
                End If

                If BlockFLG = False Then
                    Exit For
                End If

            Next I

            ' Marks are written only after every element has matched. A one-row rule marks its row
            ' －. A longer block marks its first row ● with the rule's replacement and the other
            ' rows ○ with ↑ in place of a replacement. F_BLDANLineMake, F_BLJILineMake and the
            ' save functions walk blocks by these marks.
            If BlockFLG Then
                For I = 0 To CInt(B2xTableData(TableD).F4_BlockCount) - 1

                    If B2xTableData(TableD).F6_DanORJi = "段" Then

                        NowJ = g_DanNo(XMLD + I)
                        NowJ2 = g_DanNo(XMLD)
                        If CLng(B2xTableData(TableD).F4_BlockCount) = 1 Then
                            g_XMLData(NowJ).F8_Block = "－"
                            g_XMLData(NowJ).F9_ReplaceText = B2xTableData(TableD + I).F1_ReplaceData
                        Else
                            If I = 0 Then
                                g_XMLData(NowJ2).F8_Block = "●"
                                g_XMLData(NowJ2).F9_ReplaceText = B2xTableData(TableD).F1_ReplaceData
                            Else
                                g_XMLData(NowJ).F8_Block = "○"
                                g_XMLData(NowJ).F9_ReplaceText = "↑"
                            End If
                        End If


                        ' The first grid row a rule matches gets colour 0 and every later match
                        ' gets colour 1, and the rule's match count rises each time. The other
                        ' rows of a block copy the first row's colour. F_HozonDanDataMake and
                        ' F_HozonJiDataMake save only colour-0 rows, so each rule is written once.
                        If I = 0 Then
                            If B2xTableData(TableD).F5_XMLMatchCount = "0" Or _
                                B2xTableData(TableD).F5_XMLMatchCount = "" Then
                                B2xTableData(TableD).F5_XMLMatchCount = "1"
                                g_XMLData(NowJ2).F16_CellColor = "0"
                            Else
                                B2xTableData(TableD).F5_XMLMatchCount = CStr(CInt(B2xTableData(TableD).F5_XMLMatchCount) + 1)
                                g_XMLData(NowJ2).F16_CellColor = "1"
                            End If
                        Else
                            NowZokusei = g_XMLData(NowJ2).F16_CellColor
                            g_XMLData(NowJ).F16_CellColor = NowZokusei
                        End If

                        If I = 0 Then

                            ' F15_KaisoUsed starts as × when either the walk has no open context
                            ' or the rule has no context, and otherwise as the context name.
                            ' F_UnionXMLTableDan then appends any push/pop markers to it.
                            If KaisoName = "" Or B2xTableData(TableD).F3_KaisoName = "" Then
                                g_XMLData(NowJ2).F15_KaisoUsed = "×"
                            Else
                                g_XMLData(NowJ2).F15_KaisoUsed = KaisoName
                            End If
                        Else
                            NowZokusei = g_XMLData(NowJ2).F15_KaisoUsed
                            g_XMLData(NowJ).F15_KaisoUsed = NowZokusei

                        End If

                        ' F7_Zokusei keeps only those tab-separated attribute entries of the row
                        ' that occur inside the rule's attribute pattern, joined by tabs. With
                        ' pattern 'class=a' and content 'id=x TAB class=a', it becomes 'class=a'.
                        If Not Zokusei(I) = "" Then
                            Naiyo = g_XMLData(NowJ).F13_ZokuseiNaiyo

                            ZokuseiKugiri = Strings.Split(Naiyo, vbTab)
                            g_XMLData(NowJ).F7_Zokusei = ""
                            For Z = 0 To UBound(ZokuseiKugiri)
                                If (InStr(1, Zokusei(I), ZokuseiKugiri(Z)) > 0) Then
                                    NowZokusei = g_XMLData(NowJ).F7_Zokusei
                                    If NowZokusei = "" Then
                                        g_XMLData(NowJ).F7_Zokusei = ZokuseiKugiri(Z)
                                    Else
                                        g_XMLData(NowJ).F7_Zokusei = NowZokusei & vbTab & ZokuseiKugiri(Z)
                                    End If
                                End If
                            Next
                        End If
                    ElseIf B2xTableData(TableD).F6_DanORJi = "字" Then

                        ' Applies the same marks, colours and attribute selection as for 段 rows,
                        ' through g_JINo. F15_KaisoUsed is not set here, since inline rules carry
                        ' no context.
                        NowJ = g_JINo(XMLD + I)
                        NowJ2 = g_JINo(XMLD)
                        If CLng(B2xTableData(TableD).F4_BlockCount) = 1 Then
                            g_XMLData(NowJ).F8_Block = "－"
                            g_XMLData(NowJ).F9_ReplaceText = B2xTableData(TableD + I).F1_ReplaceData
                        Else

                            If I = 0 Then
                                g_XMLData(NowJ2).F8_Block = "●"
                                g_XMLData(NowJ2).F9_ReplaceText = B2xTableData(TableD).F1_ReplaceData
                            Else
                                g_XMLData(NowJ).F8_Block = "○"
                                g_XMLData(NowJ).F9_ReplaceText = "↑"
                            End If
                        End If


                        '2007/02/03 親のカラー設定
                        If I = 0 Then
                            If (B2xTableData(TableD + I).F5_XMLMatchCount = "0" Or _
                                B2xTableData(TableD + I).F5_XMLMatchCount = "") Then
                                B2xTableData(TableD + I).F5_XMLMatchCount = "1"
                                g_XMLData(NowJ).F16_CellColor = "0"
                            Else
                                B2xTableData(TableD + I).F5_XMLMatchCount = CStr(CInt(B2xTableData(TableD + I).F5_XMLMatchCount) + 1)
                                g_XMLData(NowJ).F16_CellColor = "1"
                            End If
                        Else
                            NowZokusei = g_XMLData(NowJ2).F16_CellColor
                            g_XMLData(NowJ).F16_CellColor = NowZokusei
                        End If


                        If Not Zokusei(I) = "" Then
                            Naiyo = g_XMLData(NowJ).F13_ZokuseiNaiyo

                            ZokuseiKugiri = Strings.Split(Naiyo, vbTab)
                            g_XMLData(NowJ).F7_Zokusei = ""
                            For Z = 0 To UBound(ZokuseiKugiri)
                                If (InStr(1, Zokusei(I), ZokuseiKugiri(Z)) > 0) Then
                                    NowZokusei = g_XMLData(NowJ).F7_Zokusei
                                    If NowZokusei = "" Then
                                        g_XMLData(NowJ).F7_Zokusei = ZokuseiKugiri(Z)
                                    Else
                                        g_XMLData(NowJ).F7_Zokusei = NowZokusei & vbTab & ZokuseiKugiri(Z)
                                    End If
                                End If
                            Next
                        End If

                    End If

                Next I

            End If


            Return BlockFLG


        Catch Ex As Exception

            Return False

        End Try

    End Function

    '=============================================================================
    '機能      :KaisoNameリストを編集する
    '返り値    :True　 - 正常
    ' * パラメタ  :In  - EditMode　 - 0:Delete 1:Add 2:serch
    ' *            :In  - KaisoName
    '履歴      :2004/10/04 第一版
    '=============================================================================
    Public Function F_EditKaisoNameList(ByVal EditMode As Short, ByVal KaisoName As String) As Boolean

        ' EditMode 0 removes the first equal name, 1 adds the name only if it is absent, and 2
        ' reports whether it is present; the comparison is exact and case-sensitive. Modes 0 and 1
        ' return True whether or not the list changed, and any other mode also returns True.
        Dim I As Integer = 0
        Dim KaisoSerch As Integer = -1

        Try

            '階層名の存在を検索する
            For I = 0 To g_ALLKaisoNAMEList.Count - 1
                If g_ALLKaisoNAMEList.Item(I).ToString = KaisoName Then
                    KaisoSerch = I
                    Exit For
                End If
            Next

            Select Case EditMode
                '階層削除
                Case 0
                    If KaisoSerch > -1 Then
                        g_ALLKaisoNAMEList.RemoveAt(KaisoSerch)
                    End If
                    '階層追加
                Case 1
                    If KaisoSerch = -1 Then
                        g_ALLKaisoNAMEList.Add(KaisoName)
                    End If
                    '階層存在検索
                Case 2
                    If KaisoSerch > -1 Then
                        Return True
                    Else
                        Return False
                    End If


            End Select

        Catch Ex As Exception
            Return False

        End Try

        Return True

    End Function

    '=============================================================================
    '機能      :テーブルの「字」項目の統合を行う
    '返り値    :True　 - 正常
    '履歴      : 2004/08/08 他社案件参考
    '=============================================================================
    Public Function F_UnionXMLTableJI(ByRef B2xTableData() As T_B2XTableData) As Boolean

        ' Runs the same walk as F_UnionXMLTableDan over the 字 grid, without context handling. A
        ' rule is tried only when both the rule and the row are 字 and the rule's leading tag
        ' matches in one of three ways: it equals the node name; it equals name_empty when the
        ' row's F6_Naiyo is 無 or －; or it equals name_end on an end row. When g_JiMax is 0 the
        ' function returns True without matching anything.
        Dim I As Integer
        Dim X As Integer
        Dim M As Integer
        Dim NodeName As String
        Dim NowJ As Integer
        Dim EndOrStartFlg As String
        Dim DanjiFlg As String
        Dim NaiyoRow As String

        If g_JiMax = 0 Then
            Return True
        End If
        Try

            For I = 0 To g_JiMax
                M = g_JINo(I)
                If g_XMLData(M).F0_RowNo = "" Then
                    Exit For
                End If
                NaiyoRow = g_XMLData(M).F6_Naiyo
                EndOrStartFlg = g_XMLData(M).F14_EndOrStartTagFlg
                NodeName = g_XMLData(M).F3_NodeName
                DanjiFlg = g_XMLData(M).F4_DanOrJi

                For X = 0 To UBound(B2xTableData)


                    If (B2xTableData(X).F6_DanORJi = "字" And DanjiFlg = "字") And _
                       ((B2xTableData(X).F2_SentoTag = NodeName) Or _
                       ((NaiyoRow = "無" Or NaiyoRow = "－") And B2xTableData(X).F2_SentoTag = NodeName & "_empty") Or _
                       (EndOrStartFlg = "1" And B2xTableData(X).F2_SentoTag = NodeName & "_end")) Then

                        If F_XMLMatch(X, I, "", 0, B2xTableData) Then

                            ' Skips the rest of the matched block, as in the 段 walk, and the first
                            ' rule that matches ends the search for this row.
                            I = I + CInt(B2xTableData(X).F4_BlockCount) - 1
                            Exit For

                        End If

                    End If

                Next

            Next

            Return True

        Catch Ex As Exception
            Return False

        End Try

    End Function

    '=============================================================================
    '機能      :テーブル行にあるが、XMLにもともと存在しないものを
    '           　使用していないテーブル行として追加
    '返り値    :True　 - 正常
    ' * パラメタ  :In  - NonTagTableFile - 出力ファイル
    ' *            :In  - B2xTableData    - 基本設定配列
    '履歴      :2004/08/08 他社案件参考
    '=============================================================================
    Public Function F_AddUnusedTable(ByVal NonTagTableFile As String, _
                                     ByRef B2xTableData() As T_B2XTableData) As Boolean

        ' Appends to NonTagTableFile every rule that has a search text and was never matched,
        ' meaning its F5_XMLMatchCount is still 0. The lines are wrapped in <Para-rule> and
        ' <Inline-rule> sections, and the same whole rule lines are collected in g_UnusedDanList
        ' or g_UnusedJiList for the save side. The section switch relies on all 段 rules coming
        ' before any 字 rule in the array, which is the order F_LoadB2XTable reads them in. Returns
        ' True only when at least one line was written.
        Dim I As Integer

        Dim DanStart As Integer = 0
        Dim JiStart As Integer = 0
        Dim DanComp As Boolean = False
        Dim AddText As String

        g_UnusedDanList.Clear()
        g_UnusedJiList.Clear()

        Try
            Dim SW As New StreamWriter(NonTagTableFile, True, System.Text.Encoding.Default)
            Try

                For I = 0 To UBound(B2xTableData)

                    '検索文字列があり、XMLとの一致数が無い場合
                    If B2xTableData(I).F0_SerchData <> "" AndAlso B2xTableData(I).F5_XMLMatchCount = "0" Then
                        ' DanStart goes from 0 to 1 when the first unused 段 rule opens the para
                        ' section, and to 2 when the first unused 字 rule closes it; from then on
                        ' lines go to the 字 list. Example: unused rules 段, 段, 字 write <Para-rule>,
                        ' two lines, </Para-rule>, <Inline-rule> and one line, and </Inline-rule>
                        ' is added after the loop.
                        If B2xTableData(I).F6_DanORJi = "段" And DanStart = 0 Then
                            DanStart = 1
                            SW.Write("<Para-rule>" & vbCrLf)
                            DanComp = True
                        ElseIf B2xTableData(I).F6_DanORJi = "字" And JiStart = 0 Then
                            DanStart = 2
                            JiStart = 1
                            If DanComp Then
                                SW.Write("</Para-rule>" & vbCrLf)
                            End If
                            SW.Write("<Inline-rule>" & vbCrLf)

                        End If

                        SW.Write(B2xTableData(I).F8_ORGData & vbCrLf)

                        If DanStart = 1 Then
                            g_UnusedDanList.Add(B2xTableData(I).F8_ORGData)
                        ElseIf JiStart = 1 Then
                            g_UnusedJiList.Add(B2xTableData(I).F8_ORGData)
                        End If

                    End If
                Next

                If DanStart = 1 Then
                    SW.Write("</Para-rule>" & vbCrLf)
                    DanStart = 2
                End If
                If JiStart = 1 Then
                    SW.Write("</Inline-rule>" & vbCrLf)
                    JiStart = 2
                End If

            Catch Ex As Exception
                Return False

            Finally
                SW.Close()

            End Try

        Catch Ex As Exception
            Return False

        End Try


        ' After the loop, DanStart or JiStart is non-zero exactly when a section was opened, so
        ' False means no unused rule was found.
        If Not DanStart = 0 Or Not JiStart = 0 Then
            Return True
        Else
            Return False
        End If

    End Function

    '==========================================================================
    '機能      : 行に挟まれた行の色を再更新する
    '返り値    : true 成功
    '          : false 警告
    '機能説明  : DT_XMLテーブルとセルの色表示
    '履歴      : 2005/12/29 第一版 回帰対応
    '          : 2006/01/31 第二版 段/字テーブル対応
    '          :            　　   KaisoName判定対応
    '==========================================================================
    Public Function F_RefreshColorBetween(ByVal SGYO As Integer, ByVal EGYO As Integer, _
                                          ByVal GRIDFLG As Integer, ByVal KUHAKU As Integer) As Boolean
        ' Recolours rows so that, among rows that would save as the same rule line, one keeps
        ' colour 0 and the rest get colour 1. GRIDFLG 1 works on the 段 grid through g_DanNo and 2
        ' on the 字 grid through g_JINo. KUHAKU 0 considers only rows with a replacement, and
        ' KUHAKU 1 only rows without one. GYONamas records visited g_XMLData indices as '(n)', so
        ' each row is coloured once per call; the parentheses keep '(5)' from matching inside
        ' '(15)'.
        Dim NodeText3 As String = ""
        Dim KaisoName As String
        Dim BlockText2 As String
        Dim KaisoName2 As String
        Dim BlockGYO As Integer
        Dim X As Integer
        Dim Y As Integer
        Dim V As Integer
        Dim W As Integer
        Dim Z As Integer
        Dim XMLNo As Integer
        Dim XMLNo2 As Integer
        Dim RNaiyo As String
        Dim RNaiyo2 As String
        Dim BNaiyo As String
        Dim NodeText As String
        Dim NodeText2 As String
        Dim LNaiyo2 As String = ""
        Dim LNaiyo As String = ""
        Dim GYONamas As String = ""
        Try

            If GRIDFLG = 1 Then
                W = UBound(g_DanNo)
            ElseIf GRIDFLG = 2 Then
                W = UBound(g_JINo)
            End If
            '選択区間行数分ループ
            For X = SGYO To EGYO
                ' 段 字
                If GRIDFLG = 1 Then
                    BlockGYO = g_DanNo(X)
                ElseIf GRIDFLG = 2 Then
                    BlockGYO = g_JINo(X)
                End If
                NodeText = g_XMLData(BlockGYO).F3_NodeName
                '同NodeNameかつ○ではない行（基本段）
                For Y = 0 To W
                    ' 段 字
                    If GRIDFLG = 1 Then
                        XMLNo = g_DanNo(Y)
                    ElseIf GRIDFLG = 2 Then
                        XMLNo = g_JINo(Y)
                    End If
                    NodeText2 = g_XMLData(XMLNo).F3_NodeName
                    BlockText2 = g_XMLData(XMLNo).F8_Block
                    RNaiyo = g_XMLData(XMLNo).F9_ReplaceText


                    ' A group's representative is the first unvisited row of the same tag that is
                    ' not a block follower (○) and passes the KUHAKU test. It and its ○ followers
                    ' get colour 0.
                    If (InStr(1, GYONamas, "(" & XMLNo & ")") = 0) AndAlso _
                       (NodeText = NodeText2) And _
                       Not (BlockText2 = "○") And (KUHAKU = 0 And (Not (RNaiyo = "")) Or KUHAKU = 1 And (RNaiyo = "")) Then
                        GYONamas = GYONamas & "(" & XMLNo & ")"

                        KaisoName = g_XMLData(XMLNo).F15_KaisoUsed
                        If GRIDFLG = 1 Then
                            LNaiyo = F_BLDANLineMake(Y)
                        ElseIf GRIDFLG = 2 Then
                            LNaiyo = F_BLJILineMake(Y)
                        End If
                        g_XMLData(XMLNo).F16_CellColor = "0"
                        If BlockText2 = "●" Then
                            For Z = Y + 1 To W
                                ' 段 字
                                If GRIDFLG = 1 Then
                                    BlockGYO = g_DanNo(Z)
                                ElseIf GRIDFLG = 2 Then
                                    BlockGYO = g_JINo(Z)
                                End If

                                If g_XMLData(BlockGYO).F8_Block <> "○" Then
                                    Exit For
                                End If
                                '同色にする
                                g_XMLData(BlockGYO).F16_CellColor = "0"
                            Next
                        End If


                        '基本段
                        For V = 0 To W
                            ' 段 字
                            If GRIDFLG = 1 Then
                                XMLNo2 = g_DanNo(V)
                            ElseIf GRIDFLG = 2 Then
                                XMLNo2 = g_JINo(V)
                            End If

                            ' Any other unvisited row is a duplicate when it has the same tag, the
                            ' same built tag line from F_BLDANLineMake or F_BLJILineMake, the same
                            ' F15_KaisoUsed and the same replacement. It is marked visited and
                            ' gets colour 1, and so do its ○ followers.
                            If Not (InStr(1, GYONamas, "(" & XMLNo2 & ")") > 0) Then

                                NodeText3 = g_XMLData(XMLNo2).F3_NodeName
                                BlockText2 = g_XMLData(XMLNo2).F8_Block
                                RNaiyo2 = g_XMLData(XMLNo2).F9_ReplaceText

                                '同nodenameかつブロックで×でもなく
                                If (NodeText2 = NodeText3) And _
                                   Not (BlockText2 = "○") And _
                                   (KUHAKU = 0 And (Not (RNaiyo = "")) Or KUHAKU = 1 And (RNaiyo = "")) Then

                                    ' 段 字
                                    BNaiyo = g_XMLData(XMLNo2).F15_KaisoUsed
                                    If GRIDFLG = 1 Then
                                        LNaiyo2 = F_BLDANLineMake(V)
                                    ElseIf GRIDFLG = 2 Then
                                        LNaiyo2 = F_BLJILineMake(V)
                                    End If

                                    If LNaiyo = LNaiyo2 And KaisoName = BNaiyo And RNaiyo = RNaiyo2 Then
                                        GYONamas = GYONamas & "(" & XMLNo2 & ")"
                                        g_XMLData(XMLNo2).F16_CellColor = "1"
                                        If BlockText2 = "●" Then
                                            For Z = V + 1 To W
                                                ' 段 字
                                                If GRIDFLG = 1 Then
                                                    BlockGYO = g_DanNo(Z)
                                                ElseIf GRIDFLG = 2 Then
                                                    BlockGYO = g_JINo(Z)
                                                End If
                                                If g_XMLData(BlockGYO).F8_Block <> "○" Then
                                                    Exit For
                                                End If
                                                g_XMLData(BlockGYO).F16_CellColor = "1"
                                            Next
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    End If
                Next
            Next

            Return True

        Catch Ex As Exception
            Return False
        End Try

    End Function

    '==========================================================================
    '機能      : 段タグ行作成
    '履歴      : 2005/12/29 第一版
    '==========================================================================
    Public Function F_BLDANLineMake(ByVal NowR As Integer) As String
        ' Builds the search text of the block that starts at grid position NowR. For a ● row it
        ' joins the tags of that row and each following ○ row with '¶'; for a － row it returns the
        ' row's own tag; for any other mark it returns an empty string. The result has the same
        ' form as a para-rule search, so two blocks can be compared as plain strings.
        Dim NowD As Integer
        Dim NowB As String
        Dim startx As Integer
        Dim DanLineText As String
        Dim BlockText As String

        Try

            DanLineText = ""

            NowD = g_DanNo(NowR)
            NowB = g_XMLData(NowD).F8_Block
            '現在段が●の場合（ブロック段）
            If NowB = "●" Then

                ' Example without attributes: ● p followed by ○ p_end gives '<"p"><M
                ' p>¶<"p_end"><M p_end>'. The walk stops at the first row that is neither ○ nor
                ' the starting ●.
                For startx = NowR To UBound(g_DanNo)
                    NowD = g_DanNo(startx)
                    BlockText = g_XMLData(NowD).F8_Block
                    If BlockText = "●" And DanLineText = "" Then
                        DanLineText = F_KDANLineMake(startx)
                    ElseIf BlockText = "○" Then
                        DanLineText = DanLineText & "¶" & F_KDANLineMake(startx)
                    Else
                        Exit For
                    End If
                Next


            ElseIf NowB = "－" Then
                DanLineText = F_KDANLineMake(NowR)

            End If

            Return DanLineText

        Catch ex As Exception
            Return ""
        End Try

    End Function


    '==========================================================================
    '機能      : 字タグ行作成
    '履歴      : 2005/12/29 第一版
    '==========================================================================
    Public Function F_BLJILineMake(ByVal NowR As Integer) As String

        ' Inline counterpart of F_BLDANLineMake. The tags are concatenated without a separator,
        ' since each begins with '<M ', giving for example '<M em><M em_end>'.
        Dim NowJ As Integer
        Dim NowB As String

        Dim startx As Integer
        Dim JiLineText As String
        Dim BlockText As String

        Try

            NowJ = g_JINo(NowR)
            NowB = g_XMLData(NowJ).F8_Block

            JiLineText = ""
            '現在行がブロック行「●」の場合「○」がいくつ続くかを判別する
            If NowB = "●" Then

                'ブロック段から最期の段までループする。
                For startx = NowR To UBound(g_JINo)

                    NowJ = g_JINo(startx)
                    BlockText = g_XMLData(NowJ).F8_Block

                    If BlockText = "●" And JiLineText = "" Then
                        JiLineText = F_KJILineMake(startx)
                    ElseIf BlockText = "○" Then
                        JiLineText = JiLineText & F_KJILineMake(startx)
                    Else
                        Exit For
                    End If
                Next

            ElseIf NowB = "－" Then
                JiLineText = F_KJILineMake(NowR)
            End If

            Return JiLineText

        Catch ex As Exception
            Return ""
        End Try

    End Function


    '==========================================================================
    '機能      : 段タグ作成
    '履歴      : 2005/12/29 第一版
    '==========================================================================
    Public Function F_KDANLineMake(ByVal SLine As Integer) As String

        ' Builds one 段 element '<"name"><M name attrs>' for the row at grid position SLine, adding
        ' _end to both names for an end row. The tab-separated F7_Zokusei entries are appended
        ' with spaces unless the field is empty, － or ○. With flag 0, node p and attributes
        ' 'class=a TAB id=b', the result is '<"p"><M p class=a id=b>'. A flag other than 0 or 1
        ' leaves only '>'.
        Dim NowD As Integer
        Dim NodeName As String
        Dim SZokubun As String
        Dim EndOrStartFlg As String
        Dim ZokuseiKugiri() As String
        Dim K As Integer
        Dim DTagText As String = ""

        Try

            NowD = g_DanNo(SLine)
            NodeName = g_XMLData(NowD).F3_NodeName
            SZokubun = g_XMLData(NowD).F7_Zokusei
            EndOrStartFlg = g_XMLData(NowD).F14_EndOrStartTagFlg

            Try

                If EndOrStartFlg = "1" Then
                    DTagText = "<""" & NodeName & "_end""><M " & NodeName & "_end"
                ElseIf EndOrStartFlg = "0" Then
                    DTagText = "<""" & NodeName & """><M " & NodeName
                End If

                If Not SZokubun = "－" And Not SZokubun = "" And Not SZokubun = "○" Then
                    ZokuseiKugiri = Strings.Split(SZokubun, vbTab)
                    For K = 0 To UBound(ZokuseiKugiri)
                        DTagText = DTagText & " " & ZokuseiKugiri(K)
                    Next
                End If

                DTagText = DTagText & ">"

                Return DTagText

            Catch ex As Exception
                Return ""
            End Try

        Catch ex As Exception
            Return ""
        End Try

    End Function

    '==========================================================================
    '機能      : 字タグ作成
    '履歴      : 2005/12/29 第一版
    '==========================================================================
    Public Function F_KJILineMake(ByVal SLine As Integer) As String

        ' Does the same as F_KDANLineMake for a 字 row, producing '<M name attrs>' or '<M name_end
        ' attrs>'. The flag is converted with CInt, so a non-numeric flag ends in the Catch and
        ' yields an empty string.
        Dim NowJ As Integer
        Dim EndOrStartFlg As Integer
        Dim NodeName As String
        Dim SZokubun As String
        Dim ZokuseiKugiri() As String
        Dim K As Integer

        Dim JTagText As String

        Try

            JTagText = ""

            NowJ = g_JINo(SLine)
            EndOrStartFlg = CInt(g_XMLData(NowJ).F14_EndOrStartTagFlg)
            SZokubun = g_XMLData(NowJ).F7_Zokusei
            NodeName = g_XMLData(NowJ).F3_NodeName

            If EndOrStartFlg = 1 Then
                JTagText = "<M " & NodeName & "_end"
            ElseIf EndOrStartFlg = 0 Then
                JTagText = "<M " & NodeName
            End If

            If Not SZokubun = "－" And Not SZokubun = "" And Not SZokubun = "○" Then
                ZokuseiKugiri = Strings.Split(SZokubun, vbTab)
                For K = 0 To UBound(ZokuseiKugiri)
                    JTagText = JTagText & " " & ZokuseiKugiri(K)
                Next
            End If

            JTagText = JTagText & ">"

            Return JTagText

        Catch ex As Exception
            Return ""

        End Try

    End Function

    '=============================================================================
    '機能      :文法の矛盾をチェックする
    '返り値    :True　 - 矛盾なし
    '           :False - 矛盾有り
    '履歴      :2004/09/29 第一版
    '=============================================================================
    Public Function F_CheckBunpoError() As Boolean

        ' Runs four checks in order and stops at the first one that reports a row: an empty
        ' replacement in the 段 grid, an empty replacement in the 字 grid, a block whose rows differ
        ' in context, and identical 段 blocks with different replacements. Only the outcome is
        ' returned. The row found is discarded, and nothing is written because CheckFile is empty.
        ' An exception returns True, the same as no conflict.
        Dim Errflg As Boolean = False
        Dim Chikan As Long

        Try
            '文法チェック
            Chikan = F_CheckChikan(1, 0)
            If Chikan > -1 Then
                Return False
            End If
            Chikan = F_CheckChikan(2, 0)
            If Chikan > -1 Then
                Return False
            End If
            Chikan = F_CheckBlock(1, "")
            If Chikan > -1 Then
                Return False
            End If
            Chikan = F_CheckMojiDan(1, 2, "")
            If Chikan > -1 Then
                Return False
            End If

            Return True

        Catch


            Return True

        End Try

    End Function

    '=============================================================================
    '機能      :置換文字列が無い行があるかチェックする
    '返り値    :置換文字列が無い行 / -1 - 正常
    '=============================================================================
    Public Function F_CheckChikan(ByVal CheckTab As Integer, ByVal KaishiR As Integer) As Long

        ' Returns the first grid position at or after KaishiR whose replacement text is empty: in
        ' the 段 grid when CheckTab is 1, in the 字 grid when it is 2. Returns -1 when there is
        ' none, for any other CheckTab, or on an exception.
        Dim JiNo As Integer
        Dim Chikan As String
        Dim X As Integer
        Dim KaishiDanNo As Integer

        Try
            If CheckTab = 1 Then

                For X = KaishiR To UBound(g_DanNo)
                    KaishiDanNo = g_DanNo(X)
                    Chikan = g_XMLData(KaishiDanNo).F9_ReplaceText
                    If Chikan = "" Then
                        Return X

                    End If
                Next
            ElseIf CheckTab = 2 Then

                For X = KaishiR To UBound(g_JINo)
                    KaishiDanNo = g_JINo(X)
                    Chikan = g_XMLData(KaishiDanNo).F9_ReplaceText
                    If Chikan = "" Then
                        Return X

                    End If
                Next

            End If

            Return -1

        Catch

            Return -1

        End Try
    End Function
    '=============================================================================
    '機能      :ブロックに違反があるかチェックする
    '返り値    :違反のあるブロック行 / -1 - 正常
    '備考   　 :カーソル位置から前のブロック＝後ろのブロックであること
    '履歴      : 第一版 2004.10.05
    '          : 2004/10/28  ディレクトリを変更
    '=============================================================================
    Public Function F_CheckBlock(ByVal SeleRow As Integer, ByVal CheckFile As String) As Long


        ' Scans the 段 grid from SeleRow, remembering the context (F15_KaisoUsed) and position of
        ' the last ● row. A following ○ row with a different context reports that ● row's
        ' position, unless the ○ row's replacement equals g_TAISYOGAI. ○ rows met before any ● in
        ' the scan are not compared, because JI is still empty. When CheckFile is given, a message
        ' naming both contexts is appended to it before returning.
        Dim JI As String = ""
        Dim I As Integer
        Dim SGyo As Integer = 0
        Dim DanNo As Integer
        Dim Block As String
        Dim KaisoName As String
        Dim Chikan As String
        Dim Errflg As Boolean


        Try
            For I = SeleRow To UBound(g_DanNo)
                DanNo = g_DanNo(I)
                Block = g_XMLData(DanNo).F8_Block
                KaisoName = g_XMLData(DanNo).F15_KaisoUsed
                Chikan = g_XMLData(DanNo).F9_ReplaceText

                If Block = "○" And Not JI = KaisoName And Not JI = "" And Not Chikan = g_TAISYOGAI Then

                    If Not CheckFile = "" Then

                        Dim SW As New StreamWriter(CheckFile, True, System.Text.Encoding.Default)
                        Try
                            Dim WriteText As String = _
                                "「置換設定(段)」タブをチェックしました。" & vbCrLf & _
                                "ブロック指定するタグは、同じ階層名である必要があります。" & vbCrLf & _
                                "エラーは　" & SGyo & "　行目のブロックです。" & vbCrLf & _
                                "階層名が「" & JI & "」と「" & KaisoName & "」で異なっています。" & vbCrLf & _
                                "以上"
                            SW.Write(WriteText & vbCrLf)

                        Catch

                        Finally
                            SW.Close()
                        End Try

                    End If
                    Return SGyo


                End If

                If Block = "●" Then
                    JI = KaisoName
                    SGyo = I
                End If

            Next
            Return -1

        Catch

            Return -1

        End Try
    End Function
    '=============================================================================
    '機能      :字と段に矛盾がないかを判断する
    '返り値    :矛盾のある行 / -1 - 正常
    ' * パラメタ  :In  - SELERow - スタート行
    ' *            :In  - CFLG    - 1:置換文字列補完 2:チェックのみ
    ' *            :In  - CheckFile - 出力ファイル名
    '履歴      : 第一版
    '=============================================================================

    Public Function F_CheckMojiDan(ByVal SeleRow As Integer, ByVal CFLG As Integer, ByVal CheckFile As String) As Integer


        ' Compares every non-○ 段 row from SeleRow with every non-○ row of the grid, looking for
        ' rows with the same built block text and context but different replacements. Rows whose
        ' replacement is g_TAISYOGAI are left out on either side. CFLG 1 fills an empty
        ' replacement from the first non-empty one among such rows and never stops early. CFLG 2
        ' stops at the first conflict, appends a message to CheckFile if one is given, and returns
        ' the position. -1 means no conflict was reported or an exception occurred.
        Dim DB As String = ""
        Dim DanNo2 As Integer
        Dim X As Integer
        Dim I As Integer
        Dim J As Integer
        Dim S As Integer
        Dim DanNo As Integer
        Dim JFirst As String
        Dim Block As String
        Dim KaisoName As String
        Dim Chikan As String
        Dim BLCHARA As String
        Dim DTreeName As String
        Dim DTreeName2 As String
        Dim JTreeName As String = ""

        Dim BlockNextDX As String
        Dim BlockNextD As String
        Dim BlockNextD1 As String
        Dim EndOrStartFlg As Integer

        Dim DR As DataRow
        Dim DT As DataTable


        Try

            DT = g_XMLBaseDataSet.Tables(g_DataTableName(1))

            For X = SeleRow To UBound(g_DanNo)
                DanNo = g_DanNo(X)
                Block = g_XMLData(DanNo).F8_Block
                KaisoName = g_XMLData(DanNo).F15_KaisoUsed
                Chikan = g_XMLData(DanNo).F9_ReplaceText

                If Not Block = "○" Then
                    '○でブロックのラインを読み込む
                    JFirst = ""
                    DB = F_BLDANLineMake(X)
                    For I = 0 To UBound(g_DanNo)
                        DanNo2 = g_DanNo(I)
                        BLCHARA = g_XMLData(DanNo2).F8_Block
                        BlockNextDX = g_XMLData(DanNo2).F15_KaisoUsed
                        BlockNextD = g_XMLData(DanNo2).F9_ReplaceText

                        If Not BLCHARA = "○" And Not BlockNextD = g_TAISYOGAI Then

                            BlockNextD1 = F_BLDANLineMake(I)

                            If DB = BlockNextD1 And KaisoName = BlockNextDX And Not Chikan = BlockNextD And _
                                                                                    Not Chikan = g_TAISYOGAI Then

                                If CFLG = 1 Then
                                    If JFirst = "" And Not BlockNextD = "" Then
                                        JFirst = BlockNextD
                                    End If
                                    '2006/2/8　置換文字列追加
                                    If Chikan = "" And Not JFirst = "" Then
                                        g_XMLData(DanNo).F9_ReplaceText = JFirst

                                        ' The DataTable row is found by its XMLNo column rather
                                        ' than by position, and only the first equal row is
                                        ' updated, so the grid and g_XMLData show the same
                                        ' replacement.
                                        For J = 0 To UBound(g_DanNo)
                                            DR = DT.Rows(J)
                                            If CInt(DR("XMLNo")) = DanNo Then
                                                DR("置換文字列") = JFirst
                                                Exit For
                                            End If
                                        Next

                                    End If
                                ElseIf CFLG = 2 Then
                                    DTreeName = g_XMLData(DanNo).F11_TreeText
                                    DTreeName2 = g_XMLData(DanNo2).F11_TreeText
                                    DTreeName = Trim(DTreeName)
                                    DTreeName2 = Trim(DTreeName2)

                                    If Not CheckFile = "" Then

                                        Dim SW As New StreamWriter(CheckFile, True, System.Text.Encoding.Default)
                                        Try
                                            Dim WriteText As String = _
                                                "「置換設定(段)」タブをチェックしました。" & vbCrLf & _
                                                "「タグ」「属性」「階層利用」「ブロック」が同じで「置換文字列」が異なる行があります。" & vbCrLf & _
                                                "エラー行は以下の通りです。" & vbCrLf & _
                                                "　" & X & "　行目のタグ「" & DTreeName & "」の置換文字列「" & Chikan & "」" & vbCrLf & _
                                                "　" & I & "　行目のタグ「" & DTreeName2 & "」の置換文字列「" & BlockNextD & "」" & vbCrLf & _
                                                "以上"
                                            SW.Write(WriteText & vbCrLf)

                                        Catch

                                        Finally
                                            SW.Close()
                                        End Try

                                    End If


                                    Return X

                                End If


                            End If

                        End If

                    Next

                End If

            Next
            Return -1

        Catch

            Return -1

        End Try

    End Function


    '=============================================================================
    '機能      :出力ボタンが押されたことにより、別ファイル出力を行う
    '返り値    :True　 - 正常
    '履歴      :2005/04/18
    '=============================================================================
    Public Function F_SaveB2XAllFile(ByVal B2XFileName As String, ByVal result As DialogResult, _
                                     ByRef ErrMessage As String) As Boolean
        ' Saves in this order: the tag section goes to a fresh file, colours are refreshed in both
        ' grids for rows without a replacement, then F_SaveB2XReplace appends the rule sections.
        ' The cancel flag is checked after each progress step. A cancel returns False without
        ' setting ErrMessage, while a failed step sets the fixed failure text, replacing any
        ' message F_SaveB2XReplace produced.
        Try

            g_frmProgress.F_PROGRESSopen("保存中（基本設定）", 0)
            Call g_frmProgress.F_ViewProgBar("")
            If g_gblnCancelFlag = True Then
                Return False
            End If
            '基本設定の保存
            If F_SaveB2xKihon(B2XFileName, False, result) = False Then
                ErrMessage = "テーブルの保存に失敗しました。"
                Return False
            End If
            '置換設定の保存
            g_frmProgress.F_PROGRESSopen("保存中（置換設定）", 0)
            Call g_frmProgress.F_ViewProgBar("")
            If g_gblnCancelFlag = True Then
                Return False
            End If

            ' KUHAKU 1 regroups only rows with an empty replacement, so among identical blocks
            ' that have no replacement only one stays colour 0 and is written.
            Call F_RefreshColorBetween(0, g_DanMax, 1, 1)
            Call F_RefreshColorBetween(0, g_JiMax, 2, 1)

            If F_SaveB2XReplace(B2XFileName, result, ErrMessage) = False Then

                ErrMessage = "テーブルの保存に失敗しました。"
                Return False
            End If

            Return True

        Catch EX As Exception
            ErrMessage = "テーブルの保存に失敗しました。"
            Return False
        End Try

    End Function

    '=============================================================================
    ' * 機能      :置換設定をファイルに保存する
    ' * 返り値    :True　 - 正常終了
    ' * 履歴      :2005/04/18
    ' *          :2006/02/05 置換文字列がなくても保存するように変更
    '=============================================================================
    Public Function F_SaveB2XReplace(ByVal B2XFileName As String, ByVal result As DialogResult, _
                               ByRef ErrMessage As String) As Boolean

        ' Appends the rule part after the tag section. The para-rule and inline-rule section tags
        ' are given to F_WriteFile around the 段 lines and the 字 lines. Each side is built in the
        ' same steps: make the entries, count their blocks, add context and push/pop text (段
        ' only), then write by block count. F_LoadB2XTable finds the mixed-case tags because it
        ' compares in lower case.
        ErrMessage = ""
        Dim BlockDANMax As Integer = 0
        Dim BlockJIMax As Integer = 0

        Dim HozonDan(0) As T_B2XSaveData
        Dim HozonJI(0) As T_B2XSaveData

        Try
            g_frmProgress.F_ViewProgBar("")
            If g_gblnCancelFlag = True Then
                Return False
            End If
            '段定義ラインの書込み
            Call F_WriteFile(B2XFileName, vbCrLf & "<Para-rule>", False)

            'HozonDAN作成
            If F_HozonDanDataMake(B2XFileName, result, ErrMessage, HozonDan) = False Then
                Return False
            End If
            g_frmProgress.F_ViewProgBar("")
            If g_gblnCancelFlag = True Then
                Return False
            End If

            '段ブロック数確認段
            If F_BlockDansuCount(BlockDANMax, HozonDan) = False Then
                Return False
            End If
            g_frmProgress.F_ViewProgBar("")
            If g_gblnCancelFlag = True Then
                Return False
            End If
            '各行の一段目に階層情報セット
            If F_DanKaisoSet(HozonDan) = False Then
                Return False
            End If
            g_frmProgress.F_ViewProgBar("")
            If g_gblnCancelFlag = True Then
                Return False
            End If
            '作成
            If F_DanKakiko(B2XFileName, BlockDANMax, HozonDan) = False Then
                Return False

            End If

            g_frmProgress.F_ViewProgBar("")
            If g_gblnCancelFlag = True Then
                Return False
            End If
            Call F_WriteFile(B2XFileName, "</Para-rule>" & vbCrLf & vbCrLf & "<Inline-rule>", False)
            '字データ生成
            If F_HozonJiDataMake(B2XFileName, result, ErrMessage, HozonJI) = False Then
                Return False
            End If
            g_frmProgress.F_ViewProgBar("")
            If g_gblnCancelFlag = True Then
                Return False
            End If
            'ブロックJI数確認
            If F_BlockJIsuCount(BlockJIMax, HozonJI) = False Then
                Return False
            End If
            g_frmProgress.F_ViewProgBar("")
            If g_gblnCancelFlag = True Then
                Return False
            End If
            '作成
            If F_JiKakiko(B2XFileName, BlockJIMax, HozonJI) = False Then
                Return False
            End If

            Call F_WriteFile(B2XFileName, "</Inline-rule>", False)
            g_frmProgress.F_ViewProgBar("")
            If g_gblnCancelFlag = True Then
                Return False
            End If
            Return True

        Catch ex As Exception
            Return False

        End Try

    End Function

    '=============================================================================
    '機能      :保存テーブル項目作成（段）
    '返り値    :True　 - 正常終了
    '履歴      :2005/04/18
    '=============================================================================
    Public Function F_HozonDanDataMake(ByVal B2XFileName As String, ByVal result As DialogResult, _
                                       ByRef ErrMessage As String, ByRef HozonDan() As T_B2XSaveData) As Boolean
        ' Builds one save entry per colour-0 block of the 段 grid, so duplicates recoloured to 1
        ' are left out. Each entry holds the search text rebuilt from the rows, the replacement
        ' and context of the block's first row, the '¶'-joined node names and paths, and the first
        ' non-empty attribute string in the block, which F_DanKakiko uses for ordering. The array
        ' starts with g_DanMax + 1 slots and is cut to the entries used. With DialogResult.Yes the
        ' unused rule lines are then appended as they were read.
        Dim HozonIndex As Integer = -1
        Dim BlockBI As Integer
        Dim BlockBN As String
        Dim BlockBIX As Integer
        Dim BlockBNX As Integer
        Dim BlockIFX As Integer
        Dim BlockC As Integer
        Dim BlockX As Integer
        Dim I As Integer
        Dim J As Integer
        Dim UnusedMAX As Integer
        Dim KUGIRIBlock() As String
        Dim BlockSero As String
        Dim BlockCharGyoKugiri As String
        Dim BlockCharKugiri() As String
        Dim BlockCharKugiriNow As Integer
        Dim SNG As String
        Dim DANJotai As Integer
        Dim BlockLX As Integer
        Dim NowDanNo As Integer
        Dim A1 As String
        Dim LineText As String
        Dim Qx2 As String
        Dim AX1 As String
        Dim AX2 As String
        Dim AX3 As String
        Dim ALLQx As Integer
        Dim Q1 As Integer
        Dim D1 As String
        Dim NowSeto As String
        Dim NowKaiso As String
        Dim ZokuseigoSeto As String
        Dim ZokuseigoSeto2 As String
        Dim ZokuseigoSeto3 As String
        Dim ZokuseigoSeto4 As String
        Dim ZokuseigoSNG As String
        Dim ZokuseigoSNG2 As String
        Dim ZokuseigoSNG3 As String


        Try
            '＊保存時には全行のテーブルを作成する
            ReDim HozonDan(g_DanMax)
            '段がある場合実行
            If g_DanMax > 0 Then
                'BlockReplace前文字列生成
                For BlockBI = 0 To g_DanMax
                    '段数のデータを読み込む
                    BlockIFX = g_DanNo(BlockBI)
                    Try
                        If g_XMLData(BlockIFX).F0_RowNo Is System.DBNull.Value Then
                            Exit For
                        End If
                        If g_XMLData(BlockIFX).F0_RowNo = "" Then
                            Exit For
                        End If
                    Catch ex As Exception
                        Exit For
                    End Try
                    BlockC = CInt(g_XMLData(BlockIFX).F16_CellColor)
                    NowSeto = g_XMLData(BlockIFX).F9_ReplaceText
                    NowKaiso = g_XMLData(BlockIFX).F15_KaisoUsed
                    ZokuseigoSeto = g_XMLData(BlockIFX).F3_NodeName
                    ZokuseigoSeto2 = g_XMLData(BlockIFX).F2_ZetaiPath
                    '色が0の段のみ保存対象
                    If BlockC = 0 Then
                        D1 = g_XMLData(BlockIFX).F8_Block
                        ' Q1 is the number of rows after a ● row up to the next － or ● row. A －
                        ' row spans no further rows.
                        If D1 = "－" Then
                            Q1 = 0
                        ElseIf D1 = "●" Then
                            Q1 = 0
                            For BlockLX = BlockBI + 1 To g_DanMax
                                BlockIFX = g_DanNo(BlockLX)
                                A1 = g_XMLData(BlockIFX).F8_Block

                                If A1 = "－" Or A1 = "●" Then
                                    Exit For
                                End If
                                Q1 = Q1 + 1
                            Next
                        End If

                        HozonIndex = HozonIndex + 1
                        ALLQx = 0
                        HozonDan(HozonIndex).F1_ReplaceText = NowSeto
                        HozonDan(HozonIndex).F2_KaisoName = NowKaiso
                        HozonDan(HozonIndex).F5_NodeName = ZokuseigoSeto
                        HozonDan(HozonIndex).F6_ZetaiPath = ZokuseigoSeto2
                        HozonDan(HozonIndex).F0_SerchText = ""
                        ' Each block row adds one element to the search text. BlockBI + BlockLX
                        ' walks the block's grid positions in order.
                        For BlockLX = 0 To Q1
                            BlockIFX = g_DanNo(BlockBI + BlockLX)
                            ZokuseigoSNG = g_XMLData(BlockIFX).F14_EndOrStartTagFlg
                            ZokuseigoSeto2 = g_XMLData(BlockIFX).F2_ZetaiPath
                            ZokuseigoSeto = g_XMLData(BlockIFX).F3_NodeName
                            ZokuseigoSeto3 = g_XMLData(BlockIFX).F7_Zokusei
                            ZokuseigoSNG3 = g_XMLData(BlockIFX).F6_Naiyo
                            ZokuseigoSNG2 = ""

                            If ZokuseigoSNG = "1" Then
                                ZokuseigoSNG2 = "_end"
                            End If
                            ' Example: a ● p start row with attributes 'class=a' and content 有,
                            ' followed by a ○ p end row, gives '<"p"><M p class=a>$1¶<"p_end"><M
                            ' p_end>'. Each row whose F6_Naiyo is 有 adds the next '$n', numbered
                            ' within the block.
                            HozonDan(HozonIndex).F0_SerchText = HozonDan(HozonIndex).F0_SerchText _
                                                            & "<""" & ZokuseigoSeto & ZokuseigoSNG2 _
                                                            & """><M " & ZokuseigoSeto & ZokuseigoSNG2
                            If Not ZokuseigoSeto3 = "" And _
                               Not ZokuseigoSeto3 = "－" And _
                               Not ZokuseigoSeto3 = "○" Then
                                ZokuseigoSeto4 = ZokuseigoSeto3
                                ZokuseigoSeto4 = Replace(ZokuseigoSeto4, vbTab, " ")
                                ZokuseigoSeto4 = " " & ZokuseigoSeto4
                            Else
                                ZokuseigoSeto4 = ""
                            End If
                            If HozonDan(HozonIndex).F7_Zokusei = "" Then
                                HozonDan(HozonIndex).F7_Zokusei = ZokuseigoSeto4
                            End If
                            HozonDan(HozonIndex).F0_SerchText = HozonDan(HozonIndex).F0_SerchText _
                                                                 & ZokuseigoSeto4 & ">"
                            If ZokuseigoSNG3 = "有" Then
                                ALLQx = ALLQx + 1
                                HozonDan(HozonIndex).F0_SerchText = _
                                HozonDan(HozonIndex).F0_SerchText & "$" & ALLQx
                            End If

                            If BlockLX < Q1 Then
                                HozonDan(HozonIndex).F0_SerchText = _
                                HozonDan(HozonIndex).F0_SerchText & "¶"
                            End If
                            If BlockLX > 0 Then
                                HozonDan(HozonIndex).F5_NodeName = _
                                HozonDan(HozonIndex).F5_NodeName & "¶" & ZokuseigoSeto
                                HozonDan(HozonIndex).F6_ZetaiPath = _
                                HozonDan(HozonIndex).F6_ZetaiPath & "¶" & ZokuseigoSeto2
                            End If
                        Next
                        ' Skips the rows just folded into the entry, and the Next then moves to
                        ' the row after the block.
                        BlockBI = BlockBI + Q1

                    End If
                Next
            End If

        Catch ex As Exception

            Return False

        End Try

        ' Trims unused slots. When nothing was saved, HozonIndex is -1 and the array becomes
        ' empty.
        If HozonIndex < UBound(HozonDan) Then
            ReDim Preserve HozonDan(HozonIndex)
        End If

        Try
            If result = Windows.Forms.DialogResult.Yes Then
                UnusedMAX = g_UnusedDanList.Count - 1
                For BlockBI = 0 To UnusedMAX
                    HozonIndex = HozonIndex + 1
                    ReDim Preserve HozonDan(HozonIndex)
                    LineText = g_UnusedDanList(BlockBI).ToString()
                    LineText = Replace(LineText, vbTab, "")
                    LineText = Trim(LineText)
                    ' These entries get no path, so F_DanKaisoSet skips them and the line is
                    ' written exactly as stored here.
                    HozonDan(HozonIndex).F4_WriteData = LineText


                    ' A leading '/' marks a context. For '/ sec / <"p"><M p> : X', F0_SerchText
                    ' becomes '<"p"><M p> : X' and the context becomes '/ sec /', slashes
                    ' included; other lines get context ×. The block count set here is replaced by
                    ' F_BlockDansuCount, which counts '¶' in this text.
                    If Left(LineText, 1) = "/" Then
                        HozonDan(HozonIndex).F0_SerchText = Mid(LineText, InStr(2, LineText, "/") + 1)
                        HozonDan(HozonIndex).F0_SerchText = Trim(HozonDan(HozonIndex).F0_SerchText)
                        HozonDan(HozonIndex).F2_KaisoName = Mid(LineText, 1, InStr(2, LineText, "/"))
                        HozonDan(HozonIndex).F2_KaisoName = Trim(HozonDan(HozonIndex).F2_KaisoName)
                    Else
                        HozonDan(HozonIndex).F0_SerchText = LineText
                        HozonDan(HozonIndex).F2_KaisoName = "×"

                    End If
                    HozonDan(HozonIndex).F3_BlockCount = "0"


                Next
            End If
            Return True
        Catch ex As Exception

            Return False

        End Try


    End Function


    '=============================================================================
    '機能      :段で使うブロック数をカウントする
    '返り値    :True　 - 正常終了
    ' * パラメタ  :Out - BlockDANMax - 段ブロックMAX
    ' *            :In  - HozonDan   - 段デーブル
    '履歴      :2005/04/18
    '=============================================================================
    Public Function F_BlockDansuCount(ByRef BlockDANMax As Integer, _
                                      ByRef HozonDan() As T_B2XSaveData) As Boolean

        ' Sets each entry's block count to the number of '¶'-separated pieces of its search text
        ' and returns the largest count in BlockDANMax. For example, '<"p"><M p>¶<"p_end"><M
        ' p_end>' counts 2. Counting stops at the first entry with an empty search text.
        Dim Kugiri() As String
        Dim BlockNext As Integer

        BlockDANMax = 0

        Try

            For BlockNext = 0 To UBound(HozonDan)
                If HozonDan(BlockNext).F0_SerchText = "" Then
                    Exit For
                End If
                Kugiri = Strings.Split(HozonDan(BlockNext).F0_SerchText, "¶")

                HozonDan(BlockNext).F3_BlockCount = CStr(UBound(Kugiri) + 1)
                If BlockDANMax < CInt(HozonDan(BlockNext).F3_BlockCount) Then
                    BlockDANMax = CInt(HozonDan(BlockNext).F3_BlockCount)
                End If

            Next
            Return True
        Catch ex As Exception

            Return False

        End Try

    End Function


    '=============================================================================
    '機能      :各行の一段目に階層名と、階層解除データをセットする
    '返り値    :True　 - 正常終了
    ' * パラメタ  :Out - HozonDan   - 段テーブル
    '履歴      :2005/04/18
    '=============================================================================
    Public Function F_DanKaisoSet(ByRef HozonDan() As T_B2XSaveData) As Boolean

        ' Turns each built entry into its output line. The ▼ and ▲ markers that F_UnionXMLTableDan
        ' added to the context become a brace list, the markers are cut off the context name, and
        ' a context other than × is written as a '/ name /' prefix. Entries with no search text or
        ' no path, such as the unused lines added with DialogResult.Yes, are skipped and keep
        ' their F4_WriteData.
        Dim Denchi() As String
        Dim BlockNext As Integer
        Dim A1 As String
        Dim A2() As String
        Dim K As Integer

        Try
            '修正後の階層名を一段目の先頭に挿入
            For BlockNext = 0 To UBound(HozonDan)

                If HozonDan(BlockNext).F0_SerchText = "" Or _
                   HozonDan(BlockNext).F6_ZetaiPath = "" Then

                    Continue For

                End If
                '階層名を検査し、段一行目に階層名を書き加える
                A1 = ""

                ' Each '(▼x)' becomes ' pushContext x', joined by ', ', and each '(▲' then puts '
                ' popContext' in front. So context '×(▲a)(▼b)' gives '{ popContext, pushContext b
                ' }' with context ×.
                If InStr(1, HozonDan(BlockNext).F2_KaisoName, "(▼") > 0 Then
                    A2 = Strings.Split(HozonDan(BlockNext).F2_KaisoName, "(▼")
                    For K = 1 To UBound(A2)
                        A2(K) = Mid(A2(K), 1, InStr(1, A2(K), ")") - 1)
                        If A1 = "" Then
                            A1 = " pushContext " & A2(K)
                        Else
                            A1 = A1 & ", pushContext " & A2(K)
                        End If
                    Next
                End If
                If InStr(1, HozonDan(BlockNext).F2_KaisoName, "(▲") > 0 Then
                    A2 = Strings.Split(HozonDan(BlockNext).F2_KaisoName, "(▲")
                    For K = 1 To UBound(A2)
                        If A1 = "" Then
                            A1 = " popContext"
                        Else
                            A1 = " popContext," & A1
                        End If
                    Next
                End If

                '置換文字列()付けで○になっていそうなのを予防
                If InStr(1, HozonDan(BlockNext).F2_KaisoName, "(") > 0 Then
                    HozonDan(BlockNext).F2_KaisoName = Mid(HozonDan(BlockNext).F2_KaisoName, 1, InStr(1, HozonDan(BlockNext).F2_KaisoName, "(") - 1)
                End If
                If Not A1 = "" Then
                    A1 = "{" & A1 & " }"
                End If
                ' With a context the line reads '/ sec / search : {…}replacement', which
                ' F_LoadB2XTable splits back at the slashes, the first ':' and the braces.
                If Not HozonDan(BlockNext).F2_KaisoName = "×" Then
                    HozonDan(BlockNext).F4_WriteData = _
                  "/ " & HozonDan(BlockNext).F2_KaisoName & " / " & HozonDan(BlockNext).F0_SerchText & " : " & A1 & HozonDan(BlockNext).F1_ReplaceText

                ElseIf HozonDan(BlockNext).F2_KaisoName = "×" Then
                    HozonDan(BlockNext).F4_WriteData = _
                    HozonDan(BlockNext).F0_SerchText & " : " & A1 & HozonDan(BlockNext).F1_ReplaceText

                End If
            Next

            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    '=============================================================================
    '機能      :基本段の内容をファイルに書き込む
    '返り値    :True　 - 正常終了
    ' * パラメタ  :In  - B2XFileName   - 保存ファイル名
    ' *            :In  - BlockDANMax  - 段ブロックMAX
    ' *            :In  - HozonDan     - 段テーブル
    '履歴      :2005/04/18
    '=============================================================================
    Public Function F_DanKakiko(ByVal B2XFileName As String, _
        ByRef BlockDANMax As Integer, ByRef HozonDan() As T_B2XSaveData) As Boolean

        ' Appends the entries grouped by block count from BlockDANMax down to 1, and within each
        ' count in four passes: context set with attributes, context set without attributes, no
        ' context with attributes, no context without attributes. Entries whose block count is 0
        ' are never written. A line containing g_TAISYOGAI is written behind '#', and
        ' F_LoadB2XTable still reads it as a rule.
        Dim BlockBI As Integer
        Dim BlockBN As Integer
        Dim BlockMA As Integer
        Dim X As Integer
        'Write明細行の書込み

        BlockMA = UBound(HozonDan)
        Try

            Dim SW As New StreamWriter(B2XFileName, True, System.Text.Encoding.Default)
            Try

                'ブロック数の降順
                For BlockBI = BlockDANMax To 1 Step -1
                    For X = 0 To BlockMA
                        If HozonDan(X).F0_SerchText = "" Then
                            Continue For
                        End If

                        If Not HozonDan(X).F2_KaisoName = "×" And _
                           CLng(HozonDan(X).F3_BlockCount) = BlockBI And _
                           Not HozonDan(X).F7_Zokusei = "" Then
                            If InStr(1, HozonDan(X).F4_WriteData, g_TAISYOGAI) > 0 Then
                                SW.Write("#" & HozonDan(X).F4_WriteData & vbCrLf)

                            Else
                                SW.Write(HozonDan(X).F4_WriteData & vbCrLf)
                            End If
                        End If
                    Next
                    For X = 0 To BlockMA

                        If HozonDan(X).F0_SerchText = "" Then
                            Continue For
                        End If
                        If Not HozonDan(X).F2_KaisoName = "×" And _
                           CLng(HozonDan(X).F3_BlockCount) = BlockBI And _
                           HozonDan(X).F7_Zokusei = "" Then
                            If InStr(1, HozonDan(X).F4_WriteData, g_TAISYOGAI) > 0 Then
                                SW.Write("#" & HozonDan(X).F4_WriteData & vbCrLf)

                            Else
                                SW.Write(HozonDan(X).F4_WriteData & vbCrLf)
                            End If
                        End If
                    Next
                    For X = 0 To BlockMA
                        If HozonDan(X).F0_SerchText = "" Then
                            Continue For
                        End If
                        If HozonDan(X).F2_KaisoName = "×" And _
                           CLng(HozonDan(X).F3_BlockCount) = BlockBI And _
                           Not HozonDan(X).F7_Zokusei = "" Then
                            If InStr(1, HozonDan(X).F4_WriteData, g_TAISYOGAI) > 0 Then
                                SW.Write("#" & HozonDan(X).F4_WriteData & vbCrLf)

                            Else
                                SW.Write(HozonDan(X).F4_WriteData & vbCrLf)
                            End If
                        End If
                    Next
                    For X = 0 To BlockMA
                        If HozonDan(X).F0_SerchText = "" Then
                            Continue For
                        End If

                        If HozonDan(X).F2_KaisoName = "×" And _
                           CLng(HozonDan(X).F3_BlockCount) = BlockBI And _
                           HozonDan(X).F7_Zokusei = "" Then

                            If InStr(1, HozonDan(X).F4_WriteData, g_TAISYOGAI) > 0 Then
                                SW.Write("#" & HozonDan(X).F4_WriteData & vbCrLf)

                            Else
                                SW.Write(HozonDan(X).F4_WriteData & vbCrLf)
                            End If
                        End If

                    Next

                Next


                Return True


            Catch ex As Exception

                Return False

            Finally
                SW.Close()

            End Try

        Catch ex As Exception
            Return False
        End Try

    End Function

    '=============================================================================
    '機能      :保存テーブル項目作成（字）
    '返り値    :True　 - 正常終了
    ' * パラメタ  Out - HozonJI   - 字テーブル
    ' *          In  - B2XFileName - 出力ファイル名
    '履歴      :2005/04/18
    '=============================================================================
    Public Function F_HozonJiDataMake(ByVal B2XFileName As String, ByVal result As DialogResult, _
                                      ByRef ErrMessage As String, ByRef HozonJI() As T_B2XSaveData) As Boolean

        ' Counterpart of F_HozonDanDataMake for the 字 grid: one entry per colour-0 block, with the
        ' tags concatenated without '¶', the replacement of the block's first row, and no context,
        ' path or attribute fields. The array starts at the size of g_JINo and is trimmed only
        ' when g_JiMax is above 0. With DialogResult.Yes each unused inline line is split into
        ' search and replacement and appended.
        Dim HozonX As Integer = -1
        Dim I As Integer


        Dim BlockBI As Integer
        Dim BlockBN As String
        Dim BlockBIX As Integer
        Dim BlockBNX As Integer
        Dim BlockBNXX As Integer
        Dim BlockC As Integer
        Dim BlockCX As Integer
        Dim BlockBX As Integer
        Dim BlockIFX As Integer
        Dim BlockNextCX As Integer
        Dim BL As Integer
        Dim J As Integer
        Dim UnusedMAX As Integer
        Dim KUGIRIBlock() As String
        Dim BlockSero As String
        Dim BlockCharGyoKugiri As String
        Dim BlockCharKugiri() As String
        Dim BlockCharKugiriNow As Integer
        Dim JISeto As String
        Dim JIJotai As Integer
        Dim BlockLX As Integer
        Dim NowDanNo As Integer
        Dim JiBlockNo As Integer
        Dim A1 As String
        Dim LineText As String
        Dim Qx2 As String
        Dim Ax1 As String
        Dim Ax2 As String
        Dim Ax3 As String
        Dim ALLQx As Integer
        Dim Q1 As Integer
        Dim NowSeto As String
        Dim NowSeto2 As String
        Dim ZokuseigoSNG As String
        Dim ZokuseigoSNG2 As String
        Dim ZokuseigoSNG3 As String
        Dim ZokuseigoSeto As String
        Dim ZokuseigoSeto3 As String
        Dim ZokuseigoSeto4 As String

        Dim CX As String
        Dim DNo1 As Integer

        '字がある場合実行
        BlockNextCX = UBound(g_JINo)
        ReDim HozonJI(BlockNextCX)

        If g_JiMax > 0 Then


            Try
                '字作成
                'BlockReplace前文字列生成
                '字数のデータを読み込む
                For BlockBI = 0 To g_JiMax
                    JiBlockNo = g_JINo(BlockBI)

                    Try
                        If g_XMLData(JiBlockNo).F0_RowNo Is System.DBNull.Value Then
                            Exit For
                        End If
                        If g_XMLData(JiBlockNo).F0_RowNo = "" Then
                            Exit For
                        End If
                    Catch ex As Exception
                        Exit For
                    End Try

                    BlockC = CInt(g_XMLData(JiBlockNo).F16_CellColor)
                    '色が0の字のみ保存対象
                    If BlockC = 0 Then

                        NowSeto = g_XMLData(JiBlockNo).F8_Block
                        NowSeto2 = g_XMLData(JiBlockNo).F9_ReplaceText

                        'BlockForward文字列設定（現在行から後）
                        If NowSeto = "－" Then
                            Q1 = 0
                        ElseIf NowSeto = "●" Then
                            Q1 = 0
                            For BlockLX = BlockBI + 1 To UBound(g_JINo)
                                JiBlockNo = g_JINo(BlockLX)
                                A1 = g_XMLData(JiBlockNo).F8_Block
                                If A1 = "－" Or A1 = "●" Then
                                    Exit For
                                End If
                                Q1 = Q1 + 1
                            Next
                        End If

                        HozonX = HozonX + 1
                        ALLQx = 0
                        HozonJI(HozonX).F1_ReplaceText = NowSeto2
                        HozonJI(HozonX).F0_SerchText = ""

                        '検索文字列生成
                        For BlockLX = 0 To Q1
                            JiBlockNo = g_JINo(BlockBI + BlockLX)
                            ZokuseigoSNG = g_XMLData(JiBlockNo).F14_EndOrStartTagFlg
                            ZokuseigoSeto = g_XMLData(JiBlockNo).F3_NodeName
                            ZokuseigoSNG2 = g_XMLData(JiBlockNo).F6_Naiyo
                            ZokuseigoSeto3 = g_XMLData(JiBlockNo).F7_Zokusei

                            ZokuseigoSNG3 = ""
                            If ZokuseigoSNG = "1" Then
                                ZokuseigoSNG3 = "_end"
                            End If
                            ' Example: an em start row with content 有 followed by an em end row
                            ' gives '<M em>$1<M em_end>'.
                            HozonJI(HozonX).F0_SerchText = HozonJI(HozonX).F0_SerchText _
                                                                    & "<M " & ZokuseigoSeto & ZokuseigoSNG3

                            If Not ZokuseigoSeto3 = "" And _
                               Not ZokuseigoSeto3 = "－" And _
                               Not ZokuseigoSeto3 = "○" Then
                                ZokuseigoSeto4 = ZokuseigoSeto3
                                ZokuseigoSeto4 = Replace(ZokuseigoSeto4, vbTab, " ")
                                ZokuseigoSeto4 = " " & ZokuseigoSeto4
                            Else
                                ZokuseigoSeto4 = ""
                            End If
                            HozonJI(HozonX).F0_SerchText = HozonJI(HozonX).F0_SerchText _
                                                                & ZokuseigoSeto4 & ">"
                            If ZokuseigoSNG2 = "有" Then
                                ALLQx = ALLQx + 1
                                HozonJI(HozonX).F0_SerchText = _
                                HozonJI(HozonX).F0_SerchText & "$" & ALLQx
                            End If

                        Next
                        BlockBI = BlockBI + Q1


                    End If
                Next

                If HozonX < UBound(HozonJI) Then
                    ReDim Preserve HozonJI(HozonX)
                End If

            Catch ex As Exception

                Return False

            End Try

        End If

        Try
            If result = Windows.Forms.DialogResult.Yes Then
                UnusedMAX = g_UnusedJiList.Count - 1
                For BlockBI = 0 To UnusedMAX
                    LineText = g_UnusedJiList(BlockBI).ToString()
                    LineText = Replace(LineText, vbTab, "")
                    LineText = Trim(LineText)
                    ' Entries in g_UnusedJiList come from rule lines that contained ':', so piece
                    ' 1 exists. Everything after the first ':' is the replacement.
                    KUGIRIBlock = Strings.Split(LineText, ":", 2)

                    HozonX = HozonX + 1
                    ReDim Preserve HozonJI(HozonX)
                    KUGIRIBlock(0) = Trim(KUGIRIBlock(0))
                    HozonJI(HozonX).F0_SerchText = KUGIRIBlock(0)
                    KUGIRIBlock(1) = Trim(KUGIRIBlock(1))
                    HozonJI(HozonX).F1_ReplaceText = KUGIRIBlock(1)
                    HozonJI(HozonX).F3_BlockCount = "0"

                Next
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try


    End Function

    '=============================================================================
    '機能      :字で使うブロック数をカウントする
    '返り値    :True　 - 正常終了
    ' * パラメタ  :Out - BlockJIMax - 字ブロックMAX
    ' *            :In  - HozonJI   - 字テーブル
    '履歴      :2005/04/18
    '=============================================================================
    Public Function F_BlockJIsuCount(ByRef BlockJIMax As Integer, ByRef HozonJI() As T_B2XSaveData) As Boolean

        ' The block count of a 字 entry is the number of '<M ' occurrences, which is the UBound of
        ' the split: '<M em>$1<M em_end>' gives 2. Counting stops at the first entry with an empty
        ' search text, and BlockJIMax returns the largest count.
        Dim Kugiri() As String
        Dim BlockNext As Integer
        BlockJIMax = 0

        Try
            For BlockNext = 0 To UBound(HozonJI)
                If HozonJI(BlockNext).F0_SerchText = "" Then
                    Exit For
                End If
                Kugiri = Strings.Split(HozonJI(BlockNext).F0_SerchText, "<M ")

                HozonJI(BlockNext).F3_BlockCount = UBound(Kugiri).ToString()
                If BlockJIMax < CInt(HozonJI(BlockNext).F3_BlockCount) Then
                    BlockJIMax = CInt(HozonJI(BlockNext).F3_BlockCount)
                End If
            Next
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function
    '=============================================================================
    '機能      :基本字の内容をファイルに書き込む
    '返り値    :True　 - 正常終了
    ' * パラメタ  :In - B2XFileName - 保存ファイル名
    ' *            :In   BlockJIMax - 字ブロックMAX
    ' *            :In   HozonJI   - 字テーブル
    '履歴      :2005/04/18
    '=============================================================================
    Public Function F_JiKakiko(ByVal B2XFileName As String, ByRef BlockJIMax As Integer, ByRef HozonJI() As T_B2XSaveData) As Boolean

        ' Appends 'search : replacement' lines for block counts from BlockJIMax down to 1, in
        ' array order within each count. Entries with count 0 are not written. Unlike the 段 side,
        ' the '#' prefix is added only when g_TAISYOGAI appears in the replacement.
        Dim BlockBI As Integer
        Dim BlockMA As Integer
        Dim X As Integer

        Try

            Dim SW As New StreamWriter(B2XFileName, True, System.Text.Encoding.Default)
            Try

                'ブロック数の降順
                For BlockBI = BlockJIMax To 1 Step -1
                    For X = 0 To UBound(HozonJI)
                        If HozonJI(X).F0_SerchText = "" Then
                            Continue For
                        End If
                        If CLng(HozonJI(X).F3_BlockCount) = BlockBI Then
                            If InStr(1, HozonJI(X).F1_ReplaceText, g_TAISYOGAI) > 0 Then
                                SW.Write("#" & HozonJI(X).F0_SerchText & " : " & HozonJI(X).F1_ReplaceText & vbCrLf)
                            Else
                                SW.Write(HozonJI(X).F0_SerchText & " : " & HozonJI(X).F1_ReplaceText & vbCrLf)

                            End If
                        End If
                    Next
                Next

                Return True

            Catch ex As Exception

                Return False

            Finally
                SW.Close()
            End Try

        Catch ex As Exception

            Return False

        End Try

    End Function

    '=============================================================================
    '機能      :階層を削除する/全データに解除データとして埋め込む
    '返り値    :True　 - 処理成功
    ' * パラメタ  :In  - tagName - 検査タグ名
    '履歴      :2004/10/28 第一版
    '=============================================================================
    Public Function F_KAIClearSet(ByVal tagName As String, ByVal SYURYO As Integer) As Boolean

        ' Removes the context from the rows of one tag: every g_XMLData row with that node name
        ' when SYURYO is 0, or only its end rows when SYURYO is 1. Each such row gets an empty
        ' F17_KaisoName and F15_KaisoUsed ×, the value that F_XMLMatch and F_DanKaisoSet treat as
        ' no context.
        Dim I As Integer
        Dim NowJ As Integer
        Dim NowTagName As String
        Dim NowEndorStart As String


        Try
            '入力されたタグ名に一致する開始タグ段の開始タグ段 階層名を消す
            '同じ名前において終了タグに開始タグがある場合には対策しないことにする
            For I = 0 To UBound(g_XMLData)

                NowTagName = g_XMLData(I).F3_NodeName
                NowEndorStart = g_XMLData(I).F14_EndOrStartTagFlg

                '必要であれば終了タグ段も
                If NowTagName = tagName And (SYURYO = 1 And NowEndorStart = "1" Or SYURYO = 0) Then
                    g_XMLData(I).F17_KaisoName = ""
                    g_XMLData(I).F15_KaisoUsed = "×"
                End If
            Next

            Return True

        Catch Ex As Exception

            Return False

        End Try

    End Function

    '=============================================================================
    '機能      :階層を設定する
    '返り値    :True　 - 処理成功
    ' * パラメタ  :In  - tagName - 検査タグ名
    '履歴      :2004/10/28 第一版
    '=============================================================================
    Public Function F_KAISET(ByVal tagName As String, ByVal SYURYO As Integer) As Boolean

        ' For each row of the tag (all its rows when SYURYO is 0, end rows only when it is 1),
        ' copies F17_KaisoName from the first later row that is 段, has a non-empty F17_KaisoName
        ' and is not an end row whose end tag is optional. A row with no such follower keeps its
        ' value.
        Dim I As Integer
        Dim NowRowNo As Integer
        Dim NowTagName As String
        Dim NowEndorStart As String
        Dim TanJi As String
        Dim TTag As String
        Dim NowKaiso As String

        Try

            '選択した項目と同じものを探し、下の段の最初の開始タグを検索し、最初に
            '設定されている段階層を選択段に入力する
            '同じ名前において終了タグに開始タグがある場合には対策しないことにする
            For I = 0 To UBound(g_XMLData)

                NowTagName = g_XMLData(I).F3_NodeName
                NowEndorStart = g_XMLData(I).F14_EndOrStartTagFlg
                '必要であれば終了タグ段も
                If NowTagName = tagName And (SYURYO = 1 And NowEndorStart = "1" Or SYURYO = 0) Then
                    For NowRowNo = I + 1 To UBound(g_XMLData)
                        NowKaiso = g_XMLData(NowRowNo).F17_KaisoName
                        NowEndorStart = g_XMLData(NowRowNo).F14_EndOrStartTagFlg
                        TanJi = g_XMLData(NowRowNo).F4_DanOrJi
                        TTag = g_XMLData(NowRowNo).F5_EndTag
                        If TanJi = "段" And Not _
                            (NowEndorStart = "1" And TTag = "省略可") And _
                                            Not NowKaiso = "" Then
                            g_XMLData(I).F17_KaisoName = g_XMLData(NowRowNo).F17_KaisoName
                            Exit For
                        End If
                    Next
                End If
            Next

            Return True

        Catch Ex As Exception

            Return False

        End Try

    End Function

    '=============================================================================
    ' * 機能      :開始時に矛盾を発見する
    ' * 返り値    :True　 - 矛盾なし
    ' *            :False - 矛盾有り
    ' * パラメタ  :In  - TagName - タグ名
    ' *            :In  - checkMod - 0:字に変更する場合
    ' *                            - 1:段に変更する場合
    ' *                            - 2:終了タグを省略可に変更する場合
    ' *                            - 3:終了タグを必須に変更する場合
    ' *          :Out - ErrMessage -　警告メッセージ
    ' * 履歴      :2004/09/29 第一版
    ' *          :2006/02/01 引数追加、StrCheckに仮に統一
    '=============================================================================
    Public Function F_ErrCheck_Kihon(ByVal TagName As String, ByVal checkMod As Integer, ByRef ErrMessage As String, ByVal DanJiNowText As String) As Boolean
        ' Checks whether the tag-section setting of TagName may change: checkMod 0 switches to 字,
        ' 1 to 段, 2 to an optional end tag and 3 to a required one; StrCheck only fills the
        ' message. Every g_XMLData row of the tag is tested, and the first failing rule sets
        ' ErrMessage and returns False. True means no rule failed. An exception returns False with
        ' ErrMessage empty.
        ErrMessage = ""

        Dim I As Integer
        Dim KaisoName As String
        Dim EndOrStartFlg As Integer
        Dim Block As String
        Dim DanOrJi As String
        Dim NodeText As String

        Dim StrCheck As String = ""

        Select Case checkMod
            Case 0
                StrCheck = "字"
            Case 1
                StrCheck = "段"
            Case 2
                StrCheck = "省略可"
            Case 3
                StrCheck = "必須"
        End Select


        Dim J As Integer
        Dim NowEndTag As String
        Dim NowDorJ As String
        Dim EndEndFlg As Integer
        Dim NowEndor As String
        Dim NowBLock As String

        Try

            '同じ名前において終了タグに開始タグがある場合には対策しないことにする
            For I = 0 To UBound(g_XMLData)

                NodeText = g_XMLData(I).F3_NodeName
                'アイコンに対する処理
                KaisoName = g_XMLData(I).F15_KaisoUsed
                EndOrStartFlg = CInt(g_XMLData(I).F14_EndOrStartTagFlg)
                Block = g_XMLData(I).F8_Block

                '階層利用が設定されていれば変更不可でエラー表示
                DanOrJi = g_XMLData(I).F4_DanOrJi
                ' Switching to 字, or making the end tag optional while on an end row, is refused
                ' when the row carries a ▼ or ▲ marker in F15_KaisoUsed.
                If (checkMod = 2 Or checkMod = 0) And NodeText = TagName _
                  And (InStr(1, KaisoName, "(▲") > 0 Or InStr(1, KaisoName, "(▼") > 0) _
                  And (checkMod = 2 And EndOrStartFlg = 1 Or checkMod = 0) Then
                    ErrMessage = "「" & TagName & "」は、階層利用の開始マーク「▼」もしくは、終了マーク「▲」が" & vbCrLf & _
                                           "使用されているため、「" & StrCheck & "」に切り替えることはできません。"
                    Return False
                End If

                'ブロックが設定されていればエラー表示
                If (checkMod = 0 Or checkMod = 1) And NodeText = TagName _
                      And Not Block = "－" Then

                    ErrMessage = "「" & TagName & "」は、ブロックが設定されているため" & vbCrLf & _
                                           "「" & StrCheck & "」に切り替えることはできません。"
                    Return False
                End If

                '前後にブロックがある場合はエラー
                If NodeText = TagName And (checkMod = 1 Or _
                  checkMod = 3 And EndOrStartFlg = 1 Or checkMod = 0) Then
                    ' Finds the next row of kind DanJiNowText, skipping end rows whose end tag is
                    ' optional. If that row is a block follower (○) the change is refused;
                    ' otherwise the scan stops there.
                    For J = I + 1 To UBound(g_XMLData)
                        NowBLock = g_XMLData(J).F8_Block
                        EndEndFlg = CInt(g_XMLData(J).F14_EndOrStartTagFlg)
                        NowDorJ = g_XMLData(J).F4_DanOrJi
                        NowEndor = g_XMLData(J).F5_EndTag
                        If NowDorJ = DanJiNowText And Not _
                            (EndEndFlg = 1 And NowEndor = "省略可") Then
                            If NowBLock = "○" Then
                                ErrMessage = "「" & TagName & "」は、前後のタグがブロックとして設定されているため" & vbCrLf & _
                                                       "「" & StrCheck & "」に切り替えることはできません。"
                                Return False
                            Else
                                Exit For
                            End If
                        End If
                    Next
                End If
                '終了タグを省略可にするときにブロック処理がされている場合、変更できない
                If checkMod = 2 And NodeText = TagName _
                      And Not Block = "－" And EndOrStartFlg = 1 Then

                    ErrMessage = "「" & TagName & "」は、ブロックが設定されているため" & vbCrLf & _
                                           "「" & StrCheck & "」に切り替えることはできません。"

                    Return False
                End If

            Next

            Return True

        Catch Ex As Exception

            Return False

        End Try

    End Function


    '=============================================================================
    '機能      :開始または終了地点のどちらかをクリック時にツリーの開閉処理を行う
    '返り値    :True　 - 処理成功
    ' * パラメタ  :In  - ClickRow  - クリック行
    ' *            :In  - ClickPath - クリック相対パス(パス+NodeName+/)
    ' *            :In  - PlusMinus - 0:- 1:+
    '履歴      :2004/09/30 第一版
    '=============================================================================
    Public Function F_TreeChange(ByVal ClickRow As Integer, ByVal ClickPath As String, _
                                 ByVal PlusMinus As Integer) As Boolean
        ' Shows or hides the 段 rows below grid position ClickRow by setting F10_KaisoViewFlg, then
        ' flips the '+ ' or '- ' mark in the clicked row's tree text. A row is inside the clicked
        ' element while its path plus node name plus '/' starts with ClickPath, and the walk stops
        ' at the first row outside. With ClickPath '/a/b/', a row with path '/a/b/' and name c
        ' gives '/a/b/c/' and is inside.
        Dim I As Integer
        Dim SerchP As String
        Dim SerchK As Integer
        Dim NowLAllRow As Integer
        Dim NowLKaiso As Integer
        Dim NowLZettaiPath As String
        Dim NowLNodeName As String
        Dim NowLKaiso2 As String
        Dim NowLEndOrStart As String
        Dim PlusMinus2 As String
        Dim tagBLock As String

        Try


            If PlusMinus = 1 Then
                '+にする場合、参照パスに本当に入っているか検証してから行う
                'まず次の階層の検証から
                SerchP = ""
                SerchK = -1
                For I = ClickRow + 1 To UBound(g_DanNo)
                    NowLAllRow = g_DanNo(I)
                    NowLKaiso = CInt(g_XMLData(NowLAllRow).F1_Kaiso)
                    NowLZettaiPath = g_XMLData(NowLAllRow).F2_ZetaiPath
                    NowLNodeName = g_XMLData(NowLAllRow).F3_NodeName
                    NowLKaiso2 = g_XMLData(NowLAllRow).F11_TreeText
                    NowLEndOrStart = g_XMLData(NowLAllRow).F14_EndOrStartTagFlg

                    If Not (ClickPath = Left(NowLZettaiPath & NowLNodeName & "/", Len(ClickPath))) Then
                        Exit For
                    End If
                    g_XMLData(NowLAllRow).F10_KaisoViewFlg = "1"
                    '階層が変化したか
                    If (SerchK = -1 Or SerchK = NowLKaiso) And _
                            (InStr(1, NowLKaiso2, "+ ", CompareMethod.Binary) > 0) Then
                        If SerchK = -1 Then
                            SerchK = NowLKaiso
                        End If

                        SerchP = NowLZettaiPath & NowLNodeName & "/"
                    ElseIf (Not SerchP = "") And SerchP = _
                        Left(NowLZettaiPath & NowLNodeName & "/", Len(SerchP)) Then
                        g_XMLData(NowLAllRow).F10_KaisoViewFlg = "0"

                        If SerchP = NowLZettaiPath & NowLNodeName & "/" And NowLEndOrStart = "1" Then

                            SerchP = ""
                        End If
                    End If
                Next
                NowLAllRow = g_DanNo(ClickRow)
                PlusMinus2 = g_XMLData(NowLAllRow).F11_TreeText
                PlusMinus2 = Replace(PlusMinus2, "+ ", "- ")
                g_XMLData(NowLAllRow).F11_TreeText = PlusMinus2
                g_XMLData(NowLAllRow).F10_KaisoViewFlg = "1"
            ElseIf PlusMinus = 0 Then
                '-にする場合
                For I = ClickRow + 1 To UBound(g_DanNo)
                    NowLAllRow = g_DanNo(I)
                    NowLZettaiPath = g_XMLData(NowLAllRow).F2_ZetaiPath
                    NowLNodeName = g_XMLData(NowLAllRow).F3_NodeName
                    NowLKaiso2 = g_XMLData(NowLAllRow).F11_TreeText

                    If Not (ClickPath = _
                        Left(NowLZettaiPath & NowLNodeName & "/", Len(ClickPath))) Then
                        'クリックポイントパスが異なった場合
                        Exit For
                    End If
                    ' Collapsing hides rows until a row with exactly the clicked path that carries
                    ' a '+ ' or '- ' mark appears, which is a following element with the same name
                    ' and parent. Rows with that exact path but no such mark are hidden with the
                    ' rest.
                    If ClickPath = NowLZettaiPath & NowLNodeName & "/" Then
                        If (InStr(1, NowLKaiso2, "+ ", CompareMethod.Binary) > 0) _
                            Or (InStr(1, NowLKaiso2, "- ", CompareMethod.Binary) > 0) Then
                            'クリックポイントと同パスの場合であって、かつそこが開始タグであれば
                            '下記全て処理をとめる
                            Exit For
                        End If
                    End If

                    g_XMLData(NowLAllRow).F10_KaisoViewFlg = "0"

                Next
                '元をプラスに変更する
                NowLAllRow = g_DanNo(ClickRow)
                PlusMinus2 = g_XMLData(NowLAllRow).F11_TreeText
                PlusMinus2 = Replace(PlusMinus2, "- ", "+ ")
                g_XMLData(NowLAllRow).F11_TreeText = PlusMinus2
                g_XMLData(NowLAllRow).F10_KaisoViewFlg = "1"

            End If

            Return True

        Catch ex As Exception
            Return False

        End Try

    End Function

    '=============================================================================
    '機能      :段データの開始行を求める
    '返り値    :行  :  カーソルの階層行
    '          :-1  :  階層行がなかった場合
    ' * 履歴      :2005/4/26 新版
    '=============================================================================
    Function F_KaishiRow() As Integer

        ' Returns the first DataTable row index, up to g_DanMax, whose 階層利用 cell starts with ○, or
        ' -1 when none does or on an exception. F_KAISOMODOSU uses it as one end of the range it
        ' resets.
        Dim R As DataRow
        Dim DT As DataTable
        Dim SPOINT As String = ""
        Dim I As Integer

        Try
            DT = g_XMLBaseDataSet.Tables(g_DataTableName(1))
            For I = 0 To g_DanMax

                R = DT.Rows(I)
                SPOINT = R("階層利用").ToString()
                If Left(SPOINT, 1) = "○" Then
                    Return I
                End If

            Next
            Return -1

        Catch ex As Exception
            Return -1

        End Try

    End Function

    '=============================================================================
    '機能      :階層利用を開始または終了地点まで戻す
    '返り値    :True　 - 正常処理
    '          :False  - 該当パスがない
    ' * パラメタ  :In  - RLine     - クリック行
    ' *            :In  - ClickMark - クリック文字列(○×　空白)
    ' *            :In  - KAILine   -  開始行SHARE
    ' *            :In  - SYULine   -  終了行SHARE
    '履歴      :2004/10/01 第一版
    '         :2005/11/01 同階層名が含まれている場合でもOK
    '=============================================================================
    Public Function F_KAISOMODOSU(ByVal RLine As Integer, ByVal ClickMark As String, _
                                  ByRef KAILine As Integer, ByRef SYULine As Integer) As Boolean

        ' Reapplies the innermost context of row RLine, taken from its F17_KaisoName, to rows
        ' whose F15_KaisoUsed holds × or ○ placeholders. RLine is used both as a row of the second
        ' DataTable and as a g_DanNo position, so both are taken to follow the same order. KAILine
        ' and SYULine return the range that was edited. The result is True only when some
        ' F15_KaisoUsed was changed.
        Dim DT As DataTable
        Dim R As DataRow
        Dim NowKN As Integer
        Dim I As Integer
        Dim AllRowNo As Integer
        Dim KaiNo As Integer
        Dim KaisoName As String
        Dim KaisoNowMonji As String
        Dim NowA1 As String
        Dim NowKAI2 As String
        Dim NowSYU2 As Integer
        Dim NowG As String
        Dim KaiG() As String
        Dim KaisoHenkou As Boolean = False
        Dim NowG1 As String
        Dim KaiG3(0) As String
        Dim KaiG2NonJotai As String
        Dim KaisoNowMonji2 As String
        Dim ZokuseigoSeto4 As String
        Dim S As Integer
        Dim KaiKumi As Integer
        Dim M As Integer
        Dim NowD As String
        Dim NowD1 As String
        Dim NowD2 As String
        Dim NowK1 As String

        Try
            DT = g_XMLBaseDataSet.Tables(g_DataTableName(1))
            R = DT.Rows(RLine)
            NowKN = CInt(R("XMLNo"))
            NowA1 = g_XMLData(NowKN).F15_KaisoUsed
            NowKAI2 = g_XMLData(NowKN).F17_KaisoName

            NowSYU2 = F_KaishiRow()
            '開始行に相当する段部分の階層を取得する。
            If (NowSYU2 > -1) Then
                KaiG2NonJotai = g_XMLData(CInt(DT.Rows(NowSYU2)("XMLNo"))).F15_KaisoUsed
            Else
                KaiG2NonJotai = ""
            End If

            '現在行が否非、階層利用していない
            '現在行に階層名がない
            If Not Left(NowA1, 1) = "×" And Not Left(NowA1, 1) = "○" And _
               InStr(1, NowKAI2, NowA1, CompareMethod.Binary) = 0 Then
                Return False
            End If
            '現在行が終了部分でなく
            '階層利用が終点だった場合(1/11追加) 
            If InStr(1, NowKAI2, NowA1, CompareMethod.Binary) > 0 And Not _
                     KaiG2NonJotai = "○" Then
                Return False
            End If

            '編集する階層名
            NowG1 = ""
            ' NowG1 is the innermost name of the stack string: '(a)(b)' splits into '', 'a)' and
            ' 'b)' and gives b.
            If Not NowKAI2 = "" Then
                KaiG = Strings.Split(NowKAI2, "(")


                NowG1 = Mid(KaiG(UBound(KaiG)), 1, Len(KaiG(UBound(KaiG))) - 1)
                KaiG = Nothing
            End If

            SYULine = RLine
            KAILine = RLine
            '戻し行は○
            If ClickMark = "○" Then '1001変更
                '階層内に解除段が存在する場合
                If InStr(1, NowA1, "(▲" & NowG1 & ")", CompareMethod.Binary) > 0 Then
                    NowA1 = Replace(NowA1, "×", NowG1)
                    g_XMLData(NowKN).F15_KaisoUsed = NowA1

                    '現在行がブロック起点である場合
                    '連動するデータを解除してしまう
                    If g_XMLData(NowKN).F8_Block = "●" Then
                        '次の段から探す
                        For I = RLine + 1 To DT.Rows.Count - 1
                            R = DT.Rows(I)
                            KaiNo = CInt(R("XMLNo"))

                            If Not g_XMLData(KaiNo).F8_Block = "○" Then
                                Exit For
                            End If
                            g_XMLData(KaiNo).F15_KaisoUsed = NowA1
                        Next
                    End If
                    KaisoHenkou = True

                Else
                    NowG = F_BLDANLineMake(RLine)
                    KaiG3 = Strings.Split(NowG, "¶")

                    R = DT.Rows(RLine)
                    ' S is the grid position just after this row's block: its DanJiNo plus the
                    ' number of '¶' pieces. Blocks with the same built text are skipped. The row
                    ' takes the name at the first row that either closes the context with '(▲b)'
                    ' or has a context and different text. A row with × and different text ends
                    ' the search with no change.
                    S = CInt(R("DanJiNo")) + UBound(KaiG3) + 1
                    KaiG3 = Nothing
                    Do


                        AllRowNo = g_DanNo(S)


                        KaisoName = g_XMLData(AllRowNo).F15_KaisoUsed

                        KaisoNowMonji = F_BLDANLineMake(S)


                        If Not Left(KaisoName, 1) = "×" And _
                               Not NowG = KaisoNowMonji Or _
                               InStr(1, KaisoName, "(▲" & NowG1 & ")", CompareMethod.Binary) > 0 Then
                            NowA1 = Replace(NowA1, "×", NowG1)
                            g_XMLData(NowKN).F15_KaisoUsed = NowA1

                            '現在行がブロック起点である場合
                            '連動するデータを解除してしまう
                            If g_XMLData(NowKN).F8_Block = "●" Then
                                '次の段から探す
                                For I = RLine + 1 To DT.Rows.Count - 1
                                    R = DT.Rows(I)
                                    KaiNo = CInt(R("XMLNo"))

                                    If Not g_XMLData(KaiNo).F8_Block = "○" Then
                                        Exit For
                                    End If
                                    g_XMLData(KaiNo).F15_KaisoUsed = NowA1
                                Next
                            End If

                            KaisoHenkou = True

                            Exit Do
                            '○段のはずである
                        ElseIf NowG = KaisoNowMonji Then
                            KaiG3 = Strings.Split(KaisoNowMonji, "¶")
                            S = S + UBound(KaiG3) + 1
                        Else
                            Exit Do
                        End If
                    Loop
                End If

                '開始地点アンカーをクリックした場合
            ElseIf ClickMark = "" Then

                ' With an empty mark, the range runs from the ○ start row to RLine, in whichever
                ' order they lie. Every row in it must have NowG1 as its innermost stack name, or
                ' nothing changes and False is returned. Then × placeholders become the name, a
                ' value that is ○ or starts with '○(' has its ○ replaced by the name, and any
                ' other ○ is removed.
                KAILine = F_KaishiRow()
                If KAILine = -1 Then
                    Return False
                End If

                If SYULine < KAILine Then

                    SYULine = KAILine
                    KAILine = RLine
                End If

                '戻し行は空白の場合

                For I = KAILine To SYULine
                    R = DT.Rows(I)
                    AllRowNo = CInt(R("XMLNo"))
                    KaisoName = g_XMLData(AllRowNo).F17_KaisoName

                    KaisoNowMonji = ""
                    If Not KaisoName = "" Then
                        KaiG = Strings.Split(KaisoName, "(")


                        KaisoNowMonji = Mid(KaiG(UBound(KaiG)), 1, Len(KaiG(UBound(KaiG))) - 1)

                    End If
                    KaiG = Nothing
                    '同じ階層名でなければFalse
                    If Not KaisoNowMonji = NowG1 Then
                        Return False
                    End If

                Next

                For I = KAILine To SYULine

                    NowKN = g_DanNo(I)
                    NowA1 = g_XMLData(NowKN).F15_KaisoUsed
                    NowA1 = Replace(NowA1, "×", NowG1)

                    If NowA1 = "○" Or Left(NowA1, 2) = "○(" Then
                        NowA1 = Replace(NowA1, "○", NowG1)
                    Else
                        NowA1 = Replace(NowA1, "○", "")
                    End If
                    g_XMLData(NowKN).F15_KaisoUsed = NowA1


                Next

                KaisoHenkou = True

            End If

            '段レコード内容を逐一再表示
            If KaisoHenkou = True Then
                ' After a change, the name also goes to each non-○ row outside the edited range
                ' that meets three conditions: its built text equals that of a non-○ row inside
                ' the range, its F15_KaisoUsed starts with ×, and its innermost stack name is
                ' NowG1. The value is carried to its ○ followers when the in-range row is a ●
                ' block start.
                For I = 0 To UBound(g_DanNo)
                    AllRowNo = g_DanNo(I)
                    NowD1 = g_XMLData(AllRowNo).F8_Block
                    NowK1 = g_XMLData(AllRowNo).F17_KaisoName
                    NowA1 = g_XMLData(AllRowNo).F15_KaisoUsed
                    If (I < KAILine Or SYULine < I) And _
                         Not NowD1 = "○" Then
                        KaisoNowMonji = F_BLDANLineMake(I)

                        If Not NowK1 = "" Then
                            KaiG = Strings.Split(NowK1, "(")
                            KaisoNowMonji2 = Mid(KaiG(UBound(KaiG)), 1, Len(KaiG(UBound(KaiG))) - 1)
                            KaiG = Nothing
                        Else
                            KaisoNowMonji2 = ""
                        End If
                        For KaiKumi = KAILine To SYULine
                            NowKN = g_DanNo(KaiKumi)
                            NowD2 = g_XMLData(NowKN).F8_Block
                            If Not NowD2 = "○" Then
                                ZokuseigoSeto4 = F_BLDANLineMake(KaiKumi)


                                If KaisoNowMonji = ZokuseigoSeto4 And _
                                        Left(NowA1, 1) = "×" And _
                                            KaisoNowMonji2 = NowG1 Then

                                    NowA1 = Replace(NowA1, "×", NowG1)
                                    g_XMLData(AllRowNo).F15_KaisoUsed = NowA1

                                    '現在行がブロック起点である場合
                                    ' 一括してしまう
                                    If NowD2 = "●" Then
                                        For M = I + 1 To UBound(g_DanNo)
                                            KaiNo = g_DanNo(M)
                                            NowD = g_XMLData(KaiNo).F8_Block
                                            If Not NowD = "○" Then
                                                Exit For
                                            End If
                                            g_XMLData(KaiNo).F15_KaisoUsed = NowA1
                                        Next
                                    End If

                                End If
                            End If
                        Next
                    End If
                Next
            End If


            Return KaisoHenkou


        Catch ex As Exception
            Return False
        End Try


    End Function


    '=============================================================================
    '機能      :階層解除名（リストに無ければ、追加する）
    '返り値    :True　 - 処理成功
    ' * パラメタ  :In  - KName - 追加階層名
    '履歴      :2004/10/01 第一版
    '=============================================================================
    Public Function F_ALLKAISOpush(ByVal KName As String) As Boolean

        ' Adds KName unless an equal string is already listed. When the name is present, Exit
        ' Function leaves the default False, so True means the name was added.
        Dim I As Integer

        Try

            For I = 0 To g_ALLKaisoNAMEList.Count - 1

                If g_ALLKaisoNAMEList.Item(I).ToString = KName Then
                    Exit Function
                End If
            Next

            g_ALLKaisoNAMEList.Add(KName)

            Return True

        Catch Ex As Exception

            Return False

        End Try


    End Function

    '=============================================================================
    '機能      :階層解除名（リストにあるか？検索）
    '返り値    :True　 - リストにある
    '          :False　 - リストにない
    ' * パラメタ  :In  - KName - 検索階層名
    '履歴      :2005/10/26 第一版
    '=============================================================================
    Public Function F_ALLKAISOserch(ByVal KName As String) As Boolean

        ' Linear, case-sensitive search of g_ALLKaisoNAMEList. F_MaruPath calls it repeatedly to
        ' find a name that is not yet taken.
        Dim I As Integer

        Try

            For I = 0 To g_ALLKaisoNAMEList.Count - 1

                If g_ALLKaisoNAMEList.Item(I).ToString = KName Then
                    Return True
                End If
            Next

            Return False

        Catch Ex As Exception

            Return False

        End Try


    End Function

    '=============================================================================
    '機能      :階層解除名（リストにあれば、消す）
    '返り値    :True　 - 処理成功
    ' * パラメタ  :In  - KName - 削除階層名
    '履歴      :2004/10/01 第一版
    '=============================================================================
    Public Function F_ALLKAISOpop(ByVal KName As String) As Boolean

        ' Removes only the first equal entry and returns True whether or not one was found. False
        ' comes only from an exception.
        Dim I As Integer

        Try

            For I = 0 To g_ALLKaisoNAMEList.Count - 1

                If g_ALLKaisoNAMEList.Item(I).ToString = KName Then
                    g_ALLKaisoNAMEList.RemoveAt(I)
                    Return True
                End If
            Next
            Return True

        Catch Ex As Exception

            Return False

        End Try


    End Function

    '=============================================================================
    ' * 機能      :開始・終了地点の間にある同じ文字列を編集する
    ' * 返り値    :True　 - チェックOK
    ' * パラメタ  :In  - StartNo - スタート行段
    ' *            :In  - EndNo   - 終端行段
    ' *            :In  - SetFLG  - 0:削除 1:設定 2:構造データのみ変更
    ' *            :In  - BeforeStart - 同じ要素開始行段の階層名
    ' *            :In  - BeforeEnd   - 同じ要素終端行段の階層名
    ' * 特記事項  :2005/11/14 KaisoNameに対応
    ' * 履歴      :2004/10/01 第一版
    '=============================================================================
    Public Function F_KaisoSameTag(ByVal StartNo As Integer, ByVal EndNo As Integer, _
          ByVal BeforeStart As String, ByVal BeforeEnd As String, ByVal SetFLG As Integer) As Boolean
        ' Repeats an edit of the context range StartNo..EndNo on every matching pair of rows
        ' outside that range. A matching start row has the same tag, start/end flag, attributes
        ' and built search text as row StartNo, and context BeforeStart. A later end row is
        ' matched the same way against row EndNo, with context BeforeEnd. SetFLG 2 only copies the
        ' start row's context to matching start rows. SetFLG 1 sets the context on each pair and
        ' adds it to the rows between. SetFLG 0 removes BeforeEnd from them. Returns False when a
        ' start is left without an end or the reverse, or on an exception.
        Dim NowRow As Integer
        Dim AllSyuryo As Integer
        Dim ALLKaiso As String
        Dim ALLKaiso2 As String
        Dim ALLKaiso3 As String
        Dim ALLZokusei As String
        Dim ALLTag As String
        Dim NowYORow As Integer
        Dim NowYOSyuryo As String
        Dim NowYOKaiso As String
        Dim NowYOKaiso2 As String
        Dim NowYOKaiso3 As String
        Dim NowYOZokusei As String
        Dim NowYOTag As String
        Dim AllKAISTART As Integer
        Dim NowKaiso As String

        Dim NowKaiso2() As String

        Dim KaisoRiyou As String
        Dim AllYORow As Integer
        Dim NowRowNo As Integer
        Dim NowRowNoKaiso As String
        Dim NowRowNoKaiso1 As Integer
        Dim NowRowNoKaiso2 As String
        Dim NowRowNoKaiso3 As String
        Dim KaisoName As String

        Dim AllKAISTART2 As Integer
        Dim KaisoRiyou2 As String

        Dim NowYOKaiso2DEL As String
        Dim NowYOKaiso3DEL As String

        Dim Q1 As Integer
        Dim ALLNodeName As String
        Dim NodeA2 As String
        Dim NodeA3 As String
        Dim NodeA4 As String
        Dim A1 As Integer = 0
        Dim A2 As Integer = 0
        Dim NowRowNo1 As Integer
        Dim NowKaiso1 As String
        Dim NowKaiso2R As String


        AllKAISTART = 0
        AllKAISTART2 = 0
        Try
            ' Row EndNo supplies the end pattern (tag, flag and attributes) and the context
            ' ALLKaiso that is copied to matching end rows. Row StartNo supplies the start pattern
            ' and the context KaisoName that is copied to matching start rows.
            AllSyuryo = g_DanNo(EndNo)
            AllYORow = g_DanNo(StartNo)
            ALLKaiso = g_XMLData(AllSyuryo).F15_KaisoUsed
            ALLTag = g_XMLData(AllSyuryo).F14_EndOrStartTagFlg
            ALLZokusei = g_XMLData(AllSyuryo).F7_Zokusei
            ALLNodeName = g_XMLData(AllSyuryo).F3_NodeName
            NodeA2 = g_XMLData(AllYORow).F3_NodeName
            NodeA3 = g_XMLData(AllYORow).F14_EndOrStartTagFlg
            NodeA4 = g_XMLData(AllYORow).F7_Zokusei
            KaisoName = g_XMLData(AllYORow).F15_KaisoUsed


            ' ALLKaiso2 is ALLKaiso with its marker suffix cut off, so 'sec(▲sec)' gives sec. It
            ' is the name given to the rows between a matched pair and appended to their stacks.
            If InStr(1, ALLKaiso, "(") > 0 Then
                ALLKaiso2 = Mid(ALLKaiso, 1, InStr(1, ALLKaiso, "(") - 1)
            Else
                ALLKaiso2 = ALLKaiso
            End If

            NowKaiso1 = F_BLDANLineMake(StartNo)
            NowKaiso2R = F_BLDANLineMake(EndNo)

            For NowRow = 0 To g_DanMax
                NowYORow = g_DanNo(NowRow)
                NowYOTag = g_XMLData(NowYORow).F3_NodeName
                NowYOSyuryo = g_XMLData(NowYORow).F14_EndOrStartTagFlg
                NowYOZokusei = g_XMLData(NowYORow).F7_Zokusei
                NowYOKaiso = g_XMLData(NowYORow).F15_KaisoUsed

                ' Only rows outside StartNo..EndNo are searched. AllKAISTART holds the position of
                ' a found start row and is 0 while none is pending; A1 holds the position of the
                ' matching end row.
                If NowRow < StartNo Or EndNo < NowRow Then
                    NowKaiso = F_BLDANLineMake(NowRow)
                    If AllKAISTART = 0 Then
                        If NowYOTag = NodeA2 And NowYOSyuryo = NodeA3 And _
                            NowYOZokusei = NodeA4 And NowKaiso = NowKaiso1 And _
                            NowYOKaiso = BeforeStart Then
                            AllKAISTART = NowRow
                            AllKAISTART2 = g_DanNo(AllKAISTART)
                        End If

                    Else
                        If NowYOTag = ALLNodeName And NowYOSyuryo = ALLTag And _
                            NowYOZokusei = ALLZokusei And NowKaiso = NowKaiso2R And _
                            NowYOKaiso = BeforeEnd Then
                            A1 = NowRow
                            A2 = g_DanNo(A1)
                        End If
                    End If
                    ' For SetFLG 2 a found start is updated at once, together with its ○
                    ' followers, and the search starts over without looking for an end row.
                    If SetFLG = 2 And Not AllKAISTART = 0 Then
                        g_XMLData(AllKAISTART2).F15_KaisoUsed = KaisoName
                        If g_XMLData(AllKAISTART2).F8_Block = "●" Then
                            For NowRowNo = AllKAISTART + 1 To g_DanMax
                                NowRowNo1 = g_DanNo(NowRowNo)
                                If Not g_XMLData(NowRowNo1).F8_Block = "○" Then
                                    Exit For

                                End If
                                g_XMLData(NowRowNo1).F15_KaisoUsed = KaisoName
                            Next
                        End If
                        AllKAISTART = 0
                    ElseIf Not AllKAISTART = 0 And Not A1 = 0 Then
                        NowKaiso = g_XMLData(A2).F17_KaisoName
                        If SetFLG = 1 Then
                            g_XMLData(AllKAISTART2).F15_KaisoUsed = KaisoName
                            g_XMLData(A2).F15_KaisoUsed = ALLKaiso
                            ' The end row's stack gets '(ALLKaiso2)' appended, and each row
                            ' between keeps its own marker suffix behind the new name: 'x(▼y)'
                            ' becomes 'sec(▼y)'.
                            g_XMLData(A2).F17_KaisoName = NowKaiso & "(" & ALLKaiso2 & ")"
                            For NowRowNo = AllKAISTART + 1 To A1 - 1
                                NowRowNoKaiso1 = g_DanNo(NowRowNo)
                                NowRowNoKaiso = g_XMLData(NowRowNoKaiso1).F15_KaisoUsed
                                NowRowNoKaiso3 = g_XMLData(NowRowNoKaiso1).F17_KaisoName

                                If InStr(1, NowRowNoKaiso, "(") > 0 Then
                                    g_XMLData(NowRowNoKaiso1).F15_KaisoUsed = ALLKaiso2 & Mid(NowRowNoKaiso, InStr(1, NowRowNoKaiso, "("))

                                Else
                                    g_XMLData(NowRowNoKaiso1).F15_KaisoUsed = ALLKaiso2
                                End If
                                g_XMLData(NowRowNoKaiso1).F17_KaisoName = NowRowNoKaiso3 & "(" & ALLKaiso2 & ")"
                            Next

                        ElseIf SetFLG = 0 Then
                            g_XMLData(AllKAISTART2).F15_KaisoUsed = KaisoName
                            g_XMLData(A2).F15_KaisoUsed = ALLKaiso
                            NowYOKaiso2DEL = NowKaiso
                            ' For removal, '(BeforeEnd)' is deleted from the stacks of the end row
                            ' and of the rows between, while F15_KaisoUsed gets the same values as
                            ' when setting.
                            NowYOKaiso2DEL = Replace(NowYOKaiso2DEL, "(" & BeforeEnd & ")", "")
                            g_XMLData(A2).F17_KaisoName = NowYOKaiso2DEL

                            For NowRowNo = AllKAISTART + 1 To A1 - 1
                                NowRowNoKaiso1 = g_DanNo(NowRowNo)
                                NowRowNoKaiso = g_XMLData(NowRowNoKaiso1).F15_KaisoUsed
                                NowRowNoKaiso3 = g_XMLData(NowRowNoKaiso1).F17_KaisoName


                                If InStr(1, NowRowNoKaiso, "(") > 0 Then
                                    g_XMLData(NowRowNoKaiso1).F15_KaisoUsed = _
                                                ALLKaiso2 & Mid(NowRowNoKaiso, _
                                                            InStr(1, NowRowNoKaiso, "("))

                                Else
                                    g_XMLData(NowRowNoKaiso1).F15_KaisoUsed = ALLKaiso2
                                End If
                                NowYOKaiso2DEL = NowRowNoKaiso3
                                NowYOKaiso2DEL = Replace(NowYOKaiso2DEL, "(" & BeforeEnd & ")", "")
                                g_XMLData(NowRowNoKaiso1).F17_KaisoName = NowYOKaiso2DEL
                            Next
                        End If
                        AllKAISTART = 0
                        A1 = 0
                    End If

                End If
            Next
        Catch ex As Exception
            Return False
        End Try

        If (Not AllKAISTART = 0 And A1 = 0) Or (Not A1 = 0 And AllKAISTART = 0) Then
            Return False
        Else
            Return True
        End If
    End Function

    '=============================================================================
    '機能      :丸タグを生成する
    '返り値    :タグ名（既存と重複なし）
    ' * パラメタ  :In  - ST - 基本段
    '履歴      :2005/10/26 第一版
    '=============================================================================
    Public Function F_MaruPath(ByVal ST As Integer) As String

        ' Returns a context name based on the node name of g_XMLData row ST that is not yet in
        ' g_ALLKaisoNAMEList, appending 1, 2 and so on as needed: with p and p1 listed it returns
        ' p2. The name is not added to the list here.
        Dim StrLong As String
        Dim SerchBun As String
        Dim I As Integer

        Try
            StrLong = g_XMLData(ST).F3_NodeName
            SerchBun = StrLong
            I = 0


            Do While True
                If F_ALLKAISOserch(SerchBun) = False Then
                    Exit Do
                Else
                    I = I + 1
                    SerchBun = StrLong & I
                End If
            Loop
            Return SerchBun
        Catch
            Return ""
        End Try


    End Function

End Module
