''' <summary>Transfers IDOTM.</summary>
Public Class ClsIDOT
    Inherits clsCommDB.mclsTableBase

    Public mintKaisya As Integer
    Public mlngJAN As Long

    Public Function Fnc移動_原価変更処理(ByVal intDate As Integer, ByVal intTime As Integer, ByVal decDKIN As Decimal, ByVal decDKINS As Decimal) As Boolean
        Throw New NotImplementedException()
    End Function
End Class
