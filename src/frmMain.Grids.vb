' Drives the main form's grids: a base grid whose double-clicks toggle each key between 段/字 and
' 必須/省略可, and the 段 and 字 grids that F_ViewGridDanJi fills from the shared g_XMLData array through
' the g_DanNo and g_JINo index lists and the DataTables in g_XMLBaseDataSet. A successful
' base-grid toggle sets g_KihonDbClickFLG1 and g_KihonDbClickFLG2. TabControl_Click later sees
' those flags, rebuilds the selected tab's grid under a progress window and clears the flag for
' that tab only. Double-clicks on the 段 and 字 grids open the attribute dialog, toggle tree rows
' through F_TreeChange, or show an element's joined content up to its matching end entry. Toolbar
' and button handlers forward to menu handlers and F_RIYOSURU.
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "タブ移動時処理"
    Private Sub TabControl_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabControl.Click
        Try
            ' A rebuild happens only on tabs other than 0, only when an XML file is loaded, and
            ' only while a base-grid change has left one of the per-tab flags set.
            If TabControl.SelectedIndex <> 0 And g_XMLFileName <> "" Then
                If (g_KihonDbClickFLG1 = 1 Or g_KihonDbClickFLG2 = 1) Then
                    ' A tab event handled inside this run's DoEvents runs this code again and
                    ' replaces g_frmProgress, so this run closes the window it opened itself.
                    Dim Progress As New frmProgress
                    ' The Finally of this Try runs on every way out, including each Exit Sub on
                    ' cancel or failure, so the form, the scroll bars, the flags and the progress
                    ' window are restored in every case.
                    Try
                        Me.Enabled = False
                        g_frmProgress = Progress
                        g_frmProgress.StartPosition = FormStartPosition.CenterScreen

                        Me.AddOwnedForm(g_frmProgress)
                        g_frmProgress.Height = 150

                        Try
                            ' Setting TopMost to True and then back to False brings the window to
                            ' the front without leaving it topmost; the same pair is used for the
                            ' progress window and before each message box.
                            Me.TopMost = True
                            Me.TopMost = False
                            g_frmProgress.LabelText = "段/字の再構築中"
                            g_frmProgress.Show()
                            g_frmProgress.TopMost = True
                            g_frmProgress.TopMost = False
                            g_frmProgress.F_PROGRESSopen("段/字の再構築中", 5)
                            '進捗バーの最初の1目盛進める
                            g_frmProgress.ProgBar.Value = 1

                            ' Refresh and DoEvents let the progress window paint before the
                            ' rebuild starts.
                            g_frmProgress.Refresh()
                            System.Windows.Forms.Application.DoEvents()
                            Me.Enabled = False
                            ' Scroll bars are removed while the grids are rebuilt and set back to
                            ' vertical in the Finally.
                            DanDGV.ScrollBars = ScrollBars.None
                            JiDGV.ScrollBars = ScrollBars.None
                            g_frmProgress.F_ViewProgBar("")

                            g_frmProgress.F_ViewProgBar("")
                            ' The cancel flag is checked after each progress step. Exiting here
                            ' still runs the Finally, which puts the flag back to False.
                            If g_gblnCancelFlag = True Then
                                Exit Sub
                            End If

                            ' Only the grid of the tab now selected is rebuilt, even when both
                            ' flags are set. For example, with FLG1 = 1 and FLG2 = 1 and tab 2
                            ' clicked, only 字 is rebuilt and FLG2 is cleared; FLG1 stays 1, so a
                            ' later visit to tab 1 rebuilds 段.
                            If TabControl.SelectedIndex = 1 And g_KihonDbClickFLG1 = 1 Then
                                ' SAIICH 0 asks for a full rebuild, and the current cell becomes
                                ' column 0 of row 0. SCROLLICHI keeps its default of -1, so the
                                ' scroll position is not set.
                                If Not F_ViewGridDanJi(1, 0, 0, 0, True) Then
                                    ' The progress window is hidden first so that it does not
                                    ' cover the message box.
                                    g_frmProgress.Visible = False
                                    Me.TopMost = True
                                    Me.TopMost = False
                                    MessageBox.Show("置換設定(段)の再表示に失敗しました。", _
                                                    g_AppliTitle, _
                                                    MessageBoxButtons.OK, _
                                                    MessageBoxIcon.Exclamation)
                                    Exit Sub
                                End If
                            End If

                            g_frmProgress.F_ViewProgBar("")
                            If g_gblnCancelFlag = True Then
                                Exit Sub
                            End If

                            If TabControl.SelectedIndex = 2 And g_KihonDbClickFLG2 = 1 Then
                                If Not F_ViewGridDanJi(2, 0, 0, 0, True) Then
                                    g_frmProgress.Visible = False
                                    Me.TopMost = True
                                    Me.TopMost = False
                                    MessageBox.Show("置換設定(字)の再表示に失敗しました。", _
                                                    g_AppliTitle, _
                                                    MessageBoxButtons.OK, _
                                                    MessageBoxIcon.Exclamation)
                                    Exit Sub
                                End If
                            End If

                            g_frmProgress.F_ViewProgBar("")
                            If g_gblnCancelFlag = True Then
                                Exit Sub
                            End If
                        Catch ex As Exception
                        End Try
                    Catch ex As Exception
                    Finally
                        ' The bar is pushed to its maximum so that the finished state shows before
                        ' the window closes.
                        Progress.ProgBar.Value = Progress.ProgBar.Maximum
                        Progress.Refresh()
                        System.Windows.Forms.Application.DoEvents()

                        Me.Enabled = True
                        DanDGV.ScrollBars = ScrollBars.Vertical
                        JiDGV.ScrollBars = ScrollBars.Vertical
                        ' The flag of the selected tab is cleared even when its rebuild failed or
                        ' was cancelled. That tab is then not rebuilt again until the next
                        ' base-grid change.
                        g_KihonDbClickFLG = 0
                        If TabControl.SelectedIndex = 1 Then
                            g_KihonDbClickFLG1 = 0
                        ElseIf TabControl.SelectedIndex = 2 Then
                            g_KihonDbClickFLG2 = 0
                        End If

                        ' Clearing the cancel flag here lets the next operation start without a
                        ' cancel.
                        If g_gblnCancelFlag = True Then
                            g_gblnCancelFlag = False
                        End If

                        Me.RemoveOwnedForm(Progress)
                        Progress.Close()
                        DanDGV.Refresh()
                        JiDGV.Refresh()
                        Me.TopMost = True
                        Me.TopMost = False
                        Me.Enabled = True
                    End Try
                End If
            End If


            ' The replace window is shown only on tabs 1 and 2 with a file loaded and is hidden on
            ' any other tab. This happens whether or not a rebuild ran above.
            Try
                If (TabControl.SelectedIndex = 1 Or TabControl.SelectedIndex = 2) And g_XMLFileName <> "" Then
                    ' g_ReplaceFormFlG is not set here. While it stays False, every visit to tab 1
                    ' or 2 creates and shows a new frmReplace.
                    If g_ReplaceFormFlG = False Then
                        Try
                            g_frmRep = New frmReplace
                            g_frmRep.Show()
                        Catch ex As Exception
                        Finally
                        End Try
                    Else
                        g_frmRep.Visible = True
                    End If
                ElseIf g_ReplaceFormFlG = True Then
                    g_frmRep.Visible = False
                End If
            Catch ex As Exception
            End Try

            ' The resize handler runs again so the layout fits the tab now shown.
            Call frmMain_Resize(sender, e)
        Catch ex As Exception
        Finally
        End Try
    End Sub
