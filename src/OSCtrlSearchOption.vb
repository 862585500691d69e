' Presents one search criterion as a combo box of attributes beside a value edit box, with a
' period-picker button that is shown only for date-typed attributes. The owner assigns the
' attribute list through Attributes and reads or writes the criterion through
' SelectedAttributeValue, which turns the typed text into an attribute value. Changing the
' attribute re-lays out the edit box, clears the text and raises OptionChanged, and every text
' change raises OptionChanged as well. For date attributes the text is checked as a date selection
' when the edit box loses focus. The button opens a reused range editor that writes its result
' back into the text.
Imports System.Windows.Forms
Imports System.Drawing
Imports dramevel.bi.et.common

Friend Class OSCtrlSearchOption
	
	Inherits System.Windows.Forms.UserControl

#Region "Data"

    ''' <summary>
    ''' Fixed layout values: the gap between the combo box and the edit box, the fixed row height,
    ''' and the share of the remaining width that goes to the combo box.
    ''' </summary>
    Private Const gcHSpace As Integer = 8
    Private Const gcHeight As Integer = 21
    Private Const gcRatio As Double = 0.5

    Private mAttributes As OSAttributeList
    ''' <summary>
    ''' Created on the first click of the value-help button and reused for later clicks.
    ''' </summary>
    Private mDateEditForm As OSFormDateRangeEdit

#End Region

#Region "Events"

    ''' <summary>
    ''' Raised on every attribute switch and every text change, including changes made by the
    ''' property setters.
    ''' </summary>
    Public Event OptionChanged()

#End Region

#Region "Properties"

    ''' <summary>
    ''' Returns Nothing when no attribute is chosen, when a date text fails to parse or parses to an
    ''' initial selection, or when a non-date text is empty. Any exception from parsing is swallowed
    ''' here, not only syntax errors.
    ''' </summary>
    Public Property SelectedAttributeValue() As OSAttributeValue
        Get
            Dim lAttribute As OSAttribute
            Dim lDateVal As OSDateSelection
            Dim lTextVal As String
            Dim lValue As OSAttributeValue

            lAttribute = Me.SelectedAttribute
            lDateVal = Nothing
            lValue = Nothing
            lTextVal = edtText.Text

            If lAttribute Is Nothing Then
                Return Nothing
            End If

            If lAttribute.ValueType = OSSearchAttrType.DateVal Then
                Try
                    lDateVal = OSDateSelection.CreateFromString(lTextVal)
                Catch ex As Exception
                    lDateVal = Nothing
                End Try

                If (Not lDateVal Is Nothing) AndAlso (Not lDateVal.IsInitial()) Then
                    lValue = New OSAttributeValue(lAttribute, lDateVal)
                End If
            Else
                If lTextVal <> "" Then
                    lValue = New OSAttributeValue(lAttribute, lTextVal)
                End If
            End If

            Return lValue
        End Get
        Set(ByVal pValue As OSAttributeValue)
            ' The value is shown only when it is non-initial and its attribute object is one of
            ' the combo items, matched by reference; otherwise the row is cleared. Selecting an
            ' item runs the attribute-change handler, which empties the text, so the text is
            ' written afterward.
            If (Not pValue Is Nothing) AndAlso (Not pValue.ValueIsInitial()) AndAlso Me.SelectAttribute(pValue.Attribute) Then
                ' Called directly as well, since reselecting the item that is already selected
                ' raises no change event.
                Me.UpdateFieldType()
                Me.edtText.Text = pValue.ValueAsString()
            Else
                cbxAttribute.SelectedIndex = -1
                Me.UpdateFieldType()
                edtText.Text = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns True after selecting the first combo item that is the same object as piAttribute;
    ''' equal but distinct objects do not match.
    ''' </summary>
    Private Function SelectAttribute(ByVal piAttribute As OSAttribute) As Boolean
        Dim lAttr As OSAttribute

        For Each lAttr In cbxAttribute.Items
            If lAttr Is piAttribute Then
                cbxAttribute.SelectedItem = lAttr
                Return True
            End If
        Next
        Return False
    End Function

    Public Property Attributes() As OSAttributeList
        Get
            Return mAttributes
        End Get
        Set(ByVal piAttributes As OSAttributeList)
            Dim lSearchOption As OSAttributeValue

            ' Assigning the same list again leaves the items, the selection and the text
            ' untouched.
            If (mAttributes Is piAttributes) Then
                Exit Property
            End If

            mAttributes = piAttributes
            ' Read before the items are cleared, which drops the selection, and reapplied
            ' afterward. It survives only if the new list holds the same attribute object;
            ' otherwise the row ends up cleared.
            lSearchOption = Me.SelectedAttributeValue
            With cbxAttribute
                .BeginUpdate()
                .Items.Clear()
                If (Not mAttributes Is Nothing) Then
                    Dim lAttribute As OSAttribute
                    For Each lAttribute In mAttributes
                        .Items.Add(lAttribute)
                    Next
                End If
                .EndUpdate()
            End With
            Me.SelectedAttributeValue = lSearchOption
        End Set
    End Property

    Private ReadOnly Property SelectedAttribute() As OSAttribute
        Get
            If cbxAttribute.SelectedItem Is Nothing Then
                Return Nothing
            Else
                Return CType(cbxAttribute.SelectedItem, OSAttribute)
            End If
        End Get
    End Property

