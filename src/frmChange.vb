' Dialog form that collects an input document, a conversion table, an optional filter and a save
' path, then runs the conversion through F_B2xmlExecuteActivePerl. ChangeComboBox index 0 selects
' the XML-to-text direction and index 1 the reverse direction. Each direction has its own text
' boxes and filter check box in the same place on the form, and
' ChangeComboBox_SelectedIndexChanged shows one set and hides the other. The browse, clear and run
' handlers all branch on that index to read or write the visible set. Field values for both
' directions are loaded from and saved to My.Settings, and the chosen direction is carried between
' openings in g_ChangeHenkan.
Imports System.Windows.Forms.Application

''' <summary>
''' Most handlers wrap their work in a Catch that does nothing, so an exception inside them ends the
''' handler with no message and no further change.
''' </summary>
Public Class frmChange

#Region "初期処理"
    'イベント プロシージャ
    '-------------------------------------------------------------------------------
    '機能：フィルター使用チェック変更時の処理
    '引数：sender - コントロール自体を示すオブジェクト
    '　　　e - イベントを格納しているオブジェクト
    '戻値：なし
    '-------------------------------------------------------------------------------
    Private Sub FilterCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles FilterCheckBox.CheckedChanged
        Try
            ' Acts only while the forward direction is active. FilterAbstButton is shared by both
            ' directions, so it must follow only the check box that is visible.
            If ChangeComboBox.SelectedIndex = 0 Then
                If FilterCheckBox.Checked = True Then
                    FilterFileText.Enabled = True
                    FilterAbstButton.Enabled = True
                Else
                    FilterFileText.Enabled = False
                    FilterAbstButton.Enabled = False
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
    '-------------------------------------------------------------------------------
    '機能：フィルター使用チェック変更時の処理（逆変換）
    '引数：sender - コントロール自体を示すオブジェクト
    '　　　e - イベントを格納しているオブジェクト
    '戻値：なし
    '-------------------------------------------------------------------------------
    Private Sub FilterCheckBox2_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles FilterCheckBox2.CheckedChanged
        Try
            ' Mirrors the forward handler for the reverse direction. The index test keeps a change
            ' to the hidden box from toggling the shared FilterAbstButton.
            If ChangeComboBox.SelectedIndex = 1 Then
                If FilterCheckBox2.Checked = True Then
                    FilterFileText2.Enabled = True
                    FilterAbstButton.Enabled = True
                Else
                    FilterFileText2.Enabled = False
                    FilterAbstButton.Enabled = False
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    '-------------------------------------------------------------------------------
    '機能：変換元の変更による画面の再描画がされた時の処理
    '引数：sender - コントロール自体を示すオブジェクト
    '　　　e - イベントを格納しているオブジェクト
    '戻値：なし
    '-------------------------------------------------------------------------------
    Private Sub ChangeComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChangeComboBox.SelectedIndexChanged
        Try
            ' Index 1 shows the reverse-only controls, including RSaveComboBox, which
            ' ChangeDoButton_Click later reads to choose MozirestuNo.
            If ChangeComboBox.SelectedIndex = 1 Then
                xmlFileText.Visible = False
                xmlFileText2.Visible = True
                TableFileText.Visible = False
                TableFileText2.Visible = True
                FilterCheckBox.Visible = False
                FilterCheckBox2.Visible = True
                FilterFileText.Visible = False
                FilterFileText2.Visible = True
                SaveFileText.Visible = False
                SaveFileText2.Visible = True
                RSaveLabel.Visible = True
                RSaveComboBox.Visible = True

                xmlLabel.Text = "MC-B2テキスト文書(*.txt)"
                SaveLabel.Text = "保存ファイル名(*.xml/*.xmin)"
                ChangeDoButton.Text = "逆変換実行"
                ' Re-runs the visible check box's handler so that the shared FilterAbstButton's
                ' enabled state matches the newly shown direction rather than the one just hidden.
                FilterCheckBox2_CheckedChanged(sender, e)
            Else
                ' Any index other than 1, including -1 before a selection exists, lays out the
                ' forward direction.
                xmlFileText.Visible = True
                xmlFileText2.Visible = False
                TableFileText.Visible = True
                TableFileText2.Visible = False
                FilterCheckBox.Visible = True
                FilterCheckBox2.Visible = False
                FilterFileText.Visible = True
                FilterFileText2.Visible = False
                SaveFileText.Visible = True
                SaveFileText2.Visible = False
                RSaveLabel.Visible = False
                RSaveComboBox.Visible = False

                xmlLabel.Text = "XML文書(*.xml/*.xmin)"
                SaveLabel.Text = "保存ファイル名(*.txt)"
                ChangeDoButton.Text = "変換実行"
                FilterCheckBox_CheckedChanged(sender, e)
            End If
        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region "取得ボタン押下時の処理"
    '-------------------------------------------------------------------------------
    '機能：入力ファイル選択ダイアログの表示
    '引数：sender - コントロール自体を示すオブジェクト
    '　　　e - イベントを格納しているオブジェクト
    '戻値：なし
    '-------------------------------------------------------------------------------
    Private Sub xmlAbstButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles xmlAbstButton.Click
        Try
            Dim dr As DialogResult

            ' Every browse button reuses the same OpenFileDialog, so Filter, Title and FileName
            ' are reset each time before it is shown.
            With OpenFileDialog
                If ChangeComboBox.SelectedIndex = 0 Then
                    .Filter = "すべてのファイル(*.*)|*.*|xmlファイル(*.xml)|*.xml" & "|xminファイル(*.xmin)|*.xmin"
                    .Title = "XMLファイルを指定"
                Else
                    .Filter = "すべてのファイル(*.*)|*.*" & "|テキストファイル(*.txt)|*.txt"
                    .Title = "MC-B2テキストファイルを指定"
                End If
                .FileName = ""
                ' FilterIndex is 1-based, so 2 preselects the entry after "all files": *.xml in
                ' forward mode or *.txt in reverse mode.
                .FilterIndex = 2

                dr = .ShowDialog
                ' Only OK writes a path. Any other result leaves the text box unchanged.
                If dr = DialogResult.Cancel Then Exit Sub
                If dr = DialogResult.OK Then
                    If ChangeComboBox.SelectedIndex = 0 Then
                        xmlFileText.Text = .FileName
                    Else
                        xmlFileText2.Text = .FileName
                    End If
                End If
            End With

        Catch ex As Exception

        End Try
    End Sub
    '-------------------------------------------------------------------------------
    '機能：変換テーブルファイル選択ダイアログの表示
    '引数：sender - コントロール自体を示すオブジェクト
    '　　　e - イベントを格納しているオブジェクト
    '戻値：なし
    '-------------------------------------------------------------------------------
    Private Sub TableAbstButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TableAbstButton.Click
        Try
            Dim dr As DialogResult

            With OpenFileDialog
                .FileName = ""
                .Filter = "すべてのファイル(*.*)|*.*" & "|b2xファイル(*.b2x)|*.b2x"
                .Title = "変換テーブルファイルを指定"
                .FilterIndex = 2

                dr = .ShowDialog
                If dr = DialogResult.Cancel Then Exit Sub
                If dr = DialogResult.OK Then
                    ' Both directions use the same .b2x table filter, but the chosen path goes
                    ' into the text box of the active direction.
                    If ChangeComboBox.SelectedIndex = 0 Then
                        TableFileText.Text = .FileName
                    Else
                        TableFileText2.Text = .FileName
                    End If
                End If
            End With
        Catch ex As Exception

        End Try
    End Sub

    '-------------------------------------------------------------------------------
    '機能：フィルター／文字列置換テーブルファイル選択ダイアログの表示
    '引数：sender - コントロール自体を示すオブジェクト
    '　　　e - イベントを格納しているオブジェクト
    '戻値：なし
    '-------------------------------------------------------------------------------
    Private Sub FilterAbstButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FilterAbstButton.Click
        Try
            Dim dr As DialogResult

            With OpenFileDialog
                .FileName = ""
                ' With FilterIndex 2 the dialog opens on *.pl. A .txt choice is still accepted and
                ' is turned into a pl filter later in ChangeDoButton_Click.
                .Filter = "すべてのファイル(*.*)|*.*" & "|plファイル(*.pl)|*.pl" & "|テキストファイル(*.txt)|*.txt"
                .Title = "フィルター/文字列置換テーブルを指定"
                .FilterIndex = 2

                dr = .ShowDialog
                If dr = DialogResult.Cancel Then Exit Sub
                If dr = DialogResult.OK Then
                    If ChangeComboBox.SelectedIndex = 0 Then
                        FilterFileText.Text = .FileName
                    Else
                        FilterFileText2.Text = .FileName
                    End If
                End If
            End With
        Catch ex As Exception

        End Try
    End Sub
    '-------------------------------------------------------------------------------
    '機能：保存ファイル名選択ダイアログの表示
    '引数：sender - コントロール自体を示すオブジェクト
    '　　　e - イベントを格納しているオブジェクト
    '戻値：なし
    '-------------------------------------------------------------------------------
    Private Sub SaveAbstButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveAbstButton.Click
        Try
            Dim dr As DialogResult

            With SaveFileDialog
                ' The save type is the opposite of the input type: text output for the forward
                ' direction and XML output for the reverse direction.
                If ChangeComboBox.SelectedIndex = 0 Then
                    .Filter = "すべてのファイル(*.*)|*.*" & "|テキストファイル(*.txt)|*.txt"
                ElseIf ChangeComboBox.SelectedIndex = 1 Then
                    .Filter = "すべてのファイル(*.*)|*.*" & "|xmlファイル(*.xml)|*.xml" & "|xminファイル(*.xmin)|*.xmin"
                End If
                .FileName = ""
                .Title = "保存ファイル名を指定"
                .FilterIndex = 2

                dr = .ShowDialog
                If dr = DialogResult.Cancel Then Exit Sub
                If dr = DialogResult.OK Then
                    If ChangeComboBox.SelectedIndex = 0 Then
                        SaveFileText.Text = .FileName
                    Else
                        SaveFileText2.Text = .FileName
                    End If
                End If
            End With
        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region "閉じる押下時の処理"
    '-------------------------------------------------------------------------------
    '機能：｢閉じるボタン｣押下時の処理
    '引数：sender - コントロール自体を示すオブジェクト
    '　　　e - イベントを格納しているオブジェクト
    '戻値：なし
    '-------------------------------------------------------------------------------
    Private Sub CloseButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CloseButton.Click
        Me.Close()
    End Sub
