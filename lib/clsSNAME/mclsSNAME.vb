''' <summary>Other-name master SNAME (KAISYA, MAIN, SUB, VALUE1, VALUE2).</summary>
Public Class mclsSNAME
    Inherits clsCommDB.mclsTableBase

    Public Structure SNAME_Data
        Public mintKAISYA As Integer
        Public mintMAIN As Integer
        Public mlngSUB As Long
        Public mdecVALUE1 As Decimal
        Public mdecVALUE2 As Decimal
    End Structure

    Public mudtSNAME(0) As SNAME_Data

    ''' <summary>Reads VALUE1 and VALUE2 of element 0's key into it; True when the row exists.</summary>
    Public Function fncその他名_get() As Boolean
        subValues_Clear()
        Dim rdr As OracleDataReader = FncSQL_Read("SELECT NVL(VALUE1, 0) AS VALUE1, NVL(VALUE2, 0) AS VALUE2 FROM SNAME" _
            & " WHERE KAISYA = " & V("KAISYA", mudtSNAME(0).mintKAISYA) _
            & " AND MAIN = " & V("MAIN", mudtSNAME(0).mintMAIN) & " AND SUB = " & V("SUB", mudtSNAME(0).mlngSUB))
        If rdr Is Nothing Then Return False
        If Not rdr.Read() Then rdr.Close() : Return False
        mudtSNAME(0).mdecVALUE1 = CDec(rdr("VALUE1"))
        mudtSNAME(0).mdecVALUE2 = CDec(rdr("VALUE2"))
        rdr.Close()
        Return True
    End Function
End Class
