''' <summary>Item master HINBAN, one row per KAISYA, MAKER, HINBAN.</summary>
Public Class mclsHINBAN
    Inherits clsCommDB.mclsTableBase

    ''' <summary>
    ''' The fields follow the order of mstrCOLUMNS, and FncValues reads them in that order.
    ''' </summary>
    Public Structure HINBAN_Data
        Public mstrHINBAN_Nm As String
        Public mintKISETU As Integer
        Public mintITEM As Integer
        Public mintKIKAKCD1 As Integer
        Public mintKIKAKCD2 As Integer
        Public mintKIKAKCD3 As Integer
        Public mintKIKAKCD4 As Integer
        Public mintKIKAKCD5 As Integer
        Public mintKIKAKCD6 As Integer
        Public mintHINKUBN1 As Integer
        Public mintHINKUBN2 As Integer
        Public mintLABELNO As Integer
        Public mdecUKIN As Decimal
        Public mdecGENKA As Decimal
        Public mdecPRES As Decimal
        Public mintITAK As Integer
        Public mdecTEIKA As Decimal
        Public mstrCOLOR As String
        Public mintSIZEPAT As Integer
    End Structure

    Public mintKAISYA As Integer
    Public mintMAKER As Integer
    Public mstrHINBAN As String
    Public mintTNMTNO As Integer
    Public mstrPGMID As String

    ''' <summary>
    ''' Every builder reads element 0 only.
    ''' </summary>
    Public mudtHINBAN(0) As HINBAN_Data
    ''' <summary>
    ''' There is one flag per HINBAN_* index: HINBAN_COUNT is 19, matching the 19 entries of
    ''' mstrCOLUMNS. The flags start False, so an update with no flag set writes only the stamps.
    ''' </summary>
    Public mbln有効(HINBAN_COUNT - 1) As Boolean

    
    ''' <summary>Columns of HINBAN in the order of the HINBAN_* indexes.</summary>
    Private Shared ReadOnly mstrCOLUMNS() As String = {"NM", "KISETU", "ITEM", "KIKAKCD1", "KIKAKCD2", "KIKAKCD3",
        "KIKAKCD4", "KIKAKCD5", "KIKAKCD6", "HINKUBN1", "HINKUBN2", "LABELNO", "UKIN", "GENKA", "PRES", "ITAK", "TEIKA", "COLOR", "SIZEPAT"}

    ''' <summary>
    ''' The values line up by position with mstrCOLUMNS, so adding a column means adding it at the
    ''' same position in both lists and adding an index constant.
    ''' </summary>
    Private Function FncValues() As Object()
        With mudtHINBAN(0)
            Return New Object() {.mstrHINBAN_Nm, .mintKISETU, .mintITEM, .mintKIKAKCD1, .mintKIKAKCD2, .mintKIKAKCD3,
                .mintKIKAKCD4, .mintKIKAKCD5, .mintKIKAKCD6, .mintHINKUBN1, .mintHINKUBN2, .mintLABELNO, .mdecUKIN, .mdecGENKA,
                .mdecPRES, .mintITAK, .mdecTEIKA, .mstrCOLOR, .mintSIZEPAT}
        End With
    End Function

    Private Function FncKey_SQL() As String
        ' The W_ prefix keeps the key binds apart from the SET binds of the same statement. The
        ' key comes from the class fields, not from element 0.
        Return " WHERE KAISYA = " & V("W_KAISYA", mintKAISYA) & " AND MAKER = " & V("W_MAKER", mintMAKER) & " AND HINBAN = " & V("W_HINBAN", mstrHINBAN)
    End Function

    ''' <summary>Empties element 0 only.</summary>
    Public Sub sub品番_Clear_All()
        ' The key fields and the mbln有効 flags are kept.
        mudtHINBAN(0) = New HINBAN_Data
    End Sub

    Public Sub sub品番_Delete_SQL(ByRef strSQL As String)
        subValues_Clear()
        strSQL = "DELETE FROM HINBAN" & FncKey_SQL()
    End Sub

    Public Sub sub品番_Insert_SQL(ByRef strSQL As String)
        subValues_Clear()
        ' The columns are 8 key and stamp columns followed by the 19 of mstrCOLUMNS, 27 in all,
        ' and the values are given in the same order.
        strSQL = FncInsert_SQL("HINBAN",
            {"KAISYA", "MAKER", "HINBAN", "SETDATE", "KOSDATE", "KOSTIME", "TNMTNO", "PGMID"}.Concat(mstrCOLUMNS).ToArray(),
            New Object() {mintKAISYA, mintMAKER, mstrHINBAN, mobjcommDB.mintSYSDATE, mobjcommDB.mintSYSDATE,
                          mobjcommDB.mintSYSDATE_Time, mintTNMTNO, mstrPGMID}.Concat(FncValues()).ToArray())
    End Sub

    ''' <summary>Sets the columns flagged in mbln有効 and the stamps.</summary>
    Public Sub sub品番_UpDate_SQL(ByRef strSQL As String)
        subValues_Clear()
        ' For example, with only mbln有効(HINBAN_UKIN) set, strSet is "UKIN = :UKIN" and the
        ' statement becomes "UPDATE HINBAN SET UKIN = :UKIN, HENDATE = :HENDATE, ... WHERE KAISYA
        ' = :W_KAISYA ...". When strSet is empty, the comma is left out.
        Dim strSet As String = FncSet_SQL(mstrCOLUMNS, FncValues(), mbln有効)
        strSQL = "UPDATE HINBAN SET " & strSet & If(strSet = "", "", ", ") _
            & FncSet_SQL({"HENDATE", "KOSDATE", "KOSTIME", "TNMTNO", "PGMID"},
                         New Object() {mobjcommDB.mintSYSDATE, mobjcommDB.mintSYSDATE, mobjcommDB.mintSYSDATE_Time, mintTNMTNO, mstrPGMID}) _
            & FncKey_SQL()
    End Sub
End Class
