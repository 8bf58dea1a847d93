<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmReplace
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmReplace))
        Me.FileLabel = New System.Windows.Forms.Label()
        Me.AbstButton = New System.Windows.Forms.Button()
        Me.LeftListBox = New System.Windows.Forms.ListBox()
        Me.RightListBox = New System.Windows.Forms.ListBox()
        Me.MojiButton = New System.Windows.Forms.Button()
        Me.ZokuseiButton = New System.Windows.Forms.Button()
        Me.ZokuCommentButton = New System.Windows.Forms.Button()
        Me.LeftDownButton = New System.Windows.Forms.Button()
        Me.RightDownButton = New System.Windows.Forms.Button()
        Me.ReplaceLabel = New System.Windows.Forms.Label()
        Me.ClearButton = New System.Windows.Forms.Button()
        Me.OutSubjectButton = New System.Windows.Forms.Button()
        Me.ReleaseButton = New System.Windows.Forms.Button()
        Me.SetUpButton = New System.Windows.Forms.Button()
        Me.OpenFileDialog = New System.Windows.Forms.OpenFileDialog()
        Me.ReplaceTextBox = New System.Windows.Forms.TextBox()
        Me.RightComboBox = New System.Windows.Forms.ComboBox()
        Me.LeftComboBox = New System.Windows.Forms.ComboBox()
        Me.FileNameText = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'FileLabel
        '
        resources.ApplyResources(Me.FileLabel, "FileLabel")
        Me.FileLabel.Name = "FileLabel"
        '
        'AbstButton
        '
        resources.ApplyResources(Me.AbstButton, "AbstButton")
        Me.AbstButton.Name = "AbstButton"
        '
        'LeftListBox
        '
        resources.ApplyResources(Me.LeftListBox, "LeftListBox")
        Me.LeftListBox.Name = "LeftListBox"
        '
        'RightListBox
        '
        resources.ApplyResources(Me.RightListBox, "RightListBox")
        Me.RightListBox.Name = "RightListBox"
        '
        'MojiButton
        '
        resources.ApplyResources(Me.MojiButton, "MojiButton")
        Me.MojiButton.Name = "MojiButton"
        '
        'ZokuseiButton
        '
        resources.ApplyResources(Me.ZokuseiButton, "ZokuseiButton")
        Me.ZokuseiButton.Name = "ZokuseiButton"
        '
        'ZokuCommentButton
        '
        resources.ApplyResources(Me.ZokuCommentButton, "ZokuCommentButton")
        Me.ZokuCommentButton.Name = "ZokuCommentButton"
        '
        'LeftDownButton
        '
        resources.ApplyResources(Me.LeftDownButton, "LeftDownButton")
        Me.LeftDownButton.Name = "LeftDownButton"
        '
        'RightDownButton
        '
        resources.ApplyResources(Me.RightDownButton, "RightDownButton")
        Me.RightDownButton.Name = "RightDownButton"
        '
        'ReplaceLabel
        '
        resources.ApplyResources(Me.ReplaceLabel, "ReplaceLabel")
        Me.ReplaceLabel.Name = "ReplaceLabel"
        '
        'ClearButton
        '
        resources.ApplyResources(Me.ClearButton, "ClearButton")
        Me.ClearButton.Name = "ClearButton"
        '
        'OutSubjectButton
        '
        resources.ApplyResources(Me.OutSubjectButton, "OutSubjectButton")
        Me.OutSubjectButton.Name = "OutSubjectButton"
        '
        'ReleaseButton
        '
        resources.ApplyResources(Me.ReleaseButton, "ReleaseButton")
        Me.ReleaseButton.Name = "ReleaseButton"
        '
        'SetUpButton
        '
        resources.ApplyResources(Me.SetUpButton, "SetUpButton")
        Me.SetUpButton.Name = "SetUpButton"
        '
        'ReplaceTextBox
        '
        resources.ApplyResources(Me.ReplaceTextBox, "ReplaceTextBox")
        Me.ReplaceTextBox.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "Replace_TextValue", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.ReplaceTextBox.Name = "ReplaceTextBox"
        Me.ReplaceTextBox.Text = My.MySettings.Default.Replace_TextValue
        '
        'RightComboBox
        '
        Me.RightComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.RightComboBox.Items.AddRange(New Object() {resources.GetString("RightComboBox.Items"), resources.GetString("RightComboBox.Items1"), resources.GetString("RightComboBox.Items2"), resources.GetString("RightComboBox.Items3")})
        resources.ApplyResources(Me.RightComboBox, "RightComboBox")
        Me.RightComboBox.Name = "RightComboBox"
        '
        'LeftComboBox
        '
        Me.LeftComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.LeftComboBox.Items.AddRange(New Object() {resources.GetString("LeftComboBox.Items"), resources.GetString("LeftComboBox.Items1"), resources.GetString("LeftComboBox.Items2"), resources.GetString("LeftComboBox.Items3")})
        resources.ApplyResources(Me.LeftComboBox, "LeftComboBox")
        Me.LeftComboBox.Name = "LeftComboBox"
        '
        'FileNameText
        '
        resources.ApplyResources(Me.FileNameText, "FileNameText")
        Me.FileNameText.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "Replace_MCB2FileValue", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.FileNameText.Name = "FileNameText"
        Me.FileNameText.ReadOnly = True
        Me.FileNameText.Text = My.MySettings.Default.Replace_MCB2FileValue
        '
        'frmReplace
        '
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.SetUpButton)
        Me.Controls.Add(Me.ReleaseButton)
        Me.Controls.Add(Me.OutSubjectButton)
        Me.Controls.Add(Me.ClearButton)
        Me.Controls.Add(Me.ReplaceTextBox)
        Me.Controls.Add(Me.ReplaceLabel)
        Me.Controls.Add(Me.RightDownButton)
        Me.Controls.Add(Me.LeftDownButton)
        Me.Controls.Add(Me.ZokuCommentButton)
        Me.Controls.Add(Me.ZokuseiButton)
        Me.Controls.Add(Me.MojiButton)
        Me.Controls.Add(Me.RightListBox)
        Me.Controls.Add(Me.RightComboBox)
        Me.Controls.Add(Me.LeftListBox)
        Me.Controls.Add(Me.LeftComboBox)
        Me.Controls.Add(Me.AbstButton)
        Me.Controls.Add(Me.FileNameText)
        Me.Controls.Add(Me.FileLabel)
        Me.DataBindings.Add(New System.Windows.Forms.Binding("Location", My.MySettings.Default, "Replace_FormLocation", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.Location = My.MySettings.Default.Replace_FormLocation
        Me.Name = "frmReplace"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents FileLabel As System.Windows.Forms.Label
    Friend WithEvents FileNameText As System.Windows.Forms.TextBox
    Friend WithEvents AbstButton As System.Windows.Forms.Button
    Friend WithEvents LeftComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents LeftListBox As System.Windows.Forms.ListBox
    Friend WithEvents RightListBox As System.Windows.Forms.ListBox
    Friend WithEvents RightComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents MojiButton As System.Windows.Forms.Button
    Friend WithEvents ZokuseiButton As System.Windows.Forms.Button
    Friend WithEvents ZokuCommentButton As System.Windows.Forms.Button
    Friend WithEvents LeftDownButton As System.Windows.Forms.Button
    Friend WithEvents RightDownButton As System.Windows.Forms.Button
    Friend WithEvents ReplaceLabel As System.Windows.Forms.Label
    Friend WithEvents ReplaceTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ClearButton As System.Windows.Forms.Button
    Friend WithEvents OutSubjectButton As System.Windows.Forms.Button
    Friend WithEvents SetUpButton As System.Windows.Forms.Button
    Friend WithEvents ReleaseButton As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog As System.Windows.Forms.OpenFileDialog
End Class
