' Declares the main window's controls as fields and ties their creation and cleanup to the form's
' lifetime. The constructor runs InitializeComponent first, so event handlers and later code can
' rely on these controls existing. The fields cover a tab control with three pages, one DataSet
' holding three DataTables (Base, Dan and Ji) with their columns, and three matching
' DataGridViews. They also cover the menus, a toolbar and file dialogs. Dispose releases the
' components container before handing off to the base Form.
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Process-wide lock object; it stays Nothing until some code assigns it a Mutex instance.
    ''' </summary>
    Private objMutex As System.Threading.Mutex

    ''' <summary>
    ''' InitializeComponent must come before any other setup, because every WithEvents field below
    ''' is Nothing until it is assigned.
    ''' </summary>
    Public Sub New()

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。

    End Sub

    'Form はコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' disposing is True only on an explicit Dispose call, which is when managed components may
        ' be released; on the finalizer path it is False and they are skipped. components can be
        ' Nothing when no component needed a container.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' Runs in both cases so the Form base class still frees its own handle and child controls.
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Declaring these WithEvents lets methods attach to their events through Handles clauses.
    ''' </summary>
    Friend WithEvents TabControl As System.Windows.Forms.TabControl
    Friend WithEvents TabBase As System.Windows.Forms.TabPage
    Friend WithEvents TabDan As System.Windows.Forms.TabPage
    Friend WithEvents TabJi As System.Windows.Forms.TabPage
    Friend WithEvents UsedButton As System.Windows.Forms.Button
    Friend WithEvents UnUsedButton As System.Windows.Forms.Button
    Friend WithEvents CNameButton As System.Windows.Forms.Button
    ''' <summary>
    ''' One DataSet holds all three tables, so they can be read or written as a single unit.
    ''' </summary>
    Friend WithEvents XMLDataSet As System.Data.DataSet
    Friend WithEvents BaseDataTable As System.Data.DataTable
    Friend WithEvents TagDataColumn As System.Data.DataColumn
    Friend WithEvents DanJiDataColumn As System.Data.DataColumn
    Friend WithEvents EndTagDataColumn As System.Data.DataColumn
    Friend WithEvents DanDataTable As System.Data.DataTable
    Friend WithEvents DataColumn4 As System.Data.DataColumn
    Friend WithEvents DataColumn5 As System.Data.DataColumn
    Friend WithEvents DataColumn6 As System.Data.DataColumn
    Friend WithEvents DataColumn7 As System.Data.DataColumn
    Friend WithEvents DataColumn8 As System.Data.DataColumn
    Friend WithEvents DataColumn9 As System.Data.DataColumn
    Friend WithEvents JiDataTable As System.Data.DataTable
    Friend WithEvents DataColumn10 As System.Data.DataColumn
    Friend WithEvents DataColumn11 As System.Data.DataColumn
    Friend WithEvents DataColumn12 As System.Data.DataColumn
    Friend WithEvents DataColumn13 As System.Data.DataColumn
    Friend WithEvents DataColumn14 As System.Data.DataColumn
    ''' <summary>
    ''' Used to choose files to load; SaveFileDialog below is its counterpart for choosing a target
    ''' file.
    ''' </summary>
    Friend WithEvents OpenFileDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents ImageList As System.Windows.Forms.ImageList
    Friend WithEvents FileMenu As System.Windows.Forms.MenuStrip
    Friend WithEvents ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NewMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SaveMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveAsMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents EndMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CheckMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ChangeMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TableJoinMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PDFGuideMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents VersionMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Check2Menu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CheckDoMenu As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' These toolbar buttons mirror the New, Open and Save items in FileMenu.
    ''' </summary>
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStrip_NewButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStrip_OpenButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStrip_SaveButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents MakeFilterMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SaveFileDialog As System.Windows.Forms.SaveFileDialog
    ''' <summary>
    ''' One grid per tab page, matching the Base, Dan and Ji tables.
    ''' </summary>
    Friend WithEvents BaseDGV As System.Windows.Forms.DataGridView
    Friend WithEvents DanDGV As System.Windows.Forms.DataGridView
    Friend WithEvents JiDGV As System.Windows.Forms.DataGridView
End Class
