<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.LblCount = New System.Windows.Forms.Label()
        Me.btGetFiles = New DevExpress.XtraEditors.SimpleButton()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.btClose = New DevExpress.XtraEditors.SimpleButton()
        Me.pnGrid = New System.Windows.Forms.Panel()
        Me.pnUpdate = New System.Windows.Forms.Panel()
        Me.PictureEdit1 = New DevExpress.XtraEditors.PictureEdit()
        Me.gcFiles = New DevExpress.XtraGrid.GridControl()
        Me.gvFiles = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.GridColumn6 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RepositoryItemPictureEdit2 = New DevExpress.XtraEditors.Repository.RepositoryItemPictureEdit()
        Me.GridColumn1 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn2 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn3 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn4 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn7 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.StatusImage = New DevExpress.XtraEditors.Repository.RepositoryItemPictureEdit()
        Me.RepositoryItemPictureEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemPictureEdit()
        Me.pbUpdate = New DevExpress.XtraEditors.ProgressBarControl()
        Me.bwCheckFiles = New System.ComponentModel.BackgroundWorker()
        Me.bwUpdate = New System.ComponentModel.BackgroundWorker()
        Me.BarManager1 = New DevExpress.XtraBars.BarManager(Me.components)
        Me.Bar1 = New DevExpress.XtraBars.Bar()
        Me.Bar2 = New DevExpress.XtraBars.Bar()
        Me.mnuFile = New DevExpress.XtraBars.BarSubItem()
        Me.mnuFileExit = New DevExpress.XtraBars.BarButtonItem()
        Me.mnuUpdate = New DevExpress.XtraBars.BarSubItem()
        Me.mnuUpdateAll = New DevExpress.XtraBars.BarButtonItem()
        Me.mnuUpdateIncremental = New DevExpress.XtraBars.BarButtonItem()
        Me.mnuTools = New DevExpress.XtraBars.BarSubItem()
        Me.mnuOptions = New DevExpress.XtraBars.BarSubItem()
        Me.mnuToolsOptionsChangeserver = New DevExpress.XtraBars.BarButtonItem()
        Me.mnuToolsOptionsViewserver = New DevExpress.XtraBars.BarButtonItem()
        Me.mnuToolsOptionsViewmacolaproduct = New DevExpress.XtraBars.BarButtonItem()
        Me.mnuSetDebugFlags = New DevExpress.XtraBars.BarButtonItem()
        Me.mnuSyncSilentSettings = New DevExpress.XtraBars.BarButtonItem()
        Me.mnuHelp = New DevExpress.XtraBars.BarSubItem()
        Me.mnuHelpAbout = New DevExpress.XtraBars.BarButtonItem()
        Me.Bar3 = New DevExpress.XtraBars.Bar()
        Me.barDockControlTop = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlBottom = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlLeft = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlRight = New DevExpress.XtraBars.BarDockControl()
        Me.BarButtonItem1 = New DevExpress.XtraBars.BarButtonItem()
        Me.BarLinkContainerItem1 = New DevExpress.XtraBars.BarLinkContainerItem()
        Me.DefaultLookAndFeel1 = New DevExpress.LookAndFeel.DefaultLookAndFeel(Me.components)
        Me.Panel3.SuspendLayout()
        Me.pnGrid.SuspendLayout()
        Me.pnUpdate.SuspendLayout()
        CType(Me.PictureEdit1.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gcFiles, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvFiles, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemPictureEdit2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StatusImage, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemPictureEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbUpdate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BarManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.LblCount)
        Me.Panel3.Controls.Add(Me.btGetFiles)
        Me.Panel3.Controls.Add(Me.Panel4)
        Me.Panel3.Controls.Add(Me.btClose)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel3.Location = New System.Drawing.Point(0, 337)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Padding = New System.Windows.Forms.Padding(10)
        Me.Panel3.Size = New System.Drawing.Size(722, 46)
        Me.Panel3.TabIndex = 5
        '
        'LblCount
        '
        Me.LblCount.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblCount.Location = New System.Drawing.Point(6, 12)
        Me.LblCount.Name = "LblCount"
        Me.LblCount.Size = New System.Drawing.Size(330, 24)
        Me.LblCount.TabIndex = 31
        '
        'btGetFiles
        '
        Me.btGetFiles.Dock = System.Windows.Forms.DockStyle.Right
        Me.btGetFiles.Enabled = False
        Me.btGetFiles.Location = New System.Drawing.Point(524, 10)
        Me.btGetFiles.Name = "btGetFiles"
        Me.btGetFiles.Size = New System.Drawing.Size(90, 26)
        Me.btGetFiles.TabIndex = 3
        Me.btGetFiles.Text = "Update"
        '
        'Panel4
        '
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel4.Location = New System.Drawing.Point(614, 10)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(8, 26)
        Me.Panel4.TabIndex = 2
        '
        'btClose
        '
        Me.btClose.Dock = System.Windows.Forms.DockStyle.Right
        Me.btClose.Enabled = False
        Me.btClose.Location = New System.Drawing.Point(622, 10)
        Me.btClose.Name = "btClose"
        Me.btClose.Size = New System.Drawing.Size(90, 26)
        Me.btClose.TabIndex = 0
        Me.btClose.Text = "Cancel"
        '
        'pnGrid
        '
        Me.pnGrid.Controls.Add(Me.pnUpdate)
        Me.pnGrid.Controls.Add(Me.gcFiles)
        Me.pnGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnGrid.Location = New System.Drawing.Point(0, 49)
        Me.pnGrid.Name = "pnGrid"
        Me.pnGrid.Padding = New System.Windows.Forms.Padding(10)
        Me.pnGrid.Size = New System.Drawing.Size(722, 288)
        Me.pnGrid.TabIndex = 6
        '
        'pnUpdate
        '
        Me.pnUpdate.BackColor = System.Drawing.Color.White
        Me.pnUpdate.Controls.Add(Me.PictureEdit1)
        Me.pnUpdate.Location = New System.Drawing.Point(117, 139)
        Me.pnUpdate.Name = "pnUpdate"
        Me.pnUpdate.Size = New System.Drawing.Size(473, 117)
        Me.pnUpdate.TabIndex = 18
        Me.pnUpdate.Visible = False
        '
        'PictureEdit1
        '
        Me.PictureEdit1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PictureEdit1.EditValue = My.Resources.Resources.BigCircleBall
        Me.PictureEdit1.Location = New System.Drawing.Point(0, 0)
        Me.PictureEdit1.Name = "PictureEdit1"
        Me.PictureEdit1.Properties.AllowFocused = False
        Me.PictureEdit1.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PictureEdit1.Properties.ReadOnly = True
        Me.PictureEdit1.Size = New System.Drawing.Size(473, 117)
        Me.PictureEdit1.TabIndex = 18
        '
        'gcFiles
        '
        Me.gcFiles.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gcFiles.Location = New System.Drawing.Point(10, 10)
        Me.gcFiles.MainView = Me.gvFiles
        Me.gcFiles.Name = "gcFiles"
        Me.gcFiles.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.RepositoryItemPictureEdit2})
        Me.gcFiles.Size = New System.Drawing.Size(702, 268)
        Me.gcFiles.TabIndex = 19
        Me.gcFiles.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvFiles})
        '
        'gvFiles
        '
        Me.gvFiles.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.GridColumn6, Me.GridColumn1, Me.GridColumn2, Me.GridColumn3, Me.GridColumn4, Me.GridColumn7})
        Me.gvFiles.GridControl = Me.gcFiles
        Me.gvFiles.Images = Me.ImageList1
        Me.gvFiles.Name = "gvFiles"
        Me.gvFiles.OptionsView.AnimationType = DevExpress.XtraGrid.Views.Base.GridAnimationType.AnimateAllContent
        Me.gvFiles.OptionsView.ShowGroupPanel = False
        Me.gvFiles.OptionsView.ShowIndicator = False
        '
        'GridColumn6
        '
        Me.GridColumn6.ColumnEdit = Me.RepositoryItemPictureEdit2
        Me.GridColumn6.FieldName = "icon"
        Me.GridColumn6.MaxWidth = 30
        Me.GridColumn6.MinWidth = 30
        Me.GridColumn6.Name = "GridColumn6"
        Me.GridColumn6.OptionsColumn.AllowEdit = False
        Me.GridColumn6.OptionsColumn.AllowMove = False
        Me.GridColumn6.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridColumn6.OptionsColumn.ShowCaption = False
        Me.GridColumn6.Visible = True
        Me.GridColumn6.VisibleIndex = 0
        Me.GridColumn6.Width = 30
        '
        'RepositoryItemPictureEdit2
        '
        Me.RepositoryItemPictureEdit2.AllowFocused = False
        Me.RepositoryItemPictureEdit2.Name = "RepositoryItemPictureEdit2"
        Me.RepositoryItemPictureEdit2.PictureStoreMode = DevExpress.XtraEditors.Controls.PictureStoreMode.Image
        '
        'GridColumn1
        '
        Me.GridColumn1.Caption = "Item"
        Me.GridColumn1.FieldName = "itemcode"
        Me.GridColumn1.Name = "GridColumn1"
        Me.GridColumn1.OptionsColumn.AllowEdit = False
        Me.GridColumn1.OptionsColumn.AllowFocus = False
        Me.GridColumn1.OptionsColumn.AllowMove = False
        Me.GridColumn1.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridColumn1.Visible = True
        Me.GridColumn1.VisibleIndex = 1
        Me.GridColumn1.Width = 113
        '
        'GridColumn2
        '
        Me.GridColumn2.Caption = "Size"
        Me.GridColumn2.FieldName = "size"
        Me.GridColumn2.Name = "GridColumn2"
        Me.GridColumn2.OptionsColumn.AllowEdit = False
        Me.GridColumn2.OptionsColumn.AllowFocus = False
        Me.GridColumn2.OptionsColumn.AllowMove = False
        Me.GridColumn2.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridColumn2.Visible = True
        Me.GridColumn2.VisibleIndex = 2
        Me.GridColumn2.Width = 81
        '
        'GridColumn3
        '
        Me.GridColumn3.Caption = "Directory"
        Me.GridColumn3.FieldName = "targetdir"
        Me.GridColumn3.Name = "GridColumn3"
        Me.GridColumn3.OptionsColumn.AllowEdit = False
        Me.GridColumn3.OptionsColumn.AllowFocus = False
        Me.GridColumn3.OptionsColumn.AllowMove = False
        Me.GridColumn3.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridColumn3.Visible = True
        Me.GridColumn3.VisibleIndex = 3
        Me.GridColumn3.Width = 78
        '
        'GridColumn4
        '
        Me.GridColumn4.Caption = "Date"
        Me.GridColumn4.FieldName = "fileversion"
        Me.GridColumn4.Name = "GridColumn4"
        Me.GridColumn4.OptionsColumn.AllowEdit = False
        Me.GridColumn4.OptionsColumn.AllowFocus = False
        Me.GridColumn4.OptionsColumn.AllowMove = False
        Me.GridColumn4.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridColumn4.Visible = True
        Me.GridColumn4.VisibleIndex = 4
        Me.GridColumn4.Width = 97
        '
        'GridColumn7
        '
        Me.GridColumn7.Caption = "GridColumn7"
        Me.GridColumn7.FieldName = "vers"
        Me.GridColumn7.Name = "GridColumn7"
        Me.GridColumn7.OptionsColumn.AllowMove = False
        Me.GridColumn7.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "Symbol Check.png")
        Me.ImageList1.Images.SetKeyName(1, "Symbol Error.png")
        Me.ImageList1.Images.SetKeyName(2, "Navigation Media Pause.png")
        Me.ImageList1.Images.SetKeyName(3, "Updating.gif")
        Me.ImageList1.Images.SetKeyName(4, "History.png")
        Me.ImageList1.Images.SetKeyName(5, "Download.png")
        '
        'StatusImage
        '
        Me.StatusImage.AllowFocused = False
        Me.StatusImage.Name = "StatusImage"
        Me.StatusImage.PictureStoreMode = DevExpress.XtraEditors.Controls.PictureStoreMode.Image
        '
        'RepositoryItemPictureEdit1
        '
        Me.RepositoryItemPictureEdit1.AllowFocused = False
        Me.RepositoryItemPictureEdit1.Name = "RepositoryItemPictureEdit1"
        Me.RepositoryItemPictureEdit1.PictureStoreMode = DevExpress.XtraEditors.Controls.PictureStoreMode.Image
        '
        'pbUpdate
        '
        Me.pbUpdate.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pbUpdate.Location = New System.Drawing.Point(0, 383)
        Me.pbUpdate.Name = "pbUpdate"
        Me.pbUpdate.Properties.ProgressViewStyle = DevExpress.XtraEditors.Controls.ProgressViewStyle.Solid
        Me.pbUpdate.Size = New System.Drawing.Size(722, 17)
        Me.pbUpdate.TabIndex = 7
        Me.pbUpdate.Visible = False
        '
        'bwCheckFiles
        '
        Me.bwCheckFiles.WorkerReportsProgress = True
        Me.bwCheckFiles.WorkerSupportsCancellation = True
        '
        'bwUpdate
        '
        Me.bwUpdate.WorkerReportsProgress = True
        Me.bwUpdate.WorkerSupportsCancellation = True
        '
        'BarManager1
        '
        Me.BarManager1.AllowCustomization = False
        Me.BarManager1.AllowMoveBarOnToolbar = False
        Me.BarManager1.AllowQuickCustomization = False
        Me.BarManager1.AllowShowToolbarsPopup = False
        Me.BarManager1.Bars.AddRange(New DevExpress.XtraBars.Bar() {Me.Bar1, Me.Bar2, Me.Bar3})
        Me.BarManager1.DockControls.Add(Me.barDockControlTop)
        Me.BarManager1.DockControls.Add(Me.barDockControlBottom)
        Me.BarManager1.DockControls.Add(Me.barDockControlLeft)
        Me.BarManager1.DockControls.Add(Me.barDockControlRight)
        Me.BarManager1.Form = Me
        Me.BarManager1.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.mnuHelp, Me.mnuHelpAbout, Me.mnuUpdate, Me.mnuUpdateAll, Me.mnuUpdateIncremental, Me.BarButtonItem1, Me.mnuTools, Me.mnuOptions, Me.mnuToolsOptionsChangeserver, Me.mnuToolsOptionsViewserver, Me.mnuToolsOptionsViewmacolaproduct, Me.mnuFile, Me.mnuFileExit, Me.BarLinkContainerItem1, Me.mnuSetDebugFlags, Me.mnuSyncSilentSettings})
        Me.BarManager1.MainMenu = Me.Bar2
        Me.BarManager1.MaxItemId = 17
        Me.BarManager1.StatusBar = Me.Bar3
        '
        'Bar1
        '
        Me.Bar1.BarName = "Tools"
        Me.Bar1.DockCol = 0
        Me.Bar1.DockRow = 1
        Me.Bar1.DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        Me.Bar1.Text = "Tools"
        Me.Bar1.Visible = False
        '
        'Bar2
        '
        Me.Bar2.BarName = "Main menu"
        Me.Bar2.CanDockStyle = DevExpress.XtraBars.BarCanDockStyle.Top
        Me.Bar2.DockCol = 0
        Me.Bar2.DockRow = 0
        Me.Bar2.DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        Me.Bar2.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.mnuFile), New DevExpress.XtraBars.LinkPersistInfo(Me.mnuUpdate), New DevExpress.XtraBars.LinkPersistInfo(Me.mnuTools), New DevExpress.XtraBars.LinkPersistInfo(Me.mnuHelp)})
        Me.Bar2.OptionsBar.AllowQuickCustomization = False
        Me.Bar2.OptionsBar.DisableCustomization = True
        Me.Bar2.OptionsBar.MultiLine = True
        Me.Bar2.OptionsBar.UseWholeRow = True
        Me.Bar2.Text = "Main menu"
        '
        'mnuFile
        '
        Me.mnuFile.Caption = "File"
        Me.mnuFile.Id = 12
        Me.mnuFile.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.mnuFileExit)})
        Me.mnuFile.Name = "mnuFile"
        '
        'mnuFileExit
        '
        Me.mnuFileExit.Caption = "Exit"
        Me.mnuFileExit.Id = 13
        Me.mnuFileExit.Name = "mnuFileExit"
        '
        'mnuUpdate
        '
        Me.mnuUpdate.Caption = "Update"
        Me.mnuUpdate.Id = 3
        Me.mnuUpdate.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.mnuUpdateAll), New DevExpress.XtraBars.LinkPersistInfo(Me.mnuUpdateIncremental)})
        Me.mnuUpdate.Name = "mnuUpdate"
        '
        'mnuUpdateAll
        '
        Me.mnuUpdateAll.Caption = "All"
        Me.mnuUpdateAll.Id = 4
        Me.mnuUpdateAll.Name = "mnuUpdateAll"
        '
        'mnuUpdateIncremental
        '
        Me.mnuUpdateIncremental.Caption = "Incremental"
        Me.mnuUpdateIncremental.Id = 5
        Me.mnuUpdateIncremental.Name = "mnuUpdateIncremental"
        Me.mnuUpdateIncremental.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        '
        'mnuTools
        '
        Me.mnuTools.Caption = "Tools"
        Me.mnuTools.Id = 7
        Me.mnuTools.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.mnuOptions)})
        Me.mnuTools.Name = "mnuTools"
        '
        'mnuOptions
        '
        Me.mnuOptions.Caption = "Options"
        Me.mnuOptions.Id = 8
        Me.mnuOptions.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.mnuToolsOptionsChangeserver), New DevExpress.XtraBars.LinkPersistInfo(Me.mnuToolsOptionsViewserver), New DevExpress.XtraBars.LinkPersistInfo(Me.mnuToolsOptionsViewmacolaproduct), New DevExpress.XtraBars.LinkPersistInfo(Me.mnuSetDebugFlags, True), New DevExpress.XtraBars.LinkPersistInfo(Me.mnuSyncSilentSettings)})
        Me.mnuOptions.Name = "mnuOptions"
        '
        'mnuToolsOptionsChangeserver
        '
        Me.mnuToolsOptionsChangeserver.Caption = "Change server"
        Me.mnuToolsOptionsChangeserver.Id = 9
        Me.mnuToolsOptionsChangeserver.Name = "mnuToolsOptionsChangeserver"
        Me.mnuToolsOptionsChangeserver.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        '
        'mnuToolsOptionsViewserver
        '
        Me.mnuToolsOptionsViewserver.Caption = "View server"
        Me.mnuToolsOptionsViewserver.Id = 10
        Me.mnuToolsOptionsViewserver.Name = "mnuToolsOptionsViewserver"
        '
        'mnuToolsOptionsViewmacolaproduct
        '
        Me.mnuToolsOptionsViewmacolaproduct.Caption = "View macola product"
        Me.mnuToolsOptionsViewmacolaproduct.Id = 11
        Me.mnuToolsOptionsViewmacolaproduct.Name = "mnuToolsOptionsViewmacolaproduct"
        '
        'mnuSetDebugFlags
        '
        Me.mnuSetDebugFlags.Caption = "Set Debug flags"
        Me.mnuSetDebugFlags.Id = 15
        Me.mnuSetDebugFlags.Name = "mnuSetDebugFlags"
        Me.mnuSetDebugFlags.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        '
        'mnuSyncSilentSettings
        '
        Me.mnuSyncSilentSettings.Caption = "Sync silent settings"
        Me.mnuSyncSilentSettings.Id = 16
        Me.mnuSyncSilentSettings.Name = "mnuSyncSilentSettings"
        Me.mnuSyncSilentSettings.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        '
        'mnuHelp
        '
        Me.mnuHelp.Caption = "Help"
        Me.mnuHelp.Id = 0
        Me.mnuHelp.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.mnuHelpAbout)})
        Me.mnuHelp.Name = "mnuHelp"
        '
        'mnuHelpAbout
        '
        Me.mnuHelpAbout.Caption = "About"
        Me.mnuHelpAbout.Id = 2
        Me.mnuHelpAbout.Name = "mnuHelpAbout"
        '
        'Bar3
        '
        Me.Bar3.BarName = "Status bar"
        Me.Bar3.CanDockStyle = DevExpress.XtraBars.BarCanDockStyle.Bottom
        Me.Bar3.DockCol = 0
        Me.Bar3.DockRow = 0
        Me.Bar3.DockStyle = DevExpress.XtraBars.BarDockStyle.Bottom
        Me.Bar3.OptionsBar.AllowQuickCustomization = False
        Me.Bar3.OptionsBar.DrawDragBorder = False
        Me.Bar3.OptionsBar.UseWholeRow = True
        Me.Bar3.Text = "Status bar"
        Me.Bar3.Visible = False
        '
        'barDockControlTop
        '
        Me.barDockControlTop.CausesValidation = False
        Me.barDockControlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.barDockControlTop.Location = New System.Drawing.Point(0, 0)
        Me.barDockControlTop.Size = New System.Drawing.Size(722, 49)
        '
        'barDockControlBottom
        '
        Me.barDockControlBottom.CausesValidation = False
        Me.barDockControlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.barDockControlBottom.Location = New System.Drawing.Point(0, 400)
        Me.barDockControlBottom.Size = New System.Drawing.Size(722, 21)
        '
        'barDockControlLeft
        '
        Me.barDockControlLeft.CausesValidation = False
        Me.barDockControlLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.barDockControlLeft.Location = New System.Drawing.Point(0, 49)
        Me.barDockControlLeft.Size = New System.Drawing.Size(0, 351)
        '
        'barDockControlRight
        '
        Me.barDockControlRight.CausesValidation = False
        Me.barDockControlRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.barDockControlRight.Location = New System.Drawing.Point(722, 49)
        Me.barDockControlRight.Size = New System.Drawing.Size(0, 351)
        '
        'BarButtonItem1
        '
        Me.BarButtonItem1.Caption = "Options"
        Me.BarButtonItem1.Id = 6
        Me.BarButtonItem1.Name = "BarButtonItem1"
        '
        'BarLinkContainerItem1
        '
        Me.BarLinkContainerItem1.Caption = "test"
        Me.BarLinkContainerItem1.Id = 14
        Me.BarLinkContainerItem1.Name = "BarLinkContainerItem1"
        '
        'DefaultLookAndFeel1
        '
        Me.DefaultLookAndFeel1.LookAndFeel.SkinName = "Office 2010 Blue"
        '
        'frmMain
        '
        Me.AcceptButton = Me.btGetFiles
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(722, 421)
        Me.Controls.Add(Me.pnGrid)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.pbUpdate)
        Me.Controls.Add(Me.barDockControlLeft)
        Me.Controls.Add(Me.barDockControlRight)
        Me.Controls.Add(Me.barDockControlBottom)
        Me.Controls.Add(Me.barDockControlTop)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "FenbeNex Client Updater"
        Me.Panel3.ResumeLayout(False)
        Me.pnGrid.ResumeLayout(False)
        Me.pnUpdate.ResumeLayout(False)
        CType(Me.PictureEdit1.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gcFiles, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvFiles, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemPictureEdit2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StatusImage, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemPictureEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbUpdate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BarManager1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents btGetFiles As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents btClose As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents pnGrid As System.Windows.Forms.Panel
    Friend WithEvents pnUpdate As System.Windows.Forms.Panel
    Friend WithEvents PictureEdit1 As DevExpress.XtraEditors.PictureEdit
    Friend WithEvents StatusImage As DevExpress.XtraEditors.Repository.RepositoryItemPictureEdit
    Friend WithEvents RepositoryItemPictureEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemPictureEdit
    Friend WithEvents gcFiles As DevExpress.XtraGrid.GridControl
    Friend WithEvents gvFiles As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents GridColumn6 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RepositoryItemPictureEdit2 As DevExpress.XtraEditors.Repository.RepositoryItemPictureEdit
    Friend WithEvents GridColumn1 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn2 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn3 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn4 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn7 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents pbUpdate As DevExpress.XtraEditors.ProgressBarControl
    Friend WithEvents LblCount As System.Windows.Forms.Label
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents bwCheckFiles As System.ComponentModel.BackgroundWorker
    Friend WithEvents bwUpdate As System.ComponentModel.BackgroundWorker
    Friend WithEvents BarManager1 As DevExpress.XtraBars.BarManager
    Friend WithEvents Bar1 As DevExpress.XtraBars.Bar
    Friend WithEvents Bar2 As DevExpress.XtraBars.Bar
    Friend WithEvents Bar3 As DevExpress.XtraBars.Bar
    Friend WithEvents barDockControlTop As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlBottom As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlLeft As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlRight As DevExpress.XtraBars.BarDockControl
    Friend WithEvents mnuHelp As DevExpress.XtraBars.BarSubItem
    Friend WithEvents mnuHelpAbout As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents mnuUpdate As DevExpress.XtraBars.BarSubItem
    Friend WithEvents mnuUpdateAll As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents mnuUpdateIncremental As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItem1 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents mnuTools As DevExpress.XtraBars.BarSubItem
    Friend WithEvents mnuOptions As DevExpress.XtraBars.BarSubItem
    Friend WithEvents mnuToolsOptionsChangeserver As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents mnuToolsOptionsViewserver As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents mnuToolsOptionsViewmacolaproduct As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents mnuFile As DevExpress.XtraBars.BarSubItem
    Friend WithEvents mnuFileExit As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarLinkContainerItem1 As DevExpress.XtraBars.BarLinkContainerItem
    Friend WithEvents mnuSetDebugFlags As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents DefaultLookAndFeel1 As DevExpress.LookAndFeel.DefaultLookAndFeel
    Friend WithEvents mnuSyncSilentSettings As DevExpress.XtraBars.BarButtonItem

End Class
