' Registers the program's COM wrapper classes during setup and removes them during uninstall;
' RunInstaller(True) is what lets setup tools find this class and run it. The constructor makes
' sure the event source exists in the Application log and points the shared log at it. The
' registration routines then write every step both to that log and to Trace. Install and Uninstall
' first let the base Installer do its work, then call the parameterless overloads, which hand off
' to the shared routines that pass each wrapper type's assembly to RegistrationServices.
Imports System.Configuration.Install
Imports System.Runtime.InteropServices
#Region " BExInstaller Namespace"
#End Region
''' <summary>
''' RunInstaller(True) lets InstallUtil and setup custom actions discover this class and create it
''' with the parameterless constructor.
''' </summary>
<System.ComponentModel.RunInstaller(True)> Public Class BExInstaller

    Inherits System.Configuration.Install.Installer

#Region " Member Declaration "
    ''' <summary>
    ''' Shared by all instances but assigned again in each constructor. Only instance methods reach
    ''' the shared routines, so a constructor has always assigned it by the time they write to it.
    ''' </summary>
    Private Shared psLog As System.Diagnostics.EventLog
#End Region

    Public Sub New()
        MyBase.New()

        'This call is required by the Component designer.
        InitializeComponent()

        ' Create event-source (and – right a way !!! – log)
        If Not System.Diagnostics.EventLog.SourceExists("BExAnalyzer") Then
            System.Diagnostics.EventLog.CreateEventSource("BExAnalyzer", _
              "Application")
        End If
        ' The log object is bound to both the Application log and the source name, so the later
        ' WriteEntry calls need no source argument.
        psLog = New System.Diagnostics.EventLog("Application")
        psLog.Source = "BExAnalyzer"

    End Sub


    ''' <summary>
    ''' Child components are disposed only on an explicit Dispose (disposing True), never on the
    ''' finalizer path.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub


#Region " Install Methods "

    ''' <summary>
    ''' The base Install runs first, so the standard installer steps happen before COM registration;
    ''' stateSaver is used only by the base class.
    ''' </summary>
    Public Overrides Sub Install(ByVal stateSaver As System.Collections.IDictionary)
        MyBase.Install(stateSaver)

        Install()
    End Sub

    ''' <summary>
    ''' This public overload takes no state, so registration can also run on a constructed installer
    ''' outside of a setup.
    ''' </summary>
    Public Overloads Sub Install()
        RegisterComComponents()
    End Sub

    ''' <summary>
    ''' One Try covers all five types, so an exception stops the remaining registrations; it is
    ''' logged and passed on, so setup fails. A False result is only logged, and the loop goes on.
    ''' </summary>
    Private Shared Sub RegisterComComponents()

        psLog.WriteEntry("Trying to Register " & System.Reflection.Assembly.GetExecutingAssembly.Location & " (" & FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FilePrivatePart.ToString & ")")
        Trace.WriteLine("Trying to Register " & System.Reflection.Assembly.GetExecutingAssembly.Location & " (" & FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FilePrivatePart.ToString & ")")

        Dim objRegisterServices As RegistrationServices
        ' One RegistrationServices instance serves all five registrations.
        objRegisterServices = New RegistrationServices

        Dim ass As Reflection.Assembly
        Dim t As System.Type

        Try

            ' GetAssembly returns the assembly that defines the type, so when several wrapper
            ' types share one assembly, that assembly is registered once per type. SetCodeBase
            ' writes the file's location into the registry so COM clients can load it from where
            ' it sits.
            t = GetType(CommunicationFactoryCOMWrapper)
            ass = System.Reflection.Assembly.GetAssembly(t)
            ' RegisterAssembly returns True when at least one type in the assembly was registered
            ' and False when there was nothing to register.
            If (objRegisterServices.RegisterAssembly(ass, AssemblyRegistrationFlags.SetCodeBase) = True) Then
                psLog.WriteEntry("Registration of CommunicationFactoryCOMWrapper (OSD dll) succeeded.")
                Trace.WriteLine("Registration of CommunicationFactoryCOMWrapper (OSD dll) succeeded.")
            Else
                psLog.WriteEntry("Registration of CommunicationFactoryCOMWrapper (OSD dll) did not succeed.")
                Trace.WriteLine("Registration of CommunicationFactoryCOMWrapper (OSD dll) did not succed.")
            End If


            t = GetType(OpenResultCOMWrapper)
            ass = System.Reflection.Assembly.GetAssembly(t)
            If (objRegisterServices.RegisterAssembly(ass, AssemblyRegistrationFlags.SetCodeBase) = True) Then
                psLog.WriteEntry("Registration of OpenResultCOMWrapper (OSD dll) succeeded.")
                Trace.WriteLine("Registration of OpenResultCOMWrapper (OSD dll) succeeded.")
            Else
                psLog.WriteEntry("Registration of OpenResultCOMWrapper (OSD dll) did not succeed.")
                Trace.WriteLine("Registration of OpenResultCOMWrapper (OSD dll) did not succed.")
            End If


            t = GetType(OpenDialogCOMWrapper)
            ass = System.Reflection.Assembly.GetAssembly(t)
            If (objRegisterServices.RegisterAssembly(ass, AssemblyRegistrationFlags.SetCodeBase) = True) Then
                psLog.WriteEntry("Registration of OpenDialogCOMWrapper (OSD dll) succeeded.")
                Trace.WriteLine("Registration of OpenDialogCOMWrapper (OSD dll) succeeded.")
            Else
                psLog.WriteEntry("Registration of OpenDialogCOMWrapper (OSD dll) did not succeed.")
                Trace.WriteLine("Registration of OpenDialogCOMWrapper (OSD dll) did not succed.")
            End If

            t = GetType(SavedObjectCOMWrapper)
            ass = System.Reflection.Assembly.GetAssembly(t)
            If (objRegisterServices.RegisterAssembly(ass, AssemblyRegistrationFlags.SetCodeBase) = True) Then
                psLog.WriteEntry("Registration of SavedObjectCOMWrapper (OSD dll) succeeded.")
                Trace.WriteLine("Registration of SavedObjectCOMWrapper (OSD dll) succeeded.")
            Else
                psLog.WriteEntry("Registration of SavedObjectCOMWrapper (OSD dll) did not succeed.")
                Trace.WriteLine("Registration of SavedObjectCOMWrapper (OSD dll) did not succed.")
            End If

            t = GetType(SaveDialogCOMWrapper)
            ass = System.Reflection.Assembly.GetAssembly(t)
            If (objRegisterServices.RegisterAssembly(ass, AssemblyRegistrationFlags.SetCodeBase) = True) Then
                psLog.WriteEntry("Registration of SaveDialogCOMWrapper (OSD dll) succeeded.")
                Trace.WriteLine("Registration of SaveDialogCOMWrapper (OSD dll) succeeded.")
            Else
                psLog.WriteEntry("Registration of SaveDialogCOMWrapper (OSD dll) did not succeed.")
                Trace.WriteLine("Registration of SaveDialogCOMWrapper (OSD dll) did not succed.")
            End If

        Catch ex As Exception
            ' Written as an Error entry with event ID 1 and category 0, so it stands out from the
            ' plain information entries above.
            psLog.WriteEntry("Registration of OSD dll did not succeed", EventLogEntryType.Error, 1, 0S)
            Trace.WriteLine("Registration of OSD dll did not succeed")
            ' The full exception text and stack trace go only to Trace, not to the event log.
            Trace.WriteLine("Exception:" & ex.ToString & vbCr & ex.StackTrace)
            ' A bare Throw rethrows the same exception with its original stack trace.
            Throw
        End Try
    End Sub

#End Region

#Region " Uninstall routine "
    ''' <summary>
    ''' The base Uninstall runs before the COM entries are removed; savedState is used only by the
    ''' base class.
    ''' </summary>
    Public Overrides Sub Uninstall(ByVal savedState As System.Collections.IDictionary)
        MyBase.Uninstall(savedState)

        Uninstall()
    End Sub

    Public Overloads Sub Uninstall()
        UnRegisterComComponents()
    End Sub

    ''' <summary>
    ''' Unregisters three wrapper types, following the same pattern as RegisterComComponents, except
    ''' that an exception is logged and swallowed. Uninstall therefore finishes even when
    ''' unregistering fails, while the types after the one that threw are skipped.
    ''' </summary>
    Private Shared Sub UnRegisterComComponents()

        psLog.WriteEntry("Trying to UnRegister " & System.Reflection.Assembly.GetExecutingAssembly.Location & " (" & FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FilePrivatePart.ToString & ")")
        Trace.WriteLine("Trying to UnRegister " & System.Reflection.Assembly.GetExecutingAssembly.Location & " (" & FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FilePrivatePart.ToString & ")")

        Dim objRegisterServices As RegistrationServices
        objRegisterServices = New RegistrationServices

        Dim ass As Reflection.Assembly
        Dim t As System.Type

        Try
            t = GetType(CommunicationFactoryCOMWrapper)
            ass = System.Reflection.Assembly.GetAssembly(t)
            ' UnregisterAssembly returns True when entries for at least one type were removed and
            ' False otherwise; either result is only logged.
            If (objRegisterServices.UnregisterAssembly(ass) = True) Then
                psLog.WriteEntry("Un-Registering of CommunicationFactoryCOMWrapper (OSD dll) succeeded.")
                Trace.WriteLine("Un-Registering of CommunicationFactoryCOMWrapper (OSD dll) succeeded.")
            Else
                psLog.WriteEntry("Un-Registering of CommunicationFactoryCOMWrapper (OSD dll) did not succeed.")
                Trace.WriteLine("Un-Registering of CommunicationFactoryCOMWrapper (OSD dll) did not succeed.")
            End If

            t = GetType(OpenDialogCOMWrapper)
            ass = System.Reflection.Assembly.GetAssembly(t)
            If (objRegisterServices.UnregisterAssembly(ass) = True) Then
                psLog.WriteEntry("Un-Registering of OpenDialogCOMWrapper (OSD dll) succeeded.")
                Trace.WriteLine("Un-Registering of OpenDialogCOMWrapper (OSD dll) succeeded.")
            Else
                psLog.WriteEntry("Un-Registering of OpenDialogCOMWrapper (OSD dll) did not succeed.")
                Trace.WriteLine("Un-Registering of OpenDialogCOMWrapper (OSD dll) did not succeed.")
            End If

            t = GetType(SaveDialogCOMWrapper)
            ass = System.Reflection.Assembly.GetAssembly(t)
            If (objRegisterServices.UnregisterAssembly(ass) = True) Then
                psLog.WriteEntry("Un-Registering of SaveDialogCOMWrapper (OSD dll) succeeded.")
                Trace.WriteLine("Un-Registering of SaveDialogCOMWrapper (OSD dll) succeeded.")
            Else
                psLog.WriteEntry("Un-Registering of SaveDialogCOMWrapper (OSD dll) did not succeed.")
                Trace.WriteLine("Un-Registering of SaveDialogCOMWrapper (OSD dll) did not succeed.")
            End If

        Catch ex As Exception
            psLog.WriteEntry("Un-Registering of OSD dll did not succeed", EventLogEntryType.Error, 1, 0S)
            Trace.WriteLine("Un-Registering of OSD dll did not succeed")
            ' Only the message and stack trace are traced here, not the full ToString text used
            ' during registration.
            Trace.WriteLine("Exception:" & ex.Message & vbCr & ex.StackTrace)
        End Try
    End Sub

#End Region

End Class
#Region "End BExInstaller Namespace"
#End Region
