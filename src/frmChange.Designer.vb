<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmChange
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

    Friend WithEvents DisLabel As System.Windows.Forms.Label
    Friend WithEvents ChangeComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents xmlLabel As System.Windows.Forms.Label
    Friend WithEvents xmlFileText As System.Windows.Forms.TextBox
    Friend WithEvents xmlAbstButton As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents TableFileLabel As System.Windows.Forms.Label
    Friend WithEvents TableFileText As System.Windows.Forms.TextBox
    Friend WithEvents TableAbstButton As System.Windows.Forms.Button
    Friend WithEvents FilterCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents FilterLabel As System.Windows.Forms.Label
    Friend WithEvents FilterFileText As System.Windows.Forms.TextBox
    Friend WithEvents FilterAbstButton As System.Windows.Forms.Button
    Friend WithEvents SaveLabel As System.Windows.Forms.Label
    Friend WithEvents SaveFileText As System.Windows.Forms.TextBox
    Friend WithEvents ClButton As System.Windows.Forms.Button
    Friend WithEvents ChangeDoButton As System.Windows.Forms.Button
    Friend WithEvents CloseButton As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents RSaveLabel As System.Windows.Forms.Label
    Friend WithEvents RSaveComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents FilterFileText2 As System.Windows.Forms.TextBox
    Friend WithEvents xmlFileText2 As System.Windows.Forms.TextBox
    Friend WithEvents TableFileText2 As System.Windows.Forms.TextBox
    Friend WithEvents SaveFileText2 As System.Windows.Forms.TextBox
    Friend WithEvents FilterCheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents SaveFileDialog As System.Windows.Forms.SaveFileDialog
    Friend WithEvents Label_SaveCombo As System.Windows.Forms.Label
    Friend WithEvents SaveAbstButton As System.Windows.Forms.Button
    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmChange))
        Me.DisLabel = New System.Windows.Forms.Label
        Me.xmlLabel = New System.Windows.Forms.Label
        Me.xmlAbstButton = New System.Windows.Forms.Button
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.FilterFileText2 = New System.Windows.Forms.TextBox
        Me.FilterAbstButton = New System.Windows.Forms.Button
        Me.FilterFileText = New System.Windows.Forms.TextBox
        Me.FilterLabel = New System.Windows.Forms.Label
        Me.FilterCheckBox = New System.Windows.Forms.CheckBox
        Me.FilterCheckBox2 = New System.Windows.Forms.CheckBox
        Me.TableFileLabel = New System.Windows.Forms.Label
        Me.TableAbstButton = New System.Windows.Forms.Button
        Me.SaveLabel = New System.Windows.Forms.Label
        Me.SaveAbstButton = New System.Windows.Forms.Button
        Me.ClButton = New System.Windows.Forms.Button
        Me.ChangeDoButton = New System.Windows.Forms.Button
        Me.CloseButton = New System.Windows.Forms.Button
        Me.OpenFileDialog = New System.Windows.Forms.OpenFileDialog
        Me.RSaveLabel = New System.Windows.Forms.Label
        Me.ChangeComboBox = New System.Windows.Forms.ComboBox
        Me.SaveFileDialog = New System.Windows.Forms.SaveFileDialog
        Me.RSaveComboBox = New System.Windows.Forms.ComboBox
        Me.Label_SaveCombo = New System.Windows.Forms.Label
        Me.SaveFileText2 = New System.Windows.Forms.TextBox
        Me.TableFileText2 = New System.Windows.Forms.TextBox
        Me.xmlFileText2 = New System.Windows.Forms.TextBox
        Me.SaveFileText = New System.Windows.Forms.TextBox
        Me.TableFileText = New System.Windows.Forms.TextBox
        Me.xmlFileText = New System.Windows.Forms.TextBox
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'DisLabel
        '
        Me.DisLabel.AccessibleDescription = Nothing
        Me.DisLabel.AccessibleName = Nothing
        resources.ApplyResources(Me.DisLabel, "DisLabel")
        Me.DisLabel.Font = Nothing
        Me.DisLabel.Name = "DisLabel"
        '
        'xmlLabel
        '
        Me.xmlLabel.AccessibleDescription = Nothing
        Me.xmlLabel.AccessibleName = Nothing
        resources.ApplyResources(Me.xmlLabel, "xmlLabel")
        Me.xmlLabel.Font = Nothing
        Me.xmlLabel.Name = "xmlLabel"
        '
        'xmlAbstButton
        '
        Me.xmlAbstButton.AccessibleDescription = Nothing
        Me.xmlAbstButton.AccessibleName = Nothing
        resources.ApplyResources(Me.xmlAbstButton, "xmlAbstButton")
        Me.xmlAbstButton.BackgroundImage = Nothing
        Me.xmlAbstButton.Font = Nothing
        Me.xmlAbstButton.Name = "xmlAbstButton"
        '
        'GroupBox1
        '
        Me.GroupBox1.AccessibleDescription = Nothing
        Me.GroupBox1.AccessibleName = Nothing
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.BackgroundImage = Nothing
        Me.GroupBox1.Controls.Add(Me.FilterFileText2)
        Me.GroupBox1.Controls.Add(Me.FilterAbstButton)
        Me.GroupBox1.Controls.Add(Me.FilterFileText)
        Me.GroupBox1.Controls.Add(Me.FilterLabel)
        Me.GroupBox1.Controls.Add(Me.FilterCheckBox)
        Me.GroupBox1.Controls.Add(Me.FilterCheckBox2)
        Me.GroupBox1.Font = Nothing
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'FilterFileText2
        '
        Me.FilterFileText2.AccessibleDescription = Nothing
        Me.FilterFileText2.AccessibleName = Nothing
        resources.ApplyResources(Me.FilterFileText2, "FilterFileText2")
        Me.FilterFileText2.BackgroundImage = Nothing
        Me.FilterFileText2.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "Change_FilterFileValue2", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.FilterFileText2.Font = Nothing
        Me.FilterFileText2.Name = "FilterFileText2"
        Me.FilterFileText2.Text = My.MySettings.Default.Change_FilterFileValue2
        '
        'FilterAbstButton
        '
        Me.FilterAbstButton.AccessibleDescription = Nothing
        Me.FilterAbstButton.AccessibleName = Nothing
        resources.ApplyResources(Me.FilterAbstButton, "FilterAbstButton")
        Me.FilterAbstButton.BackgroundImage = Nothing
        Me.FilterAbstButton.Font = Nothing
        Me.FilterAbstButton.Name = "FilterAbstButton"
        '
        'FilterFileText
        '
        Me.FilterFileText.AccessibleDescription = Nothing
        Me.FilterFileText.AccessibleName = Nothing
        resources.ApplyResources(Me.FilterFileText, "FilterFileText")
        Me.FilterFileText.BackgroundImage = Nothing
        Me.FilterFileText.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "Change_FilterFileValue", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.FilterFileText.Font = Nothing
        Me.FilterFileText.Name = "FilterFileText"
        Me.FilterFileText.Text = My.MySettings.Default.Change_FilterFileValue
        '
        'FilterLabel
        '
        Me.FilterLabel.AccessibleDescription = Nothing
        Me.FilterLabel.AccessibleName = Nothing
        resources.ApplyResources(Me.FilterLabel, "FilterLabel")
        Me.FilterLabel.Font = Nothing
        Me.FilterLabel.Name = "FilterLabel"
        '
        'FilterCheckBox
        '
        Me.FilterCheckBox.AccessibleDescription = Nothing
        Me.FilterCheckBox.AccessibleName = Nothing
        resources.ApplyResources(Me.FilterCheckBox, "FilterCheckBox")
        Me.FilterCheckBox.BackgroundImage = Nothing
        Me.FilterCheckBox.Checked = My.MySettings.Default.Change_FilterCheckValue
        Me.FilterCheckBox.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "Change_FilterCheckValue", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.FilterCheckBox.Font = Nothing
        Me.FilterCheckBox.Name = "FilterCheckBox"
        '
        'FilterCheckBox2
        '
        Me.FilterCheckBox2.AccessibleDescription = Nothing
        Me.FilterCheckBox2.AccessibleName = Nothing
        resources.ApplyResources(Me.FilterCheckBox2, "FilterCheckBox2")
        Me.FilterCheckBox2.BackgroundImage = Nothing
        Me.FilterCheckBox2.Checked = My.MySettings.Default.Change_FilterCheckValue2
        Me.FilterCheckBox2.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "Change_FilterCheckValue2", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.FilterCheckBox2.Font = Nothing
        Me.FilterCheckBox2.Name = "FilterCheckBox2"
        '
        'TableFileLabel
        '
        Me.TableFileLabel.AccessibleDescription = Nothing
        Me.TableFileLabel.AccessibleName = Nothing
        resources.ApplyResources(Me.TableFileLabel, "TableFileLabel")
        Me.TableFileLabel.Font = Nothing
        Me.TableFileLabel.Name = "TableFileLabel"
        '
        'TableAbstButton
        '
        Me.TableAbstButton.AccessibleDescription = Nothing
        Me.TableAbstButton.AccessibleName = Nothing
        resources.ApplyResources(Me.TableAbstButton, "TableAbstButton")
        Me.TableAbstButton.BackgroundImage = Nothing
        Me.TableAbstButton.Font = Nothing
        Me.TableAbstButton.Name = "TableAbstButton"
        '
        'SaveLabel
        '
        Me.SaveLabel.AccessibleDescription = Nothing
        Me.SaveLabel.AccessibleName = Nothing
        resources.ApplyResources(Me.SaveLabel, "SaveLabel")
        Me.SaveLabel.Font = Nothing
        Me.SaveLabel.Name = "SaveLabel"
        '
        'SaveAbstButton
        '
        Me.SaveAbstButton.AccessibleDescription = Nothing
        Me.SaveAbstButton.AccessibleName = Nothing
        resources.ApplyResources(Me.SaveAbstButton, "SaveAbstButton")
        Me.SaveAbstButton.BackgroundImage = Nothing
        Me.SaveAbstButton.Font = Nothing
        Me.SaveAbstButton.Name = "SaveAbstButton"
        '
        'ClButton
        '
        Me.ClButton.AccessibleDescription = Nothing
        Me.ClButton.AccessibleName = Nothing
        resources.ApplyResources(Me.ClButton, "ClButton")
        Me.ClButton.BackgroundImage = Nothing
        Me.ClButton.Font = Nothing
        Me.ClButton.Name = "ClButton"
        '
        'ChangeDoButton
        '
        Me.ChangeDoButton.AccessibleDescription = Nothing
        Me.ChangeDoButton.AccessibleName = Nothing
        resources.ApplyResources(Me.ChangeDoButton, "ChangeDoButton")
        Me.ChangeDoButton.BackgroundImage = Nothing
        Me.ChangeDoButton.Font = Nothing
        Me.ChangeDoButton.Name = "ChangeDoButton"
        '
        'CloseButton
        '
        Me.CloseButton.AccessibleDescription = Nothing
        Me.CloseButton.AccessibleName = Nothing
        resources.ApplyResources(Me.CloseButton, "CloseButton")
        Me.CloseButton.BackgroundImage = Nothing
        Me.CloseButton.Font = Nothing
        Me.CloseButton.Name = "CloseButton"
        '
        'OpenFileDialog
        '
        resources.ApplyResources(Me.OpenFileDialog, "OpenFileDialog")
        '
        'RSaveLabel
        '
        Me.RSaveLabel.AccessibleDescription = Nothing
        Me.RSaveLabel.AccessibleName = Nothing
        resources.ApplyResources(Me.RSaveLabel, "RSaveLabel")
        Me.RSaveLabel.Font = Nothing
        Me.RSaveLabel.Name = "RSaveLabel"
        '
        'ChangeComboBox
        '
        Me.ChangeComboBox.AccessibleDescription = Nothing
        Me.ChangeComboBox.AccessibleName = Nothing
        resources.ApplyResources(Me.ChangeComboBox, "ChangeComboBox")
        Me.ChangeComboBox.BackgroundImage = Nothing
        Me.ChangeComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ChangeComboBox.Font = Nothing
        Me.ChangeComboBox.Items.AddRange(New Object() {resources.GetString("ChangeComboBox.Items"), resources.GetString("ChangeComboBox.Items1")})
        Me.ChangeComboBox.Name = "ChangeComboBox"
        '
        'SaveFileDialog
        '
        resources.ApplyResources(Me.SaveFileDialog, "SaveFileDialog")
        Me.SaveFileDialog.OverwritePrompt = False
        '
        'RSaveComboBox
        '
        Me.RSaveComboBox.AccessibleDescription = Nothing
        Me.RSaveComboBox.AccessibleName = Nothing
        resources.ApplyResources(Me.RSaveComboBox, "RSaveComboBox")
        Me.RSaveComboBox.BackgroundImage = Nothing
        Me.RSaveComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.RSaveComboBox.Font = Nothing
        Me.RSaveComboBox.Items.AddRange(New Object() {resources.GetString("RSaveComboBox.Items"), resources.GetString("RSaveComboBox.Items1")})
        Me.RSaveComboBox.Name = "RSaveComboBox"
        '
        'Label_SaveCombo
        '
        Me.Label_SaveCombo.AccessibleDescription = Nothing
        Me.Label_SaveCombo.AccessibleName = Nothing
        resources.ApplyResources(Me.Label_SaveCombo, "Label_SaveCombo")
        Me.Label_SaveCombo.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "Change_RSaveCombValue", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.Label_SaveCombo.Font = Nothing
        Me.Label_SaveCombo.Name = "Label_SaveCombo"
        Me.Label_SaveCombo.Text = My.MySettings.Default.Change_RSaveCombValue
        '
        'SaveFileText2
        '
        Me.SaveFileText2.AccessibleDescription = Nothing
        Me.SaveFileText2.AccessibleName = Nothing
        resources.ApplyResources(Me.SaveFileText2, "SaveFileText2")
        Me.SaveFileText2.BackgroundImage = Nothing
        Me.SaveFileText2.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "Change_SaveFileValue2", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.SaveFileText2.Font = Nothing
        Me.SaveFileText2.Name = "SaveFileText2"
        Me.SaveFileText2.Text = My.MySettings.Default.Change_SaveFileValue2
        '
        'TableFileText2
        '
        Me.TableFileText2.AccessibleDescription = Nothing
        Me.TableFileText2.AccessibleName = Nothing
        resources.ApplyResources(Me.TableFileText2, "TableFileText2")
        Me.TableFileText2.BackgroundImage = Nothing
        Me.TableFileText2.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "Change_TableFileTextValue2", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.TableFileText2.Font = Nothing
        Me.TableFileText2.Name = "TableFileText2"
        Me.TableFileText2.Text = My.MySettings.Default.Change_TableFileTextValue2
        '
        'xmlFileText2
        '
        Me.xmlFileText2.AccessibleDescription = Nothing
        Me.xmlFileText2.AccessibleName = Nothing
        resources.ApplyResources(Me.xmlFileText2, "xmlFileText2")
        Me.xmlFileText2.BackgroundImage = Nothing
        Me.xmlFileText2.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "Change_xmlFileTextValue2", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.xmlFileText2.Font = Nothing
        Me.xmlFileText2.Name = "xmlFileText2"
        Me.xmlFileText2.Text = My.MySettings.Default.Change_xmlFileTextValue2
        '
        'SaveFileText
        '
        Me.SaveFileText.AccessibleDescription = Nothing
        Me.SaveFileText.AccessibleName = Nothing
        resources.ApplyResources(Me.SaveFileText, "SaveFileText")
        Me.SaveFileText.BackgroundImage = Nothing
        Me.SaveFileText.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "Change_SaveFileValue", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.SaveFileText.Font = Nothing
        Me.SaveFileText.Name = "SaveFileText"
        Me.SaveFileText.Text = My.MySettings.Default.Change_SaveFileValue
        '
        'TableFileText
        '
        Me.TableFileText.AccessibleDescription = Nothing
        Me.TableFileText.AccessibleName = Nothing
        resources.ApplyResources(Me.TableFileText, "TableFileText")
        Me.TableFileText.BackgroundImage = Nothing
        Me.TableFileText.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "Change_TableFileTextValue", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.TableFileText.Font = Nothing
        Me.TableFileText.Name = "TableFileText"
        Me.TableFileText.Text = My.MySettings.Default.Change_TableFileTextValue
        '
        'xmlFileText
        '
        Me.xmlFileText.AccessibleDescription = Nothing
        Me.xmlFileText.AccessibleName = Nothing
        resources.ApplyResources(Me.xmlFileText, "xmlFileText")
        Me.xmlFileText.BackgroundImage = Nothing
        Me.xmlFileText.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "Change_xmlFileTextValue", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.xmlFileText.Font = Nothing
        Me.xmlFileText.Name = "xmlFileText"
        Me.xmlFileText.Text = My.MySettings.Default.Change_xmlFileTextValue
        '
        'frmChange
        '
        Me.AccessibleDescription = Nothing
        Me.AccessibleName = Nothing
        resources.ApplyResources(Me, "$this")
        Me.BackgroundImage = Nothing
        Me.Controls.Add(Me.Label_SaveCombo)
        Me.Controls.Add(Me.SaveFileText2)
        Me.Controls.Add(Me.TableFileText2)
        Me.Controls.Add(Me.xmlFileText2)
        Me.Controls.Add(Me.RSaveComboBox)
        Me.Controls.Add(Me.RSaveLabel)
        Me.Controls.Add(Me.CloseButton)
        Me.Controls.Add(Me.ChangeDoButton)
        Me.Controls.Add(Me.ClButton)
        Me.Controls.Add(Me.SaveAbstButton)
        Me.Controls.Add(Me.SaveFileText)
        Me.Controls.Add(Me.TableFileText)
        Me.Controls.Add(Me.xmlFileText)
        Me.Controls.Add(Me.SaveLabel)
        Me.Controls.Add(Me.TableAbstButton)
        Me.Controls.Add(Me.TableFileLabel)
        Me.Controls.Add(Me.xmlAbstButton)
        Me.Controls.Add(Me.xmlLabel)
        Me.Controls.Add(Me.ChangeComboBox)
        Me.Controls.Add(Me.DisLabel)
        Me.Controls.Add(Me.GroupBox1)
        Me.Font = Nothing
        Me.MinimizeBox = False
        Me.Name = "frmChange"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
