Imports System.Windows.Forms
Imports Lorvivex.LicenseManagementSystem.Misc
Imports Lorvivex.LicenseManagementSystem.Misc.Main
Imports Lorvivex.LicenseManagementSystem.ZaldaRen
Imports Lorvivex.LicenseManagementSystem.ZaldaRen.Interfaces
Imports Lorvivex.LicenseManagementSystem.ZaldaRen.Main

Public Class AgentTests
    Implements IDisposable

    Private ReadOnly _licensePath As String = AgentConfig.Instance.LicenseFileDestinationPathList(0)

    Public Sub New()
        RemoveLicenseFiles()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        RemoveLicenseFiles()
    End Sub

    Private Shared Sub RemoveLicenseFiles()
        For Each p In AgentConfig.Instance.LicenseFileDestinationPathList
            If File.Exists(p) Then File.Delete(p)
        Next
    End Sub

    Private Shared Function Invoke(name As String, ParamArray args As String()) As IResponse
        Return New Agent().InvokeFunction(name, args)
    End Function

    ''' <summary>Writes a licence file the agent must refuse: the caller sets what is wrong.</summary>
    Private Sub WriteLicenseFile(computer As String, product As String, major As Integer, caducity As Date?)
        Dim file As New LicenseFile With {.RootNode = New LicenseFileRootNode With {.UniqueIdComputer = computer, .ClientName = "Cliente"}}
        file.DataNodes.Add(New LicenseFileDataNode With {.ProgramName = product, .CompleteVersion = major & ".0.0", .CaducityDate = caducity, .UpdateDateLimit = caducity})
        Using stream As New FileStream(_licensePath, FileMode.Create)
            Call New Xml.Serialization.XmlSerializer(GetType(LicenseFile)).Serialize(stream, file)
        End Using
    End Sub

    <Fact>
    Public Sub HaveIRightWithoutLicenseFileIsRefusedWithoutWindow()
        Dim forms = Application.OpenForms.Count
        Dim r = Invoke("HaveIRight", "BarcodeReader", "1")
        Assert.False(r.Response)
        Assert.Equal(EnumResponseCode.LicenseFileNotFound, r.Code)
        Assert.Equal(forms, Application.OpenForms.Count)
    End Sub

    <Fact>
    Public Sub CanIRunAsksClientDataAndTheServerRefuses()
        Dim client = WhenShown(Of frmUntrustedClientData)(
            Sub(f)
                f.TxtCIF.Text = "B12345678" : f.TxtName.Text = "Notaría" : f.TxtAddress.Text = "Calle 1"
                f.TxtCity.Text = "Madrid" : f.TxtPhone.Text = "912345678" : f.TxtMail.Text = "a@b.es"
                f.CmdOk.PerformClick()
            End Sub)
        Dim distributor = WhenShown(Of frmDistributor)(Sub(f) f.CmdOk.PerformClick())
        Dim r = Invoke("CanIRun", "BarcodeReader", "32", "1", "2")
        Assert.False(r.Response)
        Assert.Equal(EnumResponseCode.YouHaveNotRights, r.Code)
        Assert.True(client.IsCompleted AndAlso distributor.IsCompleted)
    End Sub

    <Fact>
    Public Sub CanIRunCancelledAndItsThreeParameterForm()
        WhenShown(Of frmUntrustedClientData)(Sub(f) f.CmdCancel.PerformClick())
        Dim r = Invoke("CanIRun", "32", "1", "2")
        Assert.Equal(EnumResponseCode.CancelledByUser, r.Code)
        Assert.Equal("DigiIdentidad", r.AdditionalData)
        Dim ex = Assert.ThrowsAny(Of Exception)(Function() Invoke("CanIRun", "a", "1"))
        Assert.Contains("CanIRun", ex.Message)
    End Sub

    <Fact>
    Public Sub UpdateLoginAndBackwardCompatibilityAreRefused()
        Assert.Equal(EnumResponseCode.LicenseFileNotFound, Invoke("CanIUpdate", "DigiIdentidad", "3", "2").Code)
        Dim withoutUI = Invoke("CanIRunWithoutUI", "DigiIdentidad", "32", "3", "2", "usuario", "clave")
        Assert.Equal(EnumResponseCode.Unauthorized, withoutUI.Code)
        ' Mono has no WMI: the old ids end in their own error message, which the user closes.
        CloseWhenShown("LicenciaLorvivex.CalcularClave")
        Dim backward = Invoke("CanIRunBackwardCompatibility", "DigiIdentidad", "32", "3", "2", "extra")
        Assert.False(backward.Response)
        Assert.Equal(EnumResponseCode.WebOperationFail, backward.Code)
    End Sub

    <Fact>
    Public Sub GiveMeMyIdComputerIsThisMachinesId()
        Dim r = Invoke("GiveMeMyIdComputer")
        Assert.True(r.Response)
        Assert.Equal(EnumResponseCode.OperationGranted, r.Code)
        Assert.Equal(New SysInfoExtractor().IdUniqueComputer(), r.AdditionalData)
    End Sub

    <Fact>
    Public Sub ServerInformationUnknownFunctionAndList()
        Dim r = Invoke("GetServerInformation")
        Assert.Equal(EnumResponseCode.Server, r.Code)
        Assert.Equal({"AttentionRequired", "RunningInAServerOS", "RunningInRDP", "RunningInIIS", "RunningInTerminalServer", "RunningInCitrix", "RunningInApache", "OtherData"}, r.Data)
        Assert.Equal(r.Response, r.Value(0) = "False")

        Dim unknown = Invoke("NoExiste")
        Assert.False(unknown.Response)
        Assert.Equal(EnumResponseCode.FunctionNotImplemented, unknown.Code)
        Assert.Contains("NoExiste", unknown.Reason)

        Assert.Equal(7, New Agent().ImplementedFunctions().Length)
        Assert.Contains("CanIRunWithoutUI", New Agent().ImplementedFunctions())
    End Sub

    <Fact>
    Public Sub LicenseFilesThatMustBeRefused()
        Dim id = AgentConfig.Instance.IdUniqueComputer
        WriteLicenseFile("OTRO-EQUIPO", "BarcodeReader", 1, Nothing)
        Assert.Equal(EnumResponseCode.ThisFileIsNotForMe, Invoke("HaveIRight", "BarcodeReader", "1").Code)
        WriteLicenseFile(id, "BarcodeReader", 1, Date.Today.AddDays(-1))
        Assert.Equal(EnumResponseCode.YouHaveNotRights, Invoke("HaveIRight", "BarcodeReader", "1").Code)
        Assert.Equal(EnumResponseCode.YouHaveNotRights, Invoke("CanIUpdate", "BarcodeReader", "1", "2").Code)
        WriteLicenseFile(id, "CMC7", 1, Date.Today.AddDays(30))
        Assert.Equal(EnumResponseCode.YouHaveNotRights, Invoke("HaveIRight", "BarcodeReader", "1").Code)
        Assert.Equal(EnumResponseCode.YouHaveNotRights, Invoke("HaveIRight", "CMC7", "2").Code)
        File.WriteAllText(_licensePath, "no es un archivo de licencias")
        Assert.Equal(EnumResponseCode.Serialize, Invoke("HaveIRight", "CMC7", "1").Code)
    End Sub

    <Fact>
    Public Sub ResponseStoreMapsLicenceTypesAndModes()
        Assert.Equal(EnumlicenseType.Final_Distributor, ResponseStore.TransformStringToLicenseTypeEnum("Final Distribuidor"))
        Assert.Equal(EnumlicenseType.Demo_Final_Customer, ResponseStore.TransformStringToLicenseTypeEnum("Demo Cliente"))
        Assert.Equal(EnumlicenseType.None, ResponseStore.TransformStringToLicenseTypeEnum(Nothing))
        Assert.Equal(EnumProductMode.FULL, ResponseStore.TransformStringToProductMode("Full"))
        Assert.Equal(EnumProductMode.None, ResponseStore.TransformStringToProductMode("full"))
        Dim granted = ResponseStore.CreateIResponseGranted(New LicenseCheckExecuteVersionInfo With {
            .ExpireDate = "01/01/2030", .LicenseType = "Final Cliente", .ProductMode = "Pro", .AdditionalData = New List(Of String) From {"Puestos#5"}})
        Assert.Equal({EnumlicenseType.Final_Customer.ToString(), EnumProductMode.Pro.ToString(), "Puestos", "5"},
                     {granted.LicenseType.ToString(), granted.ProductMode.ToString(), granted.Data(0), granted.Value(0)})
    End Sub

    <Fact>
    Public Sub DistributorDialogFillsItsDataAndOpensHelp()
        Using form As New frmDistributor()
            Dim help = WhenShown(Of ShowIDUnique)(
                Sub(f)
                    Assert.Equal(AgentConfig.Instance.IdUniqueComputer, f.TxtIdUnique.Text)
                    f.Tag = f.LnkHelp.Text
                    f.CmdClose.PerformClick()
                End Sub)
            WhenShown(Of frmDistributor)(
                Sub(f)
                    f.CmdHelp.PerformClick()
                    f.ChkItsForAClient.Checked = True
                    f.TxtUserName.Text = " cliente "
                    f.TxtPassword.Text = " clave "
                    f.CmdOk.PerformClick()
                End Sub)
            Assert.Equal(DialogResult.OK, form.ShowDialog())
            Assert.True(help.IsCompleted)
            Assert.True(form.ItsALicenseForAClient)
            Assert.Equal({"cliente", "clave"}, {form.ClientUserName, form.ClientPassword})
        End Using
    End Sub

    <Fact>
    Public Sub ClientDataFormListsItsProblems()
        Using form As New frmUntrustedClientData()
            form.TxtCIF.Text = "B1" : form.TxtName.Text = "N" : form.TxtAddress.Text = "" : form.TxtCity.Text = "C"
            form.TxtPhone.Text = "12ab" : form.TxtMail.Text = "sin-arroba"
            Dim problems = form.Problemas()
            Assert.Equal(3, problems.Count)
            Assert.All(problems, Sub(p) Assert.StartsWith("- ", p))
        End Using
    End Sub
End Class
