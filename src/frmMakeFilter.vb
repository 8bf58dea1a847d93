''' <summary>
''' A dialog that collects the path of a filter program to write, the path of a conversion table and
''' two options, checks them, and then calls F_MakeFilter to build the filter. Before that call it
''' makes sure the output file can be written, either by cycling an existing file through the temp
''' folder or by creating and removing a new one. Afterwards it offers to open the table check file
''' or the new filter in a text editor. Inputs are loaded from My.Settings when the form loads and
''' saved back when it closes, so they carry over between openings.
''' </summary>
Public Class frmMakeFilter
    ''' <summary>
    ''' フィルタープログラムを作成するボタンを押した時の処理
    ''' </summary>
    Private Sub MakeButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MakeButton.Click

        '-- フィルターファイル名 --
        If FilterNameText.Text = "" Then
            MessageBox.Show("フィルターファイルが指定されていません。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        ' A drive check runs before any file check, so a path on a missing drive gets its own
        ' message rather than failing later as an unwritable file.
        If F_GetDriveExistence(FilterNameText.Text) = False Then
            MessageBox.Show("指定されているフィルターファイルのドライブが存在しません。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        '-- 変換テーブル名 --
        If RepTableText.Text = "" Then
            MessageBox.Show("変換テーブルが指定されていません。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        If F_ExistFile(RepTableText.Text, True) = False Then
            MessageBox.Show("指定されている変換テーブルが存在しません。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        '-- フィルターファイルの存在チェック --
        Dim vntRet As DialogResult
        ' When the output file already exists the user must confirm; answering No ends the run and
        ' leaves every file untouched.
        If F_ExistFile(FilterNameText.Text, True) = True Then
            vntRet = MessageBox.Show("指定されているフィルターファイル名は既に存在します。" + ControlChars.NewLine + "このまま処理を続けますか？", g_AppliTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation)
            If vntRet = DialogResult.No Then
                Exit Sub
            End If
        End If

        '-- フィルターファイルの作成 --
        If F_ExistFile(FilterNameText.Text, True) = True Then
            Dim strTempPath As String = ""
            '-- 既存ファイルの場合と生成のみの場合とで処理を分ける
            '-- 既存ファイルの場合は一時ディレクトリを使う
            F_GetTempFolder(g_DefaultTempPath, strTempPath)
            ' The temp path is the temp folder from F_GetTempFolder with the output's file name
            ' appended; for example, a filter named out.pl gets a copy named out.pl in that
            ' folder.
            strTempPath = strTempPath + F_GetFileName(FilterNameText.Text)
            ' The existing file is copied aside, deleted and copied back, so a failed delete stops
            ' the run with a write-access message before F_MakeFilter runs, and the copy back puts
            ' the previous content in place.
            F_CopyFile(FilterNameText.Text, strTempPath, True)
            If F_DeleteFile(FilterNameText.Text, True) = False Then
                MessageBox.Show("フィルターファイルを生成できませんでした。" + ControlChars.NewLine + "ファイルが書き込み可能か確認してください。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            F_CopyFile(strTempPath, FilterNameText.Text, True)
        Else
            ' For a new output file, one is created and then deleted, so a failed F_MakeFile stops
            ' the run with a folder-access message before any filter work starts.
            If F_MakeFile(FilterNameText.Text) = False Then
                MessageBox.Show("フィルターファイルを生成できませんでした。" + ControlChars.NewLine + "フォルダが書き込み可能か確認してください。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            F_DeleteFile(FilterNameText.Text, True)

        End If

        '-- 変換テーブルファイルのチェック --
        Dim lngCharRet As Long
        Dim strCharChkFile As String
        Try
            lngCharRet = 0
            strCharChkFile = ""
            '-- 変換テーブルファイルのチェック結果を格納するファイル名を取得する
            F_GetTempFile(g_DefaultTempPath + "TableCheck.txt", strCharChkFile)
            F_MakeFile(strCharChkFile)
            ' F_MakeFilter receives the table, the output path, lngCharRet, the check file and
            ' both option boxes; a False return means no filter, and the dialog exits.
            If F_MakeFilter(RepTableText.Text, FilterNameText.Text, lngCharRet, _
                            strCharChkFile, _
                            MultiLineCheck.Checked, ReverseCheck.Checked) = False Then
                MessageBox.Show("フィルタープログラムは作成できませんでした。" + ControlChars.NewLine + "設定内容を確認してください。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            ' lngCharRet is read after F_MakeFilter returns; above zero, the check file is offered
            ' instead of the filter itself.
            If lngCharRet > 0 Then
                vntRet = MessageBox.Show("フィルタープログラムが作成されました。" + ControlChars.NewLine + "変換テーブルに問題がある可能性があります。" + ControlChars.NewLine + "チェック結果を開いて確認しますか？", g_AppliTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation)
                If vntRet = DialogResult.Yes Then
                    F_OpenTextEditor(strCharChkFile)
                End If
            Else
                vntRet = MessageBox.Show("フィルタープログラムが作成されました。" + ControlChars.NewLine + "ファイルを開いて確認しますか？", g_AppliTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Information)
                If vntRet = DialogResult.Yes Then
                    F_OpenTextEditor(FilterNameText.Text)
                End If
            End If

        Catch ex As Exception
            ' Any exception in this block shows the same message as a False return from
            ' F_MakeFilter.
            MessageBox.Show("フィルタープログラムは作成できませんでした。" + ControlChars.NewLine + "設定内容を確認してください。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            ' Finally also runs after the Exit Sub inside the Try, so the form regains focus on
            ' the failure path too.
            Me.Focus()

        End Try

    End Sub

    ''' <summary>
    ''' フィルタープログラム名を取得するボタンを押した時の処理
    ''' </summary>
    Private Sub FilterNameButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FilterNameButton.Click
        Try
            With SaveFileDialog
                .FileName = ""
                .Filter = "すべてのファイル(*.*)|*.*|Perlファイル(*.pl)|*.pl"
                .Title = "保存するフィルタープログラム名の指定"
                ' FilterIndex counts from 1, so 2 preselects the Perl (*.pl) entry.
                .FilterIndex = 2

                Dim ret As System.Windows.Forms.DialogResult = .ShowDialog()
                ' Only an OK result overwrites the text box; Cancel or any other result keeps the
                ' previous path.
                If ret = System.Windows.Forms.DialogResult.Cancel Then
                    Exit Sub
                Else
                    If ret = System.Windows.Forms.DialogResult.OK Then
                        FilterNameText.Text = .FileName
                    End If
                End If

            End With

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' 変換テーブル名を取得するボタンを押した時の処理
    ''' </summary>
    Private Sub RepTableButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RepTableButton.Click
        Try
            With OpenFileDialog
                .FileName = ""
                .Filter = "すべてのファイル(*.*)|*.*|テキストファイル(*.txt)|*.txt"
                .Title = "変換テーブルを指定"
                ' FilterIndex 2 preselects the text file (*.txt) entry.
                .FilterIndex = 2

                Dim ret As System.Windows.Forms.DialogResult = .ShowDialog()
                If ret = System.Windows.Forms.DialogResult.Cancel Then
                    Exit Sub
                Else
                    If ret = System.Windows.Forms.DialogResult.OK Then
                        RepTableText.Text = .FileName
                    End If
                End If

            End With

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' 中止ボタンを押した時の処理
    ''' </summary>
    Private Sub CancelBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelBtn.Click
        ' Close raises FormClosing, which stores the current inputs and saves the settings again.
        My.Settings.Save()
        Me.Close()
    End Sub

    Private Sub frmMakeFilter_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            '入力値の保存
            My.Settings.Filter_FilterNameValue = FilterNameText.Text
            My.Settings.Filter_RepTableValue = RepTableText.Text
            My.Settings.Filter_ReverseCheckValue = ReverseCheck.Checked
            My.Settings.Filter_MultiLineCheckValue = MultiLineCheck.Checked
            My.Settings.Save()
        Catch ex As Exception
        End Try
        ' frmMain gets focus after every close, whether or not saving succeeded.
        My.Forms.frmMain.Focus()
    End Sub

    Private Sub frmMakeFilter_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Errors while restoring are swallowed, so the form still opens with whatever fields
            ' were set before the failure.
            FilterNameText.Text = My.Settings.Filter_FilterNameValue
            RepTableText.Text = My.Settings.Filter_RepTableValue
            ReverseCheck.Checked = My.Settings.Filter_ReverseCheckValue
            MultiLineCheck.Checked = My.Settings.Filter_MultiLineCheckValue
        Catch ex As Exception
        End Try
    End Sub
End Class
