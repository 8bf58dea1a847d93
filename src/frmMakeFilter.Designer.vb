<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMakeFilter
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

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMakeFilter))
        Me.FilterNameLabel = New System.Windows.Forms.Label
        Me.RepTableLabel = New System.Windows.Forms.Label
        Me.FilterNameButton = New System.Windows.Forms.Button
        Me.RepTableButton = New System.Windows.Forms.Button
        Me.MakeButton = New System.Windows.Forms.Button
        Me.CancelBtn = New System.Windows.Forms.Button
        Me.MultiLineCheck = New System.Windows.Forms.CheckBox
        Me.ReverseCheck = New System.Windows.Forms.CheckBox
        Me.RepTableText = New System.Windows.Forms.TextBox
        Me.FilterNameText = New System.Windows.Forms.TextBox
        Me.OpenFileDialog = New System.Windows.Forms.OpenFileDialog
        Me.SaveFileDialog = New System.Windows.Forms.SaveFileDialog
        Me.SuspendLayout()
        '
        'FilterNameLabel
        '
        resources.ApplyResources(Me.FilterNameLabel, "FilterNameLabel")
        Me.FilterNameLabel.Name = "FilterNameLabel"
        '
        'RepTableLabel
        '
        resources.ApplyResources(Me.RepTableLabel, "RepTableLabel")
        Me.RepTableLabel.Name = "RepTableLabel"
        '
        'FilterNameButton
        '
        resources.ApplyResources(Me.FilterNameButton, "FilterNameButton")
        Me.FilterNameButton.Name = "FilterNameButton"
        Me.FilterNameButton.UseVisualStyleBackColor = True
        '
        'RepTableButton
        '
        resources.ApplyResources(Me.RepTableButton, "RepTableButton")
        Me.RepTableButton.Name = "RepTableButton"
        Me.RepTableButton.UseVisualStyleBackColor = True
        '
        'MakeButton
        '
        resources.ApplyResources(Me.MakeButton, "MakeButton")
        Me.MakeButton.Name = "MakeButton"
        Me.MakeButton.UseVisualStyleBackColor = True
        '
        'CancelBtn
        '
        resources.ApplyResources(Me.CancelBtn, "CancelBtn")
        Me.CancelBtn.Name = "CancelBtn"
        Me.CancelBtn.UseVisualStyleBackColor = True
        '
        'MultiLineCheck
        '
        resources.ApplyResources(Me.MultiLineCheck, "MultiLineCheck")
        Me.MultiLineCheck.Name = "MultiLineCheck"
        Me.MultiLineCheck.UseVisualStyleBackColor = True
        '
        'ReverseCheck
        '
        resources.ApplyResources(Me.ReverseCheck, "ReverseCheck")
        Me.ReverseCheck.Name = "ReverseCheck"
        Me.ReverseCheck.UseVisualStyleBackColor = True
        '
        'RepTableText
        '
        resources.ApplyResources(Me.RepTableText, "RepTableText")
        Me.RepTableText.Name = "RepTableText"
        '
        'FilterNameText
        '
        resources.ApplyResources(Me.FilterNameText, "FilterNameText")
        Me.FilterNameText.Name = "FilterNameText"
        '
        'SaveFileDialog
        '
        Me.SaveFileDialog.OverwritePrompt = False
        '
        'frmMakeFilter
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.CancelBtn)
        Me.Controls.Add(Me.MakeButton)
        Me.Controls.Add(Me.RepTableButton)
        Me.Controls.Add(Me.FilterNameButton)
        Me.Controls.Add(Me.MultiLineCheck)
        Me.Controls.Add(Me.ReverseCheck)
        Me.Controls.Add(Me.RepTableText)
        Me.Controls.Add(Me.RepTableLabel)
        Me.Controls.Add(Me.FilterNameText)
        Me.Controls.Add(Me.FilterNameLabel)
        Me.MinimizeBox = False
        Me.Name = "frmMakeFilter"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents FilterNameLabel As System.Windows.Forms.Label
    Friend WithEvents FilterNameText As System.Windows.Forms.TextBox
    Friend WithEvents RepTableLabel As System.Windows.Forms.Label
    Friend WithEvents RepTableText As System.Windows.Forms.TextBox
    Friend WithEvents ReverseCheck As System.Windows.Forms.CheckBox
    Friend WithEvents MultiLineCheck As System.Windows.Forms.CheckBox
    Friend WithEvents FilterNameButton As System.Windows.Forms.Button
    Friend WithEvents RepTableButton As System.Windows.Forms.Button
    Friend WithEvents MakeButton As System.Windows.Forms.Button
    Friend WithEvents CancelBtn As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents SaveFileDialog As System.Windows.Forms.SaveFileDialog
End Class
