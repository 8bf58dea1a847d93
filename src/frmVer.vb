''' <summary>
''' Form whose OkButton click just closes it; nothing else.
''' </summary>
Public Class frmVer


    Private Sub OkButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
        Me.Close()
    End Sub
End Class
