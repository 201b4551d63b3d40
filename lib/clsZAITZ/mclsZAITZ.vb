''' <summary>Cost change of every row of the company and JAN in scheduled stock ZAITZM.</summary>
Public Class mclsZAITZ
    Inherits clsCommDB.mclsTableBase

    Public mintZKAISYA As Integer
    Public mlngZJAN As Long

    Public Function Fnc在庫_原価変更処理(ByVal intDate As Integer, ByVal intTime As Integer, ByVal decDKIN As Decimal, ByVal decDKINS As Decimal) As Boolean
        Return Fnc原価変更("ZAITZM", mintZKAISYA, mlngZJAN, intDate, intTime, decDKIN, decDKINS)
    End Function
End Class
