''' <summary>
''' A dialog for editing the attributes of one grid row. On load it fills a checked list from the
''' row's tab-separated candidate attributes (F13_ZokuseiNaiyo) and ticks those already stored in
''' F7_Zokusei. On Set it joins the ticked items back into a tab-separated string and writes it to
''' the record, resetting the cell colour if the record has one, then closes. The caller must set
''' DanJI and RowIndex before showing the form, because both handlers use them to pick the data
''' table and row. Shared state is the global dataset, the g_XMLData records, the cancel flag and
''' g_frmProgress.
''' </summary>
Public Class frmAttri
    Public RowIndex As Integer
    ''' <summary>
    ''' Level selector: 1 or 2. It picks the table through g_DataTableName and, in SetButton_Click,
    ''' whether g_DanNo or g_JINo maps DanJiNo to a record. Load does nothing for any other value.
    ''' </summary>
    Public DanJI As Integer

    Private Sub frmAttri_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Runs on every close path, so control always returns to the main form.
        Call frmMain.Focus()
    End Sub

    Private Sub frmAttri_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '$タグが２行目以降なら、属性も登録してあれば同じチェックボックスにチェックする
        If DanJI <> 1 And DanJI <> 2 Then Exit Sub
        ' A negative RowIndex leaves the list empty.
        If RowIndex < 0 Then Exit Sub
        Dim XMLBaseTable As DataTable
        Dim XMLBaseRow As DataRow
        Dim XMLNo As Integer
        Dim sZokuseiNaiyou As String
        Dim sZokusei As String
        Dim ZokuseiNaiyouSplited() As String
        Dim zi As Integer
        Dim ti As Integer
        Try
            XMLBaseTable = g_XMLBaseDataSet.Tables(g_DataTableName(DanJI))
            XMLBaseRow = XMLBaseTable.Rows(RowIndex)
            ' Load reads the record index straight from the row's XMLNo column, while Set maps
            ' DanJiNo through g_DanNo or g_JINo.
            XMLNo = XMLBaseRow("XMLNo")
            Attri_CheckList.Items.Clear()
            sZokuseiNaiyou = g_XMLData(XMLNo).F13_ZokuseiNaiyo
            ' Split of an empty string yields one empty element, so a record with no candidates
            ' shows a single blank item.
            ZokuseiNaiyouSplited = Split(sZokuseiNaiyou, vbTab)
            sZokusei = g_XMLData(XMLNo).F7_Zokusei
            For zi = 0 To UBound(ZokuseiNaiyouSplited)
                Attri_CheckList.Items.Add(ZokuseiNaiyouSplited(zi))
            Next
            ZokuseiNaiyouSplited = Split(sZokusei, vbTab)
            For zi = 0 To UBound(ZokuseiNaiyouSplited)
                ' Each stored attribute ticks only the first matching item. Stored attributes that
                ' are not among the candidates get no tick and are lost on Set, which rebuilds the
                ' value from ticked items only.
                For ti = 0 To Attri_CheckList.Items.Count - 1
                    If ZokuseiNaiyouSplited(zi) = Attri_CheckList.Items(ti).ToString Then
                        Attri_CheckList.SetItemChecked(ti, True)
                        Exit For
                    End If
                Next
            Next
        Catch ex As Exception
            MessageBox.Show("属性を読み込めませんでした。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ' Disabling Set stops a list that was only partly loaded from overwriting the stored
            ' attributes.
            SetButton.Enabled = False
        End Try
    End Sub

    Private Sub SetButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SetButton.Click
        Dim RowNo As Integer
        Dim sZokuseiNaiyou As String
        Dim sZokusei As String
        Dim XMLBaseTable As DataTable
        Dim XMLBaseRow As DataRow
        Dim DanJINo As Integer
        Dim XMLNo As Integer
        Dim sanaume As String

        sZokuseiNaiyou = ""
        sZokusei = ""

        Try
            ' Toggling TopMost brings this form to the front without keeping it above other
            ' windows.
            TopMost = True
            TopMost = False

            g_frmProgress = New frmProgress
            g_frmProgress.StartPosition = FormStartPosition.CenterScreen
            AddOwnedForm(g_frmProgress)

            With g_frmProgress
                .Height = 150
                .LabelText = "同一タグ、属性のチェック中"
                .Show()
                .TopMost = True
                .TopMost = False
                .F_PROGRESSopen("同一タグ、属性のチェック中", 4)
                .Refresh()
                System.Windows.Forms.Application.DoEvents()
            End With

            Enabled = False

            'ステータスバー設定（プログレスバー）
            g_frmProgress.F_ViewProgBar("")

            XMLBaseTable = g_XMLBaseDataSet.Tables(g_DataTableName(DanJI))
            XMLBaseRow = XMLBaseTable.Rows(RowIndex)
            DanJINo = XMLBaseRow("DanJiNo")

            'ステータスバー設定（プログレスバー）
            g_frmProgress.F_ViewProgBar("")

            '中止処理
            If g_gblnCancelFlag = True Then
                ' Exit Sub still runs Finally, which closes the progress form, clears the cancel
                ' flag and closes the dialog, so a cancel discards the edit.
                Exit Sub
            End If

            ' For example, ticking "A" and "C" gives sZokusei "A<tab>C" and sZokuseiNaiyou "A C".
            For RowNo = 0 To Attri_CheckList.Items.Count - 1
                If Attri_CheckList.GetItemChecked(RowNo) Then
                    If sZokuseiNaiyou = "" Then
                        sZokuseiNaiyou = Attri_CheckList.Items(RowNo).ToString()
                        sZokusei = Attri_CheckList.Items(RowNo).ToString()
                    Else
                        sZokuseiNaiyou = sZokuseiNaiyou & " " & Attri_CheckList.Items(RowNo).ToString()
                        sZokusei = sZokusei & vbTab & Attri_CheckList.Items(RowNo).ToString()
                    End If
                End If
            Next

            'ステータスバー設定（プログレスバー）
            g_frmProgress.F_ViewProgBar("")

            '中止処理
            If g_gblnCancelFlag = True Then
                Exit Sub
            End If

            sZokuseiNaiyou = Trim(sZokuseiNaiyou)
            If sZokuseiNaiyou = "" Then
                sZokuseiNaiyou = "○"
            End If
            ' If nothing is ticked, an empty sZokusei is stored, which clears the attributes.
            If DanJI = 1 Then
                XMLNo = g_DanNo(DanJINo)
                g_XMLData(XMLNo).F7_Zokusei = sZokusei
                ' A non-empty cell colour triggers the colour reset, the undo-colour refresh for
                ' DanJINo and the redraw of this grid row.
                sanaume = g_XMLData(XMLNo).F16_CellColor

                'セルカラー編集
                If sanaume <> "" Then
                    'セルカラーを白に変更。アンドゥ用塗りつぶし位置も白に
                    Call F_Anaume(DanJI)
                    'アンドゥ戻し点検情報変更
                    Call F_RefreshColorBetween(DanJINo, DanJINo, 1, 0)
                    'セット！
                    Call frmMain.F_ViewGridDanJi(1, RowIndex, 2, 1, True, -1)
                End If

            ElseIf DanJI = 2 Then
                XMLNo = g_JINo(DanJINo)
                ' Same steps as level 1, except that the undo-colour refresh receives RowIndex
                ' instead of DanJINo.
                sanaume = g_XMLData(XMLNo).F16_CellColor
                g_XMLData(XMLNo).F7_Zokusei = sZokusei

                'セルカラー編集
                If sanaume <> "" Then
                    'セルカラーを白に変更。アンドゥ用塗りつぶし位置も白に
                    Call F_Anaume(DanJI)
                    'アンドゥ戻し点検情報変更
                    Call F_RefreshColorBetween(RowIndex, RowIndex, 2, 0)
                    'セット！
                    Call frmMain.F_ViewGridDanJi(2, RowIndex, 2, 1, True, -1)
                End If
            End If

            'ステータスバー設定（プログレスバー）
            g_frmProgress.F_ViewProgBar("")

            '中止処理
            If g_gblnCancelFlag = True Then
                Exit Sub
            End If
            Exit Sub

        Catch ex As Exception
            ' Hiding the progress form keeps it from covering the error message.
            g_frmProgress.Visible = False
            MessageBox.Show("属性の設定に失敗しました。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        Finally
            '操作（INPUT）を可能にする
            With g_frmProgress
                ' Fills the bar to its maximum on every path before the progress form closes.
                .ProgBar.Value = .ProgBar.Maximum
                .Refresh()
                System.Windows.Forms.Application.DoEvents()
            End With
            Me.Enabled = True
            If g_gblnCancelFlag = True Then
                ' Clearing the flag lets the next operation start without an earlier cancel still
                ' set.
                g_gblnCancelFlag = False
            End If
            RemoveOwnedForm(g_frmProgress)
            g_frmProgress.Close()
            'メインフォームを最前面に
            With frmMain
                .TopMost = True
                .TopMost = False
            End With
            ' The dialog closes after success, cancel and failure alike.
            Me.Close()
        End Try
    End Sub

    Private Sub CanButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CanButton.Click
        Me.Close()
    End Sub
End Class
