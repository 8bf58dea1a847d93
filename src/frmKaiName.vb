''' <summary>
''' Lets the user rename a hierarchy name used by one row of the table g_DataTableName(1). On load,
''' the combo is filled with names parsed from the row's 階層利用 column and from the matching g_XMLData
''' record's F17_KaisoName. SetButton validates the new name, shows a five-step progress form and
''' calls F_KaisoKakikae to rewrite every record listed in g_DanNo. It then has frmMain redisplay
''' the row and closes. The caller must set RowIndex before the form loads, and the KeyPress handler
''' blocks the marker and bracket characters the stored strings rely on.
''' </summary>
Public Class frmKaiName
    ''' <summary>
    ''' Row position in g_DataTableName(1); values below 1 make Load return with an empty combo,
    ''' which SetButton then rejects.
    ''' </summary>
    Public RowIndex As Integer

    Private Sub frmKaiName_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        frmMain.Focus()
    End Sub

    Private Sub frmKaiName_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If RowIndex < 1 Then
            Exit Sub
        End If


        Try

            '階層コンボボックスにデータをセット
            Dim dtTable As DataTable = g_XMLBaseDataSet.Tables(g_DataTableName(1))
            Dim row As DataRow = dtTable.Rows(RowIndex)

            Dim M As Integer
            Dim strBuff() As String

            KaisoTaisyoCombo.Items.Clear()
            KaisoNewNameText.Text = ""

            Dim strChiUse As String

            strChiUse = row("階層利用").ToString
            ' Example: "A(▼X)(▼Y)" splits into "A", "X)", "Y)"; the loop starts at index 1 to skip
            ' the leading part, and Mid$ keeps the text before ")", adding X and Y.
            If InStr(1, strChiUse, "(▼") > 0 Then
                strBuff = Split(strChiUse, "(▼")
                For M = 1 To UBound(strBuff)
                    strBuff(M) = Mid$(strBuff(M), 1, InStr(1, strBuff(M), ")") - 1)
                    KaisoTaisyoCombo.Items.Add(strBuff(M))
                Next M
                Erase strBuff
            End If

            Dim intXMLNo As Integer
            Dim strKaisou As String

            ' XMLNo links this grid row to its entry in g_XMLData.
            intXMLNo = row("XMLNo")
            strKaisou = g_XMLData(intXMLNo).F17_KaisoName

            If strKaisou <> "" Then
                ' Example: "Z(P)(Q)" yields P and Q; nothing removes names already added from
                ' 階層利用, so the combo can list a name twice.
                strBuff = Split(strKaisou, "(")
                For M = 1 To UBound(strBuff)
                    strBuff(M) = Mid$(strBuff(M), 1, InStr(1, strBuff(M), ")") - 1)
                    KaisoTaisyoCombo.Items.Add(strBuff(M))
                Next M
                Erase strBuff
            End If

            ' Preselecting the first item means SetButton's -1 check fails only when no name was
            ' found.
            If KaisoTaisyoCombo.Items.Count > 0 Then
                KaisoTaisyoCombo.SelectedIndex = 0
            End If

        Catch ex As Exception

        End Try

    End Sub

    Private Sub SetButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SetButton.Click
        If KaisoTaisyoCombo.SelectedIndex = -1 Then
            MessageBox.Show("変換対象の階層名が指定されていません。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        If KaisoNewNameText.Text = "" Then
            MessageBox.Show("変更後の階層名が指定されていません。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        ' Refuses a name that F_ALLKAISOserch reports as already present, so a rename cannot merge
        ' two hierarchy names.
        If F_ALLKAISOserch(KaisoNewNameText.Text) = True Then
            MessageBox.Show("既に使用されている階層名には変更できません。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        Try
            ' Setting TopMost on and straight off brings the window to the front without leaving
            ' it pinned above others.
            Me.TopMost = True
            Me.TopMost = False

            g_frmProgress = New frmProgress
            g_frmProgress.StartPosition = FormStartPosition.CenterScreen
            Me.AddOwnedForm(g_frmProgress)
            g_frmProgress.Height = 150
            g_frmProgress.LabelText = "階層名の変更中"
            g_frmProgress.Show()
            g_frmProgress.TopMost = True
            g_frmProgress.TopMost = False
            ' Five steps match the five F_ViewProgBar calls below.
            g_frmProgress.F_PROGRESSopen("階層名の変更中", 5)
            g_frmProgress.Refresh()
            Application.DoEvents()

            ' Disabled so clicks cannot re-enter while DoEvents pumps messages.
            Me.Enabled = False

            g_frmProgress.F_ViewProgBar("")
            Dim strKaisoKen As String
            Dim strKaisoChi As String
            strKaisoKen = KaisoTaisyoCombo.Items(KaisoTaisyoCombo.SelectedIndex).ToString
            strKaisoChi = KaisoNewNameText.Text
            g_frmProgress.F_ViewProgBar("")
            ' A cancel exits through Finally, which re-enables the form and resets the flag, but
            ' skips Me.Close, so the dialog stays open.
            If g_gblnCancelFlag = True Then Exit Sub


            'テーブル
            Dim DataTbl As DataTable = g_XMLBaseDataSet.Tables(g_DataTableName(1))
            Dim DataRow As DataRow = DataTbl.Rows(RowIndex)
            g_frmProgress.F_ViewProgBar("")
            If g_gblnCancelFlag = True Then Exit Sub
            'DataTable
            If F_KaisoKakikae(CInt(DataRow("DanjiNo")), strKaisoKen, strKaisoChi) = False Then
                g_frmProgress.Visible = False
                MessageBox.Show("階層名の変更に失敗しました。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            g_frmProgress.F_ViewProgBar("")
            If g_gblnCancelFlag = True Then Exit Sub

            '表示
            frmMain.F_ViewGridDanJi(1, RowIndex, 3, 1, True, -1)
            g_frmProgress.F_ViewProgBar("")
            If g_gblnCancelFlag = True Then Exit Sub

        Catch ex As Exception
            ' The progress form is hidden before the message box so the box is not covered by it.
            g_frmProgress.Visible = False
            MessageBox.Show("階層名の変更に失敗しました。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        Finally
            ' Runs on success, failure and cancel alike: fills the bar, restores focus order and
            ' closes the progress form.
            g_frmProgress.ProgBar.Value = g_frmProgress.ProgBar.Maximum
            g_frmProgress.Refresh()
            Application.DoEvents()
            frmMain.TopMost = True
            frmMain.TopMost = False
            Me.Enabled = True
            If g_gblnCancelFlag = True Then
                g_gblnCancelFlag = False
            End If
            Me.RemoveOwnedForm(g_frmProgress)
            g_frmProgress.Close()
        End Try

        ' Reached only when the Try block finishes without Exit Sub, that is after a successful
        ' rename.
        Me.Close()

    End Sub

    Private Sub CanButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CanButton.Click
        Me.Close()
    End Sub

    Private Sub KaisoNewNameText_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles KaisoNewNameText.KeyPress

        Try
            ' Control keys such as Enter, Tab and Backspace pass through unchanged.
            If e.KeyChar = Chr(0) Then Exit Sub
            If e.KeyChar = vbCr Then Exit Sub
            If e.KeyChar = vbTab Then Exit Sub
            If e.KeyChar = vbBack Then Exit Sub
            If e.KeyChar = "-"c Then
                MessageBox.Show("""-""は使用できません。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                ' Setting KeyChar to Chr(0) discards the keystroke.
                e.KeyChar = Chr(0)
                Exit Sub
            End If
            ' Brackets and ▼/▲ delimit names in stored strings such as "(▼name)", so typing them
            ' would break the parsing in Load and F_KaisoKakikae.
            If e.KeyChar = "○"c Or _
                        e.KeyChar = "("c Or _
                        e.KeyChar = ")"c Or _
                        e.KeyChar = "▲"c Or _
                        e.KeyChar = "▼"c Or _
                        e.KeyChar = "↑"c Or _
                        e.KeyChar = "×"c Or _
                        e.KeyChar = " "c Or _
                        e.KeyChar = "　"c Then
                Dim strErrkey As String
                ' Half-width and full-width spaces are both reported as "スペース", since a bare space
                ' would be invisible in the message.
                If e.KeyChar = " "c Or _
                    e.KeyChar = "　"c Then
                    strErrkey = "スペース"
                Else
                    strErrkey = e.KeyChar
                End If
                MessageBox.Show("""" & strErrkey & """は使用できません。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                e.KeyChar = Chr(0)
                Exit Sub

            End If

        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Renames KenName to ChiName in F15_KaisoUsed and F17_KaisoName of each record
    ''' g_DanNo(0..g_DanMax), then swaps the name in the global list. It returns False on any
    ''' exception, and records already rewritten stay rewritten.
    ''' </summary>
    Public Function F_KaisoKakikae(ByVal NowGyo As Long, ByVal KenName As String, ByVal ChiName As String) As Boolean

        Try
            Dim M As Integer
            Dim intBuff As Integer
            Dim strBuff As String

            For M = 0 To g_DanMax
                intBuff = g_DanNo(M)
                '使用子項目
                strBuff = g_XMLData(intBuff).F15_KaisoUsed
                ' The substring test only pre-filters; for "AB" when renaming "A", the exact
                ' patterns below leave the value unchanged.
                If InStr(1, strBuff, KenName) > 0 Then
                    ' Example with KenName "A" and ChiName "B": "A" becomes "B", "A(▼C)" becomes
                    ' "B(▼C)", and "X(▼A)" becomes "X(▼B)".
                    If strBuff = KenName Then
                        g_XMLData(intBuff).F15_KaisoUsed = ChiName
                    ElseIf InStr(1, strBuff, "(") > 0 Then
                        If Strings.Left(strBuff, Len(KenName) + 1) = KenName & "(" Then
                            strBuff = Replace(strBuff, KenName & "(", ChiName & "(")
                            g_XMLData(intBuff).F15_KaisoUsed = strBuff
                        End If
                        ' Only one marker kind is rewritten per record: if "(▼" is present, "(▲A)"
                        ' entries in the same value are not replaced.
                        If InStr(1, strBuff, "(▼") > 0 Then
                            strBuff = Replace(strBuff, "(▼" & KenName & ")", "(▼" & ChiName & ")")
                            g_XMLData(intBuff).F15_KaisoUsed = strBuff
                        ElseIf InStr(1, strBuff, "(▲") > 0 Then
                            strBuff = Replace(strBuff, "(▲" & KenName & ")", "(▲" & ChiName & ")")
                            g_XMLData(intBuff).F15_KaisoUsed = strBuff
                        End If
                    End If
                End If
                'XMLデータ
                strBuff = g_XMLData(intBuff).F17_KaisoName
                ' Matching the full "(name)" keeps "(AB)" untouched when renaming "A".
                If InStr(1, strBuff, "(" & KenName & ")") > 0 Then
                    strBuff = Replace(strBuff, "(" & KenName & ")", "(" & ChiName & ")")
                    g_XMLData(intBuff).F17_KaisoName = strBuff
                End If
            Next M

            ' Runs once after the loop, so the old name leaves the global list and the new one
            ' enters only after all records are rewritten.
            Call F_ALLKAISOpop(KenName)
            Call F_ALLKAISOpush(ChiName)

            F_KaisoKakikae = True

        Catch ex As Exception
            F_KaisoKakikae = False
        End Try

    End Function

End Class
