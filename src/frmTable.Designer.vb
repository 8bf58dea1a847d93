<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTable
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    Friend WithEvents exLabel As System.Windows.Forms.Label
    Friend WithEvents TableLabel As System.Windows.Forms.Label
    Friend WithEvents TableText As System.Windows.Forms.TextBox
    Friend WithEvents TableAbstButton As System.Windows.Forms.Button
    Friend WithEvents AtLabel As System.Windows.Forms.Label
    Friend WithEvents CompButton As System.Windows.Forms.Button
    Friend WithEvents CclButton As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog As System.Windows.Forms.OpenFileDialog
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTable))
        Me.exLabel = New System.Windows.Forms.Label
        Me.TableLabel = New System.Windows.Forms.Label
        Me.TableText = New System.Windows.Forms.TextBox
        Me.TableAbstButton = New System.Windows.Forms.Button
        Me.AtLabel = New System.Windows.Forms.Label
        Me.CompButton = New System.Windows.Forms.Button
        Me.CclButton = New System.Windows.Forms.Button
        Me.OpenFileDialog = New System.Windows.Forms.OpenFileDialog
        Me.SuspendLayout()
        '
        'exLabel
        '
        resources.ApplyResources(Me.exLabel, "exLabel")
        Me.exLabel.Name = "exLabel"
        '
        'TableLabel
        '
        resources.ApplyResources(Me.TableLabel, "TableLabel")
        Me.TableLabel.Name = "TableLabel"
        '
        'TableText
        '
        resources.ApplyResources(Me.TableText, "TableText")
        Me.TableText.Name = "TableText"
        '
        'TableAbstButton
        '
        resources.ApplyResources(Me.TableAbstButton, "TableAbstButton")
        Me.TableAbstButton.Name = "TableAbstButton"
        '
        'AtLabel
        '
        resources.ApplyResources(Me.AtLabel, "AtLabel")
        Me.AtLabel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.AtLabel.Name = "AtLabel"
        '
        'CompButton
        '
        resources.ApplyResources(Me.CompButton, "CompButton")
        Me.CompButton.Name = "CompButton"
        '
        'CclButton
        '
        resources.ApplyResources(Me.CclButton, "CclButton")
        Me.CclButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CclButton.Name = "CclButton"
        '
        'frmTable
        '
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.CclButton)
        Me.Controls.Add(Me.CompButton)
        Me.Controls.Add(Me.AtLabel)
        Me.Controls.Add(Me.TableAbstButton)
        Me.Controls.Add(Me.TableText)
        Me.Controls.Add(Me.TableLabel)
        Me.Controls.Add(Me.exLabel)
        Me.MinimizeBox = False
        Me.Name = "frmTable"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
