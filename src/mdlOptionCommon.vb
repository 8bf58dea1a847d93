Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' Wraps file, folder, text-encoding and external-process work in Boolean functions that turn
''' exceptions into False and hand results back through ByRef parameters. Paths are joined with "\",
''' and F_NativePath swaps that for the host separator just before a path reaches an external
''' program. F_GetEncoding's detection feeds the numbered code scheme of F_GetFileEncodeNo, and
''' F_CodeEncoding maps those numbers back for F_CodeConvert, F_B2xmlRepEncoding and the B2-xml
''' routines. The B2-xml conversion splits a .b2x table into two work files, runs a Perl script on
''' them and captures its output as a log. F_B2xmlB2XJoin reverses that split, and F_MakeFilter
''' builds a Perl substitution filter from a tab-separated table.
''' </summary>
Module mdlOptionCommon
    '----------------------------------------------------------
    '■共通処理（ファイル・フォルダ・文字コード・外部プログラム）
    '  パスは "\" で連結される。Mono では MONO_IOMAP=all で読み替える。
    '==========================================================

    Public g_DefaultTempPath As String = Path.GetTempPath()

#Region "ファイル・フォルダ"
    '********************************************************************************
    '機能:ファイルの存在確認
    '********************************************************************************
    Public Function F_ExistFile(ByVal FileName As String, ByVal Flg As Boolean) As Boolean
        ' An empty name short-circuits to False, and File.Exists is also False for a directory, so
        ' a folder never counts as a file.
        If FileName = "" Then Return False
        Return File.Exists(FileName)
    End Function
    '********************************************************************************
    '機能:フォルダの存在確認
    '********************************************************************************
    Public Function F_ExistDirectory(ByVal FolderName As String) As Boolean
        ' True only for an existing directory; an empty name is False without touching the file
        ' system.
        If FolderName = "" Then Return False
        Return Directory.Exists(FolderName)
    End Function
    '********************************************************************************
    '機能:ファイルのコピー（上書き）
    '********************************************************************************
    Public Function F_CopyFile(ByVal FromFile As String, ByVal ToFile As String, ByVal Flg As Boolean) As Boolean
        Try
            ' The True argument overwrites an existing target. A missing source, locked target or
            ' bad path comes back as False, not as an exception.
            File.Copy(FromFile, ToFile, True)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    '********************************************************************************
    '機能:ファイルの削除（存在しない場合も成功）
    '********************************************************************************
    Public Function F_DeleteFile(ByVal FileName As String, ByVal Flg As Boolean) As Boolean
        Try
            ' The existence check makes a missing file count as success, so callers can clear a
            ' path unconditionally; only a failed delete returns False.
            If F_ExistFile(FileName, Flg) Then File.Delete(FileName)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    '********************************************************************************
    '機能:フォルダの削除（中身ごと）
    '********************************************************************************
    Public Function F_DeleteDirectory(ByVal FolderName As String) As Boolean
        Try
            ' The recursive flag removes all contents, and a folder that is already gone still
            ' yields True.
            If F_ExistDirectory(FolderName) Then Directory.Delete(FolderName, True)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    '********************************************************************************
    '機能:フォルダの作成（階層ごと）
    '********************************************************************************
    Public Function F_MakeFolder(ByVal FolderName As String) As Boolean
        Try
            ' CreateDirectory builds every missing level and succeeds quietly when the folder
            ' already exists, which lets F_GetTempFolder call this on every use.
            Directory.CreateDirectory(FolderName)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    '********************************************************************************
    '機能:空ファイルの作成
    '********************************************************************************
    Public Function F_MakeFile(ByVal FileName As String) As Boolean
        Try
            ' File.Create returns an open stream, and closing it at once frees the handle for the
            ' next step; an existing file is truncated to zero length.
            File.Create(FileName).Close()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    '********************************************************************************
    '機能:パスからフォルダ・ファイル名・拡張子を取り出す
    '********************************************************************************
    Public Function F_GetFolderPath(ByVal FileName As String) As String
        ' Both separators are searched, so "\"-joined paths and "/" paths split alike.
        ' "C:\a\b.xml" gives "C:\a" with no trailing separator, and a bare "b.xml" gives "".
        Dim Pos As Integer = FileName.LastIndexOfAny(New Char() {"\"c, "/"c})
        If Pos < 0 Then Return ""
        Return FileName.Substring(0, Pos)
    End Function
    Public Function F_GetFileName(ByVal FileName As String) As String
        ' With no separator LastIndexOfAny returns -1, so the +1 starts Substring at 0 and the
        ' whole string comes back.
        Return FileName.Substring(FileName.LastIndexOfAny(New Char() {"\"c, "/"c}) + 1)
    End Function
    Public Function F_GetFileNameWithOutE(ByVal FileName As String) As String
        Dim Name As String = F_GetFileName(FileName)
        ' Only the last dot is cut, so "a.tar.gz" becomes "a.tar", and a name without a dot is
        ' returned unchanged.
        If InStrRev(Name, ".") > 0 Then Name = Left(Name, InStrRev(Name, ".") - 1)
        Return Name
    End Function
    Public Function F_GetFileExtension(ByVal FileName As String, ByVal DotFlg As Boolean) As String
        Dim Name As String = F_GetFileName(FileName)
        If InStrRev(Name, ".") = 0 Then Return ""
        ' InStrRev and Mid are 1-based. For "x.xml" the dot is at 3, so DotFlg True starts Mid at
        ' 3 (".xml") and False starts at 4 ("xml"). Only the file-name part is searched, so dots
        ' in folder names are ignored.
        Return Mid(Name, InStrRev(Name, ".") + IIf(DotFlg, 0, 1))
    End Function
    '********************************************************************************
    '機能:拡張子の変更（NewExt はドットなし）
    '********************************************************************************
    Public Function F_ChangeExtension(ByVal FileName As String, ByVal NewExt As String, ByRef NewFileName As String) As Boolean
        If FileName = "" Then Return False
        ' The old extension is measured with its dot: "a.xml" with "txt" drops 4 characters and
        ' becomes "a.txt". A name without an extension just gets ".txt" appended.
        NewFileName = Left(FileName, Len(FileName) - Len(F_GetFileExtension(FileName, True))) & "." & NewExt
        Return True
    End Function
    '********************************************************************************
    '機能:フォルダ以下（サブフォルダを含む）のパターンに合うファイルを集める
    '     Pattern は "*.dtd/*.ent" のように "/" 区切り
    '********************************************************************************
    Public Function F_GetFolderInFile(ByVal FolderName As String, ByVal Pattern As String, ByRef FileList As ArrayList) As Boolean
        Try
            ' Each "/"-separated pattern is searched on its own, so a file matching two patterns
            ' is added twice.
            For Each Ptn As String In Split(Pattern, "/")
                For Each FoundFile As String In Directory.GetFiles(FolderName & "\", Ptn, SearchOption.AllDirectories)
                    ' The entry is rebuilt as FolderName plus the text after FolderName and its
                    ' separator, keeping the caller's spelling. For FolderName "C:\d" and found
                    ' "C:\d\sub\x.dtd", Mid starts at 6, giving "sub\x.dtd". Entries are appended
                    ' to the caller's existing list.
                    FileList.Add(FolderName & "\" & Mid(FoundFile, Len(FolderName) + 2))
                Next
            Next
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    '********************************************************************************
    '機能:作業用一時フォルダ（Base\B2xmlUTL\）を取得する
    '********************************************************************************
    Public Function F_GetTempFolder(ByVal BaseFolder As String, ByRef TempFolder As String) As Boolean
        ' The subfolder name is appended directly, so BaseFolder must already end with a
        ' separator; the result always ends with "\".
        TempFolder = BaseFolder & g_tmpNativeFolder & "\"
        Return F_MakeFolder(TempFolder)
    End Function
    '********************************************************************************
    '機能:未使用のファイル名を取得する（既にあれば番号を付ける）
    '********************************************************************************
    Public Function F_GetTempFile(ByVal FileName As String, ByRef TempFile As String) As Boolean
        ' No file is created; the function only picks a name and always returns True.
        Dim No As Integer = 0
        Dim Ext As String = F_GetFileExtension(FileName, True)
        TempFile = FileName
        ' FileName itself is tried first, then "(1)", "(2)" and so on, placed before the
        ' extension. If "out.xml" and "out(1).xml" both exist, TempFile becomes "out(2).xml".
        Do While F_ExistFile(TempFile, True)
            No += 1
            TempFile = Left(FileName, Len(FileName) - Len(Ext)) & "(" & No & ")" & Ext
        Loop
        Return True
    End Function
    '********************************************************************************
    '機能:テキストの書込み（OverWrite=False は追記し改行を付ける）
    '********************************************************************************
    Public Function F_WriteFile(ByVal FileName As String, ByVal Text As String, ByVal OverWrite As Boolean) As Boolean
        Try
            ' The second StreamWriter argument means append, so OverWrite False adds to the end.
            ' Every write, overwrite or append, ends with CRLF, in the platform default encoding.
            Using SW As New StreamWriter(FileName, Not OverWrite, Encoding.Default)
                SW.Write(Text & vbCrLf)
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    '********************************************************************************
    '機能:INI形式ファイルへの書込み（ファイル・セクションがなければ作る）
    '********************************************************************************
    Public Function F_WriteIniFileValue(ByVal IniFile As String, ByVal Section As String, ByVal Key As String, ByVal Value As String) As Boolean
        Try
            Dim Lines As New List(Of String)
            ' A missing file starts from an empty list, so the file and section are created
            ' together.
            If F_ExistFile(IniFile, True) Then Lines.AddRange(File.ReadAllLines(IniFile, Encoding.Default))
            ' The header must equal the whole line, so extra spaces or different letter case lead
            ' to a new section.
            Dim Pos As Integer = Lines.IndexOf("[" & Section & "]")
            If Pos < 0 Then
                Lines.Add("[" & Section & "]")
                Pos = Lines.Count - 1
            End If
            ' The scan stops at the next line starting with "[" or at the first "Key=" line. Only
            ' that first entry is replaced, and keys match case-sensitively with no spaces before
            ' "=".
            Dim I As Integer = Pos + 1
            Do While I < Lines.Count AndAlso Not Lines(I).StartsWith("[")
                If Lines(I).StartsWith(Key & "=") Then Exit Do
                I += 1
            Loop
            If I < Lines.Count AndAlso Lines(I).StartsWith(Key & "=") Then
                Lines(I) = Key & "=" & Value
            Else
                Lines.Insert(I, Key & "=" & Value)
            End If
            ' The whole file is rewritten in the default encoding, whatever encoding it had
            ' before.
            File.WriteAllLines(IniFile, Lines.ToArray(), Encoding.Default)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    '********************************************************************************
    '機能:パスのドライブ（ルート）の存在確認
    '********************************************************************************
    Public Function F_GetDriveExistence(ByVal FileName As String) As Boolean
        Try
            ' GetPathRoot returns "" for a relative path, so it counts as having no drive; a
            ' malformed path throws and comes back as False.
            Dim Root As String = Path.GetPathRoot(FileName)
            Return Root <> "" AndAlso Directory.Exists(Root)
        Catch ex As Exception
            Return False
        End Try
    End Function
#End Region

#Region "外部プログラム"
    '********************************************************************************
    '機能:Windowsフォルダの取得（ない場合は ""）
    '********************************************************************************
    Public Function F_GetWindowsPath(ByVal SubFolder As String, ByRef WindowsFolder As String) As Boolean
        ' The trailing separator is trimmed so callers can append "\" themselves. Where no Windows
        ' folder exists, GetFolderPath returns "" and the result is False.
        WindowsFolder = Environment.GetFolderPath(Environment.SpecialFolder.Windows).TrimEnd("\"c)
        Return WindowsFolder <> ""
    End Function
    '********************************************************************************
    '機能:PATH から Perl を探す（なければ ""）
    '********************************************************************************
    Public Function F_GetActivePerlPath(ByRef PerlPath As String) As Boolean
        PerlPath = ""
        ' "perl.exe" is tried in every PATH folder before "perl" is tried in any, so the Windows
        ' name wins even when a plain "perl" comes earlier on PATH.
        For Each Name As String In New String() {"perl.exe", "perl"}
            ' PATH is split on the host list separator; empty entries are skipped, and the first
            ' hit stops the search.
            For Each Folder As String In Split(Environment.GetEnvironmentVariable("PATH"), Path.PathSeparator)
                If Folder <> "" AndAlso F_ExistFile(Path.Combine(Folder, Name), True) Then
                    PerlPath = Path.Combine(Folder, Name)
                    Return True
                End If
            Next
        Next
        Return False
    End Function
    '********************************************************************************
    '機能:テキストエディタでファイルを開く（終了を待たない）
    '********************************************************************************
    Public Function F_OpenTextEditor(ByVal FileName As String) As Boolean
        Try
            ' The file path is quoted so spaces survive, and its separators are converted; the
            ' editor path is passed as given.
            Dim Info As New ProcessStartInfo(g_TextEditorPath, """" & F_NativePath(FileName) & """")
            ' The editor executable is started directly without the shell, and the function
            ' returns without waiting for it.
            Info.UseShellExecute = False
            Process.Start(Info)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    '********************************************************************************
    '機能:関連付けられたプログラムでファイルを開く
    '********************************************************************************
    Public Function F_OpenFile(ByVal FileName As String) As Boolean
        ' Forwards unchanged, so both names behave the same.
        Return F_OpenFile2(FileName)
    End Function
    Public Function F_OpenFile2(ByVal FileName As String) As Boolean
        Try
            ' A "\" directory separator identifies Windows, where Process.Start on a document name
            ' opens it through its file association.
            If Path.DirectorySeparatorChar = "\"c Then
                Process.Start(FileName)
                Return True
            End If
            'Mono の ShellExecute は文書を xdg-open に渡す前に失敗を返すので、xdg-open を直接起動し、その結果を返す
            Using Proc As Process = Process.Start("xdg-open", """" & F_NativePath(FileName) & """")
                ' The call blocks until xdg-open exits, so its exit code decides the result.
                Proc.WaitForExit()
                Return Proc.ExitCode = 0
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function
    '外部プログラムへ渡すパス（"\" 区切りをこの OS の区切りにする）
    Private Function F_NativePath(ByVal FileName As String) As String
        ' On Windows this Replace changes nothing; elsewhere every "\" becomes "/".
        Return FileName.Replace("\"c, Path.DirectorySeparatorChar)
    End Function
#End Region

#Region "文字コード"
    '********************************************************************************
    '機能:ファイルの文字コードを判定する（BOM・UTF-8・XML宣言・Shift_JIS の順）
    '********************************************************************************
    Public Function F_GetEncoding(ByVal FileName As String) As Encoding
        Try
            ' The whole file is read into memory. The order of checks below matters, because later
            ' tests assume the earlier ones failed.
            Dim Bytes() As Byte = File.ReadAllBytes(FileName)
            If Bytes.Length >= 3 AndAlso Bytes(0) = &HEF AndAlso Bytes(1) = &HBB AndAlso Bytes(2) = &HBF Then Return New UTF8Encoding(True)
            If Bytes.Length >= 2 AndAlso Bytes(0) = &HFF AndAlso Bytes(1) = &HFE Then Return Encoding.Unicode
            If Bytes.Length >= 2 AndAlso Bytes(0) = &HFE AndAlso Bytes(1) = &HFF Then Return Encoding.BigEndianUnicode
            ' throwOnInvalid makes this decoder fail on any invalid sequence, so reaching the
            ' inner branch means the bytes are valid UTF-8.
            If F_Decodable(New UTF8Encoding(False, True), Bytes) Then
                ' Pure 7-bit content reads the same as ASCII or UTF-8, so it is reported as the
                ' default encoding; an empty file also lands here because TrueForAll on no bytes
                ' is True.
                If Array.TrueForAll(Bytes, Function(B) B < &H80) Then Return Encoding.Default
                Return New UTF8Encoding(False)
            End If
            ' Only the first 200 bytes are read as ASCII, and "^" requires the declaration at the
            ' very first byte, with no BOM or whitespace before it.
            Dim Decl As Match = Regex.Match(Encoding.ASCII.GetString(Bytes, 0, Math.Min(Bytes.Length, 200)), "^<\?xml[^>]*encoding=[""']([^""']+)")
            ' An unknown encoding name makes GetEncoding throw, which falls through to the default
            ' at the end.
            If Decl.Success Then Return Encoding.GetEncoding(Decl.Groups(1).Value)
            ' The exception fallbacks make decoding fail on byte sequences that are invalid in
            ' Shift_JIS, so only a clean decode selects it.
            If F_Decodable(Encoding.GetEncoding("shift_jis", EncoderFallback.ExceptionFallback, DecoderFallback.ExceptionFallback), Bytes) Then
                Return Encoding.GetEncoding("shift_jis")
            End If
        Catch ex As Exception
        End Try
        ' Reached when no test matched or anything threw, such as an unreadable file.
        Return Encoding.Default
    End Function
    Private Function F_Decodable(ByVal Enc As Encoding, ByVal Bytes() As Byte) As Boolean
        Try
            ' Only DecoderFallbackException is caught; other errors pass up to F_GetEncoding's
            ' handler. An encoding with replacement fallback never throws here and so always
            ' counts as decodable.
            Enc.GetString(Bytes)
            Return True
        Catch ex As DecoderFallbackException
            Return False
        End Try
    End Function
    '********************************************************************************
    '機能:文字コード番号の取得
    '     0:不明 1:ASCII 2:そのまま読めるANSI(Encoding.Default) 3:UTF-8 4:その他(EncName)
    '********************************************************************************
    Public Function F_GetFileEncodeNo(ByVal FileName As String, ByRef CodeNo As Integer, ByRef EncName As String) As Boolean
        ' CodeNo is reset first, so a missing file leaves 0 (unknown) and EncName untouched.
        CodeNo = 0
        If Not F_ExistFile(FileName, True) Then Return False
        Dim Enc As Encoding = F_GetEncoding(FileName)
        EncName = Enc.WebName
        ' The ASCII test runs on the raw bytes, apart from detection, so a 7-bit file is 1 even
        ' though F_GetEncoding reports the default encoding.
        If Array.TrueForAll(File.ReadAllBytes(FileName), Function(B) B < &H80) Then
            CodeNo = 1
        ElseIf Enc.CodePage = Encoding.Default.CodePage Then
            CodeNo = 2
        ElseIf Enc.CodePage = Encoding.UTF8.CodePage Then
            CodeNo = 3
        Else
            CodeNo = 4
        End If
        Return True
    End Function
    '文字コード番号 → Encoding（2:ANSI 3:UTF-8）
    Private Function F_CodeEncoding(ByVal CodeNo As Integer) As Encoding
        ' Only 3 selects UTF-8, written without a BOM; every other number, including 1 and 4, maps
        ' to the default encoding.
        If CodeNo = 3 Then Return New UTF8Encoding(False)
        Return Encoding.Default
    End Function
    '********************************************************************************
    '機能:文字コード変換（EncName が空なら入力の文字コードを判定する）
    '********************************************************************************
    Public Function F_CodeConvert(ByVal InFile As String, ByVal OutFile As String, ByVal CodeNo As Integer, ByVal OverWrite As Boolean, ByRef EncName As String) As Boolean
        Try
            ' When overwriting is refused and OutFile exists, the function returns False and
            ' leaves OutFile alone.
            If Not OverWrite AndAlso F_ExistFile(OutFile, True) Then Return False
            Dim InEnc As Encoding
            Try
                ' An empty or unknown EncName makes GetEncoding throw, and the input's encoding is
                ' then detected; EncName itself is not updated.
                InEnc = Encoding.GetEncoding(EncName)
            Catch ex As Exception
                InEnc = F_GetEncoding(InFile)
            End Try
            ' The whole input is decoded into memory and re-encoded with the encoding that CodeNo
            ' selects.
            File.WriteAllText(OutFile, File.ReadAllText(InFile, InEnc), F_CodeEncoding(CodeNo))
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    '********************************************************************************
    '機能:XML宣言の encoding を文字コード番号の名前に置き換える
    '********************************************************************************
    Public Function F_B2xmlRepEncoding(ByVal XMLFile As String, ByVal CodeNo As Integer) As Boolean
        Try
            Dim Enc As Encoding = F_CodeEncoding(CodeNo)
            ' The file is read and written with the target encoding, so it should already be in
            ' that encoding, for example after F_CodeConvert.
            Dim Text As String = File.ReadAllText(XMLFile, Enc)
            ' The name comes from the target encoding's WebName, so code 3 writes "utf-8" and
            ' other codes write the default encoding's name.
            Dim Decl As String = "<?xml version=""1.0"" encoding=""" & Enc.WebName & """?>"
            If Regex.IsMatch(Text, "^\s*<\?xml") Then
                ' Leading whitespace and all attributes of the old declaration, standalone
                ' included, are replaced by the new one.
                Text = Regex.Replace(Text, "^\s*<\?xml[^>]*\?>", Decl)
            Else
                ' A document without a declaration gets one prepended on its own line.
                Text = Decl & vbCrLf & Text
            End If
            File.WriteAllText(XMLFile, Text, Enc)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
#End Region

#Region "B2-xml"
    '********************************************************************************
    '機能:B2-xml 変換（MCB2-conv.pl）を実行する
    '     HenkanNo 1:XML→MC-B2テキスト 2:MC-B2テキスト→XML
    '     変換テーブル(.b2x)はテーブル１(.pmb)・テーブル２(.p2s)に分けて渡す
    '     変換プログラムのメッセージは LogFile に書く
    '     HaniSitei（範囲指定）は "" のみ（文書全体）
    '     CodeNo は出力の文字コード番号。逆変換の XML 文書では 2 は Shift_JIS（b2x の対象エンコード）
    '********************************************************************************
    Public Function F_B2xmlExecuteActivePerl(ByVal PerlPath As String, ByVal WorkPath As String, ByVal B2xmlPath As String, _
                                             ByVal HenkanNo As Integer, ByVal InFile As String, ByVal TableFile As String, _
                                             ByVal HaniSitei As String, ByVal CodeNo As Integer, ByVal FilterFile As String, _
                                             ByVal OutFile As String, ByRef ErrMessage As String, ByVal LogFile As String) As Boolean
        Try
            Dim Table As String = File.ReadAllText(TableFile, F_GetEncoding(TableFile))
            ' The table splits at the first "<Para-rule>", and the marker starts the second part.
            ' Without the marker the whole table goes to the .pmb and the .p2s is empty.
            Dim Pos As Integer = Table.IndexOf("<Para-rule>")
            If Pos < 0 Then Pos = Table.Length
            Dim PmbFile As String = WorkPath & "B2xmlTable.pmb"
            Dim P2sFile As String = WorkPath & "B2xmlTable.p2s"
            ' Both halves are written as UTF-8 without a BOM under fixed names, overwriting any
            ' earlier run's files. WorkPath must end with a separator.
            File.WriteAllText(PmbFile, Table.Substring(0, Pos), New UTF8Encoding(False))
            File.WriteAllText(P2sFile, Table.Substring(Pos), New UTF8Encoding(False))

            Dim Args As String = ""
            ' Arguments are passed in this fixed order: script, mode, input, output, both tables,
            ' input encoding, output encoding, filter. For reverse conversion with code 2, the
            ' output encoding is named "shift_jis" instead of the default encoding's name.
            For Each Arg As String In New String() {B2xmlPath & "MCB2-conv.pl", HenkanNo.ToString(), InFile, OutFile, PmbFile, P2sFile, _
                                                    F_GetEncoding(InFile).WebName, IIf(HenkanNo = 2 AndAlso CodeNo = 2, "shift_jis", F_CodeEncoding(CodeNo).WebName), FilterFile}
                ' Empty arguments are dropped, so an empty FilterFile just omits the last
                ' argument. Each remaining argument is quoted and given host separators.
                If Arg <> "" Then Args &= " """ & F_NativePath(Arg) & """"
            Next
            Dim Info As New ProcessStartInfo(PerlPath, Args)
            Info.UseShellExecute = False
            Info.CreateNoWindow = True
            Info.RedirectStandardOutput = True
            Info.RedirectStandardError = True
            Dim Log As String
            Dim ExitCode As Integer
            Using Proc As Process = Process.Start(Info)
                ' Standard error is drained asynchronously while standard output is read, so a
                ' full pipe cannot stall the child while the other is read.
                Dim ErrText As System.Threading.Tasks.Task(Of String) = Proc.StandardError.ReadToEndAsync()
                ' The log holds all of standard output followed by all of standard error, not
                ' interleaved.
                Log = Proc.StandardOutput.ReadToEnd() & ErrText.Result
                Proc.WaitForExit()
                ExitCode = Proc.ExitCode
            End Using
            ' The log file is overwritten on every run, successful or not.
            File.WriteAllText(LogFile, Log, Encoding.Default)
            ' Success depends only on the exit code; message text in the log does not affect it.
            If ExitCode <> 0 Then
                ErrMessage = Log
                Return False
            End If
            Return True
        Catch ex As Exception
            ErrMessage = ex.Message
            ' The exception text is appended to the log file with a line break.
            F_WriteFile(LogFile, ex.Message, True)
            Return False
        End Try
    End Function
    '********************************************************************************
    '機能:テーブル１(.pmb)とテーブル２(.p2s)を一つの .b2x にする（上書き）
    '********************************************************************************
    Public Function F_B2xmlB2XJoin(ByVal B2XFile As String, ByVal PmbFile As String, ByVal P2sFile As String) As Boolean
        Try
            Dim Pmb As String = File.ReadAllText(PmbFile, F_GetEncoding(PmbFile))
            Dim P2s As String = File.ReadAllText(P2sFile, F_GetEncoding(P2sFile))
            ' A line break is added when the first part lacks one, so the second part, which
            ' starts with "<Para-rule>" after a split, begins on its own line.
            If Not Pmb.EndsWith(vbLf) Then Pmb &= vbCrLf
            ' The joined table is written in the default encoding, replacing any existing file.
            File.WriteAllText(B2XFile, Pmb & P2s, Encoding.Default)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    '********************************************************************************
    '機能:文字列置換テーブル（検索文字列 TAB 置換文字列）から Perl のフィルタープログラムを作る
    '     使えない行は ErrCount に数え、CheckFile（"" なら書かない）に書き出す
    '     MultiLine:入力全体をまとめて置換する  Reverse:検索と置換を入れ替える
    '********************************************************************************
    Public Function F_MakeFilter(ByVal TableFile As String, ByVal FilterFile As String, ByRef ErrCount As Long, _
                                 ByVal CheckFile As String, ByVal MultiLine As Boolean, ByVal Reverse As Boolean) As Boolean
        ' The intermediate file is derived from FilterFile, and the Finally block removes it on
        ' every path, including early returns.
        Dim WorkFile As String = FilterFile & ".tbl"
        Try
            ' When the table cannot be prepared into WorkFile, the function returns False and no
            ' filter is written.
            If F_RepTableEnTaio(TableFile, WorkFile) = False Then Return False
            Dim Lines() As String = File.ReadAllLines(WorkFile, Encoding.Default)
            Dim Perl As New StringBuilder
            Dim Check As New StringBuilder
            ErrCount = 0
            ' binmode makes Perl pass bytes through without line-ending translation.
            Perl.Append("# " & F_GetFileName(TableFile) & vbLf & "binmode STDIN; binmode STDOUT;" & vbLf)
            If MultiLine Then
                ' Undefining $/ reads all of standard input as one string, so patterns can span
                ' lines.
                Perl.Append("local $/; $_ = <STDIN>;" & vbLf)
            Else
                ' Otherwise each line runs through the substitutions; the closing brace is added
                ' after the last one.
                Perl.Append("while (<STDIN>) {" & vbLf)
            End If
            For I As Integer = 0 To Lines.Length - 1
                ' Blank lines and "#" lines are skipped and not counted as errors.
                If Lines(I) = "" OrElse Lines(I).StartsWith("#") Then Continue For
                Dim Cols() As String = Split(Lines(I), vbTab)
                ' Reverse swaps search and replacement only on lines that have exactly two
                ' columns.
                If Reverse AndAlso Cols.Length = 2 Then Array.Reverse(Cols)
                Dim Delim As Char = " "c
                ' The first of these characters missing from the whole line becomes the s///
                ' delimiter, so it never clashes with either column. "a/b<TAB>c" contains "/" but
                ' not "#", giving "s#a/b#c#g".
                For Each C As Char In "/#!|~%@"
                    If Not Lines(I).Contains(C) Then Delim = C : Exit For
                Next
                ' Rejected lines are those without exactly two columns, with an empty search text,
                ' with no free delimiter (Delim still a space), or whose pattern fails to parse.
                If Cols.Length <> 2 OrElse Cols(0) = "" OrElse Delim = " "c OrElse Not F_IsRegex(Cols(0)) Then
                    ErrCount += 1
                    ' Each rejected line is logged with its 1-based line number in the prepared
                    ' table, followed by its text.
                    Check.Append((I + 1) & "行目" & vbTab & Lines(I) & vbCrLf)
                    Continue For
                End If
                ' The g flag replaces every match; in whole-input mode, m lets ^ and $ match at
                ' each embedded line.
                Perl.Append("s" & Delim & Cols(0) & Delim & Cols(1) & Delim & "g" & IIf(MultiLine, "m", "") & ";" & vbLf)
            Next
            ' In line mode print also closes the while loop opened above.
            Perl.Append(IIf(MultiLine, "print;", "print; }") & vbLf)
            File.WriteAllText(FilterFile, Perl.ToString(), Encoding.Default)
            ' A non-empty CheckFile is written even when no line was rejected, leaving it empty.
            If CheckFile <> "" Then File.WriteAllText(CheckFile, Check.ToString(), Encoding.Default)
            Return True
        Catch ex As Exception
            Return False
        Finally
            F_DeleteFile(WorkFile, True)
        End Try
    End Function
    Private Function F_IsRegex(ByVal Pattern As String) As Boolean
        Try
            ' Building the Regex parses the pattern; an ArgumentException marks it invalid, and
            ' other exceptions propagate.
            Dim Test As New Regex(Pattern)
            Return True
        Catch ex As ArgumentException
            Return False
        End Try
    End Function
#End Region

End Module