#End Region

#Region "フォームのTOOL STRIPボタン押下時"
    ''' <summary>
    ''' The toolbar buttons only forward to the menu handlers, so both paths behave the same.
    ''' </summary>
    Private Sub ToolStrip_SaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStrip_SaveButton.Click
        Call SaveMenu_Click(sender, e)
    End Sub

    Private Sub ToolStrip_NewButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStrip_NewButton.Click
        Call NewMenu_Click(sender, e)
    End Sub

    Private Sub ToolStrip_OpenButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStrip_OpenButton.Click
        Call OpenMenu_Click(sender, e)
    End Sub
#End Region

#Region "タイトルバー表示 F_SetTitleName"
    ''' <summary>
    ''' Sets the window title from NewSetFlg. For example, flag 2 with XMLFilePath "a.xml" gives
    ''' g_AppliTitle &amp; " - " &amp; (the name F_GetFileNameWithOutE returns for TableFileName)
    ''' &amp; "[a.xml]".
    ''' </summary>
    Function F_SetTitleName(ByVal NewSetFlg As Integer, _
                            ByVal XMLFilePath As String, _
                            ByVal TableFileName As String) As Boolean
        Try
            ' A NewSetFlg other than 0, 1 or 2 leaves the title unchanged and still returns True.
            If NewSetFlg = 0 Then
                '新規時
                Me.Text = g_AppliTitle & " - 新規" & "[]"
            ElseIf NewSetFlg = 1 Then
                '新規時(XMLファイル選択時)
                Me.Text = g_AppliTitle & " - 新規" & "[" & XMLFilePath & "]"
            ElseIf NewSetFlg = 2 Then
                'メニュー[開く]にて選択時
                Me.Text = g_AppliTitle & " - " & F_GetFileNameWithOutE(TableFileName) & "[" & XMLFilePath & "]"
            End If
            Return True
        Catch ex As Exception
            ' False is returned only when building the title throws.
            Return False
        End Try
    End Function
