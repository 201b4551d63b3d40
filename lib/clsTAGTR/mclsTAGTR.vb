''' <summary>Tag rows TAGTR, one per slip line (record keys) and found by the search keys (_N).</summary>
Public Class mclsTAGTR
    Inherits clsCommDB.mclsTableBase

    ''' <summary>
    ''' The fields follow the column order of FncColumns; CM1, CM2 and TEIKA are written only while
    ''' mblnCM is True.
    ''' </summary>
    Public Structure TAGTR_Data
        Public mintLABELNO As Integer
        Public mintNDATE As Integer
        Public mlngTANTO As Long
        Public mintITAK As Integer
        Public mintMaker As Integer
        Public mintBUMON As Integer
        Public mstrBUMONNm As String
        Public mlngJAN As Long
        Public mstrJANNM As String
        Public mintTOKUBAI As Integer
        Public mdecKOSU As Decimal
        Public mdecUKIN As Decimal
        Public mdecUKINS As Decimal
        Public mdecDKIN As Decimal
        Public mdecDKINS As Decimal
        Public mstrHINBAN As String
        Public mintCOLONO As Integer
        Public mstrCOLONM As String
        Public mintSIZENO As Integer
        Public mstrSIZENM As String
        Public mintKISETU As Integer
        Public mstrMEMO1 As String
        Public mstrMEMO2 As String
        Public mstrKISETUNM As String
        Public mstrHINKUBNNM As String
        Public mintCM1 As Integer
        Public mintCM2 As Integer
        Public mdecTEIKA As Decimal
    End Structure

    'レコードキー
    Public mintKAISYA As Integer
    ''' <summary>
    ''' The record keys are written by insert and by the SET of update, and they are matched by
    ''' delete.
    ''' </summary>
    Public mintS_DATE As Integer
    Public mintTENPO As Integer
    Public mintDENPNO As Integer
    Public mintKUBN As Integer
    Public mintSIIRE As Integer
    Public mintDENP As Integer
    Public mintSEQ As Integer
    Public mintGYO As Integer
    Public mintMGYO As Integer
    '検索キー
    Public mintS_DATE_N As Integer
    ''' <summary>
    ''' The search keys appear only in the WHERE of subTAG_UpDate_SQL, so an update finds the row by
    ''' these values and can move it to new record keys.
    ''' </summary>
    Public mintTENPO_N As Integer
    Public mintDENPNO_N As Integer
    Public mintKUBN_N As Integer
    Public mintSIIRE_N As Integer
    Public mintDENP_N As Integer
    Public mintSEQ_N As Integer

    Public mintTNMTNO As Integer
    Public mstrPGMID As String
    Public mudtTAGTR(0) As TAGTR_Data

    ''' <summary>
    ''' Stays False until SubTAGTR_CMTEIKA_Check runs, and while it is False every statement leaves
    ''' out the three columns.
    ''' </summary>
    Private mblnCM As Boolean   'TAGTR has the CM1, CM2 and TEIKA columns

    Private Function FncColumns() As String()
        ' There are 25 base columns, or 28 when mblnCM is True.
        Dim strColumns() As String = {"LABELNO", "NDATE", "TANTO", "ITAK", "MAKER", "BUMON", "BUMONNM", "JAN", "JANNM",
            "TOKUBAI", "KOSU", "UKIN", "UKINS", "DKIN", "DKINS", "HINBAN", "COLONO", "COLONM", "SIZENO", "SIZENM", "KISETU",
            "MEMO1", "MEMO2", "KISETUNM", "HINKUBNNM"}
        Return If(mblnCM, strColumns.Concat({"CM1", "CM2", "TEIKA"}).ToArray(), strColumns)
    End Function

    Private Function FncValues() As Object()
        With mudtTAGTR(0)
            Dim objValues() As Object = {.mintLABELNO, .mintNDATE, .mlngTANTO, .mintITAK, .mintMaker, .mintBUMON, .mstrBUMONNm,
                .mlngJAN, .mstrJANNM, .mintTOKUBAI, .mdecKOSU, .mdecUKIN, .mdecUKINS, .mdecDKIN, .mdecDKINS, .mstrHINBAN,
                .mintCOLONO, .mstrCOLONM, .mintSIZENO, .mstrSIZENM, .mintKISETU, .mstrMEMO1, .mstrMEMO2, .mstrKISETUNM, .mstrHINKUBNNM}
            ' Must stay in step with FncColumns, including the same mblnCM test.
            Return If(mblnCM, objValues.Concat(New Object() {.mintCM1, .mintCM2, .mdecTEIKA}).ToArray(), objValues)
        End With
    End Function

    ''' <summary>
    ''' The key names also serve as bind names in the delete, insert and update builders.
    ''' </summary>
    Private Shared ReadOnly mstrKEYS() As String = {"KAISYA", "S_DATE", "TENPO", "DENPNO", "KUBN", "SIIRE", "DENP", "SEQ", "GYO", "MGYO"}

    Private Function FncKeys() As Object()
        ' The values are in the order of mstrKEYS.
        Return New Object() {mintKAISYA, mintS_DATE, mintTENPO, mintDENPNO, mintKUBN, mintSIIRE, mintDENP, mintSEQ, mintGYO, mintMGYO}
    End Function

    Public Sub subTAG_Clear_All()
        ' The record and search keys are kept.
        mudtTAGTR(0) = New TAGTR_Data
    End Sub

    ''' <summary>Probes TAGTR for the CM1 column and remembers whether it is there.</summary>
    Public Sub SubTAGTR_CMTEIKA_Check()
        subValues_Clear()
        ' Any read error leaves rdr as Nothing, so mblnCM becomes False and FncSQL_Read writes a
        ' log line; on success the reader is closed without reading a row.
        Dim rdr As OracleDataReader = FncSQL_Read("SELECT CM1 FROM TAGTR WHERE ROWNUM = 1")
        mblnCM = rdr IsNot Nothing
        If mblnCM Then rdr.Close()
    End Sub

    ''' <summary>Deletes the row of the record keys.</summary>
    Public Sub subTAG_Delete_SQL(ByRef strSQL As String)
        subValues_Clear()
        Dim lstWhere As New List(Of String)
        Dim objKeys() As Object = FncKeys()
        For i As Integer = 0 To mstrKEYS.Length - 1
            ' For example, mintKAISYA = 1 adds "KAISYA = :KAISYA" bound to 1, and the ten
            ' conditions are joined with AND.
            lstWhere.Add(mstrKEYS(i) & " = " & V(mstrKEYS(i), objKeys(i)))
        Next
        strSQL = "DELETE FROM TAGTR WHERE " & String.Join(" AND ", lstWhere)
    End Sub

    Public Sub subTAG_Insert_SQL(ByRef strSQL As String)
        subValues_Clear()
        ' The columns are the 10 keys, then 25 or 28 values, then 5 stamps: 40 or 43 binds in all.
        strSQL = FncInsert_SQL("TAGTR", mstrKEYS.Concat(FncColumns()).Concat({"SETDATE", "KOSDATE", "KOSTIME", "TNMTNO", "PGMID"}).ToArray(),
            FncKeys().Concat(FncValues()).Concat(New Object() {mobjcommDB.mintSYSDATE, mobjcommDB.mintSYSDATE,
                                                               mobjcommDB.mintSYSDATE_Time, mintTNMTNO, mstrPGMID}).ToArray())
    End Sub

    ''' <summary>Finds the row by KAISYA, the search keys, GYO and MGYO; writes the record keys and element 0.</summary>
    Public Sub subTAG_UpDate_SQL(ByRef strSQL As String)
        subValues_Clear()
        ' The SET binds use the plain key names, so the WHERE binds take distinct names (W_ prefix
        ' or _N suffix), since a repeated name would add a second parameter with that name. GYO
        ' and MGYO are matched with the same record fields that the SET writes, so the line
        ' numbers stay unchanged.
        strSQL = "UPDATE TAGTR SET " _
            & FncSet_SQL(mstrKEYS.Concat(FncColumns()).Concat({"HENDATE", "KOSDATE", "KOSTIME", "TNMTNO", "PGMID"}).ToArray(),
                         FncKeys().Concat(FncValues()).Concat(New Object() {mobjcommDB.mintSYSDATE, mobjcommDB.mintSYSDATE,
                                                                            mobjcommDB.mintSYSDATE_Time, mintTNMTNO, mstrPGMID}).ToArray()) _
            & " WHERE KAISYA = " & V("W_KAISYA", mintKAISYA) & " AND S_DATE = " & V("S_DATE_N", mintS_DATE_N) _
            & " AND TENPO = " & V("TENPO_N", mintTENPO_N) & " AND DENPNO = " & V("DENPNO_N", mintDENPNO_N) _
            & " AND KUBN = " & V("KUBN_N", mintKUBN_N) & " AND SIIRE = " & V("SIIRE_N", mintSIIRE_N) _
            & " AND DENP = " & V("DENP_N", mintDENP_N) & " AND SEQ = " & V("SEQ_N", mintSEQ_N) _
            & " AND GYO = " & V("W_GYO", mintGYO) & " AND MGYO = " & V("W_MGYO", mintMGYO)
    End Sub
End Class
