' Defines one request row that pairs numeric ids with the readable names shown to users. Through
' INotifyPropertyChanged it raises change notifications, so bound views can refresh. The id
' properties carry Browsable(False), which hides them from property browsers and grids built from
' component metadata. The names, key and distributor fields stay visible under their DisplayName
' labels.
Imports System.ComponentModel

<System.Runtime.InteropServices.ComVisible(False)>
Public Interface IDisplayRequest
    Inherits INotifyPropertyChanged

    <Browsable(False)> <DisplayName("Id del Producto")>Property IdProduct() As Integer
    <Browsable(False)> <DisplayName ("Id de la versión")>Property IdVersion() As Integer
    <Browsable(False)> <DisplayName("Id de la versión Instalada")>Property IdInstalledVersion() As Integer
    <Browsable(false)> <DisplayName("Id Tipo de la Petición")> Property IdRequestType() As Integer
    <Browsable(False)> <DisplayName("Id de la Razón")> Property IdReason() As Integer
    <Browsable(False)> <DisplayName("Id de la Modalidad del Producto")> Property IdProductMode() As Integer
    <DisplayName("Producto")> Property ProductName() As String
    <DisplayName("Versión")> Property VersionName() As String
    <DisplayName("Versión instalada")> Property InstalledVersionName() As String
    <DisplayName("Modalidad")> Property ProductModeName() As String
    <DisplayName("Tipo de la Petición")> Property RequestTypeName() As String
    <DisplayName("Razón")> Property ReasonName() As String
    <DisplayName("Clave")>Property Key() As String
    <DisplayName("Distribuidor")>Property Distributor() As Boolean
    ''' <summary>
    ''' IdDistributor is nullable, so a request can hold no distributor id while the Distributor
    ''' flag, code and pass fields remain.
    ''' </summary>
    <DisplayName("Id del Distribuidor"), Browsable(False)>Property IdDistributor() As Integer?
    <DisplayName("Código del Distribuidor")> Property DistributorCode() As String
    <DisplayName("Clave de Distribuidor")> Property DistributorPass() As String
End Interface
