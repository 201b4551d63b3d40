' Writes purchase-slip header data to the database and keeps the slip's work fields in order. The
' current slip is held in mudtKey (key) and mudtT (totals). Fnc仕入合計履歴_Write_Syori copies them into
' a SIPRT history row when history is switched on. Fnc分配ファイル処理 rebuilds the slip's distribution
' rows through mobjBunpai, deleting first and then re-inserting one row per mudtMD entry. Other
' methods logically delete SITZT rows from a given date onward or insert a carry-over row. Most
' methods build SQL text in the shared mstrSQL and run it with FncSQL_Write_Exec, so each must
' finish building before that call.
Option Strict Off
Option Explicit On

Imports System.Data.OracleClient

Partial Public Class ClsSITZ

    '-- 20130612 標準版修正 xxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxx START
    '-- 20130612 標準版修正 xxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxx END

    '//---- インプット項目 -------------------------
    '//---- アウトプット項目 -----------------------

    Private Function Fnc仕入合計履歴_Write_Syori(ByVal intMODE As Integer) As Boolean
        Dim blnRetValue As Boolean

        blnRetValue = True

        ' The history switch comes from the XML settings on mobjcommDB. When it is False the
        ' method returns True without writing, so turning history off is never reported as a
        ' failure.
        mblnMoniter = mobjcommDB.Xml初期設定.Xml履歴実行

        If mblnMoniter = False Then Return blnRetValue

        ' When mintMate is below 2, the K-side totals are overwritten with the D-side totals. For
        ' example, TDKEI 5000 makes TKKEI 5000. This changes mudtT itself, not just this row, so
        ' any later write of mudtT sees the copied values.
        If mintMate < 2 Then
            mudtT.decTKKEI = mudtT.decTDKEI  '//簡消値引＝除く
            mudtT.decTKKEIS = mudtT.decTDKEIS
            mudtT.decTKKEIN = mudtT.decTDKEIN
            mudtT.decSZEI_TAISYO_K = mudtT.decSZEI_TAISYO_D
            mudtT.decTAXKKIN = mudtT.decTAXKIN
        End If

        ' '//---- 仕入合計ファイル更新SQL文作成
        mstrSQL = ""
        mstrSQL = mstrSQL & " INSERT   INTO  SIPRT  ( "
        mstrSQL = mstrSQL & "  PR_SEQ    "             'SEQNO
        mstrSQL = mstrSQL & " ,PR_MODE    "             'MODE
        mstrSQL = mstrSQL & " ,KAISYA    "
        mstrSQL = mstrSQL & " ,S_DATE    "
        mstrSQL = mstrSQL & " ,TENPO     "
        mstrSQL = mstrSQL & " ,KUBN      "
        mstrSQL = mstrSQL & " ,SIIRE     "
        mstrSQL = mstrSQL & " ,SEQ       "
        mstrSQL = mstrSQL & " ,DDATE     "
        mstrSQL = mstrSQL & " ,DENP      "
        mstrSQL = mstrSQL & " ,GYO       "
        mstrSQL = mstrSQL & " ,TANTO         "
        mstrSQL = mstrSQL & " ,TKOSU         "          '件数
        mstrSQL = mstrSQL & " ,TDKEI         "          '売上合計
        mstrSQL = mstrSQL & " ,TDKEIS        "          '消費税
        mstrSQL = mstrSQL & " ,TDKEIN        "          '値引
        mstrSQL = mstrSQL & " ,TUKEI         "
        mstrSQL = mstrSQL & " ,TUKEIS        "
        mstrSQL = mstrSQL & " ,TUKEIN        "
        mstrSQL = mstrSQL & " ,SZEI_TAISYO_D "
        mstrSQL = mstrSQL & " ,SZEI_TAISYO_U "
        mstrSQL = mstrSQL & " ,UZEI_TAISYO_D "
        mstrSQL = mstrSQL & " ,UZEI_TAISYO_U "
        mstrSQL = mstrSQL & " ,HZEI_TAISYO_D "
        mstrSQL = mstrSQL & " ,HZEI_TAISYO_U "
        mstrSQL = mstrSQL & " ,NEBIKI        "          '値引
        mstrSQL = mstrSQL & " ,SORYO         "          '送料
        mstrSQL = mstrSQL & " ,TAXKIN        "
        mstrSQL = mstrSQL & " ,ITAK          "
        mstrSQL = mstrSQL & " ,SKEI          "
        mstrSQL = mstrSQL & " ,TEGATA        "
        mstrSQL = mstrSQL & " ,TEDATE        "
        mstrSQL = mstrSQL & " ,TESURYO       "
        mstrSQL = mstrSQL & " ,ZAN           "
        mstrSQL = mstrSQL & " ,MEMO          "          '備考
        mstrSQL = mstrSQL & " ,SETDATE       "
        mstrSQL = mstrSQL & " ,HENDATE       "
        mstrSQL = mstrSQL & " ,DELDATE       "
        mstrSQL = mstrSQL & " ,KOSDATE       "
        mstrSQL = mstrSQL & " ,KOSTIME       "
        mstrSQL = mstrSQL & " ,TNMTNO        "
        mstrSQL = mstrSQL & " ,PGMID         "          ' // PGMID追加 2010.08.11
        mstrSQL = mstrSQL & " ,DENPR         "
        mstrSQL = mstrSQL & " ,TKKEI         "
        mstrSQL = mstrSQL & " ,TKKEIS        "
        mstrSQL = mstrSQL & " ,TKKEIN        "
        mstrSQL = mstrSQL & " ,TPKEIN        "
        mstrSQL = mstrSQL & " ,SZEI_TAISYO_K "
        mstrSQL = mstrSQL & " ,TAXKKIN       "

        ' The five exchange columns are added under the same mbln為替 test as the five exchange
        ' values further down. The column list and value list only line up if both tests give the
        ' same result.
        If mbln為替 = True Then
            mstrSQL = mstrSQL & " , EXCODE   "
            mstrSQL = mstrSQL & " , EXDATE   "
            mstrSQL = mstrSQL & " , EXRATE   "
            mstrSQL = mstrSQL & " , NDATE    "
            mstrSQL = mstrSQL & " , ODATE    "
        End If

        mstrSQL = mstrSQL & "     )  values (  "
        ' Values must follow the column list one for one. PR_SEQ takes mintMoniterSEQ and PR_MODE
        ' takes the caller's intMODE.
        mstrSQL = mstrSQL & "   " & mintMoniterSEQ
        mstrSQL = mstrSQL & " , " & intMODE
        mstrSQL = mstrSQL & " , " & mintKaisya
        mstrSQL = mstrSQL & " , " & mudtKey.intS_DATE
        mstrSQL = mstrSQL & " , " & mudtKey.intTENPO
        mstrSQL = mstrSQL & " , " & mudtKey.intKUBN
        mstrSQL = mstrSQL & " , " & mudtKey.intSIIRE
        mstrSQL = mstrSQL & " , " & mudtKey.intSEQ
        mstrSQL = mstrSQL & " , " & mudtKey.intDDATE
        mstrSQL = mstrSQL & " , " & mudtKey.intDENP
        ' The GYO column is always written as the constant 999, not as a detail line number from
        ' mudtT.
        mstrSQL = mstrSQL & " , 999 "
        mstrSQL = mstrSQL & " , " & mlngTANTO
        ' Amounts and the count are multiplied by mintSign. With mintSign = -1, a TDKEI of 1200 is
        ' stored as -1200. ITAK, TEGATA, TEDATE and ZAN are written as they are, without the sign.
        mstrSQL = mstrSQL & " , " & mudtT.decTKOSU * mintSign
        mstrSQL = mstrSQL & " , " & mudtT.decTDKEI * mintSign
        mstrSQL = mstrSQL & " , " & mudtT.decTDKEIS * mintSign
        mstrSQL = mstrSQL & " , " & mudtT.decTDKEIN * mintSign
        mstrSQL = mstrSQL & " , " & mudtT.decTUKEI * mintSign
        mstrSQL = mstrSQL & " , " & mudtT.decTUKEIS * mintSign
        mstrSQL = mstrSQL & " , " & mudtT.decTUKEIN * mintSign
        mstrSQL = mstrSQL & " , " & mudtT.decSZEI_TAISYO_D * mintSign
        mstrSQL = mstrSQL & " , " & mudtT.decSZEI_TAISYO_U * mintSign
        mstrSQL = mstrSQL & " , " & mudtT.decUZEI_TAISYO_D * mintSign
        mstrSQL = mstrSQL & " , " & mudtT.decUZEI_TAISYO_U * mintSign
        mstrSQL = mstrSQL & " , " & mudtT.decHZEI_TAISYO_D * mintSign
        mstrSQL = mstrSQL & " , " & mudtT.decHZEI_TAISYO_U * mintSign
        mstrSQL = mstrSQL & " , " & mudtT.decNEBIKI * mintSign
        mstrSQL = mstrSQL & " , " & mudtT.decSORYO * mintSign
        mstrSQL = mstrSQL & " , " & mudtT.decTAXKIN * mintSign
        mstrSQL = mstrSQL & " , " & mudtT.intITAK
        mstrSQL = mstrSQL & " , " & mudtT.decSKEI * mintSign
        mstrSQL = mstrSQL & " , " & mudtT.lngTEGATA
        mstrSQL = mstrSQL & " , " & mudtT.intTEDATE
        mstrSQL = mstrSQL & " , " & mudtT.decTESURYO * mintSign
        mstrSQL = mstrSQL & " , " & mudtT.lngZAN
        ' Single quotes in the memo are doubled so the text literal stays closed. For example,
        ' it's becomes 'it''s'.
        mstrSQL = mstrSQL & " , '" & Replace(mudtT.strMEMO, "'", "''") & "'"
        ' SETDATE, KOSDATE and KOSTIME use mintSysDate and mintSystime, so the caller must set
        ' them first, as Fnc買掛繰越 does. HENDATE and DELDATE are written as 0.
        mstrSQL = mstrSQL & " , " & mintSysDate
        mstrSQL = mstrSQL & " , 0 "
        mstrSQL = mstrSQL & " , 0 "
        mstrSQL = mstrSQL & " , " & mintSysDate                   '//処理日付
        mstrSQL = mstrSQL & " , " & mintSystime                   '//処理時間
        mstrSQL = mstrSQL & " , " & mintTNMTNO                   '//端末番号
        mstrSQL = mstrSQL & " , '" & Replace(mstrPGMID, "'", "''") & "'"           ' // PGMID追加 2010.08.11
        mstrSQL = mstrSQL & " , " & mudtT.intDENPR
        mstrSQL = mstrSQL & " ,  " & mudtT.decTKKEI * mintSign
        mstrSQL = mstrSQL & " ,  " & mudtT.decTKKEIS * mintSign
        mstrSQL = mstrSQL & " ,  " & mudtT.decTKKEIN * mintSign
        mstrSQL = mstrSQL & " ,  " & mudtT.decTPKEIN * mintSign
        mstrSQL = mstrSQL & " ,  " & mudtT.decSZEI_TAISYO_K * mintSign
        mstrSQL = mstrSQL & " ,  " & mudtT.decTAXKKIN * mintSign

        If mbln為替 = True Then
            mstrSQL = mstrSQL & " ," & mudtT.intEXCODE
            mstrSQL = mstrSQL & " ," & mudtT.intEXDATE
            mstrSQL = mstrSQL & " ," & mudtT.decEXRATE
            mstrSQL = mstrSQL & " ," & mudtT.intNDATE
            mstrSQL = mstrSQL & " ," & mudtT.intODATE
        End If

        mstrSQL = mstrSQL & "     ) "
        ' FncSQL_Write_Exec runs whatever is in mstrSQL at this point, and its result becomes this
        ' method's result.
        blnRetValue = FncSQL_Write_Exec()
        Return blnRetValue

    End Function

    ''' <summary>
    ''' The slip's distribution rows are always deleted first. They are re-inserted only when int処理
    ''' is 0, so any other value leaves the slip with none. If the delete fails, the insert is
    ''' skipped and the delete's False is returned.
    ''' </summary>
    Private Function Fnc分配ファイル処理(ByVal int処理 As Integer) As Boolean

        Dim blnRetValue As Boolean
        Dim blnRetStatus As Boolean
        '//
        blnRetValue = True

        blnRetStatus = Fnc分配削除()
        If blnRetStatus = True Then
            If int処理 = 0 Then
                '//---- 分配情報更新処理
                blnRetStatus = Fnc分配登録()
                If blnRetStatus = False Then
                    blnRetValue = False
                End If
            End If
        Else
            blnRetValue = blnRetStatus
        End If

        Fnc分配ファイル処理 = blnRetValue

    End Function

    ''' <summary>
    ''' Sets the distribution key on mobjBunpai (company, BFLAG 2, slip date, and slip SEQ as DENP).
    ''' The SQL built by sub分配_Delete_SQL for strSQL is then run through FncSQL_write_Exec_No.
    ''' </summary>
    Private Function Fnc分配削除() As Boolean

        Dim strSQL As String
        Dim blnRetValue As Boolean
        '//
        blnRetValue = True
        strSQL = ""

        With mobjBunpai
            .mintKAISYA = mintKaisya
            .mintBFLAG = 2
            .mintSDATE = mudtKey.intS_DATE
            ' DENP takes mudtKey.intSEQ rather than intDENP, the same as in Fnc分配登録. This keeps
            ' the delete and the later inserts on the same set of rows.
            .mintDENP = mudtKey.intSEQ

            .sub分配_Delete_SQL(strSQL)
            blnRetValue = .FncSQL_write_Exec_No(strSQL)

        End With

        Fnc分配削除 = blnRetValue

    End Function

    ''' <summary>
    ''' Inserts one distribution row for each mudtMD entry from 1 to mintMD_udt_Max; index 0 is
    ''' never read. Each row is staged in slot 0 of mudtBUNPAI and executed on its own. A Max of 0
    ''' or less inserts nothing, returns True and leaves mintBunpaiTR_Add as it was.
    ''' </summary>
    Private Function Fnc分配登録() As Boolean

        Dim X As Integer
        Dim strSQL As String
        Dim blnRetValue As Boolean

        blnRetValue = True

        If mintMD_udt_Max <= 0 Then

        Else
            With mobjBunpai
                For X = 1 To mintMD_udt_Max

                    strSQL = ""
                    ' Clearing at the start of every pass stops values from the previous detail
                    ' reaching this row. The key fields are set again after each clear.
                    .sub分配_Clear_All()

                    .mintKAISYA = mintKaisya
                    .mintBFLAG = 2
                    .mintSDATE = mudtKey.intS_DATE
                    .mintDENP = mudtKey.intSEQ

                    ' The date and time are read from Now for each row, so rows in one loop can
                    ' carry different times. CInt removes leading zeros: 09:05:07 formats as
                    ' 090507 and is stored as 90507.
                    .mobjcommDB.mintSYSDATE = CInt(Format$(Now, "yyyyMMdd"))
                    .mobjcommDB.mintSYSDATE_Time = CInt(Format$(Now, "HHmmss"))
                    .mintTNMTNO = mintTNMTNO               '//端末番号
                    .mstrPGMID = mstrPGMID                 ' // PGMID追加 2010.08.11

                    .mudtBUNPAI(0).mintTENPO = mudtKey.intTENPO
                    .mudtBUNPAI(0).mintMGYO = 0
                    ' The row's GYO is not the detail's intLine itself. It is the value that
                    ' mintudtGyo holds at index intLine.
                    .mudtBUNPAI(0).mintGYO = mintudtGyo(mudtMD(X).intLine)
                    .mudtBUNPAI(0).mstrHINBAN = mudtMD(X).strHinban
                    .mudtBUNPAI(0).mintCOLONO = mudtMD(X).intColono
                    .mudtBUNPAI(0).mintSIZENO = mudtMD(X).intSizeno
                    .mudtBUNPAI(0).mlngJAN = mudtMD(X).lngJAN
                    .mudtBUNPAI(0).mintOUTTENPO = mudtMD(X).intOutTenpo
                    .mudtBUNPAI(0).mintKOSU = mudtMD(X).intKosu
                    '//------------------------------------------------------------
                    .sub分配_Insert_SQL(0, strSQL)
                    '//------------------------------------------------------------
                    blnRetValue = .FncSQL_write_Exec_No(strSQL)

                    ' The first failed insert ends the loop and returns False. Rows already
                    ' inserted in earlier passes are not deleted here, and mintBunpaiTR_Add is not
                    ' updated.
                    If blnRetValue = False Then
                        Fnc分配登録 = blnRetValue
                        Exit Function
                    End If
                Next

                ' mintBunpaiTR_Add is set only after every insert has succeeded, and then equals
                ' the number of details inserted.
                mintBunpaiTR_Add = mintMD_udt_Max
            End With

        End If

        Fnc分配登録 = blnRetValue

    End Function

    ''' <summary>
    ''' Marks matching SITZT rows as deleted by stamping DELDATE, KOSDATE and KOSTIME with the
    ''' current date and time; no rows are removed. Rows must match the company, TENPO from
    ''' intTenpo_S to intTenpo_E inclusive, the given SIIRE, S_DATE on or after intDate, and KUBN 0
    ''' or 20. With TENPO 1 to 5, stores 1 through 5 match; if intTenpo_S is greater than
    ''' intTenpo_E, no store matches.
    ''' </summary>
    Public Function Fnc買掛更新以後データ削除(ByVal intTenpo_S As Integer, ByVal intTenpo_E As Integer, ByVal intSiire As Integer, ByVal intDate As Integer) As Boolean
        '//------------------------------------------------
        '//---- 月次計算後の買掛データ論理削除処理 --------
        '//------------------------------------------------

        Fnc買掛更新以後データ削除 = True

        mstrSQL = ""
        mstrSQL = mstrSQL & " UPDATE SITZT  SET"
        mstrSQL = mstrSQL & "   DELDATE = " & Format$(Now, "yyyyMMdd")       '//論理削除処理
        mstrSQL = mstrSQL & "  ,KOSDATE = " & Format$(Now, "yyyyMMdd")
        mstrSQL = mstrSQL & "  ,KOSTIME = " & Format$(Now, "HHmmss")
        mstrSQL = mstrSQL & "  WHERE KAISYA  = " & mintKaisya '// 会社区分検索条件
        ' DELDATE = 0 restricts the update to rows not yet deleted, so a row already deleted keeps
        ' its original deletion date.
        mstrSQL = mstrSQL & "    AND DELDATE = 0 "         '//未削除データ検索条件
        mstrSQL = mstrSQL & "  　AND TENPO BETWEEN " & intTenpo_S & " AND " & intTenpo_E
        mstrSQL = mstrSQL & "  　AND SIIRE  =  " & intSiire
        mstrSQL = mstrSQL & "    AND S_DATE >= " & intDate            '//検収日検索条件
        mstrSQL = mstrSQL & "    AND KUBN IN( 0,20) "
        'SQL文の発行
        If FncSQL_Write_Exec() = False Then Fnc買掛更新以後データ削除 = False
    End Function

    ''' <summary>
    ''' mintSign is fixed at 1, so the carry-over row keeps its amounts unsigned. The value stays 1
    ''' afterwards for any later Fnc仕入合計履歴_Write_Syori call that does not change it.
    ''' </summary>
    Public Function Fnc買掛繰越(ByVal intGyo As Integer) As Boolean

        Fnc買掛繰越 = True
        mintSign = 1

        '//---- 仕入データインサート
        mintSysDate = CInt(Format$(Now, "yyyyMMdd"))
        mintSystime = CInt(Format$(Now, "HHmmss"))
        subMakeSQL_Insert_T(intGyo)
        '//SQL文の実行

        If FncSQL_Write_Exec() = False Then Fnc買掛繰越 = False

    End Function
    '//****************************************************
    '//                                                   *
    '//   処理名   :  仕入データクリア                    *
    '//                                                   *
    '//****************************************************
    Public Sub subSITZT_Work_clear()

        ' Not reset here: mudtKey.intKAISYA, intCYOUAI, mudtT.intGYO, lngTANTO, the exchange
        ' fields and mudtMD. These keep their previous values for the next slip.
        mudtKey.intS_DATE = 0
        ' Zeroing the key and totals between slips keeps one slip's values from being written
        ' again under the next slip.
        mudtKey.intTENPO = 0
        mudtKey.intKUBN = 0
        mudtKey.intSIIRE = 0
        mudtKey.intSEQ = 0
        mudtKey.intDDATE = 0
        mudtKey.intDENP = 0
        mudtT.decTKOSU = 0
        mudtT.decTDKEI = 0
        mudtT.decTDKEIS = 0
        mudtT.decTDKEIN = 0
        mudtT.decTUKEI = 0
        mudtT.decTUKEIS = 0
        mudtT.decTUKEIN = 0
        mudtT.decSZEI_TAISYO_D = 0
        mudtT.decSZEI_TAISYO_U = 0
        mudtT.decUZEI_TAISYO_D = 0
        mudtT.decUZEI_TAISYO_U = 0
        mudtT.decHZEI_TAISYO_D = 0
        mudtT.decHZEI_TAISYO_U = 0
        mudtT.decNEBIKI = 0
        mudtT.decSORYO = 0
        mudtT.decTAXKIN = 0
        mudtT.intITAK = 0
        mudtT.decSKEI = 0
        mudtT.lngTEGATA = 0
        mudtT.intTEDATE = 0
        mudtT.decTESURYO = 0
        mudtT.lngZAN = 0
        mudtT.strMEMO = ""
        mudtT.intDENPR = 0
        mudtT.decTKKEI = 0
        mudtT.decTKKEIS = 0
        mudtT.decTKKEIN = 0
        mudtT.decTPKEIN = 0
        mudtT.decSZEI_TAISYO_K = 0
        mudtT.decTAXKKIN = 0


    End Sub

    ''' <summary>
    ''' One distribution detail, read from mudtMD by Fnc分配登録. Every field is copied straight into
    ''' mudtBUNPAI(0) except intLine, which only serves as the index into mintudtGyo.
    ''' </summary>
    Public Structure Data_D
        Public intLine As Integer
        Public strHinban As String
        Public intColono As Integer
        Public intSizeno As Integer
        Public lngJAN As Long
        Public intOutTenpo As Integer
        Public intKosu As Integer
    End Structure

    ''' <summary>
    ''' Key of a purchase slip. The SQL in this class takes the company from mintKaisya, not
    ''' intKAISYA, and uses intSEQ, not intDENP, as the distribution DENP.
    ''' </summary>
    Public Structure Data_Key
        Public intKAISYA As Integer
        Public intS_DATE As Integer
        Public intTENPO As Integer
        Public intKUBN As Integer
        Public intSIIRE As Integer
        Public intSEQ As Integer
        Public intDDATE As Integer
        Public intDENP As Integer
        Public intCYOUAI As Integer
    End Structure

    ''' <summary>
    ''' Pairs a slip key with its totals and an integer delete flag, so both can be held in a single
    ''' value.
    ''' </summary>
    Public Structure Data_KeyT
        Public udtKey As Data_Key
        Public udtT As Data_T
        Public intchkDelete As Integer
    End Structure

    ''' <summary>
    ''' Per-line fields of a purchase slip: quantities, D-, U-, K- and P-side amounts, item codes
    ''' and names, history links and new-price figures. The methods here do not read any of them.
    ''' </summary>
    Public Structure Data_M
        Public intLine As Integer
        Public intMKUBN As Integer
        Public intGYO As Integer
        Public intBGYO As Integer
        Public lngTANTO As Long
        Public intMAKER As Integer
        Public intBUMON As Integer
        Public lngJAN As Long
        Public intTOKUBAI As Integer
        Public intHAHOU As Integer
        Public intITAK As Integer
        Public intTAXKUBN As Integer
        Public decKOSU As Decimal
        Public decDKIN As Decimal
        Public decDKINS As Decimal
        Public decDKINN As Decimal
        Public decUKIN As Decimal
        Public decUKINS As Decimal
        Public decUKINN As Decimal
        Public decDKEI As Decimal
        Public decDKEIS As Decimal
        Public decDKEIN As Decimal
        Public decUKEI As Decimal
        Public decUKEIS As Decimal
        Public decUKEIN As Decimal
        Public intZKOSIN As Integer
        Public intchkDelete As Integer
        Public intHSDate As Integer
        Public intHTenpo As Integer
        Public intHSiire As Integer
        Public intHDenp As Integer
        Public intHGyo As Integer
        Public intHSIDate As Integer
        Public intHSIKosu As Integer
        Public intHSIDenp As Integer
        Public intHSIENDDate As Integer
        Public strHINBAN As String
        Public intCOLONO As Integer
        Public intSIZENO As Integer
        Public intKISETU As Integer
        Public decKKEI As Decimal
        Public decKKEIS As Decimal
        Public decKKEIN As Decimal
        Public decPKEIN As Decimal
        Public intSIENDDATE As Integer
        Public intNDATE1 As Integer
        Public intKIKAKCD1 As Integer
        Public intKIKAKCD2 As Integer
        Public intKIKAKCD3 As Integer
        Public intKIKAKCD4 As Integer
        Public intKIKAKCD5 As Integer
        Public intKIKAKCD6 As Integer
        Public intHINKUBN1 As Integer
        Public intHINKUBN2 As Integer
        Public intGENKA As Integer
        Public intPRES As Integer
        Public intMGyo As Integer
        Public intHINBAN_Flag As Integer
        Public intJAN_Flag As Integer
        Public strNAME As String
        Public strCOLONAME As String
        Public strSIZENAME As String
        Public strKISETUNM As String
        Public strHINKUBNNM As String
        Public intSIRTAX As Integer
        Public intTAG_Flag As Integer
        Public intLABELNO As Integer
        Public decTAGKOSU As Decimal
        Public intNDATE As Integer
        Public strBUMONNM As String
        Public lngJan_Old As Long
        Public decZKOSU_Old As Decimal
        Public decZDKEI_Old As Decimal
        Public decZUKEI_Old As Decimal
        Public intALL_DKIN_Chg As Integer
        Public intERR As Integer
        Public intMPOS As Integer
        Public intSIZEPAT As Integer
        Public decTEIKA As Decimal
        Public intNFLAG As Integer
        Public decNKOSU As Decimal
        Public decNODKIN As Decimal
        Public decNODKINS As Decimal
        Public decNNDKIN As Decimal
        Public decNNDKINS As Decimal
        Public decNRITU As Decimal
        Public decNOUKIN As Decimal
        Public decNOUKINS As Decimal
        Public decNNUKIN As Decimal
        Public decNNUKINS As Decimal
        Public decNRITUU As Decimal
        Public decWDKIN As Decimal
        Public intSENDFLAG As Integer
        Public intCM1 As Integer
        Public intCM2 As Integer
        Public decTAGTEIKA As Decimal
        Public intMENKUBN As Integer
    End Structure

    ''' <summary>
    ''' Slip totals held in mudtT. The history write stores every field except intGYO and lngTANTO;
    ''' it takes the person in charge from mlngTANTO. The five exchange fields at the end are
    ''' written only when mbln為替 is True.
    ''' </summary>
    Public Structure Data_T
        Public intGYO As Integer
        Public lngTANTO As Long
        Public decTKOSU As Decimal
        Public decTDKEI As Decimal
        Public decTDKEIS As Decimal
        Public decTDKEIN As Decimal
        Public decTUKEI As Decimal
        Public decTUKEIS As Decimal
        Public decTUKEIN As Decimal
        Public decSZEI_TAISYO_D As Decimal
        Public decSZEI_TAISYO_U As Decimal
        Public decUZEI_TAISYO_D As Decimal
        Public decUZEI_TAISYO_U As Decimal
        Public decHZEI_TAISYO_D As Decimal
        Public decHZEI_TAISYO_U As Decimal
        Public decNEBIKI As Decimal
        Public decSORYO As Decimal
        Public decTAXKIN As Decimal
        Public intITAK As Integer
        Public decSKEI As Decimal
        Public lngTEGATA As Long
        Public intTEDATE As Integer
        Public decTESURYO As Decimal
        Public lngZAN As Long
        Public strMEMO As String
        Public intDENPR As Integer
        Public decTKKEI As Decimal
        Public decTKKEIS As Decimal
        Public decTKKEIN As Decimal
        Public decTPKEIN As Decimal
        Public decSZEI_TAISYO_K As Decimal
        Public decTAXKKIN As Decimal
        Public intEXCODE As Integer
        Public intEXDATE As Integer
        Public decEXRATE As Decimal
        Public intNDATE As Integer
        Public intODATE As Integer
    End Structure

End Class
