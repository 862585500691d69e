' Lets the user edit a date range in a modal dialog with two checkable date pickers. Run positions
' the form, makes sure a selection exists, copies it into the pickers and shows the dialog. The OK
' handler writes the pickers back into that same selection object, and Run reports whether OK was
' pressed.
Option Strict On
Option Explicit On 

Friend Class OSFormDateRangeEdit

    Private mDateSelection As OSDateSelection
    Private mReturnOK As Boolean

    Public Function Run(ByVal piTopLeft As Point, ByVal piWidth As Integer) As Boolean

        Location = piTopLeft
        Width = piWidth
        If mDateSelection Is Nothing Then
            mDateSelection = New OSDateSelection()
        End If

        ' Reset on every call so that an earlier OK does not carry into this run; closing the
        ' window any other way leaves it False.
        mReturnOK = False
        InitDateRange()
        ShowDialog()

        Return mReturnOK

    End Function

    Public Property DateSelection() As OSDateSelection
        Get
            Return mDateSelection
        End Get
        Set(ByVal Value As OSDateSelection)
            mDateSelection = Value
        End Set
    End Property


    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        Init()
    End Sub

#Region "Init Methods"
    Private Sub Init()
        lblFrom.Text = OSGlobal.TextPool("076", "From")
        lblTo.Text = OSGlobal.TextPool("077", "To")
        btnOK.Text = OSGlobal.TextPool("004", "OK")
        btnCancel.Text = OSGlobal.TextPool("005", "Cancel")
    End Sub

    Private Sub InitDateRange()
        With mDateSelection
            dtpFrom.Value = .DateFrom.Value
            ' A picker's check box records whether that end is set; its Value is filled even when
            ' the box is unchecked.
            dtpFrom.Checked = Not .DateFrom.IsInitial
            dtpTo.Value = .DateTo.Value
            dtpTo.Checked = Not .DateTo.IsInitial
        End With
    End Sub

#End Region


#Region "Events"
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click

        Dim ldDate As Date

        mReturnOK = True

        With mDateSelection

            ' An unchecked picker clears its end with Initialize, which leaves the range open on
            ' that side.
            If dtpFrom.Checked Then
                .DateFrom.Value = dtpFrom.Value
            Else
                .DateFrom.Initialize()
            End If

            If dtpTo.Checked Then
                .DateTo.Value = dtpTo.Value
            Else
                .DateTo.Initialize()
            End If

            ' exchange from and to, if from > to
            If (Not .DateTo.IsInitial) AndAlso (Not .DateFrom.IsInitial) Then
                If .DateFrom.Value > .DateTo.Value Then
                    ldDate = .DateTo.Value
                    .DateTo.Value = .DateFrom.Value
                    .DateFrom.Value = ldDate
                End If
            End If

        End With

        CloseInt()

    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Cancel writes nothing back, so the selection keeps the values it had before Run.
        mReturnOK = False
        CloseInt()
    End Sub
#End Region


#Region "Close"
    Private Sub CloseInt()
        Close()
    End Sub
#End Region

End Class
