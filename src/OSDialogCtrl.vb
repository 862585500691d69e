' Implements a user control that lists the nodes of an OSNodesTable in a details-view ListView,
' with an optional search panel above the list and a read-only properties text pane beside it. The
' owning OSDlgController supplies the display mode, object-type info, selected sub-object type and
' column sorting, and it must be assigned before Reset or any other method that reads it. The
' control reports back only through the DblClickOnNode, SelectionChanged and StartSearch events.
' Each ListViewItem carries its OSNodeData in Tag, so an item with a null Tag is a placeholder
' text (busy, initial search or nothing found). The mIsUpdating flag mutes SelectionChanged while
' the list is rebuilt or sorted, and the control itself is the list's IComparer, driven by mSortBy
' and the list's Sorting property.
Option Strict On
Option Explicit On 
Imports System.Windows.Forms
Imports dramevel.bi.et.common.BExObjects
Imports dramevel.bi.et.common
Imports System.Diagnostics

''' -----------------------------------------------------------------------------
''' Project	 : BExOpenSaveServices
''' Class	 : OSDialogCtrl
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' Control that shows a listbox with the objects of the currently selected type. It also provides
''' a text field for entering a search string and for specifying in what to search (key, description).
''' </summary>
''' -----------------------------------------------------------------------------
Friend Class OSDialogCtrl

	Inherits System.Windows.Forms.UserControl
	Implements System.Collections.IComparer

	' Event for informing about double click:
	Event DblClickOnNode(ByVal pNodeData As OSNodeData)
	' Event for informing about selection changes:
       Event SelectionChanged(ByVal pNodeData As dramevel.bi.et.BExOpenSaveServices.OSNodeData)
	' Event for informing that a search shall be performed:
       Event StartSearch(ByVal piSearchParams As dramevel.bi.et.BExOpenSaveServices.OSSearchParams)

	' --- Constants:

	Const mcLastChangedColWidth As Integer = 110
	''' <summary>
	''' Design widths in pixels: the three-column layout splits the 350 left after the last-changed
	''' column into 210 for the name and 140 for the info provider.
	''' </summary>
	Const mcAllColsWidth As Integer = 460

	' --- Members:

	Private mController As OSDlgController = Nothing

	''' <summary>
	''' Mirrors whether the search panel is meant to be shown; EnableSearchView keeps
	''' mSearchPanel.Visible in step with it.
	''' </summary>
	Private mSearchViewEnabled As Boolean
	Private mPropViewEnabled As Boolean

	Private mView As OSListView

	''' <summary>
	''' Chooses between the three-column layout (name, info provider, last changed) and the
	''' two-column layout in AddColumns, ResizeColumns and GetSortByFromColIndex.
	''' </summary>
	Private mShowInfoProv As Boolean

	''' <summary>
	''' Last node table handed to UpdateNodesDisplay; UpdateDisplay and FilterNodesByObjectType
	''' redraw from it without being given the nodes again.
	''' </summary>
	Private mNodes As OSNodesTable

	''' <summary>
	''' Fraction of the node info area given to the list when the properties pane is shown; the
	''' splitter updates it so a resize keeps the user's proportion.
	''' </summary>
	Private mListWidthShare As Double = 0.5
	''' <summary>
	''' True only between MouseDown and MouseUp on the splitter, so mouse moves without a pressed
	''' button do not resize anything.
	''' </summary>
	Private mSplitterMove As Boolean = False

	''' <summary>
	''' Current sort column and direction; both start as None, and PerformSorting turns custom
	''' sorting off while either is None.
	''' </summary>
	Private mSortBy As OSNodeDataComponent
	Private mSortOrder As SortOrder

	' This member specifies the search method that is currently supported:
	Private Enum OSSearchMethod
		Basic = 0		' Search in names only
		Advanced = 1	' Search in name and attributes
	End Enum
	''' <summary>
	''' Read and written directly in several places; changes that must also swap panels and refresh
	''' the start button go through the CurrentSearchMethod property.
	''' </summary>
	Private mCurSearchMethod As OSSearchMethod

	Private Delegate Sub UIUpdateMethod()

	' --- Flag for avoiding loss of selection or triggering of events during update:
	Private mIsUpdating As Boolean


	' --- Properties:

	Public Property Controller() As OSDlgController
		Get
			Controller = mController
		End Get
		Set(ByVal Value As OSDlgController)
			mController = Value
		End Set
	End Property

	''' <summary>
	''' CheckStartButtonEnabling runs before the flag changes; it depends only on the search method
	''' and inputs, not on visibility. ResizeNodesPane then moves the list area up or down to follow
	''' the panel.
	''' </summary>
	Sub EnableSearchView(ByVal pEnabled As Boolean)

		CheckStartButtonEnabling()

		mSearchViewEnabled = pEnabled

		If mSearchViewEnabled Then
			mSearchPanel.Visible = True
		Else
			mSearchPanel.Visible = False
		End If

		ResizeNodesPane()

	End Sub


	''' <summary>
	''' In basic mode the whole search string is selected so typing replaces it; hidden controls are
	''' skipped because Focus on them would not take effect.
	''' </summary>
	Sub FocusSearchInputField()

		'
		' Focus search input field (search string edit or search options list):
		'
		If mCurSearchMethod = OSSearchMethod.Advanced Then
			If mSearchOptions.Visible Then
				mSearchOptions.Focus()
			End If
		Else
			If edtSearchString.Visible Then
				With edtSearchString
					.SelectionStart = 0
					.SelectionLength = .Text.Length
					.Focus()
				End With
			End If
		End If

	End Sub


	Sub FocusNodes()
		If mListView.Visible Then
			mListView.Focus()
		End If
	End Sub


	''' <summary>
	''' A null result means no search has run yet, so the prompt text is shown instead of an empty
	''' list or the nothing-found item.
	''' </summary>
	Sub DisplaySearchResult(ByVal piSearchResult As OSNodesTable)

		If piSearchResult Is Nothing Then
			DisplayInitialSearchState()
		Else
			DisplayNodes(piSearchResult)
		End If

	End Sub

       ''' <summary>
       ''' Columns are rebuilt before resizing because ResizeColumns indexes columns 0 to 2
       ''' according to mShowInfoProv, which must match the column count AddColumns creates.
       ''' </summary>
       Sub ShowAttribute(ByVal pShow As Boolean)

           Me.mShowInfoProv = pShow

           Me.AddColumns()
           Me.ResizeColumns()

       End Sub

	Sub SetContextMenu(ByVal pContextMenu As ContextMenu)
		mListView.ContextMenu = pContextMenu
	End Sub


	''' <summary>
	''' Returns the control to basic search, no sorting and an empty list. InitSearchView reads
	''' mController.ObjTypeInfo, so Controller has to be set first.
	''' </summary>
	Sub Reset()
		mCurSearchMethod = OSSearchMethod.Basic
		mSortBy = OSNodeDataComponent.None
		mSortOrder = SortOrder.None
		mNodes = Nothing

		' Clearing the list can change the selection; the flag keeps
		' mListView_SelectedIndexChanged from raising SelectionChanged for it.
		mIsUpdating = True
		mListView.Clear()
		mIsUpdating = False

		InitSearchView()
		EnableSearchView(False)
		UpdatePropertiesPaneDisplay()

		UpdatePropertiesDisplay(Nothing, Nothing)

		' LabelEdit = False = no Edit
		mListView.LabelEdit = False
		' Whole-row selection is the normal state; the label edit handlers turn it off and back on
		' around an edit.
		mListView.FullRowSelect = True

	End Sub

	Public Property NodeEdit() As Boolean
		Get
			NodeEdit = mListView.LabelEdit
		End Get
		Set(ByVal Value As Boolean)
			mListView.LabelEdit = Value
		End Set
	End Property


	''' <summary>
	''' An edit starts only if the node is exactly (by reference) the selected node, so the caller
	''' must select it first, e.g. with SelectNode.
	''' </summary>
	Sub StartNodeEdit(ByVal piNodeData As OSNodeData)
		Dim lvItem As ListViewItem

		If piNodeData Is Nothing Then Exit Sub

		If SelectedNode() Is piNodeData Then
			lvItem = SelectedListItem()
			If Not lvItem Is Nothing Then
				lvItem.BeginEdit()
			End If
		End If

	End Sub


#Region " Overrides "

	Public Overrides Property Cursor() As System.Windows.Forms.Cursor
		Get
			Cursor = MyBase.Cursor
		End Get
		Set(ByVal Value As System.Windows.Forms.Cursor)
			' Locks on the control, the same lock DisplayNodes holds while it swaps in the wait
			' cursor and back.
			SyncLock Me
				MyBase.Cursor = Value
			End SyncLock
		End Set
	End Property

#End Region

#Region " Private methods: "

#Region " Events from appearance-changing objects: "

	''' <summary>
	''' Keeps the columns filling the list width whenever the list is resized, including by the
	''' splitter.
	''' </summary>
	Private Sub mListView_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles mListView.Resize
		ResizeColumns()
	End Sub

	Private Sub pnlNodeInfoArea_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnlNodeInfoArea.Resize
		UpdatePropertiesPaneDisplay()
	End Sub

	''' <summary>
	''' Recomputes the list/property split whenever the node info area resizes or the properties
	''' setting changes. Example: area width 600 with share 0.5 gives a 300-pixel list;
	''' RealignPropArea then places the pane at Left 300 with width 300. Without properties the list
	''' takes all 600 and the pane is hidden.
	''' </summary>
	Sub UpdatePropertiesPaneDisplay()

		pnlNodeInfoArea.SuspendLayout()

		txtProps.ReadOnly = True		' otherwise background of edit box stays grey !?

		If Not mController Is Nothing AndAlso mController.ShowProperties Then
			mListView.Width = Convert.ToInt16(pnlNodeInfoArea.Width * mListWidthShare)
			pnlPropArea.Visible = True
		Else
			mListView.Width = pnlNodeInfoArea.Width
			pnlPropArea.Visible = False
		End If

		RealignPropArea()

		pnlNodeInfoArea.ResumeLayout()

	End Sub

	''' <summary>
	''' The pane always starts where the list ends and fills the remaining width of the node info
	''' area, so it must be called after any change of mListView.Width.
	''' </summary>
	Private Sub RealignPropArea()

		pnlPropArea.Left = mListView.Width
		pnlPropArea.Width = pnlNodeInfoArea.Width - pnlPropArea.Left

	End Sub

#End Region

#Region "Select, deselect, seek ListViewItem"
	''' <summary>
	''' Matches by reference against the Tag set in CreateListViewItemFromNodeData; an equal but
	''' distinct OSNodeData instance is not found.
	''' </summary>
	Private Function FindNodeListItem(ByVal piNodeData As OSNodeData) As ListViewItem
		Dim o As ListViewItem

		If piNodeData Is Nothing Then Return Nothing

		For Each o In mListView.Items
			If piNodeData Is o.Tag Then
				Return o
			End If
		Next
		Return Nothing
	End Function

	Private Sub ClearSelection()
		Dim o As ListViewItem

		For Each o In mListView.SelectedItems
			o.Selected = False
		Next
	End Sub

	''' <summary>
	''' Null clears the selection; a node that is not in the list leaves the selection unchanged.
	''' Selecting an item raises SelectionChanged unless an update is running.
	''' </summary>
	Sub SelectNode(ByVal piNode As OSNodeData)
		Dim o As ListViewItem

		If piNode Is Nothing Then
			ClearSelection()
			Return
		End If

		o = FindNodeListItem(piNode)
		If o Is Nothing Then Exit Sub
		If o.Selected Then Exit Sub

		o.Selected = True

	End Sub

	''' <summary>
	''' Selecting the first item raises SelectionChanged through the list's SelectedIndexChanged
	''' handler when mIsUpdating is not set.
	''' </summary>
	Sub SelectFirstItem()

		If mListView.Items.Count <> 0 Then
			mListView.Items(0).Selected = True
		End If

	End Sub

	Sub UnselectAllItems()
		Dim myLVItem As ListViewItem

		If mListView.Items.Count <> 0 AndAlso mListView.SelectedItems.Count <> 0 Then
			For Each myLVItem In mListView.SelectedItems
				myLVItem.Selected = False
			Next
		End If
	End Sub
#End Region

#Region "Add, delete ListViewItem"
	Public Sub DeleteNode(ByVal pNodeData As OSNodeData)
		Dim I As Integer

		' Find list entry, located at index (I - 1)
		For I = 1 To mListView.Items.Count
			If (CType(mListView.Items(I - 1).Tag, OSNodeData)).IsEqual(pNodeData) Then Exit For
		Next I

		' Remove entry 
		If I <= mListView.Items.Count Then
			mListView.Items.RemoveAt(I - 1)
		End If
	End Sub

	''' <summary>
	''' A lone nothing-found item is removed first so the new node does not appear next to the
	''' placeholder. With piEditLabel the item is selected and put into label edit at once.
	''' </summary>
	Public Sub InsertNode(ByVal pNodeData As OSNodeData, Optional ByVal piEditLabel As Boolean = False)
		Dim lvItem As ListViewItem

		If mListView.Items.Count = 1 AndAlso IsNothingFoundItem(mListView.Items(0)) Then
			mListView.Items.Clear()
		End If

		lvItem = CreateListViewItemFromNodeData(pNodeData)
		mListView.Items.Add(lvItem)
		If piEditLabel Then
			lvItem.Selected = True
			lvItem.BeginEdit()
		End If

	End Sub

	''' <summary>
	''' Refreshes only the name column of the matching item, found by reference; attribute and
	''' last-changed texts are left as they are.
	''' </summary>
	Public Sub UpdateNodeText(ByVal piNodeData As OSNodeData)
		Dim lvItem As ListViewItem

		For Each lvItem In mListView.Items
			If lvItem.Tag Is piNodeData Then
				lvItem.Text = OSGlobal.GetNodeDisplayText(piNodeData, OSNodeDataComponent.ObjectSelf, mController.CurrentDisplay)
				Exit Sub
			End If
		Next

	End Sub
#End Region
	
#End Region

#Region " Public methods: "

	''' <summary>
	''' The wait cursor is put on for the rebuild and the earlier cursor is restored afterwards, all
	''' under the same lock the Cursor setter uses.
	''' </summary>
	Sub DisplayNodes(ByVal piNodes As OSNodesTable)

		SyncLock Me

			Dim saveCursor As System.Windows.Forms.Cursor

			saveCursor = Me.Cursor
			Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

			UpdateNodesDisplay(piNodes)

			Me.Cursor = saveCursor
		End SyncLock

	End Sub

	''' <summary>
	''' Shows a single placeholder item with no Tag and no image, so selecting or double-clicking it
	''' yields no node.
	''' </summary>
	Sub DisplayBusyState()

		Dim lvItem As ListViewItem

		ClearList()

		lvItem = New ListViewItem
		With lvItem
			.Text = OSGlobal.TextPool("018", "Please wait, data is being loaded ...")
			.ImageIndex = -1
		End With
		mListView.Items.Add(lvItem)

	End Sub


	''' <summary>
	''' The prompt names the start button through its current text, passed as the substitution for
	''' the '&amp;1' mark in the default string.
	''' </summary>
	Private Sub DisplayInitialSearchState()

		Dim lvItem As ListViewItem

		ClearList()

		lvItem = New ListViewItem
		With lvItem
			.Text = OSGlobal.TextPool("107", "Enter search criteria above and press '&1'", New String() {btnStartSearch.Text})
			.ImageIndex = -1
		End With
		mListView.Items.Add(lvItem)

	End Sub

	''' <summary>
	''' With no parameters, the input field and options are cleared and the check boxes are set from
	''' the current display mode. Otherwise an empty search string selects advanced search and any
	''' other string selects basic search.
	''' </summary>
	Sub DisplaySearchParams(ByVal piSearchParams As OSSearchParams)

		' If new search params passed from outside (e.g. by a direct search via the app's menu),
		' display these params:

		If piSearchParams Is Nothing Then
			edtSearchString.Text = String.Empty
			UpdateSearchFlags()
			mSearchOptions.SelectedOptions = Nothing
		Else
			If piSearchParams.SearchString = "" Then
				' Changing the method runs EnableCurrentSearchMethod, which clears the search
				' string or resets the options and rewrites the check boxes; the values below are
				' therefore assigned after the switch so they are not wiped.
				CurrentSearchMethod = OSSearchMethod.Advanced
			Else
				CurrentSearchMethod = OSSearchMethod.Basic
			End If

			edtSearchString.Text = piSearchParams.SearchString
			chkSearchKey.Checked = piSearchParams.SearchInKey
			chkSearchDescription.Checked = piSearchParams.SearchInText
               mSearchOptions.SelectedOptions = piSearchParams.SearchOptions
		End If
		
	End Sub

	''' <summary>
	''' Suppressed while the list is being rebuilt or sorted. With MultiSelect off, the first
	''' selected item is the only one; a placeholder item reports Nothing because its Tag is null.
	''' </summary>
	Private Sub mListView_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles mListView.SelectedIndexChanged

		If mIsUpdating Then Exit Sub

		If mListView.SelectedItems.Count = 0 Then
			RaiseEvent SelectionChanged(Nothing)
			Exit Sub
		End If

		' funktioniert bei sort des ListView noch ? (sollte so sein):
           Dim lvItem As ListViewItem = mListView.SelectedItems(0)

           RaiseEvent SelectionChanged(CType(lvItem.Tag, OSNodeData))

	End Sub

	''' <summary>
	''' Double-clicks on empty space or on placeholder items raise nothing because no node is found.
	''' </summary>
	Private Sub mListView_DoubleClick(ByVal sender As Object, _
				ByVal e As EventArgs) Handles mListView.DoubleClick

		Dim lNode As OSNodeData

		lNode = SelectedNode()
		If lNode Is Nothing Then Exit Sub

		RaiseEvent DblClickOnNode(lNode)

	End Sub

	''' <summary>
	''' Clicking the sort column again flips the direction (None or Descending becomes Ascending,
	''' Ascending becomes Descending); any other column starts Ascending. The handler only asks the
	''' controller to change the sorting and does not sort the list itself.
	''' </summary>
	Private Sub mListView_ColumnClick(ByVal sender As Object, ByVal e As ColumnClickEventArgs) _
		Handles mListView.ColumnClick

		Dim lSortBy As OSNodeDataComponent
		Dim lSortOrder As SortOrder

		lSortBy = GetSortByFromColIndex(e.Column)

		If lSortBy = mSortBy Then
			' sort next in sequence
			Select Case mListView.Sorting
				Case SortOrder.None, SortOrder.Descending
					lSortOrder = SortOrder.Ascending
				Case SortOrder.Ascending
					lSortOrder = SortOrder.Descending
			End Select
		Else
			' sort ascending initially
			lSortOrder = SortOrder.Ascending
		End If

		mController.ChangeCurrentViewSorting(lSortBy, lSortOrder)

	End Sub

	' Inhibit drag & drop during editing the label
	Private Sub mListView_BeforeLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.LabelEditEventArgs) Handles mListView.BeforeLabelEdit
		' Full-row selection is switched off while a label is being edited and restored in
		' mListView_AfterLabelEdit.
		mListView.FullRowSelect = False
	End Sub

	''' <summary>
	''' Only a non-empty label that differs from the node's current text is sent for renaming; a
	''' cancelled edit gives a null label, which VB compares equal to "". On failure the messages go
	''' to the parent form, which must be an OSDialogForm, and the edit is cancelled so the old text
	''' stays.
	''' </summary>
	Private Sub mListView_AfterLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.LabelEditEventArgs) Handles mListView.AfterLabelEdit
		Dim lStrMessage As String
		Dim lMsgList As BExMsg.BExMessages = Nothing

		If e.Label <> "" AndAlso e.Label <> SelectedNode().Text Then
			If Not CmdRenameSelectedFolder(e.Label, lMsgList) Then
				lStrMessage = OSGlobal.TextPool("106", "Folder could not be renamed.")
				CType(Me.ParentForm, OSDialogForm).HandleMessages(lMsgList, lStrMessage)
				e.CancelEdit = True
			End If
		End If
		mListView.FullRowSelect = True
	End Sub

