'********************************************************************************
' Stand-in for MC-B2's document interface (GetStyFromDocument); not the real one.
' MC-B2 documents (.mcd/.mct) are plain text here: style definition blocks
' ("NAME {" ... "}") and MACRO/STYLE lines are copied into the style file,
' the body is left out.
'********************************************************************************
Imports System.IO
Imports System.Text

Module mdlMCB2Document
    Public Function GetStyFromDocument(ByVal DocFile As String, ByVal StyFile As String) As Boolean
        Try
            Dim Depth As Integer = 0
            Using SW As New StreamWriter(StyFile, False, Encoding.Default)
                For Each LineText As String In File.ReadAllLines(DocFile, F_GetEncoding(DocFile))
                    If Depth > 0 OrElse LineText.TrimEnd().EndsWith("{") OrElse InStr(LineText, "MACRO") > 0 OrElse LineText.StartsWith("STYLE") Then
                        SW.WriteLine(LineText)
                        If InStr(LineText, "{") > 0 Then Depth += 1
                        If InStr(LineText, "}") > 0 Then Depth -= 1
                    End If
                Next
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
End Module
