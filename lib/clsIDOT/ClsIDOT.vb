''' <summary>Cost change of every row of the company and JAN in transfers IDOTM.</summary>
Public Class ClsIDOT
    Inherits clsCommDB.mclsTableBase

    Public mintKaisya As Integer
    Public mlngJAN As Long

    Public Function Fnc移動_原価変更処理(ByVal intDate As Integer, ByVal intTime As Integer, ByVal decDKIN As Decimal, ByVal decDKINS As Decimal) As Boolean
        Return Fnc原価変更("IDOTM", mintKaisya, mlngJAN, intDate, intTime, decDKIN, decDKINS)
    End Function
End Class
