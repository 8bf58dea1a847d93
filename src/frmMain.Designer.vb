Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Me.TabControl = New System.Windows.Forms.TabControl
        Me.TabBase = New System.Windows.Forms.TabPage
        Me.BaseDGV = New System.Windows.Forms.DataGridView
        Me.TabDan = New System.Windows.Forms.TabPage
        Me.DanDGV = New System.Windows.Forms.DataGridView
        Me.CNameButton = New System.Windows.Forms.Button
        Me.UnUsedButton = New System.Windows.Forms.Button
        Me.UsedButton = New System.Windows.Forms.Button
        Me.TabJi = New System.Windows.Forms.TabPage
        Me.JiDGV = New System.Windows.Forms.DataGridView
        Me.DanDataTable = New System.Data.DataTable
        Me.DataColumn4 = New System.Data.DataColumn
        Me.DataColumn5 = New System.Data.DataColumn
        Me.DataColumn6 = New System.Data.DataColumn
        Me.DataColumn7 = New System.Data.DataColumn
        Me.DataColumn8 = New System.Data.DataColumn
        Me.DataColumn9 = New System.Data.DataColumn
        Me.JiDataTable = New System.Data.DataTable
        Me.DataColumn10 = New System.Data.DataColumn
        Me.DataColumn11 = New System.Data.DataColumn
        Me.DataColumn12 = New System.Data.DataColumn
        Me.DataColumn13 = New System.Data.DataColumn
        Me.DataColumn14 = New System.Data.DataColumn
        Me.BaseDataTable = New System.Data.DataTable
        Me.TagDataColumn = New System.Data.DataColumn
        Me.DanJiDataColumn = New System.Data.DataColumn
        Me.EndTagDataColumn = New System.Data.DataColumn
        Me.XMLDataSet = New System.Data.DataSet
        Me.OpenFileDialog = New System.Windows.Forms.OpenFileDialog
        Me.ImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.FileMenu = New System.Windows.Forms.MenuStrip
        Me.ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.NewMenu = New System.Windows.Forms.ToolStripMenuItem
        Me.OpenMenu = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator
        Me.SaveMenu = New System.Windows.Forms.ToolStripMenuItem
        Me.SaveAsMenu = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator
        Me.EndMenu = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolMenu = New System.Windows.Forms.ToolStripMenuItem
        Me.CheckMenu = New System.Windows.Forms.ToolStripMenuItem
        Me.Check2Menu = New System.Windows.Forms.ToolStripMenuItem
        Me.CheckDoMenu = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripSeparator
        Me.ChangeMenu = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem4 = New System.Windows.Forms.ToolStripSeparator
        Me.TableJoinMenu = New System.Windows.Forms.ToolStripMenuItem
        Me.MakeFilterMenu = New System.Windows.Forms.ToolStripMenuItem
        Me.HelpMenu = New System.Windows.Forms.ToolStripMenuItem
        Me.PDFGuideMenu = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem5 = New System.Windows.Forms.ToolStripSeparator
        Me.VersionMenu = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip
        Me.ToolStrip_NewButton = New System.Windows.Forms.ToolStripButton
        Me.ToolStrip_OpenButton = New System.Windows.Forms.ToolStripButton
        Me.ToolStrip_SaveButton = New System.Windows.Forms.ToolStripButton
        Me.SaveFileDialog = New System.Windows.Forms.SaveFileDialog
        Me.TabControl.SuspendLayout()
        Me.TabBase.SuspendLayout()
        CType(Me.BaseDGV, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabDan.SuspendLayout()
        CType(Me.DanDGV, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabJi.SuspendLayout()
        CType(Me.JiDGV, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DanDataTable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.JiDataTable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BaseDataTable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XMLDataSet, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FileMenu.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl
        '
        resources.ApplyResources(Me.TabControl, "TabControl")
        Me.TabControl.Controls.Add(Me.TabBase)
        Me.TabControl.Controls.Add(Me.TabDan)
        Me.TabControl.Controls.Add(Me.TabJi)
        Me.TabControl.Name = "TabControl"
        Me.TabControl.SelectedIndex = 0
        '
        'TabBase
        '
        Me.TabBase.Controls.Add(Me.BaseDGV)
        resources.ApplyResources(Me.TabBase, "TabBase")
        Me.TabBase.Name = "TabBase"
        '
        'BaseDGV
        '
        Me.BaseDGV.AllowUserToAddRows = False
        Me.BaseDGV.AllowUserToDeleteRows = False
        resources.ApplyResources(Me.BaseDGV, "BaseDGV")
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.BaseDGV.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.BaseDGV.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.BaseDGV.MultiSelect = False
        Me.BaseDGV.Name = "BaseDGV"
        Me.BaseDGV.ReadOnly = True
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle2.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.BaseDGV.RowHeadersDefaultCellStyle = DataGridViewCellStyle2
        Me.BaseDGV.RowHeadersVisible = False
        Me.BaseDGV.RowTemplate.Height = 20
        Me.BaseDGV.RowTemplate.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.BaseDGV.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.BaseDGV.ShowCellToolTips = False
        '
        'TabDan
        '
        Me.TabDan.Controls.Add(Me.DanDGV)
        Me.TabDan.Controls.Add(Me.CNameButton)
        Me.TabDan.Controls.Add(Me.UnUsedButton)
        Me.TabDan.Controls.Add(Me.UsedButton)
        resources.ApplyResources(Me.TabDan, "TabDan")
        Me.TabDan.Name = "TabDan"
        '
        'DanDGV
        '
        Me.DanDGV.AllowUserToAddRows = False
        Me.DanDGV.AllowUserToDeleteRows = False
        Me.DanDGV.AllowUserToResizeRows = False
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DanDGV.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle3
        resources.ApplyResources(Me.DanDGV, "DanDGV")
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle4.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DanDGV.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle4
        Me.DanDGV.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DanDGV.Name = "DanDGV"
        Me.DanDGV.ReadOnly = True
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle5.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle5.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        DataGridViewCellStyle5.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DanDGV.RowHeadersDefaultCellStyle = DataGridViewCellStyle5
        Me.DanDGV.RowHeadersVisible = False
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        Me.DanDGV.RowsDefaultCellStyle = DataGridViewCellStyle6
        Me.DanDGV.RowTemplate.Height = 20
        Me.DanDGV.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.DanDGV.ShowCellToolTips = False
        '
        'CNameButton
        '
        resources.ApplyResources(Me.CNameButton, "CNameButton")
        Me.CNameButton.Name = "CNameButton"
        '
        'UnUsedButton
        '
        resources.ApplyResources(Me.UnUsedButton, "UnUsedButton")
        Me.UnUsedButton.Name = "UnUsedButton"
        '
        'UsedButton
        '
        resources.ApplyResources(Me.UsedButton, "UsedButton")
        Me.UsedButton.Name = "UsedButton"
        '
        'TabJi
        '
        Me.TabJi.Controls.Add(Me.JiDGV)
        resources.ApplyResources(Me.TabJi, "TabJi")
        Me.TabJi.Name = "TabJi"
        '
        'JiDGV
        '
        Me.JiDGV.AllowUserToAddRows = False
        Me.JiDGV.AllowUserToDeleteRows = False
        Me.JiDGV.AllowUserToResizeRows = False
        resources.ApplyResources(Me.JiDGV, "JiDGV")
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle7.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle7.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        DataGridViewCellStyle7.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle7.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle7.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle7.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.JiDGV.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle7
        Me.JiDGV.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.JiDGV.Name = "JiDGV"
        Me.JiDGV.ReadOnly = True
        Me.JiDGV.RowHeadersVisible = False
        Me.JiDGV.RowTemplate.Height = 20
        Me.JiDGV.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.JiDGV.ShowCellToolTips = False
        '
        'DanDataTable
        '
        Me.DanDataTable.Columns.AddRange(New System.Data.DataColumn() {Me.DataColumn4, Me.DataColumn5, Me.DataColumn6, Me.DataColumn7, Me.DataColumn8, Me.DataColumn9})
        Me.DanDataTable.TableName = "Dan"
        '
        'DataColumn4
        '
        Me.DataColumn4.ColumnName = "ツリー構造"
        Me.DataColumn4.DefaultValue = ""
        '
        'DataColumn5
        '
        Me.DataColumn5.ColumnName = "内容"
        Me.DataColumn5.DefaultValue = ""
        '
        'DataColumn6
        '
        Me.DataColumn6.ColumnName = "属性"
        Me.DataColumn6.DefaultValue = ""
        '
        'DataColumn7
        '
        Me.DataColumn7.ColumnName = "階層利用"
        Me.DataColumn7.DefaultValue = ""
        '
        'DataColumn8
        '
        Me.DataColumn8.ColumnName = "ブロック"
        Me.DataColumn8.DefaultValue = ""
        '
        'DataColumn9
        '
        Me.DataColumn9.ColumnName = "置換文字列"
        Me.DataColumn9.DefaultValue = ""
        '
        'JiDataTable
        '
        Me.JiDataTable.Columns.AddRange(New System.Data.DataColumn() {Me.DataColumn10, Me.DataColumn11, Me.DataColumn12, Me.DataColumn13, Me.DataColumn14})
        Me.JiDataTable.TableName = "Ji"
        '
        'DataColumn10
        '
        Me.DataColumn10.ColumnName = "タグ"
        Me.DataColumn10.DefaultValue = ""
        '
        'DataColumn11
        '
        Me.DataColumn11.ColumnName = "内容"
        Me.DataColumn11.DefaultValue = ""
        '
        'DataColumn12
        '
        Me.DataColumn12.ColumnName = "属性"
        Me.DataColumn12.DefaultValue = ""
        '
        'DataColumn13
        '
        Me.DataColumn13.ColumnName = "ブロック"
        Me.DataColumn13.DefaultValue = ""
        '
        'DataColumn14
        '
        Me.DataColumn14.ColumnName = "置換文字列"
        Me.DataColumn14.DefaultValue = ""
        '
        'BaseDataTable
        '
        Me.BaseDataTable.Columns.AddRange(New System.Data.DataColumn() {Me.TagDataColumn, Me.DanJiDataColumn, Me.EndTagDataColumn})
        Me.BaseDataTable.TableName = "Base"
        '
        'TagDataColumn
        '
        Me.TagDataColumn.ColumnName = "タグ"
        Me.TagDataColumn.DefaultValue = ""
        '
        'DanJiDataColumn
        '
        Me.DanJiDataColumn.ColumnName = "段/字"
        Me.DanJiDataColumn.DefaultValue = ""
        '
        'EndTagDataColumn
        '
        Me.EndTagDataColumn.ColumnName = "終了タグ"
        Me.EndTagDataColumn.DefaultValue = ""
        '
        'XMLDataSet
        '
        Me.XMLDataSet.DataSetName = "XMLDataSetValue"
        Me.XMLDataSet.Locale = New System.Globalization.CultureInfo("ja-JP")
        Me.XMLDataSet.Tables.AddRange(New System.Data.DataTable() {Me.BaseDataTable, Me.DanDataTable, Me.JiDataTable})
        '
        'ImageList
        '
        Me.ImageList.ImageStream = CType(resources.GetObject("ImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList.Images.SetKeyName(0, "")
        '
        'FileMenu
        '
        Me.FileMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem, Me.ToolMenu, Me.HelpMenu})
        resources.ApplyResources(Me.FileMenu, "FileMenu")
        Me.FileMenu.Name = "FileMenu"
        '
        'ToolStripMenuItem
        '
        Me.ToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NewMenu, Me.OpenMenu, Me.ToolStripMenuItem2, Me.SaveMenu, Me.SaveAsMenu, Me.ToolStripMenuItem1, Me.EndMenu})
        Me.ToolStripMenuItem.Name = "ToolStripMenuItem"
        resources.ApplyResources(Me.ToolStripMenuItem, "ToolStripMenuItem")
        '
        'NewMenu
        '
        resources.ApplyResources(Me.NewMenu, "NewMenu")
        Me.NewMenu.Name = "NewMenu"
        '
        'OpenMenu
        '
        resources.ApplyResources(Me.OpenMenu, "OpenMenu")
        Me.OpenMenu.Name = "OpenMenu"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        resources.ApplyResources(Me.ToolStripMenuItem2, "ToolStripMenuItem2")
        '
        'SaveMenu
        '
        resources.ApplyResources(Me.SaveMenu, "SaveMenu")
        Me.SaveMenu.Name = "SaveMenu"
        '
        'SaveAsMenu
        '
        Me.SaveAsMenu.Name = "SaveAsMenu"
        resources.ApplyResources(Me.SaveAsMenu, "SaveAsMenu")
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        resources.ApplyResources(Me.ToolStripMenuItem1, "ToolStripMenuItem1")
        '
        'EndMenu
        '
        Me.EndMenu.Name = "EndMenu"
        resources.ApplyResources(Me.EndMenu, "EndMenu")
        '
        'ToolMenu
        '
        Me.ToolMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CheckMenu, Me.ToolStripMenuItem3, Me.ChangeMenu, Me.ToolStripMenuItem4, Me.TableJoinMenu, Me.MakeFilterMenu})
        Me.ToolMenu.Name = "ToolMenu"
        resources.ApplyResources(Me.ToolMenu, "ToolMenu")
        '
        'CheckMenu
        '
        Me.CheckMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Check2Menu, Me.CheckDoMenu})
        Me.CheckMenu.Name = "CheckMenu"
        resources.ApplyResources(Me.CheckMenu, "CheckMenu")
        '
        'Check2Menu
        '
        Me.Check2Menu.Name = "Check2Menu"
        resources.ApplyResources(Me.Check2Menu, "Check2Menu")
        '
        'CheckDoMenu
        '
        Me.CheckDoMenu.Name = "CheckDoMenu"
        resources.ApplyResources(Me.CheckDoMenu, "CheckDoMenu")
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        resources.ApplyResources(Me.ToolStripMenuItem3, "ToolStripMenuItem3")
        '
        'ChangeMenu
        '
        Me.ChangeMenu.Name = "ChangeMenu"
        resources.ApplyResources(Me.ChangeMenu, "ChangeMenu")
        '
        'ToolStripMenuItem4
        '
        Me.ToolStripMenuItem4.Name = "ToolStripMenuItem4"
        resources.ApplyResources(Me.ToolStripMenuItem4, "ToolStripMenuItem4")
        '
        'TableJoinMenu
        '
        Me.TableJoinMenu.Name = "TableJoinMenu"
        resources.ApplyResources(Me.TableJoinMenu, "TableJoinMenu")
        '
        'MakeFilterMenu
        '
        Me.MakeFilterMenu.Name = "MakeFilterMenu"
        resources.ApplyResources(Me.MakeFilterMenu, "MakeFilterMenu")
        '
        'HelpMenu
        '
        Me.HelpMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PDFGuideMenu, Me.ToolStripMenuItem5, Me.VersionMenu})
        Me.HelpMenu.Name = "HelpMenu"
        resources.ApplyResources(Me.HelpMenu, "HelpMenu")
        '
        'PDFGuideMenu
        '
        Me.PDFGuideMenu.Name = "PDFGuideMenu"
        resources.ApplyResources(Me.PDFGuideMenu, "PDFGuideMenu")
        '
        'ToolStripMenuItem5
        '
        Me.ToolStripMenuItem5.Name = "ToolStripMenuItem5"
        resources.ApplyResources(Me.ToolStripMenuItem5, "ToolStripMenuItem5")
        '
        'VersionMenu
        '
        Me.VersionMenu.Name = "VersionMenu"
        resources.ApplyResources(Me.VersionMenu, "VersionMenu")
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStrip_NewButton, Me.ToolStrip_OpenButton, Me.ToolStrip_SaveButton})
        resources.ApplyResources(Me.ToolStrip1, "ToolStrip1")
        Me.ToolStrip1.Name = "ToolStrip1"
        '
        'ToolStrip_NewButton
        '
        Me.ToolStrip_NewButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.ToolStrip_NewButton, "ToolStrip_NewButton")
        Me.ToolStrip_NewButton.Name = "ToolStrip_NewButton"
        '
        'ToolStrip_OpenButton
        '
        Me.ToolStrip_OpenButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.ToolStrip_OpenButton, "ToolStrip_OpenButton")
        Me.ToolStrip_OpenButton.Name = "ToolStrip_OpenButton"
        '
        'ToolStrip_SaveButton
        '
        Me.ToolStrip_SaveButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.ToolStrip_SaveButton, "ToolStrip_SaveButton")
        Me.ToolStrip_SaveButton.Name = "ToolStrip_SaveButton"
        '
        'SaveFileDialog
        '
        Me.SaveFileDialog.OverwritePrompt = False
        '
        'frmMain
        '
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.TabControl)
        Me.Controls.Add(Me.FileMenu)
        Me.Name = "frmMain"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.TabControl.ResumeLayout(False)
        Me.TabBase.ResumeLayout(False)
        CType(Me.BaseDGV, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabDan.ResumeLayout(False)
        CType(Me.DanDGV, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabJi.ResumeLayout(False)
        CType(Me.JiDGV, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DanDataTable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.JiDataTable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BaseDataTable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XMLDataSet, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FileMenu.ResumeLayout(False)
        Me.FileMenu.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    '---------------------------------------------------------------------------
    '　機能：バージョン情報表示処理
    '　引数：なし
    '　戻値：なし
    '---------------------------------------------------------------------------
    Private Sub VerMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles VersionMenu.Click
        Dim frmVer As frmVer

        ' Exceptions from creating or showing frmVer are swallowed and nothing is reported.
        Try

            'バージョン情報画面を表示する
            frmVer = New frmVer
            frmVer.ShowDialog()

            'バージョン情報画面を閉じる
            frmVer = Nothing

        Catch ex As Exception

        End Try

    End Sub

    '---------------------------------------------------------------------------
    '　機能：置換定義表示処理
    '　引数：なし
    '　戻値：なし
    '---------------------------------------------------------------------------
    Private Sub ChangeMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChangeMenu.Click
        ' Created before the Try, so an exception from its constructor is not caught in this
        ' handler.
        Dim frmChange As frmChange
        Dim DiaRet As System.Windows.Forms.DialogResult
        Dim strErr As String

        'フォームインスタンス作成
        frmChange = New frmChange
        ' Must start empty, because after a failed save a message is shown only if strErr is
        ' non-empty.
        strErr = ""

        ' An exception from saving or showing the form is reported, and if saving throws,
        ' frmChange is not shown.
        Try

            '上書き保存有無を確認する
            If g_XMLFileName <> "" Then

                ' Asked only when g_XMLFileName is non-empty. Answering No skips saving, and
                ' frmChange opens either way.
                DiaRet = MessageBox.Show("現在編集中のテーブルを上書き保存しますか？", _
                                            g_AppliTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Information)

                ' With Yes, F_SaveB2XFile gets False when g_B2XFileName is "新規" or names no
                ' existing file, and True otherwise.
                If DiaRet = System.Windows.Forms.DialogResult.Yes Then

                    '上書き保存を実行する
                    If g_B2XFileName = "新規" Or F_ExistFile(g_B2XFileName, True) = False Then

                        'テーブルファイル上書き保存処理
                        If F_SaveB2XFile(False, strErr) = True Then

                            '正常終了の場合は、変換フラグを「0」にする
                            g_ChangeHenkan = 0
                            ' The settings keep both file names only after a successful save. On
                            ' failure they keep their earlier values.
                            My.Settings.Change_xmlFileTextValue = g_XMLFileName
                            My.Settings.Change_TableFileTextValue = g_B2XFileName

                        Else
                            'エラー内容が空欄以外の場合メッセージ表示
                            If strErr <> "" Then
                                ' A failed save does not stop frmChange from opening afterward.
                                MessageBox.Show(strErr, g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)
                            End If

                        End If
                    Else

                        'テーブルファイル上書き保存処理
                        If F_SaveB2XFile(True, strErr) = True Then

                            '正常終了の場合は、変換フラグを「0」にする
                            g_ChangeHenkan = 0
                            My.Settings.Change_xmlFileTextValue = g_XMLFileName
                            My.Settings.Change_TableFileTextValue = g_B2XFileName

                        Else
                            'エラー内容が空欄以外の場合メッセージ表示
                            If strErr <> "" Then
                                MessageBox.Show(strErr, g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)
                            End If

                        End If

                    End If

                End If

            End If

            '置換定義画面を表示する
            frmChange.ShowDialog()

        Catch ex As Exception
            MessageBox.Show("置換定義画面の表示に失敗しました。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            '置換定義画面を閉じる
            frmChange.Dispose()
            frmChange = Nothing

        End Try

    End Sub

    '---------------------------------------------------------------------------
    '　機能：テーブル結合処理
    '　引数：なし
    '　戻値：なし
    '---------------------------------------------------------------------------
    Private Sub TableMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TableJoinMenu.Click
        Dim frmTable As frmTable

        ' Exceptions from creating or showing frmTable are swallowed and nothing is reported.
        Try

            'テーブル結合画面を表示する
            frmTable = New frmTable
            frmTable.ShowDialog()

            'テーブル結合画面を閉じる
            frmTable.Dispose()
            frmTable = Nothing

        Catch ex As Exception

        End Try

    End Sub

    '---------------------------------------------------------------------------
    '　機能：終了処理
    '　引数：なし
    '　戻値：なし
    '---------------------------------------------------------------------------
    Private Sub EndMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles EndMenu.Click

        '終了
        Me.Close()

    End Sub

End Class
