' Part of the main form that handles saving, checking and startup, using module-wide state:
' g_XMLData, g_XMLBaseDataSet, the file names g_XMLFileName and g_B2XFileName, and the 段/字
' counters. Every save path, whether from the Save menu, Save As or the close prompt, runs through
' F_SaveB2XFile. That function decides whether to overwrite or ask for a name, confirms the user's
' choices, writes through F_SaveB2XAllFile behind a progress dialog, and then records the new file
' name. At load, the form checks that it is the only running instance and that the required files
' are present, then builds the data set tables before F_SetMainDefault resets all state. The check
' command reads the selected row of the 段 or 字 grid, runs F_CheckBunpo from that row, and
' highlights the rows it reports.
Option Strict Off
Option Explicit On

Imports System.Threading
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Adds one row to the first data table for each distinct F3_NodeName in g_XMLData, then binds
    ''' that table to BaseDGV. Returns False on any exception and shows no message.
    ''' </summary>
    Public Function F_ViewGridKihon(ByVal RowNo As Integer, ByVal ColNo As Integer) As Boolean
        '機能：設定内容を画面に表示する
        '引数：RowNo-Variant(I) :選択していた行No
        '    ：ColNo-Variant(I) :選択していた列No
        '戻値：画面に表示する
        Dim dr As DataRow
        Dim DT1 As DataTable

        '局所変数
        Dim intKa As Integer
        Dim pcnt As Long
        Dim i As Integer
        ' Holds the node names already added, so a repeated name is skipped and only its first
        ' entry's 段/字 and end tag are kept. For example, the names A, B, A give two rows, A and B.
        Dim ArrayNAME As System.Collections.ArrayList = New System.Collections.ArrayList()
        Dim ExistFLG As Boolean

        ArrayNAME.Clear()

        '全ての段を表示
        F_ClearDataGridView(0)

        ' F_SetMainDefault leaves g_XMLData with only slot 0 (ReDim g_XMLData(0)), so an upper
        ' bound of 0 is treated as having no data. The grid has already been cleared at this
        ' point.
        If UBound(g_XMLData) = 0 Then
            Return True
        End If

        Try

            pcnt = 0
            ' DT1 is the same table that is bound to BaseDGV below, so the rows added here are the
            ' rows the grid shows.
            DT1 = g_XMLBaseDataSet.Tables(g_DataTableName(0))
            For intKa = 0 To UBound(g_XMLData)
                'g_DT(0)にあれば、追加しない。
                ExistFLG = False
                For i = 0 To ArrayNAME.Count - 1
                    If ArrayNAME.Item(i).ToString = g_XMLData(intKa).F3_NodeName Then
                        ExistFLG = True
                        Exit For
                    End If
                Next
                If ExistFLG = False Then
                    dr = DT1.NewRow
                    dr.Item("タグ") = g_XMLData(intKa).F3_NodeName
                    dr.Item("段/字") = g_XMLData(intKa).F4_DanOrJi
                    dr.Item("終了タグ") = g_XMLData(intKa).F5_EndTag
                    DT1.Rows.Add(dr)
                    ArrayNAME.Add(g_XMLData(intKa).F3_NodeName)
                End If
            Next intKa
            ArrayNAME.Clear()

            BaseDGV.DataSource = g_XMLBaseDataSet.Tables(g_DataTableName(0))
            BaseDGV.CurrentCell = BaseDGV(0, 0)
            BaseDGV.Refresh()

            Return True       '全てOK

        Catch ex As Exception
            Return False
        End Try


    End Function
    ''' <summary>
    ''' Opens the help file only if F_ExistFile finds it. Exceptions are swallowed.
    ''' </summary>
    Private Sub PDFGuideMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PDFGuideMenu.Click
        Try
            If F_ExistFile(g_HelpFile, True) Then
                'ヘルプファイルを開く
                If F_OpenFile(g_HelpFile) = False Then
                    MessageBox.Show("操作説明書を開けませんでした。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Overwrites g_B2XFileName when it names an existing file. Otherwise it falls back to a Save
    ''' As dialog. An empty ErrMessage after a failure means the user stopped at a prompt, so no
    ''' message is shown.
    ''' </summary>
    Private Sub SaveMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveMenu.Click
        'g_B2XFileNameが新規だったら、名前を付けて保存
        Dim ErrMessage As String = ""
        Try
            If g_XMLFileName = "" Then
                MessageBox.Show("XMLファイルが指定されていないため、保存できません。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            ' Or does not short-circuit, so F_ExistFile is called even when the name is "新規".
            If g_B2XFileName = "新規" Or F_ExistFile(g_B2XFileName, True) = False Then
                If F_SaveB2XFile(False, ErrMessage) = False Then
                    If ErrMessage <> "" Then
                        MessageBox.Show(ErrMessage, g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End If
                    Exit Sub
                End If
            Else
                If F_SaveB2XFile(True, ErrMessage) = False Then
                    If ErrMessage <> "" Then
                        MessageBox.Show(ErrMessage, g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End If
                    Exit Sub
                End If
            End If

            ' F_SaveB2XFile has already set g_B2XFileName to the path it wrote, so this message
            ' shows the real saved path.
            MessageBox.Show("テーブルを保存しました。" & vbCrLf & vbCrLf & g_B2XFileName, g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
        Finally
            Me.Focus()
        End Try
    End Sub
    ''' <summary>
    ''' Always asks for a file name, even if a table file is already open.
    ''' </summary>
    Private Sub SaveAsMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveAsMenu.Click
        '名前を付けてb2xファイルを保存する
        Dim ErrMessage As String = ""

        If g_XMLFileName = "" Then
            MessageBox.Show("XMLファイルが指定されていないため、保存できません。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        If F_SaveB2XFile(False, ErrMessage) = False Then
            If ErrMessage <> "" Then
                MessageBox.Show(ErrMessage, g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Else
            MessageBox.Show("テーブルを保存しました。" & vbCrLf & vbCrLf & g_B2XFileName, g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub
    ''' <summary>
    ''' Opens frmCheck modeless, owned by this form, and passes it the active tab and selected row.
    ''' The main form is still disabled when this handler returns.
    ''' </summary>
    Private Sub Check2Menu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Check2Menu.Click
        'チェック
        Dim frm As frmCheck
        If g_XMLFileName = "" Then
            MessageBox.Show("XMLファイルが指定されていないため、チェックできません。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        frm = New frmCheck
        Try
            '起動
            Me.AddOwnedForm(frm)

            frm.Owner = Me
            frm.ActiveTab = TabControl.SelectedIndex
            Dim Slctrow As Integer = 0
            Dim SelctCol As Integer = 0
            F_GetSelectDataGridRow(TabControl.SelectedIndex, Slctrow, SelctCol)
            frm.SelectRow = Slctrow
            frm.Show()
            Me.Enabled = False
        Catch ex As Exception
        Finally
            ' Only the local reference is cleared. The shown form stays alive as an owned form.
            frm = Nothing
        End Try

    End Sub
    ''' <summary>
    ''' Tab 0 is the base settings, tab 1 is 段 and tab 2 is 字. Only tabs 1 and 2 with data can be
    ''' checked.
    ''' </summary>
    Private Sub CheckDoMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckDoMenu.Click
        'チェック実行
        If g_XMLFileName = "" Then
            MessageBox.Show("XMLファイルが指定されていないため、チェックできません。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        If TabControl.SelectedIndex = 0 Then
            MessageBox.Show("「基本設定」はチェックできません。" & vbCrLf & "「置換設定(段)」もしくは、「置換設定(字)」を指定してください。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        If TabControl.SelectedIndex = 1 And g_DanMax = 0 Then
            MessageBox.Show("「置換設定(段)」にはデータがありません。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        If TabControl.SelectedIndex = 2 And g_JiMax = 0 Then
            MessageBox.Show("「置換設定(字)」にはデータがありません。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        Dim StRow As Integer = 0
        Dim EndRow As Integer = 0
        Dim Slctrow As Integer = 0
        Dim HosokuFLG As Boolean = False
        Dim Teigi As String = ""
        Dim StartSelectRow As Integer
        Try
            Dim SelectRow As Integer = 0
            Dim SelctCol As Integer = 0

            F_GetSelectDataGridRow(TabControl.SelectedIndex, SelectRow, SelctCol)
            ' The check starts from the DanJiNo value of the selected row, not from its grid
            ' index.
            StartSelectRow = g_XMLBaseDataSet.Tables(g_DataTableName(TabControl.SelectedIndex)).Rows(SelectRow).Item("DanJiNo")
            ' On the 段 tab, the data is first rebuilt into g_XMLData and the grid is redrawn, so
            ' the check sees the current edits.
            If TabControl.SelectedIndex = 1 Then
                '********************************************************************
                '  置換設定（段）
                '********************************************************************
                Call F_MakeXMLDanJiData()     '段のデータをg_XMLData形式に変換して、g_XMLData()へ
                Call F_ViewGridDanJi(1, 0, 0, 0, False, -1) '段
            End If
        Catch ex As Exception
            MessageBox.Show("選択行の取得に失敗しました。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End Try
        Try
            Do
                ' A False result means a problem was found. F_CheckBunpo then fills StRow and
                ' EndRow with the rows to highlight, Teigi with the message text, and HosokuFLG to
                ' say whether a check text file can be offered.
                If F_CheckBunpo(g_CheckFile, TabControl.SelectedIndex, False, StartSelectRow, Teigi, StRow, EndRow, Slctrow, HosokuFLG) = False Then
                    Dim R As Integer
                    Dim i As Integer

                    ' The replace form is disabled while the problem is shown, and re-enabled
                    ' after the loop or in the handler.
                    If g_ReplaceFormFlG Then
                        g_frmRep.Enabled = False
                    End If
                    If TabControl.SelectedIndex = 1 Then
                        DanDGV.CurrentCell = DanDGV(0, StRow)
                        For R = StRow To EndRow
                            ' The 段 grid has columns 0–5 selected and the 字 grid has columns 0–4,
                            ' matching their different column counts.
                            For i = 0 To 5
                                DanDGV(i, R).Selected = True
                            Next i
                        Next R
                    Else
                        JiDGV.CurrentCell = JiDGV(0, StRow)
                        For R = StRow To EndRow
                            For i = 0 To 4
                                JiDGV(i, R).Selected = True
                            Next i
                        Next R
                    End If
                    Dim MesErr As DialogResult
                    ' With HosokuFLG set, the message asks Yes/No, and Yes opens g_CheckFile in
                    ' the text editor.
                    If HosokuFLG Then
                        If Teigi <> "" Then
                            MesErr = MessageBox.Show(Teigi, g_AppliTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation)
                            If MesErr = Windows.Forms.DialogResult.Yes Then
                                'チェック用テキストファイルがあれば表示する
                                Call F_OpenTextEditor(g_CheckFile)
                            End If
                        End If
                    Else
                        If Teigi <> "" Then
                            MessageBox.Show(Teigi, g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        End If
                    End If
                    Exit Do
                Else
                    Dim DanJiText As String
                    If TabControl.SelectedIndex = 1 Then
                        DanJiText = "段"
                    Else
                        DanJiText = "字"
                    End If
                    ' If the check started below the top and found nothing, the user can restart
                    ' from the top. Setting StartSelectRow to -1 and jumping to STARTCHECK, which
                    ' sits at the end of the loop, runs the check again. For example, starting at
                    ' DanJiNo 5 with no problem below, answering Yes reruns from -1, and the
                    ' second clean pass just reports and exits.
                    If StartSelectRow > 0 Then
                        Dim MesParts As DialogResult
                        MesParts = MessageBox.Show("「置換設定(" & DanJiText & ")」にチェック箇所はありませんでした。" & vbCrLf & "もう一度、先頭行からチェックしますか？", g_AppliTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Information)
                        If MesParts = Windows.Forms.DialogResult.Yes Then StartSelectRow = -1 : GoTo STARTCHECK
                    Else
                        MessageBox.Show("「置換設定(" & DanJiText & ")」にチェック箇所はありませんでした。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Do
                    End If
                    ' Reached when the user declines the restart.
                    Exit Do
                End If
STARTCHECK:
            Loop
            If g_ReplaceFormFlG Then
                g_frmRep.Enabled = True
            End If
        Catch ex As Exception
            If g_ReplaceFormFlG Then
                g_frmRep.Enabled = True
            End If
            MessageBox.Show("チェックの処理に失敗しました。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

    End Sub
    ''' <summary>
    ''' Shows the filter form modally and disposes it once it closes.
    ''' </summary>
    Private Sub MakeFilterMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MakeFilterMenu.Click
        'フィルタの作成
        Try
            Dim frm As frmMakeFilter

            frm = New frmMakeFilter
            frm.ShowDialog()
            frm.Dispose()
            frm = Nothing
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' If the user cancels or saving fails, closing is cancelled. Otherwise End terminates the
    ''' whole process at once.
    ''' </summary>
    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        'コントロールボタンが押された時
        If Not F_SaveKakunin(1) Then
            e.Cancel = True
        Else
            End
        End If
    End Sub
    ''' <summary>
    ''' With ModeFlg 1, asks Yes/No/Cancel whether to save: Yes saves and returns the save result,
    ''' No returns True, Cancel returns False. With ModeFlg 2, asks Yes/No whether to discard: Yes
    ''' returns True and No returns False. With no XML file loaded, returns True without asking.
    ''' </summary>
    Public Function F_SaveKakunin(ByVal ModeFlg As Integer) As Boolean
        'ModeFlg = 1は「保存してもいいですか？」
        'ModeFlg = 2は「消去してもいいですか？」
        'F_SaveKakunin = True ならば保存（消去）してもよい
        Try
            Dim BtnStyle As MessageBoxButtons
            Dim ErrMessage As String = ""
            Dim Mes As String = ""
            Dim Result As DialogResult

            BtnStyle = MessageBoxButtons.YesNo
            If g_XMLFileName <> "" Then
                '保存すべきか
                If ModeFlg = 1 Then
                    Mes = "現在設定中の内容を保存しますか？"
                    BtnStyle = MessageBoxButtons.YesNoCancel
                ElseIf ModeFlg = 2 Then
                    Mes = "現在設定中の内容を消去してよろしいですか？"
                    BtnStyle = MessageBoxButtons.YesNo
                End If
                ' Any ModeFlg other than 1 or 2 leaves Mes empty, so the method returns True with
                ' no prompt.
                If Mes = "" Then Return True
                Result = MessageBox.Show(Mes, g_AppliTitle, BtnStyle, MessageBoxIcon.Exclamation)
                If Result = Windows.Forms.DialogResult.Yes Then
                    '保存してもよい
                    If ModeFlg = 1 Then
                        '保存する
                        If g_B2XFileName = "新規" Or F_ExistFile(g_B2XFileName, True) = False Then
                            If Not F_SaveB2XFile(False, ErrMessage) Then
                                If ErrMessage <> "" Then
                                    MessageBox.Show(ErrMessage, g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                End If
                                ' A failed save, or one the user stopped, returns False, which
                                ' keeps the form open when closing.
                                Return False
                            End If
                        Else
                            If Not F_SaveB2XFile(True, ErrMessage) Then
                                If ErrMessage <> "" Then
                                    MessageBox.Show(ErrMessage, g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                End If
                                Return False
                            End If
                        End If
                    End If
                    Return True
                ElseIf Result = Windows.Forms.DialogResult.No Then
                    '保存してはいけない
                    If ModeFlg = 1 Then
                        '保存せずにインポートファイルを保存終了ならば、終了してもよい
                        Return True
                    ElseIf ModeFlg = 2 Then
                        '消去してはいけない
                        Return False
                    End If
                ElseIf Result = Windows.Forms.DialogResult.Cancel Then
                    Return False
                End If
                Return True
            Else
                Return True
            End If
        Catch ex As Exception
            ' An exception returns False, which also blocks closing.
            Return False
        End Try
    End Function
    ''' <summary>
    ''' OverwriteFlg True overwrites g_B2XFileName; False asks for a name. On failure it returns False
    ''' with ErrMessage set, or with ErrMessage empty when the user stops at a prompt.
    ''' </summary>
    Public Function F_SaveB2XFile(ByVal OverwriteFlg As Boolean, ByRef ErrMessage As String) As Boolean
        'OverwriteFlg=trueならば、テンプレート名を付けないで保存
        'OverwriteFlg=falseならば、SaveFileDlgでテーブル名をもらって保存
        '保存できなければF_SaveB2XFile = falseで返す
        '      b2xファイルの保存　
        'ユーザーが設定した内容をb2xファイルに上書き保存をする。
        ErrMessage = ""
        ' ResultMes first holds the answer about keeping uneditable tags, and is later passed to
        ' F_SaveB2XAllFile.
        Dim ResultMes As DialogResult
        Dim R As DialogResult
        Dim SaveFileName As String = ""
        Try
            Dim tempFile As String
            ' When grammar errors or unset entries exist, answering No returns False with an empty
            ' ErrMessage, so callers show nothing.
            If F_CheckBunpoError() = False Then
                ResultMes = MessageBox.Show( _
                    "設定内容に文法エラーもしくは、未設定の箇所があります。" & vbCrLf & "このまま保存しますか？", _
                    g_AppliTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation)
                If ResultMes = Windows.Forms.DialogResult.No Then Return False
            End If
            If g_NonTagFLG = True Then
                '非表示タグがある
                ResultMes = MessageBox.Show("元の変換テーブルに記述されていた" & vbCrLf & "編集不可能なタグも保存しますか？", g_AppliTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation)
            Else
                ' With no hidden tags, the hidden-tag answer is fixed to No for F_SaveB2XAllFile.
                ResultMes = Windows.Forms.DialogResult.No
            End If
            If OverwriteFlg = False Then
                With SaveFileDialog
                    .FileName = ""
                    .Filter = "b2xファイル(*.b2x)|*.b2x"
                    .Title = "変換テーブルファイル名の指定"
                    .FilterIndex = 1
                    R = .ShowDialog()
                    ' Cancel in the dialog returns False silently.
                    If R = Windows.Forms.DialogResult.Cancel Then
                        Return False
                    ElseIf R = Windows.Forms.DialogResult.OK Then
                        SaveFileName = .FileName
                    End If
                End With
            Else
                SaveFileName = g_B2XFileName
            End If

            '既にテーブル（b2xファイル）が存在するならば
            If F_ExistFile(SaveFileName, True) Then
                tempFile = ""
                F_GetTempFile(g_DefaultTempPath & F_GetFileName(SaveFileName), tempFile)
                F_CopyFile(SaveFileName, tempFile, True)
                'もとのテーブル（b2xファイル）を削除する
                If F_DeleteFile(SaveFileName, False) = False Then
                    ErrMessage = "設定ファイルを保存できませんでした。" & vbCrLf & "ファイルが書き込み可能か確認してください。"
                    Return False
                End If
                F_CopyFile(tempFile, SaveFileName, True)
            Else
                'テーブルを新規作成する
                If F_MakeFile(SaveFileName) = False Then
                    ErrMessage = "設定ファイルを保存できませんでした。" & vbCrLf & "フォルダが書き込み可能か確認してください。"
                    Return False
                End If
                F_DeleteFile(SaveFileName, True)
            End If
            '進行状況バー表示
            Me.TopMost = True
            ' 最前面にする
            Me.TopMost = False
            ' 常に最前面を解除する
            g_frmProgress = New frmProgress
            ' The progress dialog is owned by this form and is centred on the screen, with 12
            ' passed to F_PROGRESSopen along with the title.
            g_frmProgress.StartPosition = FormStartPosition.CenterScreen
            AddOwnedForm(g_frmProgress)
            g_frmProgress.Height = 150
            g_frmProgress.LabelText = "保存中"
            g_frmProgress.Show()

            'プログレス・ダイアログは最前面
            g_frmProgress.TopMost = True
            ' 最前面にする
            g_frmProgress.TopMost = False
            ' 常に最前面を解除する

            'プログレス・ダイアログのタイトル設定
            g_frmProgress.F_PROGRESSopen("保存中", 12)
            ' Refreshing and DoEvents let the dialog paint before the long write starts.
            g_frmProgress.Refresh()
            Application.DoEvents()

            ' The main form is disabled during the write and re-enabled in Finally.
            Me.Enabled = False

            g_frmProgress.F_ViewProgBar("")


            ' F_SaveB2XAllFile does the writing. ResultMes tells it whether to keep hidden tags,
            ' and ErrMessage carries its failure text.
            If F_SaveB2XAllFile(SaveFileName, ResultMes, ErrMessage) = False Then
                Return False
            End If

            '終了(キャンセル)
            g_frmProgress.F_ViewProgBar("")

            ' g_gblnCancelFlag set during the write turns success into False.
            If g_gblnCancelFlag Then
                Return False
            End If

        Catch ex As Exception
            ErrMessage = "保存処理が正常に終了しませんでした。"
            Return False
        Finally
            ' Finally runs on every return, including the early ones. It fills the bar, re-enables
            ' the form, and closes the progress dialog if one exists.
            If g_frmProgress IsNot Nothing Then
                g_frmProgress.ProgBar.Value = g_frmProgress.ProgBar.Maximum
                g_frmProgress.Refresh()
            End If
            Application.DoEvents()

            Me.TopMost = True
            Me.TopMost = False
            Me.Enabled = True

            ' A cancel resets the flag and replaces ErrMessage with the interruption message, so
            ' the caller shows it.
            If g_gblnCancelFlag Then
                'キャンセルされた
                g_gblnCancelFlag = False
                ErrMessage = "保存処理を中断しました。"
            End If

            If g_frmProgress IsNot Nothing Then
                RemoveOwnedForm(g_frmProgress)
                g_frmProgress.Close()
            End If
        End Try
        ' Reached only on success. Recording the path here makes the next Save overwrite this
        ' file, and the title is updated to match.
        g_B2XFileName = SaveFileName
        Call F_SetTitleName(2, g_XMLFileName, g_B2XFileName)
        Return True
    End Function
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim Tmp As String
        ' Any other process already owning the mutex named "B2-xmlUTL" makes WaitOne(0) fail at
        ' once, so a second instance ends.
        objMutex = New Mutex(False, "B2-xmlUTL")

        If Not objMutex.WaitOne(0, False) Then
            MessageBox.Show("既に起動しています", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End
        End If
        ' Paths are set first because the checks below use g_ActivePerlPath and g_MYBasePath. Each
        ' failed check ends the process with End.
        Call F_MYBasePathSet()
        Call F_FNAMESet()


        Call F_GetActivePerlPath(g_ActivePerlPath)
        g_PerlPath = g_ActivePerlPath

        If Not F_CheckSecurity() Then
            MessageBox.Show("セキュリティに問題があります。" & vbCrLf & _
                            "B2-xmlUTLが正しくインストールされているか確認してください。", _
                            g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End
        End If

        If Not F_ExistFile(g_ActivePerlPath, True) Then
            MessageBox.Show("ActivePerl が正常にインストールされていないため、実行できません。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End
        End If

        Tmp = ""
        If Not F_CheckAppliFile(g_ActivePerlPath, g_MYBasePath, Tmp) Then
            MessageBox.Show("B2-xmlUTLに必要なファイルが足りません。" & vbCrLf & _
                            "B2-xmlUTLが正しくインストールされているか確認してください。", _
                            g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End
        End If


        '起動時はまず、テンプレートを空の状態にするべき
        'テンプレートがカラであることを確認してから
        'もしカラならば、起動出来たら、一時フォルダを削除する。
        '念のため、一時フォルダをカラにする
        Call F_DeleteDirectory(g_B2xmlUTLTempFolder)
        ' The temp folder is deleted and recreated so every run starts with it empty.
        Call F_MakeFolder(g_B2xmlUTLTempFolder)

        'セットファイル読込
        Call F_LoadMCLFile()

        ' Clears the saved replace-form values from the last run.
        My.Settings.Replace_MCB2FileValue = ""
        My.Settings.Replace_TextValue = ""

        ' The data set tables must exist before F_SetMainDefault clears the grids bound to them.
        Call F_MakeDataSetTable()

        Call F_SetMainDefault(0)
        '**************************************************************************************************
        '* フォームの初期位置を設定する
        '**************************************************************************************************

        Dim WPoint As Point

        ' Places the replace form just right of the main form, clamped to the working area using
        ' its width of 471. For example, with X=100 and Width=800, X becomes 900; on a 1280-wide
        ' area, 900+471 is not less than 1280, so X becomes 809.
        WPoint = Me.Location
        WPoint.X = WPoint.X + Me.Width
        If WPoint.X + 471 < Screen.GetWorkingArea(Me).Width Then
            My.Settings.Replace_FormLocation = WPoint
        Else
            WPoint.X = Screen.GetWorkingArea(Me).Width - 471   '471はReplaceFormの初期幅(Widthを取るのは面倒だから)
            My.Settings.Replace_FormLocation = WPoint
        End If

    End Sub
    ''' <summary>
    ''' ClearMode 0 also forgets the XML and table file names and resets the title. Any other value
    ''' only resets the data and grids. Returns False on exception.
    ''' </summary>
    Public Function F_SetMainDefault(ByVal ClearMode As Short) As Boolean
        'ClearMode=0の時は変数のクリア=1
        Try

            If ClearMode = 0 Then
                g_XMLFileName = ""
                g_B2XFileName = ""
                g_NonTagFLG = False
                Call F_SetTitleName(0, g_XMLFileName, g_B2XFileName)
            End If

            'TABを基本設定に切り替え
            TabControl.SelectedIndex = 0

            ' After this, the arrays keep only slot 0, which F_ViewGridKihon treats as empty.
            g_XCn = -1
            'XMLデータ()クリア
            ReDim g_XMLData(0)
            ReDim g_DanNo(0)
            ReDim g_JINo(0)

            ReDim g_XMLDataKari(0) '消そうとしているタグの包含タグ
            ReDim g_B2xTableData(0)

            '段分離・字分離の対称を破棄
            g_DanMax = 0
            g_JiMax = 0
            g_ALLKaisoNAMEList.Clear()

            '画面の全ての段を表示
            F_ClearDataGridView(0)
            ' Clears all three grids: base (0), 段 (1) and 字 (2).
            F_ClearDataGridView(1)
            F_ClearDataGridView(2)

            '未使用のタグをクリアする。
            g_UnusedKihonList.Clear()
            ' Clears the unused-tag lists and the double-click row-insert flags together with the
            ' data, so nothing from the previous file carries over.
            g_UnusedDanList.Clear()
            g_UnusedJiList.Clear()
            ' ダブルクリックによる行挿入を見逃したため追加
            g_KihonDbClickFLG = 0
            g_KihonDbClickFLG1 = 0
            g_KihonDbClickFLG2 = 0
            Return True '全てOK
        Catch ex As Exception
            Return False
        End Try


    End Function

End Class
