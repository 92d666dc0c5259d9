Imports System.Windows.Forms
Imports Lorvivex.LicenseManagementSystem.Misc
Imports Lorvivex.LicenseManagementSystem.Misc.Main
Imports Lorvivex.LicenseManagementSystem.ZaldaRen
Imports Lorvivex.LicenseManagementSystem.ZaldaRen.Interfaces
Imports Lorvivex.LicenseManagementSystem.ZaldaRen.Main

''' <summary>
''' Tests the agent's named functions, each called through Agent.InvokeFunction, and its dialogs.
''' Dialog clicks come from another thread through WhenShown. xUnit builds a new instance for each
''' test and disposes it afterwards, so every test starts and ends with no licence file at any
''' configured destination.
''' </summary>
Public Class AgentTests
    Implements IDisposable

    ''' <summary>
    ''' WriteLicenseFile saves here, so this is the file the HaveIRight and CanIUpdate calls find.
    ''' </summary>
    Private ReadOnly _licensePath As String = AgentConfig.Instance.LicenseFileDestinationPathList(0)

    Public Sub New()
        RemoveLicenseFiles()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Watches are ended before the files go, so that no watch is still waiting to click in a
        ' window that a later test opens.
        EndWatches()
        RemoveLicenseFiles()
    End Sub

    Private Shared Sub RemoveLicenseFiles()
        ' Every destination is cleared, not only _licensePath. A file left at any of them would
        ' turn the LicenseFileNotFound case into another code.
        For Each p In AgentConfig.Instance.LicenseFileDestinationPathList
            If File.Exists(p) Then File.Delete(p)
        Next
    End Sub

    Private Shared Function Invoke(name As String, ParamArray args As String()) As IResponse
        ' A new Agent is built for each call; arguments are passed as strings, as a caller of the
        ' agent would send them.
        Return New Agent().InvokeFunction(name, args)
    End Function

    ''' <summary>Writes a licence file by hand: one entry for BarcodeReader 1.0.0 without expiry.</summary>
    Private Sub WriteLicenseFile(computer As String)
        ' Save replaces any earlier file at that path. Taking the computer id as a parameter lets
        ' one test write a file both for another machine and for this one.
        Call New XElement("LicenseFile",
            New XElement("RootNode", New XElement("UniqueIdComputer", computer), New XElement("ClientName", "Cliente")),
            New XElement("DataNodes", New XElement("LicenseFileDataNode",
                New XElement("ProgramName", "BarcodeReader"), New XElement("CompleteVersion", "1.0.0"), New XElement("CounterKey", "ABCD")))).Save(_licensePath)
    End Sub

    <Fact>
    Public Sub HaveIRightWithoutLicenseFileIsRefusedWithoutWindow()
        ' Counted before the call: an unchanged count afterwards shows that the refusal opened no
        ' window.
        Dim forms = Application.OpenForms.Count
        Dim r = Invoke("HaveIRight", "BarcodeReader", "1")
        Assert.False(r.Response)
        Assert.Equal(EnumResponseCode.LicenseFileNotFound, r.Code)
        Assert.Equal(forms, Application.OpenForms.Count)
    End Sub

    <Fact>
    Public Sub CanIRunAsksClientDataAndTheServerRefuses()
        ' The watch must start before Invoke, because CanIRun shows this dialog modally and this
        ' thread blocks until it closes. The action fills every field with a valid value and
        ' presses OK.
        Dim client = WhenShown(Of frmUntrustedClientData)(
            Sub(f)
                f.TxtCIF.Text = "B12345678" : f.TxtName.Text = "Notaría" : f.TxtAddress.Text = "Calle 1"
                f.TxtCity.Text = "Madrid" : f.TxtPhone.Text = "912345678" : f.TxtMail.Text = "a@b.es"
                f.CmdOk.PerformClick()
            End Sub)
        ' The distributor dialog comes after the client data one; OK is pressed with its fields as
        ' they open.
        Dim distributor = WhenShown(Of frmDistributor)(Sub(f) f.CmdOk.PerformClick())
        Dim r = Invoke("CanIRun", "BarcodeReader", "32", "1", "2")
        Assert.False(r.Response)
        Assert.Equal(EnumResponseCode.YouHaveNotRights, r.Code)
        ' Wait(0) does not wait: both watches must already be done, so both windows were shown and
        ' acted on during the call.
        Assert.True(client.Wait(0) AndAlso distributor.Wait(0))
    End Sub

    <Fact>
    Public Sub CanIRunCancelledAndItsThreeParameterForm()
        ' Cancelling the first dialog ends the request at CancelledByUser, so no distributor watch
        ' is needed.
        WhenShown(Of frmUntrustedClientData)(Sub(f) f.CmdCancel.PerformClick())
        ' The three-argument form has no program name. The name reported back in AdditionalData is
        ' "DigiIdentidad".
        Dim r = Invoke("CanIRun", "32", "1", "2")
        Assert.Equal(EnumResponseCode.CancelledByUser, r.Code)
        Assert.Equal("DigiIdentidad", r.AdditionalData)
        ' Two arguments fit neither form, and the exception message names the function.
        Dim ex = Assert.ThrowsAny(Of Exception)(Function() Invoke("CanIRun", "a", "1"))
        Assert.Contains("CanIRun", ex.Message)
    End Sub

    <Fact>
    Public Sub LoginAndBackwardCompatibilityAreRefused()
        Dim withoutUI = Invoke("CanIRunWithoutUI", "DigiIdentidad", "32", "3", "2", "usuario", "clave")
        Assert.Equal(EnumResponseCode.Unauthorized, withoutUI.Code)
        ' Mono has no WMI: the old ids end in their own error message, which the user closes.
        CloseWhenShown("LicenciaLorvivex.CalcularClave")
        ' The CloseWhenShown watch above lets this call return instead of blocking on the error
        ' box; the result is a failed web operation.
        Dim backward = Invoke("CanIRunBackwardCompatibility", "DigiIdentidad", "32", "3", "2", "extra")
        Assert.False(backward.Response)
        Assert.Equal(EnumResponseCode.WebOperationFail, backward.Code)
    End Sub

    <Fact>
    Public Sub GiveMeMyIdComputerIsThisMachinesId()
        Dim r = Invoke("GiveMeMyIdComputer")
        Assert.True(r.Response)
        Assert.Equal(EnumResponseCode.OperationGranted, r.Code)
        ' The agent must report the same id that SysInfoExtractor computes directly on this
        ' machine.
        Assert.Equal(New SysInfoExtractor().IdUniqueComputer(), r.AdditionalData)
    End Sub

    <Fact>
    Public Sub ServerInformationAndUnknownFunction()
        Dim r = Invoke("GetServerInformation")
        Assert.Equal(EnumResponseCode.Server, r.Code)
        ' Data lists the eight field names in this order, and Value holds their values in the same
        ' order.
        Assert.Equal({"AttentionRequired", "RunningInAServerOS", "RunningInRDP", "RunningInIIS", "RunningInTerminalServer", "RunningInCitrix", "RunningInApache", "OtherData"}, r.Data)
        ' Response is True exactly when the first value, AttentionRequired, is "False".
        Assert.Equal(r.Response, r.Value(0) = "False")

        Dim unknown = Invoke("NoExiste")
        Assert.False(unknown.Response)
        Assert.Equal(EnumResponseCode.FunctionNotImplemented, unknown.Code)
        Assert.Contains("NoExiste", unknown.Reason)
    End Sub

    <Fact>
    Public Sub LicenseFilesNotIssuedByTheServerAreRefused()
        ' A file for another computer id gives ThisFileIsNotForMe.
        WriteLicenseFile("OTRO-EQUIPO")
        Assert.Equal(EnumResponseCode.ThisFileIsNotForMe, Invoke("HaveIRight", "BarcodeReader", "1").Code)
        ' With this machine's id the file passes the computer check but still grants no rights,
        ' both for HaveIRight and for CanIUpdate.
        WriteLicenseFile(AgentConfig.Instance.IdUniqueComputer)
        Assert.Equal(EnumResponseCode.YouHaveNotRights, Invoke("HaveIRight", "BarcodeReader", "1").Code)
        Assert.Equal(EnumResponseCode.YouHaveNotRights, Invoke("CanIUpdate", "BarcodeReader", "1", "2").Code)
        ' Text that does not parse as a licence file gives the Serialize code.
        File.WriteAllText(_licensePath, "no es un archivo de licencias")
        Assert.Equal(EnumResponseCode.Serialize, Invoke("HaveIRight", "BarcodeReader", "1").Code)
    End Sub

    <Fact>
    Public Sub DistributorDialogFillsItsDataAndOpensHelp()
        ' ShowDialog runs on the test thread; both watches act on the windows while it blocks.
        Using form As New frmDistributor()
            Dim shownId As String = Nothing
            ' Started first: it records the id the help window shows, then closes that window.
            Dim help = WhenShown(Of ShowIDUnique)(
                Sub(f)
                    shownId = f.TxtIdUnique.Text
                    f.CmdClose.PerformClick()
                End Sub)
            WhenShown(Of frmDistributor)(
                Sub(f)
                    f.CmdHelp.PerformClick()
                    f.ChkItsForAClient.Checked = True
                    ' Both values are padded with spaces; the final assert expects them trimmed.
                    f.TxtUserName.Text = " cliente "
                    f.TxtPassword.Text = " clave "
                    f.CmdOk.PerformClick()
                End Sub)
            Assert.Equal(DialogResult.OK, form.ShowDialog())
            Assert.True(help.Wait(0))
            Assert.Equal(AgentConfig.Instance.IdUniqueComputer, shownId)
            Assert.True(form.ItsALicenseForAClient)
            Assert.Equal({"cliente", "clave"}, {form.ClientUserName, form.ClientPassword})
        End Using
    End Sub

    <Fact>
    Public Sub ClientDataFormListsItsProblems()
        Using form As New frmUntrustedClientData()
            ' The values are chosen so that Problemas reports exactly three problems, each as a
            ' line starting with "- ".
            form.TxtCIF.Text = "B1" : form.TxtName.Text = "N" : form.TxtAddress.Text = "" : form.TxtCity.Text = "C"
            form.TxtPhone.Text = "12ab" : form.TxtMail.Text = "sin-arroba"
            Dim problems = form.Problemas()
            Assert.Equal(3, problems.Count)
            Assert.All(problems, Sub(p) Assert.StartsWith("- ", p))
        End Using
    End Sub
End Class
