Namespace EntityManagerCore
''' <summary>
''' The pay-item database's stored codes (written here; the project named it and declared it nowhere). A compute
''' method type is stored as ComputeMethodEnum's number, Standard as Undefined (0).
''' </summary>
Public Class DatabaseEnums
    Public Enum ComputeMethod As Integer
        Undefined = 0
        Criteria = 1
        Equation = 2
        Adhoc = 3
    End Enum
End Class
End Namespace
