Imports dramevel.bi.et.common.BExObjects
Imports dramevel.bi.et.common
Imports dramevel.bi.et.common.BExControls
Imports dramevel.bi.et.common.BExMsg

Partial Friend Class OSDialogForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(disposing As Boolean)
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
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents btnUp As Syncfusion.Windows.Forms.Tools.XPMenus.BarItem
    Friend WithEvents btnDelete As Syncfusion.Windows.Forms.Tools.XPMenus.BarItem
    Friend WithEvents btnNewFolder As Syncfusion.Windows.Forms.Tools.XPMenus.BarItem
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents tlbCommands As BExControls.BExXPToolbar
    Friend WithEvents lblLookIn As System.Windows.Forms.Label
    Friend WithEvents mViewSelector As Syncfusion.Windows.Forms.Tools.GroupView
    Friend WithEvents mDialogCtrl As OSDialogCtrl
    Friend WithEvents mPathDropDown As Syncfusion.Windows.Forms.Tools.ComboDropDown
    Friend WithEvents mPathTreeView As System.Windows.Forms.TreeView
    Friend WithEvents btnViews As Syncfusion.Windows.Forms.Tools.XPMenus.ParentBarItem
    Friend WithEvents btnViewList As Syncfusion.Windows.Forms.Tools.XPMenus.BarItem
    Friend WithEvents btnViewDetails As Syncfusion.Windows.Forms.Tools.XPMenus.BarItem
    Friend WithEvents btnViewProperties As Syncfusion.Windows.Forms.Tools.XPMenus.BarItem
    Friend WithEvents btnDisplay As Syncfusion.Windows.Forms.Tools.XPMenus.ParentBarItem
    Friend WithEvents btnDisplayText As Syncfusion.Windows.Forms.Tools.XPMenus.BarItem
    Friend WithEvents btnDisplayKey As Syncfusion.Windows.Forms.Tools.XPMenus.BarItem
    Friend WithEvents btnDisplayTextKey As Syncfusion.Windows.Forms.Tools.XPMenus.BarItem
    Friend WithEvents btnDisplayKeyText As Syncfusion.Windows.Forms.Tools.XPMenus.BarItem
    Friend WithEvents mContextMenu As System.Windows.Forms.ContextMenu
    Friend WithEvents mErrorProvider As System.Windows.Forms.ErrorProvider
    Friend WithEvents cmNewFolder As System.Windows.Forms.MenuItem
    Friend WithEvents cmDisplay As System.Windows.Forms.MenuItem
    Friend WithEvents cmAddToFavos As System.Windows.Forms.MenuItem
    Friend WithEvents cmSep1 As System.Windows.Forms.MenuItem
    Friend WithEvents cmRenameFolder As System.Windows.Forms.MenuItem
    Friend WithEvents cmSep2 As System.Windows.Forms.MenuItem
    Friend WithEvents cmFolderUp As System.Windows.Forms.MenuItem
    Friend WithEvents cmGoto As System.Windows.Forms.MenuItem
    Friend WithEvents cmDisplayTextOnly As System.Windows.Forms.MenuItem
    Friend WithEvents cmDisplayKeyOnly As System.Windows.Forms.MenuItem
    Friend WithEvents cmDisplayTextKey As System.Windows.Forms.MenuItem
    Friend WithEvents cmDisplayKeyText As System.Windows.Forms.MenuItem
    Friend WithEvents pnlFieldsSave As System.Windows.Forms.Panel
    Friend WithEvents edtTechName As BExControls.BExBCTextBox
    Friend WithEvents lblTechName As System.Windows.Forms.Label
    Friend WithEvents edtDescription As System.Windows.Forms.TextBox
    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents pnlBottom As System.Windows.Forms.Panel
    Friend WithEvents pnlFieldsOpen As System.Windows.Forms.Panel
    Friend WithEvents lblType As System.Windows.Forms.Label
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents cbxType As System.Windows.Forms.ComboBox
    Friend WithEvents btnAddToFavos As Syncfusion.Windows.Forms.Tools.XPMenus.BarItem
    Friend WithEvents edtName As System.Windows.Forms.TextBox
    Friend WithEvents edtType As System.Windows.Forms.TextBox
    Friend WithEvents mInitTimer As System.Windows.Forms.Timer
    Friend WithEvents mPropGetTimer As System.Windows.Forms.Timer
    Friend WithEvents btnToggleShowProps As Syncfusion.Windows.Forms.Tools.XPMenus.BarItem
    Friend WithEvents cmShowProps As System.Windows.Forms.MenuItem
    Friend WithEvents btnRefresh As Syncfusion.Windows.Forms.Tools.XPMenus.BarItem
    Friend WithEvents cmRefresh As System.Windows.Forms.MenuItem
    Friend WithEvents cmDelete As System.Windows.Forms.MenuItem
    Friend WithEvents cmSortBy As System.Windows.Forms.MenuItem
    Friend WithEvents cmSortByName As System.Windows.Forms.MenuItem
    Friend WithEvents cmSortByAttrib As System.Windows.Forms.MenuItem
    Friend WithEvents cmSortByLastChg As System.Windows.Forms.MenuItem
    Friend WithEvents cmSortByNameAsc As System.Windows.Forms.MenuItem
    Friend WithEvents cmSortByNameDesc As System.Windows.Forms.MenuItem
    Friend WithEvents cmSortByAttribAsc As System.Windows.Forms.MenuItem
    Friend WithEvents cmSortByAttribDesc As System.Windows.Forms.MenuItem
    Friend WithEvents cmSortByLastChgAsc As System.Windows.Forms.MenuItem
    Friend WithEvents cmSortByLastChgDesc As System.Windows.Forms.MenuItem
    Friend WithEvents cmClearHistory As System.Windows.Forms.MenuItem
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(OSDialogForm))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.mPathTreeView = New System.Windows.Forms.TreeView()
        Me.mPathDropDown = New Syncfusion.Windows.Forms.Tools.ComboDropDown()
        Me.tlbCommands = New BExControls.BExXPToolbar()
        Me.btnUp = New Syncfusion.Windows.Forms.Tools.XPMenus.BarItem()
        Me.btnDelete = New Syncfusion.Windows.Forms.Tools.XPMenus.BarItem()
        Me.btnNewFolder = New Syncfusion.Windows.Forms.Tools.XPMenus.BarItem()
        Me.btnAddToFavos = New Syncfusion.Windows.Forms.Tools.XPMenus.BarItem()
        Me.btnRefresh = New Syncfusion.Windows.Forms.Tools.XPMenus.BarItem()
        Me.btnViews = New Syncfusion.Windows.Forms.Tools.XPMenus.ParentBarItem()
        Me.btnViewList = New Syncfusion.Windows.Forms.Tools.XPMenus.BarItem()
        Me.btnViewDetails = New Syncfusion.Windows.Forms.Tools.XPMenus.BarItem()
        Me.btnViewProperties = New Syncfusion.Windows.Forms.Tools.XPMenus.BarItem()
        Me.btnToggleShowProps = New Syncfusion.Windows.Forms.Tools.XPMenus.BarItem()
        Me.btnDisplay = New Syncfusion.Windows.Forms.Tools.XPMenus.ParentBarItem()
        Me.btnDisplayText = New Syncfusion.Windows.Forms.Tools.XPMenus.BarItem()
        Me.btnDisplayKeyText = New Syncfusion.Windows.Forms.Tools.XPMenus.BarItem()
        Me.btnDisplayTextKey = New Syncfusion.Windows.Forms.Tools.XPMenus.BarItem()
        Me.btnDisplayKey = New Syncfusion.Windows.Forms.Tools.XPMenus.BarItem()
        Me.lblLookIn = New System.Windows.Forms.Label()
        Me.mViewSelector = New Syncfusion.Windows.Forms.Tools.GroupView()
        Me.pnlBottom = New System.Windows.Forms.Panel()
        Me.pnlFieldsOpen = New System.Windows.Forms.Panel()
        Me.lblType = New System.Windows.Forms.Label()
        Me.edtType = New System.Windows.Forms.TextBox()
        Me.cbxType = New System.Windows.Forms.ComboBox()
        Me.lblName = New System.Windows.Forms.Label()
        Me.edtName = New System.Windows.Forms.TextBox()
        Me.pnlFieldsSave = New System.Windows.Forms.Panel()
        Me.lblDescription = New System.Windows.Forms.Label()
        Me.edtDescription = New System.Windows.Forms.TextBox()
        Me.lblTechName = New System.Windows.Forms.Label()
        Me.edtTechName = New BExControls.BExBCTextBox()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.mDialogCtrl = New dramevel.bi.et.BExOpenSaveServices.OSDialogCtrl()
        Me.mContextMenu = New System.Windows.Forms.ContextMenu()
        Me.cmGoto = New System.Windows.Forms.MenuItem()
        Me.cmFolderUp = New System.Windows.Forms.MenuItem()
        Me.cmSep1 = New System.Windows.Forms.MenuItem()
        Me.cmDelete = New System.Windows.Forms.MenuItem()
        Me.cmNewFolder = New System.Windows.Forms.MenuItem()
        Me.cmAddToFavos = New System.Windows.Forms.MenuItem()
        Me.cmRenameFolder = New System.Windows.Forms.MenuItem()
        Me.cmSep2 = New System.Windows.Forms.MenuItem()
        Me.cmRefresh = New System.Windows.Forms.MenuItem()
        Me.cmShowProps = New System.Windows.Forms.MenuItem()
        Me.cmDisplay = New System.Windows.Forms.MenuItem()
        Me.cmDisplayTextOnly = New System.Windows.Forms.MenuItem()
        Me.cmDisplayKeyOnly = New System.Windows.Forms.MenuItem()
        Me.cmDisplayTextKey = New System.Windows.Forms.MenuItem()
        Me.cmDisplayKeyText = New System.Windows.Forms.MenuItem()
        Me.cmSortBy = New System.Windows.Forms.MenuItem()
        Me.cmSortByName = New System.Windows.Forms.MenuItem()
        Me.cmSortByNameAsc = New System.Windows.Forms.MenuItem()
        Me.cmSortByNameDesc = New System.Windows.Forms.MenuItem()
        Me.cmSortByAttrib = New System.Windows.Forms.MenuItem()
        Me.cmSortByAttribAsc = New System.Windows.Forms.MenuItem()
        Me.cmSortByAttribDesc = New System.Windows.Forms.MenuItem()
        Me.cmSortByLastChg = New System.Windows.Forms.MenuItem()
        Me.cmSortByLastChgAsc = New System.Windows.Forms.MenuItem()
        Me.cmSortByLastChgDesc = New System.Windows.Forms.MenuItem()
        Me.cmClearHistory = New System.Windows.Forms.MenuItem()
        Me.mErrorProvider = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.mInitTimer = New System.Windows.Forms.Timer(Me.components)
        Me.mPropGetTimer = New System.Windows.Forms.Timer(Me.components)
        Me.Panel1.SuspendLayout()
        CType(Me.mPathDropDown, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlBottom.SuspendLayout()
        Me.pnlFieldsOpen.SuspendLayout()
        Me.pnlFieldsSave.SuspendLayout()
        CType(Me.mErrorProvider, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
          Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.BackColor = System.Drawing.SystemColors.Control
        Me.Panel1.Controls.Add(Me.mPathTreeView)
        Me.Panel1.Controls.Add(Me.mPathDropDown)
        Me.Panel1.Controls.Add(Me.tlbCommands)
        Me.Panel1.Controls.Add(Me.lblLookIn)
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(702, 37)
        Me.Panel1.TabIndex = 0
        '
        'mPathTreeView
        '
        Me.mPathTreeView.FullRowSelect = True
        Me.mPathTreeView.HideSelection = False
        Me.mPathTreeView.Indent = 19
        Me.mPathTreeView.Location = New System.Drawing.Point(154, 28)
        Me.mPathTreeView.Name = "mPathTreeView"
        Me.mPathTreeView.ShowLines = False
        Me.mPathTreeView.ShowPlusMinus = False
        Me.mPathTreeView.ShowRootLines = False
        Me.mPathTreeView.Size = New System.Drawing.Size(240, 173)
        Me.mPathTreeView.TabIndex = 4
        '
        'mPathDropDown
        '
        Me.mPathDropDown.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right),  _
        System.Windows.Forms.AnchorStyles)
        Me.mPathDropDown.BeforeTouchSize = New System.Drawing.Size(308, 24)
        Me.mPathDropDown.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.mPathDropDown.Location = New System.Drawing.Point(145, 7)
        Me.mPathDropDown.Name = "mPathDropDown"
        Me.mPathDropDown.PopupControl = Me.mPathTreeView
        Me.mPathDropDown.Size = New System.Drawing.Size(308, 24)
        Me.mPathDropDown.TabIndex = 1
        '
        'tlbCommands
        '
        Me.tlbCommands.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.tlbCommands.Bar.BarName = ""
        Me.tlbCommands.Bar.Items.AddRange(New Syncfusion.Windows.Forms.Tools.XPMenus.BarItem() {Me.btnUp, Me.btnDelete, Me.btnNewFolder, Me.btnAddToFavos, Me.btnRefresh, Me.btnViews, Me.btnToggleShowProps, Me.btnDisplay})
        Me.tlbCommands.Bar.Manager = Nothing
        Me.tlbCommands.Bar.SeparatorIndices.AddRange(New Integer() {1, 4})
        Me.tlbCommands.Location = New System.Drawing.Point(462, 5)
        Me.tlbCommands.MetroColor = System.Drawing.Color.FromArgb(CType(CType(22, Byte), Integer), CType(CType(165, Byte), Integer), CType(CType(220, Byte), Integer))
        Me.tlbCommands.Name = "tlbCommands"
        Me.tlbCommands.SeparatorIndices.AddRange(New Integer() {1, 4})
        Me.tlbCommands.Size = New System.Drawing.Size(231, 31)
        Me.tlbCommands.TabIndex = 2
        Me.tlbCommands.TabStop = True
        Me.tlbCommands.Text = "XpToolBar1"
        '
        'btnUp
        '
        Me.btnUp.BarName = "btnUp"
        Me.btnUp.ID = "Up"
        Me.btnUp.ImageIndex = 0
        Me.btnUp.ShowToolTipInPopUp = False
        Me.btnUp.SizeToFit = True
        Me.btnUp.Text = "Up"
        Me.btnUp.Tooltip = "Display parent level"
        '
        'btnDelete
        '
        Me.btnDelete.BarName = "btnDelete"
        Me.btnDelete.ID = "Delete"
        Me.btnDelete.ImageIndex = 2
        Me.btnDelete.ShowToolTipInPopUp = False
        Me.btnDelete.SizeToFit = True
        Me.btnDelete.Text = "Delete"
        Me.btnDelete.Tooltip = "Delete Item"
        '
        'btnNewFolder
        '
        Me.btnNewFolder.BarName = "btnNewFolder"
        Me.btnNewFolder.ID = "New folder"
        Me.btnNewFolder.ImageIndex = 3
        Me.btnNewFolder.ShowToolTipInPopUp = False
        Me.btnNewFolder.SizeToFit = True
        Me.btnNewFolder.Text = "New folder"
        Me.btnNewFolder.Tooltip = "Create new folder"
        '
        'btnAddToFavos
        '
        Me.btnAddToFavos.BarName = "btnAddToFavos"
        Me.btnAddToFavos.ImageIndex = 9
        Me.btnAddToFavos.ShowToolTipInPopUp = False
        Me.btnAddToFavos.SizeToFit = True
        '
        'btnRefresh
        '
        Me.btnRefresh.BarName = "btnRefresh"
        Me.btnRefresh.ShowToolTipInPopUp = False
        Me.btnRefresh.SizeToFit = True
        '
        'btnViews
        '
        Me.btnViews.BarName = "btnViews"
        Me.btnViews.ID = "View"
        Me.btnViews.ImageIndex = 4
        Me.btnViews.Items.AddRange(New Syncfusion.Windows.Forms.Tools.XPMenus.BarItem() {Me.btnViewList, Me.btnViewDetails, Me.btnViewProperties})
        Me.btnViews.MetroColor = System.Drawing.Color.LightSkyBlue
        Me.btnViews.ShowToolTipInPopUp = False
        Me.btnViews.SizeToFit = True
        Me.btnViews.Style = Syncfusion.Windows.Forms.VisualStyle.Office2003
        Me.btnViews.Text = "View"
        Me.btnViews.WrapLength = 20
        '
        'btnViewList
        '
        Me.btnViewList.BarName = "btnViewList"
        Me.btnViewList.ID = "Large Icons"
        Me.btnViewList.ImageIndex = 5
        Me.btnViewList.ShowToolTipInPopUp = False
        Me.btnViewList.SizeToFit = True
        Me.btnViewList.Text = "List"
        '
        'btnViewDetails
        '
        Me.btnViewDetails.BarName = "btnViewDetails"
        Me.btnViewDetails.ID = "Small Icons"
        Me.btnViewDetails.ImageIndex = 6
        Me.btnViewDetails.ShowToolTipInPopUp = False
        Me.btnViewDetails.SizeToFit = True
        Me.btnViewDetails.Text = "Details"
        '
        'btnViewProperties
        '
        Me.btnViewProperties.BarName = "btnViewProperties"
        Me.btnViewProperties.ID = "Details"
        Me.btnViewProperties.ImageIndex = 7
        Me.btnViewProperties.ShowToolTipInPopUp = False
        Me.btnViewProperties.SizeToFit = True
        Me.btnViewProperties.Text = "Properties"
        '
        'btnToggleShowProps
        '
        Me.btnToggleShowProps.BarName = "btnToggleShowProps"
        Me.btnToggleShowProps.ShowToolTipInPopUp = False
        Me.btnToggleShowProps.SizeToFit = True
        '
        'btnDisplay
        '
        Me.btnDisplay.BarName = "btnDisplay"
        Me.btnDisplay.ID = "Display"
        Me.btnDisplay.ImageIndex = 8
        Me.btnDisplay.Items.AddRange(New Syncfusion.Windows.Forms.Tools.XPMenus.BarItem() {Me.btnDisplayText, Me.btnDisplayKeyText, Me.btnDisplayTextKey, Me.btnDisplayKey})
        Me.btnDisplay.MetroColor = System.Drawing.Color.LightSkyBlue
        Me.btnDisplay.ParentStyle = CType(1, Syncfusion.Windows.Forms.Tools.XPMenus.ParentBarItemStyle)
        Me.btnDisplay.ShowToolTipInPopUp = False
        Me.btnDisplay.SizeToFit = True
        Me.btnDisplay.Style = Syncfusion.Windows.Forms.VisualStyle.Office2003
        Me.btnDisplay.Text = "Display"
        Me.btnDisplay.Tooltip = "Display"
        Me.btnDisplay.WrapLength = 20
        '
        'btnDisplayText
        '
        Me.btnDisplayText.BarName = "btnDisplayText"
        Me.btnDisplayText.ID = "Text"
        Me.btnDisplayText.ShowToolTipInPopUp = False
        Me.btnDisplayText.SizeToFit = True
        Me.btnDisplayText.Text = "Text"
        '
        'btnDisplayKeyText
        '
        Me.btnDisplayKeyText.BarName = "btnDisplayKeyText"
        Me.btnDisplayKeyText.ID = "Key and Text"
        Me.btnDisplayKeyText.ShowToolTipInPopUp = False
        Me.btnDisplayKeyText.SizeToFit = True
        Me.btnDisplayKeyText.Text = "Key and Text"
        '
        'btnDisplayTextKey
        '
        Me.btnDisplayTextKey.BarName = "btnDisplayTextKey"
        Me.btnDisplayTextKey.ID = "Text and Key"
        Me.btnDisplayTextKey.ShowToolTipInPopUp = False
        Me.btnDisplayTextKey.SizeToFit = True
        Me.btnDisplayTextKey.Text = "Text and Key"
        '
        'btnDisplayKey
        '
        Me.btnDisplayKey.BarName = "btnDisplayKey"
        Me.btnDisplayKey.ID = "Key"
        Me.btnDisplayKey.ShowToolTipInPopUp = False
        Me.btnDisplayKey.SizeToFit = True
        Me.btnDisplayKey.Text = "Key"
        '
        'lblLookIn
        '
        Me.lblLookIn.Location = New System.Drawing.Point(10, 9)
        Me.lblLookIn.Name = "lblLookIn"
        Me.lblLookIn.Size = New System.Drawing.Size(124, 19)
        Me.lblLookIn.TabIndex = 0
        Me.lblLookIn.Text = "Look in:"
        '
        'mViewSelector
        '
        Me.mViewSelector.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
          Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.mViewSelector.BackColor = System.Drawing.SystemColors.Control
        Me.mViewSelector.BeforeTouchSize = New System.Drawing.Size(134, 363)
        Me.mViewSelector.ButtonView = True
        Me.mViewSelector.ClipSelectionBounds = True
        Me.mViewSelector.FlatLook = True
        Me.mViewSelector.GroupViewItems.AddRange(New Syncfusion.Windows.Forms.Tools.GroupViewItem() {New Syncfusion.Windows.Forms.Tools.GroupViewItem("History", 0, True, Nothing, "History"), New Syncfusion.Windows.Forms.Tools.GroupViewItem("Favorites", 1, True, Nothing, "Favorites"), New Syncfusion.Windows.Forms.Tools.GroupViewItem("All", 2, True, Nothing, "All")})
        Me.mViewSelector.HighlightItemColor = System.Drawing.Color.Lavender
        Me.mViewSelector.Location = New System.Drawing.Point(0, 37)
        Me.mViewSelector.Name = "mViewSelector"
        Me.mViewSelector.SelectedHighlightItemColor = System.Drawing.Color.Lavender
        Me.mViewSelector.SelectedItem = 0
        Me.mViewSelector.SelectingItemColor = System.Drawing.Color.Lavender
        Me.mViewSelector.Size = New System.Drawing.Size(134, 363)
        Me.mViewSelector.TabIndex = 1
        Me.mViewSelector.TabStop = False
        '
        'pnlBottom
        '
        Me.pnlBottom.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
          Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlBottom.BackColor = System.Drawing.SystemColors.Control
        Me.pnlBottom.Controls.Add(Me.pnlFieldsOpen)
        Me.pnlBottom.Controls.Add(Me.pnlFieldsSave)
        Me.pnlBottom.Controls.Add(Me.btnCancel)
        Me.pnlBottom.Controls.Add(Me.btnOK)
        Me.pnlBottom.Location = New System.Drawing.Point(134, 337)
        Me.pnlBottom.Name = "pnlBottom"
        Me.pnlBottom.Size = New System.Drawing.Size(556, 74)
        Me.pnlBottom.TabIndex = 3
        '
        'pnlFieldsOpen
        '
        Me.pnlFieldsOpen.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
          Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlFieldsOpen.Controls.Add(Me.lblType)
        Me.pnlFieldsOpen.Controls.Add(Me.edtType)
        Me.pnlFieldsOpen.Controls.Add(Me.cbxType)
        Me.pnlFieldsOpen.Controls.Add(Me.lblName)
        Me.pnlFieldsOpen.Controls.Add(Me.edtName)
        Me.pnlFieldsOpen.Location = New System.Drawing.Point(240, 2)
        Me.pnlFieldsOpen.Name = "pnlFieldsOpen"
        Me.pnlFieldsOpen.Size = New System.Drawing.Size(194, 65)
        Me.pnlFieldsOpen.TabIndex = 6
        '
        'lblType
        '
        Me.lblType.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblType.Location = New System.Drawing.Point(14, 39)
        Me.lblType.Name = "lblType"
        Me.lblType.Size = New System.Drawing.Size(140, 19)
        Me.lblType.TabIndex = 8
        Me.lblType.Text = "Type:"
        '
        'edtType
        '
        Me.edtType.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.edtType.Location = New System.Drawing.Point(144, 37)
        Me.edtType.Name = "edtType"
        Me.edtType.ReadOnly = True
        Me.edtType.Size = New System.Drawing.Size(21, 22)
        Me.edtType.TabIndex = 11
        '
        'cbxType
        '
        Me.cbxType.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbxType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxType.Location = New System.Drawing.Point(163, 35)
        Me.cbxType.Name = "cbxType"
        Me.cbxType.Size = New System.Drawing.Size(21, 24)
        Me.cbxType.TabIndex = 10
        '
        'lblName
        '
        Me.lblName.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblName.Location = New System.Drawing.Point(14, 8)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(140, 19)
        Me.lblName.TabIndex = 7
        Me.lblName.Text = "Name:"
        '
        'edtName
        '
        Me.edtName.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.edtName.Location = New System.Drawing.Point(163, 7)
        Me.edtName.Name = "edtName"
        Me.edtName.Size = New System.Drawing.Size(21, 22)
        Me.edtName.TabIndex = 9
        '
        'pnlFieldsSave
        '
        Me.pnlFieldsSave.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
          Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlFieldsSave.Controls.Add(Me.lblDescription)
        Me.pnlFieldsSave.Controls.Add(Me.edtDescription)
        Me.pnlFieldsSave.Controls.Add(Me.lblTechName)
        Me.pnlFieldsSave.Controls.Add(Me.edtTechName)
        Me.pnlFieldsSave.Location = New System.Drawing.Point(10, 2)
        Me.pnlFieldsSave.Name = "pnlFieldsSave"
        Me.pnlFieldsSave.Size = New System.Drawing.Size(222, 65)
        Me.pnlFieldsSave.TabIndex = 5
        '
        'lblDescription
        '
        Me.lblDescription.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblDescription.Location = New System.Drawing.Point(10, 7)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(153, 18)
        Me.lblDescription.TabIndex = 3
        Me.lblDescription.Text = "Description:"
        '
        'edtDescription
        '
        Me.edtDescription.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.edtDescription.Location = New System.Drawing.Point(163, 7)
        Me.edtDescription.Name = "edtDescription"
        Me.edtDescription.Size = New System.Drawing.Size(50, 22)
        Me.edtDescription.TabIndex = 4
        '
        'lblTechName
        '
        Me.lblTechName.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblTechName.Location = New System.Drawing.Point(10, 38)
        Me.lblTechName.Name = "lblTechName"
        Me.lblTechName.Size = New System.Drawing.Size(153, 19)
        Me.lblTechName.TabIndex = 6
        Me.lblTechName.Text = "Technical Name:"
        '
        'edtTechName
        '
        Me.edtTechName.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.edtTechName.Charlist = ""
        Me.edtTechName.InitReg = ""
        Me.edtTechName.Location = New System.Drawing.Point(163, 35)
        Me.edtTechName.MaxLength = 30
        Me.edtTechName.Name = "edtTechName"
        Me.edtTechName.RegKeyAppKey = ""
        Me.edtTechName.RegKeyValueKey = ""
        Me.edtTechName.RegMode = dramevel.bi.et.common.BExControls.BExControlsConst.EnumRegMode.EnumRegNone
        Me.edtTechName.RestrictionMode = dramevel.bi.et.common.BExControls.IBExBCRestriction.BExBCRestrictionMode.BCAutomatic
        Me.edtTechName.Size = New System.Drawing.Size(50, 22)
        Me.edtTechName.TabIndex = 5
        Me.edtTechName.UseNativeCasing = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(443, 39)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(113, 26)
        Me.btnCancel.TabIndex = 8
        Me.btnCancel.Text = "Cancel"
        '
        'btnOK
        '
        Me.btnOK.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOK.Location = New System.Drawing.Point(443, 9)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(113, 26)
        Me.btnOK.TabIndex = 7
        Me.btnOK.Text = "OK"
        '
        'mDialogCtrl
        '
        Me.mDialogCtrl.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
          Or System.Windows.Forms.AnchorStyles.Left) _
          Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.mDialogCtrl.BackColor = System.Drawing.SystemColors.Control
        Me.mDialogCtrl.Controller = Nothing
        Me.mDialogCtrl.Location = New System.Drawing.Point(144, 37)
        Me.mDialogCtrl.Name = "mDialogCtrl"
        Me.mDialogCtrl.NodeEdit = False
        Me.mDialogCtrl.Size = New System.Drawing.Size(549, 298)
        Me.mDialogCtrl.TabIndex = 2
        '
        'mContextMenu
        '
        Me.mContextMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.cmGoto, Me.cmFolderUp, Me.cmSep1, Me.cmDelete, Me.cmNewFolder, Me.cmAddToFavos, Me.cmRenameFolder, Me.cmSep2, Me.cmRefresh, Me.cmShowProps, Me.cmDisplay, Me.cmSortBy, Me.cmClearHistory})
        '
        'cmGoto
        '
        Me.cmGoto.Index = 0
        Me.cmGoto.Text = "Go to"
        '
        'cmFolderUp
        '
        Me.cmFolderUp.Index = 1
        Me.cmFolderUp.Text = "Move Up one level"
        '
        'cmSep1
        '
        Me.cmSep1.Index = 2
        Me.cmSep1.Text = "-"
        '
        'cmDelete
        '
        Me.cmDelete.Index = 3
        Me.cmDelete.Text = "Remove from view"
        '
        'cmNewFolder
        '
        Me.cmNewFolder.Index = 4
        Me.cmNewFolder.Text = "New Folder ..."
        '
        'cmAddToFavos
        '
        Me.cmAddToFavos.Index = 5
        Me.cmAddToFavos.Text = "Add to Favorites"
        '
        'cmRenameFolder
        '
        Me.cmRenameFolder.Index = 6
        Me.cmRenameFolder.Text = "Rename Folder"
        '
        'cmSep2
        '
        Me.cmSep2.Index = 7
        Me.cmSep2.Text = "-"
        '
        'cmRefresh
        '
        Me.cmRefresh.Index = 8
        Me.cmRefresh.Text = "Refresh"
        '
        'cmShowProps
        '
        Me.cmShowProps.Index = 9
        Me.cmShowProps.Text = "Display Properties"
        '
        'cmDisplay
        '
        Me.cmDisplay.Index = 10
        Me.cmDisplay.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.cmDisplayTextOnly, Me.cmDisplayKeyOnly, Me.cmDisplayTextKey, Me.cmDisplayKeyText})
        Me.cmDisplay.Text = "Display"
        '
        'cmDisplayTextOnly
        '
        Me.cmDisplayTextOnly.Index = 0
        Me.cmDisplayTextOnly.Text = "Text Only"
        '
        'cmDisplayKeyOnly
        '
        Me.cmDisplayKeyOnly.Index = 1
        Me.cmDisplayKeyOnly.Text = "Key Only"
        '
        'cmDisplayTextKey
        '
        Me.cmDisplayTextKey.Index = 2
        Me.cmDisplayTextKey.Text = "Text and Key"
        '
        'cmDisplayKeyText
        '
        Me.cmDisplayKeyText.Index = 3
        Me.cmDisplayKeyText.Text = "Key and Text"
        '
        'cmSortBy
        '
        Me.cmSortBy.Index = 11
        Me.cmSortBy.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.cmSortByName, Me.cmSortByAttrib, Me.cmSortByLastChg})
        Me.cmSortBy.Text = "Sort by"
        '
        'cmSortByName
        '
        Me.cmSortByName.Index = 0
        Me.cmSortByName.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.cmSortByNameAsc, Me.cmSortByNameDesc})
        Me.cmSortByName.Text = "Name"
        '
        'cmSortByNameAsc
        '
        Me.cmSortByNameAsc.Index = 0
        Me.cmSortByNameAsc.Text = "Ascending"
        '
        'cmSortByNameDesc
        '
        Me.cmSortByNameDesc.Index = 1
        Me.cmSortByNameDesc.Text = "Descending"
        '
        'cmSortByAttrib
        '
        Me.cmSortByAttrib.Index = 1
        Me.cmSortByAttrib.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.cmSortByAttribAsc, Me.cmSortByAttribDesc})
        Me.cmSortByAttrib.Text = "Attribute"
        '
        'cmSortByAttribAsc
        '
        Me.cmSortByAttribAsc.Index = 0
        Me.cmSortByAttribAsc.Text = "Ascending"
        '
        'cmSortByAttribDesc
        '
        Me.cmSortByAttribDesc.Index = 1
        Me.cmSortByAttribDesc.Text = "Descending"
        '
        'cmSortByLastChg
        '
        Me.cmSortByLastChg.Index = 2
        Me.cmSortByLastChg.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.cmSortByLastChgAsc, Me.cmSortByLastChgDesc})
        Me.cmSortByLastChg.Text = "Last Changed"
        '
        'cmSortByLastChgAsc
        '
        Me.cmSortByLastChgAsc.Index = 0
        Me.cmSortByLastChgAsc.Text = "Ascending"
        '
        'cmSortByLastChgDesc
        '
        Me.cmSortByLastChgDesc.Index = 1
        Me.cmSortByLastChgDesc.Text = "Descending"
        '
        'cmClearHistory
        '
        Me.cmClearHistory.Index = 12
        Me.cmClearHistory.Text = "Clear History"
        '
        'mErrorProvider
        '
        Me.mErrorProvider.ContainerControl = Me
        '
        'mInitTimer
        '
        Me.mInitTimer.Interval = 50
        '
        'mPropGetTimer
        '
        Me.mPropGetTimer.Interval = 500
        '
        'OSDialogForm
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 15)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(702, 415)
        Me.Controls.Add(Me.mDialogCtrl)
        Me.Controls.Add(Me.pnlBottom)
        Me.Controls.Add(Me.mViewSelector)
        Me.Controls.Add(Me.Panel1)
        Me.DoubleBuffered = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(720, 462)
        Me.Name = "OSDialogForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Open"
        Me.Panel1.ResumeLayout(False)
        CType(Me.mPathDropDown, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlBottom.ResumeLayout(False)
        Me.pnlFieldsOpen.ResumeLayout(False)
        Me.pnlFieldsOpen.PerformLayout()
        Me.pnlFieldsSave.ResumeLayout(False)
        Me.pnlFieldsSave.PerformLayout()
        CType(Me.mErrorProvider, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
