' Sets or ends a hierarchy-use (階層利用) mark on the single selected cell in column 3 of DanDGV,
' keeping the grid text and the F15_KaisoUsed field of g_XMLData in step. UsedButton's caption
' chooses the mode: when it equals g_PUSHName the call places a start mark "○", and otherwise it
' closes a range through F_POPSet. Before either, a row that already carries a mark may instead be
' undone through F_KAISOMODOSU. Grid row indexes are used directly as row indexes of the table
' named by g_DataTableName(1), whose XMLNo column selects each row's g_XMLData entry.
Option Explicit On

Imports System.Windows.Forms
Imports System.Runtime.InteropServices

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The result is preset to False and is set to True in only two places: after a successful undo
    ''' and at the end of either mode. Every warning or early exit therefore returns False, and any
    ''' exception is caught and reported as a failure.
    ''' </summary>
    Public Function F_RIYOSURU() As Boolean

        Dim dtToTagName As DataTable

        Dim drKaisoMotoRow, drRow As DataRow

        Dim wStrKaiso, wKaisoMotoTag, wUsedDataMoto, wKaisoName, wTagKaisoName, wTagData As String

        Dim wKaisoMotoRowNo, wSelectIndexMoto, wRowNo, wIndex, wDanjiNo As Integer

        Dim wStrBlock, wStrBlockSaki, wBlockMoto As String

        Dim wDan As Integer

        Dim wRow As Integer

        Dim wDEL_FLAG As Boolean = False

        Dim dgvCell As DataGridViewCell

        Dim wMsg As String

        Dim wMinTopRow, wMaxBottomRow, wMax, wRowStep As Integer

        F_RIYOSURU = False

        ' Without a loaded XML file there is no data set to read, so nothing is changed.
        If mdlB2xmlUTL.g_XMLFileName = "" Then Exit Function
        wSelectIndexMoto = 0
        wKaisoMotoRowNo = 0

        Try

            ' Each row of this table has an XMLNo, which indexes g_XMLData, and a DanJiNo, which
            ' is passed to F_BLDANLineMake and F_RefreshColorBetween.
            dtToTagName = mdlB2xmlUTL.g_XMLBaseDataSet.Tables(mdlB2xmlUTL.g_DataTableName(1))

            With DanDGV

                If .Rows.Count = 0 Then Exit Function

                wKaisoName = ""

                ' Any caption other than g_PUSHName, including g_POPName, leaves wKaisoName empty
                ' and so selects end mode.
                If mdlB2xmlUTL.g_PUSHName = UsedButton.Text Then
                    wKaisoName = "○"
                End If

                If .SelectedCells.Count > 1 Then
                    wMsg = "複数セルは処理できません。" & vbCrLf & _
                                "１つだけ選択してください。"

                    MessageBox.Show(wMsg, _
                                    g_AppliTitle, _
                                    MessageBoxButtons.OK, _
                                    MessageBoxIcon.Exclamation)

                    Exit Function
                End If

                'コントロール先頭の選択セルを取得
                For Each dgvCell In .SelectedCells
                    ' Only the first cell yielded by SelectedCells is used; the check above leaves
                    ' at most one.
                    wSelectIndexMoto = dgvCell.ColumnIndex
                    wKaisoMotoRowNo = dgvCell.RowIndex
                    Exit For
                Next

                ' Marks live only in column 3, so a cell in any other column ends the call without
                ' a message.
                If wSelectIndexMoto <> 3 Then Exit Function

                drKaisoMotoRow = dtToTagName.Rows(wKaisoMotoRowNo)

                wRowNo = drKaisoMotoRow("XMLNo")

                If wSelectIndexMoto = 0 Then Exit Function

                ' Row 0 is rejected, because the message identifies it as the root.
                If wSelectIndexMoto = 3 And wKaisoMotoRowNo = 0 Then
                    wMsg = "ルートは階層指定できません。"
                    MessageBox.Show(wMsg, _
                                    g_AppliTitle, _
                                    MessageBoxButtons.OK, _
                                    MessageBoxIcon.Exclamation)
                    Exit Function
                End If

                ' A "○" in column 4 marks a row inside a block rather than its head "●". In start
                ' mode, after the warning, the row returned by F_KaishiRow (-1 meaning none) has
                ' the "○" removed from column 3 and from F15_KaisoUsed, and the caption is reset
                ' to g_PUSHName.
                If (.Item(4, wKaisoMotoRowNo).Value.ToString = "○") Then
                    wMsg = "ブロック指定の途中""○""に、階層利用は設定できません。" & vbCrLf & _
                           "ブロック指定の先頭""●""を指定してください。"
                    MessageBox.Show(wMsg, _
                                    g_AppliTitle, _
                                    MessageBoxButtons.OK, _
                                    MessageBoxIcon.Exclamation)

                    If wKaisoName = "○" Then
                        wKaisoMotoRowNo = F_KaishiRow()
                        If wKaisoMotoRowNo = -1 Then Exit Function
                        drRow = dtToTagName.Rows(wKaisoMotoRowNo)
                        wRowNo = drRow("XMLNo")

                        wUsedDataMoto = .Item(3, wKaisoMotoRowNo).Value.ToString

                        wUsedDataMoto = Replace(wUsedDataMoto, "○", "")

                        ' Example: "○(▼a)" becomes "(▼a)", which starts with "(" and is stored as
                        ' "×(▼a)". A bare "○" becomes "" and is stored as "×", and other text is
                        ' stored without the "○".
                        If wUsedDataMoto = "" Or Strings.Left(wUsedDataMoto, 1) = "(" Then
                            .Item(3, wKaisoMotoRowNo).Value = "×" & wUsedDataMoto
                            g_XMLData(wRowNo).F15_KaisoUsed = "×" & wUsedDataMoto
                        Else
                            .Item(3, wKaisoMotoRowNo).Value = wUsedDataMoto
                            g_XMLData(wRowNo).F15_KaisoUsed = wUsedDataMoto
                        End If

                        UsedButton.Text = mdlB2xmlUTL.g_PUSHName

                    End If

                    Exit Function
                End If

                ' These values come from the selected row's g_XMLData entry and serve as the
                ' reference for every comparison further down.
                wDanjiNo = wRowNo
                wKaisoMotoTag = g_XMLData(wDanjiNo).F15_KaisoUsed
                wTagKaisoName = g_XMLData(wDanjiNo).F17_KaisoName

                wStrKaiso = .Item(3, wKaisoMotoRowNo).Value.ToString

                ' A row with an F17 hierarchy name whose column 3 is a bare "×" or "○", or starts
                ' with "×(" or "○(", counts as already marked and goes to F_KAISOMODOSU to be
                ' undone. InStr with an empty search string returns 1, so an empty F15_KaisoUsed
                ' also passes the last test whenever the name is non-empty.
                If wTagKaisoName <> "" And _
                   (Strings.Left(wStrKaiso, 2) = "×(" Or _
                    Strings.Left(wStrKaiso, 2) = "○(" Or _
                    wStrKaiso = "×" Or _
                    wStrKaiso = "○" Or _
                    InStr(1, wTagKaisoName, wKaisoMotoTag) > 0) Then

                    wMinTopRow = 0
                    wMaxBottomRow = 0

                    ' wMinTopRow and wMaxBottomRow are zeroed before the call and afterwards bound
                    ' the range that is recoloured. If F_KAISOMODOSU returns False, the checks
                    ' below continue as for an unmarked row.
                    If F_KAISOMODOSU(wKaisoMotoRowNo, _
                                     wKaisoName, _
                                     wMinTopRow, _
                                     wMaxBottomRow) = True Then

                        UsedButton.Text = mdlB2xmlUTL.g_PUSHName

                        F_RefreshColorBetween(wMinTopRow, wMaxBottomRow, 1, 0)

                        Call F_ViewGridDanJi(1, wKaisoMotoRowNo, wSelectIndexMoto, 1, True, -1)

                        F_RIYOSURU = True

                        Exit Function

                    End If
                End If

                ' In end mode, a cell that already begins with "○" is the start row itself, so the
                ' start and the end would coincide.
                If wKaisoName = "" And _
                   Strings.Left(wStrKaiso, 1) = "○" Then
                    wMsg = "階層利用の開始と終了を同じ位置に設定できません。"

                    MessageBox.Show(wMsg, _
                                    g_AppliTitle, _
                                    MessageBoxButtons.OK, _
                                    MessageBoxIcon.Exclamation)

                    Exit Function
                End If

                wDan = wKaisoMotoRowNo

                If wDan > -1 Then
                    drRow = dtToTagName.Rows(wDan)
                    wRowNo = drRow("XMLNo")
                    wKaisoMotoTag = g_XMLData(wRowNo).F15_KaisoUsed

                    ' And binds tighter than Or. This therefore rejects end mode whenever the
                    ' row's F15 contains "(▼", and rejects start mode when the row also has no F17
                    ' name.
                    If wKaisoName = "" And
                        InStr(1, wKaisoMotoTag, "(▼") > 0 _
                        Or
                        wKaisoName = "○" And
                        wTagKaisoName = "" And
                        InStr(1, wKaisoMotoTag, "(▼") > 0 Then

                            wMsg = "階層の利用開始を同じ行に２つ以上設定することはできません。"

                            MessageBox.Show(wMsg, _
                                            g_AppliTitle, _
                                            MessageBoxButtons.OK, _
                                            MessageBoxIcon.Exclamation)

                            Exit Function

                    End If

                End If

                ' Column 0 containing "+" is a collapsed tree node, and such a tag is refused.
                If InStr(1, .Item(0, wKaisoMotoRowNo).Value.ToString, "+") > 0 Then
                    wMsg = "ツリーが閉じられているタグの階層利用は設定できません。"
                    MessageBox.Show(wMsg, _
                                    g_AppliTitle, _
                                    MessageBoxButtons.OK, _
                                    MessageBoxIcon.Exclamation)
                    Exit Function
                End If

                wUsedDataMoto = wKaisoMotoTag

                ' wBlockMoto is the F15 text before the first "(": "A(▼x)" gives "A", and "A"
                ' gives "A". Together with wStrBlock from F_BLDANLineMake, it identifies the
                ' selected row's block for the comparisons below.
                If InStr(1, wUsedDataMoto, "(") > 0 Then
                    wBlockMoto = Mid(wUsedDataMoto, 1, InStr(1, wUsedDataMoto, "(") - 1)
                Else
                    wBlockMoto = wUsedDataMoto
                End If

                drRow = dtToTagName.Rows(wKaisoMotoRowNo)
                wStrBlock = F_BLDANLineMake(drRow("DanJiNo"))

                Dim wEndFlag As Boolean
                Dim wMinRow, wMaxRow, wStepNo As Integer
                Dim wBlock As String

                wEndFlag = False

                wMax = 0

                ' End mode walks from the selected row toward the start row found by F_KaishiRow,
                ' stopping at the first row whose column 3 begins with "○". A "(▲" on the way, or
                ' a "(▼" anywhere except the last row scanned, means the new range would cross
                ' another one.
                If wKaisoName = "" Then

                    wMax = F_KaishiRow()

                    ' When the start lies above the selection, or F_KaishiRow returns -1, the scan
                    ' runs upward to row 0. Otherwise it runs downward to g_DanMax, which must
                    ' then be a valid index in both the table and the grid. Example: with the
                    ' start at 2 and the selection at 7, rows 6, 5, 4 and 3 are checked and the
                    ' scan stops at 2.
                    If wMax < wKaisoMotoRowNo Then
                        wMinRow = wKaisoMotoRowNo - 1
                        wMaxRow = 0
                        wRowStep = -1
                        wStepNo = 1
                    Else
                        wMinRow = wKaisoMotoRowNo + 1
                        wMaxRow = mdlB2xmlUTL.g_DanMax
                        wRowStep = 1
                        wStepNo = 2
                    End If

                    For wIndex = wMinRow To wMaxRow Step _
                            wRowStep
                        drRow = dtToTagName.Rows(wIndex)
                        wRowNo = drRow("XMLNo")

                        ' The "○" test comes first, so reaching the start row ends the scan before
                        ' that row's own "(▲" or "(▼" text is examined.
                        If Strings.Left(.Item(3, wIndex).Value.ToString, 1) = "○" Then
                            wMax = wIndex
                            Exit For
                        End If

                        If InStr(1, .Item(0, wIndex).Value.ToString, "+") > 0 Then
                            wMsg = "ツリーが閉じられているタグの階層利用は設定できません。"
                            MessageBox.Show(wMsg, _
                                            g_AppliTitle, _
                                            MessageBoxButtons.OK, _
                                            MessageBoxIcon.Exclamation)
                            Exit Function
                        End If

                        wTagData = g_XMLData(wRowNo).F15_KaisoUsed

                        wUsedDataMoto = wTagData

                        If InStr(1, wUsedDataMoto, "(") > 0 Then
                            wBlock = Mid(wUsedDataMoto, 1, InStr(1, wUsedDataMoto, "(") - 1)
                        Else
                            wBlock = wUsedDataMoto
                        End If

                        wStrBlockSaki = F_BLDANLineMake(wIndex)

                        ' wDEL_FLAG is set the first time a scanned row matches the selected row
                        ' on F15 text, block prefix and block line.
                        If wKaisoMotoTag = wTagData And _
                           wBlockMoto = wBlock And _
                           wStrBlock = wStrBlockSaki And
                           Not wDEL_FLAG Then
                            wDEL_FLAG = True
                        End If

                        If InStr(1, .Item(3, wIndex).Value.ToString, "(▲") > 0 Then
                            wEndFlag = True
                            Exit For
                        End If

                        ' The "(▼" test skips the final index of the scan: row 0 going up, or
                        ' g_DanMax going down. Example: going up, a "(▼" on row 3 counts as a
                        ' crossing, but one on row 0 does not.
                        If InStr(1, .Item(3, wIndex).Value.ToString, "(▼") > 0 And _
                           (wStepNo = 1 And wIndex > 0 _
                            Or _
                            wStepNo = 2 And wIndex < wMaxRow) Then
                            wEndFlag = True
                            Exit For
                        End If
                    Next

                    ' Only a crossing sets wEndFlag. A scan that reaches its last row without
                    ' finding "○" is therefore accepted.
                    If wEndFlag Then
                        wMsg = "この位置を階層利用の終了として設定できません。" & vbCrLf & _
                               "他の階層利用をまたいだ階層利用の設定はできません。"

                        MessageBox.Show(wMsg, _
                                        g_AppliTitle, _
                                        MessageBoxButtons.OK, _
                                        MessageBoxIcon.Exclamation)

                        Exit Function
                    End If
                ElseIf wKaisoName = "○" Then
                    wEndFlag = False

                    ' Start mode maps every earlier position, from DanjiNo-1 down to 0, through
                    ' g_DanNo to its g_XMLData entry. Any entry with the same F15 text, block
                    ' prefix and block line as the selected row blocks the new start.
                    For wIndex = CInt(drKaisoMotoRow("DanjiNo")) - 1 To 0 Step -1
                        wRowNo = mdlB2xmlUTL.g_DanNo(wIndex)
                        wTagData = g_XMLData(wRowNo).F15_KaisoUsed

                        wUsedDataMoto = wTagData

                        If InStr(1, wUsedDataMoto, "(") > 0 Then
                            wBlock = Mid(wUsedDataMoto, 1, InStr(1, wUsedDataMoto, "(") - 1)
                        Else
                            wBlock = wUsedDataMoto
                        End If

                        wStrBlockSaki = F_BLDANLineMake(wIndex)

                        If wBlockMoto = wBlock And _
                           wKaisoMotoTag = wTagData And _
                           wStrBlock = wStrBlockSaki Then
                            wEndFlag = True
                            Exit For
                        End If
                    Next

                    If wEndFlag Then
                        wMsg = "この位置より前(上)に同じ条件のタグ(属性、階層名、ブロックが同じ)がある場合は" & vbCrLf & _
                               "この位置を階層利用の開始として設定できません。"
                        MessageBox.Show(wMsg, _
                                        g_AppliTitle, _
                                        MessageBoxButtons.OK, _
                                        MessageBoxIcon.Exclamation)
                        Exit Function
                    End If
                End If

                '使用中タグを取得
                wDanjiNo = F_KaishiRow()

                ' wDanjiNo now holds F_KaishiRow's row, which the end branch passes to F_POPSet as
                ' the start, with the selected row as the end.
                wRow = wKaisoMotoRowNo

                ' Start mode only writes the mark, removing "×" and then prefixing "○", so "×(▼a)"
                ' becomes "○(▼a)". The same text is stored in F15_KaisoUsed, so the grid and the
                ' data agree.
                If wKaisoName = "○" Then
                    wStrKaiso = .Item(3, wKaisoMotoRowNo).Value.ToString

                    wStrKaiso = Replace(wStrKaiso, "×", "")
                    .Item(3, wKaisoMotoRowNo).Value = ("○" & wStrKaiso)

                    drRow = dtToTagName.Rows(wKaisoMotoRowNo)

                    wDanjiNo = CInt(drRow("XMLNo"))
                    g_XMLData(wDanjiNo).F15_KaisoUsed = "○" & wStrKaiso

                ElseIf F_POPSet(wDanjiNo, wRow) = True Then
                    ' Once F_POPSet accepts the range, colours are refreshed between the DanJiNo
                    ' values of the start row and the selected row, and the grid is redrawn at the
                    ' selected cell.
                    F_RefreshColorBetween(dtToTagName.Rows(wDanjiNo)("DanJiNo"), dtToTagName.Rows(wRow)("DanJiNo"), 1, 0)

                    Call F_ViewGridDanJi(1, wKaisoMotoRowNo, wSelectIndexMoto, 1, True, -1)

                End If

            End With

            With UsedButton
                ' The caption flips after either branch. A start call leaves g_POPName, so the
                ' next call ends a range, and an end call restores g_PUSHName.
                If .Text = mdlB2xmlUTL.g_PUSHName Then
                    .Text = mdlB2xmlUTL.g_POPName
                ElseIf .Text = mdlB2xmlUTL.g_POPName Then
                    .Text = mdlB2xmlUTL.g_PUSHName
                End If
            End With

            F_RIYOSURU = True

        Catch ex As Exception
            ' Any exception from the data set, the grid or g_XMLData, such as an index out of
            ' range, lands here with a generic failure message and a False result.
            MessageBox.Show("階層利用の設定に失敗しました。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            F_RIYOSURU = False
        End Try

    End Function

End Class
