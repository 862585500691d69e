' Stand-in for the Syncfusion Windows Forms controls (XPMenus toolbar, GroupView, ComboDropDown),
' a paid library that no package registry here serves. Small working WinForms replacements with
' only the members this project's forms touch; properties that the designer files only set are
' plain fields.
Imports System.Collections.Generic
Imports System.Collections.ObjectModel

Namespace Syncfusion.Windows.Forms

    ''' <summary>
    ''' Small WinForms controls stand in for the Syncfusion toolbar, group view and combo drop-down,
    ''' built from plain buttons, labels, tool strips and a borderless form. Their item collections
    ''' call a Changed action on every insert, remove, set, clear or AddRange. The owning GroupView
    ''' or XPToolBar answers by disposing its child controls and building them all again from the
    ''' items. Each toolbar entry is bound to its BarItem: it copies the item's text, tooltip,
    ''' enabled, visible and checked state at once and again on each property change, and it sends
    ''' clicks through PerformClick, so a disabled item raises nothing. ComboDropDown toggles a
    ''' PopupControlContainer, whose form opens below the owner, at least as wide as it, and hides
    ''' itself with Deactivated when it loses focus.
    ''' </summary>
    Public Enum VisualStyle
        [Default] = 0
        Office2003 = 1
    End Enum

    Public Enum PopupCloseType
        Done = 0
        Canceled = 1
        Deactivated = 2
    End Enum

    Public Class PopupClosedEventArgs
        Inherits EventArgs
        Private mType As PopupCloseType
        Public Sub New(ByVal pType As PopupCloseType)
            mType = pType
        End Sub
        Public ReadOnly Property PopupCloseType() As PopupCloseType
            Get
                Return mType
            End Get
        End Property
    End Class

    Public Delegate Sub PopupClosedEventHandler(ByVal sender As Object, ByVal e As PopupClosedEventArgs)

    ''' <summary>A borderless window below its owner control that hosts the popup control.</summary>
    Public Class PopupControlContainer
        Private mForm As Form
        Public Event Popup As EventHandler
        Public Event CloseUp As PopupClosedEventHandler

        Public Sub New()
            mForm = New Form()
            mForm.FormBorderStyle = FormBorderStyle.None
            mForm.ShowInTaskbar = False
            mForm.StartPosition = FormStartPosition.Manual
            AddHandler mForm.Deactivate, Sub(s, e) HidePopup(PopupCloseType.Deactivated)
        End Sub

        Public ReadOnly Property IsShowing() As Boolean
            Get
                Return mForm.Visible
            End Get
        End Property

        Friend Sub SetControl(ByVal pControl As Control)
            mForm.Controls.Clear()
            If pControl Is Nothing Then Return
            mForm.Size = pControl.Size
            pControl.Dock = DockStyle.Fill
            mForm.Controls.Add(pControl)
        End Sub

        Public Sub ShowPopup(ByVal pOwner As Control)
            If IsShowing Then Return
            mForm.Location = pOwner.PointToScreen(New Point(0, pOwner.Height))
            mForm.Width = Math.Max(mForm.Width, pOwner.Width)
            mForm.Show(pOwner.FindForm())
            RaiseEvent Popup(Me, EventArgs.Empty)
        End Sub

        Public Sub HidePopup(ByVal pType As PopupCloseType)
            If Not IsShowing Then Return
            mForm.Hide()
            RaiseEvent CloseUp(Me, New PopupClosedEventArgs(pType))
        End Sub
    End Class

End Namespace

