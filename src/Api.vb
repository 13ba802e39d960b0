' Defines two Integer-backed enumerations and holds no logic.
Namespace EvvoVan
#Region "Enumy"
Public Enum conOps As Integer
    conDaneX = 0
    conBin = 1
    conLib = 2
    conBin1 = 3
End Enum
#End Region

#Region "ApiString"
''' <summary>
''' Without an access modifier this is Friend; members take values 0, 1, 2 in order.
''' </summary>
Enum ApiStringType
    astAnsi
    astUnicode
    astUTF8
End Enum
#End Region

End Namespace
