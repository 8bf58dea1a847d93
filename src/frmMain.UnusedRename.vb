' Holds the main-form handlers that switch hierarchy use off for DanDGV rows, open the rename
' dialog for a hierarchy name, and stretch the last text column of each grid when the window
' resizes. Each DanDGV row matches the same row of table 1 in g_XMLBaseDataSet, whose XMLNo
' indexes g_XMLData and whose DanJiNo indexes g_DanNo. The unuse handler writes its result to
' F15_KaisoUsed, and to F17_KaisoName when a whole name is dropped, then passes the affected span
' to F_KaisoSameTag, F_Anaume, F_RefreshColorBetween and F_ViewGridDanJi. UsedButton.Text works as
' shared state: g_POPName selects a separate path, and finished paths set it back to g_PUSHName.
' In column 3, a leading ChrW(215) marks a row as unused, and parenthesised groups with ChrW(9660)
' or ChrW(9650) mark where a named hierarchy starts or ends, as the warning texts state.
Option Strict Off
Option Explicit On

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    '-------------------------------------------------
    '階層利用不可にする
    '-------------------------------------------------
    Private Sub UnUsedButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles UnUsedButton.Click
        ' Nothing is done until an XML file has been loaded.
        If g_XMLFileName = "" Then
            Exit Sub
        End If
        ' A zero g_DanMax leaves no hierarchy rows to change, so the handler returns before
        ' reading the table.
        If g_DanMax = 0 Then
            Exit Sub
        End If
        Dim newEndOrStartFlg As String
        Dim newKaisoN As String
        Dim newKaisoName As String
        Dim newReplaceText As String

        Try
            Dim newStartCnt As Integer, newEndCnt As Integer
            Dim tmpStartCol As Integer, tmpNo As Integer, tmpEndCol As Integer
            Dim Dr As DataRow
            Dim newTBL As DataTable
            Dim i As Integer, J As Integer
            Dim xNo As Integer

            ' newTBL row N backs DanDGV row N, so one row index reads both the grid cell and that
            ' row's XMLNo and DanJiNo.
            newTBL = g_XMLBaseDataSet.Tables(g_DataTableName(1))
            With Me.DanDGV
                '選択行取得
                Call F_GetSelectDataGridRowCol(1, newStartCnt, newEndCnt, tmpStartCol, tmpEndCol)
                If tmpStartCol <> 3 Or tmpEndCol <> 3 Then Exit Sub
                If .Item(3, newStartCnt).Value.ToString = ChrW(215) Then Exit Sub

                '----------
                If UsedButton.Text = g_POPName Then
                '----------
                    For i = 0 To newTBL.Rows.Count - 1
                        Dr = newTBL.Rows(i)
                        xNo = Dr("XMLNo")
                        newKaisoN = .Item(3, i).Value.ToString
                        ' The leading ChrW(9675) is removed. ChrW(215) is added only when nothing
                        ' is left or the rest starts with "(". For example, "○" becomes "×" and
                        ' "○(...)" becomes "×(...)", but "○ABC" is stored as "ABC".
                        If Strings.Left(newKaisoN, 1) = ChrW(9675) Then '丸
                            newKaisoN = Mid(newKaisoN, 2)
                            If newKaisoN = "" Or Strings.Left(newKaisoN, 1) = "(" Then
                                newKaisoN = ChrW(215) & newKaisoN '「×」
                            End If
                            .Item(3, i).Value = newKaisoN
                            g_XMLData(xNo).F15_KaisoUsed = newKaisoN

                            ' A ChrW(9679) block row passes its value to the ChrW(9675) rows that
                            ' follow it. The first row with any other block mark ends the run.
                            If g_XMLData(xNo).F8_Block = ChrW(9679) Then '●
                                For J = i + 1 To newTBL.Rows.Count - 1
                                    Dr = newTBL.Rows(J)
                                    tmpNo = Dr("XMLNo")
                                    If g_XMLData(tmpNo).F8_Block <> ChrW(9675) Then Exit For '丸
                                    g_XMLData(tmpNo).F15_KaisoUsed = newKaisoN '階層利用
                                Next
                            End If
                            UsedButton.Text = g_PUSHName
                            Exit Sub
                        End If
                    Next i
                End If

                ' These values are read before anything changes. The scans below compare other
                ' entries against this row's tag, attribute, start/end flag, stored use value and
                ' replace text.
                Dr = newTBL.Rows(newStartCnt)
                xNo = Dr("XMLNo")
                Dim taGName As String
                Dim newKaisoU As String
                taGName = g_XMLData(xNo).F3_NodeName
                newKaisoName = g_XMLData(xNo).F7_Zokusei
                newEndOrStartFlg = g_XMLData(xNo).F14_EndOrStartTagFlg
                newReplaceText = g_XMLData(xNo).F9_ReplaceText
                '更新前
                newKaisoU = g_XMLData(xNo).F15_KaisoUsed  '階層利用
                '更新後
                newKaisoN = .Item(3, newStartCnt).Value.ToString

                ' This applies to one row that has an end-marker group not already marked with
                ' ChrW(215), and a "－" block cell. newKaisoN becomes ChrW(215) plus the text from
                ' the first "(", and is used only for this check.
                If newStartCnt = newEndCnt And InStr(1, newKaisoN, "(" & ChrW(9650)) > 0 And InStr(1, newKaisoN, ChrW(215) & "(" & ChrW(9650)) = 0 And .Item(4, newStartCnt).Value.ToString = "－" Then
                    newKaisoN = ChrW(215) & Mid(.Item(3, newStartCnt).Value.ToString, InStr(1, newKaisoN, "(")) '階層利用

                    Dim ichi As Integer
                    Dim xNo2 As Integer
                    Dim tagName2 As String
                    Dim newKaisoName2 As String
                    Dim newEndOrStartFlg2 As String
                    Dim newKaisoU2 As String
                    Dim newKaisoN2 As String
                    Dim block2 As String
                    ' Only entries after this row in g_DanNo are checked. Since newKaisoN always
                    ' carries text after ChrW(215), the test finds a later entry with the same
                    ' tag, attribute and flag whose stored value is exactly ChrW(215).
                    For ichi = CInt(Dr("DanJiNo")) + 1 To UBound(g_DanNo)
                        xNo2 = g_DanNo(ichi)
                        tagName2 = g_XMLData(xNo2).F3_NodeName 'タグ名
                        newKaisoName2 = g_XMLData(xNo2).F7_Zokusei '属性
                        newEndOrStartFlg2 = g_XMLData(xNo2).F14_EndOrStartTagFlg  '開始終了フラグ
                        block2 = g_XMLData(xNo2).F8_Block
                        newKaisoU2 = g_XMLData(xNo2).F15_KaisoUsed  '階層利用
                        newKaisoN2 = g_XMLData(xNo2).F9_ReplaceText '置き換え文字
                        If tagName2 = taGName And newKaisoName2 = newKaisoName And newEndOrStartFlg2 = newEndOrStartFlg And block2 = "－" Then
                            If newKaisoU2 <> newKaisoN And newKaisoU2 = ChrW(215) Then
                                MessageBox.Show("階層の利用終了" & Chr(34) & ChrW(9650) & Chr(34) & "が含まれている行で、階層利用を解除した場合に" & Chr(13) & Chr(10) & _
                                "他の行にマッチする行があるため、階層の利用を解除できません。", g_AppliTitle, _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Exclamation)
                                Exit Sub
                            End If
                        End If
                    Next
                End If

                ' For a single row, every other g_DanNo entry with the same tag, attribute, flag
                ' and a "－" block is checked. The row is refused if that entry is marked
                ' ChrW(215), holds a start or end group, and differs from this row in both stored
                ' use value and replace text.
                If newStartCnt = newEndCnt Then
                    Dr = newTBL.Rows(newStartCnt)
                    Dim ichi As Integer
                    Dim xNo2 As Integer
                    Dim tagName2 As String
                    Dim newKaisoName2 As String
                    Dim newEndOrStartFlg2 As String
                    Dim newKaisoU2 As String
                    Dim newKaisoN2 As String
                    Dim block2 As String
                    For ichi = 0 To UBound(g_DanNo)
                        If ichi <> CInt(Dr("DanJiNo")) Then
                            xNo2 = g_DanNo(ichi)
                            tagName2 = g_XMLData(xNo2).F3_NodeName 'タグ名
                            newKaisoName2 = g_XMLData(xNo2).F7_Zokusei '属性
                            newEndOrStartFlg2 = g_XMLData(xNo2).F14_EndOrStartTagFlg  '開始終了フラグ
                            block2 = g_XMLData(xNo2).F8_Block
                            newKaisoU2 = g_XMLData(xNo2).F15_KaisoUsed  '階層利用
                            newKaisoN2 = g_XMLData(xNo2).F9_ReplaceText '置き換え文字
                            If tagName2 = taGName And newKaisoName2 = newKaisoName And newEndOrStartFlg2 = newEndOrStartFlg And block2 = "－" Then
                                If Strings.Left(newKaisoU2, 1) = ChrW(215) And (InStr(1, newKaisoU2, "(" & ChrW(9650)) > 0 Or InStr(1, newKaisoU2, "(" & ChrW(9660)) > 0) Then
                                    If newKaisoU2 <> newKaisoU And newKaisoN2 <> newReplaceText Then
                                        MessageBox.Show("この行は、階層の利用開始" & Chr(34) & ChrW(9660) & Chr(34) & "もしくは、利用終了" & Chr(34) & ChrW(9650) & Chr(34) & "が含まれている行と" & Chr(13) & Chr(10) & _
                                        "マッチしているため、階層の利用を解除できません。", g_AppliTitle, _
                                        MessageBoxButtons.OK, _
                                        MessageBoxIcon.Exclamation)
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If

                ' replace1 and replace2 keep the column 3 text of the first and last selected rows
                ' before any change. F_KaisoSameTag receives them so it can compare old and new
                ' values.
                Dim replace1 As String
                Dim replace2 As String
                replace1 = .Item(3, newStartCnt).Value.ToString
                replace2 = .Item(3, newEndCnt).Value.ToString
                ' newKaisoU1 is the stored value before the change. Only its start-marker group
                ' decides whether a matching end row is searched for later.
                Dr = newTBL.Rows(newStartCnt)
                xNo = Dr("XMLNo")
                Dim newKaisoU1 As String
                newKaisoU1 = g_XMLData(xNo).F15_KaisoUsed '階層利用
                If tmpStartCol = tmpEndCol And newStartCnt = newEndCnt Then
                    '----------
                    Select Case .Item(3, newStartCnt).Value.ToString
                    '----------
                        Case ChrW(215) '「×」
                            Exit Sub
                        Case Else
                    End Select
                    ' The cell starts at least one named hierarchy, so the user chooses between
                    ' dropping only this row's own name and dropping a started name everywhere.
                    If InStr(1, .Item(3, newStartCnt).Value.ToString, "(" & ChrW(9660)) > 0 Then
                        Dim ANS As System.Windows.Forms.DialogResult
                        '----------
                        Select Case Strings.Left(.Item(3, newStartCnt).Value.ToString, 1)
                        '----------
                            Case ChrW(215) 'x
                                newKaisoName = ""
                            Case Else
                                ' The own name is the text before the first "(". For "A(" &
                                ' ChrW(9660) & "B)", it is "A".
                                newKaisoName = Mid(.Item(3, newStartCnt).Value.ToString, 1, InStr(1, .Item(3, newStartCnt).Value.ToString, "(") - 1)

                                ANS = MessageBox.Show("選択行のみの階層を利用しないにしますか？" & Chr(13) & Chr(13) & _
                                 "選択行のみの場合は「はい」を" & Chr(13) & _
                                 "選択行から開始している階層名を全て利用しないにする場合は「いいえ」を" & Chr(13) & _
                                 "処理をやめる場合は「キャンセル」をクリックしてください。", _
                                g_AppliTitle, _
                                MessageBoxButtons.YesNoCancel, _
                                MessageBoxIcon.Exclamation)
                                ' Yes changes only this row, No drops through to the name list
                                ' below, and Cancel resets the button and stops.
                                If ANS = System.Windows.Forms.DialogResult.Yes Then
                                    ' The own name is replaced by ChrW(215) and the groups are
                                    ' kept. With the name "A" (length 1), "A(" & ChrW(9660) & "B)"
                                    ' becomes "×(" & ChrW(9660) & "B)".
                                    newKaisoN = ChrW(215) & Mid(.Item(3, newStartCnt).Value.ToString, Len(newKaisoName) + 1)

                                    .Item(3, newStartCnt).Value = newKaisoN
                                    g_XMLData(xNo).F15_KaisoUsed = newKaisoN

                                    If g_XMLData(xNo).F8_Block = ChrW(9679) Then '●
                                        Dim K As Integer
                                        For K = newStartCnt + 1 To newTBL.Rows.Count - 1
                                            Dr = newTBL.Rows(K)
                                            tmpNo = Dr("XMLNo")
                                            If g_XMLData(tmpNo).F8_Block <> ChrW(9675) Then Exit For '丸
                                            g_XMLData(tmpNo).F15_KaisoUsed = newKaisoN '階層利用
                                        Next
                                    End If
                                    Dr = newTBL.Rows(newStartCnt)
                                    tmpNo = CInt(Dr("DanJiNo"))
                                    Dr = newTBL.Rows(newEndCnt)
                                    ' Mode 0 passes the DanJi numbers of the selection and the
                                    ' before-change texts.
                                    Call F_KaisoSameTag(tmpNo, CInt(Dr("DanJiNo")), replace1, replace2, 0)
                                    ' If the old value started a hierarchy, its name is taken out.
                                    ' start1 skips both "(" and the marker. For "A(" & ChrW(9660)
                                    ' & "B)", the group starts at 2, so start1 is 4. The ")" is at
                                    ' 5, so end1 is 1 and the name is "B".
                                    If InStr(1, newKaisoU1, "(" & ChrW(9660)) > 0 Then
                                        Dim start1 As Integer
                                        Dim end1 As Integer
                                        Dim newKaisoName1 As String
                                        Dim m As Integer
                                        start1 = InStr(1, newKaisoU1, "(" & ChrW(9660)) + 2 '終わりの場所
                                        end1 = InStr(start1, newKaisoU1, ")") - start1
                                        newKaisoName1 = Mid(newKaisoU1, start1, end1)
                                        ' The search starts at the selected row and takes the
                                        ' first row whose stored value holds "(", ChrW(9650), the
                                        ' name and ")". If no row matches, newEndCnt keeps its
                                        ' earlier value.
                                        For m = newStartCnt To newTBL.Rows.Count - 1
                                            Dr = newTBL.Rows(m)
                                            xNo = Dr("XMLNo")
                                            newKaisoU1 = g_XMLData(xNo).F15_KaisoUsed '階層利用
                                            If InStr(1, newKaisoU1, "(" & ChrW(9650) & newKaisoName1 & ")") > 0 Then '階層削除
                                                newEndCnt = m
                                                Exit For
                                            End If
                                        Next
                                        Dr = newTBL.Rows(newStartCnt)
                                        xNo = Dr("DanJiNo")
                                        Dr = newTBL.Rows(newEndCnt)
                                        ' Mode 1, with ChrW(215) as both texts, is applied from
                                        ' the start row to the end row that was found.
                                        Call F_KaisoSameTag(xNo, Dr("DanJiNo"), ChrW(215), ChrW(215), 1)
                                    End If
                                    ' This path redraws and returns here, so F_Anaume and
                                    ' F_RefreshColorBetween below do not run for it.
                                    Call F_ViewGridDanJi(1, newStartCnt, tmpStartCol, 1, False, -1)
                                    UsedButton.Text = g_PUSHName
                                    Exit Sub
                                ElseIf ANS <> System.Windows.Forms.DialogResult.No Then
                                    UsedButton.Text = g_PUSHName
                                    Exit Sub
                                End If
                        End Select

                        Dim selNo As Integer
                        Dim kaisoList() As String
                        Dim L As Integer
                        selNo = 0
                        ' The split on "(" plus the start marker leaves the text before the first
                        ' group in element 0, and one "name)" element for each started name. For
                        ' example, "×(" & ChrW(9660) & "B)(" & ChrW(9660) & "C)" gives {"×", "B)",
                        ' "C)"}.
                        kaisoList = Split(.Item(3, newStartCnt).Value.ToString, "(" & ChrW(9660))
                        For L = 1 To UBound(kaisoList)
                            ANS = System.Windows.Forms.DialogResult.None
                            newKaisoName = Mid(kaisoList(L), 1, InStr(1, kaisoList(L), ")") - 1)
                            ' For every name but the last, Yes selects it, No moves to the next
                            ' name, and Cancel stops. The last name is offered only with Yes or
                            ' No, and No stops.
                            If L < UBound(kaisoList) Then
                                ANS = MessageBox.Show("「" & newKaisoName & "」の階層利用を全て" & Chr(34) & "利用しない" & Chr(34) & "にしますか？" & Chr(13) & Chr(10) & _
                                "全ての「" & newKaisoName & "」を利用しないにする場合は「はい」を" & Chr(13) & Chr(10) & _
                                "違う階層利用を利用しないにする場合は「いいえ」を" & Chr(13) & Chr(10) & _
                                "処理をやめる場合は「キャンセル」をクリックしてください。", g_AppliTitle, _
                                MessageBoxButtons.YesNoCancel, _
                                MessageBoxIcon.Asterisk)
                                If ANS = System.Windows.Forms.DialogResult.Yes Then
                                    selNo = L
                                    Exit For
                                End If
                                If ANS = System.Windows.Forms.DialogResult.No Then
                                    Continue For
                                End If
                                Exit Sub
                            End If
                            ANS = MessageBox.Show("「" & newKaisoName & "」の階層利用を全て" & Chr(34) & "利用しない" & Chr(34) & "にしますか？" & Chr(13) & Chr(10) & _
                            "処理を続ける場合は「はい」を" & Chr(13) & Chr(10) & _
                            "処理をやめる場合は「いいえ」をクリックしてください。", g_AppliTitle, _
                            MessageBoxButtons.YesNo, _
                            MessageBoxIcon.Asterisk)
                            selNo = L
                            If ANS = System.Windows.Forms.DialogResult.No Then
                                Exit Sub
                            End If
                        Next

                        ' newKaisoName still holds the chosen name, because the loop either exits
                        ' on Yes or ends on the last name.
                        If selNo <> 0 Then
                            Dim xNo5 As Integer
                            Dim kaisoU As String
                            Dim kaisoName As String
                            '階層の利用終了行を探す
                            For L = newStartCnt + 1 To UBound(g_DanNo)
                                xNo5 = g_DanNo(L)
                                kaisoU = g_XMLData(xNo5).F15_KaisoUsed
                                If InStr(1, kaisoU, "(" & ChrW(9650) & newKaisoName & ")") > 0 Then
                                    newEndCnt = L
                                    replace2 = kaisoU
                                    Exit For
                                End If
                            Next
                            For i = 0 To UBound(g_DanNo)
                                xNo = g_DanNo(i)
                                kaisoName = g_XMLData(xNo).F17_KaisoName
                                kaisoU = g_XMLData(xNo).F15_KaisoUsed
                                ' The substring test also picks up entries whose names merely
                                ' contain the chosen name. Only exact "(marker name)" groups and
                                ' "(name)" groups are removed from them.
                                If InStr(1, kaisoU, newKaisoName) > 0 Or InStr(1, kaisoName, newKaisoName) > 0 Then
                                    kaisoU = Replace(kaisoU, "(" & ChrW(9660) & newKaisoName & ")", "")
                                    kaisoU = Replace(kaisoU, "(" & ChrW(9650) & newKaisoName & ")", "")
                                    ' A value that is the name alone becomes ChrW(215). A value
                                    ' that contains the name followed by "(" loses its first
                                    ' Len(name) characters. For example, "B(" & ChrW(9660) & "C)"
                                    ' with the name "B" becomes "×(" & ChrW(9660) & "C)".
                                    If kaisoU = newKaisoName Or InStr(1, kaisoU, newKaisoName & "(") > 0 Then
                                        If kaisoU <> newKaisoName Then
                                            kaisoU = ChrW(215) & Mid(kaisoU, Len(newKaisoName) + 1)
                                        Else
                                            kaisoU = ChrW(215) '「×」
                                        End If
                                    End If
                                    g_XMLData(xNo).F15_KaisoUsed = kaisoU
                                    kaisoU = kaisoName
                                    kaisoU = Replace(kaisoU, "(" & newKaisoName & ")", "")
                                    g_XMLData(xNo).F17_KaisoName = kaisoU
                                End If
                            Next
                            Call F_ALLKAISOpop(newKaisoName)
                        End If
                    Else
                        ' Without a start group, the row keeps its text from the first "(" with
                        ' ChrW(215) in front, or becomes ChrW(215) alone. Only g_XMLData is
                        ' written here, not the grid cell.
                        Dim newKaisoName1 As String
                        newKaisoName1 = .Item(3, newStartCnt).Value.ToString
                        If InStr(1, newKaisoName1, "(") > 0 Then
                            Dim newKaisoName3 As String

                            newKaisoName3 = Mid(newKaisoName1, InStr(1, newKaisoName1, "("))
                            newKaisoN = ChrW(215) & newKaisoName3 '「×」

                            g_XMLData(xNo).F15_KaisoUsed = newKaisoN
                            If g_XMLData(xNo).F8_Block = ChrW(9679) Then '●
                                Dim KK As Integer
                                Dim xNo3 As Integer
                                For KK = newStartCnt + 1 To newTBL.Rows.Count - 1
                                    Dr = newTBL.Rows(KK)
                                    xNo3 = Dr("XMLNo")
                                    If g_XMLData(xNo3).F8_Block <> ChrW(9675) Then Exit For '丸
                                    g_XMLData(xNo3).F15_KaisoUsed = newKaisoN 'さらに表示
                                Next
                            End If
                        Else
                            newKaisoN = ChrW(215) '「×」

                            g_XMLData(xNo).F15_KaisoUsed = newKaisoN
                            If g_XMLData(xNo).F8_Block = ChrW(9679) Then '●
                                Dim KK As Integer
                                Dim xNo3 As Integer
                                For KK = newStartCnt + 1 To newTBL.Rows.Count - 1
                                    Dr = newTBL.Rows(KK)
                                    xNo3 = Dr("XMLNo")
                                    If g_XMLData(xNo3).F8_Block <> ChrW(9675) Then Exit For '丸
                                    g_XMLData(xNo3).F15_KaisoUsed = newKaisoN 'さらに表示
                                Next
                            End If
                        End If
                        ' Mode 2 is called with the DanJi numbers of the first and last selected
                        ' rows and the before-change texts.
                        Call F_KaisoSameTag(newTBL.Rows(newStartCnt)("DanJiNo"), newTBL.Rows(newEndCnt)("DanJiNo"), replace1, replace2, 2)
                    End If
                Else
                    ' Every row in a multi-row range is handled like the single row without a
                    ' start group, with no conflict checks and no questions.
                    Dim KK As Integer
                    Dim xNo4 As Integer
                    Dim newKaisoName3 As String
                    For KK = newStartCnt To newEndCnt
                        Dr = newTBL.Rows(KK)
                        xNo4 = Dr("XMLNo")
                        newKaisoN = .Item(3, KK).Value.ToString
                        If InStr(1, newKaisoN, "(") > 0 Then
                            newKaisoName3 = Mid(newKaisoN, InStr(1, newKaisoN, "("))
                            newKaisoN = ChrW(215) & newKaisoName3 '「×」

                            g_XMLData(xNo4).F15_KaisoUsed = newKaisoN
                            If g_XMLData(xNo4).F8_Block = ChrW(9679) Then '●
                                ' Here the ChrW(9679) block run is followed through g_DanNo from
                                ' the row's DanJiNo, not through newTBL rows. Each ChrW(9675)
                                ' entry gets ChrW(215) plus the same kept groups.
                                For J = Dr("DanJiNo") + 1 To UBound(g_DanNo)
                                    tmpNo = g_DanNo(J)
                                    If g_XMLData(tmpNo).F8_Block <> ChrW(9675) Then Exit For '丸
                                    g_XMLData(tmpNo).F15_KaisoUsed = ChrW(215) & newKaisoName3 'さらに表示
                                Next
                            End If
                        Else
                            newKaisoN = ChrW(215) '「×」

                            g_XMLData(xNo4).F15_KaisoUsed = newKaisoN
                            If g_XMLData(xNo4).F8_Block = ChrW(9679) Then '●
                                For J = Dr("DanJiNo") + 1 To UBound(g_DanNo)
                                    tmpNo = g_DanNo(J)
                                    If g_XMLData(tmpNo).F8_Block <> ChrW(9675) Then Exit For '丸
                                    g_XMLData(tmpNo).F15_KaisoUsed = ChrW(215) 'さらに表示
                                Next
                            End If
                        End If
                    Next
                    Call F_KaisoSameTag(newTBL.Rows(newStartCnt)("DanJiNo"), newTBL.Rows(newEndCnt)("DanJiNo"), replace1, replace2, 2)
                End If
                'あなめなら実行
                Call F_Anaume(1)
                Call F_RefreshColorBetween(newTBL.Rows(newStartCnt)("DanJiNo"), newTBL.Rows(newEndCnt)("DanJiNo"), 1, 0)
                '表示
                Call F_ViewGridDanJi(1, newStartCnt, tmpStartCol, 1, False, -1)
            End With
            ' Reached only when nothing above threw. An exception is reported by the Catch below,
            ' which shows the changes already written and leaves the button text as it was.
            UsedButton.Text = g_PUSHName
        Catch ex As Exception
            ' After a failure the grid is drawn from row 0, column 0. Changes already written to
            ' g_XMLData are kept.
            MessageBox.Show("階層利用の解除に失敗しました。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Call F_ViewGridDanJi(1, 0, 0, 1, False, -1)
        End Try
    End Sub

    '------------------------------------------------------------------------------------
    '階層名の変更を行う
    '------------------------------------------------------------------------------------
    Private Sub CNameButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CNameButton.Click
        ' Nothing is done until an XML file has been loaded.
        If g_XMLFileName = "" Then
            Exit Sub
        End If
        Dim Rc As Integer
        Try
            With Me.DanDGV
                ' Renaming works on exactly one cell. If no cell is selected, SelectedCells(0)
                ' throws and the empty Catch ends the handler without a message.
                If .SelectedCells.Count > 1 Then '複数行
                    MessageBox.Show("複数セルを選択している場合は、階層名の変更はできません。" & Chr(13) & Chr(10) & "１セルのみ選択してください。", g_AppliTitle, _
                                   MessageBoxButtons.OK, _
                                   MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
                If .SelectedCells(0).ColumnIndex <> 3 Then  '階層利用でない
                    MessageBox.Show("階層利用以外の列を選択している場合は、階層名の変更はできません。" & Chr(13) & Chr(10) & "階層利用の列を選択してください。", g_AppliTitle, _
                                  MessageBoxButtons.OK, _
                                  MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
                ' A cell that is exactly ChrW(215) has no name to rename.
                If .SelectedCells(0).Value.ToString = ChrW(215) Then   '「×」
                    MessageBox.Show("「×」の階層名は変更できません。", g_AppliTitle, _
                                   MessageBoxButtons.OK, _
                                   MessageBoxIcon.Exclamation)
                    Exit Sub
                End If

                ' A ChrW(9675) block row belongs to the ChrW(9679) row above it. The loop walks
                ' upward to the nearest such row and makes it the current cell in the same column.
                If .Item(4, .SelectedCells(0).RowIndex).Value.ToString = ChrW(9675) Then '丸
                    For Rc = .SelectedCells(0).RowIndex To 0 Step -1
                        If .Item(4, Rc).Value.ToString = ChrW(9679) Then
                            '階層の開始行を選択
                            .CurrentCell = .Item(.SelectedCells(0).ColumnIndex, Rc)
                            Exit For
                        End If
                    Next
                End If

                ' RowIndex is read from the selection after the possible move, and the dialog is
                ' modal. It is disposed once ShowDialog returns.
                Dim obj As New frmKaiName
                obj.RowIndex = .SelectedCells(0).RowIndex
                obj.ShowDialog()
                obj.Dispose()
                obj = Nothing
            End With
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Resizing stops when the window is minimized.
    ''' </summary>
    Private Sub frmMain_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Dim NBase As Integer
        '最小化時は何もしない
        If Me.WindowState = FormWindowState.Minimized Then Exit Sub
        Try
            NBase = 0
            With Me.BaseDGV
                ' The BaseDGV tag column takes all width beyond 610 on top of 350. For example, a
                ' grid 810 wide gives the column 550.
                If .ColumnCount = 0 Then Exit Sub

                .Columns("タグ").Width = 350 + (.Width - 610)
            End With

            ' Exit Sub leaves the whole handler, so an empty grid here also leaves JiDGV
            ' unchanged.
            With DanDGV

                If .ColumnCount = 0 Then Exit Sub
                If .Rows.Count = 0 Then Exit Sub

                ' NBase is the grid width minus the six visible columns. The replace-text column
                ' gets that leftover less 25. For example, a width of 1000 with columns totalling
                ' 900 widens it by 75.
                NBase = .Width
                NBase = NBase - .Columns("ツリー構造").Width
                NBase = NBase - .Columns("内容").Width
                NBase = NBase - .Columns("属性").Width
                NBase = NBase - .Columns("階層利用").Width
                NBase = NBase - .Columns("ブロック").Width
                NBase = NBase - .Columns("置換文字列").Width
                .Columns("置換文字列").Width = .Columns("置換文字列").Width + (NBase - 25)
            End With
            With JiDGV
                If .ColumnCount = 0 Then Exit Sub
                If .Rows.Count = 0 Then Exit Sub

                ' JiDGV uses the same leftover rule over its five columns. Any exception during
                ' resizing is ignored by the empty Catch.
                NBase = .Width
                NBase = NBase - .Columns("タグ").Width
                NBase = NBase - .Columns("内容").Width
                NBase = NBase - .Columns("属性").Width
                NBase = NBase - .Columns("ブロック").Width
                NBase = NBase - .Columns("置換文字列").Width
                .Columns("置換文字列").Width = .Columns("置換文字列").Width + (NBase - 25)
            End With
        Catch ex As Exception

        End Try
    End Sub

End Class