#End Region

#Region "基本情報及びツリー情報セグリッドのダブルクリック"
    Private Sub BaseDGV_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles BaseDGV.CellDoubleClick
        Dim errMessage As String = ""
        Dim KeyStr As String
        Try
            With BaseDGV
                ' Double-clicks on the header row (RowIndex -1) or on an empty grid are ignored.
                If .Rows.Count = 0 Or e.RowIndex < 0 Then
                    Exit Sub
                End If

                ' The key in column 0 names the row for F_ErrCheck_Kihon, F_KAIClearSet and
                ' F_KAISET. A null key cell throws, and the empty Catch ends the handler without a
                ' message.
                KeyStr = .Rows(e.RowIndex).Cells(0).Value.ToString

                ' Column 1 with 段 checks code 0, calls F_KAIClearSet(key, 0) and becomes 字;
                ' otherwise it checks code 1, calls F_KAISET(key, 0) and becomes 段. Column 2 with
                ' 必須 checks code 2, calls F_KAIClearSet(key, 1) and becomes 省略可; otherwise it
                ' checks code 3, calls F_KAISET(key, 1) and becomes 必須.
                If e.ColumnIndex = 1 Then
                    If .Rows(e.RowIndex).Cells(e.ColumnIndex).Value.ToString = "段" Then
                        If Not F_ErrCheck_Kihon(KeyStr, 0, errMessage, "段") Then
                            ' A failed check with an empty errMessage leaves the cell unchanged
                            ' and shows nothing.
                            If errMessage <> "" Then
                                MessageBox.Show(errMessage, _
                                                        g_AppliTitle, _
                                                        MessageBoxButtons.OK, _
                                                        MessageBoxIcon.Exclamation)
                            End If
                            Exit Sub
                        Else
                            Call F_KAIClearSet(KeyStr, 0)
                            .Rows(e.RowIndex).Cells(e.ColumnIndex).Value = "字"
                        End If
                    Else
                        If Not F_ErrCheck_Kihon(KeyStr, 1, errMessage, "字") Then
                            If errMessage <> "" Then
                                MessageBox.Show(errMessage, _
                                                        g_AppliTitle, _
                                                        MessageBoxButtons.OK, _
                                                        MessageBoxIcon.Exclamation)
                            End If
                            Exit Sub
                        Else
                            Call F_KAISET(KeyStr, 0)
                            .Rows(e.RowIndex).Cells(e.ColumnIndex).Value = "段"
                        End If
                    End If
                ElseIf e.ColumnIndex = 2 Then
                    If .Rows(e.RowIndex).Cells(e.ColumnIndex).Value.ToString = "必須" Then
                        ' The column-2 checks also pass the row's current 段/字 value from column 1.
                        If Not F_ErrCheck_Kihon(KeyStr, 2, errMessage, .Rows(e.RowIndex).Cells(1).Value.ToString) Then
                            If errMessage <> "" Then
                                MessageBox.Show(errMessage, _
                                                        g_AppliTitle, _
                                                        MessageBoxButtons.OK, _
                                                        MessageBoxIcon.Exclamation)
                            End If
                            Exit Sub
                        Else
                            Call F_KAIClearSet(KeyStr, 1)
                            .Rows(e.RowIndex).Cells(e.ColumnIndex).Value = "省略可"
                        End If
                    Else
                        If Not F_ErrCheck_Kihon(KeyStr, 3, errMessage, .Rows(e.RowIndex).Cells(1).Value.ToString) Then
                            If errMessage <> "" Then
                                MessageBox.Show(errMessage, _
                                                        g_AppliTitle, _
                                                        MessageBoxButtons.OK, _
                                                        MessageBoxIcon.Exclamation)
                            End If
                            Exit Sub
                        Else
                            Call F_KAISET(KeyStr, 1)
                            .Rows(e.RowIndex).Cells(e.ColumnIndex).Value = "必須"
                        End If
                    End If
                End If

                '基本情報及びツリー情報に変更され、置換情報の画面と切り離された場合のフラグをONにする
                g_KihonDbClickFLG = 1
                ' A double-click on a column other than 1 or 2 also reaches this point, as does
                ' any toggle that passed its check. Both grids are marked for rebuilding, so
                ' TabControl_Click rebuilds each one on its next visit.
                g_KihonDbClickFLG1 = 1
                g_KihonDbClickFLG2 = 1

                ' F_SetKihonToXMLData runs after the cell already holds its new value.
                Call F_SetKihonToXMLData()

            End With
        Catch ex As Exception
        Finally
        End Try
    End Sub
