' Builds and applies replacement rules over the paragraph grid and the character grid, both backed
' by the shared g_XMLData records reached through the position arrays g_DanNo and g_JINo. The
' F_RS_ZahyoGet functions widen a grid selection to a whole block and collect its attribute and
' content placeholders and error flags. F_DanSettei and F_JISettei then write the chosen
' replacement text into the selected records. For a new setting, F_SelectMiddleData turns the
' selection into a "¶"-separated, tab-delimited pattern, F_HikakuDataMake parses it into a
' six-column array, and F_SameDanSerch or F_SameJISerch finds equal runs of records elsewhere and
' marks them the same way. For an overwrite, F_DanUwagaki or F_JIUwagaki replaces the text on
' every record matching the top row, and every function here catches exceptions and reports them
' as False or an empty string.
Option Strict Off
Option Explicit On
Friend Module mdlReplace
    ''' <summary>
    ''' Resolves the paragraph-grid selection MotoRowTopSel..MotoRowLastSel to a block range
    ''' returned in RS_SelectUe and RS_SelectShita and reselects it in the grid. It also fills the
    ''' ByRef outputs with the attribute command, attribute placeholders, content placeholders, the
    ''' head row's existing replacement text and five error flags. It returns False if any step
    ''' throws, in which case the outputs may be only partly filled.
    ''' </summary>
    Public Function F_RS_ZahyoGetDan(ByVal MotoRowLastSel As Integer, ByVal MotoRowTopSel As Integer, _
                                     ByRef RS_SelectUe As Integer, ByRef RS_SelectShita As Integer, _
                                     ByRef RS_ZokuseiCom As String, ByRef RS_Zokusei As String, _
                                     ByRef RS_Naiyou As String, ByRef RS_SetteiZumi As String, _
                                     ByRef RS_ErrorText As Boolean, ByRef RS_ErrorBlock As Boolean, _
                                     ByRef RS_ErrorPl As Boolean, ByRef RS_ErrorKAISO As Boolean, _
                                     ByRef RS_ErrorSYURYO As Boolean) As Boolean
        ' Holds the first row's layer value; later rows are compared with it to decide
        ' RS_ErrorBlock.
        Dim KaisoHikaku As String = ""
        'テキスト内加｢+ ｣エラー
        RS_ErrorText = False
        'ブロック個数エラー
        RS_ErrorBlock = False
        '段落加｢+ ｣エラー
        RS_ErrorPl = False
        '階層エラー KaisoUsed
        RS_ErrorKAISO = False
        '終了分の入り子エラー
        RS_ErrorSYURYO = False

        '選択段落内に●があるかチェック
        Dim R As Integer
        Dim CNt As Integer
        Dim indexNo As Integer
        Dim Kaiso_Used As String
        Dim index2 As Integer

        Try
            Dim Block As String
            Dim dtTable As DataTable = g_XMLBaseDataSet.Tables(g_DataTableName(1)) '段落
            Dim dR As DataRow = dtTable.Rows(MotoRowTopSel)

            ' A top row whose block type is not "－" belongs to a multi-row block, so the range is
            ' widened to the whole block: upward to the nearest "●" head, then downward over the
            ' "○" rows that directly follow it. A "－" row keeps the caller's selection as it is.
            If dR("ブロック").ToString <> "－" Then
                R = MotoRowTopSel
                ' RS_SelectUe is ByRef and only assigned on a hit, so if no "●" lies at or above
                ' the top row it keeps whatever value the caller passed in.
                Do While R >= 0
                    'ブロックの種類が●なら範囲指定のＳｔａｒｔ位置と決定
                    dR = dtTable.Rows(R)
                    If dR("ブロック").ToString = "●" Then
                        RS_SelectUe = R
                        Exit Do
                    End If
                    R = R - 1
                Loop
                ' RS_SelectShita is only assigned on "○" rows, so a head followed directly by a
                ' non-"○" row leaves the caller's value in place. Example: rows 3 "●", 4 "○", 5
                ' "○" and 6 "－" with a top selection of 5 resolve to the range 3..5.
                For R = RS_SelectUe + 1 To dtTable.Rows.Count - 1
                    'ブロックの種類が片括弧閉じじゃなかったらループを抜ける
                    dR = dtTable.Rows(R)
                    If dR("ブロック").ToString <> "○" Then
                        Exit For
                    End If
                    RS_SelectShita = R
                Next
            Else
                RS_SelectUe = MotoRowTopSel
                RS_SelectShita = MotoRowLastSel
            End If

            '再選択
            frmMain.F_SaiSentakuDataGridView(1, RS_SelectUe, RS_SelectShita, 5, 5)
            '選択された段落の集計
            RS_ZokuseiCom = "" '取得属性コマンド
            ' The grid was reselected just before this point with grid 1 and column 5, which
            ' F_GetSelectColName maps to "置換文字列" in paragraph mode. The string outputs are reset
            ' after that so the loop below appends to empty strings.
            RS_Zokusei = "" '取得属性
            RS_Naiyou = "" '最初の内容の番号
            RS_SetteiZumi = ""
            ' CNt counts rows in the range that start a rule, and indexNo numbers the content
            ' placeholders.
            CNt = 0
            indexNo = 0
            For R = RS_SelectUe To RS_SelectShita
                dR = dtTable.Rows(R)
                'XMLResult1段落選択なのでレコード番号=配列Indexとする
                Dim XmlDataNo As Integer = dR.Item("XMLNo")
                ' The grid row's XMLNo column gives the g_XMLData index, so every check below
                ' reads the record rather than the grid cells.
                Kaiso_Used = g_XMLData(XmlDataNo).F15_KaisoUsed '階層
                Block = g_XMLData(XmlDataNo).F8_Block

                ' After the first row's layer is recorded, any later row with a different layer
                ' sets RS_ErrorBlock unless its layer is "↑". The comparison stops at the first
                ' error, because later rows could not change the flag.
                If R = RS_SelectUe Then
                    KaisoHikaku = Kaiso_Used
                ElseIf RS_ErrorBlock = False Then
                    If KaisoHikaku <> Kaiso_Used Then
                        If Kaiso_Used <> "↑" Then
                            RS_ErrorBlock = True
                        End If
                    End If
                End If
                'テキスト内加｢+ ｣エラー
                If InStr(1, g_XMLData(XmlDataNo).F11_TreeText, "+ ", CompareMethod.Binary) > 0 Then
                    ' Any row whose tree text contains "+ " sets RS_ErrorText, and nothing in the
                    ' loop clears it again.
                    RS_ErrorText = True
                End If

                '段落加｢ + ｣の数
                If InStr(1, Block, "－", CompareMethod.Binary) > 0 Or _
                InStr(1, Block, "●", CompareMethod.Binary) > 0 Then
                    ' A rule starts on either a single-row "－" or a block head "●", and a valid
                    ' selection holds at most one such row.
                    CNt = CNt + 1
                End If
                '段落加個数｢ + ｣の数エラー
                If R = RS_SelectShita Then
                    ' On the last row, more than one rule start sets RS_ErrorPl; for example, rows
                    ' "●", "○", "－" give CNt = 2. For a one-row range R equals both bounds, and
                    ' only this branch runs.
                    If CNt > 1 Then
                        RS_ErrorPl = True
                    End If
                ElseIf R = RS_SelectUe Then
                    ' On the first row of a multi-row range, a user selection that reaches past
                    ' the resolved block end also sets RS_ErrorPl, for example a selection ending
                    ' at row 7 when the block ends at row 5.
                    If MotoRowLastSel > RS_SelectShita Then
                        RS_ErrorPl = True
                    End If
                End If
                '終了の入り子エラー
                If InStr(1, Block, "●", CompareMethod.Binary) > 0 Then
                    ' A block head whose layer text contains "(▲" or "(▼" sets RS_ErrorKAISO.
                    If InStr(1, Kaiso_Used, "(▲", CompareMethod.Binary) > 0 Or InStr(1, Kaiso_Used, "(▼", CompareMethod.Binary) > 0 Then
                        RS_ErrorKAISO = True
                    End If
                End If

                ' Records whose attribute marker is not "－" add placeholders: the command becomes
                ' "$ATTRS", and each tab-separated name=value entry of the attribute content adds
                ' "$ATTRVAL[node/name]". Example: node "p" with content "id=1<tab>class=x" appends
                ' "$ATTRVAL[p/id]$ATTRVAL[p/class]".
                If g_XMLData(XmlDataNo).F7_Zokusei <> "－" Then
                    '取得属性コマンド
                    RS_ZokuseiCom = "$ATTRS"

                    '属性抽出
                    Dim Zokusei As String
                    Dim ZokuseiRetu() As String = Nothing
                    Dim Zokusei_Naiyo As String = g_XMLData(XmlDataNo).F13_ZokuseiNaiyo
                    Dim NodeName As String = g_XMLData(XmlDataNo).F3_NodeName

                    ZokuseiRetu = Split(Zokusei_Naiyo, vbTab)
                    For index2 = 0 To UBound(ZokuseiRetu)
                        ' The name is the text before the first "=". An entry without "=" gives
                        ' Mid a length of -1, which throws and makes the function return False.
                        ' This includes the single empty entry that Split returns for empty
                        ' content.
                        Zokusei = Mid(ZokuseiRetu(index2), 1, InStr(1, ZokuseiRetu(index2), "=", CompareMethod.Binary) - 1)
                        RS_Zokusei = RS_Zokusei & "$ATTRVAL[" & NodeName & "/" & Zokusei & "]"
                    Next
                End If

                ' Records with content "有" append numbered placeholders in order, "$1", "$2" and
                ' so on, capped at ten. A range with twelve content rows therefore yields "$1"
                ' through "$10".
                If g_XMLData(XmlDataNo).F6_Naiyo = "有" AndAlso indexNo < 10 Then
                    '最初の内容の番号
                    indexNo = indexNo + 1
                    RS_Naiyou = RS_Naiyou & ("$" & indexNo)
                End If
            Next
            ' The existing setting is read from the grid's "置換文字列" cell of the block head, not
            ' from g_XMLData.
            dR = dtTable.Rows(RS_SelectUe)
            '設定済み変換文字列
            If dR("置換文字列").ToString <> "" Then
                RS_SetteiZumi = dR("置換文字列").ToString
            End If

            F_RS_ZahyoGetDan = True
        Catch ex As Exception
            F_RS_ZahyoGetDan = False
        End Try

    End Function
    ''' <summary>
    ''' Runs the same flow as F_RS_ZahyoGetDan on the character grid: table 2, reselected with
    ''' column 4, which is "置換文字列" in that mode. It reports only RS_ErrorPl, and it takes the
    ''' existing setting from the head record's F9_ReplaceText rather than from the grid.
    ''' </summary>
    Public Function F_RS_ZahyoGetJI(ByVal MotoRowLastSel As Integer, ByVal MotoRowTopSel As Integer, _
                                    ByRef RS_SelectUe As Integer, ByRef RS_SelectShita As Integer, _
                                    ByRef RS_ZokuseiCom As String, ByRef RS_Zokusei As String, _
                                    ByRef RS_Naiyou As String, ByRef RS_SetteiZumi As String, _
                                    ByRef RS_ErrorPl As Boolean) As Boolean

        RS_ErrorPl = False '段落加｢+ ｣エラー
        'ツリー位置を求める
        Dim R As Integer
        Dim CNt As Integer
        Dim indexNo As Integer
        Dim index2 As Integer

        Try
            Dim Block As String
            Dim dtTable As DataTable = g_XMLBaseDataSet.Tables(g_DataTableName(2)) '字
            Dim dR As DataRow = dtTable.Rows(MotoRowTopSel)

            ' Uses the same widening rule as the paragraph version: a non-"－" top row expands to
            ' its "●" head and the "○" rows after it. Either bound keeps the caller's value when
            ' no matching row is found.
            If dR("ブロック").ToString <> "－" Then
                R = MotoRowTopSel
                Do While R >= 0
                    'ブロックの種類が●なら範囲指定のＳｔａｒｔ位置と決定
                    dR = dtTable.Rows(R)
                    If dR("ブロック").ToString = "●" Then
                        RS_SelectUe = R
                        Exit Do
                    End If
                    R = R - 1
                Loop
                For R = RS_SelectUe + 1 To dtTable.Rows.Count - 1
                    'ブロックの種類が片括弧閉じじゃなかったらループを抜ける
                    dR = dtTable.Rows(R)
                    If dR("ブロック").ToString <> "○" Then
                        Exit For
                    End If
                    RS_SelectShita = R
                Next
            Else
                RS_SelectUe = MotoRowTopSel
                RS_SelectShita = MotoRowLastSel
            End If
            '再選択
            frmMain.F_SaiSentakuDataGridView(2, RS_SelectUe, RS_SelectShita, 4, 4)
            '選択された段落の集計
            RS_ZokuseiCom = "" '取得属性コマンド
            RS_Zokusei = "" '取得属性
            RS_Naiyou = "" '最初の内容の番号
            RS_SetteiZumi = ""
            indexNo = 0
            RS_ErrorPl = False
            CNt = 0
            For R = RS_SelectUe To RS_SelectShita
                dR = dtTable.Rows(R)
                'XMLResult1段落選択なのでレコード番号=配列Indexとする
                Dim XmlDataNo As Integer = dR.Item("XMLNo")
                Dim Zokusei_Naiyo As String = g_XMLData(XmlDataNo).F13_ZokuseiNaiyo
                Dim NodeName As String = g_XMLData(XmlDataNo).F3_NodeName
                Block = g_XMLData(XmlDataNo).F8_Block

                '段落加｢ + ｣の数
                If InStr(1, Block, "－", CompareMethod.Binary) > 0 Or _
                InStr(1, Block, "●", CompareMethod.Binary) > 0 Then
                    ' Counts rows that start a rule, as the paragraph version does.
                    CNt = CNt + 1
                End If
                ' There is no check here for a user selection running past the block end; only
                ' more than one rule start in the range is reported.
                If R = RS_SelectShita AndAlso CNt > 1 Then
                    '段落加個数｢ + ｣の数エラー
                    RS_ErrorPl = True
                End If
                ' Builds the placeholders the same way as the paragraph version, and an entry
                ' lacking "=" fails the same way.
                If g_XMLData(XmlDataNo).F7_Zokusei <> "－" Then
                    '取得属性コマンド
                    RS_ZokuseiCom = "$ATTRS"

                    '属性抽出
                    Dim Zokusei As String
                    Dim ZokuseiRetu() As String = Nothing

                    ZokuseiRetu = Split(Zokusei_Naiyo, vbTab)
                    For index2 = 0 To UBound(ZokuseiRetu)
                        Zokusei = Mid(ZokuseiRetu(index2), 1, InStr(1, ZokuseiRetu(index2), "=", CompareMethod.Binary) - 1)
                        RS_Zokusei = RS_Zokusei & "$ATTRVAL[" & NodeName & "/" & Zokusei & "]"
                    Next
                End If

                ' Content placeholders are numbered in order and capped at ten, as in the
                ' paragraph version.
                If g_XMLData(XmlDataNo).F6_Naiyo = "有" AndAlso indexNo < 10 Then
                    '最初の内容の番号
                    indexNo = indexNo + 1
                    RS_Naiyou = RS_Naiyou & ("$" & indexNo)
                End If
            Next
            dR = dtTable.Rows(RS_SelectUe)
            ' The head row's XMLNo selects the record whose F9_ReplaceText is returned as the
            ' existing setting.
            Dim XmlDataNo2 As Integer = dR.Item("XMLNo")
            Dim ReplaceTextR As String = g_XMLData(XmlDataNo2).F9_ReplaceText
            '設定済み変換文字列
            If ReplaceTextR <> "" Then
                RS_SetteiZumi = ReplaceTextR
            End If

            F_RS_ZahyoGetJI = True
        Catch ex As Exception
            F_RS_ZahyoGetJI = False
        End Try
    End Function
    ''' <summary>
    ''' Maps a grid column index to its column name. Paragraph mode 1 has columns 0..5; character
    ''' mode 2 has columns 0..4 and lacks "階層利用". Any other mode or index leaves RetData empty, so
    ''' an empty result also means unknown.
    ''' </summary>
    Public Function F_GetSelectColName(ByVal DanjiMode As Integer, ByVal ColNo As Integer) As String
        '========================================
        ' 初期処理
        '========================================
        'RetDataのセット
        Dim RetData As String = ""
        Try
            '========================================
            ' メイン処理
            '========================================
            If DanjiMode = 1 Then
                Select Case ColNo
                    Case 0
                        RetData = "ツリー構造"
                    Case 1
                        RetData = "内容"
                    Case 2
                        RetData = "属性"
                    Case 3
                        RetData = "階層利用"
                    Case 4
                        RetData = "ブロック"
                    Case 5
                        RetData = "置換文字列"
                End Select
            ElseIf DanjiMode = 2 Then
                Select Case ColNo
                    Case 0
                        RetData = "タグ"
                    Case 1
                        RetData = "内容"
                    Case 2
                        RetData = "属性"
                    Case 3
                        RetData = "ブロック"
                    Case 4
                        RetData = "置換文字列"
                End Select
            End If

            '========================================
            ' 終了処理
            '========================================
            '========================================
            ' 戻り値
            '========================================
            F_GetSelectColName = RetData
        Catch ex As Exception
            F_GetSelectColName = "" '失敗

        End Try

    End Function
    ''' <summary>
    ''' Scans the paragraph positions of g_DanNo for runs of consecutive records equal to the
    ''' pattern rows and acts on each run according to SetFLG. Modes 1 and 3 apply the pattern's
    ''' replacement as a new block, mode 0 clears set blocks, and mode 2 only recolors to highlight
    ''' repeats. It returns True after a full scan and False on an exception.
    ''' </summary>
    Public Function F_SameDanSerch(ByVal HikakuData As String, ByVal SetFLG As Integer, ByRef XmlHikakuData As String(,)) As Boolean
        ' The pattern is parsed first. Its columns 0..5 are layer, node name, content marker,
        ' attributes, replacement text and tag flag, as laid out by F_SelectMiddleData; an empty
        ' HikakuData leaves the passed-in array unchanged.
        Try
            '========================================
            '   初期処理
            '========================================
            '比較情報Stringを文字列配列に変換
            F_HikakuDataMake(HikakuData, XmlHikakuData)

            Dim indexNo As Integer
            Dim index2 As Integer
            Dim SameFlg As Boolean
            Dim DataCount As Integer = 0 '個数の算出用
            Dim retu As Integer
            Dim dataSakiCount As Integer
            Dim Kaiso_Used As String
            Dim ZokuseiNaiyou As String
            Dim EndOrStartTagFlg As String
            Dim Zokusei As String
            Dim ReplaceText As String
            Dim NodeName As String
            Dim Retu3() As String 'サフィックスＩＤと属性名の分割配列宣言
            Dim WText As String 'サフィックスIDを除外して格納するために定義
            Dim Index3 As Integer
            Dim DanWork As String
            '========================================
            '   メイン処理
            '========================================

            For indexNo = 0 To g_DanMax
                ' Each visited position starts unmatched. The head record's color is reset to "0"
                ' when it has no replacement text, except in mode 2, which only assigns colors to
                ' matches.
                SameFlg = False
                retu = g_DanNo(indexNo)
                If g_XMLData(retu).F9_ReplaceText = "" And SetFLG <> 2 Then
                    g_XMLData(retu).F16_CellColor = "0" '変換後文字列が空ならばセット
                End If

                For index2 = 0 To UBound(XmlHikakuData)
                    ' When the window indexNo..indexNo+n would pass the end of g_DanNo, Exit
                    ' Function leaves the scan at once and the function returns its default value,
                    ' False.
                    If (UBound(g_DanNo) >= (indexNo + index2)) = False Then
                        Exit Function
                    End If
                    dataSakiCount = g_DanNo(indexNo + index2)
                    Kaiso_Used = g_XMLData(dataSakiCount).F15_KaisoUsed
                    ZokuseiNaiyou = g_XMLData(dataSakiCount).F13_ZokuseiNaiyo
                    EndOrStartTagFlg = g_XMLData(dataSakiCount).F14_EndOrStartTagFlg
                    Zokusei = g_XMLData(dataSakiCount).F7_Zokusei
                    ReplaceText = g_XMLData(dataSakiCount).F9_ReplaceText
                    NodeName = g_XMLData(dataSakiCount).F3_NodeName
                    If ReplaceText = "" And SetFLG <> 2 Then
                        g_XMLData(dataSakiCount).F16_CellColor = "0" '変換後文字列が空ならばセット
                    End If

                    ' The record's layer is compared without any "(...)" suffix, which matches how
                    ' F_HikakuDataMake trims pattern column 0; for example, "A(2)" is compared as
                    ' "A".
                    DanWork = Kaiso_Used
                    If InStr(1, DanWork, "(", CompareMethod.Binary) > 0 Then
                        DanWork = Mid(DanWork, 1, InStr(1, DanWork, "(", CompareMethod.Binary) - 1)
                    End If

                    ' Mode 1 matches layer, node and tag flag exactly but treats attributes
                    ' loosely. A pattern row with no attributes matches a record marked "○", "－"
                    ' or empty. A pattern row with attributes matches when its text occurs in the
                    ' record's full attribute content with tabs turned into spaces, so "class=x"
                    ' matches "id=1<tab>class=x".
                    If SetFLG = 1 Then
                        WText = ZokuseiNaiyou
                        WText = Replace(WText, vbTab, " ")
                        If DanWork = XmlHikakuData(index2, 0) And _
                             NodeName = XmlHikakuData(index2, 1) And _
                             ((Zokusei = "○" Or Zokusei = "－" Or Zokusei = "") And XmlHikakuData(index2, 3) = "" Or _
                             InStr(1, WText, XmlHikakuData(index2, 3), CompareMethod.Binary) > 0 And XmlHikakuData(index2, 3) <> "") And _
                             EndOrStartTagFlg = XmlHikakuData(index2, 5) Then
                            SameFlg = True
                        Else
                            SameFlg = False
                        End If

                    ElseIf SetFLG = 3 Then
                        ' Mode 3 compares the attribute field exactly after removing the "－" and
                        ' "○" markers and turning tabs into spaces, so a record marked only "－" or
                        ' "○" compares as empty.
                        WText = Zokusei
                        If WText <> "" Then
                            WText = Replace(WText, vbTab, " ")
                            WText = Replace(WText, "－", "")
                            WText = Replace(WText, "○", "")
                        End If

                        If DanWork = XmlHikakuData(index2, 0) And _
                             NodeName = XmlHikakuData(index2, 1) And _
                             WText = XmlHikakuData(index2, 3) And _
                             EndOrStartTagFlg = XmlHikakuData(index2, 5) Then
                            SameFlg = True
                        Else
                            SameFlg = False
                        End If
                    ElseIf SetFLG = 0 Or SetFLG = 2 Then

                        ' Modes 0 and 2 use the mode 3 comparison and also require the record's
                        ' replacement text to equal pattern column 4, so they find runs that
                        ' already carry the given setting.
                        WText = Zokusei
                        If WText <> "" Then
                            WText = Replace(WText, vbTab, " ")
                            WText = Replace(WText, "－", "")
                            WText = Replace(WText, "○", "")
                        End If

                        If DanWork = XmlHikakuData(index2, 0) And _
                            NodeName = XmlHikakuData(index2, 1) And _
                            WText = XmlHikakuData(index2, 3) And _
                            ReplaceText = XmlHikakuData(index2, 4) And _
                            EndOrStartTagFlg = XmlHikakuData(index2, 5) Then
                            SameFlg = True
                        Else
                            SameFlg = False
                        End If

                    End If
                    ' The first mismatching row ends the window; SameFlg stays False and this
                    ' position is left unchanged.
                    If SameFlg = False Then
                        Exit For
                    End If
                Next

                'ブロック範囲繰上げーーーーーーーーーー開始
                If SameFlg = True Then
                    ' DataCount counts every matched run, including runs the condition below
                    ' leaves unchanged, and mode 2 relies on that count for its coloring.
                    DataCount = DataCount + 1
                    ReplaceText = g_XMLData(retu).F9_ReplaceText
                    ' Decides which matched runs are changed: in modes 1 and 3 only runs whose
                    ' head has no replacement yet, in mode 0 only runs whose head has one, and in
                    ' mode 2 every run. VB evaluates And before Or, so the expression reads as
                    ' these three alternatives.
                    If (SetFLG = 1 Or SetFLG = 3) And ReplaceText = "" Or _
                        SetFLG = 0 And ReplaceText <> "" Or _
                        SetFLG = 2 Then
                        For index2 = 0 To UBound(XmlHikakuData)
                            dataSakiCount = g_DanNo(indexNo + index2)
                            ZokuseiNaiyou = g_XMLData(dataSakiCount).F13_ZokuseiNaiyo
                            Zokusei = g_XMLData(dataSakiCount).F7_Zokusei
                            If SetFLG <> 2 Then

                                '属性置換---------------------------------------------------------------
                                If ZokuseiNaiyou <> "" Then
                                    If SetFLG = 1 Then
                                        ' Attribute rewriting runs only in mode 1 and only for
                                        ' pattern rows that name an attribute. F7_Zokusei is
                                        ' cleared and then set from the tab-separated entries of
                                        ' the attribute content whose text occurs in the pattern's
                                        ' attribute column, joined by tabs.
                                        If XmlHikakuData(index2, 3) <> "" Then
                                            'XMLの属性内容を配列に
                                            Retu3 = Split(ZokuseiNaiyou, vbTab)
                                            g_XMLData(dataSakiCount).F7_Zokusei = "" '属性
                                            'XMLの属性内容の配数格納数ループ回数
                                            For Index3 = 0 To UBound(Retu3)
                                                ' Example: content "id=1<tab>class=x" with pattern
                                                ' attributes "class=x" leaves F7_Zokusei as
                                                ' "class=x". An entry is kept whenever it occurs
                                                ' anywhere in the pattern text, so a short entry can
                                                ' also match inside a longer one.
                                                If InStr(1, XmlHikakuData(index2, 3), Retu3(Index3), CompareMethod.Binary) > 0 Then
                                                    If g_XMLData(dataSakiCount).F7_Zokusei = "" Then
                                                        g_XMLData(dataSakiCount).F7_Zokusei = Retu3(Index3) '属性
                                                    Else
                                                        g_XMLData(dataSakiCount).F7_Zokusei = g_XMLData(dataSakiCount).F7_Zokusei & vbTab & Retu3(Index3) '属性
                                                    End If
                                                End If
                                            Next
                                        End If
                                    End If
                                End If
                                '属性置換---------------------------------------------------------------

                                If SetFLG = 1 Or SetFLG = 3 Then
                                    ' The head gets the pattern's replacement text and becomes "－"
                                    ' for a one-row pattern or "●" for a longer one. Every
                                    ' following record becomes "○" with "↑", the same marking
                                    ' F_DanSettei gives a fresh selection, and all records of the
                                    ' run get color "1".
                                    If index2 = 0 Then
                                        g_XMLData(retu).F9_ReplaceText = XmlHikakuData(index2, 4) '変換後文字列
                                        If UBound(XmlHikakuData) = 0 Then
                                            g_XMLData(retu).F8_Block = "－" 'ブロック種別
                                        Else
                                            g_XMLData(retu).F8_Block = "●" 'ブロック種別
                                        End If

                                    Else
                                        g_XMLData(dataSakiCount).F8_Block = "○" 'ブロック種別
                                        g_XMLData(dataSakiCount).F9_ReplaceText = "↑" '変換後文字列
                                    End If
                                    g_XMLData(dataSakiCount).F16_CellColor = "1" 'セルカラー
                                ElseIf SetFLG = 0 Then
                                    ' Mode 0 turns every record of the run back into an unset
                                    ' single row with the plain color.
                                    g_XMLData(dataSakiCount).F8_Block = "－" 'ブロック種別
                                    g_XMLData(dataSakiCount).F9_ReplaceText = "" '変換後文字列
                                    g_XMLData(dataSakiCount).F16_CellColor = "0" 'セルカラー
                                End If
                            ElseIf SetFLG = 2 Then
                                ' Mode 2 leaves data alone: the first matched run gets color "0"
                                ' and every later run gets "1". The other records of a run copy
                                ' their head's color, so repeats stand out while the first
                                ' occurrence stays plain.
                                If index2 = 0 Then
                                    If DataCount = 1 Then
                                        g_XMLData(retu).F16_CellColor = "0" 'セルカラー
                                    Else
                                        g_XMLData(retu).F16_CellColor = "1" 'セルカラー
                                    End If
                                Else
                                    g_XMLData(dataSakiCount).F16_CellColor = g_XMLData(retu).F16_CellColor 'セルカラー
                                End If
                            End If
                        Next

                    End If
                    ' Adding UBound, plus the loop's own step, moves past the matched run so its
                    ' records cannot start another run. Example: a three-row pattern matched at
                    ' position 4 resumes at position 7, whether or not the run was changed.
                    indexNo = indexNo + UBound(XmlHikakuData)
                End If
                'ブロック範囲繰上げーーーーーーーーーー終了
            Next
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Parses a pattern string into a two-dimensional array with one row per "¶"-separated segment
    ''' and six columns taken from the tab-separated fields. An empty string returns the default
    ''' False and leaves XmlHikakuData as it was.
    ''' </summary>
    Public Function F_HikakuDataMake(ByVal HikakuData As String, ByRef XmlHikakuData As String(,)) As Boolean
        If HikakuData = "" Then
        Else
            Dim indexNo As Integer
            Dim VBAHikakuData() As String
            Dim Retu() As String
            Dim indexNo2 As Integer
            Dim lineCont As Integer
            Try
                '========================================
                ' 初期処理
                '========================================
                VBAHikakuData = Split(HikakuData, "¶")
                ' A leading "¶" produces an empty first segment, so the array is sized one row
                ' smaller; only that case reduces the size.
                If VBAHikakuData(0) = "" Then
                    ReDim XmlHikakuData(UBound(VBAHikakuData) - 1, 5)
                Else
                    ReDim XmlHikakuData(UBound(VBAHikakuData), 5)
                End If
                lineCont = 0
                '========================================
                ' メイン処理
                '========================================
                For indexNo = 0 To UBound(VBAHikakuData)
                    ' An empty segment is skipped by advancing indexNo, and lineCont shifts later
                    ' segments up so each lands in row indexNo - lineCont. Example: "¶a¶b" stores
                    ' "a" in row 0 and "b" in row 1. An empty last segment pushes indexNo past the
                    ' end, which throws and returns False.
                    If VBAHikakuData(indexNo) = "" Then
                        indexNo = indexNo + 1
                        lineCont = lineCont + 1
                    End If
                    Retu = Split(VBAHikakuData(indexNo), vbTab)
                    ' Each segment must hold at least six tab fields; with fewer, Retu(indexNo2)
                    ' throws and the function returns False, while fields beyond the sixth are
                    ' ignored. Fields are trimmed, and any field starting with "↑" collapses to
                    ' "↑".
                    For indexNo2 = 0 To 5
                        Retu(indexNo2) = Trim(Retu(indexNo2))
                        If Left(Retu(indexNo2), 1) = "↑" Then
                            Retu(indexNo2) = "↑"
                        End If
                        '<p(2)> --> <p>　取り込み
                        If indexNo2 = 0 Then
                            ' Column 0 is cut before the first "(", so "A(2)" is stored as "A".
                            ' This is the same trimming F_SameDanSerch applies to the record's
                            ' layer.
                            If InStr(1, Retu(indexNo2), "(", CompareMethod.Binary) > 0 Then
                                Retu(indexNo2) = Mid(Retu(indexNo2), 1, InStr(1, Retu(indexNo2), "(", CompareMethod.Binary) - 1)
                            End If
                        End If
                        XmlHikakuData(indexNo - lineCont, indexNo2) = Retu(indexNo2)
                    Next

                Next

                Return True
                '========================================
                ' 戻り値
                '========================================
            Catch ex As Exception
                Return False
            End Try


        End If
    End Function
    ''' <summary>
    ''' Overwrites an existing paragraph setting with UWAMoji. A record is changed when its node
    ''' name, tag flag, layer and F_BLDANLineMake string equal those of position MLine and its
    ''' replacement text equals MOTMoji. MLine is a g_DanNo position, and that record is included
    ''' when its own text equals MOTMoji.
    ''' </summary>
    Public Function F_DanUwagaki(ByVal MLine As Integer, ByVal MOTMoji As String, ByVal UWAMoji As String) As Boolean
        Try
            Dim indexNo As Integer
            Dim MotoLineAddress As Integer
            Dim HikakuMoto As String
            Dim LineAddress As Integer
            Dim Hikaku As String
            Dim NodeName As String
            Dim Kaiso_Used As String
            Dim MotoEndOrStartTagFlg As String
            Dim EndOrStartTagFlg As String
            Dim KaisoHikaku As String
            Dim MotoNodeName As String
            Dim ReplaceText As String

            MotoLineAddress = g_DanNo(MLine)
            MotoNodeName = g_XMLData(MotoLineAddress).F3_NodeName
            MotoEndOrStartTagFlg = g_XMLData(MotoLineAddress).F14_EndOrStartTagFlg
            KaisoHikaku = g_XMLData(MotoLineAddress).F15_KaisoUsed '段取り順比較用階層

            HikakuMoto = F_BLDANLineMake(MLine) '段取り順比較用段落名称列

            For indexNo = 0 To UBound(g_DanNo)
                LineAddress = g_DanNo(indexNo)
                NodeName = g_XMLData(LineAddress).F3_NodeName '段取り順比較用出力対象列
                EndOrStartTagFlg = g_XMLData(LineAddress).F14_EndOrStartTagFlg
                Kaiso_Used = g_XMLData(LineAddress).F15_KaisoUsed  '段取り順比較用階層
                ReplaceText = g_XMLData(LineAddress).F9_ReplaceText
                Hikaku = F_BLDANLineMake(indexNo) '段取り順比較用段落名称列

                ' All five values must be equal, so records whose text merely equals MOTMoji but
                ' that differ in any other value keep their text.
                If MotoNodeName = NodeName And _
                    MotoEndOrStartTagFlg = EndOrStartTagFlg And _
                    KaisoHikaku = Kaiso_Used And _
                    HikakuMoto = Hikaku And _
                    MOTMoji = ReplaceText Then
                    g_XMLData(LineAddress).F9_ReplaceText = UWAMoji
                End If
            Next
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Applies replacement text CommandText from the paragraph dialog. DialogResult.None means a
    ''' new setting for grid rows RS_SelectUe..RS_SelectShita, which F_SameDanSerch then copies to
    ''' equal runs in mode 3. DialogResult.Yes overwrites the top row's current text wherever it
    ''' matches through F_DanUwagaki, and any other result changes nothing; the called functions'
    ''' results are not checked.
    ''' </summary>
    Public Function F_DanSettei(ByVal result As System.Windows.Forms.DialogResult, ByVal RS_SelectShita As Integer, ByVal RS_SelectUe As Integer, ByVal CommandText As String) As Boolean
        Try

            Dim indexNo As Integer
            Dim dataSakiCount As Integer
            '========================================
            ' メイン処理
            '========================================
            Dim DanWork As String
            Dim Dan_HikakuData(,) As String = New String(0, 0) {}
            Dim MOTMoji As String

            Dim dtTable As DataTable = g_XMLBaseDataSet.Tables(g_DataTableName(1)) '段落
            If result = DialogResult.None Then
                ' A multi-row selection becomes a block, with "●" and the command text on the head
                ' and "○" with "↑" on the rest; a single row becomes a "－" rule.
                If RS_SelectShita <> RS_SelectUe Then
                    For indexNo = RS_SelectUe To RS_SelectShita
                        Dim dR As DataRow = dtTable.Rows(indexNo)
                        dataSakiCount = dR.Item("XMLNo")
                        If indexNo = RS_SelectUe Then
                            g_XMLData(dataSakiCount).F8_Block = "●" 'ブロック種別
                            g_XMLData(dataSakiCount).F9_ReplaceText = CommandText '変換後文字列
                        Else
                            g_XMLData(dataSakiCount).F8_Block = "○" 'ブロック種別
                            g_XMLData(dataSakiCount).F9_ReplaceText = "↑" '変換後文字列
                        End If
                    Next
                Else
                    'MotoRowTopSelを元に比較情報を作る
                    Dim dR As DataRow = dtTable.Rows(RS_SelectUe)
                    dataSakiCount = dR.Item("XMLNo")
                    g_XMLData(dataSakiCount).F8_Block = "－" 'ブロック種別
                    g_XMLData(dataSakiCount).F9_ReplaceText = CommandText '変換後文字列
                End If
                ' The selection must be marked before the pattern is built, because
                ' F_SelectMiddleData copies each record's F9_ReplaceText into pattern column 4 and
                ' mode 3 writes that column onto the heads of other runs. The grid's DanJiNo
                ' column supplies the g_DanNo positions of the range ends.
                Dim dR2 As DataRow = dtTable.Rows(RS_SelectShita)
                dataSakiCount = dR2.Item("DanJiNo")
                Dim dR3 As DataRow = dtTable.Rows(RS_SelectUe)
                DanWork = F_SelectMiddleData(1, dR3.Item("DanJiNo"), dataSakiCount) '修正モード
                ' Mode 3 changes only runs whose head still has no replacement text. The selection
                ' just marked is therefore not rewritten when CommandText is not empty.
                F_SameDanSerch(DanWork, 3, Dan_HikakuData)
            ElseIf result = DialogResult.Yes Then
                ' For an overwrite, the old text comes from the top row's "置換文字列" grid cell, and
                ' the top row's DanJiNo gives the g_DanNo position used as the comparison source.
                Dim dR2 As DataRow = dtTable.Rows(RS_SelectUe)
                Dim MLine As Integer = dR2.Item("DanJiNo")
                MOTMoji = dR2("置換文字列").ToString
                F_DanUwagaki(MLine, MOTMoji, CommandText)
            End If

            F_DanSettei = True
        Catch ex As Exception
            F_DanSettei = False
        End Try
    End Function


    ''' <summary>
    ''' Serializes positions SelSt..SelEn of g_DanNo (mode 1) or g_JINo (mode 2) into a pattern
    ''' string, one "¶"-separated row per record. Each row has six tab fields: layer, node name,
    ''' content placeholder, attributes, replacement text and tag flag, the layout F_HikakuDataMake
    ''' parses. Any other mode, or an exception, returns an empty string.
    ''' </summary>
    Public Function F_SelectMiddleData(ByVal DanJiMode As Integer, ByVal SelSt As Integer, ByVal SelEn As Integer) As String
        '========================================
        '   測定対象文字列の初期化
        '========================================
        Dim indexNo2 As Integer = 0
        Dim T_WorkText As String = ""
        Dim GyoText As String = ""
        Dim WorkText_Naiyo As String
        Dim WorkText As String

        Try
            '========================================
            '   メイン処理
            '========================================
            Dim indexNo As Integer
            Dim T_dataSakiCount As Integer
            Dim Naiyo As String
            Dim Zokusei_Naiyo As String
            Dim Zokusei As String
            Dim Kaiso_Used As String
            Dim NodeName As String

            Dim ReplaceText As String
            Dim EndOrStartTagFlg As String

            If DanJiMode = 1 Then
                For indexNo = SelSt To SelEn
                    T_dataSakiCount = g_DanNo(indexNo)
                    Naiyo = g_XMLData(T_dataSakiCount).F6_Naiyo
                    Zokusei_Naiyo = g_XMLData(T_dataSakiCount).F13_ZokuseiNaiyo
                    Zokusei = g_XMLData(T_dataSakiCount).F7_Zokusei
                    Kaiso_Used = g_XMLData(T_dataSakiCount).F15_KaisoUsed
                    NodeName = g_XMLData(T_dataSakiCount).F3_NodeName
                    ReplaceText = g_XMLData(T_dataSakiCount).F9_ReplaceText
                    EndOrStartTagFlg = g_XMLData(T_dataSakiCount).F14_EndOrStartTagFlg

                    ' Content rows are numbered across the range as "$1", "$2" and so on, without
                    ' the ten-item cap used by the F_RS_ZahyoGet functions; rows without content
                    ' leave the field empty.
                    If Naiyo = "有" Then
                        indexNo2 = indexNo2 + 1
                        WorkText_Naiyo = "$" & indexNo2
                    Else
                        WorkText_Naiyo = ""
                    End If
                    ' The attribute field is empty when the record has no attribute content or its
                    ' marker is "○". Otherwise it is F7_Zokusei with tabs turned into spaces, the
                    ' form the search functions compare against.
                    If Zokusei_Naiyo = "" Then
                        WorkText = ""
                    ElseIf Zokusei <> "○" Then
                        WorkText = Zokusei
                        WorkText = Replace(WorkText, vbTab, " ")
                    Else
                        WorkText = ""
                    End If
                    ' Example: a record with layer L, node p, content, marker "id=1", empty
                    ' replacement and tag flag T yields "L<tab>p<tab>$1<tab>id=1<tab><tab>T".
                    T_WorkText = Kaiso_Used & vbTab & NodeName & vbTab & WorkText_Naiyo & vbTab & WorkText & vbTab & ReplaceText & vbTab & EndOrStartTagFlg

                    If indexNo = SelSt Then
                        GyoText = T_WorkText
                    Else
                        GyoText = GyoText & "¶" & T_WorkText
                    End If
                Next
            ElseIf DanJiMode = 2 Then
                ' Uses the same row layout, read through g_JINo; the layer field is still written
                ' although F_SameJISerch never compares it.
                For indexNo = SelSt To SelEn
                    T_dataSakiCount = g_JINo(indexNo)
                    Naiyo = g_XMLData(T_dataSakiCount).F6_Naiyo
                    Zokusei_Naiyo = g_XMLData(T_dataSakiCount).F13_ZokuseiNaiyo
                    Zokusei = g_XMLData(T_dataSakiCount).F7_Zokusei
                    Kaiso_Used = g_XMLData(T_dataSakiCount).F15_KaisoUsed
                    NodeName = g_XMLData(T_dataSakiCount).F3_NodeName
                    ReplaceText = g_XMLData(T_dataSakiCount).F9_ReplaceText
                    EndOrStartTagFlg = g_XMLData(T_dataSakiCount).F14_EndOrStartTagFlg

                    If Naiyo = "有" Then
                        indexNo2 = indexNo2 + 1
                        WorkText_Naiyo = "$" & indexNo2
                    Else
                        WorkText_Naiyo = ""
                    End If
                    If Zokusei_Naiyo = "" Then
                        WorkText = ""
                    ElseIf Zokusei <> "○" Then
                        WorkText = Zokusei
                        WorkText = Replace(WorkText, vbTab, " ")
                    Else
                        WorkText = ""
                    End If
                    T_WorkText = Kaiso_Used & vbTab & NodeName & vbTab & WorkText_Naiyo & vbTab & WorkText & vbTab & ReplaceText & vbTab & EndOrStartTagFlg

                    If indexNo = SelSt Then
                        GyoText = T_WorkText
                    Else
                        GyoText = GyoText & "¶" & T_WorkText
                    End If
                Next

            End If

            '========================================
            '   終了処理・戻り値
            '========================================
            Return GyoText
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Works as the character-grid counterpart of F_DanSettei. None marks the selection and
    ''' propagates it with F_SameJISerch in mode 3, and Yes overwrites through F_JIUwagaki. Here
    ''' RS_SelectUe and RS_SelectShita are used directly as g_JINo positions for F_SelectMiddleData
    ''' and F_JIUwagaki.
    ''' </summary>
    Public Function F_JISettei(ByVal result As System.Windows.Forms.DialogResult, ByVal RS_SelectShita As Integer, ByVal RS_SelectUe As Integer, ByVal CommandText As String) As Boolean
        Try
            Dim indexNo As Integer
            Dim dataSakiCount As Integer
            '========================================
            ' メイン処理
            '========================================
            Dim JiWork As String
            Dim JI_HikakuData(,) As String = New String(0, 0) {}
            Dim MOTMoji As String
            Dim dtTable As DataTable = g_XMLBaseDataSet.Tables(g_DataTableName(2)) '字
            If result = DialogResult.None Then
                ' Marks the selection as in the paragraph version: "●" with the command text on
                ' the head and "○" with "↑" after it, or "－" for a single row.
                If RS_SelectShita <> RS_SelectUe Then
                    For indexNo = RS_SelectUe To RS_SelectShita
                        dataSakiCount = g_JINo(indexNo)
                        Dim dR As DataRow = dtTable.Rows(indexNo)
                        dataSakiCount = dR.Item("XMLNo")
                        If indexNo = RS_SelectUe Then
                            g_XMLData(dataSakiCount).F8_Block = "●" 'ブロック種別
                            g_XMLData(dataSakiCount).F9_ReplaceText = CommandText '変換後文字列
                        Else
                            g_XMLData(dataSakiCount).F8_Block = "○" 'ブロック種別
                            g_XMLData(dataSakiCount).F9_ReplaceText = "↑" '変換後文字列
                        End If
                    Next
                Else
                    'MotoRowTopSelを元に比較情報を作る
                    Dim dR As DataRow = dtTable.Rows(RS_SelectUe)
                    dataSakiCount = dR.Item("XMLNo")
                    g_XMLData(dataSakiCount).F8_Block = "－" 'ブロック種別
                    g_XMLData(dataSakiCount).F9_ReplaceText = CommandText '変換後文字列
                End If
                Dim dR2 As DataRow = dtTable.Rows(RS_SelectShita)
                dataSakiCount = dR2.Item("DanJiNo")
                ' F_SelectMiddleData reads the F9_ReplaceText just written, so CommandText becomes
                ' pattern column 4, and mode 3 copies it onto the heads of other matching runs.
                JiWork = F_SelectMiddleData(2, RS_SelectUe, RS_SelectShita) '修正モード
                F_SameJISerch(JiWork, 3, JI_HikakuData)
            ElseIf result = DialogResult.Yes Then
                Dim dR3 As DataRow = dtTable.Rows(RS_SelectUe)
                ' The old text comes from the top row's "置換文字列" grid cell and is matched against
                ' each record's F9_ReplaceText.
                MOTMoji = dR3("置換文字列").ToString
                F_JIUwagaki(RS_SelectUe, MOTMoji, CommandText)
            End If

            F_JISettei = True
        Catch ex As Exception
            F_JISettei = False
        End Try
    End Function
    ''' <summary>
    ''' Overwrites a character setting with UWAMoji. A record at g_JINo positions 0..g_JiMax is
    ''' changed when its node name, tag flag and F_BLJILineMake string equal those of position MLine
    ''' and its replacement text equals MOTMoji. The layer is not compared here.
    ''' </summary>
    Public Function F_JIUwagaki(ByVal MLine As Integer, ByVal MOTMoji As String, ByVal UWAMoji As String) As Boolean
        Try
            Dim indexNo As Integer
            Dim MotoLineAddress As Integer
            Dim HikakuMoto As String
            Dim LineAddress As Integer
            Dim Hikaku As String
            Dim NodeName As String
            Dim MotoNodeName As String
            Dim MotoEndOrStartTagFlg As String
            Dim EndOrStartTagFlg As String
            Dim ReplaceText As String

            MotoLineAddress = g_JINo(MLine)
            MotoNodeName = g_XMLData(MotoLineAddress).F3_NodeName
            MotoEndOrStartTagFlg = g_XMLData(MotoLineAddress).F14_EndOrStartTagFlg

            HikakuMoto = F_BLJILineMake(MLine) '段取り順比較用字名称列

            For indexNo = 0 To g_JiMax
                LineAddress = g_JINo(indexNo)
                NodeName = g_XMLData(LineAddress).F3_NodeName '段取り順比較用出力対象列
                EndOrStartTagFlg = g_XMLData(LineAddress).F14_EndOrStartTagFlg
                ReplaceText = g_XMLData(LineAddress).F9_ReplaceText
                Hikaku = F_BLJILineMake(indexNo) '段取り順比較用字名称列

                If MotoNodeName = NodeName And _
                    MotoEndOrStartTagFlg = EndOrStartTagFlg And _
                    HikakuMoto = Hikaku And _
                    MOTMoji = ReplaceText Then
                    g_XMLData(LineAddress).F9_ReplaceText = UWAMoji
                End If
            Next
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Works as the character-grid counterpart of F_SameDanSerch over every position of g_JINo,
    ''' with the same SetFLG modes, attribute rules and run skipping. It differs in two ways: the
    ''' layer column is never compared, and positions whose head record has F0_RowNo 0 are skipped.
    ''' </summary>
    Public Function F_SameJISerch(ByVal HikakuData As String, ByVal SetFLG As Integer, ByRef XmlHikakuData As String(,)) As Boolean
        Try
            '========================================
            '   初期処理
            '========================================
            '比較情報Stringを文字列配列に変換
            F_HikakuDataMake(HikakuData, XmlHikakuData)
            Dim indexNo As Integer
            Dim index2 As Integer
            Dim SameFlg As Boolean
            Dim DataCount As Integer = 0 '個数の算出用
            Dim retu As Integer
            Dim dataSakiCount As Integer
            Dim Zokusei As String
            Dim EndOrStartTagFlg As String
            Dim NodeName As String
            Dim ZokuseiNaiyou As String
            Dim ReplaceText As String
            Dim Retu3() As String 'サフィックスＩＤと属性名の分割配列宣言
            Dim WText As String 'サフィックスIDを除外して格納するために定義
            Dim Index3 As Integer
            '========================================
            '   メイン処理
            '========================================

            For indexNo = 0 To UBound(g_JINo)
                SameFlg = False
                retu = g_JINo(indexNo)
                dataSakiCount = g_XMLData(retu).F0_RowNo
                If g_XMLData(retu).F9_ReplaceText = "" And SetFLG <> 2 Then
                    g_XMLData(retu).F16_CellColor = "0" '変換後文字列が空ならばセット
                End If

                ' A head record with F0_RowNo 0 never starts a run; its position is passed over
                ' without comparison, although its color may already have been reset above.
                If dataSakiCount <> 0 Then
                    For index2 = 0 To UBound(XmlHikakuData)
                        ' As in the paragraph scan, a window running past the end of g_JINo ends
                        ' the whole function with the default False.
                        If (UBound(g_JINo) >= (indexNo + index2)) = False Then
                            Exit Function
                        End If
                        dataSakiCount = g_JINo(indexNo + index2)
                        Zokusei = g_XMLData(dataSakiCount).F7_Zokusei
                        EndOrStartTagFlg = g_XMLData(dataSakiCount).F14_EndOrStartTagFlg
                        NodeName = g_XMLData(dataSakiCount).F3_NodeName
                        ZokuseiNaiyou = g_XMLData(dataSakiCount).F13_ZokuseiNaiyo
                        ReplaceText = g_XMLData(dataSakiCount).F9_ReplaceText
                        If ReplaceText = "" And SetFLG <> 2 Then
                            g_XMLData(dataSakiCount).F16_CellColor = "0" '変換後文字列が空ならばセット
                        End If

                        ' Mode 1 uses the same loose attribute rule as the paragraph scan: an
                        ' empty pattern attribute matches "○", "－" or empty markers, and a
                        ' non-empty one must occur in the record's attribute content.
                        If SetFLG = 1 Then
                            WText = g_XMLData(dataSakiCount).F13_ZokuseiNaiyo
                            WText = Replace(WText, vbTab, " ")
                            If NodeName = XmlHikakuData(index2, 1) And _
                                 ((Zokusei = "○" Or Zokusei = "－" Or Zokusei = "") And XmlHikakuData(index2, 3) = "" Or _
                                 InStr(1, WText, XmlHikakuData(index2, 3), CompareMethod.Binary) > 0 And XmlHikakuData(index2, 3) <> "") And _
                                 EndOrStartTagFlg = XmlHikakuData(index2, 5) Then
                                SameFlg = True
                            Else
                                SameFlg = False
                            End If
                        ElseIf SetFLG = 3 Then
                            WText = g_XMLData(dataSakiCount).F7_Zokusei
                            WText = Replace(WText, vbTab, " ")
                            WText = Replace(WText, "－", "")
                            WText = Replace(WText, "○", "")
                            If NodeName = XmlHikakuData(index2, 1) And _
                                 WText = XmlHikakuData(index2, 3) And _
                                 EndOrStartTagFlg = XmlHikakuData(index2, 5) Then
                                SameFlg = True
                            Else
                                SameFlg = False
                            End If
                        ElseIf SetFLG = 0 Or SetFLG = 2 Then
                            WText = g_XMLData(dataSakiCount).F7_Zokusei
                            WText = Replace(WText, vbTab, " ")
                            WText = Replace(WText, "－", "")
                            WText = Replace(WText, "○", "")
                            If NodeName = XmlHikakuData(index2, 1) And _
                                WText = XmlHikakuData(index2, 3) And _
                                ReplaceText = XmlHikakuData(index2, 4) And _
                                EndOrStartTagFlg = XmlHikakuData(index2, 5) Then
                                SameFlg = True
                            Else
                                SameFlg = False
                            End If
                        End If
                        If SameFlg = False Then
                            Exit For
                        End If
                    Next

                    'ブロック範囲繰上げーーーーーーーーーー開始
                    If SameFlg = True Then
                        DataCount = DataCount + 1
                        ReplaceText = g_XMLData(retu).F9_ReplaceText
                        If (SetFLG = 1 Or SetFLG = 3) And ReplaceText = "" Or _
                            SetFLG = 0 And ReplaceText <> "" Or _
                            SetFLG = 2 Then
                            For index2 = 0 To UBound(XmlHikakuData)
                                dataSakiCount = g_JINo(indexNo + index2)

                                ZokuseiNaiyou = g_XMLData(dataSakiCount).F13_ZokuseiNaiyo
                                Zokusei = g_XMLData(dataSakiCount).F7_Zokusei
                                If SetFLG <> 2 Then
                                    '属性置換---------------------------------------------------------------
                                    If ZokuseiNaiyou <> "" Then
                                        If SetFLG = 1 Then
                                            If XmlHikakuData(index2, 3) <> "" Then
                                                'XMLの属性内容を配列に
                                                Retu3 = Split(ZokuseiNaiyou, vbTab)
                                                g_XMLData(dataSakiCount).F7_Zokusei = "" '属性
                                                'XMLの属性内容の配数格納数ループ回数
                                                For Index3 = 0 To UBound(Retu3)
                                                    If InStr(1, XmlHikakuData(index2, 3), Retu3(Index3), CompareMethod.Binary) > 0 Then
                                                        If g_XMLData(dataSakiCount).F7_Zokusei = "" Then
                                                            g_XMLData(dataSakiCount).F7_Zokusei = Retu3(Index3) '属性
                                                        Else
                                                            g_XMLData(dataSakiCount).F7_Zokusei = g_XMLData(dataSakiCount).F7_Zokusei & vbTab & Retu3(Index3) '属性
                                                        End If
                                                    End If
                                                Next
                                            End If
                                        End If
                                    End If
                                    '属性置換---------------------------------------------------------------
                                    If SetFLG = 1 Or SetFLG = 3 Then
                                        ' Uses the same marking as the paragraph scan, written
                                        ' through dataSakiCount, which equals retu when index2 is
                                        ' 0.
                                        If index2 = 0 Then
                                            g_XMLData(dataSakiCount).F9_ReplaceText = XmlHikakuData(index2, 4) '変換後文字列
                                            If UBound(XmlHikakuData) = 0 Then
                                                g_XMLData(dataSakiCount).F8_Block = "－" 'ブロック種別
                                            Else
                                                g_XMLData(dataSakiCount).F8_Block = "●" 'ブロック種別
                                            End If
                                        Else
                                            g_XMLData(dataSakiCount).F8_Block = "○" 'ブロック種別
                                            g_XMLData(dataSakiCount).F9_ReplaceText = "↑" '変換後文字列
                                        End If
                                        g_XMLData(dataSakiCount).F16_CellColor = "1" 'セルカラー
                                    ElseIf SetFLG = 0 Then
                                        g_XMLData(dataSakiCount).F8_Block = "－" 'ブロック種別
                                        g_XMLData(dataSakiCount).F9_ReplaceText = "" '変換後文字列
                                        g_XMLData(dataSakiCount).F16_CellColor = "0" 'セルカラー
                                    End If
                                ElseIf SetFLG = 2 Then
                                    ' In mode 2 every record of the run, head included, takes its
                                    ' color from DataCount: "0" for the first matched run and "1"
                                    ' for later ones.
                                    If DataCount = 1 Then
                                        g_XMLData(dataSakiCount).F16_CellColor = "0" 'セルカラー
                                    Else
                                        g_XMLData(dataSakiCount).F16_CellColor = "1" 'セルカラー
                                    End If
                                End If
                            Next
                        End If
                        ' Skips past the matched run, so a three-row match at position 4 resumes
                        ' at position 7.
                        indexNo = indexNo + UBound(XmlHikakuData)
                    End If
                End If
                'ブロック範囲繰上げーーーーーーーーーー終了
            Next
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
End Module
