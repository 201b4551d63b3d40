''' <summary>Last purchase per KAISYA, TENPO, JAN (LASTSIIRE).</summary>
Public Class mclsLastSiire
    Inherits clsCommDB.mclsTableBase

    Public mintKAISYA As Integer
    Public mintTENPO As Integer
    Public mlngJAN As Long
    Public mintLDATE As Integer
    Public mintSIIRE As Integer
    Public mdecDKIN As Decimal
    Public mdecDKINS As Decimal
    Public mdecUKIN As Decimal
    Public mdecUKINS As Decimal
    Public mintTNMTNO As Integer
    Public mstrPGMID As String

    ''' <summary>
    ''' Inserts the last purchase of KAISYA, TENPO, JAN, or overwrites it when its LDATE is not
    ''' later than mintLDATE: an older slip leaves a newer row alone.
    ''' </summary>
    Public Function Fnc最終仕入書込み() As Boolean
        Dim strColumns() As String = {"LDATE", "SIIRE", "DKIN", "DKINS", "UKIN", "UKINS", "KOSDATE", "KOSTIME", "TNMTNO", "PGMID"}
        Dim objValues() As Object = {mintLDATE, mintSIIRE, mdecDKIN, mdecDKINS, mdecUKIN, mdecUKINS,
                                     mobjcommDB.mintSYSDATE, mobjcommDB.mintSYSDATE_Time, mintTNMTNO, mstrPGMID}
        subValues_Clear()
        Dim strKey As String = " WHERE KAISYA = " & V("W_KAISYA", mintKAISYA) & " AND TENPO = " & V("W_TENPO", mintTENPO) & " AND JAN = " & V("W_JAN", mlngJAN)
        Dim intCount As Integer = FncSQL_Count_Exec("UPDATE LASTSIIRE SET " & FncSet_SQL(strColumns, objValues) & strKey & " AND LDATE <= " & V("W_LDATE", mintLDATE))
        If intCount <> 0 Then Return intCount > 0

        Dim rdr As OracleDataReader = FncSQL_Read("SELECT COUNT(*) FROM LASTSIIRE" & strKey)
        If rdr Is Nothing OrElse Not rdr.Read() Then Return False
        If CInt(rdr(0)) > 0 Then Return True
        subValues_Clear()
        Return FncSQL_write_Exec_No(FncInsert_SQL("LASTSIIRE", {"KAISYA", "TENPO", "JAN", "SETDATE"}.Concat(strColumns).ToArray(),
            New Object() {mintKAISYA, mintTENPO, mlngJAN, mobjcommDB.mintSYSDATE}.Concat(objValues).ToArray()))
    End Function
End Class
