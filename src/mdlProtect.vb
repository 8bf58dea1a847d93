' Declares entry points into a native hardware-key library and provides three Boolean checks a
' caller can run before starting work: whether the current Windows user holds the Administrators
' role, whether the dongle licence is valid, and whether the interpreter, scripts and libraries
' needed for conversion exist. The licence check drives the native library in a fixed order:
' select key number, set registry key, change application, then check serial. Every check turns an
' exception into False, and the file check appends its error text to a log string the caller owns.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.FileSystem
Imports System.Security.Principal

Module mdlProtect
    '********************************************************************************
    '	概要			:	HaspVB.dll関数定義
    '********************************************************************************

    ''チェック関数
    Public Declare Function ChkKeySerialHaspVB Lib "haspapi32.dll" (ByVal aplNo As String) As Boolean

    ' Haspレジストリキーをセット
    Public Declare Sub SetRegistoryKeyM2 Lib "haspapi32.dll" (ByVal aplNo As String)

    'ドングルキー番号の設定
    Public Declare Function SetHaspNo Lib "haspapi32.dll" (ByVal dongleNo As Integer) As Boolean

    'アプリケーション名の変更
    Public Declare Sub ChangeApplication Lib "haspapi32.dll" ()

    '********************************************************************************
    '	概要			:	管理者権限の有無チェック
    '	制限事項		:	なし
    '********************************************************************************
    Public Function F_CheckKengen() As Boolean
        Dim WI As System.Security.Principal.WindowsIdentity
        Dim WP As System.Security.Principal.WindowsPrincipal

        'WindowsPrincipalオブジェクトの作成
        WI = System.Security.Principal.WindowsIdentity.GetCurrent()
        ' The principal wraps the identity of the running process, so the result reflects the
        ' account the program runs under.
        WP = New System.Security.Principal.WindowsPrincipal(WI)

        'ユーザー名の表示
        Console.WriteLine("ユーザー名：{0}", WP.Identity.Name)

        'Administrators権限を持っているかを調べる
        Console.WriteLine( _
            "Administrators権限の有無:{0}", _
            WP.IsInRole( _
            System.Security.Principal.WindowsBuiltInRole.Administrator))

        'Users権限を持っているかを調べる
        Console.WriteLine( _
            "Users権限の有無：{0}", _
            WP.IsInRole( _
            System.Security.Principal.WindowsBuiltInRole.User))

        ' Only the Administrator role decides the result. The User role is written to the console
        ' for information and does not change the return value.
        Return WP.IsInRole(System.Security.Principal.WindowsBuiltInRole.Administrator)

    End Function

    '********************************************************************************
    '	機能			：	ドングルキーによるライセンスの確認
    '	戻り値			：	成功=true/失敗=false
    '********************************************************************************
    Public Function F_CheckSecurity() As Boolean
        Try

            ' The library's presence in the base path is checked first, because calling a Declare
            ' function whose DLL cannot be loaded throws at call time.
            If F_ExistFile(g_MYBasePath & "haspapi32.dll", True) = False Then
                Return False
            End If

            Dim dongleNo As Integer         'Hasp_doc_readers.exeで表示される番号
            Dim hasp_ad As String = ""      '読込んだドングルナンバー
            Dim hasp_appli_Name As String

            '再生入力用ドングルキーを読み込み番号セット
            dongleNo = 1

            ' Key number 1 is selected here. These setup calls must all run before
            ' ChkKeySerialHaspVB, which reads the state they leave in the library.
            SetHaspNo(dongleNo)

            ' 登録キーをセットする
            hasp_appli_Name = "HKEY_LOCAL_MACHINE\Software\SOLDETRO\License"
            SetRegistoryKeyM2(hasp_appli_Name)

            ' 変更(申請)キーをセットする
            ChangeApplication()

            hasp_appli_Name = "LS44-B10032"

            ' Only this serial check decides the licence result. The earlier calls only prepare
            ' the library's state.
            If ChkKeySerialHaspVB(hasp_appli_Name) Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            ' Any failure, including a missing entry point in the DLL, gives the same False as an
            ' absent key, so callers cannot tell the two apart.
            Return False

        End Try
    End Function


    ''' <summary>
    ''' LogMessage is appended to rather than replaced, so earlier text the caller put there is
    ''' kept.
    ''' </summary>
    Public Function F_CheckAppliFile(ByVal ActivePerlPath As String _
                                     , ByVal B2xmlPath As String _
                                     , ByRef LogMessage As String) As Boolean
        Try
            '### Active Perlの存在確認
            If F_ExistFile(ActivePerlPath, True) = False Then
                ' Each error line is a marker, a tab, and the message naming the full path that
                ' failed.
                LogMessage = LogMessage & "▲エラー" & vbTab & "実行に必要なActivePerl「" & ActivePerlPath & "」が存在しません。"
                Return False
            End If

            '### B2-xmlフォルダの存在確認
            If F_ExistDirectory(B2xmlPath) = False Then
                LogMessage = LogMessage & "▲エラー" & vbTab & "指定されているB2-xmlフォルダ「" & B2xmlPath & "」が存在しません。"
                Return False
            End If

            Dim ArrFilePath() As String
            ' Entries are joined to B2xmlPath by plain concatenation, so the folder path must end
            ' with a backslash. For example, "C:\B2\" plus "BASE\BASE.pm" gives
            ' "C:\B2\BASE\BASE.pm".
            ArrFilePath = New String() {"MCB2-conv.pl" _
                                        , "JepaX.pl" _
                                        , "P1Export.pl" _
                                        , "P1Import.pl" _
                                        , "P2Export.pl" _
                                        , "P2Import.pl" _
                                        , "PMmake.pl" _
                                        , "RepEncoding.pl" _
                                        , "xmlsplit.pl" _
                                        , "BASE\BASE.p2s" _
                                        , "BASE\BASE.pm" _
                                        , "BASE\BASE.pmb" _
                                        , "MCB2\Document.pm" _
                                        , "MCB2\MCB2defs.pm" _
                                        , "MCB2\P1Export.pm" _
                                        , "MCB2\P1Import.pm" _
                                        , "MCB2\P2Export.pm" _
                                        , "MCB2\P2Import.pm" _
                                        , "MCB2\Style.pm" _
                                        , "MCB2\SubstRule.pm" _
                                        , "MCB2\XMLRef.pm" _
                                        , "XMLSP\Content.pm" _
                                        , "XMLSP\Parser.pm" _
                                        , "XMLSP\XMLdefs.pm" _
                                        , "MorXmlApi.dll" _
                                        , "CodeConvert.dll" _
                                    }


            Dim IntCounter As Integer
            ' The loop stops at the first missing file, so at most one error line is added per
            ' call.
            For IntCounter = 0 To UBound(ArrFilePath)
                If F_ExistFile(B2xmlPath & ArrFilePath(IntCounter), True) = False Then
                    LogMessage = LogMessage & "▲エラー" & vbTab & "実行に必要なファイル「" & B2xmlPath & ArrFilePath(IntCounter) & "」が存在しません。"
                    Return False
                End If
            Next IntCounter
            Return True

        Catch ex As Exception
            ' An exception returns False without adding anything to LogMessage.
            Return False

        End Try

    End Function

End Module
