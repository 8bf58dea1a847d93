''' <summary>
''' A progress window: the caller may set LabelText before showing it, F_PROGRESSopen sets the
''' message and bar maximum, and each F_ViewProgBar call advances the bar by one. Load and the stop
''' button share the global g_gblnCancelFlag, with Load clearing it and the button setting it.
''' </summary>
Public Class frmProgress
    Public LabelText As String

    Public Function F_ViewProgBar(Optional ByVal Caption As String = "") As Boolean
        Try
            ' An empty caption leaves the label hidden or as it was.
            If Caption <> "" Then
                SHLabel.Visible = True
                SHLabel.Text = Caption
            End If

            'ﾌﾟﾛｸﾞﾚｽﾊﾞｰ増分
            If ProgBar.Maximum > ProgBar.Value Then
                ProgBar.Value += 1
            End If
            Me.Refresh()

            ' Pumping messages lets a Stop click run during the caller's loop.
            Application.DoEvents()       'イベントを処理する
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Sub StopButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StopButton.Click
        g_gblnCancelFlag = True
    End Sub

    Private Sub frmProgress_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If LabelText <> "" Then Label_InFile.Text = LabelText

        ProgBar.Value = 0

        SHLabel.Visible = False
        g_gblnCancelFlag = False
    End Sub

    Public Function F_PROGRESSopen(ByVal MSGText As String, ByVal ProgMax As Integer) As Boolean
        Try

            Label_InFile.Text = MSGText          '内容を画面表示
            ' A ProgMax of zero or less keeps the current maximum.
            If ProgMax > 0 Then
                ProgBar.Maximum = ProgMax            'ﾌﾟﾛｸﾞﾚｽﾊﾞｰ上限
            End If
            Application.DoEvents()               'イベントを処理する

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
