<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmKaiName
    Inherits System.Windows.Forms.Form

    'Form は Dispose をオーバーライドしてコンポーネントの一覧をクリーンアップします。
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

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmKaiName))
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.KaisoTaisyoCombo = New System.Windows.Forms.ComboBox
        Me.KaisoNewNameText = New System.Windows.Forms.TextBox
        Me.SetButton = New System.Windows.Forms.Button
        Me.CanButton = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'Label3
        '
        Me.Label3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'KaisoTaisyoCombo
        '
        Me.KaisoTaisyoCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.KaisoTaisyoCombo.FormattingEnabled = True
        resources.ApplyResources(Me.KaisoTaisyoCombo, "KaisoTaisyoCombo")
        Me.KaisoTaisyoCombo.Name = "KaisoTaisyoCombo"
        '
        'KaisoNewNameText
        '
        resources.ApplyResources(Me.KaisoNewNameText, "KaisoNewNameText")
        Me.KaisoNewNameText.Name = "KaisoNewNameText"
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
        'frmKaiName
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.CanButton)
        Me.Controls.Add(Me.SetButton)
        Me.Controls.Add(Me.KaisoNewNameText)
        Me.Controls.Add(Me.KaisoTaisyoCombo)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmKaiName"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents KaisoTaisyoCombo As System.Windows.Forms.ComboBox
    Friend WithEvents KaisoNewNameText As System.Windows.Forms.TextBox
    Friend WithEvents SetButton As System.Windows.Forms.Button
    Friend WithEvents CanButton As System.Windows.Forms.Button
End Class
