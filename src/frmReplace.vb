' Lets the user build a replacement string for rows selected in the main form's section and
' character grids, then write it into the shared XML records or clear it from them. A reference
' file chosen here is turned into a temporary style file, which helper routines read before both
' list boxes are refilled from four global lists. The combo boxes choose which list each list box
' shows, and list items, grid values or a fixed marker are inserted at the text box caret. The set
' and release buttons read the grid selection through the main form, validate it and update the
' global records while a progress form is shown. They then redraw the grid and, in a Finally
' block, restore enabling, scroll bars, scroll position and selection. Combo indices are kept in
' globals between openings of the form.
Option Explicit On

Imports B2_XMLUTL.mdlB2xmlUTL
Imports B2_XMLUTL.mdlOptionCommon

''' <summary>
''' Declares no fields of its own; state shared between these handlers and with the main form lives
''' in module globals such as g_frmProgress, g_gblnCancelFlag, g_XMLData and the four style lists.
''' </summary>
Public Class frmReplace

    '置換ファイル選択処理
    Private Sub AbstButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AbstButton.Click
        ' FilterIndex is one-based, so 2 preselects the second filter pair, the document type.
        ' Cancel returns with the path and the lists unchanged.
        Try
            Dim ReturnValue As DialogResult
            With OpenFileDialog
                .FileName = ""
                .Filter = "すべてのファイル(*.*)|*.*|MC-B2文書(*.mcd)|*.mcd|MC-B2テンプレート(*.mct)|*.mct|MC-B2スタイル(*.sty)|*.sty"
                .Title = "MC-B2ファイルの指定"
                .FilterIndex = 2
                ReturnValue = .ShowDialog()
                If ReturnValue = Windows.Forms.DialogResult.Cancel Then Exit Sub
                If ReturnValue = Windows.Forms.DialogResult.OK Then
                    ' The previous path is kept in g_ReDocumetFileName before it is replaced.
                    ' Clearing the box first makes TextChanged fire even when the same path is
                    ' picked again. The empty value makes the handler return at once, and the new
                    ' value then triggers a full reload.
                    g_ReDocumetFileName = FileNameText.Text
                    FileNameText.Text = ""
                    FileNameText.Text = .FileName
                End If
            End With
        Catch ex As Exception

        End Try
    End Sub


    'クリアボタン(締型)押下処理
    Private Sub ClearButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ClearButton.Click
        ' Only empties the replacement text; the list boxes and combo choices stay as they are.
        ReplaceTextBox.Text = ""
    End Sub

    '置換スタイル設定ファイルテキストボックス値変更処理
    Private Sub FileNameText_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FileNameText.TextChanged
        Dim wkErrorMsg As String = ""
        Try
            ' Style data is reloaded on every change of the path. Empty or nonexistent paths
            ' return quietly, so a partly typed path does nothing until it names a real file.
            If FileNameText.Text = "" Then Exit Sub
            If F_ExistFile(FileNameText.Text, True) = False Then Exit Sub
            ' The extension is lowercased and compared with dotted forms, so a name ending in
            ' ".MCD" is still handled as a document.
            Dim wkExt As String = LCase(F_GetFileExtension(FileNameText.Text, True))
            ' Both temporary files sit in the shared temp folder under fixed names, so each reload
            ' overwrites the previous extraction.
            Dim wkStyleFileTemp As String = g_B2xmlUTLTempFolder & "tempstyle.sty"
            Dim wkStyleTagFileName As String = g_B2xmlUTLTempFolder & "tempstyle.txt"
            If wkExt = ".mcd" Or wkExt = ".mct" Then
                ' Style settings are extracted from document and template files into the temporary
                ' .sty. On failure the user is told the file may be open elsewhere, and nothing
                ' further is loaded.
                If GetStyFromDocument(FileNameText.Text, wkStyleFileTemp) = False Then
                    MessageBox.Show("参照ドキュメントファイルからスタイル設定を読み込めませんでした。" & vbCrLf &
                            "MC-B2でファイルを開いている場合は閉じてから" & vbCrLf &
                            "再度参照ドキュメントファイルを指定してください。",
                            g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
            Else
                ' Any other file is treated as a style file and converted with mode 2 into the
                ' temporary path. If the conversion reports failure, the file is copied there
                ' unchanged instead, so the reads below still have a file to work on.
                If F_CodeConvert(FileNameText.Text, wkStyleFileTemp, 2, True, wkErrorMsg) = False Then
                    F_CopyFile(FileNameText.Text, wkStyleFileTemp, True)
                End If
            End If
            ' The temporary style file is read for tag text, which is written to the .txt file,
            ' and for macro names. Both combo handlers are then called directly, so the list boxes
            ' show the reloaded data without changing the combo choices.
            F_GetStyleTagText(wkStyleFileTemp, wkStyleTagFileName)
            F_GetStyleMacroName(wkStyleFileTemp)
            LeftComboBox_SelectedIndexChanged(sender, e)
            RightComboBox_SelectedIndexChanged(sender, e)

        Catch ex As Exception

        End Try
    End Sub

    '画面終了時処理
    Private Sub frmReplace_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' Combo indices go to globals that frmReplace_Load reads back, so a later opening in
            ' the same session shows the same lists. The path, text and location go to
            ' My.Settings. The flag that frmReplace_Load sets to True is cleared here.
            g_ReplaceLeftComb = LeftComboBox.SelectedIndex
            g_ReplaceRigthComb = RightComboBox.SelectedIndex
            My.Settings.Replace_MCB2FileValue = FileNameText.Text
            My.Settings.Replace_TextValue = ReplaceTextBox.Text
            My.Settings.Replace_FormLocation = Me.Location
            g_ReplaceFormFlG = False
        Catch ex As Exception

        End Try
    End Sub

    '画面ロード時処理
    Private Sub frmReplace_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Assigning SelectedIndex raises SelectedIndexChanged, which fills each list box; -1
            ' is allowed and leaves the list empty. An index beyond the items throws, and the rest
            ' of the block, including setting the flag, is skipped.
            LeftComboBox.SelectedIndex = g_ReplaceLeftComb
            RightComboBox.SelectedIndex = g_ReplaceRigthComb
            g_ReplaceFormFlG = True
        Catch ex As Exception

        End Try
    End Sub

    'RESIZE
    Private Sub frmReplace_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Try
            ' The width is split between two columns, with 28 pixels taken off each half. For a
            ' form 800 wide, each combo and list box becomes 400 - 28 = 372 wide.
            Dim wkComWidthHarf As Integer = CInt(Me.Width / 2) - 14 - 14
            LeftComboBox.Width = wkComWidthHarf
            LeftListBox.Width = wkComWidthHarf

            ' The right column begins 12 pixels after the left one ends; with the left combo at x
            ' = 12 that is 12 + 372 + 12 = 396.
            RightComboBox.Width = LeftComboBox.Width
            RightComboBox.Left = LeftComboBox.Location.X + LeftComboBox.Width + 12
            RightListBox.Width = LeftListBox.Width
            RightListBox.Left = RightComboBox.Left

            ' The constants net to Me.Height - 296, so a form 600 tall gives both list boxes a
            ' height of 304.
            LeftListBox.Height = Me.Height - 14 - 124 - 318 + 160
            RightListBox.Height = LeftListBox.Height
        Catch ex As Exception

        End Try
    End Sub

    '左コンボボックス押下処理連動処理(選択値変更時)
    Private Sub LeftComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LeftComboBox.SelectedIndexChanged
        Try

            ' The list is cleared before the range check, so a SelectedIndex of -1 or above 3
            ' leaves it empty. Indexes 0 to 3 map to the four global lists in a fixed order, which
            ' RightComboBox_SelectedIndexChanged repeats.
            With LeftListBox
                .Items.Clear()
            End With
            If LeftComboBox.SelectedIndex < 0 Or LeftComboBox.SelectedIndex > 3 Then Exit Sub
            Select Case LeftComboBox.SelectedIndex
                Case 0
                    Me.F_ViewListBox(LeftListBox, g_B2StyleDanList)
                Case 1
                    Me.F_ViewListBox(LeftListBox, g_B2StyleCharaList)
                Case 2
                    Me.F_ViewListBox(LeftListBox, g_B2StyleMacroList)
                Case 3
                    Me.F_ViewListBox(LeftListBox, g_B2StyleMCLComList)
            End Select

        Catch ex As Exception

        End Try
    End Sub

    '右コンボボックス押下処理連動処理(選択値変更時)
    Private Sub RightComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RightComboBox.SelectedIndexChanged
        Try

            ' Same mapping and same early clear as the left side, applied to RightListBox.
            With RightListBox
                .Items.Clear()
            End With

            If RightComboBox.SelectedIndex < 0 Or RightComboBox.SelectedIndex > 3 Then Exit Sub
            Select Case RightComboBox.SelectedIndex
                Case 0
                    Me.F_ViewListBox(RightListBox, g_B2StyleDanList)
                Case 1
                    Me.F_ViewListBox(RightListBox, g_B2StyleCharaList)
                Case 2
                    Me.F_ViewListBox(RightListBox, g_B2StyleMacroList)
                Case 3
                    Me.F_ViewListBox(RightListBox, g_B2StyleMCLComList)
            End Select

        Catch ex As Exception

        End Try
    End Sub

    'リストボックス設定処理
    Function F_ViewListBox(ByRef LRListBox As ListBox, ByRef ArrayDataList As ArrayList) As Boolean
        ' Copies every element of ArrayDataList into LRListBox in order. The box is cleared here
        ' as well, so earlier items never remain. An empty list leaves the box empty; a Nothing
        ' list makes Count throw, which is caught and also leaves it empty.
        Try
            With LRListBox
                .Items.Clear()
            End With
            If ArrayDataList.Count > 0 Then
                For ii As Integer = 0 To ArrayDataList.Count - 1
                    LRListBox.Items.Add(ArrayDataList(ii))
                Next ii
            End If
        Catch ex As Exception

        End Try
    End Function

    '左下ボタン押下処理
    Private Sub LeftDownButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LeftDownButton.Click
        Try
            ' Inserts the selected item's text at the caret, replacing any highlighted text.
            ' SelectionStart is read first because it is where the insertion begins, and adding
            ' the inserted length puts the caret after it: a caret at 3 plus "abc" ends at 6.
            If LeftListBox.SelectedIndex = -1 Then Exit Sub
            Dim wkSelectionStart As Integer = ReplaceTextBox.SelectionStart
            ReplaceTextBox.SelectedText = LeftListBox.Text
            ReplaceTextBox.SelectionStart = wkSelectionStart + Len(LeftListBox.Text)

        Catch ex As Exception

        End Try
    End Sub

    '右下ボタン押下処理
    Private Sub RightDownButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RightDownButton.Click
        Try
            ' Same caret handling as LeftDownButton_Click, using the right list's selected text.
            If RightListBox.SelectedIndex = -1 Then Exit Sub
            Dim wkSelectionStart As Integer = ReplaceTextBox.SelectionStart
            ReplaceTextBox.SelectedText = RightListBox.Text
            ReplaceTextBox.SelectionStart = wkSelectionStart + Len(RightListBox.Text)

        Catch ex As Exception

        End Try
    End Sub

    '@文字数ボタン押下処理
    Private Sub MojiButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MojiButton.Click
        ' Fetches values for the grid selection in the active tab (1 for sections, 2 for
        ' characters) and merges them into the replacement text. Any other tab index fetches
        ' nothing and leaves every string empty.
        Dim wkStartRow As Integer = 0                 '開始データグリッドビュー行
        Dim wkStartCol As Integer = 0                 '開始データグリッドビュー列
        Dim wkSelectionStart As Integer
        Dim ReturnValue As DialogResult
        ' Does nothing while no XML file is loaded.
        If g_XMLFileName = "" Then Exit Sub
        Dim DanJiNo As Integer = 0
        Dim XMLNo As Integer = 0
        Dim wkKeisyou As String = ""
        Dim wkLeftText As String = ""
        Dim wkRightText As String = ""
        Dim wkReplaceText As String = ""
        Dim blnTreeSyutoku As Boolean = False        '階層の利用開始から利用終了の問題データ存在有無true=ｱﾘ
        Dim blnKaisouFg As Boolean = False           '同一階層データ存在有無true=ｱﾘ
        Dim blnTopBlockCtlF As Boolean = False       '先頭行がブロック制御記号かの指摘true=ｱﾘ
        Dim blnBlockFg As Boolean = False            '選択されたデータに跨がるブロック有無true=ｱﾘ
        Dim blnBumonKbn As Boolean = False           '先頭行が物件分類情報名の指摘true=ｱﾘ
        '目次データ選択済み行１行分読込
        Try
            Dim wkTabInd As Integer = B2_XMLUTL.frmMain.TabControl.SelectedIndex
            ' F_GetSelectDataGridRow fills wkStartRow and wkStartCol by reference; they are the
            ' coordinates handed to the fetch routines below.
            B2_XMLUTL.frmMain.F_GetSelectDataGridRow(wkTabInd, wkStartRow, wkStartCol)

            If wkTabInd = 1 Then
                ' An upper bound of 0 in g_DanNo is taken as no run of rows selected, so the
                ' handler stops without a message.
                If UBound(g_DanNo) = 0 Then Exit Sub        '連続未選択はエラー
                'Z座標、データ取得処理（段名、段インデントのデータ取得）
                F_RS_ZahyoGetDan(wkStartCol, wkStartRow, DanJiNo, XMLNo, wkKeisyou, wkLeftText, wkRightText, wkReplaceText,
                                blnTreeSyutoku, blnKaisouFg, blnBlockFg, blnBumonKbn, blnTopBlockCtlF)
                ' Selections that contain collapsed tree rows are refused before the text box is
                ' touched.
                If blnTreeSyutoku = True Then
                    MessageBox.Show("ツリーが閉じている行が含まれている場合は、設定できません。",
                                    g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
            ElseIf wkTabInd = 2 Then
                ' The character tab applies the same empty-selection test to g_JINo but has no
                ' collapsed-tree check.
                If UBound(g_JINo) = 0 Then Exit Sub         '連続未選択はエラー
                'Z座標、データ取得処理（字・欄のデータ取得）
                F_RS_ZahyoGetJI(wkStartCol, wkStartRow, DanJiNo, XMLNo, wkKeisyou, wkLeftText, wkRightText, wkReplaceText,
                                blnTopBlockCtlF)
            End If

            '置換文字列が空白
            If ReplaceTextBox.Text = "" Then
                ' With an empty box, the stored replacement text is preferred over the right-side
                ' value and the method stops. Nothing is asked because nothing typed could be
                ' lost.
                If wkReplaceText <> "" Then
                    '同一段で設定済み置換文字列あり
                    ReplaceTextBox.Text = wkReplaceText
                Else
                    If wkRightText <> "" Then
                        '右文字列にのみ文字列あり
                        ReplaceTextBox.Text = wkRightText
                    End If
                End If
                Exit Sub
            End If

            '置換文字列がある場合
            If wkReplaceText <> "" Or wkRightText <> "" Then
                If wkReplaceText <> "" And wkRightText = "" Then
                    ReturnValue = MessageBox.Show("設定済みのデータを読み込みますか？" & vbCrLf &
                            "読み込む場合、設定中のデータは削除されます。",
                           g_AppliTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation)
                    If ReturnValue = Windows.Forms.DialogResult.Yes Then
                        '設定済みのデータを読み込みますか？-[はい]
                        ReplaceTextBox.Text = wkReplaceText
                    End If
                ElseIf wkRightText <> "" And wkReplaceText = "" Then
                    ' Insertion keeps the caret just after the added text, as in
                    ' LeftDownButton_Click.
                    wkSelectionStart = ReplaceTextBox.SelectionStart
                    ReplaceTextBox.SelectedText = wkRightText
                    ReplaceTextBox.SelectionStart = wkSelectionStart + Len(wkRightText)
                Else
                    ReturnValue = MessageBox.Show("設定済みのデータを読み込みますか？" & vbCrLf & vbCrLf &
                            "読み込む場合は、「はい」を" & vbCrLf &
                           "内容を追加する場合は、「いいえ」を" & vbCrLf &
                           "取り消す場合は、「キャンセル」を" & vbCrLf &
                           "クリックしてください。",
                          g_AppliTitle, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Exclamation)
                    If ReturnValue = Windows.Forms.DialogResult.Yes Then
                        '設定済みのデータを読み込みますか？-[はい]
                        ReplaceTextBox.Text = wkReplaceText
                    ElseIf ReturnValue = Windows.Forms.DialogResult.No Then
                        '設定済みのデータを読み込みますか？-[いいえ]
                        wkSelectionStart = ReplaceTextBox.SelectionStart
                        ReplaceTextBox.SelectedText = wkRightText
                        ReplaceTextBox.SelectionStart = wkSelectionStart + Len(wkRightText)
                    End If
                End If
            End If

        Catch ex As Exception

        Finally

        End Try
    End Sub

    '属性ボタン押下処理
    Private Sub ZokuseiButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ZokuseiButton.Click
        ' Inserts the value fetched into wkRightText at the caret, after the same file, selection
        ' and collapsed-tree checks as MojiButton_Click. The box is never cleared here, so
        ' repeated clicks insert the value again each time.
        Dim wkStartRow As Integer = 0                 '開始データグリッドビュー行
        Dim wkStartCol As Integer = 0                 '開始データグリッドビュー列
        If g_XMLFileName = "" Then Exit Sub
        Dim DanJiNo As Integer = 0
        Dim XMLNo As Integer = 0
        Dim wkKeisyou As String = ""
        Dim wkLeftText As String = ""
        Dim wkRightText As String = ""
        Dim wkReplaceText As String = ""
        Dim blnTreeSyutoku As Boolean = False        '階層の利用開始から利用終了の問題データ存在有無true=ｱﾘ
        Dim blnKaisouFg As Boolean = False           '同一階層データ存在有無true=ｱﾘ
        Dim blnTopBlockCtlF As Boolean = False       '先頭行がブロック制御記号かの指摘true=ｱﾘ
        Dim blnBlockFg As Boolean = False            '選択されたデータに跨がるブロック有無true=ｱﾘ
        Dim blnBumonKbn As Boolean = False           '先頭行が物件分類情報名の指摘true=ｱﾘ
        '目次データ選択済み行１行分読込
        Try
            Dim wkTabInd As Integer = B2_XMLUTL.frmMain.TabControl.SelectedIndex
            B2_XMLUTL.frmMain.F_GetSelectDataGridRow(wkTabInd, wkStartRow, wkStartCol)

            If wkTabInd = 1 Then
                If UBound(g_DanNo) = 0 Then Exit Sub        '連続未選択はエラー
                'Z座標、データ取得処理（段名、段インデントのデータ取得）
                F_RS_ZahyoGetDan(wkStartCol, wkStartRow, DanJiNo, XMLNo, wkLeftText, wkRightText, wkReplaceText,
                                wkKeisyou, blnTreeSyutoku, blnKaisouFg, blnBlockFg, blnBumonKbn, blnTopBlockCtlF)
                If blnTreeSyutoku = True Then
                    MessageBox.Show("ツリーが閉じている行が含まれている場合は、設定できません。",
                                    g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
            ElseIf wkTabInd = 2 Then
                If UBound(g_JINo) = 0 Then Exit Sub         '連続未選択はエラー
                'Z座標、データ取得処理（字・欄のデータ取得）
                F_RS_ZahyoGetJI(wkStartCol, wkStartRow, DanJiNo, XMLNo, wkLeftText, wkRightText, wkReplaceText,
                                wkKeisyou, blnKaisouFg)
            End If

            ' An empty value inserts nothing and leaves the caret and selection unchanged.
            If wkRightText <> "" Then
                Dim wkSelectionStart As Integer = ReplaceTextBox.SelectionStart
                ReplaceTextBox.SelectedText = wkRightText
                ReplaceTextBox.SelectionStart = wkSelectionStart + Len(wkRightText)
            End If

        Catch ex As Exception

        Finally

        End Try
    End Sub

    '@属性後コメントボタン押下処理
    Private Sub ZokuCommentButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ZokuCommentButton.Click
        ' Mirrors ZokuseiButton_Click but inserts the value fetched into wkLeftText.
        Dim wkStartRow As Integer = 0                 '開始データグリッドビュー行
        Dim wkStartCol As Integer = 0                 '開始データグリッドビュー列
        If g_XMLFileName = "" Then Exit Sub
        Dim DanJiNo As Integer = 0
        Dim XMLNo As Integer = 0
        Dim wkKeisyou As String = ""
        Dim wkLeftText As String = ""
        Dim wkRightText As String = ""
        Dim wkReplaceText As String = ""
        Dim blnTreeSyutoku As Boolean = False        '階層の利用開始から利用終了の問題データ存在有無true=ｱﾘ
        Dim blnKaisouFg As Boolean = False           '同一階層データ存在有無true=ｱﾘ
        Dim blnTopBlockCtlF As Boolean = False       '先頭行がブロック制御記号かの指摘true=ｱﾘ
        Dim blnBlockFg As Boolean = False            '選択されたデータに跨がるブロック有無true=ｱﾘ
        Dim blnBumonKbn As Boolean = False           '先頭行が物件分類情報名の指摘true=ｱﾘ
        '目次データ選択済み行１行分読込
        Try
            Dim wkTabInd As Integer = B2_XMLUTL.frmMain.TabControl.SelectedIndex
            B2_XMLUTL.frmMain.F_GetSelectDataGridRow(wkTabInd, wkStartRow, wkStartCol)

            If wkTabInd = 1 Then
                If UBound(g_DanNo) = 0 Then Exit Sub        '連続未選択はエラー
                'Z座標、データ取得処理（段名、段インデントのデータ取得）
                F_RS_ZahyoGetDan(wkStartCol, wkStartRow, DanJiNo, XMLNo, wkLeftText, wkRightText, wkReplaceText,
                                wkKeisyou, blnTreeSyutoku, blnKaisouFg, blnBlockFg, blnBumonKbn, blnTopBlockCtlF)
                If blnTreeSyutoku = True Then
                    MessageBox.Show("ツリーが閉じている行が含まれている場合は、設定できません。",
                                    g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
            ElseIf wkTabInd = 2 Then
                If UBound(g_JINo) = 0 Then Exit Sub         '連続未選択はエラー
                'Z座標、データ取得処理（字・欄のデータ取得）
                F_RS_ZahyoGetJI(wkStartCol, wkStartRow, DanJiNo, XMLNo, wkLeftText, wkRightText, wkReplaceText,
                                wkKeisyou, blnKaisouFg)
            End If

            ' As above, an empty value changes nothing.
            If wkLeftText <> "" Then
                Dim wkSelectionStart As Integer = ReplaceTextBox.SelectionStart
                ReplaceTextBox.SelectedText = wkLeftText
                ReplaceTextBox.SelectionStart = wkSelectionStart + Len(wkLeftText)
            End If

        Catch ex As Exception

        Finally

        End Try
    End Sub

    '対象外ボタン押下処理
    Private Sub OutSubjectButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OutSubjectButton.Click
        ' Replaces the whole box with the g_TAISYOGAI marker. SetUpButton_Click also reduces any
        ' text containing this marker to the marker alone.
        ReplaceTextBox.Text = g_TAISYOGAI
    End Sub

    '設定ボタン押下処理
    Private Sub SetUpButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SetUpButton.Click
        Dim wkDr As DataRow
        Dim wkDTbl As DataTable
        Dim CrntTopRow As Integer
        Dim SetTxtData As String
        Dim ReturnValue As DialogResult
        '必須チェック(置換文字列)
        If g_XMLFileName = "" Then Exit Sub
        If ReplaceTextBox.Text = "" Then Exit Sub
        Dim wkselindex As Integer = B2_XMLUTL.frmMain.TabControl.SelectedIndex

        Dim wkStartRow As Integer = 0                 '開始データグリッドビュー行
        Dim wkStartCol As Integer = 0                 '開始データグリッドビュー列

        Try
            ' Setting TopMost to True and then False brings a form to the front without leaving it
            ' pinned above other windows. The same pair is used for the progress and main forms
            ' throughout.
            Me.TopMost = True
            Me.TopMost = False

            ' The progress form is owned by this form so it stays above it. Its bar is opened with
            ' 10 steps, one for each F_ViewProgBar call below, and each call is followed by a
            ' cancel check.
            g_frmProgress = New frmProgress
            g_frmProgress.StartPosition = FormStartPosition.CenterScreen
            AddOwnedForm(g_frmProgress)
            g_frmProgress.Height = 150
            g_frmProgress.LabelText = "置換文字列設定中"
            g_frmProgress.Show()
            g_frmProgress.TopMost = True
            g_frmProgress.TopMost = False

            Me.TopMost = True
            Me.TopMost = False

            g_frmProgress.F_PROGRESSopen("置換文字列設定中", 10)
            g_frmProgress.Refresh()
            ' DoEvents lets the progress form paint before the long work starts.
            Application.DoEvents()

            ' The top visible row is saved before the grids lose their scroll bars, so the Finally
            ' can scroll back to it.
            If wkselindex = 1 Then
                CrntTopRow = B2_XMLUTL.frmMain.DanDGV.FirstDisplayedScrollingRowIndex
            ElseIf wkselindex = 2 Then
                CrntTopRow = B2_XMLUTL.frmMain.JiDGV.FirstDisplayedScrollingRowIndex
            End If
            ' Both forms are disabled and the grid scroll bars hidden during the update; the
            ' Finally turns them back on.
            Me.Enabled = False
            B2_XMLUTL.frmMain.Enabled = False
            B2_XMLUTL.frmMain.DanDGV.ScrollBars = ScrollBars.None
            B2_XMLUTL.frmMain.JiDGV.ScrollBars = ScrollBars.None

            g_frmProgress.F_ViewProgBar("") '1
            ' wkDTbl is the data table behind the active tab, looked up by name through
            ' g_DataTableName.
            wkDTbl = g_XMLBaseDataSet.Tables(g_DataTableName(wkselindex))

            g_frmProgress.F_ViewProgBar("") '2
            ' g_gblnCancelFlag is checked after every progress step; leaving through Exit Sub
            ' still runs the cleanup.
            If g_gblnCancelFlag = True Then Exit Sub

            '目次データ選択済み行１行分読込
            B2_XMLUTL.frmMain.F_GetSelectDataGridRow(wkselindex, wkStartRow, wkStartCol)
            g_frmProgress.F_ViewProgBar("") '3
            If g_gblnCancelFlag = True Then Exit Sub

            Dim DanJiNo As Integer = 0
            Dim XMLNo As Integer = 0
            Dim wkKeisyou As String = ""
            Dim wkLeftText As String = ""
            Dim wkRightText As String = ""
            Dim wkReplaceText As String = ""
            Dim blnTreeSyutoku As Boolean = False        '階層の利用開始から利用終了の問題データ存在有無true=ｱﾘ
            Dim blnKaisouFg As Boolean = False           '同一階層データ存在有無true=ｱﾘ
            Dim blnTopBlockCtlF As Boolean = False       '先頭行がブロック制御記号かの指摘true=ｱﾘ
            Dim blnBlockFg As Boolean = False            '選択されたデータに跨がるブロック有無true=ｱﾘ
            Dim blnBumonKbn As Boolean = False           '先頭行が物件分類情報名の指摘true=ｱﾘ

            Dim wkTaishoColNo As Integer    '対象列番号
            Dim wkTocColNo As Integer       '目次先頭データの列番号

            If wkselindex = 1 Then
                ' On the section tab an empty section count ends the run. Column 5 is the section
                ' name column, checked here and tested again below.
                If g_DanMax = 0 Then Exit Sub
                wkTaishoColNo = 5 '段名
                wkTocColNo = 5

                'Z座標、データ取得処理（段名、段インデントのデータ取得）
                F_RS_ZahyoGetDan(wkStartCol, wkStartRow, DanJiNo, XMLNo, wkLeftText, wkRightText, wkReplaceText,
                                wkKeisyou, blnTreeSyutoku, blnKaisouFg, blnBlockFg, blnBumonKbn, blnTopBlockCtlF)
                g_frmProgress.F_ViewProgBar("") '4
                If g_gblnCancelFlag = True Then Exit Sub

                ' Each refusal hides the progress form and brings the main form forward first, so
                ' the message box is not left behind it.
                If blnTreeSyutoku = True Then
                    g_frmProgress.Visible = False
                    B2_XMLUTL.frmMain.TopMost = True
                    B2_XMLUTL.frmMain.TopMost = False
                    MessageBox.Show("ツリーが閉じている行が含まれている場合は、設定できません。",
                                    g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                ElseIf blnKaisouFg = True Then
                    g_frmProgress.Visible = False
                    B2_XMLUTL.frmMain.TopMost = True
                    B2_XMLUTL.frmMain.TopMost = False
                    MessageBox.Show("ブロック指定は、全て同じ階層でないと設定できません。",
                                    g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If

                ' This read serves only the next test: a row flagged through blnBumonKbn that has
                ' no section name yet is refused.
                wkDr = wkDTbl.Rows(wkStartRow)
                SetTxtData = wkDr(F_GetSelectColName(wkselindex, wkTaishoColNo)).ToString()
                g_frmProgress.F_ViewProgBar("") '5
                If g_gblnCancelFlag = True Then Exit Sub

                If blnBumonKbn = True And SetTxtData = "" Then
                    g_frmProgress.Visible = False
                    B2_XMLUTL.frmMain.TopMost = True
                    B2_XMLUTL.frmMain.TopMost = False
                    MessageBox.Show("階層の利用開始、利用終了が設定されているブロックは" & vbCrLf &
                                        "設定できません。",
                                        g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
            ElseIf wkselindex = 2 Then
                If UBound(g_JINo) = 0 Then Exit Sub
                ' The character tab uses column 4 as its target column.
                wkTaishoColNo = 4 '欄
                wkTocColNo = 4

                'Z座標、データ取得処理（字・欄のデータ取得）
                F_RS_ZahyoGetJI(wkStartCol, wkStartRow, DanJiNo, XMLNo, wkLeftText, wkRightText, wkReplaceText,
                                wkKeisyou, blnTopBlockCtlF)
                g_frmProgress.F_ViewProgBar("") '4
                If g_gblnCancelFlag = True Then Exit Sub

                g_frmProgress.F_ViewProgBar("") '5
                If g_gblnCancelFlag = True Then Exit Sub

                If blnKaisouFg = True Then
                    g_frmProgress.Visible = False
                    B2_XMLUTL.frmMain.TopMost = True
                    B2_XMLUTL.frmMain.TopMost = False
                    MessageBox.Show("ブロック指定は、全て同じ階層でないと設定できません。",
                                    g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
            End If

            ' The selection is read again into separate variables; after a successful update they
            ' become the cell to reselect.
            Dim wkStartRow2 As Integer = 0                 '開始データグリッドビュー行
            Dim wkStartCol2 As Integer = 0                 '開始データグリッドビュー列

            '目次データ選択済み行１行分読込
            B2_XMLUTL.frmMain.F_GetSelectDataGridRow(wkselindex, wkStartRow2, wkStartCol2)
            wkDr = wkDTbl.Rows(wkStartRow)
            SetTxtData = wkDr(F_GetSelectColName(wkselindex, wkTaishoColNo)).ToString()
            g_frmProgress.F_ViewProgBar("") '6
            If g_gblnCancelFlag = True Then Exit Sub

            ' A row that already holds a value is an overwrite. Column 6 - wkselindex is 5 on tab
            ' 1 and 4 on tab 2, and a "↑" there marks a row inside a block, which is refused.
            If SetTxtData <> "" Then
                SetTxtData = wkDr(F_GetSelectColName(wkselindex, 6 - wkselindex)).ToString()
                If SetTxtData = "↑" Then
                    g_frmProgress.Visible = False
                    B2_XMLUTL.frmMain.TopMost = True
                    B2_XMLUTL.frmMain.TopMost = False
                    MessageBox.Show("ブロック指定の途中の行は設定できません。",
                                            g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
                ' ReturnValue stays None when the row is empty and becomes Yes when the overwrite
                ' is confirmed. That value is passed to F_DanSettei or F_JISettei. Answering No
                ' ends the run with the data untouched, and Yes shows the progress form again.
                ReturnValue = DialogResult.None
                If wkStartRow2 <> wkStartCol2 Then
                    g_frmProgress.Visible = False
                    B2_XMLUTL.frmMain.TopMost = True
                    B2_XMLUTL.frmMain.TopMost = False
                    ReturnValue = MessageBox.Show("先頭行の設定済みのタグを上書きしますか？",
                                    g_AppliTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation)
                Else
                    g_frmProgress.Visible = False
                    B2_XMLUTL.frmMain.TopMost = True
                    B2_XMLUTL.frmMain.TopMost = False
                    ReturnValue = MessageBox.Show("設定済みのタグを上書きしますか？",
                                        g_AppliTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation)
                End If

                If ReturnValue = Windows.Forms.DialogResult.No Then Exit Sub
                g_frmProgress.Visible = True
            End If

            g_frmProgress.F_ViewProgBar("") '7
            If g_gblnCancelFlag = True Then Exit Sub

            ' Any text that contains the g_TAISYOGAI marker is reduced to the marker alone before
            ' it is stored; the search is a case-sensitive binary comparison.
            If InStr(1, ReplaceTextBox.Text, g_TAISYOGAI, CompareMethod.Binary) > 0 Then
                ReplaceTextBox.Text = g_TAISYOGAI
            End If
            g_frmProgress.F_ViewProgBar("") '8
            If g_gblnCancelFlag = True Then Exit Sub

            If wkselindex = 1 Then
                ' After the data change the grid is redrawn from DanJiNo, and the box is cleared
                ' so the next selection starts empty.
                Call F_DanSettei(ReturnValue, XMLNo, DanJiNo, ReplaceTextBox.Text)
                g_frmProgress.F_ViewProgBar("") '9
                If g_gblnCancelFlag = True Then Exit Sub
                B2_XMLUTL.frmMain.F_ViewGridDanJi(1, DanJiNo, 5, 1, True, -1) '段
            ElseIf wkselindex = 2 Then
                Call F_JISettei(ReturnValue, XMLNo, DanJiNo, ReplaceTextBox.Text)
                g_frmProgress.F_ViewProgBar("") '9
                If g_gblnCancelFlag = True Then Exit Sub
                B2_XMLUTL.frmMain.F_ViewGridDanJi(2, DanJiNo, 5, 1, True, -1) '字
            End If
            ReplaceTextBox.Text = ""  'クリア
            g_frmProgress.F_ViewProgBar("") '10
            If g_gblnCancelFlag = True Then Exit Sub
            ' Only a run that reaches this point moves the reselection target to the second read.
            ' Earlier exits reselect the first read, or cell 0,0 if no read was made.
            wkStartRow = wkStartRow2
            wkStartCol = wkStartCol2
        Catch ex As Exception
            ' The progress form is hidden before the failure message so the message is not
            ' covered.
            g_frmProgress.Visible = False
            MessageBox.Show("設定に失敗しました。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            ' Exit Sub inside Try still runs this Finally, so every early return, cancel or
            ' reported exception restores the bar, the enabled state, the scrollbars and the
            ' scroll position.
            g_frmProgress.ProgBar.Value = g_frmProgress.ProgBar.Maximum
            g_frmProgress.Refresh()
            Application.DoEvents()
            Me.Enabled = True
            B2_XMLUTL.frmMain.Enabled = True
            ' The cancel flag is reset so the next run starts uncancelled.
            If g_gblnCancelFlag = True Then
                g_gblnCancelFlag = False
            End If
            RemoveOwnedForm(g_frmProgress)
            g_frmProgress.Close()

            Me.TopMost = True
            Me.TopMost = False
            B2_XMLUTL.frmMain.TopMost = True
            B2_XMLUTL.frmMain.TopMost = False

            '再選択
            B2_XMLUTL.frmMain.F_SelectDataGridViewCell(wkselindex, wkStartRow, wkStartCol, 6 - wkselindex, 6 - wkselindex)

            ' Both grids get vertical scroll bars back, whichever tab was active, before the saved
            ' top row is restored.
            B2_XMLUTL.frmMain.DanDGV.ScrollBars = ScrollBars.Vertical
            B2_XMLUTL.frmMain.JiDGV.ScrollBars = ScrollBars.Vertical
            If wkselindex = 1 Then
                B2_XMLUTL.frmMain.DanDGV.FirstDisplayedScrollingRowIndex = CrntTopRow
            ElseIf wkselindex = 2 Then
                B2_XMLUTL.frmMain.JiDGV.FirstDisplayedScrollingRowIndex = CrntTopRow
            End If

            ' The main form gets focus first and this form last, so focus ends on this form.
            B2_XMLUTL.frmMain.Focus()
            Me.Focus()
        End Try

    End Sub

    '解除ボタン押下処理
    Private Sub ReleaseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ReleaseButton.Click
        ' Clears replacement settings from the selected run of rows and redraws the grid.
        Dim Selindex As Integer                 '選択データグリッドビュータブ番号
        Dim wkStartRow As Integer = 0           '選択データグリッドビュー行
        Dim wkStartCol As Integer = 0           '選択データグリッドビュー列
        Dim wkStartRow2 As Integer = 0          '解除用領域の開始データグリッドビュー行
        Dim wkStartCol2 As Integer = 0          '解除用領域の開始データグリッドビュー列
        Dim k As Integer                        'カウンター
        Dim CrntTopRow As Integer               '先頭表示行
        Dim wkDr As DataRow                     '行データ取得作業用DataRowオブジェクト
        Dim wkTable As DataTable                '目次データテーブルオブジェクト
        Dim SameDanSameKeisyouData As String    'データテーブルＹ座標番号（同一段、同一MACROの選択された最初の行番号とその次の行番号を連続で記録）
        Dim wkKeisyou As String = ""
        Dim wkLeftText As String = ""
        Dim wkRightText As String = ""
        Dim wkReplaceText As String = ""
        Dim wkSerchRangeCol As Integer          '検索する項目番号
        Dim wkTreeFg As Boolean                 '取得データ存在有無（Trueの時、処理終了）
        Dim ErrorTreeFg As Boolean              '階層の利用開始から利用終了の問題データ存在有無true=ｱﾘ
        Dim ErrorKaisouFg As Boolean            '同一階層データ存在有無true=ｱﾘ
        Dim ErrorTopBlockFg As Boolean          '先頭行がブロック制御記号かの指摘true=ｱﾘ
        Dim ErrorHaniFg As Boolean              '選択されたデータに跨がるブロック有無true=ｱﾘ
        Dim wkDataGridViewData(0, 0) As String  '同一段、同一MACROのデータグリッド設定行を全て設定するための行番号を連続で記録する
        Dim wkDanJiNo As Integer                '選択行の段（字）番号
        Dim wkDanJiNo2 As Integer               '選択行の段（字）番号

        ' As in SetUpButton_Click, this exit comes before the Try so the Finally never runs
        ' without a progress form. Selindex is read outside the Try because the Finally needs it.
        If g_XMLFileName = "" Then Exit Sub
        Selindex = B2_XMLUTL.frmMain.TabControl.SelectedIndex
        Try
            If Selindex = 1 Then
                CrntTopRow = B2_XMLUTL.frmMain.DanDGV.FirstDisplayedScrollingRowIndex
            ElseIf Selindex = 2 Then
                CrntTopRow = B2_XMLUTL.frmMain.JiDGV.FirstDisplayedScrollingRowIndex
            End If
            Me.TopMost = True
            Me.TopMost = False

            g_frmProgress = New frmProgress
            g_frmProgress.StartPosition = FormStartPosition.CenterScreen
            AddOwnedForm(g_frmProgress)
            g_frmProgress.Height = 150
            g_frmProgress.LabelText = "置換文字列解除中"
            g_frmProgress.Show()
            g_frmProgress.TopMost = True
            g_frmProgress.TopMost = False

            g_frmProgress.F_PROGRESSopen("置換文字列解除中", 10)
            g_frmProgress.Refresh()
            Application.DoEvents()
            Me.Enabled = False
            B2_XMLUTL.frmMain.Enabled = False
            B2_XMLUTL.frmMain.DanDGV.ScrollBars = ScrollBars.None
            B2_XMLUTL.frmMain.JiDGV.ScrollBars = ScrollBars.None

            g_frmProgress.F_ViewProgBar("") '1
            wkTable = g_XMLBaseDataSet.Tables(g_DataTableName(Selindex))
            g_frmProgress.F_ViewProgBar("") '2
            If g_gblnCancelFlag = True Then Exit Sub

            '目次データ選択済み行１行分読込
            B2_XMLUTL.frmMain.F_GetSelectDataGridRowCol(Selindex, wkStartRow, wkStartCol, wkStartRow2, wkStartCol2)
            g_frmProgress.F_ViewProgBar("") '3
            If g_gblnCancelFlag = True Then Exit Sub

            If Selindex = 1 Then
                If UBound(g_DanNo) = 0 Then Exit Sub        '連続未選択はエラー
                'Z座標、データ取得処理（段名、段インデントのデータ取得）
                Call F_RS_ZahyoGetDan(wkStartCol, wkStartRow, wkDanJiNo, wkDanJiNo2, wkKeisyou, wkLeftText,
                                      wkRightText, wkReplaceText, wkTreeFg,
                                      ErrorTreeFg, ErrorKaisouFg, ErrorHaniFg, ErrorTopBlockFg)
                g_frmProgress.F_ViewProgBar("") '4
                If g_gblnCancelFlag = True Then Exit Sub

                ' The section tab has three refusals: collapsed tree rows, multiple settings in
                ' one selection, and blocks containing the hierarchy start ▼ or end ▲ marks.
                If wkTreeFg = True Then
                    g_frmProgress.Visible = False
                    B2_XMLUTL.frmMain.TopMost = True
                    B2_XMLUTL.frmMain.TopMost = False
                    MessageBox.Show("ツリーが閉じている行が含まれている場合は、解除できません。",
                                    g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                ElseIf ErrorKaisouFg = True Then
                    g_frmProgress.Visible = False
                    B2_XMLUTL.frmMain.TopMost = True
                    B2_XMLUTL.frmMain.TopMost = False
                    MessageBox.Show("複数の設定を解除することはできません。",
                                    g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                ElseIf ErrorHaniFg = True Then
                    g_frmProgress.Visible = False
                    B2_XMLUTL.frmMain.TopMost = True
                    B2_XMLUTL.frmMain.TopMost = False
                    MessageBox.Show("階層の利用開始""▼""及び、利用終了""▲""が含まれているブロックは" & vbCrLf &
                                                "解除できません。",
                                    g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If

            ElseIf Selindex = 2 Then
                If UBound(g_JINo) = 0 Then Exit Sub
                'Z座標、データ取得処理（字・欄のデータ取得）
                Call F_RS_ZahyoGetJI(wkStartCol, wkStartRow, wkDanJiNo, wkDanJiNo2, wkKeisyou, wkLeftText,
                                     wkRightText, wkReplaceText, ErrorTopBlockFg)
                g_frmProgress.F_ViewProgBar("") '4
                If g_gblnCancelFlag = True Then Exit Sub

                ' On the character tab only ErrorTopBlockFg is checked.
                If ErrorTopBlockFg = True Then
                    g_frmProgress.Visible = False
                    B2_XMLUTL.frmMain.TopMost = True
                    B2_XMLUTL.frmMain.TopMost = False
                    MessageBox.Show("複数の設定を解除することはできません。",
                                    g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
            End If
            '先頭・末尾Ｙ座標取得
            g_frmProgress.F_ViewProgBar("") '5
            If g_gblnCancelFlag = True Then Exit Sub

            If Selindex = 1 Then
                ' On the section tab, wkDanJiNo and wkDanJiNo2 are data table row indexes. Their
                ' DanJiNo column values give the range passed to F_SelectMiddleData.
                wkDr = wkTable.Rows(wkDanJiNo)
                wkSerchRangeCol = wkDr("DanJiNo")
                wkDr = wkTable.Rows(wkDanJiNo2)
                SameDanSameKeisyouData = F_SelectMiddleData(1, wkSerchRangeCol, wkDr("DanJiNo"))     '階層データで連続の先頭行番号と末尾行番号からＹ座標番号設定
                g_frmProgress.F_ViewProgBar("") '6
                If g_gblnCancelFlag = True Then Exit Sub

                ' Each table row from wkDanJiNo to wkDanJiNo2, inclusive, is reset through its
                ' XMLNo: block mark "－", empty replacement text and cell colour "0". If wkDanJiNo2
                ' is smaller than wkDanJiNo, the loop does not run.
                For k = wkDanJiNo To wkDanJiNo2
                    wkDr = wkTable.Rows(k)
                    Dim selrow As Integer = wkDr("XMLNo")
                    g_XMLData(selrow).F8_Block = "－"
                    g_XMLData(selrow).F9_ReplaceText = ""
                    g_XMLData(selrow).F16_CellColor = "0"
                Next
                g_frmProgress.F_ViewProgBar("") '7
                If g_gblnCancelFlag = True Then Exit Sub
                ' After the reset the grid selection is restored, rows of the same section are
                ' gathered into wkDataGridViewData, F_Anaume runs and the grid is redrawn, with a
                ' cancel check after each step.
                B2_XMLUTL.frmMain.F_SaiSentakuDataGridView(1, wkDanJiNo, wkDanJiNo2, 5, 5)     '段選択
                Call F_SameDanSerch(SameDanSameKeisyouData, 0, wkDataGridViewData)   '同一段の対象データのY座標（左記の最初の行と最後の行を記録）を取り出し、データグリッドビューの行数を記録する。
                g_frmProgress.F_ViewProgBar("") '8
                If g_gblnCancelFlag = True Then Exit Sub
                Call F_Anaume(Selindex)           '列段名、同一行段インデント設定処理
                g_frmProgress.F_ViewProgBar("") '9
                If g_gblnCancelFlag = True Then Exit Sub
                B2_XMLUTL.frmMain.F_ViewGridDanJi(1, wkDanJiNo, 5, 1, True, -1) '段

            ElseIf Selindex = 2 Then
                ' On the character tab the two numbers index g_JINo, which maps each one to its
                ' g_XMLData record; they are passed to F_SelectMiddleData unchanged.
                SameDanSameKeisyouData = F_SelectMiddleData(2, wkDanJiNo, wkDanJiNo2)     'マクロデータで連続の先頭行番号と末尾行番号からＹ座標番号設定
                g_frmProgress.F_ViewProgBar("") '6
                If g_gblnCancelFlag = True Then Exit Sub
                For k = wkDanJiNo To wkDanJiNo2
                    Dim selrow As Integer = g_JINo(k)
                    g_XMLData(selrow).F8_Block = "－"
                    g_XMLData(selrow).F9_ReplaceText = ""
                    g_XMLData(selrow).F16_CellColor = "0"
                Next
                g_frmProgress.F_ViewProgBar("") '7
                If g_gblnCancelFlag = True Then Exit Sub

                ' The character tab reselects column 4 and gathers rows with F_SameJISerch instead
                ' of F_SameDanSerch.
                B2_XMLUTL.frmMain.F_SaiSentakuDataGridView(2, wkDanJiNo, wkDanJiNo2, 4, 4)     '欄選択
                Call F_SameJISerch(SameDanSameKeisyouData, 0, wkDataGridViewData)   '同一段の対象データのY座標（左記の最初の行と最後の行を記録）を取り出し、データグリッドビューの行数を記録する。
                g_frmProgress.F_ViewProgBar("") '8
                If g_gblnCancelFlag = True Then Exit Sub
                Call F_Anaume(Selindex)           '列段名、同一行マクロ名設定処理
                g_frmProgress.F_ViewProgBar("") '9
                If g_gblnCancelFlag = True Then Exit Sub
                B2_XMLUTL.frmMain.F_ViewGridDanJi(2, wkDanJiNo, 4, 1, True, -1) '字・欄

            End If
            g_frmProgress.F_ViewProgBar("") '10
            If g_gblnCancelFlag = True Then Exit Sub
            Dim wkCRow As Integer = 0
            Dim wkCcol As Integer = 0
            ' The selection after the redraw becomes the reselection target. Earlier exits or
            ' exceptions reselect the coordinates read before the update.
            B2_XMLUTL.frmMain.F_GetSelectDataGridRow(Selindex, wkCRow, wkCcol)
            wkStartRow = wkCRow      '解除用領域の開始データグリッドビュー行再設定

            wkStartCol = wkCcol  '解除用領域の開始データグリッドビュー列再設定
        Catch ex As Exception

        Finally
            ' Matches the cleanup in SetUpButton_Click, so the forms and grids return to a usable
            ' state after any exit. Column 6 - Selindex, which is 5 or 4, is reselected, and
            ' Selindex decides which grid's scroll position is restored.
            g_frmProgress.ProgBar.Value = g_frmProgress.ProgBar.Maximum
            g_frmProgress.Refresh()
            Application.DoEvents()
            Me.Enabled = True
            B2_XMLUTL.frmMain.Enabled = True
            If g_gblnCancelFlag = True Then
                g_gblnCancelFlag = False
            End If

            RemoveOwnedForm(g_frmProgress)
            g_frmProgress.Close()
            '再選択
            B2_XMLUTL.frmMain.F_SelectDataGridViewCell(Selindex, wkStartRow, wkStartCol, 6 - Selindex, 6 - Selindex)
            B2_XMLUTL.frmMain.DanDGV.ScrollBars = ScrollBars.Vertical
            B2_XMLUTL.frmMain.JiDGV.ScrollBars = ScrollBars.Vertical

            If Selindex = 1 Then
                B2_XMLUTL.frmMain.DanDGV.FirstDisplayedScrollingRowIndex = CrntTopRow
            ElseIf Selindex = 2 Then
                B2_XMLUTL.frmMain.JiDGV.FirstDisplayedScrollingRowIndex = CrntTopRow
            End If
            Me.TopMost = True
            Me.TopMost = False
            B2_XMLUTL.frmMain.TopMost = True
            B2_XMLUTL.frmMain.TopMost = False

            B2_XMLUTL.frmMain.Focus()
            Me.Focus()
        End Try
    End Sub

    'ダブルクリック処理
    Private Sub LeftListBox_DoubleClick(ByVal sender As System.Object,
                                    ByVal e As System.EventArgs) _
                                    Handles LeftListBox.DoubleClick
        ' Double-clicking an item inserts it just as the down button does; with no item selected,
        ' nothing happens.
        Call LeftDownButton_Click(sender, e)
    End Sub

    'ダブルクリック処理
    Private Sub RightListBox_DoubleClick(ByVal sender As System.Object,
                                        ByVal e As System.EventArgs) _
                                        Handles RightListBox.DoubleClick
        ' Same as the left list, using RightDownButton_Click.
        Call RightDownButton_Click(sender, e)
    End Sub

End Class
