' Asks whether to delete only a reference to an object or the object with all its references. Run
' resets the result to Cancel, preselects the reference option, fills the option texts with the
' object's description and shows the dialog modally. The buttons record a result through
' OnCloseDialog, and Run returns it.
Option Strict On
Option Explicit On

Imports System.Windows.Forms
Friend Class OSFormDelete

    Dim mResult As OSDeleteDialogResult

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call
        Init()
    End Sub

#Region "Init Methods"
    Private Sub Init()
        Me.Text = OSGlobal.TextPool("007", "Delete")
        lblCaption.Text = OSGlobal.TextPool("089", "What do you want to delete?")
        btnOK.Text = OSGlobal.TextPool("004", "OK")
        btnCancel.Text = OSGlobal.TextPool("005", "Cancel")
    End Sub
#End Region

#Region "Close Dialog"

    Private Sub OnCloseDialog(ByVal piResult As OSDeleteDialogResult)
        mResult = piResult
        ' Hiding ends ShowDialog without closing the form, so it can be run again; Run resets the
        ' result and the choice each time.
        Me.Hide()
    End Sub

#End Region

#Region "Events"

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        If rdbDeleteReference.Checked Then
            OnCloseDialog(OSDeleteDialogResult.DeleteReference)
        ElseIf rdbDeleteObject.Checked Then
            OnCloseDialog(OSDeleteDialogResult.DeleteObject)
        Else
            ' With neither option checked, OK counts as Cancel.
            OnCloseDialog(OSDeleteDialogResult.Cancel)
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        OnCloseDialog(OSDeleteDialogResult.Cancel)
    End Sub

    Public Function Run(ByVal piObjDescription As String) As OSDeleteDialogResult

        ' Closing by the window frame leaves this default of Cancel in place.
        mResult = OSDeleteDialogResult.Cancel

        rdbDeleteReference.Checked = True
        rdbDeleteReference.Text = OSGlobal.TextPool("090", "Delete only reference to '&1'", piObjDescription)
        rdbDeleteObject.Text = OSGlobal.TextPool("091", "Delete '&1' permanently and with all references", piObjDescription)

        Me.ShowDialog()

        Return mResult

    End Function

    Private Sub OSFormDelete_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Leave

    End Sub
#End Region

End Class
