''' <summary>
''' Product master SYOHN: one row per KAISYA, TENPO, CD (= JAN); store 0 holds the master when
''' products are locked to one store.
''' </summary>
Public Class mclsSYOHN
    Inherits clsCommDB.mclsTableBase

    Public Structure SYOHN_Data
        Public mintKAISYA As Integer
        Public mintTENPO As Integer
        Public mlngCD As Long
        Public mlngSCD As Long
        Public mstrNM As String
        Public mintSIIRE As Integer
        Public mintBUMON As Integer
        Public mintMAKER As Integer
        Public mstrHINBAN As String
        Public mstrCOLOR As String
        Public mstrSSIZE As String
        Public mintURITAX As Integer
        Public mintSIRTAX As Integer
        Public mintITAK As Integer
        Public mlngTANTO As Long
        Public mdecTEIKA As Decimal
        Public mdecUKINS As Decimal
        Public mdecUKIN As Decimal
        Public mdecDKINS As Decimal
        Public mdecDKIN As Decimal
        Public mintCOLONO As Integer
        Public mintSIZENO As Integer
        Public mintKISETU As Integer
        Public mintGENKA As Integer
        Public mintPRES As Integer
        Public mintKIKAKCD1 As Integer
        Public mintKIKAKCD2 As Integer
        Public mintKIKAKCD3 As Integer
        Public mintKIKAKCD4 As Integer
        Public mintKIKAKCD5 As Integer
        Public mintKIKAKCD6 As Integer
        Public mintHINKUBN1 As Integer
        Public mintHINKUBN2 As Integer
        Public mintKINKYU As Integer
        Public mintMENKUBN As Integer
        Public mintDELDATE As Integer
        Public mintTNMTNO As Integer
        Public mstrPGMID As String
    End Structure

    Public mintKaisya As Integer
    Public mintTenpo As Integer
    Public mintTenpo_S As Integer
    Public mlngCd As Long
    Public mintKinkyu As Integer

    Public mudtSYOHN(0) As SYOHN_Data
    Public mbln有効(SYOHN_COUNT - 1) As Boolean

    Public mdecZKOSU_Sa As Decimal
    Public mdecZDKEI_Sa As Decimal
    Public mdecZUKEI_sa As Decimal

    ''' <summary>Columns of SYOHN in the order of the SYOHN_* indexes.</summary>
    Private Shared ReadOnly mstrCOLUMNS() As String = {"SIIRE", "SCD", "NM", "BUMON", "MAKER", "HINBAN", "COLOR", "SSIZE",
        "URITAX", "SIRTAX", "ITAK", "TANTO", "TEIKA", "UKINS", "UKIN", "DKINS", "DKIN", "COLONO", "SIZENO", "KISETU", "GENKA",
        "PRES", "KIKAKCD1", "KIKAKCD2", "KIKAKCD3", "KIKAKCD4", "KIKAKCD5", "KIKAKCD6", "HINKUBN1", "HINKUBN2"}

    Private Function FncValues() As Object()
        With mudtSYOHN(0)
            Return New Object() {.mintSIIRE, .mlngSCD, .mstrNM, .mintBUMON, .mintMAKER, .mstrHINBAN, .mstrCOLOR, .mstrSSIZE,
                .mintURITAX, .mintSIRTAX, .mintITAK, .mlngTANTO, .mdecTEIKA, .mdecUKINS, .mdecUKIN, .mdecDKINS, .mdecDKIN, .mintCOLONO,
                .mintSIZENO, .mintKISETU, .mintGENKA, .mintPRES, .mintKIKAKCD1, .mintKIKAKCD2, .mintKIKAKCD3, .mintKIKAKCD4,
                .mintKIKAKCD5, .mintKIKAKCD6, .mintHINKUBN1, .mintHINKUBN2}
        End With
    End Function

    ''' <summary>Empties element 0 and the stock deltas; the key fields stay.</summary>
    Public Sub sub商品_Clear_All()
        mudtSYOHN(0) = New SYOHN_Data
        mdecZKOSU_Sa = 0
        mdecZDKEI_Sa = 0
        mdecZUKEI_sa = 0
    End Sub

    Private Function FncKey_SQL(ByVal intKaisya As Integer, ByVal intTenpo As Integer, ByVal lngCd As Long) As String
        Return " WHERE KAISYA = " & V("W_KAISYA", intKaisya) & " AND TENPO = " & V("W_TENPO", intTenpo) & " AND CD = " & V("W_CD", lngCd)
    End Function

    ''' <summary>Deletes the row of mintKaisya, mintTenpo, mlngCd.</summary>
    Public Sub subSYOHN_Delete_SQL(ByRef strSQL As String)
        subValues_Clear()
        strSQL = "DELETE FROM SYOHN" & FncKey_SQL(mintKaisya, mintTenpo, mlngCd)
    End Sub

    ''' <summary>Inserts element 0.</summary>
    Public Sub subSYOHN_Insert_SQL(ByRef strSQL As String)
        subValues_Clear()
        With mudtSYOHN(0)
            strSQL = FncInsert_SQL("SYOHN",
                {"KAISYA", "TENPO", "CD", "KINKYU", "MENKUBN", "DELDATE", "SETDATE", "KOSDATE", "KOSTIME", "TNMTNO", "PGMID"}.Concat(mstrCOLUMNS).ToArray(),
                New Object() {.mintKAISYA, .mintTENPO, .mlngCD, .mintKINKYU, .mintMENKUBN, .mintDELDATE, mobjcommDB.mintSYSDATE,
                              mobjcommDB.mintSYSDATE, mobjcommDB.mintSYSDATE_Time, .mintTNMTNO, .mstrPGMID}.Concat(FncValues()).ToArray())
        End With
    End Sub

    ''' <summary>Sets the columns flagged in mbln有効, and DELDATE and the stamps, on element 0's row.</summary>
    Public Sub subSYOHN_UpDate_SQL(ByRef strSQL As String)
        subValues_Clear()
        With mudtSYOHN(0)
            Dim strSet As String = FncSet_SQL(mstrCOLUMNS, FncValues(), mbln有効)
            strSQL = "UPDATE SYOHN SET " & strSet & If(strSet = "", "", ", ") _
                & FncSet_SQL({"DELDATE", "HENDATE", "KOSDATE", "KOSTIME", "TNMTNO", "PGMID"},
                             {.mintDELDATE, mobjcommDB.mintSYSDATE, mobjcommDB.mintSYSDATE, mobjcommDB.mintSYSDATE_Time, .mintTNMTNO, .mstrPGMID}) _
                & FncKey_SQL(.mintKAISYA, .mintTENPO, .mlngCD)
        End With
    End Sub

    ''' <summary>INSERT ... SELECT copying the product of store intTenpo_S to store intTenpo.</summary>
    Private Function FncCopy_SQL(ByVal intKaisya As Integer, ByVal intTenpo_S As Integer, ByVal intTenpo As Integer, ByVal lngCd As Long, ByVal strKinkyu As String) As String
        Dim strColumns As String = String.Join(", ", mstrCOLUMNS) & ", MENKUBN, TNMTNO, PGMID"
        Return "INSERT INTO SYOHN (KAISYA, TENPO, CD, KINKYU, SETDATE, KOSDATE, KOSTIME, " & strColumns & ")" _
            & " SELECT KAISYA, " & V("TENPO", intTenpo) & ", CD, " & strKinkyu & ", " & V("SETDATE", mobjcommDB.mintSYSDATE) _
            & ", " & V("KOSDATE", mobjcommDB.mintSYSDATE) & ", " & V("KOSTIME", mobjcommDB.mintSYSDATE_Time) & ", " & strColumns _
            & " FROM SYOHN" & FncKey_SQL(intKaisya, intTenpo_S, lngCd)
    End Function

    ''' <summary>Copies the row of store mintTenpo_S to store mintTenpo with KINKYU = mintKinkyu.</summary>
    Public Sub sub店間コピー_SQL_1(ByRef strSQL As String)
        subValues_Clear()
        strSQL = FncCopy_SQL(mintKaisya, mintTenpo_S, mintTenpo, mlngCd, V("KINKYU", mintKinkyu))
    End Sub

    ''' <summary>Queues element 0's product for sending: one row in SSYOHN.</summary>
    Public Function Fnc送信商品ファイル処理(ByVal intMode As Integer) As Boolean
        subValues_Clear()
        With mudtSYOHN(0)
            Return FncSQL_write_Exec_No(FncInsert_SQL("SSYOHN", {"KAISYA", "TENPO", "CD", "SMODE", "SETDATE", "SETTIME"},
                New Object() {.mintKAISYA, .mintTENPO, .mlngCD, intMode, mobjcommDB.mintSYSDATE, mobjcommDB.mintSYSDATE_Time}))
        End With
    End Function

    Private Function Fnc在庫差分(ByVal intKaisya As Integer, ByVal intTenpo As Integer, ByVal lngCd As Long) As Boolean
        subValues_Clear()
        Return FncSQL_write_Exec_No("UPDATE SYOHN SET ZKOSU = ZKOSU + " & V("ZKOSU", mdecZKOSU_Sa) _
            & ", ZDKEI = ZDKEI + " & V("ZDKEI", mdecZDKEI_Sa) & ", ZUKEI = ZUKEI + " & V("ZUKEI", mdecZUKEI_sa) _
            & FncKey_SQL(intKaisya, intTenpo, lngCd))
    End Function

    ''' <summary>Adds the stock deltas to the row of mintKaisya, mintTenpo, mlngCd.</summary>
    Public Function Fnc在庫差分追加() As Boolean
        Return Fnc在庫差分(mintKaisya, mintTenpo, mlngCd)
    End Function

    ''' <summary>
    ''' Makes sure element 0's store has the product (copied from store 0 when missing) and, with
    ''' blnZaiko, adds the stock deltas to it.
    ''' </summary>
    Public Function Fnc店舗固定_Insert(ByVal blnZaiko As Boolean) As Boolean
        With mudtSYOHN(0)
            subValues_Clear()
            Dim strSQL As String = FncCopy_SQL(.mintKAISYA, 0, .mintTENPO, .mlngCD, "KINKYU") _
                & " AND NOT EXISTS (SELECT 1 FROM SYOHN WHERE KAISYA = " & V("N_KAISYA", .mintKAISYA) _
                & " AND TENPO = " & V("N_TENPO", .mintTENPO) & " AND CD = " & V("N_CD", .mlngCD) & ")"
            If Not FncSQL_write_Exec_No(strSQL) Then Return False
            Return Not blnZaiko OrElse Fnc在庫差分(.mintKAISYA, .mintTENPO, .mlngCD)
        End With
    End Function

    ''' <summary>Writes element 0's DKIN, DKINS, GENKA and PRES to every store's row of mintKaisya, mlngCd.</summary>
    Public Function Fnc商品_原価変更処理(ByVal intDate As Integer, ByVal intTime As Integer) As Boolean
        subValues_Clear()
        With mudtSYOHN(0)
            Return FncSQL_write_Exec_No("UPDATE SYOHN SET " _
                & FncSet_SQL({"DKIN", "DKINS", "GENKA", "PRES", "KOSDATE", "KOSTIME"}, New Object() {.mdecDKIN, .mdecDKINS, .mintGENKA, .mintPRES, intDate, intTime}) _
                & " WHERE KAISYA = " & V("W_KAISYA", mintKaisya) & " AND CD = " & V("W_CD", mlngCd))
        End With
    End Function

    ''' <summary>Keeps the latest purchase date (slip kind 36, the only kind called) in SIDATE.</summary>
    Public Function Fnc取引日付_Syori(ByVal intDENPNO As Integer, ByVal intSDate As Integer, ByVal intKaisya As Integer, ByVal intTenpo As Integer, ByVal lngJAN As Long, ByVal intDate As Integer, ByVal intTime As Integer) As Boolean
        subValues_Clear()
        Return FncSQL_write_Exec_No("UPDATE SYOHN SET SIDATE = GREATEST(SIDATE, " & V("SIDATE", intSDate) & "), " _
            & FncSet_SQL({"KOSDATE", "KOSTIME"}, New Object() {intDate, intTime}) & FncKey_SQL(intKaisya, intTenpo, lngJAN))
    End Function

    ''' <summary>
    ''' Keeps the latest purchase date in SIDATE and sets the first shelf date SSDATE (NDATE, or the
    ''' slip date when NDATE is 0) while it is 0.
    ''' </summary>
    Public Function Fnc店頭投入日_Syori(ByVal intNDate As Integer, ByVal intSDate As Integer, ByVal intTenpo As Integer, ByVal intKaisya As Integer, ByVal lngJAN As Long) As Boolean
        subValues_Clear()
        Return FncSQL_write_Exec_No("UPDATE SYOHN SET SIDATE = GREATEST(SIDATE, " & V("SIDATE", intSDate) & ")" _
            & ", SSDATE = CASE WHEN SSDATE = 0 THEN " & V("SSDATE", If(intNDate = 0, intSDate, intNDate)) & " ELSE SSDATE END" _
            & FncKey_SQL(intKaisya, intTenpo, lngJAN))
    End Function
End Class
