Namespace Interfaces
    ''' <summary>
    ''' Each code is set explicitly, so reordering members leaves every value unchanged.
    ''' </summary>
    Public Enum EnumResponseCode
        OK = 0
        OperationGranted = 1
        CancelledByUser = 2
        IOFail = 3
        UnauthorizedAccess = 4
        WebserviceTimeOut = 5
        SecurityFail = 6
        Serialize = 7
        ThisFileIsNotForMe = 8
        Unauthorized = 9
        WebOperationFail = 10
        ''' <summary>
        ''' Because two names share 11, converting the value 11 back to a name may give either one.
        ''' </summary>
        NotImplPoperation = 11
        ''' <summary>
        ''' The same code as NotImplPoperation, under the name the agent uses.
        ''' </summary>
        FunctionNotImplemented = 11
        PreactivatedRejected = 12
        LicenseFileNotFound = 13
        YouHaveNotRights = 14
        Server = 15
    End Enum

    Public Enum EnumlicenseType
        ''' <summary>
        ''' Later members take consecutive values from 1, so Demo_Final_Customer is 1 and
        ''' Preactivated is 12.
        ''' </summary>
        None = 0
        Demo_Final_Customer
        Final_Customer
        Demo_Distributor
        Final_Distributor
        Demo_Integrator
        Final_Integrator
        demo
        trial
        testing
        AnnualGuest
        MonthlyGuest
        Preactivated
    End Enum

    Public Enum EnumProductMode
        ''' <summary>
        ''' Implicit values run upward: Lite is 1, Standard 2, and Ultimate 5.
        ''' </summary>
        None = 0
        Lite
        Standard
        Pro
        FULL
        Ultimate
    End Enum
End Namespace
