Imports System.IO
Imports System.Reflection
Imports dramevel.bi.et.Communication

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test logs on to its own copy of the server's data file.
''' </summary>
Public Module Session
    Friend Function LogOn(Optional ByVal pUser As String = "ANNA") As Boolean
        Dim lFolder As String = Path.Combine(Path.GetTempPath(), "bex-test-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(lFolder)
        Dim lData As String = Path.Combine(lFolder, "server-data.xml")
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "server-data.xml"), lData)
        Environment.SetEnvironmentVariable("BEX_SERVER_DATA", lData)
        CommunicationFactory.LogOff()
        Return New CommunicationFactoryCOMWrapper().LogOn(True, pUser, "BWD", "localhost", 0, "001", "EN", "", "", "")
    End Function

    Friend ReadOnly Property Provider() As IOSDataProvider
        Get
            OSServicesFactory.GetOpenSaveServicesProvider(OSDataProvType.System70)
            Return OSGlobal.DataProv
        End Get
    End Property

    Friend ReadOnly Property Server() As BackendServer.ServerStandIn
        Get
            Return CommunicationFactory.SAPConnection.Server
        End Get
    End Property

    ''' <summary>The controller a dialog of the type builds over the library's provider.</summary>
    Friend Function Controller(ByVal pType As BExObjectType, Optional ByVal pMode As OSMode = OSMode.Open, Optional ByVal pSubTypes As BExObjectType() = Nothing) As OSDlgController
        Return New OSDlgController(New OSContext(CommunicationFactory.SAPConnection, pMode, pType, Provider, pSubTypes), Nothing, Nothing)
    End Function

    ''' <summary>A private field of a form, read the way its own handlers read it.</summary>
    Friend Function Field(Of T)(ByVal pOwner As Object, ByVal pName As String) As T
        Return CType(pOwner.GetType().GetField(pName, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(pOwner), T)
    End Function

    ''' <summary>
    ''' Runs pAction on the first open form of type T once it has been shown a while, from a timer
    ''' of the modal loop that pRun starts.
    ''' </summary>
    Friend Function DriveDialog(Of T As Form, R)(ByVal pRun As Func(Of R), ByVal pAction As Action(Of T), Optional ByVal pKeepForm As Boolean = False) As R
        Dim lTimer As New Timer()
        Dim lError As Exception = Nothing
        Dim lVisibleTicks As Integer = 0
        Dim lDriven As Form = Nothing
        lTimer.Interval = 300
        AddHandler lTimer.Tick, Sub()
                                    For Each lForm As Form In Application.OpenForms
                                        If TypeOf lForm Is T AndAlso lForm.Visible Then
                                            ' Let the dialog finish its own start-up reads first;
                                            ' a dialog still open 10 s after the action is closed.
                                            lVisibleTicks += 1
                                            If lVisibleTicks = 3 Then
                                                lDriven = lForm
                                                Application.DoEvents()
                                                Try
                                                    pAction(CType(lForm, T))
                                                Catch ex As Exception
                                                    lError = ex
                                                End Try
                                            ElseIf lVisibleTicks > 36 OrElse (lError IsNot Nothing AndAlso lVisibleTicks > 3) Then
                                                If lError Is Nothing Then lError = New TimeoutException("The dialog stayed open")
                                                lForm.Close()
                                            End If
                                            Return
                                        End If
                                    Next
                                End Sub
        lTimer.Start()
        Dim lResult As R = pRun()
        lTimer.Dispose()
        ' A test starts with a new dialog form unless it keeps this one; the provider reuses it.
        If lDriven IsNot Nothing AndAlso Not pKeepForm Then lDriven.Dispose()
        If lError IsNot Nothing Then Throw New Exception("The dialog's handlers failed", lError)
        Return lResult
    End Function
End Module