Namespace Syncfusion.Windows.Forms.Tools

    ''' <summary>A text box with a drop-down button that pops up PopupControl.</summary>
    Public Class ComboDropDown
        Inherits UserControl
        Implements System.ComponentModel.ISupportInitialize

        Private mText As New Label()
        Private mButton As New Button()
        Private mPopupControl As Control
        Private mContainer As New PopupControlContainer()
        Public BeforeTouchSize As Size
        Public DropDownStyle As ComboBoxStyle

        Public Sub New()
            BorderStyle = BorderStyle.FixedSingle
            mButton.Text = "v"
            mButton.Width = 20
            mButton.Dock = DockStyle.Right
            mText.Dock = DockStyle.Fill
            mText.TextAlign = ContentAlignment.MiddleLeft
            Controls.Add(mText)
            Controls.Add(mButton)
            AddHandler mButton.Click, Sub(s, e) DroppedDown = Not DroppedDown
            AddHandler mText.Click, Sub(s, e) DroppedDown = Not DroppedDown
        End Sub

        Public Overrides Property Text() As String
            Get
                Return mText.Text
            End Get
            Set(ByVal value As String)
                mText.Text = value
            End Set
        End Property

        Public Property PopupControl() As Control
            Get
                Return mPopupControl
            End Get
            Set(ByVal value As Control)
                mPopupControl = value
                mContainer.SetControl(value)
            End Set
        End Property

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub

        Public ReadOnly Property PopupContainer() As PopupControlContainer
            Get
                Return mContainer
            End Get
        End Property

        Public Property DroppedDown() As Boolean
            Get
                Return mContainer.IsShowing
            End Get
            Set(ByVal value As Boolean)
                If value Then
                    mContainer.ShowPopup(Me)
                Else
                    mContainer.HidePopup(PopupCloseType.Canceled)
                End If
            End Set
        End Property
    End Class

    Public Class GroupViewItem
        Public Text As String
        Public ImageIndex As Integer
        Public Enabled As Boolean = True
        Public Tag As Object
        Public Name As String

        Public Sub New()
        End Sub

        Public Sub New(ByVal pText As String, ByVal pImageIndex As Integer, ByVal pEnabled As Boolean, ByVal pTag As Object, ByVal pName As String)
            Text = pText
            ImageIndex = pImageIndex
            Enabled = pEnabled
            Tag = pTag
            Name = pName
        End Sub
    End Class

    ''' <summary>Calls back on every change, so the owning control can show it.</summary>
    Public Class NotifyingCollection(Of T)
        Inherits Collection(Of T)
        Friend Changed As Action

        Public Sub AddRange(ByVal pItems As T())
            For Each lItem As T In pItems
                Items.Add(lItem)
            Next
            OnChanged()
        End Sub
        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As T)
            MyBase.InsertItem(index, item)
            OnChanged()
        End Sub
        Protected Overrides Sub RemoveItem(ByVal index As Integer)
            MyBase.RemoveItem(index)
            OnChanged()
        End Sub
        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            OnChanged()
        End Sub
        Protected Overrides Sub SetItem(ByVal index As Integer, ByVal item As T)
            MyBase.SetItem(index, item)
            OnChanged()
        End Sub
        Private Sub OnChanged()
            If Changed IsNot Nothing Then Changed.Invoke()
        End Sub
    End Class

    ''' <summary>A column of buttons, one an item; a click selects the item.</summary>
    Public Class GroupView
        Inherits UserControl

        Private mItems As New NotifyingCollection(Of GroupViewItem)
        Private mButtons As New List(Of Button)
        Private mSelectedItem As Integer = -1
        Private mLargeImageList As ImageList
        Public Event GroupViewItemSelected As EventHandler

        ''' <summary>
        ''' These appearance fields are only stored and nothing here reads them, unlike Syncfusion's
        ''' GroupView, where they change how items are drawn and highlighted.
        ''' </summary>
        Public BeforeTouchSize As Size
        Public ButtonView, ClipSelectionBounds, FlatLook, SmallImageView, FlowView As Boolean
        Public ThemesEnabled, HighlightImage, HighlightText, TextUnderline, TextWrap As Boolean
        Public HighlightItemColor, SelectedHighlightItemColor, SelectingItemColor, SelectedItemColor As Color
        Public HighlightTextColor, SelectedTextColor, SelectingTextColor, SelectedHighlightTextColor As Color
        Public ImageSpacing, ItemXSpacing, ItemYSpacing As Integer
        Public HighlightImageOffset, SelectingImageOffset, SelectingTextOffset As Point

        Public Sub New()
            mItems.Changed = AddressOf Rebuild
        End Sub

        Public ReadOnly Property GroupViewItems() As NotifyingCollection(Of GroupViewItem)
            Get
                Return mItems
            End Get
        End Property

        Public Property LargeImageList() As ImageList
            Get
                Return mLargeImageList
            End Get
            Set(ByVal value As ImageList)
                mLargeImageList = value
                Rebuild()
            End Set
        End Property

        Public Property SelectedItem() As Integer
            Get
                Return mSelectedItem
            End Get
            Set(ByVal value As Integer)
                mSelectedItem = value
                ShowSelection()
            End Set
        End Property

        Private Sub Rebuild()
            SuspendLayout()
            For Each lButton As Button In mButtons
                Controls.Remove(lButton)
                lButton.Dispose()
            Next
            mButtons.Clear()
            For lIndex As Integer = mItems.Count - 1 To 0 Step -1
                Dim lItem As GroupViewItem = mItems(lIndex)
                Dim lButton As New Button()
                lButton.Text = lItem.Text
                lButton.Enabled = lItem.Enabled
                lButton.Height = 56
                lButton.Dock = DockStyle.Top
                lButton.TextImageRelation = TextImageRelation.ImageAboveText
                If mLargeImageList IsNot Nothing AndAlso lItem.ImageIndex >= 0 AndAlso lItem.ImageIndex < mLargeImageList.Images.Count Then
                    lButton.Image = mLargeImageList.Images(lItem.ImageIndex)
                End If
                Dim lPos As Integer = lIndex
                AddHandler lButton.Click, Sub(s, e) SelectByUser(lPos)
                mButtons.Insert(0, lButton)
                Controls.Add(lButton)
            Next
            ResumeLayout()
            ShowSelection()
        End Sub

        Private Sub ShowSelection()
            For lIndex As Integer = 0 To mButtons.Count - 1
                mButtons(lIndex).BackColor = If(lIndex = mSelectedItem, SystemColors.ControlDark, SystemColors.Control)
            Next
        End Sub

        ''' <summary>What a click on an item does.</summary>
        Public Sub SelectByUser(ByVal pIndex As Integer)
            SelectedItem = pIndex
            RaiseEvent GroupViewItemSelected(Me, EventArgs.Empty)
        End Sub
    End Class

