' Reads and deletes SITZM rows for the company in mintKaisya and the key held in mudtKey. Each
' function writes its SQL into mstrSQL, then runs it through fncSQL_Read_Exec or
' FncSQL_Write_Exec; the reads go through mdrdMate, which is closed at the end of each read
' function. FncSITZM_Data_Get loads the BGYO = 0 rows into mudtM, FncSITZMLast_Gyo_Get puts their
' highest GYO into mintLast_GYO, and FncSITZM_BGyo_Delete removes the BGYO > 0 rows. A key field
' of zero or less adds no condition, so it widens what matches.
Imports System.Data.OracleClient

Partial Public Class ClsSITZ
    ' 構造体　


    '''************************************************************************************************
    ''' <summary>
    ''' 【MATE】 発注ヘッドファイルのデータを取得します。
    ''' </summary>
    ''' <returns>正常終了:True　エラー: false</returns>
    '''************************************************************************************************
    Private Function FncSITZM_Data_Get() As Boolean

        ' The result starts True and becomes False only if the read fails or a linked
        ' FncSITZN_Data_Get call fails; in the second case the remaining rows are still loaded.
        FncSITZM_Data_Get = True

        '単価対応 
        mbln単価対応値引 = Fnc単価対応値引_Check()

        '----------------------------------------------------- 
        subSign_Check()

        'SQL文の編集
        mstrSQL = ""
        ' NVL turns NULLs into 0, or into ' ' for SSIZE and COLOR, so the typed assignments in the
        ' loop never receive DBNull.
        mstrSQL = " SELECT "
        mstrSQL = mstrSQL & "   NVL(S_DATE  ,0 ) AS S_DATE "
        mstrSQL = mstrSQL & "  ,NVL(TENPO   ,0 ) AS TENPO  "
        mstrSQL = mstrSQL & "  ,NVL(KUBN    ,0 ) AS KUBN   "
        mstrSQL = mstrSQL & "  ,NVL(SIIRE   ,0 ) AS SIIRE  "
        mstrSQL = mstrSQL & "  ,NVL(SEQ     ,0 ) AS SEQ    "
        mstrSQL = mstrSQL & "  ,NVL(DDATE   ,0 ) AS DDATE  "
        mstrSQL = mstrSQL & "  ,NVL(DENP    ,0 ) AS DENP   "
        mstrSQL = mstrSQL & "  ,NVL(MKUBN   ,0 ) AS MKUBN  "
        mstrSQL = mstrSQL & "  ,NVL(GYO     ,0 ) AS GYO    "
        mstrSQL = mstrSQL & "  ,NVL(BGYO    ,0 ) AS BGYO   "
        mstrSQL = mstrSQL & "  ,NVL(TANTO   ,0 ) AS TANTO  "
        mstrSQL = mstrSQL & "  ,NVL(MAKER   ,0 ) AS MAKER  "
        mstrSQL = mstrSQL & "  ,NVL(BUMON   ,0 ) AS BUMON  "
        mstrSQL = mstrSQL & "  ,NVL(JAN     ,0 ) AS JAN    "
        mstrSQL = mstrSQL & "  ,NVL(TOKUBAI ,0 ) AS TOKUBAI"
        mstrSQL = mstrSQL & "  ,NVL(HAHOU   ,0 ) AS HAHOU  "
        mstrSQL = mstrSQL & "  ,NVL(ITAK    ,0 ) AS ITAK   "
        mstrSQL = mstrSQL & "  ,NVL(TAXKUBN ,0 ) AS TAXKUBN"
        mstrSQL = mstrSQL & "  ,NVL(KOSU    ,0 ) AS KOSU   "
        mstrSQL = mstrSQL & "  ,NVL(DKIN    ,0 ) AS DKIN   "
        mstrSQL = mstrSQL & "  ,NVL(DKINS   ,0 ) AS DKINS  "
        mstrSQL = mstrSQL & "  ,NVL(DKINN   ,0 ) AS DKINN  "
        mstrSQL = mstrSQL & "  ,NVL(UKIN    ,0 ) AS UKIN   "
        mstrSQL = mstrSQL & "  ,NVL(UKINS   ,0 ) AS UKINS  "
        mstrSQL = mstrSQL & "  ,NVL(UKINN   ,0 ) AS UKINN  "
        mstrSQL = mstrSQL & "  ,NVL(DKEI    ,0 ) AS DKEI   "
        mstrSQL = mstrSQL & "  ,NVL(DKEIS   ,0 ) AS DKEIS  "
        mstrSQL = mstrSQL & "  ,NVL(DKEIN   ,0 ) AS DKEIN  "
        mstrSQL = mstrSQL & "  ,NVL(UKEI    ,0 ) AS UKEI   "
        mstrSQL = mstrSQL & "  ,NVL(UKEIS   ,0 ) AS UKEIS  "
        mstrSQL = mstrSQL & "  ,NVL(UKEIN   ,0 ) AS UKEIN  "
        mstrSQL = mstrSQL & "  ,NVL(ZKOSIN  ,0 ) AS ZKOSIN "
        mstrSQL = mstrSQL & "  ,NVL(HINBAN  ,0 ) AS HINBAN "
        mstrSQL = mstrSQL & "  ,NVL(COLONO  ,0 ) AS COLONO "
        mstrSQL = mstrSQL & "  ,NVL(SIZENO  ,0 ) AS SIZENO "
        mstrSQL = mstrSQL & "  ,NVL(KISETU  ,0 ) AS KISETU "
        mstrSQL = mstrSQL & "  ,NVL(KKEI    ,0 ) AS KKEI   "
        mstrSQL = mstrSQL & "  ,NVL(KKEIS   ,0 ) AS KKEIS  "
        mstrSQL = mstrSQL & "  ,NVL(KKEIN   ,0 ) AS KKEIN  "
        mstrSQL = mstrSQL & "  ,NVL(PKEIN   ,0 ) AS PKEIN  "
        mstrSQL = mstrSQL & "  ,NVL(NDATE   ,0 ) AS NDATE  "
        mstrSQL = mstrSQL & "  ,NVL(HSDATE  ,0 ) AS HSDATE "
        mstrSQL = mstrSQL & "  ,NVL(HDENP   ,0 ) AS HDENP  "
        mstrSQL = mstrSQL & "  ,NVL(HGYO    ,0 ) AS HGYO   "
        mstrSQL = mstrSQL & "  ,NVL(MGYO    ,0 ) AS MGYO   "
        mstrSQL = mstrSQL & "  ,NVL(CYOUAI  ,0 ) AS CYOUAI "
        mstrSQL = mstrSQL & "  ,NVL(DELDATE ,0 ) AS DELDATE "
        mstrSQL = mstrSQL & "  ,NVL(SSIZE      , ' ') AS SSIZE "
        mstrSQL = mstrSQL & "  ,NVL(COLOR      , ' ') AS COLOR "
        mstrSQL = mstrSQL & "  ,NVL(MPOS    ,0 ) AS MPOS    "
        mstrSQL = mstrSQL & "  ,NVL(SIZEPAT ,0 ) AS SIZEPAT "


        If mbln単価対応値引 = True Then
            mstrSQL = mstrSQL & "  ,NVL(NFLAG   ,0 ) AS NFLAG   "
        End If

        If mbln為替 = True Then
            mstrSQL = mstrSQL & "  ,NVL(WDKIN    ,0 ) AS WDKIN    "
            mstrSQL = mstrSQL & "  ,NVL(SENDFLAG ,0 ) AS SENDFLAG "
        End If

        'FROM以降SQL
        mstrSQL = mstrSQL & " FROM SITZM "

        mstrSQL = mstrSQL & " WHERE "
        mstrSQL = mstrSQL & "       KAISYA = " & mintKaisya

        'ヘッダー部取得
        mstrSQL = mstrSQL & "   AND BGYO    = 0 "
        ' Only rows with DELDATE 0 or 99999999 are loaded; the value is kept per row in intERR.
        mstrSQL = mstrSQL & "   AND ( DELDATE = 0 OR DELDATE = 99999999 )"
        '単日データの時のみKEY指定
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
        ' mudtM receives rows grouped by SEQ, then by branch MGYO, then by line GYO.
        mstrSQL = mstrSQL & " ORDER BY SEQ , MGYO, GYO "


        'SQL文の実行
        If fncSQL_Read_Exec() = True Then
            mintMax = 0
            ' The array is emptied before the loop. Each row then grows it to mintMax, so index 0
            ' stays unused and rows sit at 1..mintMax; three rows give mintMax = 3 and
            ' mudtM(0..3).
            ReDim mudtM(-1)

            Do Until mdrdMate.Read = False

                mintMax = mintMax + 1
                ReDim Preserve mudtM(mintMax)

                ' The first row's key values overwrite mudtKey, so a partial key becomes a full
                ' one for later calls. For example, SEQ 0 becomes the first row's SEQ before
                ' FncSITZMLast_Gyo_Get or FncSITZM_BGyo_Delete is run. CYOUAI is also taken from
                ' the first row only.
                If mintMax = 1 Then
                    'KEY内容
                    mudtKey.intS_DATE = mdrdMate.Item("S_DATE")        '付替伝票売上日付
                    mudtKey.intTENPO = mdrdMate.Item("TENPO")         '店舗
                    mudtKey.intKUBN = mdrdMate.Item("KUBN")          '動力
                    mudtKey.intSIIRE = mdrdMate.Item("SIIRE")         '仕入先
                    mudtKey.intSEQ = mdrdMate.Item("SEQ")            '仕入SEQ
                    mudtKey.intDDATE = mdrdMate.Item("DDATE")         '伝票日付
                    mudtKey.intDENP = mdrdMate.Item("DENP")          '伝票№  

                    mudtKey.intCYOUAI = mdrdMate.Item("CYOUAI")         '長細フラグ  
                End If


                '------------------------------------------------------
                subSign_Check()

                '編集区分　
                With mudtM(mintMax)

                    .intMKUBN = mdrdMate.Item("MKUBN")
                    .intGYO = mdrdMate.Item("GYO")
                    .intBGYO = mdrdMate.Item("BGYO")
                    .lngTANTO = mdrdMate.Item("TANTO")
                    .intMAKER = mdrdMate.Item("MAKER")
                    .intBUMON = mdrdMate.Item("BUMON")
                    .lngJAN = mdrdMate.Item("JAN")

                    .intTOKUBAI = mdrdMate.Item("TOKUBAI")
                    .intHAHOU = mdrdMate.Item("HAHOU")
                    .intITAK = mdrdMate.Item("ITAK")
                    .intTAXKUBN = mdrdMate.Item("TAXKUBN")
                    ' Quantity and the DKEI, UKEI, KKEI and PKEIN totals carry the sign; the unit
                    ' prices DKIN and UKIN and their S/N variants do not. KOSU 5 with mintSign -1
                    ' gives decKOSU -5.
                    .decKOSU = CDec(mdrdMate.Item("KOSU")) * mintSign
                    .decDKIN = mdrdMate.Item("DKIN")
                    .decDKINS = mdrdMate.Item("DKINS")
                    .decDKINN = mdrdMate.Item("DKINN")

                    .decUKIN = mdrdMate.Item("UKIN")
                    .decUKINS = mdrdMate.Item("UKINS")
                    .decUKINN = mdrdMate.Item("UKINN")

                    .decDKEI = CDec(mdrdMate.Item("DKEI")) * mintSign
                    .decDKEIS = CDec(mdrdMate.Item("DKEIS")) * mintSign
                    .decDKEIN = CDec(mdrdMate.Item("DKEIN")) * mintSign
                    .decUKEI = CDec(mdrdMate.Item("UKEI")) * mintSign
                    .decUKEIS = CDec(mdrdMate.Item("UKEIS")) * mintSign
                    .decUKEIN = CDec(mdrdMate.Item("UKEIN")) * mintSign
                    .intZKOSIN = mdrdMate.Item("ZKOSIN")

                    .strHINBAN = mdrdMate.Item("HINBAN")
                    .intCOLONO = mdrdMate.Item("COLONO")
                    .intSIZENO = mdrdMate.Item("SIZENO")
                    .intKISETU = mdrdMate.Item("KISETU")

                    .decKKEI = CDec(mdrdMate.Item("KKEI")) * mintSign
                    .decKKEIS = CDec(mdrdMate.Item("KKEIS")) * mintSign
                    .decKKEIN = CDec(mdrdMate.Item("KKEIN")) * mintSign
                    .decPKEIN = CDec(mdrdMate.Item("PKEIN")) * mintSign

                    .intNDATE = mdrdMate.Item("NDATE")

                    .intHSDate = mdrdMate.Item("HSDATE")   '発注日付
                    .intHDenp = mdrdMate.Item("HDENP")    '発注№
                    .intHGyo = mdrdMate.Item("HGYO")     '発注行
                    .intMGyo = mdrdMate.Item("MGYO")     '枝番

                    .intERR = mdrdMate.Item("DELDATE")     'エラー

                    .strCOLONAME = mdrdMate.Item("COLOR")     'カラー名
                    .strSIZENAME = mdrdMate.Item("SSIZE")     'サイズ名

                    .intMPOS = mdrdMate.Item("MPOS")
                    .intSIZEPAT = mdrdMate.Item("SIZEPAT")

                    ' What the line posted to stock, reversed when it is changed or deleted.
                    .lngJan_Old = .lngJAN
                    ' These copies are taken after mintSign is applied, so they match the signed
                    ' decKOSU, decDKEI and decUKEI.
                    .decZKOSU_Old = .decKOSU
                    .decZDKEI_Old = .decDKEI
                    .decZUKEI_Old = .decUKEI

                    If mbln単価対応値引 = True Then
                        .intNFLAG = mdrdMate.Item("NFLAG")
                        ' Rows with NFLAG = 1 pass their own mudtM element to FncSITZN_Data_Get
                        ' while mdrdMate is still positioned on that row.
                        If .intNFLAG = 1 Then
                            '単価対応値引データ取得
                            If FncSITZN_Data_Get(mudtM(mintMax)) = False Then FncSITZM_Data_Get = False
                        End If
                    End If

                    If mbln為替 = True Then
                        .decWDKIN = mdrdMate.Item("WDKIN")
                        .intSENDFLAG = mdrdMate.Item("SENDFLAG")
                    End If

                End With
            Loop

            '---------------------------------------
        Else
            ' When the read fails, mudtM and mintMax keep whatever they held before this call.
            FncSITZM_Data_Get = False
        End If

        ' The reader is closed on both the success and the failure path whenever it exists.
        If Not mdrdMate Is Nothing Then mdrdMate.Close()

    End Function


    Private Function FncSITZMLast_Gyo_Get() As Boolean

        ' Returns the highest GYO among the BGYO = 0 rows, filtered by S_DATE, TENPO, SIIRE and
        ' SEQ only. KUBN, DDATE, DENP and DELDATE do not narrow this query, unlike
        ' FncSITZM_Data_Get.
        FncSITZMLast_Gyo_Get = True

        'SQL文の編集
        mstrSQL = " SELECT "
        mstrSQL = mstrSQL & "    MAX(NVL(GYO ,0 )) AS GYO"

        'FROM以降SQL
        mstrSQL = mstrSQL & "   FROM SITZM "

        mstrSQL = mstrSQL & " WHERE "
        mstrSQL = mstrSQL & "       KAISYA = " & mintKaisya

        'ヘッダー部取得
        '単日データの時のみKEY指定
        If mudtKey.intS_DATE > 0 Then
            mstrSQL = mstrSQL & "   AND S_DATE = " & mudtKey.intS_DATE
        End If
        If mudtKey.intTENPO > 0 Then
            mstrSQL = mstrSQL & "   AND TENPO  = " & mudtKey.intTENPO
        End If
        If mudtKey.intSIIRE > 0 Then
            mstrSQL = mstrSQL & "   AND SIIRE  = " & mudtKey.intSIIRE
        End If
        If mudtKey.intSEQ > 0 Then
            mstrSQL = mstrSQL & "   AND SEQ    = " & mudtKey.intSEQ
        End If

        mstrSQL = mstrSQL & "   AND BGYO    = 0 "

        'SQL文の実行
        If fncSQL_Read_Exec() = True Then

            With mdrdMate
            If .Read = True Then
                If IsDBNull(.Item("GYO")) = True Then
                    mintLast_GYO = 0
                Else
                    mintLast_GYO = .Item("GYO")      '最終行No.
                End If
            Else
                ' The zero fallback also covers the case where the reader returns no row at all.
                mintLast_GYO = 0
            End If
            End With

            FncSITZMLast_Gyo_Get = True
        Else
            FncSITZMLast_Gyo_Get = False

        End If

        If Not mdrdMate Is Nothing Then mdrdMate.Close()

    End Function

    ''' <summary>
    ''' 【MATE】　分類ファイル　全データを削除
    ''' </summary>
    ''' <returns>正常終了:True　エラー: false</returns>
    Private Function FncSITZM_BGyo_Delete() As Boolean

        ' Deletes the BGYO > 0 rows under the key, filtered by S_DATE, TENPO, KUBN, SIIRE and SEQ
        ' but not by DDATE, DENP or DELDATE. If every one of those key fields is 0, all BGYO > 0
        ' rows of the company match.
        FncSITZM_BGyo_Delete = True

        'SQL文の編集

        mstrSQL = "DELETE  FROM  SITZM "

        mstrSQL = mstrSQL & " WHERE "
        mstrSQL = mstrSQL & "       KAISYA = " & mintKaisya


        '単日データの時のみKEY指定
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

        ' BGYO > 0 is the complement of the BGYO = 0 condition used by both read functions, so the
        ' rows they load are left in place.
        mstrSQL = mstrSQL & "   AND BGYO    > 0 "

        'SQL文の実行

        If FncSQL_Write_Exec() = True Then

        Else
            ' False is returned only when FncSQL_Write_Exec reports failure; zero deleted rows
            ' still count as success here.
            FncSITZM_BGyo_Delete = False
        End If

    End Function

End Class
