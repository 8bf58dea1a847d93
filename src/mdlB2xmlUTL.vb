''' <summary>
''' Holds the tool's shared state as public module fields, plus helpers that fill that state from
''' the startup folder, style files, the MCL list and XML folders. F_MYBasePathSet has to run first,
''' because F_FNAMESet, F_LoadMCLFile and F_WriteDebugLogFile build their paths from g_MYBasePath.
''' F_FNAMESet then sets the temp folder, which the check-file path, the non-tag file path and
''' F_CopyDTDFile depend on. The style and MCL readers clear and refill the global ArrayLists that
''' other code reads as tag lists. Each Function reports its result as a Boolean return.
''' </summary>
Module mdlB2xmlUTL
#Region "定数定義"
    '----------------------------------------------------------
    '■定数定義領域
    '                  
    '==========================================================

   
    Public g_PerlPath As String = ""
    Public g_HelpFile As String
    Public g_ActivePerlPath As String
    Public g_MYBasePath As String
    Public g_AppliTitle As String = "B2-xmlUTL"
    Public g_NewNameB2i As String = "新規.b2x"
    Public g_tmpNativeFolder As String = "B2xmlUTL"

    Public g_frmProgress As frmProgress
    Public g_gblnCancelFlag As Boolean = False
    ''' <summary>
    ''' Three entries, indices 0 to 2, all filled by F_FNAMESet.
    ''' </summary>
    Public g_BackColor(2) As Color
    Public g_ChangeHenkan As Integer = 0
    Public g_B2xmlUTLTempFolder As String = ""

    ''' <summary>
    ''' Refilled by F_GetStyleTagText, which puts four default paragraph tags first and then the tag
    ''' names it finds.
    ''' </summary>
    Public g_B2StyleDanList As New ArrayList
    Public g_B2StyleCharaList As New ArrayList
    ''' <summary>
    ''' Both this list and the one above are cleared and refilled together by F_GetStyleMacroName.
    ''' </summary>
    Public g_B2StyleMacroList As New ArrayList
    ''' <summary>
    ''' Filled by F_GetMCLTagList, which only appends; F_LoadMCLFile clears it first.
    ''' </summary>
    Public g_B2StyleMCLComList As New ArrayList
    Public g_TextEditorPath As String
    Public g_TAISYOGAI As String = "【×】対象外"
    Public g_ReDocumetFileName As String
    Public g_XMLFileName As String
    Public g_B2XFileName As String
    Public g_XMLData() As T_XMLData
    Public g_XMLDataKari() As T_XMLData
    Public g_B2xTableData() As T_B2XTableData

    Public g_ReplaceLeftComb As Integer = 0
    Public g_ReplaceRigthComb As Integer = 0
    ''' <summary>
    ''' Every field is a String, including the counts, so callers convert them when they need
    ''' numbers.
    ''' </summary>
    Public Structure T_B2XTableData
        Public F0_SerchData As String
        Public F1_ReplaceData As String
        Public F2_SentoTag As String
        Public F3_KaisoName As String
        Public F4_BlockCount As String
        Public F5_XMLMatchCount As String
        Public F6_DanORJi As String
        Public F7_PushPop As String
        Public F8_ORGData As String
    End Structure
    Public Structure T_XMLData
        Public F0_RowNo As String
        Public F1_Kaiso As String               'リレーション
        Public F2_ZetaiPath As String           '絶対パス
        Public F3_NodeName As String            'タグ名
        Public F4_DanOrJi As String             '段落、字下
        Public F5_EndTag As String              '開始タグ、終了タグ
        Public F6_Naiyo As String               '置換表置換後のコンテンツ
        Public F6_Naiyo_org As String           '置換表置換前のコンテンツ
        Public F7_Zokusei As String             '属性、
        Public F8_Block As String               'ブロック
        Public F9_ReplaceText As String         '出力後のテキスト
        Public F10_KaisoViewFlg As String       '概要表示
        Public F11_TreeText As String           'ツリー
        Public F12_ChildNode As String          '子ノードコンテンツ
        Public F13_ZokuseiNaiyo As String       '属性テキスト＋コンテンツ
        Public F14_EndOrStartTagFlg As String   'スタートタグフラグ
        Public F15_KaisoUsed As String          '概要使用フラグ
        Public F16_CellColor As String          ' 背景色
        Public F17_KaisoName As String          ' 階層名
        Public F18_NaiyoSyosai As String        ' 内容詳細
    End Structure
    Public g_XMLBaseDataSet As New DataSet("XMLBaseDataSet")
    ''' <summary>
    ''' Declared with four slots, but F_FNAMESet fills only indices 0 to 2.
    ''' </summary>
    Public g_DataTableName(3) As String
    Public g_ALLKaisoNAMEList As New ArrayList
    Public g_DanNo() As Integer
    Public g_JINo() As Integer
    Public g_NonTagTableFile As String
    Public g_NonTagFLG As Boolean = False

    Public g_UnusedKihonList As ArrayList = New ArrayList()
    Public g_UnusedDanList As ArrayList = New ArrayList()
    Public g_UnusedJiList As ArrayList = New ArrayList()