#Region " Search view events: "

	''' <summary>
	''' Searches all selectable sub-object types when the controller's selection is 'all', otherwise
	''' only the selected one. Advanced search passes the chosen options, basic search passes the
	''' string and the two scope flags.
	''' </summary>
	Private Sub btnStartSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStartSearch.Click

		' Nur, wenn Button aktiv ist, "Click" nur durch Keyboard emulieren!

		Dim lSearchParams As OSSearchParams
		Dim lSearchSubObjTypes() As BExObjectType

		If mController.SelectedSubObjTypeIsAll Then
			lSearchSubObjTypes = mController.Context.SelectableSubObjectTypes
		Else
			lSearchSubObjTypes = New BExObjectType() {mController.SelectedSubObjType}
		End If

		If mCurSearchMethod = OSSearchMethod.Advanced Then
			lSearchParams = New OSSearchParams(lSearchSubObjTypes, mSearchOptions.SelectedOptions)
		Else
			lSearchParams = New OSSearchParams(lSearchSubObjTypes, edtSearchString.Text, chkSearchKey.Checked, chkSearchDescription.Checked)
		End If

		RaiseEvent StartSearch(lSearchParams)

	End Sub

	''' <summary>
	''' Making the search button the form's AcceptButton lets Enter start the search once the user
	''' has typed.
	''' </summary>
	Private Sub edtSearchString_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles edtSearchString.TextChanged

		CheckStartButtonEnabling()

		' Press Enter = default command = start search:
		ParentForm.AcceptButton = btnStartSearch

	End Sub

	Private Sub chkSearchKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSearchKey.Click

		CheckStartButtonEnabling()

	End Sub

	Private Sub chkSearchDescription_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSearchDescription.Click

		CheckStartButtonEnabling()

	End Sub

#End Region

#Region " Splitter events: "

	''' <summary>
	''' The 3D border shows the splitter is being dragged; MouseUp removes it and ends the drag.
	''' </summary>
	Private Sub splSplitter_MouseDown(ByVal sender As Object, _
			ByVal e As System.Windows.Forms.MouseEventArgs) Handles splSplitter.MouseDown

		mSplitterMove = True
		splSplitter.BorderStyle = BorderStyle.Fixed3D

	End Sub

	Private Sub splSplitter_MouseUp(ByVal sender As Object, _
			ByVal e As System.Windows.Forms.MouseEventArgs) Handles splSplitter.MouseUp

		mSplitterMove = False
		splSplitter.BorderStyle = BorderStyle.None

	End Sub

	''' <summary>
	''' e.X is the offset from the splitter, so it is added to the list width. Example: list 300 in
	''' a 600 area with e.X = 20 gives 320 and a share of about 0.533, which later area resizes
	''' keep.
	''' </summary>
	Private Sub splSplitter_MouseMove(ByVal sender As Object, _
			ByVal e As System.Windows.Forms.MouseEventArgs) Handles splSplitter.MouseMove

		If mSplitterMove Then
			If e.X <> 0 Then
				mListView.Width = mListView.Width + e.X
				mListWidthShare = mListView.Width / pnlNodeInfoArea.Width
				RealignPropArea()
			End If
		End If

	End Sub

#End Region

	''' <summary>
	''' Index 1 exists only when the object type supports advanced search. Setting the property to
	''' the current method returns at once, which stops the loop when EnableCurrentSearchMethod
	''' writes SelectedIndex back.
	''' </summary>
	Private Sub cbxSearchMethod_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxSearchMethod.SelectedIndexChanged

		If cbxSearchMethod.SelectedIndex = 1 Then
			CurrentSearchMethod = OSSearchMethod.Advanced
		Else
			CurrentSearchMethod = OSSearchMethod.Basic
		End If

	End Sub

	Private Sub mSearchOptions_OptionsChanged() Handles mSearchOptions.OptionsChanged

		CheckStartButtonEnabling()

		' Press Enter = default command = start search:
		ParentForm.AcceptButton = btnStartSearch

	End Sub

	''' <summary>
	''' Runs once from the constructor and does not touch the controller; controller-dependent setup
	''' happens in Reset and InitSearchView.
	''' </summary>
	Private Sub Init()

		mListView.SmallImageList = BExSharedImageList.SmallImageList
		' The control sorts the list through its own Compare implementation; PerformSorting
		' removes it again while no sort column or direction is set.
		mListView.ListViewItemSorter = Me

		mSearchViewEnabled = False
		mPropViewEnabled = False
		mCurSearchMethod = OSSearchMethod.Basic
		mView = OSListView.Details
		mShowInfoProv = False

		With mListView
			' Hides the search panel at start; this call is independent of the With block around
			' it.
			EnableSearchView(False)
			.View = View.Details
			.MultiSelect = False
			.HideSelection = False

		End With

		pnlNodeInfoArea.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right

		mSortBy = OSNodeDataComponent.None
		mSortOrder = SortOrder.None

		txtProps.ReadOnly = True

	End Sub

	Private Sub InitSearchViewTexts()
		lblSearchMethod.Text = OSGlobal.TextPool("083", "Search Method")
		btnStartSearch.Text = OSGlobal.TextPool("051", "Search")
		chkSearchDescription.Text = OSGlobal.TextPool("086", "Search in Description")
		chkSearchKey.Text = OSGlobal.TextPool("087", "Search in Technical Name")
		edtSearchString.AccessibleName = OSGlobal.TextPool("108", "Search String")
		txtProps.AccessibleName = OSGlobal.TextPool("109", "Properties")
	End Sub

	''' <summary>
	''' Each property with a text or key becomes one line of label, colon and value; the text wins
	''' over the key. Example: text 'Owner ' gives 'Owner: value', while 'Owner:' keeps its own
	''' colon. Properties with neither text nor key are skipped.
	''' </summary>
	Private Function GetPropertiesString(ByVal piProps As OSParameterList) As String

		Dim lProp As OSParameter
		Dim lTotalString As String = ""

		For Each lProp In piProps
			If lProp.Text <> "" OrElse lProp.Key <> "" Then
				If lProp.Text <> "" Then
					lTotalString = lTotalString & lProp.Text.TrimEnd
				ElseIf lProp.Key <> "" Then
					lTotalString = lTotalString & lProp.Key.TrimEnd
				End If
				If lTotalString.Substring(lTotalString.Length - 1, 1) <> ":" Then lTotalString = lTotalString & ":"
				lTotalString = lTotalString & " " & lProp.ValueAsString() & Environment.NewLine
			End If
		Next

		GetPropertiesString = lTotalString

	End Function


	''' <summary>
	''' With no general properties the pane is emptied even if custom properties exist; custom
	''' properties follow the general ones after a blank line.
	''' </summary>
	Sub UpdatePropertiesDisplay(ByVal piGeneralProps As OSParameterList, ByVal piCustomProps As OSParameterList)

		Dim lTotalString As String

		If piGeneralProps Is Nothing OrElse piGeneralProps.Count = 0 Then
			lTotalString = ""
		Else
			lTotalString = OSGlobal.TextPool("081", "Properties:") & Environment.NewLine & Environment.NewLine
			lTotalString = lTotalString & GetPropertiesString(piGeneralProps)
			If Not piCustomProps Is Nothing AndAlso piCustomProps.Count > 0 Then
				lTotalString = lTotalString & Environment.NewLine & GetPropertiesString(piCustomProps)
			End If
		End If

		txtProps.Text = lTotalString

	End Sub

	''' <summary>
	''' Refreshes the texts of the current items in place (no rebuild, no change of selection) and
	''' then re-applies the current sort order.
	''' </summary>
	Sub UpdateDisplay()

		UpdateNodesDisplay(mNodes, False)
		PerformSorting()

	End Sub

	''' <summary>
	''' Only nodes passing MatchesCurrentSubObjType become items, so the array may be shorter than
	''' the table or empty.
	''' </summary>
	Private Function Nodes2Items(ByVal piNodes As OSNodesTable) As ListViewItem()

		Dim lNode As OSNodeData
		Dim lViewItem As ListViewItem
		Dim I As Integer

		If piNodes Is Nothing OrElse piNodes.Count = 0 Then
			Return (New ListViewItem() {})
		End If

		' Erzeugt einen Array mit allen ListViewItems passend zu
		Dim lViewItemColl As New ArrayList(piNodes.Count)
		For Each lNode In piNodes
			If MatchesCurrentSubObjType(lNode) Then
				lViewItem = CreateListViewItemFromNodeData(lNode)
				lViewItemColl.Add(lViewItem)
			End If
		Next lNode

		Dim lItemsArray(lViewItemColl.Count - 1) As ListViewItem
		For I = 1 To lViewItemColl.Count
			lItemsArray.SetValue(lViewItemColl(I - 1), I - 1)
		Next

		Return lItemsArray

	End Function

	''' <summary>
	''' A different table always forces a full rebuild; for the same table, piClearNodes chooses
	''' between rebuilding and refreshing the item texts in place. An empty result shows the
	''' nothing-found item.
	''' </summary>
	Private Sub UpdateNodesDisplay(ByVal piNodes As OSNodesTable, Optional ByVal piClearNodes As Boolean = True)

		Dim lListViewItem As ListViewItem
		Dim lClearNodes As Boolean

		If piNodes Is mNodes Then
			lClearNodes = piClearNodes
		Else
			mNodes = piNodes
			lClearNodes = True
		End If

		mIsUpdating = True	' temporarily disable SelectedItemChanged event

		mListView.BeginUpdate()

		If lClearNodes Then
			ClearList()

			Dim lLVItems() As ListViewItem = Nodes2Items(mNodes)
			If lLVItems.Length > 0 Then
				mListView.Items.AddRange(lLVItems)		' much faster than looping for Items.Add!
			Else
				lListViewItem = CreateNothingFoundItem()
				mListView.Items.Add(lListViewItem)
			End If
		Else
			For Each lListViewItem In mListView.Items
				UpdateListViewItem(lListViewItem)
			Next
		End If

		' Only calls that ask for clearing select the first item, so in-place refreshes from
		' UpdateDisplay leave the selection alone. Because mIsUpdating is set, this selection
		' raises no SelectionChanged.
		If piClearNodes AndAlso mListView.Items.Count > 0 Then
			lListViewItem = mListView.Items(0)
			lListViewItem.Selected = True
		End If

		mListView.EndUpdate()

		mIsUpdating = False

	End Sub


	''' <summary>
	''' Folders always pass. Other nodes pass when the filter is 'all', when their type equals the
	''' filter, or when IsSubObjectType counts their type under the filter.
	''' </summary>
	Private Function MatchesCurrentSubObjType(ByVal piNodeData As OSNodeData) As Boolean
		Dim lNode As OSNodeData
		Dim lSubObjType As BExObjectType
		Dim lCurSubObjType As BExObjectType

		lNode = piNodeData

		If lNode.IsFolder Then Return True
		lSubObjType = lNode.ObjType

		lCurSubObjType = mController.SelectedSubObjType
		If lCurSubObjType = BExObjectType.ObjTypeAll Then
			Return True
		ElseIf lSubObjType = lCurSubObjType Then
			Return True
		ElseIf IsSubObjectType(lSubObjType, lCurSubObjType) Then
			Return True
		Else
			Return False
		End If
	End Function


	''' <summary>
	''' Web templates and portals are shown under a web analyzer filter, and portals under a web
	''' template filter; every other pair returns False.
	''' </summary>
	Private Function IsSubObjectType(ByVal piType1 As BExObjectType, ByVal piType2 As BExObjectType) As Boolean

		If piType2 = BExObjectType.ObjTypeWebAnalyzer Then
			If piType1 = BExObjectType.ObjTypeWebTemplate OrElse piType1 = BExObjectType.ObjTypePortal Then
				Return True
			End If
		ElseIf piType2 = BExObjectType.ObjTypeWebTemplate Then
			If piType1 = BExObjectType.ObjTypePortal Then
				Return True
			End If
		End If

		Return False

	End Function


