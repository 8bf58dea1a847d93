' Turns an XML file into flat row tables for an editing grid. F_LoadXMLFile parses the file and
' stores the root as row 0 of g_XMLDataKari, then the recursive DisplayNode appends one row per
' element with its depth, parent path, name, 段/字 class, attributes and text. F_MakeXmlSetData
' copies those rows into g_XMLData and calls F_EndTagMake to insert end-tag rows wherever the next
' row is not deeper. F_SetDanJiDataKosei spreads the 字 class to every row sharing a 字 row's name.
' F_MakeXMLDanJiData indexes 段 and 字 rows into g_DanNo and g_JINo and then lets F_SetTreeTag write
' indented tree text; every step reads and writes these shared module arrays.
Imports System.Xml
Imports System.IO


Module mdlXML

    '--------------------------------------------------------------------
    '   機能：Xml読込取込
    '   備考：
    '--------------------------------------------------------------------
    Public Function F_ChecKXMLLoad(ByVal XMLName As String) As Boolean
        ' Only checks that the file parses, DTD resolution included; the document is discarded and
        ' an exception of any type yields False.
        Dim xmlDoc As New System.Xml.XmlDocument

        Try
            ' The DTD beside the file (F_CopyDTDFile) is read, so its entities are declared.
            xmlDoc.XmlResolver = New XmlUrlResolver()
            'Load()の引数にはファイル名を渡します
            xmlDoc.Load(XMLName)

            Return True
        Catch ex As Exception
            '例外が発生した時の処理
            Return False
        Finally
            xmlDoc = Nothing
        End Try
    End Function

    '--------------------------------------------------------------------
    '   機能：Xml読込取込
    '   備考：
    '--------------------------------------------------------------------
    Public Function F_LoadXMLFile(ByVal XMLName As String) As Boolean

        ' Resets the shared row table and its index so each load starts from a single row 0,
        ' filled with the root below; DisplayNode appends from g_XCn + 1.
        ReDim g_XMLDataKari(0)
        g_XCn = 0


        Dim xmlDoc As New System.Xml.XmlDocument

        Try
            ' The DTD beside the file (F_CopyDTDFile) is read, so its entities are declared.
            xmlDoc.XmlResolver = New XmlUrlResolver()
            'Load()の引数にはファイル名を渡します
            xmlDoc.Load(XMLName)

            'Rootを取得する
            Try
                'Rootを取得する
                Dim rootElm As System.Xml.XmlElement = xmlDoc.DocumentElement

                'Rootの場合は開層は常に"0"
                g_XMLDataKari(g_XCn).F1_Kaiso = "0"
                'Pathは常に"/"
                g_XMLDataKari(g_XCn).F2_ZetaiPath = "/"
                'Root(最上位)のノード名を取得
                g_XMLDataKari(g_XCn).F3_NodeName = rootElm.Name
                '字段区分は常段(根ノードは常に段扱い)
                g_XMLDataKari(g_XCn).F4_DanOrJi = "段"
                '内容有無区分に"無"をセット
                g_XMLDataKari(g_XCn).F6_Naiyo = "無"
                g_XMLDataKari(g_XCn).F18_NaiyoSyosai = ""

                '親ノードのInnerテキストを取得する 　(コー他は除去)
                Dim strNoodeInnerText As String
                strNoodeInnerText = rootElm.Value
                strNoodeInnerText = Replace(strNoodeInnerText, vbTab, "")
                strNoodeInnerText = Replace(strNoodeInnerText, vbCrLf, "")
                strNoodeInnerText = Replace(strNoodeInnerText, vbCr, "")
                strNoodeInnerText = Replace(strNoodeInnerText, vbLf, "")
                If strNoodeInnerText <> "" Then
                    g_XMLDataKari(g_XCn).F6_Naiyo = "有"
                    g_XMLDataKari(g_XCn).F18_NaiyoSyosai = strNoodeInnerText
                End If

                '属性情報取得

                '属性数が１つ以上ある場合
                If rootElm.Attributes.Count > 0 Then
                    g_XMLDataKari(g_XCn).F7_Zokusei = ""
                    Dim cnt As Integer

                    '属性数だけループ
                    For cnt = 0 To rootElm.Attributes.Count - 1
                        ' Attributes are joined as name="value" pairs separated by tabs, e.g.
                        ' id="1" and type="x" give id="1"<tab>type="x", the same form DisplayNode
                        ' builds for child rows.
                        g_XMLDataKari(g_XCn).F7_Zokusei = g_XMLDataKari(g_XCn).F7_Zokusei & rootElm.Attributes.Item(cnt).Name & "=""" & rootElm.Attributes.Item(cnt).Value & """"
                        If cnt < rootElm.Attributes.Count - 1 Then
                            g_XMLDataKari(g_XCn).F7_Zokusei = g_XMLDataKari(g_XCn).F7_Zokusei & vbTab
                        End If
                    Next
                End If

                'root(最上位の子ノード)なので下段の(子)ノードが存在する
                g_XMLDataKari(g_XCn).F12_ChildNode = "1"

                'ノード木取込
                Dim rootChdNode As System.Xml.XmlNodeList
                ' Starts from the document's children rather than the root's, so DisplayNode sees
                ' any declaration or doctype node and the root at its first level, where nothing
                ' is recorded; the root's children are then recorded with depth 1.
                rootChdNode = xmlDoc.ChildNodes
                DisplayNode(rootChdNode, 0)
            Catch ex As System.Xml.XmlException
                Return False
            End Try

            ' DisplayNode catches its own exceptions and its result is ignored here, so a walk
            ' that stopped early still gives True. Only FileNotFoundException and XmlException
            ' become False below; other exception types propagate to the caller.
            Return True

        Catch ex As System.IO.FileNotFoundException
            'ファイルが存在しない時の処理

            Return False
        Catch ex As System.Xml.XmlException
            '存在するファイルがXML的に正しくない時の処理

            Return False
        Finally
            xmlDoc = Nothing
        End Try

    End Function

    '--------------------------------------------------------------------
    '   機能：Xmlノード木取込
    '   備考：
    '--------------------------------------------------------------------
    Public Function DisplayNode(ByRef Nodes As System.Xml.XmlNodeList, ByVal Indent As Long) As Boolean

        ' Indent is the nesting level of the nodes in Nodes: 1 for the document's children, 2 for
        ' the root's children, and so on; the depth stored in F1_Kaiso is Indent - 1.
        Indent = Indent + 1
        Dim node As System.Xml.XmlNode

        Dim str_NodeName As String
        Dim str_WkBefore3Line As String
        Dim str_WkAfter3Line As String
        Dim str_WkTag As String

        Dim strNoodeInnerText As String

        Try
            For Each node In Nodes
                ' At level 1 nothing is recorded, since the root is already row 0, but the
                ' recursion at the end of the loop still descends.
                If Indent > 1 Then
                    'テキスト情報は無視する
                    If node.NodeType = XmlNodeType.Element Then

                        ' Each element gets a new row after the last one; text nodes met later in
                        ' the walk write into this row through g_XCn, so the index moves only
                        ' here.
                        g_XCn = g_XCn + 1
                        ReDim Preserve g_XMLDataKari(g_XCn)
                        '開層:　親の開層+1
                        g_XMLDataKari(g_XCn).F1_Kaiso = CStr(Indent - 1)

                        'Path:　親のpathを戻して上位までをpath
                        Dim strParentNode As String
                        strParentNode = ""

                        Try
                            Dim nodeParent As XmlNode
                            nodeParent = node.ParentNode
                            ' The climb prepends each ancestor's name; when it reaches the
                            ' document node, whose OwnerDocument is null, evaluating the condition
                            ' throws NullReferenceException, which is caught below and ends the
                            ' climb.
                            Do Until nodeParent.OwnerDocument.DocumentElement.Name = ""
                                strParentNode = nodeParent.Name & "/" & strParentNode
                                nodeParent = nodeParent.ParentNode

                            Loop
                        Catch ex As NullReferenceException
                            '参照先がない場合...一番上なので処理終端

                        Catch ex As Exception

                        End Try
                        ' Example: for <c> inside <b> inside root <r>, strParentNode is "r/b/" and
                        ' the stored path is "/r/b/"; the path holds as many names as the depth in
                        ' F1_Kaiso (2 here).
                        g_XMLDataKari(g_XCn).F2_ZetaiPath = "/" & strParentNode

                        'NodeName
                        str_NodeName = node.Name
                        g_XMLDataKari(g_XCn).F3_NodeName = node.Name

                        '内容有無区分に"無"をセット
                        g_XMLDataKari(g_XCn).F6_Naiyo = "無"
                        ' Starting empty matters: the text branch below stores the first text
                        ' piece without a separator and adds "／■■■／" only before later pieces.
                        g_XMLDataKari(g_XCn).F18_NaiyoSyosai = ""

                        str_WkBefore3Line = node.OuterXml
                        '段 と 字　の判定

                        '属性抽出
                        If InStr(1, str_WkBefore3Line, "<" & str_NodeName & ">") = 1 Then
                            str_WkTag = ""
                            'attributeが存在しない場合（属性情報を空白セット）
                            str_WkTag = g_XMLDataKari(g_XCn).F7_Zokusei
                        Else
                            'Attributeが存在する場合（属性情報を抽出）
                            str_WkTag = Mid(str_WkBefore3Line, InStr(1, str_WkBefore3Line, "<" & str_NodeName & " ") + Len("<" & str_NodeName & " "), InStr(InStr(1, str_WkBefore3Line, "<" & str_NodeName & " ") + Len("<" & str_NodeName & " "), str_WkBefore3Line, ">") - InStr(1, str_WkBefore3Line, "<" & str_NodeName & " ") - Len("<" & str_NodeName & " "))
                            '空白タグの場合の最後の「/」は外す
                            If Right(str_WkTag, 1) = "/" Then
                                str_WkTag = Mid(str_WkTag, 1, Len(str_WkTag) - 1)
                            End If
                            str_WkTag = Trim(str_WkTag)
                            ' The text between "<name " and the first ">" is taken, a self-closing
                            ' "/" removed, and each '" ' between attributes turned into '"' plus a
                            ' tab; e.g. <item id="1" type="x"/> gives id="1"<tab>type="x", while
                            ' "<item />" gives "" because only the "/" was left.
                            str_WkTag = Replace(str_WkTag, """ ", """" & vbTab)
                            g_XMLDataKari(g_XCn).F7_Zokusei = str_WkTag
                        End If

                        ' With at most one child node the class is decided from the parent's
                        ' serialized text; with two or more children the element is always 段.
                        If node.ChildNodes.Count <= 1 Then
                            '1.子ノード無し(かつテキスト無し)の場合は１行目と2行目で判定可能
                            '2.子ノードがひとつ(かつテキスト無し)の場合は以下で判定が可能

                            str_WkBefore3Line = node.ParentNode.OuterXml
                            '改行、制御文字を削除する(なぜ抽出データに制御文字が紛れ込むのか?)
                            str_WkBefore3Line = Replace(str_WkBefore3Line, vbTab, "")
                            ' Tabs and line breaks are removed from the parent's text so tags
                            ' separated only by them become adjacent; spaces are kept.
                            str_WkBefore3Line = Replace(str_WkBefore3Line, vbCr, "")
                            str_WkBefore3Line = Replace(str_WkBefore3Line, vbLf, "")


                            Dim str_WkBeforeZenHanTag As String = ""
                            Dim str_WkBeforeKoukiTag As String
                            str_WkAfter3Line = ""
                            '２行目(開始タグ)
                            str_WkBeforeKoukiTag = "</" & str_NodeName & ">"
                            '３行目(開始終了タグ)
                            If g_XMLDataKari(g_XCn).F7_Zokusei <> "" Then
                                ' Rebuilds the start tag as it appears in OuterXml, attributes
                                ' space-separated again, e.g. '<item id="1" type="x"'.
                                str_WkBeforeZenHanTag = "<" & str_NodeName & " " & str_WkTag
                                str_WkBeforeZenHanTag = Replace(str_WkBeforeZenHanTag, vbTab, " ")
                            Else
                                str_WkBeforeZenHanTag = ("<" & str_NodeName)
                            End If

                            str_WkAfter3Line = str_WkBeforeZenHanTag & ">"
                            str_WkBeforeZenHanTag = str_WkBeforeZenHanTag & " />"

                            ' 段 when the element sits directly between tags in the parent's text:
                            ' as an empty tag "<name .../>" right after ">" and before "<", or
                            ' with its start tag right after ">" and "</name>" right before "<".
                            ' In "<p>abc<b>x</b>def</p>" the tag is surrounded by text, so b is 字.
                            If (InStr(1, str_WkBefore3Line, ">" & str_WkBeforeZenHanTag & "<") > 0 Or (InStr(1, str_WkBefore3Line, ">" & str_WkAfter3Line) > 0 And InStr(1, str_WkBefore3Line, str_WkBeforeKoukiTag & "<") > 0)) Then
                                g_XMLDataKari(g_XCn).F4_DanOrJi = "段"
                            Else
                                g_XMLDataKari(g_XCn).F4_DanOrJi = "字"
                            End If
                        Else
                            '3.子ノードがふたつ以上ある時 ... 　"段"
                            g_XMLDataKari(g_XCn).F4_DanOrJi = "段"
                        End If

                        ' HasChildNodes counts text children too, so a leaf element holding only
                        ' text still gets "1".
                        If node.HasChildNodes = True Then
                            'childNodeを持っていた
                            g_XMLDataKari(g_XCn).F12_ChildNode = "1"
                        Else
                            'childNodeは無い
                            g_XMLDataKari(g_XCn).F12_ChildNode = "0"
                        End If

                    ElseIf node.NodeType = XmlNodeType.Text Then

                        '親ノードのInnerテキストを取得する 　(コー他は除去)
                        strNoodeInnerText = node.Value
                        ' Text is stored on row g_XCn, the element row added most recently in the
                        ' walk; that is the enclosing element when the text comes before any child
                        ' element.
                        strNoodeInnerText = Replace(strNoodeInnerText, vbTab, "")
                        strNoodeInnerText = Replace(strNoodeInnerText, vbCrLf, "")
                        strNoodeInnerText = Replace(strNoodeInnerText, vbCr, "")
                        strNoodeInnerText = Replace(strNoodeInnerText, vbLf, "")
                        If strNoodeInnerText <> "" Then
                            g_XMLDataKari(g_XCn).F6_Naiyo = "有"


                            ' Several text pieces on one row are joined: a later piece is preceded
                            ' by "／■■■／", and a piece whose parent is an entity reference is
                            ' followed by "／■□■／". E.g. "A", then entity text "B", then "C" give
                            ' "AB／■□■／／■■■／C".
                            If g_XMLDataKari(g_XCn).F18_NaiyoSyosai = "" Then

                                If node.ParentNode.NodeType = XmlNodeType.EntityReference Then
                                    g_XMLDataKari(g_XCn).F18_NaiyoSyosai = strNoodeInnerText & "／■□■／"
                                Else
                                    g_XMLDataKari(g_XCn).F18_NaiyoSyosai = strNoodeInnerText
                                End If

                            Else

                                If node.ParentNode.NodeType = XmlNodeType.EntityReference Then
                                    g_XMLDataKari(g_XCn).F18_NaiyoSyosai = g_XMLDataKari(g_XCn).F18_NaiyoSyosai & strNoodeInnerText & "／■□■／"
                                Else
                                    g_XMLDataKari(g_XCn).F18_NaiyoSyosai = g_XMLDataKari(g_XCn).F18_NaiyoSyosai & "／■■■／" & strNoodeInnerText
                                End If

                            End If

                        End If
                    Else
                        '処理対象外!
                    End If
                End If

                ' Every node with children is descended into, entity references included, so an
                ' entity reference node adds one level to the depth of the elements inside it.
                If node.HasChildNodes Then
                    'child Nodeが存在した場合は自分を再呼び出し(再帰的に全てのノードを処理する)
                    DisplayNode(node.ChildNodes, Indent)
                End If

            Next

            Return True

        Catch ex As Exception
            ' An exception ends this level's loop with False; the recursive call above ignores
            ' that result, so the walk goes on at the level above.
            Return False
        Finally

        End Try

    End Function

    '--------------------------------------------------------------------
    '   機能：Xmlノード木取込
    '   備考：
    '--------------------------------------------------------------------
    Public Function F_SetDanJiDataKosei() As Boolean

        Dim i_Num_1 As Integer
        Dim i_MojiKaisuu As Integer

        Dim p_array_Moji As New ArrayList

        ' A table with a single row (UBound 0) is left as it is.
        If UBound(g_XMLData) = 0 Then
            Return True
        End If


        Try

            '文字数配列にセット
            For i_Num_1 = 0 To UBound(g_XMLData)

                ' Collects the name of every 字 row; a repeated name only causes repeated matches
                ' below.
                If g_XMLData(i_Num_1).F4_DanOrJi = "字" Then
                    p_array_Moji.Add(g_XMLData(i_Num_1).F3_NodeName)
                End If

            Next
            ' Every row whose name matches a collected name becomes 字, so one inline occurrence of
            ' an element name makes all rows of that name 字, end-tag rows included since they
            ' carry the element's name.
            For i_Num_1 = 0 To UBound(g_XMLData)
                For i_MojiKaisuu = 0 To p_array_Moji.Count - 1
                    If g_XMLData(i_Num_1).F3_NodeName = p_array_Moji(i_MojiKaisuu).ToString Then
                        g_XMLData(i_Num_1).F4_DanOrJi = "字"

                    End If
                Next
            Next
            Return True
        Catch ex As Exception
            Return False
        Finally
        End Try

    End Function


    '--------------------------------------------------------------------
    '   機能：Xmlノード木取込データから編集画面用のXMLデータを作成する
    '   備考：
    '--------------------------------------------------------------------
    Public Function F_MakeXmlSetData() As Boolean

        Dim i_Num_1 As Integer
        Dim str_NowPath As String
        Dim i_NowKaiso As Integer
        Dim cnt1 As Integer

        cnt1 = -1
        ReDim g_XMLData(0)

        ' When g_XMLDataKari holds only the root row nothing is copied, and g_XMLData keeps the
        ' single empty row from the ReDim above.
        If UBound(g_XMLDataKari) = 0 Then
            Return True
        End If

        Try
            For i_Num_1 = 0 To UBound(g_XMLDataKari)
                ' cnt1 is the last used row of g_XMLData; it advances here and again inside
                ' F_EndTagMake, which takes it ByRef, for each end-tag row appended, so start and
                ' end rows stay interleaved in document order.
                cnt1 = cnt1 + 1
                ReDim Preserve g_XMLData(cnt1)

                g_XMLData(cnt1).F0_RowNo = cnt1.ToString
                g_XMLData(cnt1).F1_Kaiso = g_XMLDataKari(i_Num_1).F1_Kaiso
                g_XMLData(cnt1).F2_ZetaiPath = g_XMLDataKari(i_Num_1).F2_ZetaiPath
                g_XMLData(cnt1).F3_NodeName = g_XMLDataKari(i_Num_1).F3_NodeName
                g_XMLData(cnt1).F4_DanOrJi = g_XMLDataKari(i_Num_1).F4_DanOrJi

                g_XMLData(cnt1).F5_EndTag = "必須"
                g_XMLData(cnt1).F6_Naiyo = g_XMLDataKari(i_Num_1).F6_Naiyo
                g_XMLData(cnt1).F6_Naiyo_org = g_XMLDataKari(i_Num_1).F6_Naiyo

                '属性タグの有無確認
                If g_XMLDataKari(i_Num_1).F7_Zokusei <> "" Then
                    ' The attribute text moves to F13_ZokuseiNaiyo while F7_Zokusei becomes only a
                    ' marker: "○" with attributes, "－" without.
                    g_XMLData(cnt1).F7_Zokusei = "○"
                Else
                    g_XMLData(cnt1).F7_Zokusei = "－"
                End If

                g_XMLData(cnt1).F8_Block = "－"
                g_XMLData(cnt1).F9_ReplaceText = ""
                g_XMLData(cnt1).F10_KaisoViewFlg = "1"
                g_XMLData(cnt1).F11_TreeText = g_XMLDataKari(i_Num_1).F3_NodeName
                g_XMLData(cnt1).F12_ChildNode = g_XMLDataKari(i_Num_1).F12_ChildNode
                g_XMLData(cnt1).F13_ZokuseiNaiyo = g_XMLDataKari(i_Num_1).F7_Zokusei
                ' "0" marks a start row; F_EndTagMake writes "1" on the rows it adds.
                g_XMLData(cnt1).F14_EndOrStartTagFlg = "0"
                g_XMLData(cnt1).F15_KaisoUsed = "×"
                g_XMLData(cnt1).F16_CellColor = "0"
                g_XMLData(cnt1).F17_KaisoName = ""
                g_XMLData(cnt1).F18_NaiyoSyosai = g_XMLDataKari(i_Num_1).F18_NaiyoSyosai

                ' If the next row is deeper it is a child and this element stays open, so no end
                ' tag is written; if equal or shallower, this element is closed, together with any
                ' ancestors the next row's path leaves.
                If i_Num_1 < UBound(g_XMLDataKari) Then   '＊
                    'END TAG の付与 分岐処理
                    i_NowKaiso = g_XMLData(cnt1).F1_Kaiso
                    str_NowPath = g_XMLData(cnt1).F2_ZetaiPath

                    If i_NowKaiso = CLng(g_XMLDataKari(i_Num_1 + 1).F1_Kaiso) Then
                        'Pattern 1
                        F_EndTagMake(cnt1, str_NowPath, g_XMLDataKari(i_Num_1 + 1).F2_ZetaiPath)
                    ElseIf i_NowKaiso > CLng(g_XMLDataKari(i_Num_1 + 1).F1_Kaiso) Then
                        'Pattern 2
                        F_EndTagMake(cnt1, str_NowPath, g_XMLDataKari(i_Num_1 + 1).F2_ZetaiPath)

                    End If

                End If

            Next
            ' After the last row everything still open is closed: comparing with "/" makes the
            ' paths differ at their first name, so every ancestor is closed too.
            F_EndTagMake(cnt1, g_XMLData(cnt1).F2_ZetaiPath, "/")

            Return True
        Catch ex As Exception
            Return False
        Finally
        End Try

    End Function

    '--------------------------------------------------------------------
    '   機能：Xmlノード木取込データを編集すための終了タグセット作成
    '   備考：
    '--------------------------------------------------------------------
    Public Function F_EndTagMake(ByRef Count As Integer, ByVal NowRootPath As String, ByVal AfterRootPath As String) As Boolean


        Try
            Dim chNaiyoStr() As String
            Dim chZetaiNaiyou() As String
            Dim i_Num_1 As Integer
            Dim i_Num_2 As Integer
            Dim str_WkZeyaku As String
            Dim i_Num_3 As Integer
            Dim i_Num_4 As Integer

            '文字配列を作成
            chNaiyoStr = Split(NowRootPath, "/")
            chZetaiNaiyou = Split(AfterRootPath, "/")

            i_Num_2 = 0
            ' Finds the first index where the two paths name different ancestors; i_Num_2 stays 0
            ' when the next path starts with all current names. When the next path is not longer,
            ' its trailing empty item differs from any name, so the loop stops before running past
            ' its end.
            For i_Num_1 = 1 To UBound(chNaiyoStr) - 1
                If chNaiyoStr(i_Num_1) <> chZetaiNaiyou(i_Num_1) Then
                    'Array(i_Num_1)に一致がなかった場合の(i_Num_1)を次のInsert処理開始Noとする
                    i_Num_2 = i_Num_1
                    Exit For
                End If
            Next

            ' The first row added is the end tag of the element on row Count itself: it copies
            ' that row's depth, name and class and shows "/name" as tree text.
            Count = Count + 1
            ReDim Preserve g_XMLData(Count)
            g_XMLData(Count).F0_RowNo = Count.ToString
            g_XMLData(Count).F1_Kaiso = g_XMLData(Count - 1).F1_Kaiso
            g_XMLData(Count).F2_ZetaiPath = NowRootPath
            g_XMLData(Count).F3_NodeName = g_XMLData(Count - 1).F3_NodeName
            g_XMLData(Count).F4_DanOrJi = g_XMLData(Count - 1).F4_DanOrJi
            g_XMLData(Count).F5_EndTag = "必須"
            g_XMLData(Count).F6_Naiyo = "－"
            g_XMLData(Count).F6_Naiyo_org = "－"
            g_XMLData(Count).F7_Zokusei = "－"
            g_XMLData(Count).F8_Block = "－"
            g_XMLData(Count).F9_ReplaceText = ""
            g_XMLData(Count).F10_KaisoViewFlg = "1"
            g_XMLData(Count).F11_TreeText = "/" & g_XMLData(Count - 1).F3_NodeName
            g_XMLData(Count).F12_ChildNode = "0"
            g_XMLData(Count).F13_ZokuseiNaiyo = ""
            g_XMLData(Count).F14_EndOrStartTagFlg = "1"
            g_XMLData(Count).F15_KaisoUsed = "×"
            g_XMLData(Count).F16_CellColor = "0"
            g_XMLData(Count).F17_KaisoName = ""
            g_XMLData(Count).F18_NaiyoSyosai = ""

            ' Ancestors whose names differ in the next path are closed too, deepest first; the one
            ' at index k gets depth k - 1 and the path of names 1 to k - 1. Example: current
            ' "/r/a/b/" and next "/r/d/" differ at index 2, so after the element's own end tag,
            ' rows for b (depth 2, path "/r/a/") and a (depth 1, path "/r/") follow.
            If i_Num_2 > 0 Then
                'Array(i_Num_1)に一致がなかった場合(i_Num_1)を次のInsert処理開始Noとする
                For i_Num_4 = UBound(chNaiyoStr) - 1 To i_Num_2 Step -1
                    Count = Count + 1
                    ReDim Preserve g_XMLData(Count)
                    str_WkZeyaku = "/"
                    For i_Num_3 = 1 To i_Num_4 - 1
                        str_WkZeyaku = str_WkZeyaku & chNaiyoStr(i_Num_3) & "/"
                    Next
                    g_XMLData(Count).F0_RowNo = Count.ToString
                    g_XMLData(Count).F1_Kaiso = i_Num_4 - 1
                    g_XMLData(Count).F2_ZetaiPath = str_WkZeyaku
                    g_XMLData(Count).F3_NodeName = chNaiyoStr(i_Num_4)
                    ' Ancestor end-tag rows get "－" as class rather than a copy of a start row's 段
                    ' or 字.
                    g_XMLData(Count).F4_DanOrJi = "－"
                    g_XMLData(Count).F5_EndTag = "必須"
                    g_XMLData(Count).F6_Naiyo = "－"
                    g_XMLData(Count).F6_Naiyo_org = "－"
                    g_XMLData(Count).F7_Zokusei = "－"
                    g_XMLData(Count).F8_Block = "－"
                    g_XMLData(Count).F9_ReplaceText = ""
                    g_XMLData(Count).F10_KaisoViewFlg = "1"
                    g_XMLData(Count).F11_TreeText = "/" & chNaiyoStr(i_Num_4)
                    g_XMLData(Count).F12_ChildNode = "0"
                    g_XMLData(Count).F13_ZokuseiNaiyo = ""
                    g_XMLData(Count).F14_EndOrStartTagFlg = "1"
                    g_XMLData(Count).F15_KaisoUsed = "×"
                    g_XMLData(Count).F16_CellColor = "0"
                    g_XMLData(Count).F17_KaisoName = ""
                    g_XMLData(Count).F18_NaiyoSyosai = ""

                Next

            End If

            Return True
        Catch ex As Exception
            Return False
        Finally
        End Try

    End Function

    '--------------------------------------------------------------------
    '   機能：Xmlノード木取込データからg_DanNo,g_JINo,g_DanMax,g_JiMaxを作成する
    '   備考：
    '--------------------------------------------------------------------
    Public Function F_MakeXMLDanJiData() As Boolean

        Dim i_Num_1 As Integer
        Dim cnt1 As Integer
        Dim cnt2 As Integer

        Dim p_EndTagOrNot As String
        Dim p_DanOrJi As String
        Dim p_EndTagInputOK As String
        Dim p_Wk_ZenkakuUenami_Tree As String

        cnt1 = -1
        cnt2 = -1
        ReDim g_DanNo(0)
        ReDim g_JINo(0)
        g_DanMax = 0
        g_JiMax = 0
        ' With a single-row table both lists keep one entry of 0 and both maxima stay 0.
        If UBound(g_XMLData) = 0 Then
            Return True
        End If


        Try

            'データアレイ分ループ
            For i_Num_1 = 0 To UBound(g_XMLData)
                p_Wk_ZenkakuUenami_Tree = g_XMLData(i_Num_1).F11_TreeText
                p_Wk_ZenkakuUenami_Tree = Replace(p_Wk_ZenkakuUenami_Tree, " ", "")
                p_Wk_ZenkakuUenami_Tree = Replace(p_Wk_ZenkakuUenami_Tree, "　", "")
                If Left(p_Wk_ZenkakuUenami_Tree, 1) = "-" Or Left(p_Wk_ZenkakuUenami_Tree, 1) = "+" Then
                    g_XMLData(i_Num_1).F11_TreeText = Mid(p_Wk_ZenkakuUenami_Tree, 2)
                Else
                    g_XMLData(i_Num_1).F11_TreeText = p_Wk_ZenkakuUenami_Tree
                End If

                p_EndTagOrNot = g_XMLData(i_Num_1).F14_EndOrStartTagFlg
                p_DanOrJi = g_XMLData(i_Num_1).F4_DanOrJi
                p_EndTagInputOK = g_XMLData(i_Num_1).F5_EndTag
                g_XMLData(i_Num_1).F10_KaisoViewFlg = "1"

                '終了タグで省略可でない場合
                If p_EndTagOrNot = "1" And p_EndTagInputOK = "省略可" Then
                Else

                    '段の時
                    If p_DanOrJi = "段" Then
                        cnt1 = cnt1 + 1
                        ReDim Preserve g_DanNo(cnt1)
                        g_DanNo(cnt1) = i_Num_1

                        '字の時
                    ElseIf p_DanOrJi = "字" Then
                        cnt2 = cnt2 + 1
                        ReDim Preserve g_JINo(cnt2)
                        g_JINo(cnt2) = i_Num_1

                    End If
                End If
            Next

            ' The maxima hold the last index used, so 0 means one entry or none; with none,
            ' g_DanNo(0) still holds its default 0.
            If cnt1 = -1 Then
                cnt1 = 0
            End If
            g_DanMax = cnt1

            If cnt2 = -1 Then
                cnt2 = 0
            End If
            g_JiMax = cnt2

            ' F_SetTreeTag gets the same maxima; its result is ignored.
            F_SetTreeTag(cnt1, cnt2)
            Return True
        Catch ex As Exception
            Return False
        Finally
        End Try

    End Function


    '--------------------------------------------------------------------
    '   機能：Xmlノード木取込からt画面上のチェックボックス情報をセットする
    '   備考：
    '--------------------------------------------------------------------
    Public Function F_SetTreeTag(ByVal DanMax As Integer, ByVal JIMax As Integer) As Boolean

        Dim i_NowKaiso As Integer
        Dim str_NowZeyaku As String
        Dim str_NowNodeName As String
        Dim str_NowTreeText As String
        Dim i_NowKoudeSyu As Integer

        Dim i_jikankaiso As Integer


        Dim str_JikanZeyaku As String
        Dim str_JikanNodeName As String
        Dim i_JikanCount As Integer

        Dim i_NowJikanEntity As Integer
        Dim i_tt As Integer
        Dim str_Indent As String
        Dim i_Num_1 As Integer

        ' Tests the module value g_DanMax, which the caller set equal to DanMax; with at most one
        ' 段 row nothing is formatted.
        If g_DanMax = 0 Then
            Return True
        End If

        Try

            'データアレイ分ループ
            For i_Num_1 = 0 To DanMax
                i_NowJikanEntity = g_DanNo(i_Num_1)

                i_NowKaiso = CType(g_XMLData(i_NowJikanEntity).F1_Kaiso, Integer)
                str_NowZeyaku = g_XMLData(i_NowJikanEntity).F2_ZetaiPath
                str_NowNodeName = g_XMLData(i_NowJikanEntity).F3_NodeName
                str_NowTreeText = g_XMLData(i_NowJikanEntity).F11_TreeText
                i_NowKoudeSyu = CType(g_XMLData(i_NowJikanEntity).F12_ChildNode, Integer)

                str_Indent = ""
                ' Indentation is one full-width space per depth level.
                For i_tt = 1 To i_NowKaiso
                    str_Indent = str_Indent & "　"
                Next

                ' Each 段 row is compared with the next 段 row listed in g_DanNo.
                If DanMax > i_Num_1 Then
                    i_JikanCount = g_DanNo(i_Num_1 + 1)

                    i_jikankaiso = CType(g_XMLData(i_JikanCount).F1_Kaiso, Integer)
                    str_JikanZeyaku = g_XMLData(i_JikanCount).F2_ZetaiPath
                    str_JikanNodeName = g_XMLData(i_JikanCount).F3_NodeName


                    '子あり！Parent　Node?　“-”付与
                    If i_NowKoudeSyu = 1 And str_NowZeyaku & str_NowNodeName <> str_JikanZeyaku & str_JikanNodeName And i_NowKaiso < i_jikankaiso Then
                        g_XMLData(i_NowJikanEntity).F11_TreeText = str_Indent & "- " & str_NowTreeText
                    Else
                        If i_NowKoudeSyu = 1 Then
                            g_XMLData(i_NowJikanEntity).F6_Naiyo = "有"
                        End If
                        g_XMLData(i_NowJikanEntity).F11_TreeText = str_Indent & "　" & str_NowTreeText
                    End If
                Else
                    ' The last 段 row never gets a marker.
                    g_XMLData(i_NowJikanEntity).F11_TreeText = str_Indent & "　" & str_NowTreeText
                End If

            Next

            Return True
        Catch ex As Exception
            Return False
        Finally
        End Try

    End Function
End Module