#End Region

#Region "Private methods"

    Private Function GetStringValue() As String
        Return edtText.Text
    End Function

    ''' <summary>
    ''' Works like the SelectedAttributeValue getter but for any attribute and text, and it keeps a
    ''' parsed date selection even when that selection is initial.
    ''' </summary>
    Private Function GetAttributeValue(ByVal piAttribute As OSAttribute, ByVal piString As String) As OSAttributeValue
        Dim lDateVal As OSDateSelection
        Dim lValue As OSAttributeValue = Nothing

        If piAttribute.ValueType = OSSearchAttrType.DateVal Then
            Try
                lDateVal = OSDateSelection.CreateFromString(piString)
            Catch ex As Exception
                lDateVal = Nothing
            End Try
            If (Not lDateVal Is Nothing) Then
                lValue = New OSAttributeValue(piAttribute, lDateVal)
            End If
        Else
            If piString <> "" Then
                lValue = New OSAttributeValue(piAttribute, piString)
            End If
        End If

        Return lValue
    End Function

    Private Sub Init(ByVal piPos As Integer)
        btnValueHelp.ImageList = BExSharedImageList.SmallImageList
        btnValueHelp.ImageIndex = 13
        btnValueHelp.Visible = False

        edtText.Top = 0

        ' Accessible names carry the row position, so with piPos 2 the combo name ends in " 2",
        ' and the button and edit-box names extend the combo name.
        cbxAttribute.AccessibleName = OSGlobal.TextPool("112", "Attribut") & " " & piPos.ToString
        btnValueHelp.AccessibleName = cbxAttribute.AccessibleName & " " & OSGlobal.TextPool("114", "Select a Period")

        'Clear the edit field and set the type correctly...
        Me.UpdateFieldType()
    End Sub

    ''' <summary>
    ''' The steps run in this order: the layout follows the new type, the old text is dropped so it
    ''' is never read against the new attribute, and only then are listeners told.
    ''' </summary>
    Private Sub OnAttributeChange()
        UpdateFieldType()
        ResetFieldValue()
        RaiseEvent OptionChanged()
    End Sub

    Private Sub OnValueChange()
        RaiseEvent OptionChanged()
    End Sub

    Private Sub OnValueHelpClicked()
        ' The form is created only once and keeps its state between clicks.
        If Me.mDateEditForm Is Nothing Then
            mDateEditForm = New OSFormDateRangeEdit
        End If

        With edtText
            ' Screen point one pixel below the bottom-left corner of the edit box; the editor gets
            ' the width from the edit box's left edge to the control's right edge.
            Dim lLocation As Point = Me.PointToScreen(New Point(.Left, .Bottom + 1))

            'Start edit as membervalue selection form...
            Try
                ' Only OSSyntaxException is caught here; any other exception from parsing leaves
                ' the click handler.
                mDateEditForm.DateSelection = OSDateSelection.CreateFromString(edtText.Text)
            Catch ex As OSSyntaxException
                ' Text that is no period opens the form with an empty selection.
                mDateEditForm.DateSelection = Nothing
            End Try
            ' When Run returns True, the chosen period is written back as text, which raises
            ' TextChanged and so OptionChanged.
            If (mDateEditForm.Run(lLocation, Me.Width - .Left)) Then
                .Text = mDateEditForm.DateSelection.ToString()
            End If
        End With

    End Sub

    Private Sub UpdateFieldType()
        Dim lAttribute As OSAttribute
        
        lAttribute = Me.SelectedAttribute
        ' Date attributes enable the button and shrink the edit box by the button's width so the
        ' button fits to its right. Other attributes hide the button, let the edit box run to the
        ' right edge, and enable the edit box only when an attribute is chosen.
        If (Not lAttribute Is Nothing) AndAlso (lAttribute.ValueType = OSSearchAttrType.DateVal) Then
            edtText.Enabled = True
            btnValueHelp.Enabled = True

            'Format UX for Date select type...
            edtText.Width = Me.Width - edtText.Left - btnValueHelp.Width
            btnValueHelp.Visible = True

            edtText.AccessibleName = cbxAttribute.AccessibleName & " " & OSGlobal.TextPool("115", "Value (Type: Period)")
        Else
            edtText.Enabled = (Not lAttribute Is Nothing)
            btnValueHelp.Enabled = False
            edtText.Width = Me.Width - edtText.Left

            'Format UX for String type...
            btnValueHelp.Visible = False

            edtText.AccessibleName = cbxAttribute.AccessibleName & " " & OSGlobal.TextPool("116", "Value (Type: String)")
        End If
    End Sub

    Private Sub ResetFieldValue()
        edtText.Text = ""
    End Sub

