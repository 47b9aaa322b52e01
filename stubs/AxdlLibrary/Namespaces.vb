' Stand-in for the vendor library's (AxdlLibrary) exchange enum, and for the namespaces the callers import but use nothing from.
Namespace AxdlLibrary.Enums
    Public Enum StockExchange
        AMEX
        BOX
        CBOE
        ISE
        NASDAQ
        PCX
        PHLX
        CommandProvider
        Composite
        Pacific
        Philadelphia
        Nyse
        CisadlimIndex
    End Enum
End Namespace

Namespace AxdlLibrary.Api
    Friend Module ApiNamespace
    End Module
End Namespace

Namespace AxdlLibrary.Api.Common
    Friend Module CommonNamespace
    End Module
End Namespace

Namespace AxdlLibrary.Api.InputsParams
    Friend Module InputsParamsNamespace
    End Module
End Namespace

Namespace AxdlLibrary.Api.ErrorsObjects
    Friend Module ErrorsObjectsNamespace
    End Module
End Namespace

Namespace AxdlLibrary.Common
    Friend Module CommonNamespace
    End Module
End Namespace

Namespace AxdlLibrary.EncryptData
    Friend Module EncryptDataNamespace
    End Module
End Namespace

Namespace AxdlLibrary.DLHMath
    Friend Module DLHMathNamespace
    End Module
End Namespace