#End Region

#Region "段又は字の情報を表に再表示"
    ''' <summary>
    ''' Fills or refreshes the 段 (DanJiMode 1) or 字 grid from g_XMLData and returns False only when
    ''' an exception is caught. For example, TabControl_Click calls (1, 0, 0, 0, True) for a full 段
    ''' rebuild, and the attribute dialog path calls (mode, row, column, 1) to refresh the rows in
    ''' place.
    ''' </summary>
    Function F_ViewGridDanJi(ByVal DanJiMode As Integer, _
                             ByVal RowNo As Integer, _
                             ByVal ColNo As Integer, _
                             ByVal SAIICH As Integer, _
                             Optional ByVal SelectMode As Boolean = True, _
                             Optional ByVal SCROLLICHI As Integer = -1) As Boolean

        ' True is set up front and only the Catch changes it. So the early exit for MaxNo = 0
        ' returns True with an empty grid.
        F_ViewGridDanJi = True
        '最大数
        Dim MaxNo As Integer

        Dim MyGrid As DataGridView

        Dim MyDR As DataRow
        Dim MyDT As DataTable

        '配列XMLの配列要素位置番号
        Dim XInx As Integer
        Dim KaisoViewFlg As String
        Dim EndOrStartTagFlg As String
        Dim EndTag As String
        Dim GridRowNo As Integer
        Dim ZokuseiTmp As String
        Dim chgColor As Color
        Dim DanJiNo As Integer

        Try
            ' DanJiMode 1 selects 段. Any other value selects 字, with g_JiMax, JiDGV and g_JINo.
            If DanJiMode = 1 Then
                MaxNo = g_DanMax
                MyGrid = DanDGV
            Else
                MaxNo = g_JiMax
                MyGrid = JiDGV
            End If

            GridRowNo = -1
            With MyGrid
                ' SAIICH 0 clears the grid and appends new DataTable rows. Any other value reuses
                ' the existing rows by position and rewrites only the attribute, block, replace
                ' text, 階層利用 and colour. MaxNo = 0 clears the grid even in refresh mode.
                If SAIICH = 0 Or MaxNo = 0 Then
                    Call F_ClearDataGridView(DanJiMode)
                    If MaxNo = 0 Then
                        Exit Function
                    End If
                End If

                MyDT = g_XMLBaseDataSet.Tables(g_DataTableName(DanJiMode))

                ' The loop bounds are inclusive, so MaxNo + 1 entries are read and g_DanNo or
                ' g_JINo must hold indexes 0 to MaxNo.
                For DanJiNo = 0 To MaxNo
                    If DanJiMode = 1 Then
                        XInx = g_DanNo(DanJiNo)
                    Else
                        XInx = g_JINo(DanJiNo)
                    End If

                    EndTag = g_XMLData(XInx).F5_EndTag
                    KaisoViewFlg = g_XMLData(XInx).F10_KaisoViewFlg
                    EndOrStartTagFlg = g_XMLData(XInx).F14_EndOrStartTagFlg

                    ' A row is made when F10 is "1" and either F14 is "0", or F14 is "1" with F5
                    ' equal to 必須. All other entries are skipped and do not move GridRowNo.
                    If (KaisoViewFlg = "1" And EndOrStartTagFlg = "0") Or (KaisoViewFlg = "1" And EndOrStartTagFlg = "1" And EndTag = "必須") Then
                        ' GridRowNo counts only the rows made, and it indexes both the DataTable rows
                        ' and the grid rows. The two must stay one-to-one and in the same order.
                        GridRowNo += 1
                        If SAIICH = 0 Then
                            MyDR = MyDT.NewRow
                            '段又は字の一連番号
                            MyDR.Item("DanJiNo") = DanJiNo
                            '段又は字のXMLでの一連番号
                            MyDR.Item("XMLNo") = XInx
                        Else
                            ' In refresh mode, the rows made by the last rebuild must still match
                            ' in count. Otherwise Rows(GridRowNo) throws and the function returns
                            ' False.
                            MyDR = MyDT.Rows(GridRowNo)
                        End If


                        '属性
                        ZokuseiTmp = g_XMLData(XInx).F7_Zokusei
                        ' Tabs inside the attribute text become spaces for display in the cell.
                        ZokuseiTmp = Replace(ZokuseiTmp, vbTab, " ")

                        ' An entry with an empty attribute but a non-empty F13 shows "○".
                        If ZokuseiTmp = "" And g_XMLData(XInx).F13_ZokuseiNaiyo <> "" Then
                            ZokuseiTmp = "○"
                        End If

                        If DanJiMode = 1 Then
                            MyDR.Item("階層利用") = g_XMLData(XInx).F15_KaisoUsed
                        End If

                        '属性
                        MyDR.Item("属性") = ZokuseiTmp
                        'ブロック
                        MyDR.Item("ブロック") = g_XMLData(XInx).F8_Block

                        'レビュー(0706)
                        '置換文字列
                        MyDR.Item("置換文字列") = g_XMLData(XInx).F9_ReplaceText

                        If SAIICH = 0 Then
                            If DanJiMode = 1 Then
                                'ツリー構造
                                MyDR.Item("ツリー構造") = g_XMLData(XInx).F11_TreeText
                            Else
                                'タグ
                                MyDR.Item("タグ") = g_XMLData(XInx).F11_TreeText
                            End If

                            '内容
                            MyDR.Item("内容") = g_XMLData(XInx).F6_Naiyo

                            MyDT.Rows.Add(MyDR)
                        End If


                        ' A non-numeric F16 makes CLng throw, and the function returns False. With
                        ' F16 "1" and replace text "abc", the cell gets g_BackColor(2). With F16
                        ' "1" and empty replace text, it gets g_BackColor(1) and F16 is written
                        ' back as "0", so the flag is lost once the text is cleared.
                        If CLng(g_XMLData(XInx).F16_CellColor) = 1 And g_XMLData(XInx).F9_ReplaceText <> "" Then
                            chgColor = g_BackColor(2)
                            g_XMLData(XInx).F16_CellColor = "1"
                        Else
                            chgColor = g_BackColor(1)
                            g_XMLData(XInx).F16_CellColor = "0"
                        End If

                        ' The replace-text colour goes to cell 5 in the 段 grid and to cell 4 in
                        ' the 字 grid.
                        If DanJiMode = 1 Then
                            'レビュー(0706)
                            .Rows(GridRowNo).Cells(5).Style.BackColor = chgColor
                        Else
                            .Rows(GridRowNo).Cells(4).Style.BackColor = chgColor
                        End If

                    End If
                Next

                ' RowNo and ColNo must lie inside the new grid, or setting CurrentCell throws and
                ' False is returned. A SCROLLICHI of -1 leaves the scroll position as it is.
                If SelectMode = True Then
                    .CurrentCell = MyGrid.Item(ColNo, RowNo)
                    If SCROLLICHI > -1 Then
                        .FirstDisplayedScrollingRowIndex = SCROLLICHI
                    End If
                End If

                ' F_HyojiPlace(1) runs only after the 段 grid is filled.
                If DanJiMode = 1 Then
                    Call F_HyojiPlace(1)
                End If

                .Refresh()
            End With

            Exit Function
        Catch ex As Exception
            Return False
        End Try

    End Function

