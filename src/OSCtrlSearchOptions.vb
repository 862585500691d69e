' Stacks a fixed number of search-option rows vertically and treats them as one list of criteria.
' Init must run first: it rebuilds the rows and the 1-based collection that the other members
' index, and it forwards each row's OptionChanged as OptionsChanged. SetAttributes gives every row
' the same attribute list, Reset clears every row, and SelectedOptions reads or writes the rows'
' values in order.
Imports System.Windows.Forms
Imports System.Drawing

Friend Class OSCtrlSearchOptions
	
	Inherits System.Windows.Forms.UserControl

#Region "Constants"

    Private Const gcVSpace As Integer = 6

#End Region

#Region "Data"

    ''' <summary>
    ''' Row count set by Init. While it is zero, the loops below do nothing, so calls made before
    ''' Init have no effect.
    ''' </summary>
    Private mDisplayedRows As Integer
    ''' <summary>
    ''' A VB Collection, so rows are indexed from 1 to mDisplayedRows.
    ''' </summary>
    Private mOptionControls As Collection

#End Region

#Region "Events"

    Public Event OptionsChanged()

#Region " Event Generation "

	Private Sub OnOptionChanged()
        RaiseEvent OptionsChanged()
	End Sub

#End Region

#End Region

#Region "Methods"

    Public Sub Init(ByVal pDisplayedRows As Integer)
        Dim i As Integer
        Dim lControl As OSCtrlSearchOption
        Dim lPreviousControl As OSCtrlSearchOption = Nothing

        mDisplayedRows = pDisplayedRows

        ' Removes the rows of an earlier Init before the new ones are built.
        Me.Controls.Clear()
        mOptionControls = New Collection

        For i = 1 To mDisplayedRows
            lControl = New OSCtrlSearchOption(i)
            ' Rows are inset 4 pixels on each side and anchored left and right, so they stretch
            ' with this control.
            lControl.Width = Me.Width - 8
            lControl.Left = 4
            lControl.Anchor = AnchorStyles.Left Or AnchorStyles.Right Or _
                              AnchorStyles.Top
            If lPreviousControl Is Nothing Then
                lControl.Top = 0
            Else
                ' Each row starts gcVSpace below the previous one. With 21-pixel rows, the tops
                ' are 0, 27 and 54, and three rows give a height of 75.
                lControl.Top = lPreviousControl.Top + _
                               lPreviousControl.Height + _
                               gcVSpace
            End If

            Me.Controls.Add(lControl)

            mOptionControls.Add(lControl)
            lPreviousControl = lControl
            AddHandler lControl.OptionChanged, AddressOf Me.OnOptionChanged
        Next

        ' With zero rows the height is left unchanged.
        If (Not lPreviousControl Is Nothing) Then
            Me.Height = lPreviousControl.Top + lPreviousControl.Height
        End If
    End Sub

    Public Sub SetAttributes(ByVal piAttributes As OSAttributeList)
        Dim i As Integer

        For i = 1 To mDisplayedRows
            CType(mOptionControls(i), OSCtrlSearchOption).Attributes = piAttributes
        Next
    End Sub

    Public Sub Reset()
        Dim i As Integer
        For i = 1 To mDisplayedRows
            CType(mOptionControls(i), OSCtrlSearchOption).SelectedAttributeValue = Nothing
        Next
    End Sub

    Public Property SelectedOptions() As OSAttributeValueList
        Get
            Dim i As Integer
            Dim lResult As New OSAttributeValueList
            Dim lValue As OSAttributeValue

            For i = 1 To mDisplayedRows
                lValue = CType(mOptionControls(i), OSCtrlSearchOption).SelectedAttributeValue
                ' Empty rows are skipped, so list positions do not match row numbers: values in
                ' rows 1 and 3 come back as two items.
                If Not lValue Is Nothing Then
                    lResult.Add(lValue)
                End If
            Next

            SelectedOptions = lResult
        End Get
        Set(ByVal pValueList As OSAttributeValueList)
            Dim i As Integer
            Dim lValue As OSAttributeValue

            ' Row i takes item i of pValueList. Rows beyond its count, or all rows when it is
            ' Nothing, are cleared, and items beyond the row count are ignored. Each row
            ' assignment can raise OptionsChanged.
            For i = 1 To mDisplayedRows
                lValue = Nothing

                If Not pValueList Is Nothing Then
                    If i <= pValueList.Count Then
                        lValue = pValueList(i)
                    End If
                End If

                CType(mOptionControls(i), OSCtrlSearchOption).SelectedAttributeValue = lValue
            Next
        End Set
    End Property

#End Region

#Region " Constructor "

	Public Sub New()
        MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()
		
		'Add any initialization after the InitializeComponent() call
	End Sub

#End Region

End Class
