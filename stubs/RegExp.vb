'********************************************************************************
' Stand-in for VBScript's RegExp object (CreateObject("VBScript.RegExp")); not the
' real one. Only the members the program calls, handed on to .NET's Regex.
'********************************************************************************
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions

<ProgId("VBScript.RegExp")>
Public Class RegExp
    Public Property Pattern As String = ""
    Public Property [Global] As Boolean = False

    Public Function Replace(ByVal Source As String, ByVal ReplaceText As String) As String
        Return New Regex(Pattern).Replace(Source, ReplaceText, If([Global], -1, 1))
    End Function
End Class