#End Region

#Region "段のグリッドビューをダブルクリック"
    Private Sub DanDGV_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) _
                                        Handles DanDGV.CellDoubleClick
        Dim strmessage() As String
        Dim PathText As String
        Dim NodeText As String
        Dim ZenkaisoText As String
        Dim XMLNo As Integer
        Dim DanJiNo As Integer
        Dim XZenkaisoText As String
        Dim XNodeText As String
        Dim XInx As Integer
        Dim XNo As Integer
        Dim SInx As Integer
        Dim EndOrStartTagFlg As String
        Dim TreeText As String
        Dim SelectRowNo As Integer
        Dim SCROLLICHIPOINT As Integer
        Dim MyDR As DataRow
        Dim MyDT As DataTable
        Dim NaiyoTmp As String
        Dim NeiyoSyousai As String
        Dim NodeTextTmp As String

        ' An upper bound of 0 or no file name means no XML data has been loaded, so every
        ' double-click is ignored.
        If UBound(g_XMLData) = 0 Or g_XMLFileName = "" Then
            Exit Sub
        End If

        Dim frmBaseAttri As frmAttri

        Try
            With DanDGV
                If .Rows.Count = 0 Or e.RowIndex < 0 Then
                    Exit Sub
                End If

                MyDT = g_XMLBaseDataSet.Tables(g_DataTableName(1))

                MyDR = MyDT.Rows(e.RowIndex)
                If e.ColumnIndex = 2 Then
                    '属性
                    If .Rows(e.RowIndex).Cells(2).Value.ToString <> "－" Then
                        frmBaseAttri = New frmAttri
                        frmBaseAttri.DanJI = 1
                        frmBaseAttri.RowIndex = e.RowIndex
                        frmBaseAttri.ShowDialog()
                        frmBaseAttri = Nothing
                        Call F_ViewGridDanJi(1, e.RowIndex, e.ColumnIndex, 1)
                    End If
                ElseIf e.ColumnIndex = 3 Then
                    ' A column-3 double-click does the same as UsedButton.
                    Call F_RIYOSURU()
                ElseIf e.ColumnIndex = 0 Then
                    ' Only rows whose first cell contains "- " or "+ " toggle. "- " is tested
                    ' first at the inner check, so a cell with both passes mode 0 to F_TreeChange.
                    If InStr(1, .Rows(e.RowIndex).Cells(0).Value.ToString, "- ") > 0 Or InStr(1, .Rows(e.RowIndex).Cells(0).Value.ToString, "+ ") > 0 Then
                        ' The selected row and the first visible row are saved because the full
                        ' rebuild below clears the grid. They are passed back so the view stays in
                        ' place.
                        SelectRowNo = e.RowIndex
                        SCROLLICHIPOINT = .FirstDisplayedScrollingRowIndex

                        MyDR = MyDT.Rows(e.RowIndex)

                        '段又字のXMLの一連番号
                        DanJiNo = CInt(MyDR.Item("DanJiNo"))

                        '段又字のXMLの配列要素位置番号
                        XMLNo = CInt(MyDR.Item("XMLNo"))

                        '先祖要素パス
                        PathText = g_XMLData(XMLNo).F2_ZetaiPath

                        'ノード名
                        NodeText = g_XMLData(XMLNo).F3_NodeName

                        'ツリー構造
                        TreeText = PathText & NodeText & "/"

                        If InStr(1, .Rows(e.RowIndex).Cells(0).Value.ToString, "- ") > 0 Then
                            ' TreeText joins path, node and a slash; for example PathText "root/"
                            ' and NodeText "item" give "root/item/".
                            Call F_TreeChange(DanJiNo, TreeText, 0)
                        Else
                            Call F_TreeChange(DanJiNo, TreeText, 1)
                        End If
                        '段(又は字)マスタを基に設定
                        Call F_ViewGridDanJi(1, SelectRowNo, e.ColumnIndex, 0, True, SCROLLICHIPOINT)
                    End If
                ElseIf e.ColumnIndex = 1 Then
                    ' A 有 cell shows the element's content detail in a message box.
                    If .Rows(e.RowIndex).Cells(1).Value.ToString = "有" Then
                        MyDR = MyDT.Rows(e.RowIndex)

                        'XMLの一連番号(タグ情報の開始の一連番号)を取得
                        XInx = CInt(MyDR.Item("XMLNo"))

                        '第何層目を取得
                        ZenkaisoText = g_XMLData(XInx).F1_Kaiso

                        'ノード名
                        NodeTextTmp = g_XMLData(XInx).F3_NodeName

                        NeiyoSyousai = g_XMLData(XInx).F18_NaiyoSyosai
                        ' The paired marker is removed before the single one because the pair
                        ' begins with it. In the other order, the second half of each pair would
                        ' be left behind as a separator.
                        NeiyoSyousai = Replace(NeiyoSyousai, "／■□■／／■■■／", "")
                        NeiyoSyousai = Replace(NeiyoSyousai, "／■□■／", "")

                        ' When a separator is still in the start entry's own text, only the text
                        ' before the first separator is shown and no walk is made.
                        If InStr(1, NeiyoSyousai, "／■■■／") > 0 Then
                            strmessage = Split(NeiyoSyousai, "／■■■／")
                            MessageBox.Show(strmessage(0), _
                                                    "内容の詳細", _
                                                    MessageBoxButtons.OK)
                        Else
                            '終了のノード名を取得
                            For XNo = XInx + 1 To UBound(g_XMLData)
                                ' The walk stops at the first later entry with F14 "1", the same
                                ' node name and the same level text. With no such entry it runs to
                                ' the last element. Each entry passed goes through the same marker
                                ' stripping.
                                EndOrStartTagFlg = g_XMLData(XNo).F14_EndOrStartTagFlg
                                XNodeText = g_XMLData(XNo).F3_NodeName
                                XZenkaisoText = g_XMLData(XNo).F1_Kaiso
                                If EndOrStartTagFlg = "1" And XNodeText = NodeTextTmp And XZenkaisoText = ZenkaisoText Then
                                    Exit For
                                Else
                                    NaiyoTmp = g_XMLData(XNo).F18_NaiyoSyosai
                                    '内容をセット
                                    NaiyoTmp = Replace(NaiyoTmp, "／■□■／／■■■／", "")
                                    NaiyoTmp = Replace(NaiyoTmp, "／■□■／", "")

                                    If InStr(1, NaiyoTmp, "／■■■／") > 0 Then
                                        strmessage = Split(NaiyoTmp, "／■■■／")
                                        ' Takes segments 0 to (level of this entry − level of the
                                        ' row), the text from this entry back up to the row, and
                                        ' moves on. For example, row level 2 and entry level
                                        ' 4 gives a limit of 2, so segments 0, 1 and 2 are
                                        ' appended. When there are too
                                        ' few segments, the markers are stripped and the whole
                                        ' text is appended instead. A non-numeric level throws,
                                        ' and the handler ends without a message.
                                        If UBound(strmessage) >= CInt(XZenkaisoText) - CInt(ZenkaisoText) Then
                                            For SInx = 0 To CInt(XZenkaisoText) - CInt(ZenkaisoText)
                                                NeiyoSyousai = NeiyoSyousai & strmessage(SInx)
                                            Next
                                            Continue For
                                        End If
                                    End If

                                    ' With no separator, or too few segments, all separators are
                                    ' removed and the whole text is appended.
                                    NaiyoTmp = Replace(NaiyoTmp, "／■■■／", "")
                                    NeiyoSyousai = NeiyoSyousai & NaiyoTmp
                                End If
                            Next

                            ' The message shows the start entry's text followed by everything
                            ' collected in the walk.
                            MessageBox.Show(NeiyoSyousai, _
                                                    "内容の詳細", _
                                                    MessageBoxButtons.OK)
                        End If

                    End If
                End If

            End With
        Catch ex As Exception
        Finally
        End Try

    End Sub