#End Region

#Region "変数定義"
    '----------------------------------------------------------
    '■変数定義領域
    '                  
    '==========================================================
    Public g_PUSHName As String = "利用する"
    Public g_POPName As String = "階層終了"
    Public g_frmRep As frmReplace
    Public g_ETCCheckFLG As Boolean = False
    Public g_ReplaceFormFlG As Boolean = False
    Public g_CheckFile As String
    Public g_DanMax As Integer = 0
    Public g_JiMax As Integer = 0
    Public g_XCn As Integer = 0
    Public g_KihonDbClickFLG As Integer
    Public g_KihonDbClickFLG1 As Integer
    Public g_KihonDbClickFLG2 As Integer


#End Region

#Region "構造体定義"
    Structure T_B2XSaveData
        Dim F0_SerchText As String
        Dim F1_ReplaceText As String
        Dim F2_KaisoName As String
        Dim F3_BlockCount As String
        Dim F4_WriteData As String
        Dim F5_NodeName As String
        Dim F6_ZetaiPath As String
        Dim F7_Zokusei As String
    End Structure

#End Region

#Region "パス取得"

    '********************************************************************************
    '機能:起動パスの取得
    '********************************************************************************
    Public Function F_MYBasePathSet() As Boolean
        Try
            ' The trailing backslash added below lets callers append file names directly, as in
            ' g_MYBasePath & "MCL一覧.txt".
            g_MYBasePath = Application.StartupPath
            If Right$(g_MYBasePath, 1) <> "\" Then
                g_MYBasePath = g_MYBasePath & "\"
            End If

            Return True
        Catch ex As Exception
            ' On failure a fixed folder is used and False is returned, so g_MYBasePath is set on
            ' both paths.
            g_MYBasePath = "C:\Soldetro\B2-xml\"
            Return False
        End Try
    End Function
    '********************************************************************************
    '機能:INIFILENAMEの生成
    '********************************************************************************
    Public Function F_FNAMESet() As Boolean

        Try
            Dim strWindowsFolder As String = ""
            ' If no Windows folder comes back and strWindowsFolder stays empty, the bare name
            ' "Notepad" is used and left for the system search path to resolve.
            F_GetWindowsPath("", strWindowsFolder)
            g_HelpFile = g_MYBasePath & "B2xml.pdf"

            If strWindowsFolder = "" Then
                g_TextEditorPath = "Notepad"
            Else
                g_TextEditorPath = strWindowsFolder & "\Notepad.exe"
            End If

            g_BackColor(0) = System.Drawing.SystemColors.Control
            g_BackColor(1) = Color.White
            g_BackColor(2) = Color.LemonChiffon

            ' The check-result and non-tag file paths below are joined directly onto this folder,
            ' so this call must come before them.
            Call F_GetTempFolder(g_DefaultTempPath, g_B2xmlUTLTempFolder)

            g_DataTableName(0) = "BASEXML_TBL"
            g_DataTableName(1) = "DANXML_TBL"
            g_DataTableName(2) = "JIXML_TBL"

            g_CheckFile = g_B2xmlUTLTempFolder & "チェック結果.txt"

            g_NonTagTableFile = g_B2xmlUTLTempFolder & "編集不可能なタグ.txt"

            ' Only this line returns True; an exception falls into the empty Catch, and the
            ' function then ends with the Boolean default, False.
            Return True
        Catch ex As Exception

        End Try
    End Function
    '********************************************************************************
    '機能:DEBUGログファイルの生成
    '********************************************************************************
    Public Function F_WriteDebugLogFile(ByVal SectionName As String, ByVal SetText As String) As Boolean

        Try
            Dim blnResult As Boolean
            Dim strTempFolder As String = ""

            ' The log goes to a temp folder derived from g_MYBasePath, not from
            ' g_B2xmlUTLTempFolder.
            Call F_GetTempFolder(g_MYBasePath, strTempFolder)

            Dim strDebugFile As String = strTempFolder & "Debug.log"
            Dim dt As New System.DateTime(Date.Now.Ticks)
            Dim nowtime As String = dt.ToString("yyyy-MM-dd HH:mm:ss.fff")
            ' Each entry is written INI style: the millisecond timestamp is the key and SetText is
            ' the value, under the given section.
            blnResult = F_WriteIniFileValue(strDebugFile, SectionName, nowtime, SetText)
            If blnResult = False Then
                Return False
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    '********************************************************************************
    '機能:置換表の文字列を置換（\u2xxx⇒\\u2xxx、\_d⇒\\_d）
    '********************************************************************************
    Public Function F_RepTableEnTaio(ByVal repFile As String, ByVal newFile As String) As Boolean

        Dim objRegExp As Object
        ' Uses the late-bound VBScript.RegExp COM object, so the pattern and Replace syntax follow
        ' VBScript rules, such as $1 and $2 for groups.
        objRegExp = CreateObject("VBScript.RegExp")
        ' The first group captures the preceding character, or the line start, and it must not be
        ' a backslash; an escape that is already doubled is therefore left as it is.
        Dim ptn1 As String = "(^|[^\\])\\u([0-9a-fA-F])"
        Dim ptn2 As String = "(^|[^\\])\\_([a-z])"
        Dim strRead As String
        ' Both files use the system default ANSI encoding, and newFile is overwritten because
        ' append is False.
        Dim sr As New System.IO.StreamReader(repFile, System.Text.Encoding.Default)

        Dim sw As New System.IO.StreamWriter(newFile, False, System.Text.Encoding.Default)

        ' The first line is read before the loop and the next one at the end of each pass;
        ' ReadLine returning Nothing ends the loop.
        strRead = sr.ReadLine

        Try
            Do While Not strRead Is Nothing

                With objRegExp
                    .Global = True

                    '2017/02/22すでに\\u1234などの場合置き換わらない
                    .Pattern = ptn1
                    strRead = .Replace(strRead, "$1\\u$2")
                    .Pattern = ptn2
                    ' Only \_ followed by a lowercase letter is doubled, as in "x\_d" becoming
                    ' "x\\_d".
                    strRead = .Replace(strRead, "$1\\_$2")

                End With

                sw.WriteLine(strRead)

                strRead = sr.ReadLine
            Loop

        Catch ex As Exception
            Return False
        Finally
            ' Both streams are closed even after an exception, so whatever lines were already
            ' written remain in newFile.
            sr.Close()
            sw.Close()
            objRegExp = Nothing
        End Try

        Return True
    End Function

    '********************************************************************************
    '機能:スタイルファイルからタグの名前、記述するタグのスタイルを拾い出す
    '********************************************************************************
    Public Function F_GetStyleTagText(ByVal TempStyleName As String, ByVal TempTextName As String) As Boolean

        Dim enc As System.Text.Encoding
        Dim strText As String = ""

        ' A missing file returns before the list is cleared, so the previous tag list stays.
        If F_ExistFile(TempStyleName, True) = False Then Return False

        g_B2StyleDanList.Clear()
        'デフォルトのタグを設定
        g_B2StyleDanList.Add("<""標準"">")
        g_B2StyleDanList.Add("<""小組終了"">")
        g_B2StyleDanList.Add("<""組替え終了"">")
        g_B2StyleDanList.Add("<""組替え区切り"">")

        Dim strWord As String = ""
        Dim strWord2 As String = ""

        ' The style file is read in the encoding F_GetEncoding detects, but the output is written
        ' in the default ANSI encoding.
        enc = F_GetEncoding(TempStyleName)
        'StyleTagファイルのOPEN
        Dim sRead As New System.IO.StreamReader(TempStyleName, enc)
        ' Opened in append mode, so rows accumulate in TempTextName across calls.
        Dim sWrite As New System.IO.StreamWriter(TempTextName, True, System.Text.Encoding.Default)
        Try
            Dim strOneLine As String
            Dim strBUF As String
            Dim ary() As String
            Dim lngBlock As Long = 0
            strOneLine = sRead.ReadLine
            Do While Not strOneLine Is Nothing
                ' lngBlock is the brace depth; header lines are recognised at depth 0 and REP/NEXT
                ' lines only at depth 1, so deeper nesting is ignored.
                If lngBlock = 0 Then
                    ' Example: the header "PARA 見出し {" has no "=" and ends in " {", so trimming
                    ' gives "PARA 見出し" and splitting gives two words; the tag name becomes "見出し"
                    ' and the default REP value is "1".
                    If InStr(1, strOneLine, "=") = 0 And Right(strOneLine, 2) = " {" Then
                        strBUF = strOneLine
                        strBUF = Mid(strOneLine, 1, Len(strOneLine) - 2)

                        ary = Split(strBUF, " ")
                        '属性の値なし
                        If UBound(ary) = 1 Then
                            strWord = ary(1)
                            strWord2 = "1"
                            strText = ""

                        End If
                    End If
                ElseIf lngBlock = 1 Then

                    ' Inside the block, a line like "REP 2" replaces the default with the text
                    ' from column 5, here "2".
                    If Mid$(strOneLine, 1, 3) = "REP" Then
                        strWord2 = Mid$(strOneLine, 5)
                    End If
                    If Mid$(strOneLine, 1, 4) = "NEXT" Then
                        strText = Mid$(strOneLine, 6)

                        ' A line "NEXT abc" writes the row "見出し<TAB>abc<TAB>2" and adds <"見出し"> to
                        ' the paragraph list.
                        sWrite.WriteLine(strWord & vbTab & strText & vbTab & strWord2)
                        If Not strWord = "" Then
                            g_B2StyleDanList.Add("<""" & strWord & """>")
                        End If
                    End If

                End If
                ' The depth is updated after the line is handled, so the header line itself is
                ' still processed at depth 0.
                If InStr(1, strOneLine, "{") > 0 Then
                    lngBlock = lngBlock + 1
                End If
                If InStr(1, strOneLine, "}") > 0 Then
                    lngBlock = lngBlock - 1
                End If
                strOneLine = sRead.ReadLine
            Loop
        Catch ex As Exception
            Return False
        Finally
            sWrite.Close()
            sRead.Close()
        End Try
        Return True
    End Function
    '********************************************************************************
    '機能:スタイルファイルからマクロ、スタイルタグを拾い出す
    '********************************************************************************
    Public Function F_GetStyleMacroName(ByVal TempStyleName As String) As Boolean
        If F_ExistFile(TempStyleName, True) = False Then Return False

        g_B2StyleCharaList.Clear()
        g_B2StyleMacroList.Clear()
        Dim strWord As String
        Dim sRead As New System.IO.StreamReader(TempStyleName, System.Text.Encoding.Default)
        Dim strOneLine As String
        strOneLine = sRead.ReadLine
        Try
            Do While Not strOneLine Is Nothing
                If InStr(1, strOneLine, "MACRO") > 0 Then
                    ' Mid from column 7 with length Len−8 drops the first six and the last two
                    ' characters. For example, "MACRO Tab(n) {" yields "Tab(n)", and after the
                    ' replaces the entry becomes "<M Tab n>".
                    strWord = "<M " & Mid(strOneLine, 7, Len(strOneLine) - 8) & ">"
                    strWord = Replace(strWord, ")", "")
                    strWord = Replace(strWord, "(", " ")
                    ' For an argument-free macro like "MACRO Tab() {", the replaces give "<M Tab
                    ' >", and this step trims that to "<M Tab>".
                    strWord = Replace(strWord, " >", ">")
                    g_B2StyleMacroList.Add(strWord)

                ElseIf Mid(strOneLine, 1, 5) = "STYLE" Then
                    strWord = Mid(strOneLine, 7, Len(strOneLine) - 8)
                    g_B2StyleCharaList.Add("<S " & strWord & ">")
                End If
                strOneLine = sRead.ReadLine
            Loop
        Catch ex As Exception
            Return False
        Finally
            sRead.Close()
        End Try
        Return True
    End Function
    '********************************************************************************
    '機能:MCLタグを収集する
    '********************************************************************************
    Public Function F_GetMCLTagList(ByVal MCLFile As String) As Boolean

        Dim sRead As New System.IO.StreamReader(MCLFile, System.Text.Encoding.Default)
        Try
            Dim strOneLine As String
            strOneLine = sRead.ReadLine
            Do While Not strOneLine Is Nothing
                ' Blank lines are skipped and every other line is added as is.
                If strOneLine <> "" Then
                    g_B2StyleMCLComList.Add(strOneLine)
                End If
                strOneLine = sRead.ReadLine
            Loop
            ' "<C >" is appended after the file's lines, so it always comes last when the read
            ' succeeds.
            g_B2StyleMCLComList.Add("<C >")
        Catch ex As Exception
            Return False
        Finally
            sRead.Close()
        End Try
        Return True
    End Function
    '********************************************************************************
    '機能:MCL一覧ファイルを読み込む
    '********************************************************************************
    Public Function F_LoadMCLFile() As Boolean
        Try
            Dim TempMCLFile As String = g_MYBasePath & "MCL一覧.txt"
            g_B2StyleMCLComList.Clear()
            ' If the file is missing, the list stays empty with no "<C >", and True is still
            ' returned; the result of F_GetMCLTagList is not checked.
            If F_ExistFile(TempMCLFile, True) Then
                F_GetMCLTagList(TempMCLFile)
            End If
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    '********************************************************************************
    '機能:DTDファイルの写し
    '********************************************************************************
    Public Function F_CopyDTDFile(ByVal XMLFileName As String) As Boolean
        Dim FileList As New ArrayList
        Try
            Call F_GetFolderInFile(F_GetFolderPath(XMLFileName), "*.dtd/*.ent", FileList)
            For L = 0 To FileList.Count - 1
                Dim strNewFolderPath As String = FileList.Item(L).ToString
                ' The XML folder prefix is replaced by the temp folder, which keeps the relative
                ' layout: with the XML in C:\w, C:\w\sub\x.dtd maps to the temp folder &
                ' "sub\x.dtd".
                strNewFolderPath = Replace(strNewFolderPath, F_GetFolderPath(XMLFileName) & "\", g_B2xmlUTLTempFolder)
                Call F_MakeFolder(F_GetFolderPath(strNewFolderPath))
                ' The destination folder is created first, and existing copies are overwritten.
                F_CopyFile(FileList.Item(L).ToString, strNewFolderPath, True)
            Next L
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region


End Module
