''' <summary>Store master TENPO (KAISYA, CD, TANA_DATE).</summary>
Public Class mclsTENPO
    Inherits clsCommDB.mclsTableBase

    Public Structure TENPO_Data
        Public mintKAISYA As Integer
        Public mintCD As Integer
        Public mintTANA_DATE As Integer     '最終棚卸日
    End Structure

    Public mudtTENPO() As TENPO_Data

    ''' <summary>Reads the last stocktake date of element 0's store into it; True when found.</summary>
    Public Function fnc店舗_get() As Boolean
        subValues_Clear()
        Dim rdr As OracleDataReader = FncSQL_Read("SELECT NVL(TANA_DATE, 0) AS TANA_DATE FROM TENPO" _
            & " WHERE KAISYA = " & V("KAISYA", mudtTENPO(0).mintKAISYA) & " AND CD = " & V("CD", mudtTENPO(0).mintCD))
        If rdr Is Nothing Then Return False
        If Not rdr.Read() Then rdr.Close() : Return False
        mudtTENPO(0).mintTANA_DATE = CInt(rdr("TANA_DATE"))
        rdr.Close()
        Return True
    End Function
End Class
