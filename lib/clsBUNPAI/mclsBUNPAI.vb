''' <summary>Distribution rows BUNPAI of a slip (KAISYA, BFLAG, SDATE, DENP).</summary>
Public Class mclsBUNPAI
    Inherits clsCommDB.mclsTableBase

    ''' <summary>
    ''' One element holds one distribution row; the slip-level key (KAISYA, BFLAG, SDATE, DENP)
    ''' lives in the class fields and is shared by every row.
    ''' </summary>
    Public Structure BUNPAI_Data
        Public mintTENPO As Integer
        Public mintMGYO As Integer
        Public mintGYO As Integer
        Public mstrHINBAN As String
        Public mintCOLONO As Integer
        Public mintSIZENO As Integer
        Public mlngJAN As Long
        Public mintOUTTENPO As Integer
        Public mintKOSU As Integer
    End Structure

    Public mintKAISYA As Integer
    Public mintBFLAG As Integer
    Public mintSDATE As Integer
    Public mintDENP As Integer
    Public mintTNMTNO As Integer
    Public mstrPGMID As String
    ''' <summary>
    ''' Starts with a single element, and sub分配_Insert_SQL fails for any intIdx above the current
    ''' upper bound, so callers resize before adding rows.
    ''' </summary>
    Public mudtBUNPAI(0) As BUNPAI_Data

    Public Sub sub分配_Clear_All()
        ' Only element 0 is reset; any other elements and the slip key fields keep their values.
        mudtBUNPAI(0) = New BUNPAI_Data
    End Sub

    ''' <summary>Deletes the rows of KAISYA, BFLAG, SDATE, DENP.</summary>
    Public Sub sub分配_Delete_SQL(ByRef strSQL As String)
        ' Clearing first leaves only this statement's values in the object, so strSQL must be run
        ' on this same object before another builder is called.
        subValues_Clear()
        strSQL = "DELETE FROM BUNPAI WHERE KAISYA = " & V("KAISYA", mintKAISYA) & " AND BFLAG = " & V("BFLAG", mintBFLAG) _
            & " AND SDATE = " & V("SDATE", mintSDATE) & " AND DENP = " & V("DENP", mintDENP)
    End Sub

    ''' <summary>Inserts element intIdx.</summary>
    Public Sub sub分配_Insert_SQL(ByVal intIdx As Integer, ByRef strSQL As String)
        subValues_Clear()
        ' SETDATE and KOSDATE both take mobjcommDB.mintSYSDATE, which is 0 until pfcGetSysdate has
        ' filled it.
        With mudtBUNPAI(intIdx)
            strSQL = FncInsert_SQL("BUNPAI", {"KAISYA", "BFLAG", "SDATE", "DENP", "TENPO", "MGYO", "GYO", "HINBAN", "COLONO",
                "SIZENO", "JAN", "OUTTENPO", "KOSU", "SETDATE", "KOSDATE", "KOSTIME", "TNMTNO", "PGMID"},
                New Object() {mintKAISYA, mintBFLAG, mintSDATE, mintDENP, .mintTENPO, .mintMGYO, .mintGYO, .mstrHINBAN, .mintCOLONO,
                .mintSIZENO, .mlngJAN, .mintOUTTENPO, .mintKOSU, mobjcommDB.mintSYSDATE, mobjcommDB.mintSYSDATE,
                mobjcommDB.mintSYSDATE_Time, mintTNMTNO, mstrPGMID})
        End With
    End Sub
End Class