End Namespace

Namespace Syncfusion.Windows.Forms.Tools.XPMenus

    <Flags()> Public Enum BarStyle
        None = 0
        AllowQuickCustomizing = 1
        DrawBorder = 16
        RotateWhenVertical = 64
    End Enum

    Public Enum ParentBarItemStyle
        [Default] = 0
        DropDown = 1
    End Enum

    Public Class BarItem
        Private mText As String = ""
        Private mEnabled As Boolean = True
        Private mVisible As Boolean = True
        Private mChecked As Boolean
        Private mTooltip As String = ""
        Public BarName, ID As String
        Public ImageIndex, CategoryIndex, WrapLength As Integer
        Public ImageList As ImageList
        Public ShowToolTipInPopUp, SizeToFit As Boolean
        Public MetroColor As Color
        Public Style As VisualStyle
        Public Event Click As EventHandler
        Friend Event Changed As EventHandler

        Public Property Text() As String
            Get
                Return mText
            End Get
            Set(ByVal value As String)
                mText = value
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property Tooltip() As String
            Get
                Return mTooltip
            End Get
            Set(ByVal value As String)
                mTooltip = value
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property Enabled() As Boolean
            Get
                Return mEnabled
            End Get
            Set(ByVal value As Boolean)
                mEnabled = value
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property Visible() As Boolean
            Get
                Return mVisible
            End Get
            Set(ByVal value As Boolean)
                mVisible = value
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property Checked() As Boolean
            Get
                Return mChecked
            End Get
            Set(ByVal value As Boolean)
                mChecked = value
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property

        ''' <summary>What a click on the item does: nothing while it is disabled.</summary>
        Public Sub PerformClick()
            If mEnabled Then RaiseEvent Click(Me, EventArgs.Empty)
        End Sub
    End Class

    Public Class ParentBarItem
        Inherits BarItem
        Private mItems As New NotifyingCollection(Of BarItem)
        Public ParentStyle As ParentBarItemStyle

        Public ReadOnly Property Items() As NotifyingCollection(Of BarItem)
            Get
                Return mItems
            End Get
        End Property
    End Class

    Public Class Bar
        Private mItems As New NotifyingCollection(Of BarItem)
        Public BarName As String
        Public Manager As Object
        Public SeparatorIndices As New List(Of Integer)

        Public Sub New()
        End Sub

        ''' <summary>
        ''' pStyle, pDockState and pRow are dropped here, unlike Syncfusion, which applies the style
        ''' and docking to the bar.
        ''' </summary>
        Public Sub New(ByVal pManager As Object, ByVal pBarName As String, ByVal pStyle As BarStyle, ByVal pDockState As Object, ByVal pRow As Object)
            Manager = pManager
            BarName = pBarName
        End Sub

        Public ReadOnly Property Items() As NotifyingCollection(Of BarItem)
            Get
                Return mItems
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A tool strip that shows the items of its Bar: buttons, and for parent items split buttons
    ''' whose button part clicks the item and whose arrow drops down its items.
    ''' </summary>
    Public Class XPToolBar
        Inherits UserControl

        Private mBar As Bar
        Private mStrip As New ToolStrip()
        Public MetroColor As Color

        Public Sub New()
            mStrip.Dock = DockStyle.Fill
            mStrip.GripStyle = ToolStripGripStyle.Hidden
            Controls.Add(mStrip)
            Bar = New Bar()
        End Sub

        Public Property Bar() As Bar
            Get
                Return mBar
            End Get
            Set(ByVal value As Bar)
                If mBar IsNot Nothing Then mBar.Items.Changed = Nothing
                mBar = value
                mBar.Items.Changed = AddressOf Rebuild
                Rebuild()
            End Set
        End Property

        Public ReadOnly Property Items() As NotifyingCollection(Of BarItem)
            Get
                Return mBar.Items
            End Get
        End Property

        Public ReadOnly Property SeparatorIndices() As List(Of Integer)
            Get
                Return mBar.SeparatorIndices
            End Get
        End Property

        ''' <summary>Drop-downs are windows of their own: they go with the toolbar.</summary>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                DisposeItemDropDowns()
                mStrip.OverflowButton.DropDown.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub

        Private Sub DisposeItemDropDowns()
            For Each lItem As ToolStripItem In mStrip.Items
                If TypeOf lItem Is ToolStripDropDownItem Then CType(lItem, ToolStripDropDownItem).DropDown.Dispose()
            Next
        End Sub

        Private Sub Rebuild()
            DisposeItemDropDowns()
            mStrip.Items.Clear()
            For Each lItem As BarItem In mBar.Items
                Dim lParent As ParentBarItem = TryCast(lItem, ParentBarItem)
                If lParent Is Nothing Then
                    mStrip.Items.Add(CreateButton(lItem))
                Else
                    Dim lDrop As New ToolStripSplitButton()
                    Bind(lItem, lDrop)
                    For Each lChild As BarItem In lParent.Items
                        Dim lMenuItem As New ToolStripMenuItem()
                        Bind(lChild, lMenuItem)
                        lDrop.DropDownItems.Add(lMenuItem)
                    Next
                    lParent.Items.Changed = AddressOf Rebuild
                    mStrip.Items.Add(lDrop)
                End If
            Next
        End Sub

        Private Function CreateButton(ByVal pItem As BarItem) As ToolStripItem
            Dim lButton As New ToolStripButton()
            Bind(pItem, lButton)
            Return lButton
        End Function

        Private Sub Bind(ByVal pItem As BarItem, ByVal pStripItem As ToolStripItem)
            Dim lShow As EventHandler = Sub(s, e)
                                            If pStripItem.IsDisposed Then Return
                                            pStripItem.Text = pItem.Text
                                            pStripItem.ToolTipText = pItem.Tooltip
                                            pStripItem.Enabled = pItem.Enabled
                                            pStripItem.Visible = pItem.Visible
                                            If TypeOf pStripItem Is ToolStripButton Then CType(pStripItem, ToolStripButton).Checked = pItem.Checked
                                            If TypeOf pStripItem Is ToolStripMenuItem Then CType(pStripItem, ToolStripMenuItem).Checked = pItem.Checked
                                        End Sub
            lShow(Nothing, Nothing)
            AddHandler pItem.Changed, lShow
            If TypeOf pStripItem Is ToolStripSplitButton Then
                AddHandler CType(pStripItem, ToolStripSplitButton).ButtonClick, Sub(s, e) pItem.PerformClick()
            Else
                AddHandler pStripItem.Click, Sub(s, e) pItem.PerformClick()
            End If
        End Sub
    End Class

End Namespace
