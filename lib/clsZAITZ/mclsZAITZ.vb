''' <summary>Scheduled stock ZAITZM.</summary>
Public Class mclsZAITZ
    Inherits clsCommDB.mclsTableBase

    Public mintZKAISYA As Integer
    Public mlngZJAN As Long

    Public Function Fnc在庫_原価変更処理(ByVal intDate As Integer, ByVal intTime As Integer, ByVal decDKIN As Decimal, ByVal decDKINS As Decimal) As Boolean
        Throw New NotImplementedException()
    End Function
End Class
