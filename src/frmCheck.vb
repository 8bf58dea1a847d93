' A check dialog that runs the F_CheckBunpo check over either the 段 or the 字 settings table,
' starting from the top or from the row selected in the main form. On a hit it selects the
' matching rows in the owner's grid and shows any message that came back. If nothing is found from
' the current row, it offers one rerun from the top. While the dialog is open, the replace dialog
' is disabled. On close, that dialog is re-enabled, or a new one is opened when the main tab is 1
' or 2.
Option Strict On

Public Class frmCheck
    ''' <summary>
    ''' Values 0 or 1 preselect the 段 radio and 2 preselects the 字 radio; any other value leaves the
    ''' radios as designed.
    ''' </summary>
    Public ActiveTab As Integer     '段・字　0=begin
    ''' <summary>
    ''' Holds a DanJiNo value taken from the data table, not a grid index; it is reset to 0 when the
    ''' check is rerun from the top.
    ''' </summary>
    Public SelectRow As Integer     '選択Row

    '取消ボタン
    Private Sub CanButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CanButton.Click
        '終了
        Close()
    End Sub

    '読み込み時
    Private Sub frmCheck_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '置換フォームを無効にする
        If g_ReplaceFormFlG = True Then
            ' The replace dialog stays disabled for the life of this form; FormClosing enables it
            ' again.
            g_frmRep.Enabled = False
        End If
        '初期設定
        F_CheckDefaultSet()
    End Sub

    'フォームクロース時
    Private Sub frmCheck_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Try
            ' Exceptions here are swallowed, and the main form is refocused in every case.
            Owner.Enabled = True
            If g_ReplaceFormFlG = True Then
                g_frmRep.Enabled = True
            Else
                If frmMain.TabControl.SelectedIndex = 1 Or frmMain.TabControl.SelectedIndex = 2 Then
                    g_frmRep = New frmReplace
                    g_frmRep.Show()
                End If
            End If
        Catch ex As Exception
        Finally
            frmMain.Focus()
        End Try
    End Sub

    '初期設定
    Function F_CheckDefaultSet() As Boolean
        ' The radio defaults follow ActiveTab; the start position always resets to the top and
        ' auto-close always resets to off.
        Try
            '初期設定
            If ActiveTab = 0 Or ActiveTab = 1 Then
                CheckDanRadio.Checked = True
                CheckJIRadio.Checked = False
            ElseIf ActiveTab = 2 Then
                CheckDanRadio.Checked = False
                CheckJIRadio.Checked = True
            End If
            CheckSentoRadio.Checked = True
            CheckedClose.Checked = False
        Catch ex As Exception
        End Try
    End Function

    '実行ボタン
    Private Sub CheckDoButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckDoButton.Click
        Dim FindRow As Integer = 0      '検索行
        Dim FindEndRow As Integer = 0   '検索終了行
        Dim FindCol As Integer = 0      '検索列
        Dim SelTab As Integer
        Dim SelectTitle() As String
        Dim ErrMessage As String = ""
        Dim SelTopRow As Integer = 0    '選択先頭行
        Dim SelRow As Integer = 0       '選択行
        Dim ZeroFlg As Boolean = False  'エクセル注意フラグ
        Dim Msg As DialogResult
        Dim ReCheckFlg As Boolean = False
        Dim RowEndFlg As Boolean = False    '選択行終了

        ' Steps run in order: pick the table, prepare 段 data, switch the main tab, check for empty
        ' data, find the start row, then run the check loop.
        Try
            '対象位置添字
            ReDim SelectTitle(2)

            '選択位置を退避
            If CheckDanRadio.Checked Then
                SelTab = 1
                SelectTitle(1) = "段"
            Else
                SelTab = 2
                SelectTitle(2) = "字"
            End If

            '段データ作成
            If SelTab = 1 Then
                Call F_MakeXMLDanJiData()
            End If

            '取り直しの為
            frmMain.TabControl.SelectedIndex = SelTab
            '置換ダイアログは閉じる
            If g_ReplaceFormFlG = True Then
                g_frmRep.Enabled = False
            End If
            '自mainform off
            frmMain.Enabled = False
            'データがあるか
            If SelTab = 1 And g_DanMax = 0 Then
                MessageBox.Show("「置換設定(段)」にはデータがありません。", g_AppliTitle, _
                    MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            ElseIf SelTab = 2 And g_JiMax = 0 Then
                MessageBox.Show("「置換設定(字)」にはデータがありません。", g_AppliTitle, _
                    MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            '開始行
            If CheckSentoRadio.Checked Then
                'ラジオ先頭
                RowEndFlg = True
            Else
                'ラジオ現在
                RowEndFlg = False
                '選択行を取得
                frmMain.F_GetSelectDataGridRow(SelTab, SelTopRow, SelRow)
                ' SelRow indexes the rows of the data table named for SelTab, and the DanJiNo
                ' column of that row becomes the start point.
                SelectRow = CInt(g_XMLBaseDataSet.Tables(g_DataTableName(SelTab)).Rows(SelRow).Item("DanJiNo"))
            End If
            '段を再表示(全行を開く)
            If SelTab = 1 Then
                Call frmMain.F_ViewGridDanJi(1, 0, 0, 0, False, -1)
            End If

            Do
                ' A False result is treated as a hit, with FindRow to FindEndRow, FindCol,
                ' ErrMessage and ZeroFlg filled in by the call; True means no hit in the range
                ' searched.
                If F_CheckBunpo(g_CheckFile, SelTab, RowEndFlg, SelectRow, ErrMessage, _
                                FindRow, FindEndRow, FindCol, ZeroFlg) = False Then

                    '置換ダイアログは閉じる
                    If g_ReplaceFormFlG = True Then
                        g_frmRep.Enabled = False
                    End If

                    '選択行の表示
                    If SelTab = 1 Then
                        CType(Owner, frmMain).DanDGV.CurrentCell = CType(Owner, frmMain).DanDGV.Item(0, FindRow)
                        ' FindEndRow is the last row of the hit, so FindRow=3 and FindEndRow=5
                        ' selects rows 3 to 5. All six columns are selected in the paragraph grid.
                        For RowCount = FindRow To FindEndRow
                            For ColCount = 0 To 5
                                CType(Owner, frmMain).DanDGV.Item(ColCount, RowCount).Selected = True
                            Next
                        Next
                    Else
                        ' The 字 grid selects only columns 0 to 4.
                        CType(Owner, frmMain).JiDGV.CurrentCell = CType(Owner, frmMain).JiDGV.Item(0, FindRow)
                        For RowCount = FindRow To FindEndRow
                            For ColCount = 0 To 4
                                CType(Owner, frmMain).JiDGV.Item(ColCount, RowCount).Selected = True
                            Next
                        Next
                    End If

                    frmMain.Enabled = False '自mainform off
                    Call Activate() '自form
                    '注意ファイル表示
                    If ZeroFlg = True Then
                        ' When ZeroFlg is set, an empty message ends quietly; otherwise answering
                        ' Yes opens g_CheckFile in the text editor.
                        If ErrMessage = "" Then
                            Exit Try
                        End If
                        Msg = MessageBox.Show(ErrMessage, g_AppliTitle, _
                                           MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation)
                        If Msg = Windows.Forms.DialogResult.Yes Then
                            Call F_OpenTextEditor(g_CheckFile)
                        End If
                        Exit Try
                    End If
                    '注意文字
                    If ErrMessage <> "" Then
                        MessageBox.Show(ErrMessage, g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End If
                    ' Exit Try skips the final not-found message, but the auto-close check after
                    ' End Try still runs.
                    Exit Try
                End If

                '指定箇所が見つかった？
                If RowEndFlg = False And SelectRow > 0 And ReCheckFlg = False Then
                    Msg = MessageBox.Show("「置換設定(" & SelectTitle(SelTab) & ")」にチェック箇所はありませんでした。" & vbCrLf & _
                                          "もう一度、先頭行からチェックしますか？", g_AppliTitle, _
                        MessageBoxButtons.YesNo, MessageBoxIcon.Information)
                    If Msg = Windows.Forms.DialogResult.Yes Then
                        RowEndFlg = True
                        SelectRow = 0
                        ReCheckFlg = True
                        '行末まで検索
                    Else
                        Exit Try
                    End If
                Else
                    ' Reached after a miss when the check started from the top or was already
                    ' rerun, which leads to the not-found message.
                    Exit Do
                End If
            Loop

            '見つからなかった場合
            MessageBox.Show("「置換設定(" & SelectTitle(SelTab) & ")」にチェック箇所はありませんでした。", g_AppliTitle, _
                    MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As Exception
            MessageBox.Show("チェックの処理に失敗しました。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            frmMain.Enabled = False
        End Try

        '自動終了
        If CheckedClose.Checked Then
            Me.Close()
        End If
    End Sub

End Class
