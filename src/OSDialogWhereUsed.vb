' Shows where-used results modally. The dialog form is created on the first Run and then reused,
' with its title, message and tree refilled before each display.
Imports System
Imports System.Windows.Forms
Imports dramevel.bi.et.communication
Imports dramevel.bi.et.common
Imports dramevel.bi.et.controls

Friend Class OSDialogWhereUsed

   Private mDialog As OSDialogFormWhereUsed

#Region "Öffentliche Methoden"

   Public Sub Run(ByVal pParent As Form, ByVal pTitle As String, ByVal pMessage As String, ByVal pWhereUsedList As OSWhereUsedList)

      If mDialog Is Nothing Then
         mDialog = New OSDialogFormWhereUsed()
      End If

      mDialog.Text = pTitle
      mDialog.Message = pMessage
      mDialog.SetWhereUsedList(pWhereUsedList)
      mDialog.ShowDialog(pParent)

   End Sub

#End Region

End Class
