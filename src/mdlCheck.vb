' Validates the replace-text settings held in g_XMLData for either the 段 rows (DanJiMode 1,
' display indices 0 to g_DanMax mapped through g_DanNo) or the 字 rows (mode 2, g_JiMax and
' g_JINo). F_CheckBunpo is the entry point. It shows a progress form, lets F_Anaume copy replace
' text into blank rows whose signature matches a filled row, then runs F_ChikanCheck, F_BlockCheck
' (段 only) and F_MojiDanCheck or F_MojiJiCheck in that order, stopping at the first failure. Each
' check returns the display index of the first bad row or -1, and the block and consistency checks
' append an explanation to CheckFile. Row signatures come from F_BLDANLineMake and F_BLJILineMake,
' and F8_Block marks block starts with "●" and continuation rows with "○".
Option Strict Off
Option Explicit On

Imports System
Imports System.IO
Imports System.Data
Imports System.Text
Imports System.Windows.Forms

Module mdlCheck

	Function F_CheckBunpo(CheckFile As String, DanJiMode As Integer, CheckSento As Boolean, ByRef SeleRow As Integer, ByRef ErrMessage As String, ByRef CheckSentoRow As Integer, ByRef CheckEndRow As Integer, _
    ByRef CheckCol As Integer, ByRef OpenText As Boolean) As Boolean

		'********************************************************************************
		'機能      :書式チェックのメイン処理
		'
		'返り値    :True-OK  False-NG
		'
		'機能説明  :
		'
		'備考      :
		'********************************************************************************
        Dim RCode As Boolean

        Dim CheckSuu As Integer

		'削除対象ファイルをクリア
		RCode = mdlOptionCommon.F_DeleteFile(CheckFile, True)

		'エラーメッセージをクリア
		ErrMessage = ""
		' ErrMessage and OpenText are reset before anything can fail, so every early return
		' reports only this run. OpenText becomes True only when the failing check has appended
		' details to CheckFile, which the check functions open in append mode.
		OpenText = False

		' Every Exit Function inside this Try still runs the Finally block, so the main form is
		' re-enabled and the progress form closed on success, failure and cancel alike.
		Try
			'画面を消して行間処理中画面を表示
            frmMain.TopMost = True
            frmMain.TopMost = False
            ' A new progress form is created on each call and stored in the shared g_frmProgress,
            ' which the Finally block closes.
            g_frmProgress = New frmProgress
            g_frmProgress.StartPosition = FormStartPosition.CenterScreen
            frmMain.AddOwnedForm(g_frmProgress)
            g_frmProgress.Height = 150

            g_frmProgress.LabelText = "チェック中"
            g_frmProgress.Show()
            g_frmProgress.TopMost = True
            g_frmProgress.TopMost = False

			' There are six F_ViewProgBar calls below, one per stage boundary. The Finally block
			' sets the bar to its maximum anyway.
			CheckSuu = 6

            g_frmProgress.F_PROGRESSopen("チェック中", CheckSuu)

            g_frmProgress.Refresh()
			' DoEvents lets the progress form paint before the main form is disabled for the rest
			' of the run.
			Application.DoEvents()
            frmMain.Enabled = False

			'プログレスバーメモリ更新
            g_frmProgress.F_ViewProgBar("")

			'----------------------------------------------------------------------------------
			' 空セル埋め		Ｎｏ．８６２
			'----------------------------------------------------------------------------------
			RCode = F_Anaume(DanJiMode)
			' F_Anaume edits g_XMLData in place, so a failure here can leave some blanks already
			' filled.
			If RCode = False = True Then
				'エラーメッセージをセット
				ErrMessage = "エラーチェックに失敗しました。"
				' No detail file is written for this failure, so OpenText stays False.
				OpenText = False
				F_CheckBunpo = False
				Exit Function
			End If

			'プログレスバーメモリ更新
            g_frmProgress.F_ViewProgBar("")

			'取消フラグチェック
            If g_gblnCancelFlag = True Then
				' Returning here leaves ErrMessage empty. The Finally block then clears the cancel
				' flag and supplies the interrupted message.
				F_CheckBunpo = False
				Exit Function
			End If

			'----------------------------------------------------------------------------------
			'「置換文字列」未設定チェック
			'----------------------------------------------------------------------------------
			'対象の先頭行を１つ下げる
			SeleRow = SeleRow + 1
			'処理終了行にエラー数をセット
			CheckSentoRow = -1
			' SeleRow was incremented just above, and the increment reaches the caller through
			' ByRef even when CheckSento makes the check start at row 0. F_ChikanCheck returns the
			' first display index with an empty replace text, or -1.
			If CheckSento = True Then
				'先頭行からチェック
				CheckSentoRow = F_ChikanCheck(DanJiMode, 0, 1)
			Else
				'選択行からチェック
				CheckSentoRow = F_ChikanCheck(DanJiMode, SeleRow, 1)
			End If

			'エラー設定が入っている
			If CheckSentoRow > -1 = True Then
				'処理終了行にエラー数をセット
				CheckEndRow = CheckSentoRow
				'エラーメッセージをセット
				ErrMessage = "「置換文字列」が設定されていない箇所があります。"
				' F_ChikanCheck writes nothing to CheckFile, so there are no details to open.
				OpenText = False
				'指定列を設定
				If DanJiMode = 1 = True Then
					' CheckCol tells the caller which column to point at: 5 on the 段 tab and 4 on
					' the 字 tab for this failure.
					CheckCol = 5
				Else
					CheckCol = 4
				End If
				F_CheckBunpo = False
				Exit Function
			End If

			'プログレスバーメモリ更新
            g_frmProgress.F_ViewProgBar("")

			'取消フラグチェック
            If g_gblnCancelFlag = True Then
				F_CheckBunpo = False
				Exit Function
			End If

			'----------------------------------------------------------------------------------
			'  ブロック指定時タグチェック
			'----------------------------------------------------------------------------------
			'段タブが選択されている場合
			If DanJiMode = 1 = True Then
				'処理終了行にエラー数をセット
				CheckSentoRow = -1
				If CheckSento = True Then
					' The block-hierarchy check is run only for the 段 tab. It returns the display
					' index of the offending block's "●" start row.
					CheckSentoRow = F_BlockCheck(0, CheckFile)
				Else
					CheckSentoRow = F_BlockCheck(SeleRow, CheckFile)
				End If

				'エラー設定が入っている
				If CheckSentoRow > -1 = True Then
					'改行数
					CheckEndRow = F_BlockMatsuBi(CheckSentoRow)
					'エラーメッセージをセット
					ErrMessage = "ブロック指定するタグは、同じ階層名である必要があります。" + vbCrLf + "エラーの詳細を表示しますか？"
					' F_BlockCheck has appended the explanation to CheckFile, so the caller may
					' offer to open it. CheckEndRow, from F_BlockMatsuBi, is the last "○" row of
					' that block.
					OpenText = True
					'指定列を設定
					If DanJiMode = 1 = True Then
						' Inside the DanJiMode = 1 branch this always sets column 4.
						CheckCol = 4
					Else
						CheckCol = 3
					End If
					F_CheckBunpo = False
					Exit Function
				End If
			End If

			'プログレスバーメモリ更新
            g_frmProgress.F_ViewProgBar("")

			'取消フラグチェック
            If g_gblnCancelFlag = True Then
				F_CheckBunpo = False
				Exit Function
			End If

			'----------------------------------------------------------------------------------
			'段   ：「タグ」、「属性」 が同じ場合、「置換文字列」が一致しているかをチェック
			'二段目以降：「タグ」、「属性」、「開始位置」 が同じ場合、「置換文字列」が一致しているかをチェック
			'----------------------------------------------------------------------------------
			'処理終了行にエラー数をセット
			CheckSentoRow = -1
			'段タブか字タブか
			If DanJiMode = 1 = True Then
				' CFLG 2 makes F_MojiDanCheck report the first mismatch and write it to CheckFile
				' instead of copying text.
				If CheckSento = True Then
					'先頭行からチェック
					CheckSentoRow = F_MojiDanCheck(0, 2, 1, CheckFile)
				Else
					'選択行からチェック
					CheckSentoRow = F_MojiDanCheck(SeleRow, 2, 1, CheckFile)
				End If
			Else
				' With CheckSento the 字 check starts at display index 1, while the other checks
				' start at 0.
				If CheckSento = True Then
					'先頭行からチェック
					CheckSentoRow = F_MojiJiCheck(1, 2, 1, CheckFile)
				Else
					'選択行からチェック
					CheckSentoRow = F_MojiJiCheck(SeleRow, 2, 1, CheckFile)
				End If
			End If

			'プログレスバーメモリ更新
            g_frmProgress.F_ViewProgBar("")

			'取消フラグチェック
			If g_gblnCancelFlag = True Then
				' Cancel is tested before the result, so a mismatch found in this stage is dropped
				' if cancel was requested, even though its text is already in CheckFile.
				F_CheckBunpo = False
				Exit Function
			End If

			'エラー設定が入っている
			If CheckSentoRow > -1 = True Then
				'処理終了行にエラー数をセット
				CheckEndRow = CheckSentoRow
				'エラーメッセージをセット
				ErrMessage = "同じ条件で「置換文字列」が異なる箇所があります。" + vbCrLf + "エラーの詳細を表示しますか？"
				' The consistency check wrote both conflicting rows to CheckFile, hence OpenText
				' is True.
				OpenText = True
				'指定列を設定
				If DanJiMode = 1 = True Then
					CheckCol = 5
				Else
					CheckCol = 4
				End If
				F_CheckBunpo = False
				Exit Function
			End If

			'プログレスバーメモリ更新
            g_frmProgress.F_ViewProgBar("")

			'取消フラグチェック
            If g_gblnCancelFlag = True Then
				F_CheckBunpo = False
				Exit Function
			End If

			' True is returned only after every stage passes and no cancel was seen at the last
			' check.
			F_CheckBunpo = True
			Exit Function

		Catch ex As Exception
			'異常終了
			F_CheckBunpo = False
		Finally
			'プログレスバーメモリ更新
            g_frmProgress.ProgBar.Value = g_frmProgress.ProgBar.Maximum
            ' After the bar is forced to its maximum, the repaint and DoEvents show the full bar
            ' before the main form is brought back and re-enabled.
            g_frmProgress.Refresh()
			Application.DoEvents()
            frmMain.TopMost = True
            frmMain.TopMost = False
            frmMain.Enabled = True

			'中断
            If g_gblnCancelFlag = True Then
				'取消フラグをOFF
                g_gblnCancelFlag = False
				'エラーメッセージをセット
				ErrMessage = "チェック処理を中断しました。"
			End If

            ' The owned-form link is removed before Close, so the main form no longer holds the
            ' disposed progress form.
            frmMain.RemoveOwnedForm(g_frmProgress)
            g_frmProgress.Close()

		End Try

	End Function

	''' <summary>
	''' Fills blank replace texts. For each row with text that is not a "○" continuation row, every
	''' blank row whose signature and F15_KaisoUsed match receives the same text and cell colour
	''' "1". Block rows also get their continuation rows copied, with "↑" marking the copied
	''' continuations.
	''' </summary>
	Function F_Anaume(DanJIMode As Integer) As Boolean
		'********************************************************************************
		'機能      :設定を更新
		'
		'返り値    :True-正常  False-エラー
		'
		'機能説明  :
		'
		'備考      :
		'********************************************************************************
		Dim Wrow As Integer
		Dim Mrow As Integer
		Dim DanJiMax As Integer
		Dim ToR As Integer
		' Block mark of the source row: "●" starts a multi-row block, "○" continues one.
		Dim KaishiBlock As String

		Dim DataRow As Integer
		Dim MDataRow As Integer
		' Replace text of the source row. It is copied into matching blank rows.
		Dim TukamiBlock As String
		Dim Kaiso As String
		Dim BlockInfo As String
		' Signature of the candidate target row, extended to the same number of rows as the source
		' block before it is compared with BlockInfo.
		Dim MatsubiLine As String
		Dim Kugiri() As String
		Dim KaisoM As String
		Dim i As Integer
		Dim j As Integer
		Dim SRow As Integer
		Dim SDataRow As Integer
		Dim TukamiBlockA As String

		Try
			'段・字対応処理
			If DanJIMode = 1 = True Then
				' For a mode other than 1 or 2, DanJiMax keeps its default of 0.
				DanJiMax = g_DanMax
				ToR = 5
			ElseIf DanJIMode = 2 = True Then
				DanJiMax = g_JiMax
				ToR = 4
			End If

			'行数分ループ
			For Wrow = 0 To DanJiMax
				'段・字対応処理
				If DanJIMode = 1 = True Then
                    ' Wrow is a display index, and g_DanNo turns it into the g_XMLData index.
                    DataRow = g_DanNo(Wrow)
                ElseIf DanJIMode = 2 = True Then
					DataRow = g_JINo(Wrow)
				End If

				'置換文字列をセット
                TukamiBlock = g_XMLData(DataRow).F9_ReplaceText
				'階層利用をセット
                Kaiso = g_XMLData(DataRow).F15_KaisoUsed
				'ブロックをセット
                KaishiBlock = g_XMLData(DataRow).F8_Block

				'設定あり
				If TukamiBlock <> "" And KaishiBlock <> "○" = True Then
					'段・字対応処理
					If DanJIMode = 1 = True Then
                        ' BlockInfo is the source row's signature and the value MatsubiLine must
                        ' equal for a copy to happen.
                        BlockInfo = F_BLDANLineMake(Wrow)
                    Else
						BlockInfo = F_BLJILineMake(Wrow)
					End If

					' Every row is scanned, including rows above the source. Rows filled earlier
					' in this loop are no longer blank and are skipped, and they can act as
					' sources when the outer loop reaches them.
					For Mrow = 0 To DanJiMax
						'段・字対応処理
						If DanJIMode = 1 = True Then
							MDataRow = g_DanNo(Mrow)
                        ElseIf DanJIMode = 2 = True Then
                            MDataRow = g_JINo(Mrow)
                        End If


                        '「置換文字列」が設定されていない
                        If g_XMLData(MDataRow).F9_ReplaceText = "" Then

                            '段・字対応処理
                            If DanJIMode = 1 = True Then

                                MatsubiLine = F_BLDANLineMake(Mrow)

                                'ブロック設定あり
                                If KaishiBlock = "●" Then
                                    '行間ブロック処理用
                                    Kugiri = Split(BlockInfo, "¶")

                                    ' One following row is appended per "¶" separator in
                                    ' BlockInfo. For example, a BlockInfo of the form "a¶b¶c" has
                                    ' UBound 2, so Mrow+1 and Mrow+2 are added, joined with "¶".
                                    For i = 1 To UBound(Kugiri)
                                        '終了行が最終を超えているか？
                                        If DanJiMax < Mrow + i Then
                                            Exit For
                                        End If

                                        ' Rows past DanJiMax are not appended, so a block near the
                                        ' end gives a shorter MatsubiLine that cannot equal
                                        ' BlockInfo.
                                        MatsubiLine = MatsubiLine & "¶" & F_BLDANLineMake(Mrow + i)
                                    Next
                                End If

                            Else

                                ' The 字 signature is extended differently from the 段 one: rows are
                                ' concatenated without a separator.
                                MatsubiLine = F_BLJILineMake(Mrow)

                                'ブロック設定あり
                                If KaishiBlock = "●" Then
                                    '行間ブロック処理用
                                    Kugiri = Split(BlockInfo, "<M ")

                                    ' The count comes from the "<M " pieces. For example,
                                    ' BlockInfo split into four pieces (UBound 3) adds Mrow+1 and
                                    ' Mrow+2.
                                    For i = 1 To UBound(Kugiri) - 1
                                        '終了行が最終を超えているか？
                                        If DanJiMax < Mrow + i Then
                                            Exit For
                                        End If

                                        MatsubiLine = MatsubiLine & F_BLJILineMake(Mrow + i)
                                    Next
                                End If

                            End If

                            '階層利用をセット
                            KaisoM = g_XMLData(MDataRow).F15_KaisoUsed


                            'タグ・属性・ブロックが同じ場合
                            If BlockInfo = MatsubiLine And KaisoM = Kaiso = True Then

                                ' The copy needs both an equal signature and an equal
                                ' F15_KaisoUsed.
                                g_XMLData(MDataRow).F9_ReplaceText = TukamiBlock

                                'セル色データをセット
                                g_XMLData(MDataRow).F16_CellColor = "1"

                                'その下行もブロック設定がなければ編集
                                'ブロック設定あり
                                If KaishiBlock = "●" = True Then

                                    'ブロックは最終行まで設定
                                    g_XMLData(MDataRow).F8_Block = "●"

                                    '行間ブロック処理用
                                    For j = 1 To DanJiMax
                                        '終了行が最終を超えているか？
                                        If DanJiMax < Mrow + j Or DanJiMax < Wrow + j Then
                                            ' Copying stops at whichever of the source or target
                                            ' sequence first runs past DanJiMax.
                                            Exit For
                                        End If

                                        '段・字対応処理
                                        If DanJIMode = 1 = True Then
                                            SDataRow = g_DanNo(Mrow + j)
                                            ' SRow walks the source block and SDataRow the target
                                            ' block, in step.
                                            SRow = g_DanNo(Wrow + j)
                                        ElseIf DanJIMode = 2 = True Then
                                            SDataRow = g_JINo(Mrow + j)
                                            SRow = g_JINo(Wrow + j)
                                        End If

                                        '2行目ブロック設定
                                        TukamiBlockA = g_XMLData(SRow).F8_Block

                                        'ブロック設定が異なる
                                        If TukamiBlockA <> "○" = True Then Exit For

                                        'ブロックは最終行まで設定
                                        g_XMLData(SDataRow).F8_Block = "○"
                                        ' "↑" makes copied continuation rows non-blank, so
                                        ' F_ChikanCheck does not report them later.
                                        g_XMLData(SDataRow).F9_ReplaceText = "↑"
                                        'セル色データをセット
                                        g_XMLData(SDataRow).F16_CellColor = "1"
                                    Next
                                End If
                            End If
                        End If

                    Next Mrow
                End If
            Next Wrow

            ' Reaching here means every row was visited without an exception.
            F_Anaume = True
            Exit Function

        Catch ex As Exception

            ' Edits made before the exception remain in g_XMLData.
            F_Anaume = False
            Exit Function

        End Try

    End Function

	''' <summary>
	''' Returns the first display index from KaishiR up to the tab's maximum whose F9_ReplaceText is
	''' empty, or -1 if there is none. CheckTab 1 selects the 段 rows and 2 the 字 rows; any other
	''' value returns -1.
	''' </summary>
	Function F_ChikanCheck(CheckTab As Integer, KaishiR As Integer, CNflg As Integer) As Integer
		'********************************************************************************
		'機能      :置換文字列スペースが含まれるかどうかのチェック
		'
		'返り値    :Long-ErrCount
		'
		'機能説明  :
		'
		'備考      :
		'********************************************************************************
		Dim Wrow As Integer
		Dim DataRow As Integer
		Dim ChikanBlock As String

		Try
			'----------------------------------------------------------------------------------
			'段
			'----------------------------------------------------------------------------------
			If CheckTab = 1 = True Then
				' For example, with KaishiR 3 and a blank first met at display index 7, the result
				' is 7, not the g_DanNo data index.
				For Wrow = KaishiR To g_DanMax
					'実際の行を取得
					DataRow = g_DanNo(Wrow)
					'置換文字列をセット
                    ChikanBlock = g_XMLData(DataRow).F9_ReplaceText

					'設定がない
					If ChikanBlock = "" = True Then
						' The first hit ends the scan, so later blanks are not counted.
						F_ChikanCheck = Wrow
						Exit Function
					End If
				Next

				'----------------------------------------------------------------------------------
				'字
				'----------------------------------------------------------------------------------
			ElseIf CheckTab = 2 = True Then
				' Same scan over the 字 rows, mapped through g_JINo.
				For Wrow = KaishiR To g_JiMax
					'実際の行を取得
					DataRow = g_JINo(Wrow)
					'置換文字列をセット
                    ChikanBlock = g_XMLData(DataRow).F9_ReplaceText

					'設定がない
					If ChikanBlock = "" = True Then
						F_ChikanCheck = Wrow
						Exit Function
					End If
				Next
			End If

			'エラー数にマイナス１をセット
			F_ChikanCheck = -1

			' An exception also returns -1, the same value as a pass.
			Exit Function

		Catch ex As Exception
			'エラー数にマイナス１をセット
			F_ChikanCheck = -1
		End Try

	End Function

	''' <summary>
	''' StrKaiso holds F15_KaisoUsed of the latest block start ("●"), and ErrRow holds that
	''' start's row index. A "○" row whose value differs is reported under the start row, not its
	''' own. Rows before the first start seen and rows marked g_TAISYOGAI are not compared. Only the
	''' first mismatch is written to the file.
	''' </summary>
	Function F_BlockCheck(SeleRow As Integer, CheckFile As String) As Integer
		'********************************************************************************
		'機能      :ブロック指定時タグのチェック
		'
		'返り値    :Long-エラー行（無し:-1）
		'
		'機能説明  :
		'
		'備考      :
		'********************************************************************************
		Dim Kaiso As String
		' Starts empty, so "○" rows met before any "●" fail the StrKaiso <> "" test and are not
		' compared.
		Dim StrKaiso As String = ""
		Dim DataRow As Integer
		Dim StrBlock As String
		Dim ChikanBlock As String
		' For example, with row 3 "●" of hierarchy A, row 4 "○" A and row 5 "○" B, row 5 fails and
		' 3 is returned, while the file names A and B.
		Dim ErrRow As Integer = 0
		Dim Wrow As Integer
		Dim ErrMessage As String
		Dim sw As StreamWriter

		Try
			'----------------------------------------------------------------------------------
			'段
			'----------------------------------------------------------------------------------
			For Wrow = SeleRow To g_DanMax
				'実際の行を取得
				DataRow = g_DanNo(Wrow)
				'ブロックをセット
                StrBlock = g_XMLData(DataRow).F8_Block
				'階層名をセット
                Kaiso = g_XMLData(DataRow).F15_KaisoUsed
				'置換文字列をセット
                ChikanBlock = g_XMLData(DataRow).F9_ReplaceText

				'ブロック設定がされている
				If StrBlock = "○" And StrKaiso <> Kaiso And StrKaiso <> "" And ChikanBlock <> g_TAISYOGAI = True Then
                    'エラー内容をファイルに追記する
                    sw = New StreamWriter(CheckFile, True, Encoding.Default)

                    ' ErrRow in this message is the block's start row, matching the returned
                    ' value.
                    ErrMessage = "「置換設定(段)」タブをチェックしました。" & vbCrLf & _
                    "ブロック指定するタグは、同じ階層名である必要があります。" & vbCrLf & _
                    "エラーは、　" & ErrRow & "　行目のブロックです。" & vbCrLf & _
                    "階層名が「" & StrKaiso & "」と「" & Kaiso & "」で異なっています。" & vbCrLf & "以上"

                    ' The writer was opened in append mode with the platform default encoding, so
                    ' this text follows anything earlier checks wrote.
                    sw.Write(ErrMessage + vbCrLf)
                    sw.Close()

                    'エラー行を返す
                    F_BlockCheck = ErrRow
                    ' Only the first mismatch is reported, and the remaining rows are not scanned.
                    Exit Function
                End If

                '開始位置がある
				If StrBlock = "●" = True Then
					' The start is recorded after the mismatch test, so a "●" row is never
					' compared with the previous block.
					StrKaiso = Kaiso
					ErrRow = Wrow
				End If
			Next

			'エラー数にマイナス１をセット
			F_BlockCheck = -1

			Exit Function

		Catch ex As Exception
			'エラー数にマイナス１をセット
			F_BlockCheck = -1
		End Try

	End Function

	''' <summary>
	''' Finds the last display index of a block. It starts from the DanJiNo of row SentoRow in the
	''' base table and walks forward while rows are "○".
	''' </summary>
	Function F_BlockMatsuBi(SentoRow As Integer) As Integer
		'********************************************************************************
		'機能      :ブロック指定時タグのチェック
		'   条件：ブロック指定するタグは、同じ階層名である必要がある
		'
		'返り値    :Long-行数
		'
		'機能説明  :
		'
		'備考      :
		'********************************************************************************
		Dim dr As DataRow
		Dim dtB As DataTable
		Dim Wrow As Integer
		Dim GyouSuu As Integer = 0
		Dim DataRow As Integer
		Dim StrBlock As String

		Try
			' The table is taken from the first entry of g_DataTableName and the shared
			' g_XMLBaseDataSet.
			dtB = g_XMLBaseDataSet.Tables(g_DataTableName(1))

			'段数が１以上
			If dtB.Rows.Count > 0 Then

				' SentoRow is used here as a row position in this table. Its DanJiNo value then
				' serves as the display index of the block start.
				dr = dtB.Rows(SentoRow)

				' If no "○" row follows, the start row itself is returned.
				GyouSuu = dr("DanJiNo")

				'先頭行の下からチェック
				For Wrow = CInt(dr("DanJiNo")) + 1 To g_DanMax
					'実際の行を取得
					DataRow = g_DanNo(Wrow)
					'ブロックをセット
                    StrBlock = g_XMLData(DataRow).F8_Block

					'ブロック設定が○以外の場合終了
					If StrBlock <> "○" = True Then Exit For

					' For example, a start at DanJiNo 3 followed by "○" rows 4 and 5 and a non-"○"
					' row 6 returns 5.
					GyouSuu = Wrow

				Next

			End If

			F_BlockMatsuBi = GyouSuu

		Catch ex As Exception
			' On an exception, the last row reached so far is returned, or 0 if none was.
			F_BlockMatsuBi = GyouSuu
		End Try

	End Function

	''' <summary>
	''' Compares every non-"○" 段 row from SeleRow with every non-"○" row in the tab. When the
	''' signature and F15_KaisoUsed match but the replace texts differ, CFLG 1 fills a blank row
	''' from its match, and CFLG 2 appends both rows to the file and returns the outer row.
	''' </summary>
	Function F_MojiDanCheck(SeleRow As Integer, CFLG As Integer, CNflg As Integer, CheckFile As String) As Integer
		'********************************************************************************
		'機能      :段   ：「タグ」、「属性」 が同じ場合、「置換文字列」が一致しているかをチェック
		'   　　　　　二段目以降：「タグ」、「属性」、「開始位置」 が同じ場合、「置換文字列」が一致しているかをチェック
		'   　　　　　この場合「置換文字列」はコピーしてセット
		'
		'返り値    :Long-
		'
		'機能説明  :
		'
		'備考      :
		'********************************************************************************
		Dim Wrow As Integer
		Dim KaisoKaishi As String
		Dim TanKaishi As String
		Dim StrBlock As String
		Dim Kaiso As String
        Dim ChikanBlock As String
        Dim ChikanBlockHold As String

		Dim Mrow As Integer
		Dim DataRow As Integer
		Dim DataRowM As Integer
		Dim StrBlockM As String
		Dim KaisoM As String
		Dim ChikanBlockM As String

        Dim StrData As String
        Dim StrData1 As String


        Dim ErrMessage As String
        Dim sw As StreamWriter

        Try
			'----------------------------------------------------------------------------------
			'段
			'----------------------------------------------------------------------------------
			'先頭行から
			For Wrow = SeleRow To g_DanMax
				'実際の行を取得
				DataRow = g_DanNo(Wrow)
				'ブロックをセット
                StrBlock = g_XMLData(DataRow).F8_Block
				'階層名をセット
                Kaiso = g_XMLData(DataRow).F15_KaisoUsed
				'置換文字列をセット
                ChikanBlock = g_XMLData(DataRow).F9_ReplaceText

				'ブロック設定がされていない
                If StrBlock <> "○" Then
                    ' The held text is reset per outer row, so each blank row takes the text of
                    ' its own first non-blank match.
                    ChikanBlockHold = ""
                    ' Signature of the outer row, compared with each candidate's TanKaishi.
                    KaisoKaishi = F_BLDANLineMake(Wrow)

					'2行目以降チェック
					For Mrow = 0 To g_DanMax
						'実際の行を取得
						DataRowM = g_DanNo(Mrow)
						'ブロックをセット
                        StrBlockM = g_XMLData(DataRowM).F8_Block
						'階層名をセット
                        KaisoM = g_XMLData(DataRowM).F15_KaisoUsed
						'置換文字列をセット
                        ChikanBlockM = g_XMLData(DataRowM).F9_ReplaceText

                        'ブロック設定が無くて、対象外ではない
                        If StrBlockM <> "○" And ChikanBlockM <> g_TAISYOGAI = True Then
                            ' Candidates that are continuation rows or g_TAISYOGAI rows never get
                            ' here. The outer row matching itself is harmless because its texts
                            ' are equal.
                            TanKaishi = F_BLDANLineMake(Mrow)

                            '開始位置、階層名が同じで
                            If KaisoKaishi = TanKaishi And Kaiso = KaisoM Then

                                '置換文字列がちがう<>
                                If ChikanBlock <> ChikanBlockM And ChikanBlock <> g_TAISYOGAI = True Then

                                    '段タブ「置換文字列」入力時の処理({空="")
                                    If CFLG = 1 = True Then

                                        '置換文字列の先頭行がある場合対応
                                        If ChikanBlockHold = "" And ChikanBlockM <> "" = True Then
                                            ' ChikanBlock is not updated after the copy below, so
                                            ' later matches still see a blank and the first held
                                            ' text is kept.
                                            ChikanBlockHold = ChikanBlockM
                                        End If

                                        '置換文字列がブランクの時Ｍ行をコピー
                                        If ChikanBlock = "" And ChikanBlockHold <> "" = True Then

                                            ' Only a blank outer row is filled. Two differing
                                            ' non-blank texts are left unchanged under CFLG 1, and
                                            ' the function still returns -1.
                                            g_XMLData(DataRow).F9_ReplaceText = ChikanBlockHold

                                        End If

                                        'その他タブ「置換文字列」入力時の処理（エラーチェック）
                                    ElseIf CFLG = 2 = True Then

                                        '""以外の文字列処理を追加
                                        '2019/1/11 add
                                        StrData = g_XMLData(DataRow).F11_TreeText
                                        ' F11_TreeText of both rows is trimmed and used only to
                                        ' name the tags in the message.
                                        StrData1 = g_XMLData(DataRowM).F11_TreeText

                                        StrData = Trim(StrData)
                                        StrData1 = Trim(StrData1)

                                        'エラー処理
                                        sw = New StreamWriter(CheckFile, True, Encoding.Default)

                                        ' Row numbers written here are display indices, the same
                                        ' numbering as the returned value.
                                        ErrMessage = "「置換設定(段)」タブをチェックしました。" & vbCrLf &
                                        "「タグ」「属性」「階層利用」「ブロック」が同じで「置換文字列」が異なる行があります。" & vbCrLf &
                                        "エラー行は以下の通りです。" & vbCrLf &
                                        "　" & Wrow & "　行目のタグ「" & StrData & "」の置換文字列「" & ChikanBlock & "」" & vbCrLf &
                                        "　" & Mrow & "　行目のタグ「" & StrData1 & "」の置換文字列「" & ChikanBlockM & "」" & vbCrLf & "以上"

                                        sw.Write(ErrMessage + vbCrLf)
                                        sw.Close()

                                        'エラー行を返す
                                        F_MojiDanCheck = Wrow
                                        ' The outer display index is returned, and F_CheckBunpo
                                        ' passes it back as both CheckSentoRow and CheckEndRow.
                                        Exit Function
                                    End If
                                End If
                            End If
                        End If
                    Next Mrow
                End If
			Next Wrow

			'エラー数にマイナス１をセット
			F_MojiDanCheck = -1

			' An exception also returns -1, the same value as no mismatch.
			Exit Function

		Catch ex As Exception
			'エラー数にマイナス１をセット
			F_MojiDanCheck = -1
		End Try
	End Function

	''' <summary>
	''' The 字 counterpart of F_MojiDanCheck. Rows match on the F_BLJILineMake signature alone,
	''' without F15_KaisoUsed. Outer rows marked g_TAISYOGAI are skipped up front rather than at the
	''' text comparison.
	''' </summary>
	Function F_MojiJiCheck(SeleRow As Integer, CFLG As Integer, CNflg As Integer, checkFile As String) As Integer
		'********************************************************************************
		'機能      :字対応
		'   　　　　　「タグ」、「属性」、「ブロック」 が同じ場合、「置換文字列」が一致しているかをチェック
		'
		'返り値    :Long-
		'
		'機能説明  :
		'
		'備考      :
		'********************************************************************************
		Dim Wrow As Integer
		Dim JiKaishi As String
		Dim TanKaishi As String
		Dim StrBlock As String
		Dim ChikanBlock As String
        Dim ChikanBlockHold As String
		Dim Mrow As Integer
		Dim DataRow As Integer
		Dim DataRowM As Integer
		Dim StrBlockM As String
		Dim ChikanBlockM As String
        Dim StrData As String
        Dim StrData1 As String
        Dim ErrMessage As String
        Dim sw As StreamWriter
        Try

            '----------------------------------------------------------------------------------
            '字
            '----------------------------------------------------------------------------------
            For Wrow = SeleRow To g_JiMax
                '実際の行を取得
                DataRow = g_JINo(Wrow)
                '置換文字列をセット
                ChikanBlock = g_XMLData(DataRow).F9_ReplaceText
                'ブロックをセット
                StrBlock = g_XMLData(DataRow).F8_Block

                'ブロック設定がされていない
                If StrBlock <> "○" And ChikanBlock <> g_TAISYOGAI Then
                    ' Reset per outer row, as in the 段 check.
                    ChikanBlockHold = ""
                    ' Outer signature for the 字 tab.
                    JiKaishi = F_BLJILineMake(Wrow)

                    '2行目以降チェック
                    For Mrow = 0 To g_JiMax
                        '実際の行を取得
                        DataRowM = g_JINo(Mrow)
                        '置換文字列をセット
                        ChikanBlockM = g_XMLData(DataRowM).F9_ReplaceText
                        StrBlockM = g_XMLData(DataRowM).F8_Block

                        'ブロック設定が無くて、対象外ではない
                        If StrBlockM <> "○" And ChikanBlockM <> g_TAISYOGAI Then
                            ' Only non-"○", non-g_TAISYOGAI candidates are compared.
                            TanKaishi = F_BLJILineMake(Mrow)

                            ' Equal signatures are enough here. A row with different F15_KaisoUsed
                            ' can still conflict, unlike on the 段 tab.
                            If JiKaishi = TanKaishi Then
                                '置換文字列が違う
                                If ChikanBlock <> ChikanBlockM Then

                                    '段タブか字タブか
                                    If CFLG = 1 Then
                                        '段タブ「置換文字列」入力時の処理({空指定の文字)

                                        '置換文字列の先頭行がある場合対応
                                        If ChikanBlockHold = "" And ChikanBlockM <> "" Then
                                            ' The first non-blank matching text is held for
                                            ' filling a blank outer row.
                                            ChikanBlockHold = ChikanBlockM
                                        End If

                                        '置換文字列がブランクの時Ｍ行をコピー
                                        If ChikanBlock = "" And ChikanBlockHold <> "" Then
                                            ' ChikanBlock keeps its original blank value, so the
                                            ' held text stays the first one found.
                                            g_XMLData(DataRow).F9_ReplaceText = ChikanBlockHold
                                        End If

                                    ElseIf CFLG = 2 Then

                                        '""以外の文字列処理を追加
                                        '2019/1/11 add
                                        StrData = g_XMLData(DataRow).F11_TreeText
                                        StrData1 = g_XMLData(DataRowM).F11_TreeText

                                        StrData = Trim(StrData)
                                        StrData1 = Trim(StrData1)

                                        'エラー処理
                                        sw = New StreamWriter(checkFile, True, Encoding.Default)

                                        ' Both conflicting rows are written with their trimmed
                                        ' tree text and replace text, numbered by display index.
                                        ErrMessage = "「置換設定(字)」タブをチェックしました。" & vbCrLf &
                                        "「タグ」「属性」「ブロック」が同じで「置換文字列」が異なる行があります。" & vbCrLf &
                                        "エラー行は以下の通りです。" & vbCrLf &
                                        "　" & Wrow & "　行目のタグ「" & StrData & "」の置換文字列「" & ChikanBlock & "」" & vbCrLf &
                                        "　" & Mrow & "　行目のタグ「" & StrData1 & "」の置換文字列「" & ChikanBlockM & "」" & vbCrLf & "以上"

                                        sw.Write(ErrMessage + vbCrLf)
                                        sw.Close()

                                        'エラー行を返す
                                        F_MojiJiCheck = Wrow
                                        ' Only the first conflict is reported, and the outer row's
                                        ' display index is returned.
                                        Exit Function

                                    End If
                                End If
                            End If
                        End If
                    Next Mrow
                End If

            Next Wrow

            'エラー数にマイナス１をセット
            F_MojiJiCheck = -1

            Exit Function

        Catch ex As Exception
            'エラー数にマイナス１をセット
            F_MojiJiCheck = -1
        End Try

    End Function

End Module
