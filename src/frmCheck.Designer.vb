<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCheck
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCheck))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.CheckJIRadio = New System.Windows.Forms.RadioButton()
        Me.CheckDanRadio = New System.Windows.Forms.RadioButton()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.CheckNowRadio = New System.Windows.Forms.RadioButton()
        Me.CheckSentoRadio = New System.Windows.Forms.RadioButton()
        Me.CheckedClose = New System.Windows.Forms.CheckBox()
        Me.CheckDoButton = New System.Windows.Forms.Button()
        Me.CanButton = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.CheckJIRadio)
        Me.GroupBox1.Controls.Add(Me.CheckDanRadio)
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'CheckJIRadio
        '
        resources.ApplyResources(Me.CheckJIRadio, "CheckJIRadio")
        Me.CheckJIRadio.Name = "CheckJIRadio"
        Me.CheckJIRadio.TabStop = True
        Me.CheckJIRadio.UseVisualStyleBackColor = True
        '
        'CheckDanRadio
        '
        resources.ApplyResources(Me.CheckDanRadio, "CheckDanRadio")
        Me.CheckDanRadio.Name = "CheckDanRadio"
        Me.CheckDanRadio.TabStop = True
        Me.CheckDanRadio.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.CheckNowRadio)
        Me.GroupBox2.Controls.Add(Me.CheckSentoRadio)
        resources.ApplyResources(Me.GroupBox2, "GroupBox2")
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.TabStop = False
        '
        'CheckNowRadio
        '
        resources.ApplyResources(Me.CheckNowRadio, "CheckNowRadio")
        Me.CheckNowRadio.Name = "CheckNowRadio"
        Me.CheckNowRadio.TabStop = True
        Me.CheckNowRadio.UseVisualStyleBackColor = True
        '
        'CheckSentoRadio
        '
        resources.ApplyResources(Me.CheckSentoRadio, "CheckSentoRadio")
        Me.CheckSentoRadio.Name = "CheckSentoRadio"
        Me.CheckSentoRadio.TabStop = True
        Me.CheckSentoRadio.UseVisualStyleBackColor = True
        '
        'CheckedClose
        '
        resources.ApplyResources(Me.CheckedClose, "CheckedClose")
        Me.CheckedClose.Name = "CheckedClose"
        Me.CheckedClose.UseVisualStyleBackColor = True
        '
        'CheckDoButton
        '
        resources.ApplyResources(Me.CheckDoButton, "CheckDoButton")
        Me.CheckDoButton.Name = "CheckDoButton"
        Me.CheckDoButton.UseVisualStyleBackColor = True
        '
        'CanButton
        '
        resources.ApplyResources(Me.CanButton, "CanButton")
        Me.CanButton.Name = "CanButton"
        Me.CanButton.UseVisualStyleBackColor = True
        '
        'frmCheck
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.CanButton)
        Me.Controls.Add(Me.CheckDoButton)
        Me.Controls.Add(Me.CheckedClose)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Label1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCheck"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents CheckJIRadio As System.Windows.Forms.RadioButton
    Friend WithEvents CheckDanRadio As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents CheckNowRadio As System.Windows.Forms.RadioButton
    Friend WithEvents CheckSentoRadio As System.Windows.Forms.RadioButton
    Friend WithEvents CheckedClose As System.Windows.Forms.CheckBox
    Friend WithEvents CheckDoButton As System.Windows.Forms.Button
    Friend WithEvents CanButton As System.Windows.Forms.Button
End Class
