<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAttri
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAttri))
        Me.SetButton = New System.Windows.Forms.Button
        Me.CanButton = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.Attri_CheckList = New System.Windows.Forms.CheckedListBox
        Me.SuspendLayout()
        '
        'SetButton
        '
        resources.ApplyResources(Me.SetButton, "SetButton")
        Me.SetButton.Name = "SetButton"
        Me.SetButton.UseVisualStyleBackColor = True
        '
        'CanButton
        '
        resources.ApplyResources(Me.CanButton, "CanButton")
        Me.CanButton.Name = "CanButton"
        Me.CanButton.UseVisualStyleBackColor = True
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'Attri_CheckList
        '
        Me.Attri_CheckList.FormattingEnabled = True
        resources.ApplyResources(Me.Attri_CheckList, "Attri_CheckList")
        Me.Attri_CheckList.Name = "Attri_CheckList"
        '
        'frmAttri
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Attri_CheckList)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.CanButton)
        Me.Controls.Add(Me.SetButton)
        Me.MinimizeBox = False
        Me.Name = "frmAttri"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents SetButton As System.Windows.Forms.Button
    Friend WithEvents CanButton As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Attri_CheckList As System.Windows.Forms.CheckedListBox
End Class