#Region " NothingFoundItem: "

	Private Function CreateNothingFoundItem() As ListViewItem

		Dim lvItem As ListViewItem

		lvItem = New ListViewItem
		With lvItem
			.Text = OSGlobal.TextPool("019", "No Objects Found.")
			.ImageIndex = -1
			.Tag = Nothing
		End With

		CreateNothingFoundItem = lvItem

	End Function

	''' <summary>
	''' Recognises the placeholder by its null Tag, missing image and nothing-found text together.
	''' The busy and initial-search items share the null Tag and missing image but carry other text,
	''' so they do not match.
	''' </summary>
	Private Function IsNothingFoundItem(ByVal piLVItem As ListViewItem) As Boolean

		If piLVItem Is Nothing Then
			Return False
		End If

		If piLVItem.Tag Is Nothing AndAlso _
				piLVItem.ImageIndex = -1 AndAlso _
				piLVItem.Text = OSGlobal.TextPool("019", "No Objects Found.") Then
			Return True
		Else
			Return False
		End If

	End Function

#End Region

	''' <summary>
	''' Folders use a type-specific folder icon, or the generic one for an unknown type; objects use
	''' the sub-type icon when it is known and differs from the main type. The empty sub-items are
	''' created here so UpdateListViewItem can fill sub-items 1 and 2 by index.
	''' </summary>
	Private Function CreateListViewItemFromNodeData(ByVal pNodeData As OSNodeData) As ListViewItem

		Dim lvItem As ListViewItem

		lvItem = New ListViewItem
		With lvItem
			If pNodeData.IsFolder Then
				If pNodeData.ObjType <> BExObjectType.ObjTypeUnknown Then
					.ImageIndex = OSGlobal.GetFolderObjectLocalImageIndex(pNodeData.ObjType)
				Else
					.ImageIndex = BExSharedImageList.ImagePosition.Folder
				End If
			Else		' no folder
				.ImageIndex = OSGlobal.GetObjectTypeLocalImageIndex(pNodeData.ObjType)
				If pNodeData.SubObjType <> BExObjectType.ObjTypeUnknown AndAlso _
				   pNodeData.SubObjType <> pNodeData.ObjType Then
					.ImageIndex = OSGlobal.GetObjectTypeLocalImageIndex(pNodeData.SubObjType)
				End If
			End If
			If mController.ObjTypeInfo.HasAttribute Then
				.SubItems.Add("")
			End If

               .SubItems.Add("")

			.Tag = pNodeData											' to map from lvItem back to node !
		End With
		UpdateListViewItem(lvItem)

		Return lvItem

	End Function

	''' <summary>
	''' Placeholder items with no Tag are left untouched. With attributes, sub-item 1 holds the
	''' attribute and 2 the last-changed text; without, sub-item 1 holds the last-changed text.
	''' </summary>
	Private Sub UpdateListViewItem(ByVal piViewItem As ListViewItem)

		Dim lNode As OSNodeData

		lNode = CType(piViewItem.Tag, OSNodeData)

		With piViewItem

			If lNode Is Nothing Then
				Exit Sub
			End If

			If Not lNode Is Nothing Then

				.Text = OSGlobal.GetNodeDisplayText(lNode, OSNodeDataComponent.ObjectSelf, mController.CurrentDisplay)

                   If mController.ObjTypeInfo.HasAttribute Then
                       If Not lNode Is Nothing Then
                           .SubItems.Item(1).Text = OSGlobal.GetNodeDisplayText(lNode, OSNodeDataComponent.Attribute, mController.CurrentDisplay)
                           .SubItems.Item(2).Text = OSGlobal.GetNodeDisplayText(lNode, OSNodeDataComponent.LastChanged, mController.CurrentDisplay)
                       End If
                   Else
                       .SubItems.Item(1).Text = OSGlobal.GetNodeDisplayText(lNode, OSNodeDataComponent.LastChanged, mController.CurrentDisplay)
                   End If

			End If

		End With

	End Sub

	''' <summary>
	''' Loads the controller's current search attributes into the advanced search options.
	''' </summary>
	Sub UpdateSearchAttributes()
		mSearchOptions.SetAttributes(mController.CurrentSearchAttributes)
	End Sub

	''' <summary>
	''' Passing the stored table with the default clear flag rebuilds the list, so the new
	''' sub-object type filter in Nodes2Items is applied.
	''' </summary>
	Sub FilterNodesByObjectType()
		' take over the current node table and update the list view
		UpdateNodesDisplay(mNodes)
	End Sub

	''' <summary>
	''' Both search panels share one position just below the search string field. The key check box
	''' and the description check box are usable only for object types with a technical name.
	''' </summary>
	Private Sub InitSearchView()
		'
		' Always start with the same settings:
		'
		pnlAdvancedSearch.Top = edtSearchString.Top + edtSearchString.Height + 18
		With pnlBasicSearch
			.Top = pnlAdvancedSearch.Top
			.Width = pnlAdvancedSearch.Width
		End With
		mCurSearchMethod = OSSearchMethod.Basic

		If mController.ObjTypeInfo.HasTechName Then
			' select "Search in Key" visible + enabled + checked:
			chkSearchKey.Visible = True
			chkSearchKey.Enabled = True
			chkSearchDescription.Enabled = True
		Else
			' select "Search in Key" invisible + disabled + unchecked:
			chkSearchKey.Visible = False
			chkSearchKey.Enabled = False
			chkSearchDescription.Enabled = False
		End If

		InitSearchViewTexts()

		With cbxSearchMethod
			.Items.Clear()
			.Items.Add(OSGlobal.TextPool("084", "Search in Names"))
			If mController.ObjTypeInfo.SupportsAdvancedSearch Then
				.Items.Add(OSGlobal.TextPool("085", "Extended Search in Attributes"))

				' get attributes based on selected objtype
                   mSearchOptions.Init(BExObjectType.ObjTypeCompoundAttribute) ' = compound attributes + ic-objects
                   ' Attributes are loaded only when advanced search is offered, and the advanced
                   ' panel takes the height of the options control.
                   UpdateSearchAttributes()

				' set proper height for selected InfoProvider
				pnlAdvancedSearch.Height = mSearchOptions.Height
			End If
			' Setting index 0 fires cbxSearchMethod_SelectedIndexChanged, which sees Basic already
			' set and does nothing; the combo is enabled only when a second method exists.
			.SelectedIndex = 0
			.Enabled = .Items.Count > 1
		End With

		EnableCurrentSearchMethod()
		CheckStartButtonEnabling()

	End Sub

	''' <summary>
	''' With a technical name, the key is searched unless only text is displayed and the description
	''' unless only keys are displayed. Without one, only the description is searched.
	''' </summary>
	Private Sub UpdateSearchFlags()

		If mController.ObjTypeInfo.HasTechName Then
			' enable edit of "search in long text" and "search in key":
			chkSearchKey.Checked = mController.CurrentDisplay <> OSDisplayType.TextOnly
			chkSearchDescription.Checked = (mController.CurrentDisplay <> OSDisplayType.KeyOnly)
		Else
			' set "search in long text" and "search in key" for object w/o key:
			chkSearchKey.Checked = False
			chkSearchDescription.Checked = True
		End If

	End Sub


	''' <summary>
	''' Re-sorts only when column or direction actually changes.
	''' </summary>
	Sub UpdateSorting(ByVal piSortBy As OSNodeDataComponent, ByVal piSortOrder As SortOrder)
		If mSortBy <> piSortBy OrElse mSortOrder <> piSortOrder Then
			mSortBy = piSortBy
			mSortOrder = piSortOrder
			PerformSorting()
		End If
	End Sub

	''' <summary>
	''' Column 1 is the last-changed column in the two-column layout and the attribute column in the
	''' three-column layout.
	''' </summary>
	Private Function GetSortByFromColIndex(ByVal piColIndex As Integer) As OSNodeDataComponent

		Select Case piColIndex
			Case 0
				Return OSNodeDataComponent.ObjectSelf
			Case 1
				If mListView.Columns.Count <= 2 Then
					Return OSNodeDataComponent.LastChanged
				Else
					Return OSNodeDataComponent.Attribute
				End If
			Case 2
				Return OSNodeDataComponent.LastChanged
		End Select

	End Function

	Private Function SelectedNode() As OSNodeData
		Dim lvItem As ListViewItem

		lvItem = SelectedListItem()
		If lvItem Is Nothing Then
			Return Nothing
		Else
			Return CType(lvItem.Tag, OSNodeData)
		End If
	End Function

	Private Function SelectedListItem() As ListViewItem
		If mListView.SelectedItems.Count = 0 Then
			Return Nothing
		Else
			Return mListView.SelectedItems(0)
		End If
	End Function

	''' <summary>
	''' Either value being None turns the custom comparer off; otherwise the list's Sorting is set
	''' before Sort so Compare, which reads Sorting, gets the right direction.
	''' </summary>
	Private Sub PerformSorting()

		mIsUpdating = True		' inhibit selection changed notification

		If mSortBy = OSNodeDataComponent.None Or mSortOrder = SortOrder.None Then
			mListView.ListViewItemSorter = Nothing
		Else
			mListView.ListViewItemSorter = Me
			mListView.Sorting = mSortOrder
		End If

		mListView.Sort()		' Sort according to Sorting property

		mIsUpdating = False

	End Sub

	''' <summary>
	''' The setter returns at once when nothing changes; otherwise it swaps the search panels and
	''' rechecks the start button.
	''' </summary>
	Private Property CurrentSearchMethod() As OSSearchMethod
		Get
			Return mCurSearchMethod
		End Get

		Set(ByVal Value As OSSearchMethod)
			If Value = mCurSearchMethod Then Exit Property
			mCurSearchMethod = Value
			EnableCurrentSearchMethod()
			CheckStartButtonEnabling()
		End Set
	End Property

	Private Sub ClearList()
		mListView.BeginUpdate()
		mListView.SelectedItems.Clear()
		mListView.Items.Clear()
		mListView.EndUpdate()
	End Sub

	''' <summary>
	''' Switching to basic clears the search string and switching to advanced resets the options, so
	''' no input carries over between methods. The bottom search panel is placed 6 pixels below the
	''' visible panel, the search panel grows to hold it, and the list area moves down by
	''' ResizeNodesPane.
	''' </summary>
	Private Sub EnableCurrentSearchMethod()

		Dim pnlVisible As System.Windows.Forms.Panel

		If mCurSearchMethod = OSSearchMethod.Basic Then
			pnlVisible = pnlBasicSearch

			' Ensure empty input on switch back to "basic search":
			edtSearchString.Text = ""
		Else
			pnlVisible = pnlAdvancedSearch

			' Reset search options on switching method to advanced:
			mSearchOptions.Reset()
		End If

		pnlAdvancedSearch.Visible = (mCurSearchMethod = OSSearchMethod.Advanced)
		pnlBasicSearch.Visible = Not pnlAdvancedSearch.Visible

		pnlBottomSearch.Top = pnlVisible.Bottom + 6
		mSearchPanel.Height = pnlBottomSearch.Top + pnlBottomSearch.Height + 6
		ResizeNodesPane()

		' Writing the combo index fires its handler, which finds the method already set and
		' returns.
		If CurrentSearchMethod = OSSearchMethod.Advanced Then
			cbxSearchMethod.SelectedIndex = 1
		Else
			cbxSearchMethod.SelectedIndex = 0
		End If

		UpdateSearchFlags()
		FocusSearchInputField()
	End Sub