#End Region

#Region "クリアボタン押下時の処理"
    '-------------------------------------------------------------------------------
    '機能：クリアボタン押下時の処理
    '引数：sender - コントロール自体を示すオブジェクト
    '　　　e - イベントを格納しているオブジェクト
    '戻値：なし
    '-------------------------------------------------------------------------------
    Private Sub ClButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ClButton.Click
        Try
            ' Clears only the active direction's fields. Unchecking the filter box fires its
            ' CheckedChanged handler, which also disables the filter path box and
            ' FilterAbstButton.
            If ChangeComboBox.SelectedIndex = 0 Then
                xmlFileText.Text = ""
                TableFileText.Text = ""
                FilterCheckBox.Checked = False
                FilterFileText.Text = ""
                SaveFileText.Text = ""
            Else
                xmlFileText2.Text = ""
                TableFileText2.Text = ""
                FilterCheckBox2.Checked = False
                FilterFileText2.Text = ""
                SaveFileText2.Text = ""
                ' Resets the reverse-only output option to its first entry, which
                ' ChangeDoButton_Click maps to MozirestuNo 2.
                RSaveComboBox.SelectedIndex = 0
            End If
        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region "実行ボタン押下時の処理"
    '-------------------------------------------------------------------------------
    '機能：「実行」ボタンの押下処理
    '引数：sender - コントロール自体を示すオブジェクト
    '　　　e - イベントを格納しているオブジェクト
    '戻値：なし
    '-------------------------------------------------------------------------------
    Private Sub ChangeDoButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChangeDoButton.Click
        ' Working folder for the log, the generated filter and the backup of an existing save
        ' file. File names are appended to it with no separator, so its value must already end in
        ' one.
        Dim PmB2XMLPath As String = g_B2xmlUTLTempFolder
        Dim InFileName As String
        Dim OutFileName As String
        Dim PmbB2xFileName As String
        Dim FilterUsed As Boolean
        Dim FilterName As String
        Dim HaniSitei As String
        Dim PmLogFilePath As String
        Dim ErrMessage As String
        Dim MypmErrMessage As String
        Dim MypmErrCount As Long
        Dim MypmFilterFilePath As String
        Dim HenkanNo As Integer
        Dim MozirestuNo As Integer
        Dim OutTempPath As String
        Dim RSaveFormatName As String
        Dim RSaveKind As Integer
        Dim msgKekka As DialogResult
        PmLogFilePath = PmB2XMLPath & "Henkan.log"
        ErrMessage = ""
        ' These defaults describe the reverse direction. The branch below overwrites all of them
        ' for whichever direction is active.
        HenkanNo = 2
        InFileName = ""
        OutFileName = ""
        PmbB2xFileName = ""
        HaniSitei = ""
        FilterUsed = False
        FilterName = ""
        RSaveFormatName = ""
        RSaveKind = 1
        MozirestuNo = 2
        Try
            ' HenkanNo is 1 for forward and 2 for reverse. MozirestuNo is always 2 going forward.
            ' Going in reverse it is 2 when RSaveComboBox index is 0 and 3 for any other index.
            If ChangeComboBox.SelectedIndex = 0 Then
                HenkanNo = 1
                InFileName = xmlFileText.Text
                PmbB2xFileName = TableFileText.Text
                FilterUsed = FilterCheckBox.Checked
                ' FilterName stays "" when the box is unchecked, so a path left in a disabled box
                ' is neither validated nor passed to the engine.
                If FilterUsed = True Then FilterName = FilterFileText.Text
                OutFileName = SaveFileText.Text
                MozirestuNo = 2
            Else
                HenkanNo = 2
                InFileName = xmlFileText2.Text
                PmbB2xFileName = TableFileText2.Text
                FilterUsed = FilterCheckBox2.Checked
                If FilterUsed = True Then FilterName = FilterFileText2.Text
                OutFileName = SaveFileText2.Text
                If RSaveComboBox.SelectedIndex = 0 Then
                    MozirestuNo = 2
                Else
                    MozirestuNo = 3
                End If
            End If

            'ファイル存在チェック
            ErrMessage = ""
            ' Validation stops at the first problem found. A False result with an empty message
            ' exits without showing anything.
            If F_ErrCheckDoButton(HenkanNo, InFileName, PmbB2xFileName, FilterUsed, FilterName, OutFileName, ErrMessage) = False Then
                If ErrMessage <> "" Then
                    MessageBox.Show(ErrMessage, g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
                Exit Sub
            End If

            ' Asks only for permission to overwrite. The check is repeated below to choose how the
            ' save file is prepared.
            If F_ExistFile(OutFileName, True) = True Then
                msgKekka = MessageBox.Show("保存ファイル名が既に存在します。" & vbCrLf & "このまま処理を続けますか？", g_AppliTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation)
                If msgKekka = DialogResult.No Then
                    Exit Sub
                End If
            End If

            '入力ファイルと保存ファイルが同じの場合になる対応
            '入力ファイルをPMBフォルダへコピーし入力ファイルを保存ファイルとして使用する
            If F_ExistFile(OutFileName, True) = True Then
                ' An existing save file is copied into the working folder under the same name,
                ' deleted, then copied back. A failed delete exposes a locked or read-only file
                ' before the engine runs. The copy back keeps the contents in case the save file
                ' is also the input. Example: C:\work\a.txt is backed up as the working folder
                ' path followed by a.txt.
                OutTempPath = PmB2XMLPath & F_GetFileName(OutFileName)
                F_CopyFile(OutFileName, OutTempPath, True)

                '保存ファイルを一度削除する
                If F_DeleteFile(OutFileName, True) = False Then
                    MessageBox.Show("保存ファイルが削除できませんでした。" & vbCrLf & _
                    "ファイルが書き込み可能か確認してください。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                Else
                    '覚えておいた入力ファイルを保存ファイルとしてコピーする
                    F_CopyFile(OutTempPath, OutFileName, True)
                End If
            Else
                '保存ファイル作成
                If F_MakeFile(OutFileName) = False Then
                    MessageBox.Show("保存ファイルが作成できませんでした。" & vbCrLf & _
                    "フォルダが書き込み可能か確認してください。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                Else
                    '作成確認用の保存ファイルを削除する
                    F_DeleteFile(OutFileName, True)

                End If
            End If

            '範囲指定指定パラメータの設定
            MypmErrMessage = ""
            ' The generated filter always goes to B2xmlFilter.pl in the working folder, replacing
            ' any file left by an earlier run.
            MypmFilterFilePath = PmB2XMLPath & "B2xmlFilter.pl"
            MypmErrCount = 0
            HaniSitei = ""

            'フィルターチェック
            If FilterUsed And (FilterName <> "") Then
                'フィルター拡張子の確認-pl以外場合Copyを作成し、フィルターを処理に変える
                If LCase(F_GetFileExtension(FilterName, False)) <> "pl" Then
                    Dim FilterName2 As String
                    FilterName2 = ""
                    ' FilterName2 becomes the same path with a pl extension, e.g. rules.txt gives
                    ' rules.pl. If the extension change fails or the user declines the overwrite,
                    ' FilterName2 is emptied and only the working-folder filter is produced.
                    If F_ChangeExtension(FilterName, "pl", FilterName2) = True Then
                        If F_ExistFile(FilterName2, True) = True Then
                            msgKekka = MessageBox.Show("以下のファイルがすでに存在します。上書きしてよろしいですか？" + vbCrLf + FilterName2, g_AppliTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation)
                            If msgKekka = DialogResult.No Then
                                FilterName2 = ""
                            End If
                        End If
                    Else
                        FilterName2 = ""
                    End If

                    ' MypmFilterFilePath, MypmErrCount and HaniSitei are reset just above, so
                    ' each run hands F_MakeFilter and the engine fresh values.
                    If F_MakeFilter(FilterName, MypmFilterFilePath, MypmErrCount, HaniSitei, False, False) = False Then
                        ErrMessage = "フィルターの作成に失敗しました。"
                        MessageBox.Show(ErrMessage, g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Exit Sub
                    End If

                    '作成したフィルターを処理に使用する
                    FilterName = MypmFilterFilePath

                    '作成したフィルターのコピーを作成
                    If FilterName2 <> "" Then
                        ' Keeps a copy of the generated filter beside the user's file so it can be
                        ' chosen directly next time.
                        F_CopyFile(MypmFilterFilePath, FilterName2, True)
                    End If


                End If
            End If

            ' Setting TopMost on and then straight off brings the form to the front without
            ' leaving it pinned. An Exit Sub inside this Try still runs the Finally below, so
            ' every way out restores the form and closes the progress window.
            Try
                '自身をトップに固定
                Me.TopMost = True
                '自身をトップ固定を解除
                Me.TopMost = False

                'プログレス表示
                g_frmProgress = New frmProgress()
                g_frmProgress.StartPosition = FormStartPosition.CenterScreen
                Me.AddOwnedForm(g_frmProgress)
                g_frmProgress.Height = 150
                g_frmProgress.LabelText = ChangeComboBox.Text & "処理中"
                ' Opens the progress window with 7 as its second argument and starts the bar at 1.
                g_frmProgress.F_PROGRESSopen(ChangeComboBox.Text & "処理中", 7)
                g_frmProgress.ProgBar.Value = 1
                g_frmProgress.Show()
                g_frmProgress.TopMost = True
                g_frmProgress.TopMost = False

                g_frmProgress.Refresh()
                Application.DoEvents()
                ' Disabling the form after the progress window is shown stops a second run or
                ' field edits while the conversion runs. The Finally re-enables it.
                Me.Enabled = False

                '変換
                g_frmProgress.F_ViewProgBar("")
                g_frmProgress.F_ViewProgBar("")
                g_frmProgress.F_ViewProgBar("")

                ' FilterName is an empty string when the filter box is unchecked, or a pl path
                ' otherwise. PmLogFilePath (Henkan.log in the temp folder) is the log offered to
                ' the user on failure.
                If F_B2xmlExecuteActivePerl(g_ActivePerlPath, PmB2XMLPath, g_MYBasePath, HenkanNo, InFileName, PmbB2xFileName, HaniSitei, MozirestuNo, FilterName, OutFileName, MypmErrMessage, PmLogFilePath) = False Then
                    '進捗中止
                    g_frmProgress.Visible = False
                    '自身をトップに固定
                    Me.TopMost = True
                    '自身をトップ固定を解除
                    Me.TopMost = False

                    ' The log offered here is the one named by PmLogFilePath. The Exit Sub that
                    ' follows still passes through the Finally, which closes the hidden progress
                    ' window.
                    msgKekka = MessageBox.Show(ChangeComboBox.Text & "に失敗しました。" & vbCrLf & "エラー内容を表示しますか？", g_AppliTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation)
                    If msgKekka = System.Windows.Forms.DialogResult.Yes Then F_OpenTextEditor(PmLogFilePath)
                    Exit Sub
                End If

                'プログレスバー　終了
                g_frmProgress.F_ViewProgBar("")
                g_frmProgress.F_ViewProgBar("")
                g_frmProgress.F_ViewProgBar("")
                ' A cancel leaves without the completion message. The Finally clears
                ' g_gblnCancelFlag so the next run does not start out cancelled.
                If g_gblnCancelFlag Then Exit Sub

            Catch ex As Exception
                ' Hides the progress window before the message box. The Finally still closes it
                ' afterwards.
                g_frmProgress.Visible = False
                MessageBox.Show(ChangeComboBox.Text & "に失敗しました。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            Finally
                'プログレスバー　閉じる
                g_frmProgress.ProgBar.Value = g_frmProgress.ProgBar.Maximum
                g_frmProgress.Refresh()
                Application.DoEvents()

                '(フォームを最前面に固定しているのを解除する)
                '自身をトップに固定
                Me.TopMost = True
                '自身をトップ固定を解除
                Me.TopMost = False

                Me.Enabled = True

                If g_gblnCancelFlag Then
                    g_gblnCancelFlag = False
                End If

                ' Detaches the progress window from this owner before closing it.
                RemoveOwnedForm(g_frmProgress)
                g_frmProgress.Close()
            End Try

            '解析終了
            msgKekka = MessageBox.Show(ChangeComboBox.Text & "処理が終了しました。" & vbCrLf & "変換結果を表示しますか？", g_AppliTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Information)
            ' Reached only after a successful, uncancelled run. If F_OpenFile2 reports False, the
            ' output is opened in the text editor instead.
            If msgKekka = System.Windows.Forms.DialogResult.Yes Then
                '開けない場合はテキストエディタで開く
                If F_OpenFile2(OutFileName) = False Then
                    F_OpenTextEditor(OutFileName)
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
    '-------------------------------------------------------------------------------
    '機能：「実行」ボタン押下時のチェック処理
    '戻値：存在しないディレクトリがある場合、Falseを返す。
    '-------------------------------------------------------------------------------
    Function F_ErrCheckDoButton(ByVal HenKan As Integer, ByVal InFileName As String, ByVal PmbB2xFileName As String, ByVal FilterUsed As Boolean, ByVal FilterName As String, ByVal OutFileName As String, ByRef ErrMessage As String) As Boolean
        'True:エラーがない False:エラーがあります

        ErrMessage = ""

        '入力ファイル存在チェック
        If InFileName = "" Then
            ' Checks run in a fixed order: input, table, filter, then save path. The first failure
            ' sets ErrMessage and returns False.
            If HenKan = 1 Then
                ErrMessage = "XML文書が指定されていません。"
            Else
                ErrMessage = "MC-B2テキスト文書が指定されていません。"
            End If
            Return False
        End If
        If F_ExistFile(InFileName, True) = False Then
            If HenKan = 1 Then
                ErrMessage = "指定されているXML文書が存在しません。"
            Else
                ErrMessage = "指定されているMC-B2テキスト文書が存在しません。"
            End If
            Return False
        End If

        '変換テーブル存在チェック
        If PmbB2xFileName = "" Then
            ErrMessage = "テーブルファイルが指定されていません。"
            Return False
        End If

        If F_ExistFile(PmbB2xFileName, True) = False Then
            ErrMessage = "指定されているテーブルファイルが存在しません。"
            Return False
        End If

        'フィルター／文字置換テーブル存在チェック
        If FilterUsed = True Then
            ' The filter is checked only when it is in use, matching the caller, which passes ""
            ' as the name when the box is unchecked.
            If FilterName = "" Then
                ErrMessage = "フィルター／文字置換テーブルが指定されていません。"
                Return False
            End If
            If F_ExistFile(FilterName, True) = False Then
                ErrMessage = "指定されているフィルター／文字置換テーブルが存在しません。"
                Return False
            End If
        End If

        '出力ファイルチェック
        If OutFileName = "" Then
            ErrMessage = "保存ファイルが指定されていません。"
            Return False
        End If

        ' Confirms that the drive named in the save path exists before the later checks on the
        ' path's shape.
        If F_GetDriveExistence(OutFileName) = False Then
            ErrMessage = "指定されている保存ファイルのドライブが存在しません。"
            Return False
        End If

        Try
            ' Rejects a save path that names only a folder or a drive, such as "D:\out\" or "D:".
            If Strings.Right(OutFileName, 1) = "\" Or Strings.Right(OutFileName, 1) = ":" Then
                ErrMessage = "保存ファイルにフォルダ名またはドライブ名のみは指定できません。"
                Return False
            End If
        Catch ex As Exception
            ErrMessage = "保存ファイルにフォルダ名またはドライブ名のみは指定できません。"
            Return False
        End Try

        Return True
    End Function
#End Region

#Region "画面終了時の値の保存"
    '-------------------------------------------------------------------------------
    Private Sub frmChange_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            '入力値の保存
            My.Settings.Change_xmlFileTextValue = xmlFileText.Text
            My.Settings.Change_xmlFileTextValue2 = xmlFileText2.Text
            My.Settings.Change_TableFileTextValue = TableFileText.Text
            My.Settings.Change_TableFileTextValue2 = TableFileText2.Text
            My.Settings.Change_FilterCheckValue = FilterCheckBox.Checked
            My.Settings.Change_FilterCheckValue2 = FilterCheckBox2.Checked
            My.Settings.Change_FilterFileValue = FilterFileText.Text
            My.Settings.Change_FilterFileValue2 = FilterFileText2.Text
            My.Settings.Change_SaveFileValue = SaveFileText.Text
            My.Settings.Change_SaveFileValue2 = SaveFileText2.Text
            My.Settings.Change_RSaveCombValue = RSaveComboBox.Text
            My.Settings.Save()
            ' The direction is kept in g_ChangeHenkan rather than My.Settings, and frmChange_Load
            ' reads it back from there.
            g_ChangeHenkan = ChangeComboBox.SelectedIndex
        Catch ex As Exception

        Finally
            ' Focus returns to frmMain even if saving the settings threw.
            frmMain.Focus()
        End Try
    End Sub
#End Region

#Region "画面イニシャライズ"
    '-------------------------------------------------------------------------------
    Private Sub frmChange_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            'コンボボックスのインデックス
            ChangeComboBox.SelectedIndex = 0

            'テキストボックスの初期値
            xmlFileText.Text = My.Settings.Change_xmlFileTextValue
            xmlFileText2.Text = My.Settings.Change_xmlFileTextValue2
            TableFileText.Text = My.Settings.Change_TableFileTextValue
            TableFileText2.Text = My.Settings.Change_TableFileTextValue2
            ' Restoring a check value fires CheckedChanged. The forward filter box's handler runs
            ' now and enables or disables its controls to match.
            FilterCheckBox.Checked = My.Settings.Change_FilterCheckValue
            FilterCheckBox2.Checked = My.Settings.Change_FilterCheckValue2
            FilterFileText.Text = My.Settings.Change_FilterFileValue
            FilterFileText2.Text = My.Settings.Change_FilterFileValue2
            SaveFileText.Text = My.Settings.Change_SaveFileValue
            SaveFileText2.Text = My.Settings.Change_SaveFileValue2
            RSaveComboBox.Text = My.Settings.Change_RSaveCombValue


            ' When the restored text is empty, the first option is selected, which
            ' ChangeDoButton_Click maps to MozirestuNo 2.
            If RSaveComboBox.Text = "" Then
                RSaveComboBox.SelectedIndex = 0
            End If
            ' The remembered direction is applied last. If it is 1, the change event lays out
            ' reverse mode and syncs FilterAbstButton with FilterCheckBox2.
            ChangeComboBox.SelectedIndex = g_ChangeHenkan
        Catch ex As Exception

        End Try

    End Sub
#End Region

    Private Sub RSaveComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RSaveComboBox.SelectedIndexChanged
        Try
            ' Writes the selection into My.Settings at once. It reaches disk only when
            ' frmChange_FormClosing calls My.Settings.Save.
            My.Settings.Change_RSaveCombValue = RSaveComboBox.Text
        Catch ex As Exception

        End Try
    End Sub
End Class
