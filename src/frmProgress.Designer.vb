<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmProgress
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
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmProgress))
        Me.Label_InFile = New System.Windows.Forms.Label
        Me.ProgBar = New System.Windows.Forms.ProgressBar
        Me.StopButton = New System.Windows.Forms.Button
        Me.CarefulLabel = New System.Windows.Forms.Label
        Me.SHLabel = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'Label_InFile
        '
        Me.Label_InFile.AccessibleDescription = Nothing
        Me.Label_InFile.AccessibleName = Nothing
        resources.ApplyResources(Me.Label_InFile, "Label_InFile")
        Me.Label_InFile.Font = Nothing
        Me.Label_InFile.Name = "Label_InFile"
        '
        'ProgBar
        '
        Me.ProgBar.AccessibleDescription = Nothing
        Me.ProgBar.AccessibleName = Nothing
        resources.ApplyResources(Me.ProgBar, "ProgBar")
        Me.ProgBar.BackgroundImage = Nothing
        Me.ProgBar.Font = Nothing
        Me.ProgBar.Name = "ProgBar"
        '
        'StopButton
        '
        Me.StopButton.AccessibleDescription = Nothing
        Me.StopButton.AccessibleName = Nothing
        resources.ApplyResources(Me.StopButton, "StopButton")
        Me.StopButton.BackgroundImage = Nothing
        Me.StopButton.Font = Nothing
        Me.StopButton.Name = "StopButton"
        Me.StopButton.UseVisualStyleBackColor = True
        '
        'CarefulLabel
        '
        Me.CarefulLabel.AccessibleDescription = Nothing
        Me.CarefulLabel.AccessibleName = Nothing
        resources.ApplyResources(Me.CarefulLabel, "CarefulLabel")
        Me.CarefulLabel.Font = Nothing
        Me.CarefulLabel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.CarefulLabel.Name = "CarefulLabel"
        '
        'SHLabel
        '
        Me.SHLabel.AccessibleDescription = Nothing
        Me.SHLabel.AccessibleName = Nothing
        resources.ApplyResources(Me.SHLabel, "SHLabel")
        Me.SHLabel.Font = Nothing
        Me.SHLabel.Name = "SHLabel"
        '
        'frmProgress
        '
        Me.AccessibleDescription = Nothing
        Me.AccessibleName = Nothing
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImage = Nothing
        Me.ControlBox = False
        Me.Controls.Add(Me.SHLabel)
        Me.Controls.Add(Me.CarefulLabel)
        Me.Controls.Add(Me.StopButton)
        Me.Controls.Add(Me.ProgBar)
        Me.Controls.Add(Me.Label_InFile)
        Me.Font = Nothing
        Me.Icon = Nothing
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmProgress"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label_InFile As System.Windows.Forms.Label
    Friend WithEvents ProgBar As System.Windows.Forms.ProgressBar
    Friend WithEvents StopButton As System.Windows.Forms.Button
    Friend WithEvents CarefulLabel As System.Windows.Forms.Label
    Friend WithEvents SHLabel As System.Windows.Forms.Label
End Class
