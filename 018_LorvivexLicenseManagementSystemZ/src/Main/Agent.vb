' Exposes the licensing functions through one entry point that dispatches on a string name.
' Constructing an Agent resolves an IImplementedFunctions instance from the AgentIoC container,
' keeps it for the object's lifetime and enables visual styles. InvokeFunction then maps a
' function name and an array of string arguments onto that instance, parsing the numeric arguments
' as it goes. ImplementedFunctions lists the method names declared on the interface.
Imports Lorvivex.LicenseManagementSystem.ZaldaRen.Interfaces
Imports Lorvivex.LicenseManagementSystem.Log
Imports Lorvivex.LicenseManagementSystem.Misc
Imports Microsoft.Practices.Unity


Namespace Main
'________________________________________________________________________________________
<Runtime.InteropServices.Guid("1A425ACB-1D90-4E91-BB8B-02CCF4477641")>
Public Class Agent
    Implements IAgent

#Region " Private Fields "
    Private ReadOnly _ImplementedFunctions As IImplementedFunctions
#End Region

#Region " Constructors "
    Sub New()
        MyBase.New()
        'Using unity to resolve constructor injection
        _ImplementedFunctions = AgentIoC.Container.Resolve(Of IImplementedFunctions)()
        InitializeSystem()
    End Sub
#End Region

#Region " Private Methods "
    Private Sub InitializeSystem()
        ' Visual styles apply only to forms and controls created afterwards, and this runs in the
        ' constructor, before InvokeFunction can open any form.
        Application.EnableVisualStyles()
        Dim responseCode As EnumResponseCode = EnumResponseCode.OK
    End Sub
#End Region

#Region " Methods "
    Public Function InvokeFunction(FunctionName As String, ByRef params() As String) As IResponse Implements IAgent.InvokeFunction

        LogModule.LogToFile("----------------------------")
        LogModule.LogToFile("Función Invoke: Llamando " + FunctionName)

        Select Case FunctionName
            Case "CanIRun"
                ' Four arguments are product name, version id, major version and mode id. Three
                ' arguments drop the product name and use a fixed one instead, so {"1","2","1"}
                ' calls CanIRun with that fixed name and 1, 2, 1. Integer.Parse throws
                ' FormatException on non-numeric text.
                If params.Count = 4 Then
                    Return _ImplementedFunctions.CanIRun(params(0).ToString(), Integer.Parse(params(1)), Integer.Parse(params(2)), Integer.Parse(params(3)))
                ElseIf params.Count = 3 Then
                    Return _ImplementedFunctions.CanIRun("DigiIdentidad", Integer.Parse(params(0)), Integer.Parse(params(1)), Integer.Parse(params(2)))
                Else
                    Throw New Exception("Número de parámetros incorrecto para la función CanIRun, Debe suministrar 4 parámetros")
                End If
            Case "CanIUpdate"
                ' Neither this case nor the ones below check the count. Too few entries throw
                ' IndexOutOfRangeException, and extra entries are ignored.
                Return _ImplementedFunctions.CanIUpdate(params(0).ToString(), Integer.Parse(params(1)), Integer.Parse(params(2)))
            Case "GiveMeMyIdComputer"
                Return _ImplementedFunctions.GiveMeMyIdComputer()
            Case "HaveIRight"
                Return _ImplementedFunctions.HaveIRight(params(0).ToString(), Integer.Parse(params(1)))
            Case "CanIRunBackwardCompatibility"
                Return _ImplementedFunctions.CanIRunBackwardCompatibility(params(0).ToString(), Integer.Parse(params(1)), Integer.Parse(params(2)), Integer.Parse(params(3)), params(4))
            Case "CanIRunWithoutUI"
                Return _ImplementedFunctions.CanIRunWithoutUI(params(0).ToString(), Integer.Parse(params(1)), Integer.Parse(params(2)), Integer.Parse(params(3)), params(4).ToString(), params(5).ToString())
            Case "GetServerInformation"
                Return _ImplementedFunctions.GetServerInformation()
            Case Else
                ' An unknown name returns a FunctionNotImplemented response that carries the name,
                ' instead of throwing.
                Return ResponseStore.CreateIResponse(EnumResponseCode.FunctionNotImplemented, FunctionName)
        End Select

    End Function

    Function ImplementedFunctions() As String() Implements IAgent.ImplementedFunctions
        ' GetMethods on an interface type returns the methods declared on that interface, so this
        ' list follows the interface rather than the Select Case above, and reflection returns the
        ' names in no guaranteed order.
        Dim methodds As Reflection.MethodInfo() = GetType(IImplementedFunctions).GetMethods()
        Dim methoddsNamesArray As String() = methodds.Select(Function(f) f.Name).ToArray()
        Return methoddsNamesArray
    End Function

#End Region

End Class
'________________________________________________________________________________________
End Namespace
