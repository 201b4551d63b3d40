' Reads and writes rows of the SITZT table for ClsSITZ. FncSITZT_Data_Get builds a filtered
' SELECT, runs it through fncSQL_Read_Exec, and copies the first matching row into the shared
' mudtKey and mudtT structures. subMakeSQL_Insert_T turns those same structures back into an
' INSERT statement, which it leaves in mstrSQL. Both methods share mstrSQL, mudtKey, mudtT,
' mintSign and the mbln為替 flag: the optional exchange columns appear in either statement only when
' that flag is set, and amount fields are multiplied by mintSign when read and again when written.
' The insert method only builds the text, so running it is left to the caller.
Imports System.Data.OracleClient

Partial Public Class ClsSITZ

    ''' <summary>
    ''' Loads one SITZT row into mudtKey and mudtT using the key parts already in mudtKey as
    ''' filters, and returns False only when fncSQL_Read_Exec does not return True.
    ''' </summary>
    Private Function FncSITZT_Data_Get() As Boolean
        Dim intLoopCount As Integer

        ' The result stays True when the query succeeds but matches no rows, so callers cannot use
        ' the return value to tell "found" from "not found".
        FncSITZT_Data_Get = True

        mstrSQL = ""

        ' Every column is wrapped in NVL, with 0 for numbers and a single space for MEMO, so the
        ' CInt, CLng, CDec and CStr conversions in the read loop never receive DBNull.
        mstrSQL = " SELECT "
        mstrSQL = mstrSQL & "  NVL(S_DATE           , 0  ) AS  S_DATE        "
        mstrSQL = mstrSQL & " ,NVL(TENPO            , 0  ) AS  TENPO         "
        mstrSQL = mstrSQL & " ,NVL(KUBN             , 0  ) AS  KUBN          "
        mstrSQL = mstrSQL & " ,NVL(SIIRE            , 0  ) AS  SIIRE         "
        mstrSQL = mstrSQL & " ,NVL(SEQ              , 0  ) AS  SEQ           "
        mstrSQL = mstrSQL & " ,NVL(DDATE            , 0  ) AS  DDATE         "
        mstrSQL = mstrSQL & " ,NVL(DENP             , 0  ) AS  DENP          "
        mstrSQL = mstrSQL & " ,NVL(GYO              , 0  ) AS  GYO           "
        mstrSQL = mstrSQL & " ,NVL(TANTO            , 0  ) AS  TANTO         "
        mstrSQL = mstrSQL & " ,NVL(TKOSU            , 0  ) AS  TKOSU         "
        mstrSQL = mstrSQL & " ,NVL(TDKEI            , 0  ) AS  TDKEI         "
        mstrSQL = mstrSQL & " ,NVL(TDKEIS           , 0  ) AS  TDKEIS        "
        mstrSQL = mstrSQL & " ,NVL(TDKEIN           , 0  ) AS  TDKEIN        "
        mstrSQL = mstrSQL & " ,NVL(TUKEI            , 0  ) AS  TUKEI         "
        mstrSQL = mstrSQL & " ,NVL(TUKEIS           , 0  ) AS  TUKEIS        "
        mstrSQL = mstrSQL & " ,NVL(TUKEIN           , 0  ) AS  TUKEIN        "
        mstrSQL = mstrSQL & " ,NVL(SZEI_TAISYO_D    , 0  ) AS  SZEI_TAISYO_D "
        mstrSQL = mstrSQL & " ,NVL(SZEI_TAISYO_U    , 0  ) AS  SZEI_TAISYO_U "
        mstrSQL = mstrSQL & " ,NVL(UZEI_TAISYO_D    , 0  ) AS  UZEI_TAISYO_D "
        mstrSQL = mstrSQL & " ,NVL(UZEI_TAISYO_U    , 0  ) AS  UZEI_TAISYO_U "
        mstrSQL = mstrSQL & " ,NVL(HZEI_TAISYO_D    , 0  ) AS  HZEI_TAISYO_D "
        mstrSQL = mstrSQL & " ,NVL(HZEI_TAISYO_U    , 0  ) AS  HZEI_TAISYO_U "
        mstrSQL = mstrSQL & " ,NVL(NEBIKI           , 0  ) AS  NEBIKI        "
        mstrSQL = mstrSQL & " ,NVL(SORYO            , 0  ) AS  SORYO         "
        mstrSQL = mstrSQL & " ,NVL(TAXKIN           , 0  ) AS  TAXKIN        "
        mstrSQL = mstrSQL & " ,NVL(ITAK             , 0  ) AS  ITAK          "
        mstrSQL = mstrSQL & " ,NVL(SKEI             , 0  ) AS  SKEI          "
        mstrSQL = mstrSQL & " ,NVL(TEGATA           , 0  ) AS  TEGATA        "
        mstrSQL = mstrSQL & " ,NVL(TEDATE           , 0  ) AS  TEDATE        "
        mstrSQL = mstrSQL & " ,NVL(TESURYO          , 0  ) AS  TESURYO       "
        mstrSQL = mstrSQL & " ,NVL(ZAN              , 0  ) AS  ZAN           "
        mstrSQL = mstrSQL & " ,NVL(MEMO             , ' ') AS  MEMO          "
        mstrSQL = mstrSQL & " ,NVL(DENPR            , 0  ) AS  DENPR         "
        mstrSQL = mstrSQL & " ,NVL(TKKEI            , 0  ) AS  TKKEI         "
        mstrSQL = mstrSQL & " ,NVL(TKKEIS           , 0  ) AS  TKKEIS        "
        mstrSQL = mstrSQL & " ,NVL(TKKEIN           , 0  ) AS  TKKEIN        "
        mstrSQL = mstrSQL & " ,NVL(TPKEIN           , 0  ) AS  TPKEIN        "
        mstrSQL = mstrSQL & " ,NVL(SZEI_TAISYO_K    , 0  ) AS  SZEI_TAISYO_K "
        mstrSQL = mstrSQL & " ,NVL(TAXKKIN          , 0  ) AS  TAXKKIN       "
        mstrSQL = mstrSQL & " ,NVL(CYOUAI           , 0  ) AS  CYOUAI        "
        ' The exchange columns are selected only under mbln為替, and the read loop reads them under
        ' the same flag; if one test changes without the other, the Item lookups by name fail.
        If mbln為替 Then
            mstrSQL = mstrSQL & " ,NVL(EXCODE   ,0 ) AS EXCODE   "
            mstrSQL = mstrSQL & " ,NVL(EXDATE   ,0 ) AS EXDATE   "
            mstrSQL = mstrSQL & " ,NVL(EXRATE   ,0 ) AS EXRATE   "
            mstrSQL = mstrSQL & " ,NVL(NDATE    ,0 ) AS NDATE    "
            mstrSQL = mstrSQL & " ,NVL(ODATE    ,0 ) AS ODATE    "
        End If
        mstrSQL = mstrSQL & "   FROM SITZT "
        mstrSQL = mstrSQL & "  WHERE "
        ' The company and DELDATE = 0 conditions are always applied, so rows with a nonzero
        ' DELDATE, such as those the insert writes with 1109, are never read back here.
        mstrSQL = mstrSQL & "       KAISYA = " & mintKaisya
        mstrSQL = mstrSQL & "   AND DELDATE = 0 "
        ' Each key part adds a condition only when it is greater than zero, so zero acts as "any".
        ' For example, with S_DATE 0, TENPO 5 and every other part 0, the WHERE clause holds only
        ' KAISYA, DELDATE and TENPO = 5.
        If mudtKey.intS_DATE > 0 Then
            mstrSQL = mstrSQL & "   AND S_DATE = " & mudtKey.intS_DATE
        End If
        If mudtKey.intTENPO > 0 Then
            mstrSQL = mstrSQL & "   AND TENPO  = " & mudtKey.intTENPO
        End If
        If mudtKey.intKUBN > 0 Then
            mstrSQL = mstrSQL & "   AND KUBN   = " & mudtKey.intKUBN
        End If
        If mudtKey.intSIIRE > 0 Then
            mstrSQL = mstrSQL & "   AND SIIRE  = " & mudtKey.intSIIRE
        End If
        If mudtKey.intSEQ > 0 Then
            mstrSQL = mstrSQL & "   AND SEQ    = " & mudtKey.intSEQ
        End If
        If mudtKey.intDDATE > 0 Then
            mstrSQL = mstrSQL & "   AND DDATE  = " & mudtKey.intDDATE
        End If
        If mudtKey.intDENP > 0 Then
            mstrSQL = mstrSQL & "   AND DENP   = " & mudtKey.intDENP
        End If

        ' Because only the first row is kept, this ordering decides which row that is: the lowest
        ' SEQ, then the lowest GYO within it.
        mstrSQL = mstrSQL & " ORDER BY SEQ , GYO "

        If fncSQL_Read_Exec() = True Then
            intLoopCount = 1

            ' The loop reads through every row but copies only when intLoopCount is 1, so later
            ' rows are counted and discarded. When there are no rows, mudtKey and mudtT keep
            ' whatever they held before the call.
            While mdrdMate.Read()
                If intLoopCount = 1 Then
                    ' The key parts are overwritten with the row's own values, so parts that were
                    ' zero, and therefore unfiltered, now hold real values that the insert later
                    ' writes back.
                    mudtKey.intS_DATE = CInt(mdrdMate.Item("S_DATE"))
                    mudtKey.intTENPO = CInt(mdrdMate.Item("TENPO"))
                    mudtKey.intKUBN = CInt(mdrdMate.Item("KUBN"))
                    mudtKey.intSIIRE = CInt(mdrdMate.Item("SIIRE"))
                    mudtKey.intSEQ = CInt(mdrdMate.Item("SEQ"))
                    mudtKey.intDDATE = CInt(mdrdMate.Item("DDATE"))
                    mudtKey.intDENP = CInt(mdrdMate.Item("DENP"))
                    ' CYOUAI is stored in mudtKey rather than mudtT, and subMakeSQL_Insert_T reads
                    ' it from mudtKey as well.
                    mudtKey.intCYOUAI = CInt(mdrdMate.Item("CYOUAI"))

                    ' subSign_Check runs after the key fields are loaded and before any amount is
                    ' multiplied by mintSign; moving it below the amount lines would apply
                    ' whatever sign was left from an earlier call.
                    subSign_Check()

                    mudtT.intGYO = CInt(mdrdMate.Item("GYO"))
                    mudtT.lngTANTO = CLng(mdrdMate.Item("TANTO"))
                    ' Amount columns are multiplied by mintSign. For example, a stored TDKEI of
                    ' -500 with mintSign -1 becomes 500 here.
                    mudtT.decTKOSU = CDec(mdrdMate.Item("TKOSU")) * mintSign
                    mudtT.decTDKEI = CDec(mdrdMate.Item("TDKEI")) * mintSign
                    mudtT.decTDKEIS = CDec(mdrdMate.Item("TDKEIS")) * mintSign
                    mudtT.decTDKEIN = CDec(mdrdMate.Item("TDKEIN")) * mintSign
                    mudtT.decTUKEI = CDec(mdrdMate.Item("TUKEI")) * mintSign
                    mudtT.decTUKEIS = CDec(mdrdMate.Item("TUKEIS")) * mintSign
                    mudtT.decTUKEIN = CDec(mdrdMate.Item("TUKEIN")) * mintSign
                    mudtT.decSZEI_TAISYO_D = CDec(mdrdMate.Item("SZEI_TAISYO_D")) * mintSign
                    mudtT.decSZEI_TAISYO_U = CDec(mdrdMate.Item("SZEI_TAISYO_U")) * mintSign
                    mudtT.decUZEI_TAISYO_D = CDec(mdrdMate.Item("UZEI_TAISYO_D")) * mintSign
                    mudtT.decUZEI_TAISYO_U = CDec(mdrdMate.Item("UZEI_TAISYO_U")) * mintSign
                    mudtT.decHZEI_TAISYO_D = CDec(mdrdMate.Item("HZEI_TAISYO_D")) * mintSign
                    mudtT.decHZEI_TAISYO_U = CDec(mdrdMate.Item("HZEI_TAISYO_U")) * mintSign
                    mudtT.decNEBIKI = CDec(mdrdMate.Item("NEBIKI")) * mintSign
                    mudtT.decSORYO = CDec(mdrdMate.Item("SORYO")) * mintSign
                    mudtT.decTAXKIN = CDec(mdrdMate.Item("TAXKIN")) * mintSign
                    ' ITAK, TEGATA, TEDATE, ZAN, DENPR, TANTO and GYO are copied without the sign,
                    ' both here and in the insert.
                    mudtT.intITAK = CInt(mdrdMate.Item("ITAK"))
                    mudtT.decSKEI = CDec(mdrdMate.Item("SKEI")) * mintSign
                    mudtT.lngTEGATA = CLng(mdrdMate.Item("TEGATA"))
                    mudtT.intTEDATE = CInt(mdrdMate.Item("TEDATE"))
                    mudtT.decTESURYO = CDec(mdrdMate.Item("TESURYO")) * mintSign
                    mudtT.lngZAN = CLng(mdrdMate.Item("ZAN"))
                    mudtT.strMEMO = CStr(mdrdMate.Item("MEMO"))
                    mudtT.intDENPR = CInt(mdrdMate.Item("DENPR"))
                    mudtT.decTKKEI = CDec(mdrdMate.Item("TKKEI")) * mintSign
                    mudtT.decTKKEIS = CDec(mdrdMate.Item("TKKEIS")) * mintSign
                    mudtT.decTKKEIN = CDec(mdrdMate.Item("TKKEIN")) * mintSign
                    mudtT.decTPKEIN = CDec(mdrdMate.Item("TPKEIN")) * mintSign
                    mudtT.decSZEI_TAISYO_K = CDec(mdrdMate.Item("SZEI_TAISYO_K")) * mintSign
                    mudtT.decTAXKKIN = CDec(mdrdMate.Item("TAXKKIN")) * mintSign
                    If mbln為替 Then
                        mudtT.intEXCODE = CInt(mdrdMate.Item("EXCODE"))
                        mudtT.intEXDATE = CInt(mdrdMate.Item("EXDATE"))
                        ' The exchange fields, including the rate, are also copied without
                        ' applying mintSign.
                        mudtT.decEXRATE = CDec(mdrdMate.Item("EXRATE"))
                        mudtT.intNDATE = CInt(mdrdMate.Item("NDATE"))
                        mudtT.intODATE = CInt(mdrdMate.Item("ODATE"))
                    End If
                End If
                intLoopCount = intLoopCount + 1

            End While

            FncSITZT_Data_Get = True

        Else
            FncSITZT_Data_Get = False
        End If

        ' The reader is closed after both a successful and a failed read, and the guard skips the
        ' close when mdrdMate was never set.
        If Not mdrdMate Is Nothing Then mdrdMate.Close()
    End Function

    ''' <summary>
    ''' Builds an INSERT for SITZT from mudtKey, mudtT and class-level fields, taking GYO from
    ''' intGyo; the statement is only placed in mstrSQL and is not run here.
    ''' </summary>
    Private Sub subMakeSQL_Insert_T(ByVal intGyo As Integer)

        ' When mintMate is below 2, the TK totals, SZEI_TAISYO_K and TAXKKIN are overwritten in
        ' mudtT itself with their TD, SZEI_TAISYO_D and TAXKIN counterparts, so the change
        ' outlasts this call. TPKEIN is not copied and keeps its previous value.
        If mintMate < 2 Then
            mudtT.decTKKEI = mudtT.decTDKEI
            mudtT.decTKKEIS = mudtT.decTDKEIS
            mudtT.decTKKEIN = mudtT.decTDKEIN
            mudtT.decSZEI_TAISYO_K = mudtT.decSZEI_TAISYO_D
            mudtT.decTAXKKIN = mudtT.decTAXKIN
        End If

        mstrSQL = ""
        ' The column list and the values list are matched by position, so every column added,
        ' removed or made conditional here needs the same change at the same place in the values
        ' list.
        mstrSQL = mstrSQL & " INSERT   INTO  SITZT  ( "
        mstrSQL = mstrSQL & "  KAISYA    "
        mstrSQL = mstrSQL & " ,S_DATE    "
        mstrSQL = mstrSQL & " ,TENPO     "
        mstrSQL = mstrSQL & " ,KUBN      "
        mstrSQL = mstrSQL & " ,SIIRE     "
        mstrSQL = mstrSQL & " ,SEQ       "
        mstrSQL = mstrSQL & " ,DDATE     "
        mstrSQL = mstrSQL & " ,DENP      "
        mstrSQL = mstrSQL & " ,GYO       "
        mstrSQL = mstrSQL & " ,TANTO         "
        mstrSQL = mstrSQL & " ,TKOSU         "
        mstrSQL = mstrSQL & " ,TDKEI         "
        mstrSQL = mstrSQL & " ,TDKEIS        "
        mstrSQL = mstrSQL & " ,TDKEIN        "
        mstrSQL = mstrSQL & " ,TUKEI         "
        mstrSQL = mstrSQL & " ,TUKEIS        "
        mstrSQL = mstrSQL & " ,TUKEIN        "
        mstrSQL = mstrSQL & " ,SZEI_TAISYO_D "
        mstrSQL = mstrSQL & " ,SZEI_TAISYO_U "
        mstrSQL = mstrSQL & " ,UZEI_TAISYO_D "
        mstrSQL = mstrSQL & " ,UZEI_TAISYO_U "
        mstrSQL = mstrSQL & " ,HZEI_TAISYO_D "
        mstrSQL = mstrSQL & " ,HZEI_TAISYO_U "
        mstrSQL = mstrSQL & " ,NEBIKI        "
        mstrSQL = mstrSQL & " ,SORYO         "
        mstrSQL = mstrSQL & " ,TAXKIN        "
        mstrSQL = mstrSQL & " ,ITAK          "
        mstrSQL = mstrSQL & " ,SKEI          "
        mstrSQL = mstrSQL & " ,TEGATA        "
        mstrSQL = mstrSQL & " ,TEDATE        "
        mstrSQL = mstrSQL & " ,TESURYO       "
        mstrSQL = mstrSQL & " ,ZAN           "
        mstrSQL = mstrSQL & " ,MEMO          "
        mstrSQL = mstrSQL & " ,SETDATE       "
        mstrSQL = mstrSQL & " ,HENDATE       "
        mstrSQL = mstrSQL & " ,DELDATE       "
        mstrSQL = mstrSQL & " ,KOSDATE       "
        mstrSQL = mstrSQL & " ,KOSTIME       "
        mstrSQL = mstrSQL & " ,TNMTNO        "
        mstrSQL = mstrSQL & " ,PGMID         "
        mstrSQL = mstrSQL & " ,DENPR         "
        mstrSQL = mstrSQL & " ,TKKEI         "
        mstrSQL = mstrSQL & " ,TKKEIS        "
        mstrSQL = mstrSQL & " ,TKKEIN        "
        mstrSQL = mstrSQL & " ,TPKEIN        "
        mstrSQL = mstrSQL & " ,SZEI_TAISYO_K "
        mstrSQL = mstrSQL & " ,TAXKKIN       "
        mstrSQL = mstrSQL & " ,CYOUAI        "
        If mbln為替 Then
            mstrSQL = mstrSQL & " , EXCODE   "
            mstrSQL = mstrSQL & " , EXDATE   "
            mstrSQL = mstrSQL & " , EXRATE   "
            mstrSQL = mstrSQL & " , NDATE    "
            mstrSQL = mstrSQL & " , ODATE    "
        End If
        mstrSQL = mstrSQL & "     )  values (  "

        mstrSQL = mstrSQL & "   " & mintKaisya  ' KAISYA
        mstrSQL = mstrSQL & " , " & mudtKey.intS_DATE     ' S_DATE
        mstrSQL = mstrSQL & " , " & mudtKey.intTENPO     ' TENPO
        mstrSQL = mstrSQL & " , " & mudtKey.intKUBN     ' KUBN
        mstrSQL = mstrSQL & " , " & mudtKey.intSIIRE     ' SIIRE
        mstrSQL = mstrSQL & " , " & mudtKey.intSEQ     ' SEQ
        mstrSQL = mstrSQL & " , " & mudtKey.intDDATE     ' DDATE
        mstrSQL = mstrSQL & " , " & mudtKey.intDENP     ' DENP
        ' GYO comes from the intGyo parameter rather than the mudtT.intGYO loaded by the read, and
        ' TANTO comes from mlngTANTO rather than mudtT.lngTANTO.
        mstrSQL = mstrSQL & " , " & intGyo.ToString()        ' GYO
        mstrSQL = mstrSQL & " , " & mlngTANTO     ' TANTO
        ' The sign is applied again on output. Continuing the read example, a decTDKEI of 500 with
        ' mintSign still -1 is written as -500, which restores the stored sign.
        mstrSQL = mstrSQL & " , " & mudtT.decTKOSU * mintSign    ' TKOSU
        mstrSQL = mstrSQL & " , " & mudtT.decTDKEI * mintSign    ' TDKEI
        mstrSQL = mstrSQL & " , " & mudtT.decTDKEIS * mintSign    ' TDKEIS
        mstrSQL = mstrSQL & " , " & mudtT.decTDKEIN * mintSign    ' TDKEIN
        mstrSQL = mstrSQL & " , " & mudtT.decTUKEI * mintSign    ' TUKEI
        mstrSQL = mstrSQL & " , " & mudtT.decTUKEIS * mintSign    ' TUKEIS
        mstrSQL = mstrSQL & " , " & mudtT.decTUKEIN * mintSign    ' TUKEIN
        mstrSQL = mstrSQL & " , " & mudtT.decSZEI_TAISYO_D * mintSign    ' SZEI_TAISYO_D
        mstrSQL = mstrSQL & " , " & mudtT.decSZEI_TAISYO_U * mintSign    ' SZEI_TAISYO_U
        mstrSQL = mstrSQL & " , " & mudtT.decUZEI_TAISYO_D * mintSign    ' UZEI_TAISYO_D
        mstrSQL = mstrSQL & " , " & mudtT.decUZEI_TAISYO_U * mintSign    ' UZEI_TAISYO_U
        mstrSQL = mstrSQL & " , " & mudtT.decHZEI_TAISYO_D * mintSign    ' HZEI_TAISYO_D
        mstrSQL = mstrSQL & " , " & mudtT.decHZEI_TAISYO_U * mintSign    ' HZEI_TAISYO_U
        mstrSQL = mstrSQL & " , " & mudtT.decNEBIKI * mintSign    ' NEBIKI
        mstrSQL = mstrSQL & " , " & mudtT.decSORYO * mintSign    ' SORYO
        mstrSQL = mstrSQL & " , " & mudtT.decTAXKIN * mintSign    ' TAXKIN
        mstrSQL = mstrSQL & " , " & mudtT.intITAK    ' ITAK
        mstrSQL = mstrSQL & " , " & mudtT.decSKEI * mintSign    ' SKEI
        mstrSQL = mstrSQL & " , " & mudtT.lngTEGATA    ' TEGATA
        mstrSQL = mstrSQL & " , " & mudtT.intTEDATE    ' TEDATE
        mstrSQL = mstrSQL & " , " & mudtT.decTESURYO * mintSign    ' TESURYO
        mstrSQL = mstrSQL & " , " & mudtT.lngZAN    ' ZAN
        ' Single quotes in the memo are doubled so they stay inside the SQL literal; for example,
        ' O'K is written as 'O''K'.
        mstrSQL = mstrSQL & " , '" & Replace(mudtT.strMEMO, "'", "''") & "'"    ' MEMO
        ' SETDATE and KOSDATE both take mintSysDate, while HENDATE is always written as 0 for a
        ' new row.
        mstrSQL = mstrSQL & " , " & mintSysDate     ' SETDATE
        mstrSQL = mstrSQL & " , 0 "     ' HENDATE
        ' DELDATE is 0 unless gblnITAK_UToS is set, in which case it is 1109. Any nonzero value
        ' keeps the new row out of FncSITZT_Data_Get, which filters on DELDATE = 0.
        If gblnITAK_UToS = False Then
            mstrSQL = mstrSQL & " , 0 "     ' DELDATE
        Else
            mstrSQL = mstrSQL & " , 1109 "     ' DELDATE
        End If
        mstrSQL = mstrSQL & " , " & mintSysDate    ' KOSDATE
        mstrSQL = mstrSQL & " , " & mintSystime    ' KOSTIME
        mstrSQL = mstrSQL & " , " & mintTNMTNO   ' TNMTNO
        mstrSQL = mstrSQL & " , '" & Replace(mstrPGMID, "'", "''") & "'" ' PGMID
        mstrSQL = mstrSQL & " , " & mudtT.intDENPR    ' DENPR
        mstrSQL = mstrSQL & " ,  " & mudtT.decTKKEI * mintSign    ' TKKEI
        mstrSQL = mstrSQL & " ,  " & mudtT.decTKKEIS * mintSign    ' TKKEIS
        mstrSQL = mstrSQL & " ,  " & mudtT.decTKKEIN * mintSign    ' TKKEIN
        mstrSQL = mstrSQL & " ,  " & mudtT.decTPKEIN * mintSign    ' TPKEIN
        mstrSQL = mstrSQL & " ,  " & mudtT.decSZEI_TAISYO_K * mintSign    ' SZEI_TAISYO_K
        mstrSQL = mstrSQL & " ,  " & mudtT.decTAXKKIN * mintSign    ' TAXKKIN
        ' CYOUAI is taken from mudtKey, where the read stored it, not from mudtT.
        mstrSQL = mstrSQL & " ,  " & mudtKey.intCYOUAI    ' CYOUAI
        ' This block must test the same flag and list the same five values in the same order as
        ' the exchange column block above, or the column and value counts no longer match.
        If mbln為替 Then
            mstrSQL = mstrSQL & " ," & mudtT.intEXCODE    ' EXCODE
            mstrSQL = mstrSQL & " ," & mudtT.intEXDATE    ' EXDATE
            mstrSQL = mstrSQL & " ," & mudtT.decEXRATE    ' EXRATE
            mstrSQL = mstrSQL & " ," & mudtT.intNDATE    ' NDATE
            mstrSQL = mstrSQL & " ," & mudtT.intODATE    ' ODATE
        End If

        ' The finished statement stays in mstrSQL for the caller to execute, and the next
        ' statement built in mstrSQL replaces it.
        mstrSQL = mstrSQL & "     ) "

    End Sub

End Class