#End Region ' Private methods

	''' <summary>
	''' Items are compared by node data in their Tag, so it assumes no placeholder items are being
	''' sorted. By name, folders come before objects and names are compared as text; by last
	''' changed, nodes with an initial date come first. The whole result is negated for descending
	''' order, so folders and initial dates then come last.
	''' </summary>
	Private Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare

		Dim lr As Integer
		Dim lvItem1 As ListViewItem
		Dim lvItem2 As ListViewItem
		Dim lNode1 As OSNodeData
		Dim lNode2 As OSNodeData

		lvItem1 = CType(x, ListViewItem)
		lvItem2 = CType(y, ListViewItem)

		lNode1 = CType(lvItem1.Tag, OSNodeData)
		lNode2 = CType(lvItem2.Tag, OSNodeData)

		Select Case mSortBy
			Case OSNodeDataComponent.ObjectSelf
				If lNode1.IsFolder = lNode2.IsFolder Then
					lr = lvItem1.Text.CompareTo(lvItem2.Text)
				ElseIf lNode1.IsFolder And Not lNode2.IsFolder Then
					lr = -1
				Else
					lr = 1
				End If
			Case OSNodeDataComponent.Attribute
				lr = lvItem1.SubItems(1).Text.CompareTo(lvItem2.SubItems(1).Text)
			Case OSNodeDataComponent.LastChanged
				If lNode1.LastChangedIsInitial = lNode2.LastChangedIsInitial Then
					lr = lNode1.LastChanged.CompareTo(lNode2.LastChanged)
				ElseIf lNode1.LastChangedIsInitial And Not lNode2.LastChangedIsInitial Then
					lr = -1
				Else
					lr = 1
				End If
		End Select
		If mListView.Sorting = SortOrder.Descending Then
			lr = lr * -1
		End If

		Compare = lr

	End Function

	''' <summary>
	''' Basic search needs a non-empty string and at least one scope check box; advanced search
	''' needs at least one selected option.
	''' </summary>
	Private Sub CheckStartButtonEnabling()

		If mCurSearchMethod = OSSearchMethod.Basic Then
			btnStartSearch.Enabled = (edtSearchString.Text <> "" AndAlso (chkSearchDescription.Checked Or chkSearchKey.Checked))
		Else
			btnStartSearch.Enabled = (mSearchOptions.SelectedOptions.Count > 0)
		End If

	End Sub

	''' <summary>
	''' Columns are created at design widths that ResizeColumns later scales to the list width.
	''' </summary>
	Private Sub AddColumns()
		With mListView.Columns

			.Clear()

               ' Create Columns with minimal Values
               If Me.mShowInfoProv Then ' Attribute is Available and should be shown
                   .Add(OSGlobal.TextPool("068", "Name"), Convert.ToInt16((mcAllColsWidth - mcLastChangedColWidth) * 0.6), HorizontalAlignment.Left)
                   .Add(OSGlobal.TextPool("020", "Info Provider"), Convert.ToInt16((mcAllColsWidth - mcLastChangedColWidth) * 0.4), HorizontalAlignment.Left)
                   .Add(OSGlobal.TextPool("021", "Last Changed"), mcLastChangedColWidth, HorizontalAlignment.Left)
               Else                                         ' Attibute not supported or shouldn't be shown
                   .Add(OSGlobal.TextPool("068", "Name"), 350, HorizontalAlignment.Left)
                   .Add(OSGlobal.TextPool("021", "Last Changed"), mcLastChangedColWidth, HorizontalAlignment.Left)
               End If

		End With
	End Sub

	''' <summary>
	''' Three columns keep the ratio of the first two and give them the width left after the
	''' last-changed column and 6 pixels. Example: list 500 with columns 210 and 140 leaves 384,
	''' giving 230 and 154. Two columns give the name 384 and the last-changed column 110.
	''' </summary>
	Private Sub ResizeColumns()
		' mListView.Columns.Count can also be zero
		If mListView.Columns.Count <> 0 Then

			Dim lw As Integer

			If mShowInfoProv Then

				' get width of first two cols
				lw = mListView.Columns(0).Width + mListView.Columns(1).Width

				' calculate colwith in percent of total width and convert it to the number
				mListView.Columns(0).Width = Convert.ToInt16(((mListView.Width - mcLastChangedColWidth - 6) * mListView.Columns(0).Width) / lw)
				mListView.Columns(1).Width = Convert.ToInt16(((mListView.Width - mcLastChangedColWidth - 6) * mListView.Columns(1).Width) / lw)
				mListView.Columns(2).Width = mcLastChangedColWidth

			Else

				mListView.Columns(0).Width = mListView.Width - 6 - mcLastChangedColWidth
				mListView.Columns(1).Width = mcLastChangedColWidth

			End If

		End If
	End Sub

	''' <summary>
	''' The node area sits 6 pixels below the visible search panel, or at the top when it is hidden,
	''' and fills the rest of the control's height.
	''' </summary>
	Private Sub ResizeNodesPane()
           With pnlNodeInfoArea
               If mSearchPanel.Visible Then
                   .Top = mSearchPanel.Height + 6
               Else
                   .Top = 0
               End If
               .Height = Me.Height - .Top
           End With

	End Sub

	''' <summary>
	''' The selected node is renamed through the controller; messages come back in peMsgList for
	''' mListView_AfterLabelEdit to show.
	''' </summary>
	Private Function CmdRenameSelectedFolder(ByVal piNewName As String, ByRef peMsgList As BExMsg.BExMessages) As Boolean

		Return mController.RenameFolder(SelectedNode(), piNewName, peMsgList)

	End Function

#Region " Constructors: "

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		' Initialize instance member variables:
		Init()

	End Sub

#End Region

   End Class