#End Region

#Region "Constructor"

    Public Sub New(ByVal piPos As Integer)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Init(piPos)
    End Sub

#End Region

#Region "Control events"

    Private Sub OSCtrlSearchOption_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Dim lCbxWidth As Integer

        ' Example: with Width 208, the combo box gets (208 - 8) * 0.5 = 100, and the edit box
        ' starts at 108 and is 100 wide.
        lCbxWidth = Convert.ToInt32((Me.Width - gcHSpace) * gcRatio)
        cbxAttribute.Width = lCbxWidth
        edtText.Left = cbxAttribute.Width + gcHSpace
        edtText.Width = Me.Width - gcHSpace - cbxAttribute.Width

        Me.Height = gcHeight 'as it goes off screen if it is 3 lines...
    End Sub

#Region "Attribute XBox (Combobox)"

    Private Sub cbxAttribute_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbxAttribute.SelectedValueChanged
        OnAttributeChange()
    End Sub

#End Region

#Region "Value Help button"

    Private Sub btnValueHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnValueHelp.Click
        OnValueHelpClicked()
    End Sub
#End Region

#Region "Value Edit"

    Private Sub edtText_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles edtText.LostFocus
        'Check if it is really a date for a date type....
        If Me.SelectedAttribute IsNot Nothing Then
            ' Only date attributes are checked. A text that fails with a syntax error shows a
            ' message and puts the focus back in the edit box.
            If (Me.SelectedAttribute.ValueType = OSSearchAttrType.DateVal) Then
                Try
                    OSDateSelection.CreateFromString(edtText.Text)
                Catch ex As OSSyntaxException
                    MsgBox(OSGlobal.TextPool("078", "Enter a Valid Date or Date Interval"))
                    edtText.Focus()
                End Try
            End If
        End If
    End Sub

#End Region

#Region "Value Text Changed"

    Private Sub edtText_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles edtText.TextChanged
        OnValueChange()
    End Sub

#End Region

#End Region

End Class
