' Lets the user pick a .pmb table and, with the .p2s table of the same name in the same folder,
' combines them into a .b2x file via F_B2xmlB2XJoin. The chosen path goes from the open dialog
' into TableText. CompButton_Click then passes that text with "p2s" and "b2x" to F_ChangeExtension
' to get the second table and output paths. It checks that both inputs exist, asks before reusing
' an existing output, and tests that the output can be written before joining.
Imports VB = Microsoft.VisualBasic
Imports System

Public Class frmTable

    ''' <summary>
    ''' Hands focus back to frmMain when this form closes.
    ''' </summary>
    Private Sub frmTable_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        '終了前の前処理
        frmMain.Focus()
    End Sub

    Private Sub frmTable_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '初期設定

        '文書の設定
        Me.exLabel.Text = "２つのB2-xml変換テーブル(*.pmb、*.p2s)をB2-xmlUTLに対応した１つのテーブルファイル(*.b2x)に合成します。"
        Me.AtLabel.Text = "※合成時、テーブル１(*.pmb)とテーブル２(*.p2s)は同じフォルダに存在する必要があります。"
        ' Starting empty means pressing Run without picking a file gives the "table 1 not
        ' specified" message.
        Me.TableText.Text = ""
    End Sub

    Private Sub TableAbstButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TableAbstButton.Click
        'テーブル１選択ボタン押下処理
        Try
            With Me.OpenFileDialog
                .FileName = ""
                .Filter = "すべてのファイル(*.*)|*.*|pmbファイル(*.pmb)|*.pmb"
                .Title = "テーブル1ファイルの指定"
                ' Filter pairs are numbered from 1, so index 2 preselects the .pmb filter rather
                ' than all files.
                .FilterIndex = 2
                Dim Ret As DialogResult
                Ret = Me.OpenFileDialog.ShowDialog
                ' On Cancel, TableText keeps whatever path it already held.
                If Ret = DialogResult.Cancel Then
                    Exit Sub
                ElseIf Ret = DialogResult.OK Then
                    Me.TableText.Text = .FileName
                End If


            End With
        Catch ex As System.Exception
            'エラー処理
        End Try

    End Sub

    Private Sub CompButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CompButton.Click
        '実行ボタン押下処理

        Dim TableInput As String = Me.TableText.Text
        Dim TableFile2 As String = ""
        Dim TableFile3 As String = ""
        Try

            ' Both derived paths are built before the empty-path check, so an empty TableText
            ' still passes through F_ChangeExtension first; any exception there shows the generic
            ' failure message.
            Call F_ChangeExtension(TableInput, "p2s", TableFile2)
            Call F_ChangeExtension(TableInput, "b2x", TableFile3)

            'パス（ファイル名）が何も入力されていない場合
            If TableInput = "" Then
                MessageBox.Show("テーブル１が指定されていません。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            'テーブル１が存在しない場合
            If Not F_ExistFile(TableInput, True) Then
                MessageBox.Show("テーブル１が存在しません。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            'テーブル２が存在しない場合
            If Not F_ExistFile(TableFile2, True) Then
                MessageBox.Show("テーブル２が存在しません。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            Dim ResultUtil As DialogResult
            'テーブル３が既に存在する場合
            If F_ExistFile(TableFile3, True) Then
                '確認メッセージ
                ResultUtil = MessageBox.Show("合成後に生成されるファイルが既に存在します。" & vbCrLf & "このまま処理を続けますか？", g_AppliTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation)
                If ResultUtil = DialogResult.No Then
                    Exit Sub
                End If
            End If

            '処理実行
            If F_ExistFile(TableFile3, True) Then
                Dim TempDirFile As String = ""

                Call F_GetTempFolder(g_DefaultTempPath, TempDirFile)
                TempDirFile = TempDirFile & F_GetFileName(TableFile3)

                'テンポラリにコピー
                Call F_CopyFile(TableFile3, TempDirFile, True)

                '更新前ファイルを削除
                If Not F_DeleteFile(TableFile3, True) Then
                    MessageBox.Show("テーブルを合成できませんでした。" & vbCrLf & "ファイルが書き込み可能か確認してください。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If

                Call F_CopyFile(TempDirFile, TableFile3, True)

            Else
                'ファイル作成不能ならエラー表示
                If Not F_MakeFile(TableFile3) Then
                    MessageBox.Show("テーブルを合成できませんでした。" & vbCrLf & "フォルダが書き込み可能か確認してください。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                Else
                    'ファイル作成可能なのでファイルは削除しておく
                    Call F_DeleteFile(TableFile3, True)
                End If
            End If

            ' The output path goes first, then table 1 (.pmb), then table 2 (.p2s); a False result
            ' gives the content-problem message.
            If F_B2xmlB2XJoin(TableFile3, TableInput, TableFile2) Then
                ResultUtil = MessageBox.Show("合成したテーブルが作成されました。" & vbCrLf & "ファイルを開いて確認しますか？", g_AppliTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Information)

                If ResultUtil = DialogResult.Yes Then
                    Call F_OpenTextEditor(TableFile3)
                    Exit Sub
                End If
            Else
                MessageBox.Show("テーブルの合成に失敗しました。" & vbCrLf & "指定したテーブルの内容に問題がないかご確認ください。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If


        Catch ex As System.Exception
            'エラー処理
            MessageBox.Show("テーブルを合成できませんでした。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    Private Sub CclButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CclButton.Click
        Me.Close()
    End Sub

End Class
