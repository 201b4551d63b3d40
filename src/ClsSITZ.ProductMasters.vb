' Updates product-related master and stock records for one company through shared state on this
' partial class. The two send-flag methods move SITZM rows from one SENDFLAG value to another. The
' row filters come from the company and from global store, date and supplier ranges, and the
' update runs inside the shared mtrnOracle transaction. The per-item methods take a Data_M.
' Dispatchers pick insert or update from a flag, then fill the single-record buffers of mobjHinban
' or mobjSyohn and run the SQL those helpers build. Stock methods apply signed differences through
' mobjSyohn, using mintSign for the new code and the reversed sign for the old code. Counters such
' as mintSyohn_Add are bumped along the way.
Option Strict Off
Option Explicit On

Imports System.Data.OracleClient
Imports clsSYOHN
Imports clsHINBAN
Imports clsTENPO
Imports clsSNAME

Partial Public Class ClsSITZ

    'ログ出力ワーク

    Public Function FncSend_Flag_Set(ByVal intWhere As Integer, ByVal intset As Integer, ByVal blnAuto As Boolean) As Integer

        ' Starts at -1 so that any path not reaching ExecuteNonQuery reports failure. On success
        ' the value is the number of rows updated, and 0 means no row matched the filters.
        FncSend_Flag_Set = -1

        'SQL文編集
        mstrSQL = " UPDATE SITZM SET "
        ' intset is the value written and intWhere is the value matched. For example, (0, 1) moves
        ' rows from SENDFLAG 0 to 1 and leaves rows already at 1 untouched.
        mstrSQL = mstrSQL & "  SENDFLAG     = " & intset
        mstrSQL = mstrSQL & " WHERE "
        mstrSQL = mstrSQL & "       KAISYA   = " & mintKaisya
        '        MKUBN = 0:小売、1:ロス、9:削除

        mstrSQL = mstrSQL & "   AND KUBN  IN( 1,2,3,11,12 )"
        ' Together with DELDATE = 0, only rows with MKUBN 0 or 1 and no deletion date are flagged.
        mstrSQL = mstrSQL & "   AND MKUBN IN( 0,1 ) "
        mstrSQL = mstrSQL & "   AND DELDATE  = 0 "
        mstrSQL = mstrSQL & "   AND SENDFLAG = " & intWhere

        ' Each BETWEEN is inclusive on both ends and reads the global bounds, so those must be set
        ' before the call. If a start value is above its end value, that range matches nothing and
        ' the update returns 0.
        mstrSQL = mstrSQL & "   AND TENPO  BETWEEN " & gintTenpo_S & " AND " & gintTenpo_E
        mstrSQL = mstrSQL & "   AND S_DATE BETWEEN " & gintSDate_S & " AND " & gintSDate_E
        mstrSQL = mstrSQL & "   AND DDATE  BETWEEN " & gintDDate_S & " AND " & gintDDate_E
        mstrSQL = mstrSQL & "   AND SIIRE  BETWEEN " & gintSIIRE_S & " AND " & gintSIIRE_E

        ' The command joins mtrnOracle and this method never commits, so committing is left to the
        ' caller.
        Try
            '商品マスター更新処理
            mcmdMate.Transaction = mtrnOracle
            With mcmdMate
                .CommandType = CommandType.Text
                .Connection = mcnnMate
                .CommandText = mstrSQL
            End With

            FncSend_Flag_Set = mcmdMate.ExecuteNonQuery()

        Catch objException As Exception
            ' On any exception the whole shared transaction is rolled back, which also undoes
            ' earlier uncommitted work done through mtrnOracle.
            mtrnOracle.Rollback()

            ' blnAuto chooses the log call. Automatic runs pass only the SQL text to psbログ出力, and
            ' other runs pass C_PGMID and the SQL to psbログ出力ERR.
            If blnAuto = True Then
                mobjcommDB.psbログ出力(mstrSQL)
            Else
                mobjcommDB.psbログ出力ERR(C_PGMID, mstrSQL, Nothing)
            End If

            ' The exception is not rethrown, so callers learn of the failure only through the -1.
            FncSend_Flag_Set = -1

        End Try

    End Function
    ''' <summary>
    ''' Builds the same UPDATE with the same filters, transaction and error handling as
    ''' FncSend_Flag_Set. A filter changed in one method is not picked up by the other.
    ''' </summary>
    Public Function FncSend_Flag_Set_TZ0381(ByVal intWhere As Integer, ByVal intset As Integer, ByVal blnAuto As Boolean) As Integer

        FncSend_Flag_Set_TZ0381 = -1

        'SQL文編集
        mstrSQL = " UPDATE SITZM SET "
        mstrSQL = mstrSQL & "  SENDFLAG     = " & intset
        mstrSQL = mstrSQL & " WHERE "
        mstrSQL = mstrSQL & "       KAISYA   = " & mintKaisya
        '        MKUBN = 0:小売、1:ロス、9:削除

        mstrSQL = mstrSQL & "   AND KUBN  IN( 1,2,3,11,12 )"
        mstrSQL = mstrSQL & "   AND MKUBN IN( 0,1 ) "
        mstrSQL = mstrSQL & "   AND DELDATE  = 0 "
        mstrSQL = mstrSQL & "   AND SENDFLAG = " & intWhere
        mstrSQL = mstrSQL & "   AND TENPO  BETWEEN " & gintTenpo_S & " AND " & gintTenpo_E
        mstrSQL = mstrSQL & "   AND S_DATE BETWEEN " & gintSDate_S & " AND " & gintSDate_E
        mstrSQL = mstrSQL & "   AND DDATE  BETWEEN " & gintDDate_S & " AND " & gintDDate_E
        mstrSQL = mstrSQL & "   AND SIIRE  BETWEEN " & gintSIIRE_S & " AND " & gintSIIRE_E

        Try
            '商品マスター更新処理
            mcmdMate.Transaction = mtrnOracle
            With mcmdMate
                .CommandType = CommandType.Text
                .Connection = mcnnMate
                .CommandText = mstrSQL
            End With

            FncSend_Flag_Set_TZ0381 = mcmdMate.ExecuteNonQuery()

        Catch objException As Exception
            mtrnOracle.Rollback()

            If blnAuto = True Then
                mobjcommDB.psbログ出力(mstrSQL)
            Else
                mobjcommDB.psbログ出力ERR(C_PGMID, mstrSQL, Nothing)
            End If

            FncSend_Flag_Set_TZ0381 = -1

        End Try

    End Function

    ''' <summary>
    ''' intHINBAN_Flag 1 routes to the update and 2 to the insert. Any other value writes nothing
    ''' and returns True.
    ''' </summary>
    Private Function Fnc品番マスター処理(ByVal Item As Data_M) As Boolean

        Fnc品番マスター処理 = True

        Select Case Item.intHINBAN_Flag
            Case 1 '変更
                Fnc品番マスター処理 = Fnc品番マスター_変更(Item)
            Case 2 '新規
                Fnc品番マスター処理 = Fnc品番マスター_新規(Item)
        End Select

    End Function

    ''' <summary>
    ''' Insert path: runs a delete built from the company, maker and HINBAN keys, and then inserts
    ''' the new record. If the delete statement reports False, no insert is attempted and False is
    ''' returned.
    ''' </summary>
    Private Function Fnc品番マスター_新規(ByVal Item As Data_M) As Boolean

        Dim strUPDATE_sql As String
        Dim strINSERT_sql As String       '追加ＳＱＬ文
        Dim strCol As String

        Fnc品番マスター_新規 = True

        'SQL文編集
        strUPDATE_sql = ""
        strINSERT_sql = ""

        strCol = ""

        With mobjHinban
            .mintKAISYA = mintKaisya
            .mintMAKER = Item.intMAKER
            .mstrHINBAN = Item.strHINBAN
            ' Called only after the three keys are assigned on mobjHinban just above, because the
            ' delete statement is built from that object.
            .sub品番_Delete_SQL(strUPDATE_sql)
        End With

        If mobjHinban.FncSQL_write_Exec_No(strUPDATE_sql) = True Then
            With mobjHinban
                ' The record buffer is cleared before mudtHINBAN(0) is filled, so fields not
                ' assigned below do not carry over from a previously processed item.
                .sub品番_Clear_All()

                ' The date and time stamps are numeric strings formatted as yyyyMMdd and HHmmss;
                ' for example, 2:05:09 PM gives 140509.
                .mobjcommDB.mintSYSDATE = Format(Now, "yyyyMMdd")
                .mobjcommDB.mintSYSDATE_Time = Format(Now, "HHmmss")

                .mudtHINBAN(0).mstrHINBAN_Nm = Item.strNAME
                .mudtHINBAN(0).mintKISETU = Item.intKISETU
                .mudtHINBAN(0).mintITEM = Item.intBUMON
                .mudtHINBAN(0).mintKIKAKCD1 = Item.intKIKAKCD1
                .mudtHINBAN(0).mintKIKAKCD2 = Item.intKIKAKCD2
                .mudtHINBAN(0).mintKIKAKCD3 = Item.intKIKAKCD3
                .mudtHINBAN(0).mintKIKAKCD4 = Item.intKIKAKCD4
                .mudtHINBAN(0).mintKIKAKCD5 = Item.intKIKAKCD5
                .mudtHINBAN(0).mintKIKAKCD6 = Item.intKIKAKCD6
                .mudtHINBAN(0).mintHINKUBN1 = Item.intHINKUBN1
                .mudtHINBAN(0).mintHINKUBN2 = Item.intHINKUBN2
                .mudtHINBAN(0).mintLABELNO = Item.intLABELNO
                .mudtHINBAN(0).mdecUKIN = Item.decUKIN
                .mudtHINBAN(0).mdecGENKA = Item.intGENKA
                .mudtHINBAN(0).mdecPRES = Item.intPRES
                .mudtHINBAN(0).mintITAK = Item.intITAK
                ' The color name passes through Fncバイトカット with a limit of 10 before it is stored.
                ' The same cut is applied in the update and product paths, so a change here must
                ' be mirrored there.
                strCol = Fncバイトカット(Item.strCOLONAME, 10)
                .mudtHINBAN(0).mdecTEIKA = Item.decTEIKA
                .mudtHINBAN(0).mstrCOLOR = strCol
                .mudtHINBAN(0).mintSIZEPAT = Item.intSIZEPAT
                ' The terminal number and program ID are copied from this class onto the helper so
                ' that the insert carries them.
                .mintTNMTNO = mintTNMTNO
                .mstrPGMID = mstrPGMID

                .sub品番_Insert_SQL(strINSERT_sql)
                ' The insert's result becomes the return value. The counter below is incremented
                ' whether or not the insert reported success.
                Fnc品番マスター_新規 = .FncSQL_write_Exec_No(strINSERT_sql)

                mintHinban_Add = mintHinban_Add + 1
            End With
        Else
            Fnc品番マスター_新規 = False
        End If

    End Function

    ''' <summary>
    ''' Update path: no delete is run. Each column assigned here is paired with a True entry in
    ''' mbln有効, and sub品番_UpDate_SQL builds the statement from the helper afterwards.
    ''' </summary>
    Private Function Fnc品番マスター_変更(ByVal Item As Data_M) As Boolean

        Dim strUPDATE_SQL As String
        Dim strCol As String

        Fnc品番マスター_変更 = True

        'SQL文編集
        strUPDATE_SQL = ""
        strCol = ""

        With mobjHinban
            'パラメータ配列クリア
            ReDim .mbln有効(.mbln有効.Length - 1)

            .sub品番_Clear_All()
            .mobjcommDB.mintSYSDATE = Format(Now, "yyyyMMdd")
            .mobjcommDB.mintSYSDATE_Time = Format(Now, "HHmmss")

            .mintKAISYA = mintKaisya
            .mintMAKER = Item.intMAKER
            .mstrHINBAN = Item.strHINBAN

            .mbln有効(HINBAN_NM) = True
            .mudtHINBAN(0).mstrHINBAN_Nm = Item.strNAME
            .mbln有効(HINBAN_KISETU) = True
            .mudtHINBAN(0).mintKISETU = Item.intKISETU
            .mbln有効(HINBAN_BUMON) = True
            .mudtHINBAN(0).mintITEM = Item.intBUMON
            .mbln有効(HINBAN_KIKAKU1) = True
            .mudtHINBAN(0).mintKIKAKCD1 = Item.intKIKAKCD1
            .mbln有効(HINBAN_KIKAKU2) = True
            .mudtHINBAN(0).mintKIKAKCD2 = Item.intKIKAKCD2
            .mbln有効(HINBAN_KIKAKU3) = True
            .mudtHINBAN(0).mintKIKAKCD3 = Item.intKIKAKCD3
            .mbln有効(HINBAN_KIKAKU4) = True
            .mudtHINBAN(0).mintKIKAKCD4 = Item.intKIKAKCD4
            .mbln有効(HINBAN_KIKAKU5) = True
            .mudtHINBAN(0).mintKIKAKCD5 = Item.intKIKAKCD5
            .mbln有効(HINBAN_KIKAKU6) = True
            .mudtHINBAN(0).mintKIKAKCD6 = Item.intKIKAKCD6
            .mbln有効(HINBAN_KUBUN1) = True
            .mudtHINBAN(0).mintHINKUBN1 = Item.intHINKUBN1
            .mbln有効(HINBAN_KUBUN2) = True
            .mudtHINBAN(0).mintHINKUBN2 = Item.intHINKUBN2
            .mbln有効(HINBAN_LABELNO) = True
            .mudtHINBAN(0).mintLABELNO = Item.intLABELNO
            .mbln有効(HINBAN_UKIN) = True
            .mudtHINBAN(0).mdecUKIN = Item.decUKIN
            .mbln有効(HINBAN_GENKA) = True
            .mudtHINBAN(0).mdecGENKA = Item.intGENKA
            .mbln有効(HINBAN_PRES) = True
            .mudtHINBAN(0).mdecPRES = Item.intPRES
            .mbln有効(HINBAN_ITAK) = True
            .mudtHINBAN(0).mintITAK = Item.intITAK

            strCol = Fncバイトカット(Item.strCOLONAME, 10)

            .mbln有効(HINBAN_TEIKA) = True
            .mudtHINBAN(0).mdecTEIKA = Item.decTEIKA
            .mbln有効(HINBAN_COLOR) = True
            .mudtHINBAN(0).mstrCOLOR = strCol
            .mbln有効(HINBAN_SIZEPAT) = True
            .mudtHINBAN(0).mintSIZEPAT = Item.intSIZEPAT

            .mintTNMTNO = mintTNMTNO
            .mstrPGMID = mstrPGMID

            .sub品番_UpDate_SQL(strUPDATE_SQL)
            Fnc品番マスター_変更 = .FncSQL_write_Exec_No(strUPDATE_SQL)
            ' mintHinban_Chg is incremented regardless of the result of FncSQL_write_Exec_No.
            mintHinban_Chg = mintHinban_Chg + 1
        End With

    End Function

    ''' <summary>
    ''' intJAN_Flag 1 updates and 2 inserts. Fnc送信商品ファイル処理(1) runs only after the master write
    ''' returns True, and its result becomes this method's return value. Any other flag value
    ''' returns True without writing.
    ''' </summary>
    Private Function Fnc商品マスター処理(ByVal Item As Data_M) As Boolean

        Fnc商品マスター処理 = True

        Select Case Item.intJAN_Flag
            Case 1 '変更
                '商品マスター更新処理
                If Fnc商品マスター_変更(Item) Then
                    Fnc商品マスター処理 = mobjSyohn.Fnc送信商品ファイル処理(1)
                End If

            Case 2 '新規

                If Fnc商品マスター_新規(Item) Then
                    Fnc商品マスター処理 = mobjSyohn.Fnc送信商品ファイル処理(1)
                End If

        End Select

    End Function

    ''' <summary>
    ''' Marks a product record as deleted by updating its DELDATE to today's yyyyMMdd, keyed by
    ''' company, store and JAN. No row is removed.
    ''' </summary>
    Private Function Fnc商品マスター_削除(ByVal Item As Data_M) As Boolean

        Dim strUPDATE_SQL As String
        Dim intTenpo As Integer

        Fnc商品マスター_削除 = True

        '削除商品無ければ削除。 --------------------------

        'SQL文編集
        strUPDATE_SQL = ""

        '店舗固定
        If mintSyohnTenpoLock = 1 Then
            ' When mintSyohnTenpoLock is 1, product rows are keyed to store 0 for every store. For
            ' example, key store 15 with the lock on writes to store 0, and with the lock off
            ' writes to store 15.
            intTenpo = 0
        Else
            intTenpo = mudtKey.intTENPO
        End If

        ' A JAN flag of 0 or below skips the update and the counter, and returns True.
        If Item.intJAN_Flag > 0 Then
            With mobjSyohn

                'パラメータ配列クリア
                ReDim .mbln有効(.mbln有効.Length - 1)

                ' The flag array was just reset by ReDim and no flag is set afterwards, so only
                ' the key fields and DELDATE are filled in the buffer.
                .sub商品_Clear_All()

                .mobjcommDB.mintSYSDATE = Format(Now, "yyyyMMdd")
                .mobjcommDB.mintSYSDATE_Time = Format(Now, "HHmmss")

                .mudtSYOHN(0).mintKAISYA = mintKaisya
                .mudtSYOHN(0).mintTENPO = intTenpo
                .mudtSYOHN(0).mlngCD = Item.lngJAN
                .mudtSYOHN(0).mintDELDATE = Format(Now, "yyyyMMdd")
                .subSYOHN_UpDate_SQL(strUPDATE_SQL)
                Fnc商品マスター_削除 = mobjSyohn.FncSQL_write_Exec_No(strUPDATE_SQL)
                ' mintSyohn_Del counts attempts, because it is incremented whatever the update
                ' returned.
                mintSyohn_Del = mintSyohn_Del + 1
            End With
        End If
    End Function

    ''' <summary>
    ''' Insert path for product rows: runs a delete keyed by company, store and JAN, then inserts a
    ''' full record. If the delete reports False, the method returns False without inserting.
    ''' </summary>
    Private Function Fnc商品マスター_新規(ByVal Item As Data_M) As Boolean

        Dim strUPDATE_SQL As String
        Dim strINSERT_SQL As String       '追加ＳＱＬ文
        Dim strCol As String
        Dim strSize As String
        Dim intTenpo As Integer

        Fnc商品マスター_新規 = True

        'SQL文編集
        strUPDATE_SQL = ""
        strINSERT_SQL = ""

        ' The color and size names are each cut to a limit of 10 with Fncバイトカット before use.
        strCol = Fncバイトカット(Item.strCOLONAME, 10)
        strSize = Fncバイトカット(Item.strSIZENAME, 10)

        '店舗固定
        If mintSyohnTenpoLock = 1 Then
            intTenpo = 0
        Else
            intTenpo = mudtKey.intTENPO
        End If

        '店舗固定
        With Me.mobjSyohn
            .mintKaisya = Me.mintKaisya
            .mintTenpo = intTenpo
            .mlngCd = Item.lngJan
            ' The store used here follows the same lock rule as the insert below, so the delete
            ' and the insert target the same key.
            .subSYOHN_Delete_SQL(strUPDATE_SQL)
        End With

        If mobjSyohn.FncSQL_write_Exec_No(strUPDATE_SQL) = True Then
            With mobjSyohn
                .sub商品_Clear_All()

                .mobjcommDB.mintSYSDATE = Format(Now, "yyyyMMdd")
                .mobjcommDB.mintSYSDATE_Time = Format(Now, "HHmmss")

                '店舗固定
                .mudtSYOHN(0).mintKAISYA = mintKaisya
                .mudtSYOHN(0).mintTENPO = intTenpo
                .mudtSYOHN(0).mintSIIRE = mudtKey.intSIIRE
                .mudtSYOHN(0).mlngCD = Item.lngJAN
                ' The secondary code SCD is set to the same JAN as CD.
                .mudtSYOHN(0).mlngSCD = Item.lngJAN
                .mudtSYOHN(0).mstrNM = Item.strNAME
                .mudtSYOHN(0).mintBUMON = Item.intBUMON
                .mudtSYOHN(0).mintMAKER = Item.intMAKER
                .mudtSYOHN(0).mstrHINBAN = Item.strHINBAN
                .mudtSYOHN(0).mstrCOLOR = strCol
                .mudtSYOHN(0).mstrSSIZE = strSize

                ' URITAX is fixed at 9 and KINKYU (below) at 2 for every inserted product,
                ' whatever the item holds.
                .mudtSYOHN(0).mintURITAX = 9
                .mudtSYOHN(0).mintSIRTAX = Item.intSIRTAX
                .mudtSYOHN(0).mintITAK = Item.intITAK

                ' gblnUseDataTanto chooses the item's own lngTANTO. Otherwise the class-level
                ' mlngTANTO is stored.
                If gblnUseDataTanto = True Then
                    .mudtSYOHN(0).mlngTANTO = Item.lngTANTO
                Else
                    .mudtSYOHN(0).mlngTANTO = mlngTANTO
                End If

                .mudtSYOHN(0).mdecTEIKA = Item.decTEIKA
                .mudtSYOHN(0).mdecUKINS = Item.decUKINS
                .mudtSYOHN(0).mdecUKIN = Item.decUKIN
                .mudtSYOHN(0).mdecDKINS = Item.decDKINS
                .mudtSYOHN(0).mdecDKIN = Item.decDKIN

                .mudtSYOHN(0).mintTNMTNO = mintTNMTNO
                .mudtSYOHN(0).mstrPGMID = mstrPGMID
                .mudtSYOHN(0).mintCOLONO = Item.intCOLONO
                .mudtSYOHN(0).mintSIZENO = Item.intSIZENO

                .mudtSYOHN(0).mintKISETU = Item.intKISETU
                .mudtSYOHN(0).mintGENKA = Item.intGENKA
                .mudtSYOHN(0).mintPRES = Item.intPRES

                .mudtSYOHN(0).mintKIKAKCD1 = Item.intKIKAKCD1
                .mudtSYOHN(0).mintKIKAKCD2 = Item.intKIKAKCD2
                .mudtSYOHN(0).mintKIKAKCD3 = Item.intKIKAKCD3
                .mudtSYOHN(0).mintKIKAKCD4 = Item.intKIKAKCD4
                .mudtSYOHN(0).mintKIKAKCD5 = Item.intKIKAKCD5
                .mudtSYOHN(0).mintKIKAKCD6 = Item.intKIKAKCD6
                .mudtSYOHN(0).mintHINKUBN1 = Item.intHINKUBN1
                .mudtSYOHN(0).mintHINKUBN2 = Item.intHINKUBN2

                .mudtSYOHN(0).mintKINKYU = 2
                .mudtSYOHN(0).mintMENKUBN = Item.intMENKUBN

                .subSYOHN_Insert_SQL(strINSERT_SQL)
                Fnc商品マスター_新規 = .FncSQL_write_Exec_No(strINSERT_SQL)

                ' Like the other counters, mintSyohn_Add is incremented even if the insert
                ' reported False.
                mintSyohn_Add = mintSyohn_Add + 1
            End With
        Else
            Fnc商品マスター_新規 = False
        End If

    End Function

    ''' <summary>
    ''' Update path for product rows: assigns values and sets the matching mbln有効 flags, then runs
    ''' the statement from subSYOHN_UpDate_SQL. Unlike the insert, no delete is performed first.
    ''' </summary>
    Private Function Fnc商品マスター_変更(ByVal Item As Data_M) As Boolean

        Dim strUPDATE_SQL As String
        Dim strCol As String
        Dim strSize As String
        Dim intTenpo As Integer

        Fnc商品マスター_変更 = True

        'SQL文編集
        strUPDATE_SQL = ""
        strCol = Fncバイトカット(Item.strCOLONAME, 10)
        strSize = Fncバイトカット(Item.strSIZENAME, 10)

        With mobjSyohn

            'パラメータ配列クリア
            ReDim .mbln有効(.mbln有効.Length - 1)

            .sub商品_Clear_All()

            .mobjcommDB.mintSYSDATE = Format(Now, "yyyyMMdd")
            .mobjcommDB.mintSYSDATE_Time = Format(Now, "HHmmss")

            '店舗固定
            If mintSyohnTenpoLock = 1 Then
                intTenpo = 0
            Else
                intTenpo = mudtKey.intTENPO
            End If

            ' KAISYA, TENPO and CD are assigned without any mbln有効 flag, while the data columns
            ' below each get one.
            .mudtSYOHN(0).mintKAISYA = mintKaisya
            .mudtSYOHN(0).mintTENPO = intTenpo
            .mbln有効(SYOHN_SIIRE) = True
            .mudtSYOHN(0).mintSIIRE = mudtKey.intSIIRE
            .mudtSYOHN(0).mlngCD = Item.lngJAN
            .mbln有効(SYOHN_SCD) = True

            '商品コード = 商品コードJAN (商品TBLも同じく)
            .mudtSYOHN(0).mlngSCD = Item.lngJAN
            .mbln有効(SYOHN_NM) = True
            .mudtSYOHN(0).mstrNM = Item.strNAME
            .mbln有効(SYOHN_BUMON) = True
            .mudtSYOHN(0).mintBUMON = Item.intBUMON
            .mbln有効(SYOHN_MAKER) = True
            .mudtSYOHN(0).mintMAKER = Item.intMAKER
            .mbln有効(SYOHN_HINBAN) = True
            .mudtSYOHN(0).mstrHINBAN = Item.strHINBAN
            .mbln有効(SYOHN_COLOR) = True
            .mudtSYOHN(0).mstrCOLOR = strCol
            .mbln有効(SYOHN_SSIZE) = True
            .mudtSYOHN(0).mstrSSIZE = strSize
            ' SYOHN_URITAX is explicitly False here, even though mintURITAX is still given 9.
            .mbln有効(SYOHN_URITAX) = False
            'URITAX = 9
            .mudtSYOHN(0).mintURITAX = 9
            .mbln有効(SYOHN_SIRTAX) = True
            .mudtSYOHN(0).mintSIRTAX = Item.intSIRTAX
            .mbln有効(SYOHN_ITAK) = True
            .mudtSYOHN(0).mintITAK = Item.intITAK
            ' When gblnUseDataTanto is False, neither the TANTO flag nor a TANTO value is set. The
            ' insert path instead stores mlngTANTO.
            If gblnUseDataTanto = True Then
                .mbln有効(SYOHN_TANTO) = True
                .mudtSYOHN(0).mlngTANTO = Item.lngTANTO
            End If
            .mbln有効(SYOHN_TEIKA) = True
            .mudtSYOHN(0).mdecTEIKA = Item.decTEIKA
            .mbln有効(SYOHN_UKINS) = True
            .mudtSYOHN(0).mdecUKINS = Item.decUKINS
            .mbln有効(SYOHN_UKIN) = True
            .mudtSYOHN(0).mdecUKIN = Item.decUKIN
            .mbln有効(SYOHN_DKINS) = True
            .mudtSYOHN(0).mdecDKINS = Item.decDKINS
            .mbln有効(SYOHN_DKIN) = True
            .mudtSYOHN(0).mdecDKIN = Item.decDKIN

            ' TNMTNO and PGMID are assigned without flags, just as the keys are.
            .mudtSYOHN(0).mintTNMTNO = mintTNMTNO
            .mudtSYOHN(0).mstrPGMID = mstrPGMID
            .mbln有効(SYOHN_COLONO) = True
            .mudtSYOHN(0).mintCOLONO = Item.intCOLONO
            .mbln有効(SYOHN_SIZENO) = True
            .mudtSYOHN(0).mintSIZENO = Item.intSIZENO

            .mbln有効(SYOHN_KISETU) = True
            .mudtSYOHN(0).mintKISETU = Item.intKISETU
            .mbln有効(SYOHN_GENKA) = True
            .mudtSYOHN(0).mintGENKA = Item.intGENKA
            .mbln有効(SYOHN_PRES) = True
            .mudtSYOHN(0).mintPRES = Item.intPRES

            .mbln有効(SYOHN_KIKAKCD1) = True
            .mudtSYOHN(0).mintKIKAKCD1 = Item.intKIKAKCD1
            .mbln有効(SYOHN_KIKAKCD2) = True
            .mudtSYOHN(0).mintKIKAKCD2 = Item.intKIKAKCD2
            .mbln有効(SYOHN_KIKAKCD3) = True
            .mudtSYOHN(0).mintKIKAKCD3 = Item.intKIKAKCD3
            .mbln有効(SYOHN_KIKAKCD4) = True
            .mudtSYOHN(0).mintKIKAKCD4 = Item.intKIKAKCD4
            .mbln有効(SYOHN_KIKAKCD5) = True
            .mudtSYOHN(0).mintKIKAKCD5 = Item.intKIKAKCD5
            .mbln有効(SYOHN_KIKAKCD6) = True
            .mudtSYOHN(0).mintKIKAKCD6 = Item.intKIKAKCD6
            .mbln有効(SYOHN_HINKUBN1) = True
            .mudtSYOHN(0).mintHINKUBN1 = Item.intHINKUBN1
            .mbln有効(SYOHN_HINKUBN2) = True
            .mudtSYOHN(0).mintHINKUBN2 = Item.intHINKUBN2

            .subSYOHN_UpDate_SQL(strUPDATE_SQL)
            Fnc商品マスター_変更 = mobjSyohn.FncSQL_write_Exec_No(strUPDATE_SQL)
            mintSyohn_Chg = mintSyohn_Chg + 1

        End With 'mobjSyohn

    End Function

    ''' <summary>
    ''' Returns True without touching stock in three cases: items with MKUBN 1, slips dated on or
    ''' before mintTENPO_TanaDate, and slips dated after mintSysDate. For example, with TanaDate D,
    ''' a slip dated D is skipped and one dated D+1 is processed if it is not later than
    ''' mintSysDate.
    ''' </summary>
    Private Function Fnc商品マスター在庫処理(ByVal Item As Data_M, ByVal intMode As Integer) As Boolean
        Fnc商品マスター在庫処理 = True

        If Item.intMKUBN = 1 Then
            Exit Function
        End If

        If mudtKey.intS_DATE <= mintTENPO_TanaDate Then
            Exit Function
        End If

        If mintSysDate < mudtKey.intS_DATE Then
            Exit Function
        End If

        ' Mode 1 adjusts the new code only and mode 3 the old code only. Mode 2 adjusts the old
        ' code only after the new-code adjustment succeeds and lngJan_Old is above 0. Any other
        ' mode returns True.
        Select Case intMode
            Case 1  '新在庫更新
                Fnc商品マスター在庫処理 = Fnc商品在庫_New(Item)

            Case 2  '新旧在庫更新
                If Fnc商品在庫_New(Item) = True Then
                    If Item.lngJan_Old > 0 Then
                        Fnc商品マスター在庫処理 = Fnc商品在庫_OLD(Item)
                    End If
                Else
                    Fnc商品マスター在庫処理 = False
                End If

            Case 3  '旧在庫更新
                Fnc商品マスター在庫処理 = Fnc商品在庫_OLD(Item)

        End Select

    End Function

    ''' <summary>
    ''' Adds signed stock differences for the item's current JAN. Both an intERR of 99999999 and a
    ''' JAN of 0 or below return True with no change.
    ''' </summary>
    Private Function Fnc商品在庫_New(ByVal Item As Data_M) As Boolean

        Dim intTenpo As Integer

        Fnc商品在庫_New = True

        If Item.intERR = 99999999 Then
            Exit Function
        End If

        If Item.lngJAN <= 0 Then
            Exit Function
        End If

        '店舗固定
        If mintSyohnTenpoLock = 1 Then
            intTenpo = 0
        Else
            intTenpo = mudtKey.intTENPO
        End If

        '商品在庫処理
        With mobjSyohn
            .mintKaisya = mintKaisya
            .mintTenpo = intTenpo
            .mlngCd = Item.lngJAN
            ' Quantity, cost total and retail total are multiplied by mintSign. For example,
            ' decKOSU 3 with mintSign -1 gives a difference of -3.
            .mdecZKOSU_Sa = Item.decKOSU * mintSign
            .mdecZDKEI_Sa = Item.decDKEI * mintSign
            .mdecZUKEI_sa = Item.decUKEI * mintSign

            Fnc商品在庫_New = .Fnc在庫差分追加()
        End With

        If Fnc商品在庫_New = True Then
            ' With both the store lock and mintSyohnTenpoLock_Zaiko at 1, the same differences are
            ' written a second time through Fnc店舗固定_Insert, this time under the real store
            ' mudtKey.intTENPO instead of store 0. That result replaces the return value.
            If mintSyohnTenpoLock = 1 Then  '固定
                If mintSyohnTenpoLock_Zaiko = 1 Then
                    '更新query
                    With mobjSyohn
                        ' The buffer is cleared first, and then the keys and the three differences
                        ' are set again for the second write.
                        .sub商品_Clear_All()
                        .mudtSYOHN(0).mintKAISYA = mintKaisya
                        .mudtSYOHN(0).mintTENPO = mudtKey.intTENPO
                        .mudtSYOHN(0).mlngCD = Item.lngJAN 'JAN
                        .mudtSYOHN(0).mintTNMTNO = mintTNMTNO
                        .mudtSYOHN(0).mstrPGMID = mstrPGMID

                        .mdecZKOSU_Sa = Item.decKOSU * mintSign
                        .mdecZDKEI_Sa = Item.decDKEI * mintSign
                        .mdecZUKEI_sa = Item.decUKEI * mintSign

                        Fnc商品在庫_New = .Fnc店舗固定_Insert(True)
                    End With
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Reverses the old JAN's recorded amounts using the opposite of mintSign. For example, with
    ''' mintSign 1 and decZKOSU_Old 4, the old code receives -4, while Fnc商品在庫_New adds the new
    ''' quantity to the new code.
    ''' </summary>
    Private Function Fnc商品在庫_OLD(ByVal Item As Data_M) As Boolean

        Dim intTenpo As Integer
        Dim intRevSign As Integer

        Fnc商品在庫_OLD = True

        ' An old JAN of 0 or below means there is nothing to reverse, so mode 3 then succeeds
        ' without writing.
        If Item.lngJan_Old <= 0 Then
            Exit Function
        End If

        intRevSign = mintSign * (-1)

        '店舗固定
        If mintSyohnTenpoLock = 1 Then
            intTenpo = 0
        Else
            intTenpo = mudtKey.intTENPO
        End If

        '商品在庫処理
        With mobjSyohn
            .mintKaisya = mintKaisya
            .mintTenpo = intTenpo
            .mlngCd = Item.lngJan_Old
            .mdecZKOSU_Sa = Item.decZKOSU_Old * intRevSign
            .mdecZDKEI_Sa = Item.decZDKEI_Old * intRevSign
            .mdecZUKEI_sa = Item.decZUKEI_Old * intRevSign

            Fnc商品在庫_OLD = .Fnc在庫差分追加()
        End With

        ' The second write under the real store follows the same two lock conditions as in
        ' Fnc商品在庫_New, with the reversed amounts.
        If Fnc商品在庫_OLD = True Then
            If mintSyohnTenpoLock = 1 Then  '固定
                If mintSyohnTenpoLock_Zaiko = 1 Then
                    '更新query
                    With mobjSyohn
                        .sub商品_Clear_All()
                        .mudtSYOHN(0).mintKAISYA = mintKaisya
                        .mudtSYOHN(0).mintTENPO = mudtKey.intTENPO
                        .mudtSYOHN(0).mlngCD = Item.lngJan_Old 'JAN
                        .mudtSYOHN(0).mintTNMTNO = mintTNMTNO
                        .mudtSYOHN(0).mstrPGMID = mstrPGMID
                        .mdecZKOSU_Sa = Item.decZKOSU_Old * intRevSign
                        .mdecZDKEI_Sa = Item.decZDKEI_Old * intRevSign
                        .mdecZUKEI_sa = Item.decZUKEI_Old * intRevSign

                        Fnc商品在庫_OLD = .Fnc店舗固定_Insert(True)
                    End With

                End If
            End If
        End If

    End Function

End Class