#End Region

#Region "字のグリッドビューをダブルクリック"
    ''' <summary>
    ''' Works like the 段 handler for columns 2 and 1 but with mode 2. It has no tree-toggle or
    ''' column-3 branch.
    ''' </summary>
    Private Sub JiDGV_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) _
                                        Handles JiDGV.CellDoubleClick
        '属性変更
        Dim strmessage() As String

        Dim ZenkaisoText As String
        Dim XZenkaisoText As String
        Dim XNodeText As String
        Dim XInx As Integer
        Dim XNo As Integer
        Dim SInx As Integer
        Dim EndOrStartTagFlg As String
        Dim MyDR As DataRow
        Dim MyDT As DataTable
        Dim NodeTextTmp As String
        Dim NaiyoTmp As String

        Dim NeiyoSyousai As String

        If UBound(g_XMLData) = 0 Or g_XMLFileName = "" Then
            Exit Sub
        End If
        Dim frmBaseAttri As frmAttri
        Try
            With JiDGV
                If .Rows.Count = 0 Or e.RowIndex < 0 Then
                    Exit Sub
                End If

                MyDT = g_XMLBaseDataSet.Tables(g_DataTableName(2))

                MyDR = MyDT.Rows(e.RowIndex)
                If e.ColumnIndex = 2 Then
                    '属性
                    If .Rows(e.RowIndex).Cells(2).Value.ToString <> "－" Then
                        frmBaseAttri = New frmAttri
                        frmBaseAttri.DanJI = 2
                        frmBaseAttri.RowIndex = e.RowIndex
                        frmBaseAttri.ShowDialog()
                        frmBaseAttri = Nothing
                        ' Refreshes the 字 grid in place, with the clicked cell kept current.
                        Call F_ViewGridDanJi(2, e.RowIndex, e.ColumnIndex, 1)
                    End If
                ElseIf e.ColumnIndex = 1 Then
                    If .Rows(e.RowIndex).Cells(1).Value.ToString = "有" Then
                        XInx = CInt(MyDR.Item("XMLNo"))

                        NeiyoSyousai = g_XMLData(XInx).F18_NaiyoSyosai
                        NeiyoSyousai = Replace(NeiyoSyousai, "／■□■／／■■■／", "")
                        NeiyoSyousai = Replace(NeiyoSyousai, "／■□■／", "")

                        ' Same content walk as in the 段 grid, from the row's XMLNo column.
                        If InStr(1, NeiyoSyousai, "／■■■／") > 0 Then
                            strmessage = Split(NeiyoSyousai, "／■■■／")
                            MessageBox.Show(strmessage(0), _
                                                    "内容の詳細", _
                                                    MessageBoxButtons.OK)
                        Else
                            '第何層目を取得
                            ZenkaisoText = g_XMLData(XInx).F1_Kaiso

                            'ノード名
                            NodeTextTmp = g_XMLData(XInx).F3_NodeName

                            '終了のノード名を取得
                            For XNo = XInx + 1 To UBound(g_XMLData)
                                EndOrStartTagFlg = g_XMLData(XNo).F14_EndOrStartTagFlg
                                XNodeText = g_XMLData(XNo).F3_NodeName
                                XZenkaisoText = g_XMLData(XNo).F1_Kaiso
                                If EndOrStartTagFlg = "1" And XNodeText = NodeTextTmp And XZenkaisoText = ZenkaisoText Then
                                    Exit For
                                Else
                                    NaiyoTmp = g_XMLData(XNo).F18_NaiyoSyosai
                                    '内容をセット
                                    NaiyoTmp = Replace(NaiyoTmp, "／■□■／／■■■／", "")
                                    NaiyoTmp = Replace(NaiyoTmp, "／■□■／", "")

                                    If InStr(1, NaiyoTmp, "／■■■／") > 0 Then
                                        strmessage = Split(NaiyoTmp, "／■■■／")
                                        If UBound(strmessage) >= CInt(XZenkaisoText) - CInt(ZenkaisoText) Then
                                            For SInx = 0 To CInt(XZenkaisoText) - CInt(ZenkaisoText)
                                                NeiyoSyousai = NeiyoSyousai & strmessage(SInx)
                                            Next
                                            Continue For
                                        End If
                                    End If

                                    NaiyoTmp = Replace(NaiyoTmp, "／■■■／", "")
                                    NeiyoSyousai = NeiyoSyousai & NaiyoTmp
                                End If
                            Next

                            MessageBox.Show(NeiyoSyousai, "内容の詳細", MessageBoxButtons.OK)
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
        Finally
        End Try
    End Sub
#End Region

#Region "[削除/復活]ボタン押下時処理"
    ''' <summary>
    ''' Does the same as a column-3 double-click in the 段 grid.
    ''' </summary>
    Private Sub UsedButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles UsedButton.Click
        Call F_RIYOSURU()
    End Sub
#End Region

End Class
