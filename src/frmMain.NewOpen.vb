' Loads data into the main form in one of two ways: from an XML file alone, or from a b2x
' conversion table together with an XML file. It also prepares the three data grids that these
' loads fill. Both handlers first check for unsaved work and take file names from the shared
' OpenFileDialog. They clear the current data only after every dialog succeeds, and when the XML's
' detected type number is above 2 they load a converted temporary copy instead. They then run a
' fixed chain of steps under a progress dialog while the main form is disabled; a step returning 0
' shows a message and clears the data, and a cancel flag is checked between steps. The Finally
' block always fills and closes the progress dialog, re-enables the form and resets the
' double-click flags.
Option Strict Off
Option Explicit On
Imports System.Xml
Imports System.Windows.Forms.Clipboard
Imports System.Drawing.Color
Imports System.Drawing.Drawing2D
Imports System.Char
Imports System.Array
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    '新規作成ファイル選択
    Private Sub NewMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NewMenu.Click
        ' Builds settings from an XML file alone: no b2x table is read, so the replacement data
        ' comes from the basic settings via F_SetKihonToXMLData instead of from a file.
        Dim WinTitleName As String = ""
        Dim Result As DialogResult
        Dim strConvXMLName As String
        Dim intFileType As Integer
        Dim strEncode As String
        '保存してないとき
        If F_SaveKakunin(1) = 0 Then
            ' A 0 from F_SaveKakunin stops here before any dialog opens, so the current document
            ' and its data stay untouched.
            Exit Sub
        End If
        'XMLファイル
        Try
            With OpenFileDialog
                ' Resetting FileName keeps a path left by an earlier use of this shared dialog
                ' from being preselected.
                .FileName = ""
                .Title = "XMLファイルを指定"
                .Filter = "すべてのファイル(*.*)|*.*|xmlファイル(*.xml)|*.xml|xminファイル(*.xmin)|*.xmin"
                ' FilterIndex is 1-based, so 2 selects the xml filter, the second pair in Filter.
                .FilterIndex = 2
                Result = OpenFileDialog.ShowDialog()
                If Result = DialogResult.Cancel Then
                    ' Cancelling returns before F_SetMainDefault runs, so the document already
                    ' loaded stays in place.
                    Exit Sub
                ElseIf Result = DialogResult.OK Then
                    WinTitleName = .FileName
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("XMLファイルの選択でエラーが発生しました。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End Try

        'データクリア
        Call F_SetMainDefault(0)

        'ファイル名設定
        g_XMLFileName = WinTitleName

        'xmlのコードチェック  strConvXMLName = 変換後のxmlのフルパスファイル名
        strEncode = ""
        ' Every conversion targets this same fixed name in the temp folder, so only one converted
        ' copy is in use at a time.
        strConvXMLName = g_B2xmlUTLTempFolder & "ANSIXML.xml"       'サブフォルダー名つけておくこと
        intFileType = 0
        ' intFileType and strEncode are reset just before this call; afterwards a type number
        ' above 2 selects the conversion branch, and strEncode is handed on to F_CodeConvert.
        Call F_GetFileEncodeNo(g_XMLFileName, intFileType, strEncode)
        ' Type numbers up to 2 skip conversion and the original file is read directly.
        If intFileType > 2 Then
            'コード文書変換
            '※注:b2xの対象エンコードは「Shift-JIS」のみとする。
            If F_CodeConvert(g_XMLFileName, strConvXMLName, 2, True, strEncode) = 0 Then
                ' Each conversion failure clears the data and leaves before the progress dialog is
                ' created, so there is nothing to close.
                MessageBox.Show("XMLファイルのコード変換でエラーが発生しました。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                'データクリア
                Call F_SetMainDefault(0)
                Exit Sub
            End If
            'xml置換
            If F_B2xmlRepEncoding(strConvXMLName, 2) = 0 Then
                MessageBox.Show("XMLファイルのコード変換でエラーが発生しました。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                'データクリア
                Call F_SetMainDefault(0)
                Exit Sub
            End If
            'DTDコピー
            Call F_CopyDTDFile(g_XMLFileName)
            '２回目のチェック
            If F_ChecKXMLLoad(strConvXMLName) = 0 Then
                ' A converted copy that fails F_ChecKXMLLoad is dropped and the original file is
                ' loaded, so a bad conversion falls back rather than ending the load.
                strConvXMLName = g_XMLFileName
            End If
        Else
            ' No conversion needed: the original path is loaded as is.
            strConvXMLName = g_XMLFileName
        End If

        'データ取得
        Try
            ' Turning TopMost on and straight off brings the form to the front without leaving it
            ' pinned above other windows; the same pair recurs before each message box and after
            ' the dialog closes.
            Me.TopMost = True
            Me.TopMost = False
            ' プログレスバーダイアログの作成
            g_frmProgress = New frmProgress
            g_frmProgress.StartPosition = FormStartPosition.CenterScreen
            ' As an owned form the progress dialog stays in front of the main form;
            ' RemoveOwnedForm in Finally undoes this before Close.
            Me.AddOwnedForm(g_frmProgress)
            g_frmProgress.LabelText = "XMLファイルを解析中"
            g_frmProgress.CarefulLabel.Visible = True
            g_frmProgress.Height = 217
            g_frmProgress.Show()
            g_frmProgress.TopMost = True
            g_frmProgress.TopMost = False
            ' The 9 matches the number of F_ViewProgBar calls on the path that runs to the end.
            g_frmProgress.F_PROGRESSopen("XMLファイルを解析中", 9)
            g_frmProgress.Refresh()
            ' DoEvents lets the newly shown dialog paint before the long synchronous steps below
            ' hold the UI thread.
            System.Windows.Forms.Application.DoEvents()
            '変換通知
            Me.Enabled = False
            ' The main form was disabled just above; only Finally re-enables it, and every Exit
            ' Sub in this Try passes through there.
            g_frmProgress.F_ViewProgBar("")
            'XMLファイルを読み込む
            If F_LoadXMLFile(strConvXMLName) = 0 Then
                ' The dialog is only hidden so the message box is not covered; Finally still
                ' closes it after Exit Sub.
                g_frmProgress.Visible = False
                Me.TopMost = True
                Me.TopMost = False
                MessageBox.Show("XMLファイルを読み込めませんでした。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                'データクリア
                Call F_SetMainDefault(0)
                Exit Sub
            End If
            'プログレスバー
            g_frmProgress.F_ViewProgBar("")
            ' A cancel leaves without calling F_SetMainDefault here; Finally sees the flag, clears
            ' the data and resets the flag.
            If g_gblnCancelFlag = True Then
                Exit Sub
            End If
            'XMLファイルのデータ解析
            If F_MakeXmlSetData() = 0 Then
                g_frmProgress.Visible = False
                Me.TopMost = True
                Me.TopMost = False
                MessageBox.Show("XMLファイルのデータ取得に失敗しました。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                'データクリア
                Call F_SetMainDefault(0)
                Exit Sub
            End If
            'プログレスバー
            g_frmProgress.F_ViewProgBar("")
            If g_gblnCancelFlag = True Then
                Exit Sub
            End If
            '段字データ
            If F_MakeXMLDanJiData() = 0 Then
                g_frmProgress.Visible = False
                Me.TopMost = True
                Me.TopMost = False
                MessageBox.Show("XMLファイルのデータ取得に失敗しました。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                'データクリア
                Call F_SetMainDefault(0)
                Exit Sub
            End If
            'プログレスバー
            g_frmProgress.F_ViewProgBar("")
            If g_gblnCancelFlag = True Then
                Exit Sub
            End If
            '基本設定の表示
            If F_ViewGridKihon(0, 0) = 0 Then
                g_frmProgress.Visible = False
                Me.TopMost = True
                Me.TopMost = False
                MessageBox.Show("基本設定の表示に失敗しました。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                'データクリア
                Call F_SetMainDefault(0)
                Exit Sub
            End If
            'プログレスバー
            g_frmProgress.F_ViewProgBar("")
            ' Here the basic grid is shown before F_SetKihonToXMLData builds the replacement data.
            ' The open path instead merges table data first and shows the basic grid afterwards,
            ' so keep each order when moving steps.
            If g_gblnCancelFlag = True Then
                Exit Sub
            End If
            '基本設定からXMLデータ構築（段字設定データの構築）
            If F_SetKihonToXMLData() = 0 Then
                g_frmProgress.Visible = False
                Me.TopMost = True
                Me.TopMost = False
                MessageBox.Show("置換設定データの構築に失敗しました。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                'データクリア
                Call F_SetMainDefault(0)
                Exit Sub
            End If
            'プログレスバー
            g_frmProgress.F_ViewProgBar("")
            If g_gblnCancelFlag = True Then
                Exit Sub
            End If
            '段字設定の表示（枠表示）
            If F_ViewGridDanJi(1, 0, 0, 0, True, -1) = 0 Then
                g_frmProgress.Visible = False
                Me.TopMost = True
                Me.TopMost = False
                MessageBox.Show("置換設定(段)の表示に失敗しました。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                'データクリア
                Call F_SetMainDefault(0)
                Exit Sub
            End If
            'プログレスバー
            g_frmProgress.F_ViewProgBar("")
            If g_gblnCancelFlag = True Then
                Exit Sub
            End If
            ' Grid number 1 is the 段 grid and 2 the 字 grid, the same numbering F_ClearDataGridView
            ' uses for DanDGV and JiDGV.
            If F_ViewGridDanJi(2, 0, 0, 0, True, -1) = 0 Then
                g_frmProgress.Visible = False
                Me.TopMost = True
                Me.TopMost = False
                MessageBox.Show("置換設定(字)の表示に失敗しました。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                'データクリア
                Call F_SetMainDefault(0)
                Exit Sub
            End If
            'プログレスバー
            g_frmProgress.F_ViewProgBar("")
            If g_gblnCancelFlag = True Then
                Exit Sub
            End If
            'タイトル文字設定
            Call F_SetTitleName(1, g_XMLFileName, "")
            'プログレスバー
            g_frmProgress.F_ViewProgBar("")
            ' The flag is checked even after the last step, so a cancel that arrives late still
            ' discards the finished load in Finally.
            If g_gblnCancelFlag = True Then
                Exit Sub
            End If
        Catch ex As Exception
            ' Any exception in the chain lands here and is treated like a step failure: the dialog
            ' is hidden, a generic read message is shown and the data is cleared.
            g_frmProgress.Visible = False
            MessageBox.Show("XMLファイルを読み込めませんでした。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            'データクリア
            Call F_SetMainDefault(0)
            Exit Sub
        Finally
            'プログレスバーのクローズ
            g_frmProgress.ProgBar.Value = g_frmProgress.ProgBar.Maximum()
            g_frmProgress.Refresh()
            System.Windows.Forms.Application.DoEvents()
            ''コントロール許可
            Me.Enabled = True
            ' Resetting the flag here keeps the next load from stopping at its first check.
            If g_gblnCancelFlag = True Then
                g_gblnCancelFlag = False
                Call F_SetMainDefault(0)
            End If
            Me.RemoveOwnedForm(g_frmProgress)
            g_frmProgress.Close()
            Me.TopMost = True
            Me.TopMost = False

            ' All three double-click flags are set to 1 after every attempt, successful or not.
            g_KihonDbClickFLG = 1
            g_KihonDbClickFLG1 = 1
            g_KihonDbClickFLG2 = 1
        End Try
    End Sub

    ''' <summary>
    ''' Opens an existing b2x table with its XML file. The table path is asked first, then the XML
    ''' path, and cancelling either leaves the current document untouched because data is cleared
    ''' only after both are chosen.
    ''' </summary>
    Private Sub OpenMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenMenu.Click
        Dim WinTextName As String = ""
        Dim WinTitleName As String = ""
        Dim Result As DialogResult
        Dim strConvXMLName As String
        Dim intFileType As Integer
        Dim strEncode As String

        '保存してないとき
        If F_SaveKakunin(1) = 0 Then
            Exit Sub
        End If

        ' Both prompts reuse one dialog, so FileName, Filter, Title and FilterIndex are set again
        ' for each.
        With Me.OpenFileDialog
            '文書変換ファイル
            Try
                .FileName = ""
                .Filter = "すべてのファイル(*.*)|*.*|b2xファイル(*.b2x)|*.b2x"
                .Title = "変換テーブルファイルを指定"
                .FilterIndex = 2
                'ShowDialogメソッドでダイアログを表示する
                'ユーザーが「開く」ボタンをクリックしたとき、ファイル名を表示する
                Result = OpenFileDialog.ShowDialog()
                If Result = Windows.Forms.DialogResult.Cancel Then
                    Exit Sub
                End If
                If Result = Windows.Forms.DialogResult.OK Then
                    WinTextName = .FileName
                End If
            Catch ex As Exception
                MessageBox.Show("変換テーブルファイルの選択でエラーが発生しました。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End Try

            'XMLファイル
            Try
                ' Clearing FileName stops the b2x path just picked from appearing as the XML
                ' choice.
                .FileName = ""
                .Filter = "すべてのファイル(*.*)|*.*|xmlファイル(*.xml)|*.xml|xminファイル(*.xmin)|*.xmin"
                .Title = "XMLファイルを指定"
                .FilterIndex = 2
                Result = OpenFileDialog.ShowDialog()
                If Result = Windows.Forms.DialogResult.Cancel Then
                    Exit Sub
                ElseIf Result = Windows.Forms.DialogResult.OK Then
                    WinTitleName = .FileName
                End If
            Catch ex As Exception
                MessageBox.Show("XMLファイルの選択でエラーが発生しました。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End Try
        End With

        'データクリア
        Call F_SetMainDefault(0)

        'ファイル名設定
        g_B2XFileName = WinTextName
        ' Both globals are set only after both dialogs succeed; g_B2XFileName is read later by
        ' F_LoadB2XKihon and F_LoadB2XTable.
        g_XMLFileName = WinTitleName

        'xmlのコードチェック  strConvXMLName = 変換後のxmlのフルパスファイル名
        strEncode = ""
        strConvXMLName = g_B2xmlUTLTempFolder & "ANSIXML.xml"       'サブフォルダー名つけておくこと
        intFileType = 0
        Call F_GetFileEncodeNo(g_XMLFileName, intFileType, strEncode)
        ' Same encoding handling as the new-file path: a type above 2 goes through the temp copy,
        ' which falls back to the original if it fails F_ChecKXMLLoad.
        If intFileType > 2 Then
            'コード文書変換
            '※注:b2xの対象エンコードは「Shift-JIS」のみとする。
            If F_CodeConvert(g_XMLFileName, strConvXMLName, 2, True, strEncode) = 0 Then
                MessageBox.Show("XMLファイルのコード変換でエラーが発生しました。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                'データクリア
                Call F_SetMainDefault(0)
                Exit Sub
            End If
            'xml置換
            If F_B2xmlRepEncoding(strConvXMLName, 2) = 0 Then
                MessageBox.Show("XMLファイルのコード変換でエラーが発生しました。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                'データクリア
                Call F_SetMainDefault(0)
                Exit Sub
            End If
            'DTDコピー
            Call F_CopyDTDFile(g_XMLFileName)
            '２回目のチェック
            If F_ChecKXMLLoad(strConvXMLName) = 0 Then
                strConvXMLName = g_XMLFileName
            End If
        Else
            strConvXMLName = g_XMLFileName
        End If

        'データ取得
        Try
            Me.TopMost = True
            Me.TopMost = False
            ' プログレスバーダイアログの作成
            g_frmProgress = New frmProgress
            g_frmProgress.StartPosition = FormStartPosition.CenterScreen
            Me.AddOwnedForm(g_frmProgress)
            g_frmProgress.LabelText = "XMLファイルを解析中"
            g_frmProgress.CarefulLabel.Visible = True
            g_frmProgress.Height = 217
            g_frmProgress.Show()
            g_frmProgress.TopMost = True
            g_frmProgress.TopMost = False
            ' The 14 matches the number of F_ViewProgBar calls on the path that runs to the end.
            g_frmProgress.F_PROGRESSopen("XMLファイルを解析中", 14)
            g_frmProgress.Refresh()
            System.Windows.Forms.Application.DoEvents()
            '変換通知
            Me.Enabled = False
            g_frmProgress.F_ViewProgBar("")
            'XMLファイルを読み込む
            If F_LoadXMLFile(strConvXMLName) = 0 Then
                g_frmProgress.Visible = False
                Me.TopMost = True
                Me.TopMost = False
                MessageBox.Show("XMLファイルを読み込めませんでした。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                'データクリア
                Call F_SetMainDefault(0)
                Exit Sub
            End If
            'プログレスバー
            g_frmProgress.F_ViewProgBar("")
            If g_gblnCancelFlag = True Then
                Exit Sub
            End If
            'XMLファイルのデータ解析
            If F_MakeXmlSetData() = 0 Then
                g_frmProgress.Visible = False
                Me.TopMost = True
                Me.TopMost = False
                MessageBox.Show("XMLファイルのデータ取得に失敗しました。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                'データクリア
                Call F_SetMainDefault(0)
                Exit Sub
            End If
            'プログレスバー
            g_frmProgress.F_ViewProgBar("")
            '=====変換テーブルファイルの段字設定データ取得
            g_frmProgress.F_PROGRESSopen("変換テーブルファイルを解析中", 0)
            ' The table is read only after the XML data exists, because the later union steps
            ' merge table data into the XML data list. F_LoadB2XKihon is given g_NonTagTableFile
            ' and g_NonTagFLG, the pair the prompt after End Try reads.
            If g_gblnCancelFlag = True Then
                Exit Sub
            End If
            '置換設定の基本情報を取得する(タグ、属性)・ノンタグデータの発生
            If F_LoadB2XKihon(g_B2XFileName, g_NonTagTableFile, g_NonTagFLG) = 0 Then
                g_frmProgress.Visible = False
                Me.TopMost = True
                Me.TopMost = False
                MessageBox.Show("変換テーブルファイルの取得に失敗しました。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                'データクリア
                Call F_SetMainDefault(0)
                Exit Sub
            End If
            'プログレスバー
            g_frmProgress.F_ViewProgBar("")
            ' Unlike the new-file path, 段字 data is built only after the table's basic settings
            ' have been loaded.
            If g_gblnCancelFlag = True Then
                Exit Sub
            End If
            '置換設定の段字データの解析
            If F_MakeXMLDanJiData() = 0 Then
                g_frmProgress.Visible = False
                Me.TopMost = True
                Me.TopMost = False
                MessageBox.Show("変換テーブルファイルのデータ解析に失敗しました。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                'データクリア
                Call F_SetMainDefault(0)
                Exit Sub
            End If
            'プログレスバー
            g_frmProgress.F_ViewProgBar("")
            ' F_LoadB2XTable fills g_B2xTableData, which the two union steps and F_AddUnusedTable
            ' then read in that order.
            If g_gblnCancelFlag = True Then
                Exit Sub
            End If
            '=====変換テーブルファイルの置換設定データ取得
            '置換設定の基本情報を取得する
            If F_LoadB2XTable(g_B2XFileName, g_B2xTableData) = 0 Then
                g_frmProgress.Visible = False
                Me.TopMost = True
                Me.TopMost = False
                MessageBox.Show("変換テーブルファイルのデータ解析に失敗しました。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                'データクリア
                Call F_SetMainDefault(0)
                Exit Sub
            End If
            'プログレスバー
            g_frmProgress.F_ViewProgBar("")
            If g_gblnCancelFlag = True Then
                Exit Sub
            End If
            'XMLのデータリストにテーブルの段字データを統合する
            If F_UnionXMLTableDan(g_B2xTableData) = 0 Then
                g_frmProgress.Visible = False
                Me.TopMost = True
                Me.TopMost = False
                MessageBox.Show("置換設定(段)データの解析に失敗しました。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                'データクリア
                Call F_SetMainDefault(0)
                Exit Sub
            End If
            'プログレスバー
            g_frmProgress.F_ViewProgBar("")
            If g_gblnCancelFlag = True Then
                Exit Sub
            End If
            If F_UnionXMLTableJI(g_B2xTableData) = 0 Then
                g_frmProgress.Visible = False
                Me.TopMost = True
                Me.TopMost = False
                MessageBox.Show("置換設定(字)データの解析に失敗しました。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                'データクリア
                Call F_SetMainDefault(0)
                Exit Sub
            End If
            'プログレスバー
            g_frmProgress.F_ViewProgBar("")
            ' Next, the Or keeps a True already set by F_LoadB2XKihon: if F_AddUnusedTable returns
            ' False, True Or False stays True and the prompt still appears.
            If g_gblnCancelFlag = True Then
                Exit Sub
            End If
            'ノンタグファイルをデータリストに統合する
            g_NonTagFLG = F_AddUnusedTable(g_NonTagTableFile, g_B2xTableData) Or g_NonTagFLG
            'プログレスバー
            g_frmProgress.F_ViewProgBar("")
            ' Recolouring runs from 0 to g_DanMax for grid 1 and from 0 to g_JiMax for grid 2,
            ' after both unions have run.
            If g_gblnCancelFlag = True Then
                Exit Sub
            End If
            'テーブルの色解除
            If F_RefreshColorBetween(0, g_DanMax, 1, 0) = 0 Then
                g_frmProgress.Visible = False
                Me.TopMost = True
                Me.TopMost = False
                MessageBox.Show("置換設定(段)データの解析に失敗しました。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                'データクリア
                Call F_SetMainDefault(0)
                Exit Sub
            End If
            'プログレスバー
            g_frmProgress.F_ViewProgBar("")
            If g_gblnCancelFlag = True Then
                Exit Sub
            End If
            If F_RefreshColorBetween(0, g_JiMax, 2, 0) = 0 Then
                g_frmProgress.Visible = False
                Me.TopMost = True
                Me.TopMost = False
                MessageBox.Show("置換設定(字)データの解析に失敗しました。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                'データクリア
                Call F_SetMainDefault(0)
                Exit Sub
            End If
            'プログレスバー
            g_frmProgress.F_ViewProgBar("")
            If g_gblnCancelFlag = True Then
                Exit Sub
            End If

            '基本設定の表示
            If F_ViewGridKihon(0, 0) = 0 Then
                g_frmProgress.Visible = False
                Me.TopMost = True
                Me.TopMost = False
                MessageBox.Show("基本設定の表示に失敗しました。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                'データクリア
                Call F_SetMainDefault(0)
                Exit Sub
            End If
            'プログレスバー
            g_frmProgress.F_ViewProgBar("")
            If g_gblnCancelFlag = True Then
                Exit Sub
            End If
            '段字設定の表示
            If F_ViewGridDanJi(1, 0, 0, 0, True, -1) = 0 Then
                g_frmProgress.Visible = False
                Me.TopMost = True
                Me.TopMost = False
                MessageBox.Show("置換設定(段)の表示に失敗しました。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                'データクリア
                Call F_SetMainDefault(0)
                Exit Sub
            End If
            'プログレスバー
            g_frmProgress.F_ViewProgBar("")
            If g_gblnCancelFlag = True Then
                Exit Sub
            End If
            If F_ViewGridDanJi(2, 0, 0, 0, True, -1) = 0 Then
                g_frmProgress.Visible = False
                Me.TopMost = True
                Me.TopMost = False
                MessageBox.Show("置換設定(字)の表示に失敗しました。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                'データクリア
                Call F_SetMainDefault(0)
                Exit Sub
            End If
            'プログレスバー
            g_frmProgress.F_ViewProgBar("")
            If g_gblnCancelFlag = True Then
                Exit Sub
            End If
            'タイトル文字設定
            Call F_SetTitleName(2, g_XMLFileName, g_B2XFileName)
            'プログレスバー
            g_frmProgress.F_ViewProgBar("")
            If g_gblnCancelFlag = True Then
                Exit Sub
            End If
        Catch ex As Exception
            g_frmProgress.Visible = False
            ' The message names both files because the failing step may belong to either half of
            ' the load.
            MessageBox.Show("変換テーブルファイルとXMLファイルを読み込めませんでした。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            'データクリア
            Call F_SetMainDefault(0)
            Exit Sub
        Finally
            'プログレスバーのクローズ
            g_frmProgress.ProgBar.Value = g_frmProgress.ProgBar.Maximum()
            g_frmProgress.Refresh()
            System.Windows.Forms.Application.DoEvents()
            'プログレスバーをクローズする
            Me.TopMost = True
            Me.TopMost = False
            ''コントロール許可
            Me.Enabled = True
            If g_gblnCancelFlag = True Then
                g_gblnCancelFlag = False
                Call F_SetMainDefault(0)
            End If
            Me.RemoveOwnedForm(g_frmProgress)
            g_frmProgress.Close()
            ' DanDGV and JiDGV are repainted after the dialog closes, on every exit path.
            Me.DanDGV.Refresh()
            Me.JiDGV.Refresh()

            g_KihonDbClickFLG = 1
            g_KihonDbClickFLG1 = 1
            g_KihonDbClickFLG2 = 1
        End Try

        ' Reached only when the Try block runs to its end. Every Exit Sub inside it, the Catch's
        ' included, leaves after Finally, so a failed or cancelled load never shows this prompt.
        ' When the block completes, g_NonTagFLG tells whether F_LoadB2XKihon or F_AddUnusedTable
        ' found lines that match nothing.
        If g_NonTagFLG = True Then
            Result = MessageBox.Show("XMLファイルに存在しないタグは、画面に表示できないため編集できません。" & vbCrLf & _
                                     "ただし、保存時にテーブルの最後に付加することができます。" & vbCrLf & _
                                     "編集できないタグを表示しますか？", g_AppliTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation)
            ' vbYes has the value 6, the same as DialogResult.Yes, and with Option Strict Off this
            ' comparison compiles without a cast.
            If Result = vbYes Then
                ' F_OpenTextEditor opens the non-tag table file filled during loading, so the user
                ' can see the lines that cannot be edited on screen.
                Call F_OpenTextEditor(g_NonTagTableFile)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Binds grid TabNo (0 BaseDGV, 1 DanDGV, 2 JiDGV) to table g_DataTableName(TabNo) in
    ''' g_XMLBaseDataSet, sets its columns, then removes every row. Any exception returns False; a
    ''' column name missing from the table gives Nothing and throws before Rows.Clear runs.
    ''' </summary>
    Public Function F_ClearDataGridView(ByVal TabNo As Integer) As Boolean
        'グリッドクリア
        Try
            ' A TabNo other than 0, 1 or 2 matches no Case, so only the row clearing below runs
            ' for it.
            Select Case TabNo
                Case 0
                    Me.BaseDGV.DataSource = g_XMLBaseDataSet.Tables(g_DataTableName(TabNo))
                    ' Sorting is turned off on each column so a header click cannot reorder the
                    ' rows.
                    BaseDGV.Columns("タグ").SortMode = DataGridViewColumnSortMode.NotSortable
                    BaseDGV.Columns("段/字").SortMode = DataGridViewColumnSortMode.NotSortable
                    BaseDGV.Columns("終了タグ").SortMode = DataGridViewColumnSortMode.NotSortable
                    ' Widths are laid out for a 610-pixel grid, and only タグ takes the difference.
                    ' For a grid 810 wide, タグ gets 350 + 200 = 550 beside the two fixed 120
                    ' columns.
                    BaseDGV.Columns("タグ").Width = 350 + (BaseDGV.Width - 610)
                    BaseDGV.Columns("段/字").Width = 120
                    BaseDGV.Columns("終了タグ").Width = 120
                    BaseDGV.Columns("段/字").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                    BaseDGV.Columns("終了タグ").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter

                Case 1
                    Me.DanDGV.DataSource = g_XMLBaseDataSet.Tables(g_DataTableName(TabNo))
                    DanDGV.Columns("ツリー構造").SortMode = DataGridViewColumnSortMode.NotSortable
                    DanDGV.Columns("階層利用").SortMode = DataGridViewColumnSortMode.NotSortable
                    DanDGV.Columns("内容").SortMode = DataGridViewColumnSortMode.NotSortable
                    DanDGV.Columns("属性").SortMode = DataGridViewColumnSortMode.NotSortable
                    DanDGV.Columns("ブロック").SortMode = DataGridViewColumnSortMode.NotSortable
                    DanDGV.Columns("置換文字列").SortMode = DataGridViewColumnSortMode.NotSortable
                    ' DanJiNo and XMLNo stay in the table but are hidden from view.
                    DanDGV.Columns("DanJiNo").Visible = False
                    DanDGV.Columns("XMLNo").Visible = False
                    ' The width over 610 is split 0.35, 0.2, 0.2 and 0.25 across four columns,
                    ' which sums to 1. At 810 wide the extra 200 gives ツリー構造 220, 内容 90, 属性 130
                    ' and 置換文字列 170; under Option Strict Off the Double results are converted to
                    ' Integer.
                    DanDGV.Columns("ツリー構造").Width = 150 + (DanDGV.Width - 610) * 0.35
                    DanDGV.Columns("階層利用").Width = 90
                    DanDGV.Columns("内容").Width = 50 + (DanDGV.Width - 610) * 0.2
                    DanDGV.Columns("属性").Width = 90 + (DanDGV.Width - 610) * 0.2
                    DanDGV.Columns("ブロック").Width = 70
                    DanDGV.Columns("置換文字列").Width = 120 + (DanDGV.Width - 610) * 0.25

                Case 2
                    Me.JiDGV.DataSource = g_XMLBaseDataSet.Tables(g_DataTableName(TabNo))
                    JiDGV.Columns("タグ").SortMode = DataGridViewColumnSortMode.NotSortable
                    JiDGV.Columns("内容").SortMode = DataGridViewColumnSortMode.NotSortable
                    JiDGV.Columns("属性").SortMode = DataGridViewColumnSortMode.NotSortable
                    JiDGV.Columns("ブロック").SortMode = DataGridViewColumnSortMode.NotSortable
                    JiDGV.Columns("置換文字列").SortMode = DataGridViewColumnSortMode.NotSortable
                    JiDGV.Columns("DanJiNo").Visible = False
                    JiDGV.Columns("XMLNo").Visible = False
                    ' Here the extra is split 0.4, 0.2 and 0.4. At 810 wide, タグ and 置換文字列 get 260
                    ' each and 属性 gets 130; a grid narrower than 610 makes the extra negative and
                    ' shrinks these columns.
                    JiDGV.Columns("タグ").Width = 180 + (JiDGV.Width - 610) * 0.4
                    JiDGV.Columns("内容").Width = 50
                    JiDGV.Columns("属性").Width = 90 + (JiDGV.Width - 610) * 0.2
                    JiDGV.Columns("ブロック").Width = 70
                    JiDGV.Columns("置換文字列").Width = 180 + (JiDGV.Width - 610) * 0.4
            End Select

            ' Rows are cleared after binding, so the bound grid empties along with its table while
            ' the columns and settings above remain.
            g_XMLBaseDataSet.Tables(g_DataTableName(TabNo)).Rows.Clear()
            F_ClearDataGridView = True
        Catch ex As Exception
            F_ClearDataGridView = False
        End Try
    End Function

End Class
