' Reads and writes SITZT rows for the company in mintKaisya, using the key in mudtKey and the
' totals in mudtT, and builds each SQL statement as text in mstrSQL. Reads run through
' fncSQL_Read_Exec and then use the shared reader mdrdMate, which each read method closes before
' returning. Writes run through FncSQL_Write_Exec. The methods pass values to one another through
' the shared fields: FncSITZ_SEQ_Get_SDATE and fncFIND fill mudtKey.intSEQ and intS_DATE, which
' the KUBN 0 queries and inserts filter on or write. Fnc残高取得 and fncFIND load mudtT.lngZAN, which
' the inserts then store. Deletion is logical: Fnc残高削除 stamps DELDATE and leaves the rows in
' place.
Option Strict Off
Option Explicit On

Imports System.Data.OracleClient
Imports clsCommDB.clsMain
Imports clsSYOHN
Imports clsHINBAN
Imports clsTAGTR
Imports clsBUNPAI
Imports System.Runtime.InteropServices
Imports clsZAITZ
Imports clsIDOT
Imports clsURTZ
Imports ClsLASTSIIRE
Imports clsSNAME
Imports clsTENPO


Partial Public Class ClsSITZ

    ' 共通変数

    '------------------------------------------------------------
    '　機能:同一伝票枚数を返す
    '   
    '   引数:なし
    '   
    '   出力:同一伝票枚数
    '   
    '   備考:
    '------------------------------------------------------------
    Public Function FncSITZ_Check_SEQ_SDATE() As Integer

        ' The count is of distinct SEQ values, not of rows. The inner query groups by SEQ, so
        ' matching rows with SEQ 1, 1 and 2 give a count of 2.
        mstrSQL = ""
        mstrSQL = " SELECT "
        mstrSQL = mstrSQL & "    COUNT(*) AS COUNT "
        mstrSQL = mstrSQL & "  FROM ( SELECT SEQ "
        mstrSQL = mstrSQL & "           FROM SITZT "
        mstrSQL = mstrSQL & " WHERE "
        ' The company is always filtered. Each later key field becomes a condition only when it is
        ' greater than zero, so a key field of zero matches every value of that column.
        mstrSQL = mstrSQL & "       KAISYA = " & mintKaisya
        '店舗
        If mudtKey.intTENPO > 0 Then
            mstrSQL = mstrSQL & "   AND TENPO  = " & mudtKey.intTENPO
        End If
        '区分
        If mudtKey.intKUBN > 0 Then
            mstrSQL = mstrSQL & "   AND KUBN   = " & mudtKey.intKUBN
        End If
        '仕入先
        If mudtKey.intSIIRE > 0 Then
            mstrSQL = mstrSQL & "   AND SIIRE  = " & mudtKey.intSIIRE
        End If
        '伝票日付
        If mudtKey.intDDATE > 0 Then
            mstrSQL = mstrSQL & "   AND DDATE  = " & mudtKey.intDDATE
        End If
        '伝票番号HD
        If mudtKey.intDENP > 0 Then
            mstrSQL = mstrSQL & "   AND DENP   = " & mudtKey.intDENP
        End If
        ' Rows with DELDATE 0 and rows with DELDATE 99999999 are both counted. Rows carrying
        ' another value, such as the date that Fnc残高削除 stamps, are left out.
        mstrSQL = mstrSQL & "   AND DELDATE IN ( 0 , 99999999 ) "
        mstrSQL = mstrSQL & "          GROUP BY SEQ ) "

        ' A failed query returns -1, so a caller can tell a failure apart from a genuine count of
        ' zero.
        If fncSQL_Read_Exec() Then
            With mdrdMate
                If .Read = True Then
                    ' COUNT(*) over the grouped subquery has no GROUP BY of its own and so yields
                    ' a single row. The value read here is therefore the number of SEQ groups, and
                    ' it is 0 when nothing matches.
                    FncSITZ_Check_SEQ_SDATE = .Item("COUNT")
                Else
                    FncSITZ_Check_SEQ_SDATE = 0
                End If
            End With
        Else
            '異常終了
            FncSITZ_Check_SEQ_SDATE = -1
        End If

        ' The shared reader is closed whether the query succeeded or failed.
        If Not mdrdMate Is Nothing Then mdrdMate.Close()

        Exit Function

    End Function

    '------------------------------------------------------------
    '　機能:伝票枚数、仕入日付を返す
    '   
    '   引数:なし
    '   
    '   出力:伝票枚数、仕入日付（返り）
    '   
    '   備考:
    '------------------------------------------------------------
    Public Function FncSITZ_SEQ_Get_SDATE() As Boolean

        FncSITZ_SEQ_Get_SDATE = True

        mstrSQL = ""

        ' NVL turns a null SEQ or S_DATE into 0, so the assignments into mudtKey below never
        ' receive DBNull.
        mstrSQL = mstrSQL & " SELECT NVL(SEQ , 0) AS SEQ, NVL(S_DATE , 0) AS S_DATE "
        mstrSQL = mstrSQL & " FROM SITZT "
        mstrSQL = mstrSQL & " WHERE "
        ' The filters are the same optional ones as in FncSITZ_Check_SEQ_SDATE: a key field of
        ' zero or less adds no condition.
        mstrSQL = mstrSQL & "       KAISYA = " & mintKaisya
        '店舗
        If mudtKey.intTENPO > 0 Then
            mstrSQL = mstrSQL & "   AND TENPO  = " & mudtKey.intTENPO
        End If
        '区分
        If mudtKey.intKUBN > 0 Then
            mstrSQL = mstrSQL & "   AND KUBN   = " & mudtKey.intKUBN
        End If
        '仕入先
        If mudtKey.intSIIRE > 0 Then
            mstrSQL = mstrSQL & "   AND SIIRE  = " & mudtKey.intSIIRE
        End If
        '伝票日付
        If mudtKey.intDDATE > 0 Then
            mstrSQL = mstrSQL & "   AND DDATE  = " & mudtKey.intDDATE
        End If
        '伝票番号HD
        If mudtKey.intDENP > 0 Then
            mstrSQL = mstrSQL & "   AND DENP   = " & mudtKey.intDENP
        End If
        ' The query has no ORDER BY. When several rows match, the database decides which row's SEQ
        ' and S_DATE come back first.
        mstrSQL = mstrSQL & "   AND DELDATE IN ( 0 , 99999999 ) "


        If fncSQL_Read_Exec() Then

            ' Only the first row is read. On success it overwrites mudtKey.intSEQ and intS_DATE.
            ' Fnc残高取得, Fnc残高削除 and fncFIND filter on that S_DATE, and Fnc残高設定 writes both values
            ' into its new row.
            If mdrdMate.Read = True Then
                mudtKey.intSEQ = mdrdMate.Item("SEQ")
                mudtKey.intS_DATE = mdrdMate.Item("S_DATE")
                FncSITZ_SEQ_Get_SDATE = True
            Else
                ' When no row matches, the key fields keep their earlier values and False is
                ' returned, which is the same result as a failed query.
                FncSITZ_SEQ_Get_SDATE = False
            End If

        Else
            FncSITZ_SEQ_Get_SDATE = False
        End If

        If Not mdrdMate Is Nothing Then mdrdMate.Close()

        Exit Function

    End Function


    '------------------------------------------------------------
    '　機能:印字フラグを０に更新する
    '   
    '   引数:なし
    '   
    '   
    '   備考:
    '------------------------------------------------------------
    Public Function FncSITZ_Update_DENPR(ByVal int端末No As Integer) As Boolean

        FncSITZ_Update_DENPR = True

        ' The date and time come from the database clock, not the local one. They are kept in
        ' mintSysDate and mintSystime, which fncINS_Zandaka also writes into SETDATE, KOSDATE and
        ' KOSTIME.
        mobjcommDB.pfcGetSysdate()
        mintSysDate = mobjcommDB.mintSYSDATE
        mintSystime = mobjcommDB.mintSYSDATE_Time

        '------------------------------------------------------------
        '   UPDATE文 作成処理
        '------------------------------------------------------------

        mstrSQL = ""

        mstrSQL = mstrSQL & " UPDATE SITZT SET "
        mstrSQL = mstrSQL & "  HENDATE = " & mintSysDate
        mstrSQL = mstrSQL & " ,KOSDATE = " & mintSysDate
        mstrSQL = mstrSQL & " ,KOSTIME = " & mintSystime
        ' Doubling each single quote keeps the program ID valid inside the SQL string literal.
        mstrSQL = mstrSQL & " ,PGMID   = '" & Replace(mstrPGMID, "'", "''") & "'"
        mstrSQL = mstrSQL & " ,DENPR   = 0"


        mstrSQL = mstrSQL & " WHERE "
        mstrSQL = mstrSQL & "       KAISYA = " & mintKaisya
        ' Only rows whose flag is currently 1 are reset to 0, so running the update twice changes
        ' nothing the second time.
        mstrSQL = mstrSQL & "   AND DENPR   = 1"
        ' A terminal number of zero or less drops the terminal filter. In that case the flagged
        ' rows of every terminal for the company are reset.
        If int端末No > 0 Then
            mstrSQL = mstrSQL & "   AND TNMTNO  = " & int端末No.ToString()
        End If
        ' This update touches only rows with DELDATE 0, unlike the two reads above, which also
        ' accept 99999999.
        mstrSQL = mstrSQL & "   AND DELDATE = 0 "


        '------------------------------------------------------------
        '   UPDATE文 実行処理
        '------------------------------------------------------------

        mtrnOracle = mcnnMate.BeginTransaction()

        If FncSQL_Write_Exec() Then

            ' Update実行
            mtrnOracle.Commit()
            mobjcommDB.psbログ出力("clsSITZ ,仕入伝票印刷  ,印字フラグをゼロに更新しました。")
        Else
            ' 異常終了
            FncSITZ_Update_DENPR = False
        End If


    End Function
    '------------------------------------------------------------
    '　機能：残高取得
    '   
    '   引数：
    '   
    '   
    '   備考:
    '------------------------------------------------------------
    Public Function Fnc残高取得() As Boolean

        ' The result is collected in r, so the reader is closed on every path before the function
        ' value is set.
        Dim r As Boolean

        r = True

        mstrSQL = ""

        mstrSQL = mstrSQL & " SELECT "
        ' SUM adds ZAN over all matching rows. For example, rows holding 500 and -200 give a
        ' balance of 300.
        mstrSQL = mstrSQL & "  SUM(NVL(ZAN   ,   0)) AS  ZAN"
        mstrSQL = mstrSQL & " FROM SITZT "
        mstrSQL = mstrSQL & " WHERE "
        mstrSQL = mstrSQL & "       KAISYA = " & mintKaisya
        ' The balance key is company, S_DATE, store and supplier, with KUBN fixed at 0. S_DATE
        ' must already be in mudtKey, for example from FncSITZ_SEQ_Get_SDATE or fncFIND.
        mstrSQL = mstrSQL & "   AND S_DATE = " & mudtKey.intS_DATE
        mstrSQL = mstrSQL & "   AND TENPO  = " & mudtKey.intTENPO
        mstrSQL = mstrSQL & "   AND KUBN   =  0"
        mstrSQL = mstrSQL & "   AND SIIRE  = " & mudtKey.intSIIRE
        mstrSQL = mstrSQL & "   AND DELDATE = 0 "

        ' If the query fails, mudtT.lngZAN keeps its earlier value and the function returns False.
        If fncSQL_Read_Exec() Then

            With mdrdMate
                If .Read = True Then
                    '残高
                    If DBNull.Value.Equals(.Item("ZAN")) = True Then
                        mudtT.lngZAN = 0
                    Else
                        mudtT.lngZAN = .Item("ZAN")
                    End If
                Else
                    mudtT.lngZAN = 0
                End If
            End With

        Else
            ' 異常終了
            r = False
        End If

        If Not mdrdMate Is Nothing Then mdrdMate.Close()

        Fnc残高取得 = r

    End Function

    '------------------------------------------------------------
    '　機能：残高削除
    '   
    '   引数：
    '   
    '   
    '   備考:
    '------------------------------------------------------------
    Public Function Fnc残高削除() As Boolean

        Fnc残高削除 = True

        ' Rows are not removed. DELDATE is set to today as an eight-digit yyyyMMdd number, which
        ' puts the rows outside every DELDATE = 0 filter and every DELDATE IN (0, 99999999) filter
        ' in this class.
        mstrSQL = " UPDATE SITZT SET "
        mstrSQL = mstrSQL & "   DELDATE       = " & Format(Now, "yyyyMMdd")
        mstrSQL = mstrSQL & "  ,KOSDATE       = " & Format(Now, "yyyyMMdd")
        ' These time stamps come from the local clock through Now, whereas FncSITZ_Update_DENPR
        ' uses the database time.
        mstrSQL = mstrSQL & "  ,KOSTIME       = " & Format(Now, "HHmmss")
        mstrSQL = mstrSQL & "  ,TNMTNO        = " & mintTNMTNO
        mstrSQL = mstrSQL & "  ,PGMID         = '" & Replace(mstrPGMID, "'", "''") & "'"
        ' The key is the same as in Fnc残高取得, so the rows summed there are exactly the rows stamped
        ' here.
        mstrSQL = mstrSQL & "WHERE  KAISYA = " & mintKaisya
        mstrSQL = mstrSQL & "   AND S_DATE = " & mudtKey.intS_DATE
        mstrSQL = mstrSQL & "   AND TENPO  = " & mudtKey.intTENPO
        mstrSQL = mstrSQL & "   AND KUBN   =  0"
        mstrSQL = mstrSQL & "   AND SIIRE  = " & mudtKey.intSIIRE
        mstrSQL = mstrSQL & "   AND DELDATE = 0 "

        ' Only a failed write changes the result to False. Success keeps the True that was set at
        ' entry.
        If FncSQL_Write_Exec() Then
        Else
            '異常終了
            Fnc残高削除 = False
            Exit Function
        End If

    End Function
    '------------------------------------------------------------
    '　機能:残高設定
    '   
    '   引数:
    '   
    '   
    '   備考:
    '------------------------------------------------------------
    Public Function Fnc残高設定() As Boolean

        ' The function inserts one SITZT row from mudtKey, mudtT and the shared fields. The caller
        ' must fill these in first; S_DATE and SEQ, for example, can come from
        ' FncSITZ_SEQ_Get_SDATE.
        Fnc残高設定 = True

        mstrSQL = ""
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
        mstrSQL = mstrSQL & "     )  values (  "
        ' The values are listed in the same order as the column list above. Any column added or
        ' moved must be changed in both lists at the same position.
        mstrSQL = mstrSQL & "   " & mintKaisya                                                  '会社コード
        mstrSQL = mstrSQL & " , " & mudtKey.intS_DATE                                     '仕入日付
        mstrSQL = mstrSQL & " , " & mudtKey.intTENPO                                      '店舗
        mstrSQL = mstrSQL & " , " & mudtKey.intKUBN                                       '区分
        mstrSQL = mstrSQL & " , " & mudtKey.intSIIRE                                      '仕入先
        mstrSQL = mstrSQL & " , " & mudtKey.intSEQ                                          'SEQ
        mstrSQL = mstrSQL & " , " & mudtKey.intDDATE                                      '伝票日付
        mstrSQL = mstrSQL & " , " & mudtKey.intDENP                                        '伝票番号
        ' GYO is always written as 0 here, whereas fncINS_Zandaka takes it from mudtT.intGYO.
        mstrSQL = mstrSQL & " , 0 "                                                                 '行
        ' 計上担当者
        mstrSQL = mstrSQL & " , " & mlngTANTO
        ' Each amount is multiplied by mintSign. For example, decTDKEI 1200 is written as -1200
        ' when mintSign is -1 and as 1200 when it is 1. ITAK, TEGATA, TEDATE, ZAN, DENPR and
        ' CYOUAI are written unsigned.
        mstrSQL = mstrSQL & " , " & mudtT.decTKOSU * mintSign                                    '_T.lngTKOSU
        mstrSQL = mstrSQL & " , " & mudtT.decTDKEI * mintSign                                    '_T.lngTDKEI
        mstrSQL = mstrSQL & " , " & mudtT.decTDKEIS * mintSign                                   '_T.lngTDKEIS
        mstrSQL = mstrSQL & " , " & mudtT.decTDKEIN * mintSign                                   '_T.lngTDKEIN
        mstrSQL = mstrSQL & " , " & mudtT.decTUKEI * mintSign                                   '_T.lngTUKEI
        mstrSQL = mstrSQL & " , " & mudtT.decTUKEIS * mintSign                                  '_T.lngTUKEIS
        mstrSQL = mstrSQL & " , " & mudtT.decTUKEIN * mintSign                                  '_T.lngTUKEIN
        mstrSQL = mstrSQL & " , " & mudtT.decSZEI_TAISYO_D * mintSign                   '_T.lngSZEI_TAISYO_D
        mstrSQL = mstrSQL & " , " & mudtT.decSZEI_TAISYO_U * mintSign                   '_T.lngSZEI_TAISYO_U
        mstrSQL = mstrSQL & " , " & mudtT.decUZEI_TAISYO_D * mintSign                   '_T.lngUZEI_TAISYO_D
        mstrSQL = mstrSQL & " , " & mudtT.decUZEI_TAISYO_U * mintSign                   '_T.lngUZEI_TAISYO_U
        mstrSQL = mstrSQL & " , " & mudtT.decHZEI_TAISYO_D * mintSign                   '_T.lngHZEI_TAISYO_D
        mstrSQL = mstrSQL & " , " & mudtT.decHZEI_TAISYO_U * mintSign                   '_T.lngHZEI_TAISYO_U
        mstrSQL = mstrSQL & " , " & mudtT.decNEBIKI * mintSign                                  '_T.lngNEBIKI
        mstrSQL = mstrSQL & " , " & mudtT.decSORYO * mintSign                                   '_T.lngSORYO
        mstrSQL = mstrSQL & " , " & mudtT.decTAXKIN * mintSign                                  '_T.lngTAXKIN
        mstrSQL = mstrSQL & " , " & mudtT.intITAK                                                    '_T.intITAK
        mstrSQL = mstrSQL & " , " & mudtT.decSKEI * mintSign                                    '_T.lngSKEI
        mstrSQL = mstrSQL & " , " & mudtT.lngTEGATA                                               '_T.lngTEGATA
        mstrSQL = mstrSQL & " , " & mudtT.intTEDATE                                                '_T.intTEDATE
        mstrSQL = mstrSQL & " , " & mudtT.decTESURYO * mintSign                              '_T.lngTESURYO
        ' ZAN is written exactly as mudtT.lngZAN holds it, without mintSign. Fnc残高取得 or fncFIND
        ' can load that value beforehand.
        mstrSQL = mstrSQL & " , " & mudtT.lngZAN                                                     '_T.lngZAN
        ' Quote doubling keeps the free-text memo valid inside the SQL literal.
        mstrSQL = mstrSQL & " , '" & Replace(mudtT.strMEMO, "'", "''") & "'"                   '_T.txtMEMO
        ' SETDATE and KOSDATE use the local date, and KOSTIME the local time. HENDATE and DELDATE
        ' are 0, so the new row falls inside the DELDATE = 0 filters.
        mstrSQL = mstrSQL & " , " & Format(Now, "yyyyMMdd")                                     ' SETDATE
        mstrSQL = mstrSQL & " , 0 "                                                                           ' HENDATE
        mstrSQL = mstrSQL & " , 0 "                                                                           ' DELDATE
        mstrSQL = mstrSQL & " , " & Format(Now, "yyyyMMdd")                                     ' KOSDATE
        mstrSQL = mstrSQL & " , " & Format(Now, "HHmmss")                                       ' KOSTIME
        mstrSQL = mstrSQL & " , " & mintTNMTNO                                                          ' TNMTNO
        mstrSQL = mstrSQL & " , '" & Replace(mstrPGMID, "'", "''") & "'"                         ' PGMID

        ' The print flag is taken from mudtT.intDENPR. Rows inserted with 1 are the ones that
        ' FncSITZ_Update_DENPR later resets to 0.
        mstrSQL = mstrSQL & " , " & mudtT.intDENPR                                               '伝票表紙出力
        mstrSQL = mstrSQL & " ,  " & mudtT.decTKKEI * mintSign                                '_T.lngTKKEI
        mstrSQL = mstrSQL & " ,  " & mudtT.decTKKEIS * mintSign                              '_T.lngTKKEIS
        mstrSQL = mstrSQL & " ,  " & mudtT.decTKKEIN * mintSign                              '_T.lngTKKEIN
        mstrSQL = mstrSQL & " ,  " & mudtT.decTPKEIN * mintSign                              '_T.lngTPKEIN
        mstrSQL = mstrSQL & " ,  " & mudtT.decSZEI_TAISYO_K * mintSign                 '_T.lngSZEI_TAISYO_K
        mstrSQL = mstrSQL & " ,  " & mudtT.decTAXKKIN * mintSign                            '_T.lngTAXKKIN
        mstrSQL = mstrSQL & " ,  " & mudtKey.intCYOUAI                                             '_Key.intCYOUAI
        mstrSQL = mstrSQL & "     ) "

        ' Only a failed write returns False. Otherwise the True set at entry stands.
        If FncSQL_Write_Exec() Then

            '正常終了
        Else
            '異常終了
            Fnc残高設定 = False
            Exit Function
        End If


        Exit Function

    End Function

    '------------------------------------------------------------
    '　機能:データ読み込み
    '   
    '   引数:なし
    '   
    '   出力:データリードOK/NG(返り)
    '   
    '   備考:
    '------------------------------------------------------------
    Public Function fncFIND() As Boolean


        ' The result is held in wexBln until the reader has been closed.
        Dim wexBln As Boolean

        wexBln = False

        '------------------------------------------------------------
        '   SELECT文 作成処理
        '------------------------------------------------------------

        '初期化
        mstrSQL = ""

        'ＳＥＬＥＣＴ
        mstrSQL = mstrSQL & " SELECT "
        ' Every column is wrapped in NVL, so a null value arrives as 0 and the assignments below
        ' do not hit DBNull.
        mstrSQL = mstrSQL & " NVL(KAISYA ,       0) AS  KAISYA"
        mstrSQL = mstrSQL & ",NVL(S_DATE ,       0) AS  S_DATE"
        mstrSQL = mstrSQL & ",NVL(TENPO  ,       0) AS  TENPO"
        mstrSQL = mstrSQL & ",NVL(KUBN   ,       0) AS  KUBN"
        mstrSQL = mstrSQL & ",NVL(SIIRE  ,       0) AS  SIIRE"
        mstrSQL = mstrSQL & ",NVL(SEQ    ,       0) AS  SEQ"
        mstrSQL = mstrSQL & ",NVL(DDATE  ,       0) AS  DDATE"
        mstrSQL = mstrSQL & ",NVL(DENP  ,        0) AS  DENP"
        mstrSQL = mstrSQL & ",NVL(GYO   ,        0) AS  GYO"
        mstrSQL = mstrSQL & ",NVL(ZAN   ,        0) AS  ZAN"

        'ＦＲＯＭ
        mstrSQL = mstrSQL & "  FROM SITZT "

        'ＷＨＥＲＥ
        mstrSQL = mstrSQL & "  WHERE "
        ' The match is exact on every key field, including DDATE and DENP, with KUBN fixed at 0.
        ' There is no DELDATE condition, so a row already stamped by Fnc残高削除 can still be found.
        mstrSQL = mstrSQL & "       KAISYA = " & mintKaisya
        mstrSQL = mstrSQL & "   AND S_DATE = " & mudtKey.intS_DATE
        mstrSQL = mstrSQL & "   AND TENPO  = " & mudtKey.intTENPO
        mstrSQL = mstrSQL & "   AND KUBN   =  0"
        mstrSQL = mstrSQL & "   AND SIIRE  = " & mudtKey.intSIIRE
        mstrSQL = mstrSQL & "   AND DDATE  = " & mudtKey.intDDATE
        mstrSQL = mstrSQL & "   AND DENP   =  " & mudtKey.intDENP
        ' ROWNUM = 1 limits the result to a single matching row, and with no ORDER BY the database
        ' picks which one.
        mstrSQL = mstrSQL & " AND  ROWNUM = 1 "

        '------------------------------------------------------------
        '   SELECT文 実行処理
        '------------------------------------------------------------

        '抽出処理
        If fncSQL_Read_Exec() Then

            'データ有
            With mdrdMate

                If .Read = True Then

                    ' The row's key fields are copied back into mudtKey. DENP is not copied
                    ' because it was already matched exactly.
                    mudtKey.intKAISYA = .Item("KAISYA")
                    mudtKey.intS_DATE = .Item("S_DATE")
                    mudtKey.intTENPO = .Item("TENPO")
                    mudtKey.intKUBN = .Item("KUBN")
                    mudtKey.intSIIRE = .Item("SIIRE")
                    mudtKey.intSEQ = .Item("SEQ")
                    mudtKey.intDDATE = .Item("DDATE")

                    ' GYO and ZAN go into mudtT, where fncINS_Zandaka reads them for its GYO and
                    ' ZAN columns.
                    mudtT.intGYO = .Item("GYO")
                    mudtT.lngZAN = .Item("ZAN")


                    wexBln = True
                Else
                    ' With no row, only the balance is reset to 0. The other key and mudtT fields
                    ' keep their earlier values.
                    mudtT.lngZAN = 0

                    wexBln = False
                End If

            End With
        Else
            '異常終了
            wexBln = False
        End If

        ' The reader is closed before the result is returned, whichever branch was taken.
        If Not mdrdMate Is Nothing Then mdrdMate.Close()
        fncFIND = wexBln

    End Function
    '------------------------------------------------------------
    '　機能:1レコード挿入する
    '   
    '   引数:なし
    '   
    '   出力:
    '   
    '   備考:
    '------------------------------------------------------------
    Public Sub fncINS_Zandaka()

        ' KUBN is forced to 0 in the shared key before the statement is built. The new row
        ' therefore carries the same KUBN that Fnc残高取得, Fnc残高削除 and fncFIND filter on, and mudtKey
        ' keeps that 0 afterwards.
        mudtKey.intKUBN = 0
        '------------------------------------------------------------
        'INSERT文 作成処理
        '------------------------------------------------------------
        mstrSQL = ""
        ' The INSERT is built into mstrSQL. Every amount column is 0, and only GYO, TANTO and ZAN
        ' come from mudtT, for example as loaded by fncFIND.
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
        mstrSQL = mstrSQL & " ,SZEI_TAISYO_K "
        mstrSQL = mstrSQL & " ,TPKEIN        "
        mstrSQL = mstrSQL & " ,TAXKKIN       "
        mstrSQL = mstrSQL & " ,CYOUAI "
        mstrSQL = mstrSQL & "     )  values (  "
        mstrSQL = mstrSQL & "   " & mintKaisya                                                  '会社コード
        mstrSQL = mstrSQL & " , " & mudtKey.intS_DATE                                     '仕入日付
        mstrSQL = mstrSQL & " , " & mudtKey.intTENPO                                      '店舗
        mstrSQL = mstrSQL & " , " & mudtKey.intKUBN                                       '区分
        mstrSQL = mstrSQL & " , " & mudtKey.intSIIRE                                      '仕入先
        mstrSQL = mstrSQL & " , " & mudtKey.intSEQ                                          'SEQ
        mstrSQL = mstrSQL & " , " & mudtKey.intDDATE                                      '伝票日付
        mstrSQL = mstrSQL & " , " & mudtKey.intDENP                                        '伝票番号
        ' GYO is taken from mudtT.intGYO, whereas Fnc残高設定 always writes 0.
        mstrSQL = mstrSQL & " , " & mudtT.intGYO                                               '行
        mstrSQL = mstrSQL & " , " & mudtT.lngTANTO                                         '_T.lngTANTO
        mstrSQL = mstrSQL & " , 0"                                                                  ' TKOSU
        mstrSQL = mstrSQL & " , 0"                                                                  ' TDKEI
        mstrSQL = mstrSQL & " , 0"                                                                  ' TDKEIS
        mstrSQL = mstrSQL & " , 0"                                                                  ' TDKEIN
        mstrSQL = mstrSQL & " , 0"                                                                  ' TUKEI
        mstrSQL = mstrSQL & " , 0"                                                                  ' TUKEIS
        mstrSQL = mstrSQL & " , 0"                                                                  ' TUKEIN
        mstrSQL = mstrSQL & " , 0"                                                                  ' SZEI_TAISYO_D
        mstrSQL = mstrSQL & " , 0"                                                                  ' SZEI_TAISYO_U
        mstrSQL = mstrSQL & " , 0"                                                                  ' UZEI_TAISYO_D
        mstrSQL = mstrSQL & " , 0"                                                                  ' UZEI_TAISYO_U
        mstrSQL = mstrSQL & " , 0"                                                                  ' HZEI_TAISYO_D
        mstrSQL = mstrSQL & " , 0"                                                                  ' HZEI_TAISYO_U
        mstrSQL = mstrSQL & " , 0"                                                                  ' NEBIKI
        mstrSQL = mstrSQL & " , 0"                                                                  ' SORYO
        mstrSQL = mstrSQL & " , 0"                                                                  'TAXKIN
        mstrSQL = mstrSQL & " , 0"                                                                  ' ITAK
        mstrSQL = mstrSQL & " , 0"                                                                  ' SKEI
        mstrSQL = mstrSQL & " , 0"                                                                  ' TEGATA
        mstrSQL = mstrSQL & " , 0"                                                                  ' TEDATE
        mstrSQL = mstrSQL & " , 0"                                                                  ' TESURYO
        ' The balance is written unsigned, exactly as held in mudtT.lngZAN.
        mstrSQL = mstrSQL & " , " & mudtT.lngZAN                                              '_T.lngZAN
        ' MEMO is a fixed text here, not mudtT.strMEMO as in Fnc残高設定.
        mstrSQL = mstrSQL & " , '買掛残' "                                                                  ' MEMO
        ' SETDATE, KOSDATE and KOSTIME use mintSysDate and mintSystime as last set, for example by
        ' FncSITZ_Update_DENPR from the database clock. They are not refreshed in this method.
        mstrSQL = mstrSQL & " , " & mintSysDate                                              ' SETDATE
        mstrSQL = mstrSQL & " , 0 "                                                                  ' HENDATE
        mstrSQL = mstrSQL & " , 0 "                                                                  ' DELDATE
        mstrSQL = mstrSQL & " , " & mintSysDate                                                   ' KOSDATE
        mstrSQL = mstrSQL & " , " & mintSystime                                                  ' KOSTIME
        mstrSQL = mstrSQL & " , " & mintTNMTNO                                                  ' TNMTNO
        mstrSQL = mstrSQL & " , '" & Replace(mstrPGMID, "'", "''") & "'"                     ' PGMID

        ' The print flag is always 0, so FncSITZ_Update_DENPR never selects this row.
        mstrSQL = mstrSQL & " , 0 "

        ' These six zeros fill TKKEI through TAXKKIN. TPKEIN and SZEI_TAISYO_K are listed in the
        ' opposite order from Fnc残高設定, but both receive 0.
        mstrSQL = mstrSQL & " , 0 "
        mstrSQL = mstrSQL & " , 0 "
        mstrSQL = mstrSQL & " , 0 "
        mstrSQL = mstrSQL & " , 0 "
        mstrSQL = mstrSQL & " , 0 "
        mstrSQL = mstrSQL & " , 0 "
        ' CYOUAI comes from mudtKey.intCYOUAI, the same source that Fnc残高設定 uses.
        mstrSQL = mstrSQL & " , " & mudtKey.intCYOUAI                                         '_Key.intCYOUAI
        mstrSQL = mstrSQL & "   ) "
    End Sub

End Class
