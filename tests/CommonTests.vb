Imports System.IO
Imports dramevel.bi.et.common.BExControls

Public Class CommonTests
    ''' <summary>
    ''' An empty message set has no last message and a top type whose display is optional; a Success
    ''' keeps it optional. Appending a set holding one Warning raises the top type so that it must
    ''' be shown, though it is not fatal. A later Fatal makes it fatal and becomes the last message.
    ''' The count of 3 shows that Append carried the warning over as a third entry.
    ''' </summary>
    <Fact>
    Public Sub MaxMessageTypeDecidesWhatMustBeShown()
        Dim lMessages As New BExMessages()
        Assert.True(lMessages.MaxMessageType.DisplayIsOptional)
        Assert.Null(lMessages.LastMessage)
        lMessages.Add(BExMessageType.Success, "saved")
        Assert.True(lMessages.MaxMessageType.DisplayIsOptional)
        Dim lMore As New BExMessages()
        lMore.Add(BExMessageType.Warning, "used")
        lMessages.Append(lMore)
        Assert.False(lMessages.MaxMessageType.DisplayIsOptional)
        Assert.False(lMessages.MaxMessageType.IsFatalError)
        lMessages.Add(BExMessageType.Fatal, "session lost")
        Assert.True(lMessages.MaxMessageType.IsFatalError)
        Assert.Equal("session lost", lMessages.LastMessage.Text)
        Assert.Equal(3, lMessages.Count)
    End Sub

    ''' <summary>
    ''' With no restriction mode set, a digit is accepted at position 0. Once the three modes are
    ''' combined, a digit is refused only at position 0 and accepted at 1. An underscore passes,
    ''' while a space and a hyphen are refused. ChrW(8), the backspace character, is still accepted
    ''' at position 0, so editing keys are not filtered.
    ''' </summary>
    <Fact>
    Public Sub TechnicalNameBoxRefusesWhatTheSaveDialogForbids()
        Dim lBox As New BExBCTextBox()
        Assert.True(lBox.IsAllowed("1"c, 0))
        lBox.RestrictionMode = IBExBCRestriction.BExBCRestrictionMode.BCStartingLetter Or _
                               IBExBCRestriction.BExBCRestrictionMode.BCNoSpaces Or _
                               IBExBCRestriction.BExBCRestrictionMode.BCSimpleSearchableName
        Assert.False(lBox.IsAllowed("1"c, 0))
        Assert.True(lBox.IsAllowed("Q"c, 0))
        Assert.True(lBox.IsAllowed("1"c, 1))
        Assert.True(lBox.IsAllowed("_"c, 2))
        Assert.False(lBox.IsAllowed(" "c, 2))
        Assert.False(lBox.IsAllowed("-"c, 2))
        Assert.True(lBox.IsAllowed(ChrW(8), 0))
    End Sub

    <Fact>
    Public Sub DisplayModeIsReadBackPerObjectType()
        Assert.True(Session.LogOn())
        ' Each object type has its own controller state. After the query controller is set to
        ' KeyAndText, a fresh Controller call gives KeyAndText back for queries, while Xcelsius
        ' still reads TextOnly.
        Dim lController As OSDlgController = Session.Controller(BExObjectType.StdQuery)
        lController.CurrentDisplay = OSDisplayType.KeyAndText
        Assert.Equal(OSDisplayType.KeyAndText, Session.Controller(BExObjectType.StdQuery).CurrentDisplay)
        Assert.Equal(OSDisplayType.TextOnly, Session.Controller(BExObjectType.Xcelsius).CurrentDisplay)
    End Sub

    <Fact>
    Public Sub FormsLoadTheirArtAndShow()
        ' Index 3 is the delete form, whose warning picture must be loaded before any form is
        ' shown; each form must then have an icon and become visible.
        Dim lForms As Form() = {New OSDialogForm(), New OSDialogFormWhereUsed(), New OSFormCreateReference(), New OSFormDelete()}
        Assert.NotNull(CType(lForms(3), OSFormDelete).picWarning.Image)
        For Each lForm As Form In lForms
            Assert.NotNull(lForm.Icon)
            lForm.Show()
            Assert.True(lForm.Visible)
            lForm.Close()
        Next
    End Sub

    <Fact>
    Public Sub InstallerLogsThatRegistrationDidNotSucceed()
        ' The "N" format gives 32 hex digits with no hyphens, so every run writes to a folder of
        ' its own.
        Dim lFolder As String = Path.Combine(Path.GetTempPath(), "bex-log-" & Guid.NewGuid().ToString("N"))
        ' Pointing Mono's event log at a local folder makes log entries land as files there, where
        ' the test can read them back.
        Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", "local:" & lFolder)
        Try
            Dim lInstaller As New BExInstaller()
            ' The failure reaches setup.
            Assert.ThrowsAny(Of Exception)(Sub() lInstaller.Install())
        Finally
            ' Cleared in Finally, so later tests write to the default event log even when Install
            ' does not throw.
            Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", Nothing)
        End Try
        ' Every .log file under the folder, at any depth, is read and joined, because the test
        ' cannot rely on the file name or subfolder the log store chooses.
        Dim lLog As String = String.Join(vbLf, Directory.GetFiles(lFolder, "*.log", SearchOption.AllDirectories).Select(Function(f) File.ReadAllText(f)))
        Assert.Contains("Trying to Register", lLog)
        Assert.Contains("did not succeed", lLog)
    End Sub
End Class
