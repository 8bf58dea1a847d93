' Assigns a hierarchy (階層) range over rows of the data table named g_DataTableName(1) and provides
' helpers for the 段 and 字 grids DanDGV and JiDGV. F_POPSet maps each row in the range through its
' XMLNo to a g_XMLData entry and rewrites that entry's F15_KaisoUsed and F17_KaisoName strings
' with path marks. It snapshots both fields first so it can roll every entry back when
' F_KaisoSameTag rejects the range. The selection helpers report the bounding rows and columns of
' the selected cells, or select a rectangular block after setting the current cell; F_HyojiPlace
' overwrites displayed cells with marks and F_GridHyoji enables or disables the three grids
' together. Each Function turns any exception into a False return, and the event handlers forward
' to TabControl_Click and frmMain_Resize.
Option Strict On

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    '------------------------------------------------------------------------------------
    ' 機能      ：　POPアップの設定をする
    ' 返り値    ：　True 設定成功、FALSE 設定失敗 
    '------------------------------------------------------------------------------------
    Public Function F_POPSet(ByRef KAISHI As Integer, ByRef SYURYO As Integer) As Boolean
        Dim l_StatusKaisoTAG As String
        Dim l_XMLStatus As String            '使用しているのか？ STATUS
        Dim l_XMLNo As Integer
        Dim l_MaruPath As String
        Dim l_CurStaKaisoName As String
        Dim l_DanData() As String
        Dim l_KaisoData() As String
        Dim l_RowNo As Integer
        Dim l_KaishiDanJiNo As Integer
        Dim l_SyuryoDanJiNo As Integer
        Dim l_DanJiNo As Integer
        Try
            ' Snapshot F15 and F17 of every entry, index for index with g_XMLData, so the
            ' rejection branch at the end can restore them exactly.
            ReDim l_DanData(UBound(g_XMLData))
            ReDim l_KaisoData(UBound(g_XMLData))
            Dim i As Integer
            For i = 0 To UBound(g_XMLData)
                l_DanData(i) = g_XMLData(i).F15_KaisoUsed
                l_KaisoData(i) = g_XMLData(i).F17_KaisoName
            Next

            ' The parameters are ByRef, so the swap also reaches the caller: a call with 7 and 3
            ' processes rows 3 through 7 and leaves the caller's variables holding 3 and 7.
            If KAISHI > SYURYO Then
                Dim IBuff As Integer
                IBuff = SYURYO
                SYURYO = KAISHI
                KAISHI = IBuff
            End If

            'OKのときの処理をする
            '階層利用の状態を保存
            With g_XMLBaseDataSet.Tables(g_DataTableName(1)).Rows(KAISHI)
                ' The start row supplies the path label that marks every row in the range, and its
                ' 階層利用 text with all ○ removed, or × if nothing remains (e.g. "○" becomes "×"),
                ' for the final check.
                l_XMLNo = CInt(.Item("XMLNo"))
                l_KaishiDanJiNo = CInt(.Item("DanJiNo"))
                l_MaruPath = F_MaruPath(l_XMLNo)
                l_CurStaKaisoName = .Item("階層利用").ToString()
                '階層○を削除する
                l_CurStaKaisoName = Replace(l_CurStaKaisoName, "○", "")
                If l_CurStaKaisoName = "" Then l_CurStaKaisoName = "×"
            End With
            ' The end row's 階層利用 is read before the loop changes anything, so F_KaisoSameTag sees
            ' its original value.
            With g_XMLBaseDataSet.Tables(g_DataTableName(1)).Rows(SYURYO)
                l_StatusKaisoTAG = .Item("階層利用").ToString()
                l_SyuryoDanJiNo = CInt(.Item("DanJiNo"))
            End With
            '段を変化させる
            For l_RowNo = KAISHI To SYURYO
                ' Each table row points through XMLNo to an entry of g_XMLData, and its DanJiNo is
                ' where the ● propagation below begins.
                With g_XMLBaseDataSet.Tables(g_DataTableName(1)).Rows(l_RowNo)
                    l_XMLNo = CInt(.Item("XMLNo"))
                    l_DanJiNo = CInt(.Item("DanJiNo"))
                End With
                l_XMLStatus = g_XMLData(l_XMLNo).F8_Block
                'STATUS、階層の状態を取得
                Dim l_BasStatus As String         '現在のSTATUS
                l_BasStatus = g_XMLData(l_XMLNo).F17_KaisoName
                ' Entries whose F8_Block is ○ are skipped completely: nothing is written and
                ' nothing is pushed for them.
                If l_XMLStatus <> "○" Then
                    Dim l_WorkKaisoData As String

                    ' Start from the entry's current F15 with every ○ stripped; an empty result
                    ' becomes ×.
                    l_WorkKaisoData = g_XMLData(l_XMLNo).F15_KaisoUsed
                    l_WorkKaisoData = Replace(l_WorkKaisoData, "○", "")
                    If l_WorkKaisoData = "" Then l_WorkKaisoData = "×"

                    'バグ修正
                    If Microsoft.VisualBasic.Left(l_WorkKaisoData, 1) = "(" Then
                        ' A value beginning with "(" gets a leading ×, so for later rows it goes
                        ' through the × branch below and keeps its whole parenthesized part.
                        l_WorkKaisoData = "×" & l_WorkKaisoData
                    End If

                    ' Rows after the start keep only their existing marks: a leading × is dropped
                    ' ("×(▼A)" gives "(▼A)"), otherwise text before the first "(" is dropped
                    ' ("B(▲B)" gives "(▲B)"), and a value with no "(" becomes empty.
                    If l_RowNo <> KAISHI Then
                        If Microsoft.VisualBasic.Left(l_WorkKaisoData, 1) = "×" Then
                            l_WorkKaisoData = Mid(l_WorkKaisoData, 2)
                        ElseIf InStr(1, l_WorkKaisoData, "(") > 0 Then
                            l_WorkKaisoData = Mid(l_WorkKaisoData, InStr(1, l_WorkKaisoData, "("))
                        Else
                            l_WorkKaisoData = ""
                        End If
                    End If

                    ' With path P and an old value of ×, the start row becomes "×(▼P)", a middle
                    ' row "P" and the end row "P(▲P)". When start and end are the same row, only
                    ' the start branch runs.
                    If l_RowNo = KAISHI Then
                        l_WorkKaisoData = l_WorkKaisoData & "(▼" & l_MaruPath & ")"
                    ElseIf l_RowNo = SYURYO Then
                        l_WorkKaisoData = l_MaruPath & "(▲" & l_MaruPath & ")" & l_WorkKaisoData
                    Else
                        l_WorkKaisoData = l_MaruPath & l_WorkKaisoData
                    End If
                    g_XMLData(l_XMLNo).F15_KaisoUsed = l_WorkKaisoData

                    ' Only rows after the start get the path appended to their F17 name, e.g. "N"
                    ' becomes "N(P)", and each such processed row calls F_ALLKAISOpush once.
                    If l_RowNo <> KAISHI Then
                        g_XMLData(l_XMLNo).F17_KaisoName = l_BasStatus & "(" & l_MaruPath & ")"

                        '引用元の階層を追加
                        F_ALLKAISOpush(l_MaruPath)
                    End If

                    ' For a ● entry, the F15 and F17 just written are copied to the entries
                    ' g_DanNo(DanJiNo+1) through g_DanNo(g_DanMax). With DanJiNo 2 and g_DanMax 5,
                    ' entries 3 and 4 are copied if both are ○, and the copy stops at 5 if that
                    ' one is not ○.
                    If l_XMLStatus = "●" Then
                        '段は●(Dan1)、●(Dan1、Dan2)、●(Dan1、Dan2、Dan3)などで入っている
                        '段だけ考えればよい
                        For DanInx As Integer = l_DanJiNo + 1 To g_DanMax
                            Dim DanXmlNo As Integer
                            Dim DankaisoData As String
                            Dim DankaisoName As String
                            Dim DanStatus As String

                            DanXmlNo = g_DanNo(DanInx)
                            DanStatus = g_XMLData(DanXmlNo).F8_Block
                            DankaisoData = g_XMLData(l_XMLNo).F15_KaisoUsed
                            DankaisoName = g_XMLData(l_XMLNo).F17_KaisoName
                            ' The check comes after the reads but before the writes, so the first
                            ' non-○ entry is left unchanged.
                            If DanStatus <> "○" Then Exit For
                            g_XMLData(DanXmlNo).F15_KaisoUsed = DankaisoData
                            g_XMLData(DanXmlNo).F17_KaisoName = DankaisoName
                        Next
                    End If
                End If
            Next
            '次の行に階層終了が存在しないときに(▲X)〜(▲X)になったらアウト
            If g_ETCCheckFLG = False Then
                ' Runs only when g_ETCCheckFLG is False. On rejection F15 and F17 are restored
                ' from the snapshot for all entries, the user is warned, F_ALLKAISOpop is called
                ' once with the path, the UsedButton caption is reset to g_PUSHName, and False is
                ' returned.
                If F_KaisoSameTag(l_KaishiDanJiNo, l_SyuryoDanJiNo, l_CurStaKaisoName, l_StatusKaisoTAG, 1) = False Then
                    For i = 0 To UBound(g_XMLData)
                        g_XMLData(i).F15_KaisoUsed = l_DanData(i)
                        g_XMLData(i).F17_KaisoName = l_KaisoData(i)
                    Next
                    Erase l_DanData
                    Erase l_KaisoData

                    MessageBox.Show("他の行で階層開始にマッチする行がありますが、階層終了にマッチする行がないため、" & vbCrLf & _
                                    "この行を階層の終了とすることはできません。", _
                                    g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    F_ALLKAISOpop(l_MaruPath)
                    Me.UsedButton.Text = g_PUSHName
                    Return False
                End If
            End If
            ' An exception returns False through the Catch; the snapshot restore above runs only
            ' on the F_KaisoSameTag rejection path.
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    '------------------------------------------------------------------------------------
    ' 機能      ：　画面のデータグリッドビュー上の指定された番号内の数値を置換する
    ' 引数      ：  [in]DanJiMode   1:段(DanDGV)  2:字(JiDGV)
    ' 返り値    ：　True 設定成功、FALSE 設定失敗 
    '------------------------------------------------------------------------------------
    Public Function F_HyojiPlace(ByVal DanJiMode As Integer) As Boolean
        ' CntX is the number of columns after column 0 that are overwritten: 5 for the 段 grid and
        ' 4 otherwise.
        Dim CntX As Integer = 0
        Try
            Dim GVIEW As DataGridView
            ' The loop bound comes from the table at index DanJiMode rather than from the grid, so
            ' a grid with fewer rows than that table raises an exception and the function returns
            ' False.
            Dim DT As DataTable = g_XMLBaseDataSet.Tables(DanJiMode)
            Select Case DanJiMode
                Case 1
                    GVIEW = DanDGV
                    CntX = 5
                Case Else
                    GVIEW = JiDGV
                    CntX = 4
            End Select
            With GVIEW
                For CntY As Integer = 0 To DT.Rows.Count - 1
                    ' Rows whose first cell contains "+ " show "－" in columns 1 to CntX. Because
                    ' this runs before the ○ test, such a row already has "－" in column 4 and
                    ' never gets the ↑.
                    If InStr(.Item(0, CntY).Value.ToString, "+ ") > 0 Then
                        For CntX2 As Integer = 1 To CntX
                            .Item(CntX2, CntY).Value = "－"
                        Next
                    End If
                    ' In the 段 grid, a row whose column 4 shows ○ gets ↑ in column 3.
                    If DanJiMode = 1 And .Item(4, CntY).Value.ToString = "○" Then
                        .Item(3, CntY).Value = "↑"
                    End If
                Next
            End With
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    '------------------------------------------------------------------------------------
    ' 機能      ：　画面のデータグリッドビュー上の選択をする
    ' 引数      : [in] StartRow 開始行コード
    '           : [in] EndRow 終了行コード
    '           : [in] StartCol 開始桁コード
    '           : [in] EndCol 終了桁コード
    ' 返り値    ：　True 設定成功、FALSE 設定失敗 
    '------------------------------------------------------------------------------------
    Public Function F_SaiSentakuDataGridView(ByVal DanJiMode As Short, ByVal StartRow As Integer, ByVal EndRow As Integer, ByVal StartCol As Integer, ByVal EndCol As Integer) As Boolean
        Try
            ' Mode 1 selects in DanDGV and every other value selects in JiDGV. The current cell is
            ' set to the top-left cell, and then every cell in the inclusive rectangle is
            ' selected. An end value below its start selects nothing, and an index outside the
            ' grid returns False.
            If DanJiMode = 1 Then
                DanDGV.CurrentCell = DanDGV.Item(StartCol, StartRow)
                '自動データグリッドCNO、CNO値、仕込アウト決済アウトの選択をする
                For CntY As Integer = StartRow To EndRow
                    For CntX As Integer = StartCol To EndCol
                        DanDGV.Item(CntX, CntY).Selected = True
                    Next
                Next
            Else
                JiDGV.CurrentCell = JiDGV.Item(StartCol, StartRow)
                '自動データグリッドCNO、CNO値、仕込アウト決済アウトの選択をする
                For CntY As Integer = StartRow To EndRow
                    For CntX As Integer = StartCol To EndCol
                        JiDGV.Item(CntX, CntY).Selected = True
                    Next
                Next
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    '------------------------------------------------------------------------------------
    ' 機能      ：　データグリッドビューを有効にする。HFlg=1のとき表示。
    ' 引数      　[in]Integer : HFlg=1：有効、HFlg=0：無効
    ' 返り値    ： True / False
    '------------------------------------------------------------------------------------
    Public Function F_GridHyoji(ByVal HFlg As Integer) As Boolean
        Try
            ' HFlg 1 enables all three grids with both scrollbars, and HFlg 0 disables them and
            ' hides the scrollbars. Any other value changes nothing but still returns True.
            If HFlg = 1 Then
                BaseDGV.Enabled = True
                DanDGV.Enabled = True
                JiDGV.Enabled = True
                BaseDGV.ScrollBars = ScrollBars.Both
                DanDGV.ScrollBars = ScrollBars.Both
                JiDGV.ScrollBars = ScrollBars.Both
                UsedButton.Refresh()
                UnUsedButton.Refresh()
                CNameButton.Refresh()
            ElseIf HFlg = 0 Then
                BaseDGV.Enabled = False
                DanDGV.Enabled = False
                JiDGV.Enabled = False
                BaseDGV.ScrollBars = ScrollBars.None
                DanDGV.ScrollBars = ScrollBars.None
                JiDGV.ScrollBars = ScrollBars.None
                UsedButton.Refresh()
                UnUsedButton.Refresh()
                CNameButton.Refresh()
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    Private Sub TabControl_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabControl.SelectedIndexChanged
        ' A tab change is handled exactly like a click on the tab control.
        TabControl_Click(sender, e)
    End Sub
    '------------------------------------------------------------------------------------
    ' 機能      ：　タブで選択されているデータグリッドビューの　開始行と　終了行を返す
    ' 引数      ：  DANJIMode 1:段  2:字
    '   　　      　OUT       　行 MotoRowTop , MotoRowLast
    ' 返り値    ： True / False
    ' 備考      ： 
    '------------------------------------------------------------------------------------
    Public Function F_GetSelectDataGridRow(ByVal DanJiMode As Integer, ByRef MotoRowTopSel As Integer, ByRef MotoRowLastSel As Integer) As Boolean
        ' Collects the row of every selected cell, sorts them and reports the smallest and
        ' largest, so a scattered selection gives its span: rows 5, 2 and 3 give 2 and 5.
        Dim lst As ArrayList = New ArrayList()

        MotoRowTopSel = 0 : MotoRowLastSel = 0                                  '行 

        Try

            '■ DataGrid上の行　－－－－－－－－－－－－－－－－－－－－
            If DanJiMode = 1 Then
                For Each cel As DataGridViewCell In DanDGV.SelectedCells
                    lst.Add(cel.RowIndex)
                Next
            ElseIf DanJiMode = 2 Then
                For Each cel As DataGridViewCell In JiDGV.SelectedCells
                    lst.Add(cel.RowIndex)
                Next
            End If
            lst.Sort()
            ' No selection, or a mode other than 1 or 2, still returns True with both rows 0, the
            ' same result as a selection only in row 0.
            If lst.Count > 0 Then
                MotoRowTopSel = CInt(lst.Item(0))
                MotoRowLastSel = CInt(lst.Item(lst.Count - 1))
            Else
                MotoRowTopSel = 0
                MotoRowLastSel = 0
            End If
            Return True

        Catch ex As Exception
            MotoRowTopSel = 0 : MotoRowLastSel = 0 : Return False              '行
        End Try
    End Function
    '------------------------------------------------------------------------------------
    ' 機能      ：　タブで選択されているデータグリッドビューの　開始行と　終了行を返す
    ' 引数      ：  DANJIMode 1:段  2:字
    '   　　      　OUT       　行 MotoRowTopSel , MotoRowLastSel
    '   　　      　OUT       　桁 MotoColTopSel , MotoColLastSel
    ' 返り値    ： True / False
    ' 備考      ： 
    '------------------------------------------------------------------------------------
    Public Function F_GetSelectDataGridRowCol( _
        ByVal DanJiMode As Integer, _
        ByRef MotoRowTopSel As Integer, ByRef MotoRowLastSel As Integer, _
        ByRef MotoColTopSel As Integer, ByRef MotoColLastSel As Integer _
        ) As Boolean
        ' Rows and columns are sorted separately, so the result is the bounding rectangle: cells
        ' at (row 1, column 4) and (row 3, column 2) give rows 1 to 3 and columns 2 to 4.
        Dim lstRow As ArrayList = New ArrayList()
        Dim lstCol As ArrayList = New ArrayList()

        MotoRowTopSel = 0 : MotoRowLastSel = 0                                  '行 
        MotoColTopSel = 0 : MotoColLastSel = 0                                  '列 
        Try

            '■ DataGrid上の行　－－－－－－－－－－－－－－－－－－－－
            If DanJiMode = 1 Then
                For Each cel As DataGridViewCell In DanDGV.SelectedCells
                    lstRow.Add(cel.RowIndex)
                    lstCol.Add(cel.ColumnIndex)
                Next
            ElseIf DanJiMode = 2 Then
                For Each cel As DataGridViewCell In JiDGV.SelectedCells
                    lstRow.Add(cel.RowIndex)
                    lstCol.Add(cel.ColumnIndex)
                Next
            End If
            lstRow.Sort()
            lstCol.Sort() '列
            If lstRow.Count > 0 Then
                MotoRowTopSel = CInt(lstRow.Item(0))
                MotoRowLastSel = CInt(lstRow.Item(lstRow.Count - 1))
            Else
                MotoRowTopSel = 0
                MotoRowLastSel = 0
            End If
            ' Without selected cells, the columns fall back to 0 just as the rows do, and True is
            ' still returned.
            If lstCol.Count > 0 Then
                MotoColTopSel = CInt(lstCol.Item(0))
                MotoColLastSel = CInt(lstCol.Item(lstCol.Count - 1))
            Else
                MotoColTopSel = 0
                MotoColLastSel = 0
            End If
            Return True

        Catch ex As Exception
            MotoRowTopSel = 0 : MotoRowLastSel = 0                             '行
            MotoColTopSel = 0 : MotoColLastSel = 0 : Return False              '列
        End Try
    End Function
    '------------------------------------------------------------------------------------
    ' 機能      ：　データグリッドの指定範囲を選択する
    ' 引数      ：  DanJiMode 　1:段  2:字
    '               TopRow , BottomRow   　開始行　終了行
    '               LeftCol , RightCol   　開始列　終了列
    ' 返り値    ： True / False
    ' 備考      ： 
    '------------------------------------------------------------------------------------
    Public Function F_SelectDataGridViewCell(ByVal DanJiMode As Integer, ByVal TopRow As Integer, ByVal BottomRow As Integer, ByVal LeftCol As Integer, ByVal RightCol As Integer) As Boolean
        Try
            ' Works like F_SaiSentakuDataGridView but takes an Integer mode. Mode 1 uses DanDGV
            ' and any other value uses JiDGV, with the current cell at TopRow and LeftCol.
            If DanJiMode = 1 Then
                DanDGV.CurrentCell = DanDGV.Item(LeftCol, TopRow)
                '自動データグリッドCNO、CNO値、仕込アウト決済アウトの選択をする
                For CntY As Integer = TopRow To BottomRow
                    For CntX As Integer = LeftCol To RightCol
                        DanDGV.Item(CntX, CntY).Selected = True
                    Next
                Next
            Else
                JiDGV.CurrentCell = JiDGV.Item(LeftCol, TopRow)
                '自動データグリッドCNO、CNO値、仕込アウト決済アウトの選択をする
                For CntY As Integer = TopRow To BottomRow
                    For CntX As Integer = LeftCol To RightCol
                        JiDGV.Item(CntX, CntY).Selected = True
                    Next
                Next
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    '**** フォーム再表示
    Private Sub DanDGV_ColumnWidthChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewColumnEventArgs) Handles DanDGV.ColumnWidthChanged
        ' A column width change in the 段 grid reruns the form's resize handler, passing the column
        ' event arguments as e.
        frmMain_Resize(sender, e)
    End Sub
    '**** フォーム再表示
    Private Sub JiDGV_ColumnWidthChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewColumnEventArgs) Handles JiDGV.ColumnWidthChanged
        ' A column width change in the 字 grid reruns the same resize handler.
        frmMain_Resize(sender, e)
    End Sub

End Class
