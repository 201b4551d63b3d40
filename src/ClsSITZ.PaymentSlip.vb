' Reads and writes payment-slip rows of the Oracle table SITZT for the partial class ClsSITZ,
' through one shared command (mcmdMate), connection (mcnnMate), transaction (mtrnOracle) and
' reader (mdrdMate). Each builder method writes its statement into the shared field mstrSQL, and
' an executor then runs whatever mstrSQL holds, so a build must come directly before its execute.
' The slip key lives in mudtKey and the lines of a slip live in the array mudtKeyT, which
' fnc支払伝票_Data_Get fills and the insert and update methods consume. The insert, update and delete
' methods open the transaction themselves and commit only when every statement succeeded. Deletion
' is logical: rows get a DELDATE, and most reads skip rows whose DELDATE is not 0.
Imports System.Data.OracleClient
Imports clsCommDB
Partial Public Class ClsSITZ
    ' *** ADO.NET接続オブジェクト
    ' *** 共通クラス
    ' *** テーブル項目（キー項目）

    ' *** プログラム識別名

    '*** T
    '*** key項目
    '*** (key項目+T項目)

    '*** システム日時

    '*** SQL文字列

    ' *** RDAレコードセットオブジェクト

    ' *** プログラム名（ログ出力用）
    Private Const C_PGMID As String = _
        "clsSITZ"

    ''' <summary>
    ''' Builds, but does not run, an UPDATE of one SITZT row into mstrSQL, and fncSITZT_Create_Syori
    ''' runs it. The key columns are written back with the same values that identify the row in
    ''' WHERE, so in effect only GYO, TANTO, ZAN and the audit columns change. mintSysDate and
    ''' mintSystime are used as they stand, so they must be refreshed before the call.
    ''' </summary>
    Public Sub fncUPde_Zandaka()

        ' KUBN is forced to 0 before building, so both the SET and the WHERE clause target the row
        ' with KUBN 0, whatever the caller had put in the key; the change to mudtKey stays visible
        ' after the call.
        mudtKey.intKUBN = 0

        mstrSQL = " UPDATE SITZT SET "
        mstrSQL = mstrSQL & " KAISYA  = " & mintKaisya
        mstrSQL = mstrSQL & ",S_DATE = " & mudtKey.intS_DATE
        mstrSQL = mstrSQL & ",TENPO  = " & mudtKey.intTENPO
        mstrSQL = mstrSQL & ",KUBN   = " & mudtKey.intKUBN
        mstrSQL = mstrSQL & ",SIIRE  = " & mudtKey.intSIIRE
        mstrSQL = mstrSQL & ",SEQ    = " & mudtKey.intSEQ
        mstrSQL = mstrSQL & ",DDATE  = " & mudtKey.intDDATE
        mstrSQL = mstrSQL & ",DENP   = " & mudtKey.intDENP
        mstrSQL = mstrSQL & ",CYOUAI = " & mudtKey.intCYOUAI
        '----------------------------------------------------------------------
        mstrSQL = mstrSQL & ",GYO    =" & mudtT.intGYO
        mstrSQL = mstrSQL & ",TANTO  =" & mudtT.lngTANTO
        mstrSQL = mstrSQL & ",ZAN    =" & mudtT.lngZAN

        '----------------------------------------------------------------------
        mstrSQL = mstrSQL & "  ,HENDATE       = " & mintSysDate
        mstrSQL = mstrSQL & "  ,KOSDATE       = " & mintSysDate
        mstrSQL = mstrSQL & "  ,KOSTIME       = " & mintSystime
        ' Single quotes in the program id are doubled so the value stays one SQL string literal.
        mstrSQL = mstrSQL & "  ,PGMID         = '" & Replace(mstrPGMID, "'", "''") & "'"
        ' *** WHERE文 ***
        mstrSQL = mstrSQL & " WHERE "
        mstrSQL = mstrSQL & "       KAISYA = " & mintKaisya
        mstrSQL = mstrSQL & "   AND S_DATE = " & mudtKey.intS_DATE
        mstrSQL = mstrSQL & "   AND TENPO  = " & mudtKey.intTENPO
        mstrSQL = mstrSQL & "   AND KUBN   = " & mudtKey.intKUBN
        mstrSQL = mstrSQL & "   AND SIIRE  = " & mudtKey.intSIIRE
        mstrSQL = mstrSQL & "   AND SEQ    = " & mudtKey.intSEQ
        mstrSQL = mstrSQL & "   AND DDATE  = " & mudtKey.intDDATE
        mstrSQL = mstrSQL & "   AND DENP   = " & mudtKey.intDENP
        ' Rows already logically deleted are never matched.
        mstrSQL = mstrSQL & "   AND DELDATE = 0 "
    End Sub

    ''' <summary>
    ''' Builds an insert (intType 0) or an update (any other value) into mstrSQL and executes it in
    ''' the transaction currently held in mtrnOracle; this method neither begins nor commits that
    ''' transaction. Returns the executor's result, which is False when the statement failed.
    ''' </summary>
    Public Function fncSITZT_Create_Syori(ByVal intType As Integer) As Boolean


        fncSITZT_Create_Syori = False


        '*** 処理分岐 ***
        Select Case intType
            Case 0   '*** 登録処理
                fncINS_Zandaka()
            Case Else     '*** 更新処理 ***
                fncUPde_Zandaka()

        End Select


        '*** SQL実行 ***
        fncSITZT_Create_Syori = FncSQL_Write_Exec()


    End Function


    '********************************************************************************
    '*  【機能】 DATA READ
    '*  【戻値】 True  :  OK
    '*           False :  NG
    '********************************************************************************
    Private Function fncSQL_Read_Exec() As Boolean
        ' Opens a reader on the shared command for the SQL in mstrSQL and leaves it in mdrdMate;
        ' each caller in this file reads it and then closes it.
        Try

            With mcmdMate
                .CommandText = mstrSQL
                .Connection = mcnnMate
            End With

            mdrdMate = mcmdMate.ExecuteReader

            Return True

        Catch obj As Exception
            ' On failure the SQL text is logged and False is returned; mdrdMate then keeps
            ' whatever it held before.
            mobjcommDB.psbログ出力ERR(C_PGMID, mstrSQL, Nothing)
            Return False

        End Try


    End Function

    '********************************************************************************
    '*  【機能】 DATA READ
    '*  【戻値】 True  :  OK
    '*           False :  NG
    '********************************************************************************
    Private Function fncSQL_Read_Exec_N() As Boolean
        ' Same as fncSQL_Read_Exec, but the reader goes to ndrdMate, so the reader in mdrdMate is
        ' not replaced.
        Try

            With mcmdMate
                .CommandText = mstrSQL
                .Connection = mcnnMate
            End With

            ndrdMate = mcmdMate.ExecuteReader

            Return True

        Catch obj As Exception
            mobjcommDB.psbログ出力ERR(C_PGMID, mstrSQL, Nothing)
            Return False
        End Try
    End Function

    '********************************************************************************
    '*  【機能】 DATA IN OR UP OR DEL
    '*  【戻値】 True  :  OK
    '*           False :  NG
    '********************************************************************************
    Public Function FncSQL_Write_Exec() As Boolean
        Try
            ' The shared transaction is attached on every write, so all statements of one slip
            ' commit or roll back together.
            mcmdMate.Transaction = mtrnOracle
            With mcmdMate
                .CommandType = CommandType.Text
                .Connection = mcnnMate
                .CommandText = mstrSQL
            End With
            mcmdMate.ExecuteNonQuery()

            Return True

        Catch obj As Exception

            ' A failed statement rolls back the whole transaction here, so callers only stop their
            ' loop and must not commit; everything written earlier in the same transaction is
            ' undone as well.
            mtrnOracle.Rollback()
            mobjcommDB.psbログ出力ERR(C_PGMID, mstrSQL, Nothing)
            Return False

        End Try
    End Function

    '********************************************************************************
    '*  【機能】 Return SQLでリターンされるDataTable
    '*  【戻値】 件数
    '*           -1 :  NG
    '********************************************************************************
    Public Function FncSQL_DataTable_EXEC(ByVal strSQL As String, _
                                          ByRef dtbSITZ As DataTable) As Integer

        ' Runs the SQL given as the argument rather than mstrSQL and loads all rows into the
        ' caller's DataTable. It returns the row count, or -1 after logging on failure. The table
        ' is cleared first so that on failure it holds no stale rows.
        Dim dtrSITZ As OracleDataReader

        dtbSITZ.Clear()

        Try
            With mcmdMate
                .CommandText = strSQL
                .Connection = mcnnMate
            End With

            dtrSITZ = mcmdMate.ExecuteReader
            dtbSITZ.Clear()
            ' OverwriteChanges makes the loaded values replace both the current and the original
            ' values of any matching rows.
            dtbSITZ.Load(dtrSITZ, LoadOption.OverwriteChanges)

            FncSQL_DataTable_EXEC = dtbSITZ.Rows.Count

        Catch obj As Exception
            mobjcommDB.psbログ出力ERR(C_PGMID, strSQL, Nothing)
            FncSQL_DataTable_EXEC = -1

        End Try
    End Function

    ''' <summary>
    ''' Inserts every row of mudtKeyT not marked deleted as one new slip under a newly fetched SEQ,
    ''' all in one transaction. Line numbers GYO are given consecutively from 1 over the kept rows
    ''' only: with delete flags 0, 1, 0 for rows 1 to 3, rows 1 and 3 become GYO 1 and 2. Returns
    ''' False and commits nothing as soon as one insert fails.
    ''' </summary>
    Public Function fnc支払伝票_Insert() As Boolean

        Dim blnCommit As Boolean
        Dim intI As Integer
        Dim intSEQ As Integer

        blnCommit = True
        mintIns_Co = 0
        mintSign = 1

        With mobjcommDB

            .pfcGetSysdate()
            mintSysDate = .mintSYSDATE
            mintSystime = .mintSYSDATE_Time

            'SIRTZのSEQを取得
            .pfcGetSirtzSEQ_999()
            ' This SEQ is written into every row's key below, so all lines of the new slip share
            ' it.
            intSEQ = .mintSirtzSEQ_999

        End With

        mtrnOracle = mcnnMate.BeginTransaction
        mintLast_GYO = 0
        For intI = 1 To mintKeyT_udt_Max
            ' Only rows whose intchkDelete is 0 are inserted and counted.
            If mudtKeyT(intI).intchkDelete = 0 Then
                mintLast_GYO = mintLast_GYO + 1
                mudtKey = mudtKeyT(intI).udtKey
                mudtKey.intSEQ = intSEQ
                mudtT = mudtKeyT(intI).udtT
                Call subMakeSQL_Insert_T_支払伝票(mintLast_GYO)

                If FncSQL_Write_Exec() Then
                    mintIns_Co = mintIns_Co + 1
                Else
                    ' FncSQL_Write_Exec has already rolled back, so the loop just stops and the
                    ' commit is skipped.
                    blnCommit = False
                    Exit For
                End If
            End If
        Next

        ' With no kept rows nothing is inserted, and the empty transaction is still committed and
        ' logged with 0 rows.
        If blnCommit Then
            mtrnOracle.Commit()
            ' The logged slip number comes from mudtKey, which holds the key of the last inserted
            ' row.
            mobjcommDB.psbログ出力("clsSITZ ,支払伝票登録  ,支払伝票番号 : " & mudtKey.intDENP & " ," & mintIns_Co & "件追加登録しました。")
        End If

        Return blnCommit
    End Function
    ''' <summary>
    ''' 支払伝票を更新する
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function fnc支払伝票_Update() As Boolean
        Dim blnCommit As Boolean
        Dim intI As Integer
        Dim intUPDFlg As Integer

        blnCommit = True
        With mobjcommDB
            .pfcGetSysdate()
            mintSysDate = .mintSYSDATE
            mintSystime = .mintSYSDATE_Time
        End With

        mintIns_Co = 0
        mintUpd_Co = 0
        mintDel_Co = 0
        mintSign = 1
        ' The highest line number is read with the key in mudtKey as it stands before the loop, so
        ' the caller must have set mudtKey to the slip being edited. If this read fails, no
        ' transaction is begun and False is returned.
        If fnc支払伝票Last_Gyo_Get() Then
            mtrnOracle = mcnnMate.BeginTransaction

            For intI = 1 To mintKeyT_udt_Max
                mudtKey = mudtKeyT(intI).udtKey
                mudtT = mudtKeyT(intI).udtT
                intUPDFlg = 0

                If intI <= mintKeyT_Raed_Max Then

                    If mudtKeyT(intI).intchkDelete = 0 Then
                        Call subMakeSQL_UpDate_T_支払伝票(True)
                        ' Counters rise when the statement is built, before it runs; they are
                        ' logged only after a successful commit.
                        mintUpd_Co = mintUpd_Co + 1
                        ' intUPDFlg records which statement was built (1 insert, 2 update, 3
                        ' delete); 0 means there is nothing to run for this row.
                        intUPDFlg = 2
                    Else
                        Call subMakeSQL_Delete_T(True)
                        mintDel_Co = mintDel_Co + 1
                        intUPDFlg = 3
                    End If

                Else
                    If mudtKeyT(intI).intchkDelete = 0 Then
                        mintLast_GYO = mintLast_GYO + 1
                        ' Example: if the highest stored GYO is 3 and two new kept rows follow,
                        ' they get GYO 4 and 5.
                        Call subMakeSQL_Insert_T_支払伝票(mintLast_GYO)
                        mintIns_Co = mintIns_Co + 1
                        intUPDFlg = 1
                    End If
                End If

                If intUPDFlg <> 0 Then
                    If FncSQL_Write_Exec() Then
                    Else
                        ' The failed write has already rolled back the transaction, so nothing is
                        ' committed.
                        blnCommit = False
                        Exit For
                    End If
                End If
            Next
        Else
            blnCommit = False
        End If

        If blnCommit Then
            mtrnOracle.Commit()
            ' The logged SEQ and slip number come from the key of the last row processed.
            mobjcommDB.psbログ出力("clsSITZ 支払伝票登録  ,支払伝票連番 : " & mudtKey.intSEQ & " ,支払伝票番号 : " & mudtKey.intDENP & " ," & mintIns_Co & _
            "件追加登録しました。 ," & mintUpd_Co & "件変更登録しました。 ," & mintDel_Co & "件削除登録しました。")

        End If

        Return blnCommit

    End Function

    ''' <summary>
    ''' Logically deletes the whole slip in mudtKey. Every live row of the slip with KUBN from 21 to
    ''' 39 gets the system date in DELDATE and KUBN 99, so reads filtered on that KUBN range or on
    ''' DELDATE 0 no longer find it. If no row matches, the update still succeeds and is committed
    ''' and logged.
    ''' </summary>
    Public Function fnc支払伝票_Delete() As Boolean

        Dim blnCommit As Boolean
        blnCommit = True
        With mobjcommDB
            .pfcGetSysdate()
            mintSysDate = .mintSYSDATE
            mintSystime = .mintSYSDATE_Time
        End With

        mtrnOracle = mcnnMate.BeginTransaction()

        mstrSQL = " UPDATE SITZT SET "
        mstrSQL = mstrSQL & "  DELDATE    = " & mintSysDate
        mstrSQL = mstrSQL & " ,KOSDATE    = " & mintSysDate
        mstrSQL = mstrSQL & " ,KOSTIME    = " & mintSystime
        mstrSQL = mstrSQL & " ,KUBN       = 99"
        mstrSQL = mstrSQL & " WHERE "
        mstrSQL = mstrSQL & "       KAISYA = " & mintKaisya
        mstrSQL = mstrSQL & "   AND S_DATE = " & mudtKey.intS_DATE
        mstrSQL = mstrSQL & "   AND TENPO  = " & mudtKey.intTENPO
        mstrSQL = mstrSQL & "   AND KUBN BETWEEN 21 AND 39 "
        mstrSQL = mstrSQL & "   AND SEQ    = " & mudtKey.intSEQ
        mstrSQL = mstrSQL & "   AND DDATE  = " & mudtKey.intDDATE
        mstrSQL = mstrSQL & "   AND DENP   = " & mudtKey.intDENP
        mstrSQL = mstrSQL & "   AND DELDATE = 0 "

        If FncSQL_Write_Exec() Then
        Else
            blnCommit = False
        End If

        If blnCommit Then
            mtrnOracle.Commit()
            mobjcommDB.psbログ出力("clsSITZ ,支払伝票登録  ,支払伝票番号 : " & mudtKey.intDENP & " ,削除登録しました。")
        End If
        Return blnCommit
    End Function

    ''' <summary>
    ''' Reads the highest GYO of the slip in mudtKey into mintLast_GYO, so that fnc支払伝票_Update can
    ''' number new lines after it. The query filters neither KUBN nor DELDATE, so lines already
    ''' logically deleted still count toward the maximum and their numbers are not reused. Returns
    ''' False only when the query itself fails.
    ''' </summary>
    Public Function fnc支払伝票Last_Gyo_Get() As Boolean
        Dim blnReturn As Boolean
        blnReturn = True

        mstrSQL = " SELECT "
        mstrSQL = mstrSQL & "    MAX(NVL(GYO ,0 )) AS GYO"
        mstrSQL = mstrSQL & "   FROM SITZT "
        mstrSQL = mstrSQL & " WHERE "
        mstrSQL = mstrSQL & "       KAISYA = " & mintKaisya
        mstrSQL = mstrSQL & "   AND S_DATE = " & mudtKey.intS_DATE
        mstrSQL = mstrSQL & "   AND TENPO  = " & mudtKey.intTENPO
        mstrSQL = mstrSQL & "   AND SEQ    = " & mudtKey.intSEQ
        mstrSQL = mstrSQL & "   AND DDATE  = " & mudtKey.intDDATE
        mstrSQL = mstrSQL & "   AND DENP   = " & mudtKey.intDENP

        If fncSQL_Read_Exec() Then

            With mdrdMate
                If .Read Then
                    ' MAX over no matching rows still returns one row holding NULL, which this
                    ' branch turns into 0, so new numbering for a slip with no lines starts at 1.
                    If IsDBNull(.Item("GYO")) Then
                        mintLast_GYO = 0
                    Else
                        mintLast_GYO = .Item("GYO")
                    End If
                Else
                    mintLast_GYO = 0

                End If
            End With

            blnReturn = True
        Else
            blnReturn = False
        End If

        ' The reader is closed on both paths so the shared reader is not left open for the next
        ' query.
        If Not mdrdMate Is Nothing Then mdrdMate.Close()

        Return blnReturn
    End Function
    ''' <summary>
    ''' Loads the live lines (KUBN 21 to 39, DELDATE 0) of the slip in mudtKey into mudtKeyT,
    ''' ordered by GYO. Their count goes to mintKeyT_Raed_Max, which fnc支払伝票_Update uses to tell
    ''' stored rows from rows added later. NVL turns null columns into 0 or a single space, so the
    ''' assignments below never receive DBNull.
    ''' </summary>
    Public Function fnc支払伝票_Data_Get() As Boolean

        Dim blnReturn As Boolean
        blnReturn = True

        mstrSQL = ""
        mstrSQL = " SELECT "
        mstrSQL = mstrSQL & "  NVL(KUBN             , 0  ) AS  KUBN  "
        mstrSQL = mstrSQL & " ,NVL(SIIRE            , 0  ) AS  SIIRE "
        mstrSQL = mstrSQL & " ,NVL(SEQ              , 0  ) AS  SEQ   "
        mstrSQL = mstrSQL & " ,NVL(GYO              , 0  ) AS  GYO   "
        mstrSQL = mstrSQL & " ,NVL(TANTO            , 0  ) AS  TANTO "
        mstrSQL = mstrSQL & " ,NVL(SKEI             , 0  ) AS  SKEI          "
        mstrSQL = mstrSQL & " ,NVL(TESURYO          , 0  ) AS  TESURYO       "
        mstrSQL = mstrSQL & " ,NVL(MEMO             , ' ') AS  MEMO  "
        mstrSQL = mstrSQL & " ,NVL(TKKEI             , 0  ) AS  TKKEI  "
        mstrSQL = mstrSQL & " ,NVL(TKKEIS            , 0  ) AS  TKKEIS "
        mstrSQL = mstrSQL & " ,NVL(TKKEIN            , 0  ) AS  TKKEIN "
        mstrSQL = mstrSQL & " ,NVL(TAXKKIN           , 0  ) AS  TAXKKIN"
        mstrSQL = mstrSQL & " ,NVL(CYOUAI            , 0  ) AS  CYOUAI "
        mstrSQL = mstrSQL & "   FROM SITZT "
        mstrSQL = mstrSQL & "  WHERE "
        mstrSQL = mstrSQL & "       KAISYA = " & mintKaisya
        mstrSQL = mstrSQL & "   AND S_DATE = " & mudtKey.intS_DATE
        mstrSQL = mstrSQL & "   AND TENPO  = " & mudtKey.intTENPO
        mstrSQL = mstrSQL & "   AND KUBN BETWEEN 21 AND 39 "
        mstrSQL = mstrSQL & "   AND SEQ    = " & mudtKey.intSEQ
        mstrSQL = mstrSQL & "   AND DDATE  = " & mudtKey.intDDATE
        mstrSQL = mstrSQL & "   AND DENP   = " & mudtKey.intDENP
        mstrSQL = mstrSQL & "   AND DELDATE = 0 "
        mstrSQL = mstrSQL & " ORDER BY GYO "

        mintMax = 0
        ' The array is reset to no elements, and each row grows it by one with ReDim Preserve, so
        ' data sits at indexes 1 to mintMax and index 0 is unused. Example: three rows give an
        ' array of four elements, with the rows in 1 to 3.
        ReDim mudtKeyT(-1)

        If fncSQL_Read_Exec() Then

            Do Until (mdrdMate.Read = False)

                mintMax = mintMax + 1

                ReDim Preserve mudtKeyT(mintMax)

                'キー情報
                mudtKeyT(mintMax).udtKey = mudtKey
                With mudtKeyT(mintMax).udtKey
                    .intKUBN = mdrdMate.Item("KUBN")
                    .intSIIRE = mdrdMate.Item("SIIRE")
                    .intCYOUAI = mdrdMate.Item("CYOUAI")

                End With


                With mudtKeyT(mintMax).udtT
                    .intGYO = mdrdMate.Item("GYO")
                    .lngTANTO = mdrdMate.Item("TANTO")
                    .decSKEI = mdrdMate.Item("SKEI")
                    .decTESURYO = mdrdMate.Item("TESURYO")
                    .strMEMO = mdrdMate.Item("MEMO")
                    .decTKKEI = mdrdMate.Item("TKKEI")
                    .decTKKEIS = mdrdMate.Item("TKKEIS")
                    .decTKKEIN = mdrdMate.Item("TKKEIN")
                    .decTAXKKIN = mdrdMate.Item("TAXKKIN")

                End With

            Loop

            blnReturn = True

        Else
            blnReturn = False
        End If

        If Not mdrdMate Is Nothing Then mdrdMate.Close()

        ' When the query fails, mintMax is 0, so no rows are treated as stored.
        mintKeyT_Raed_Max = mintMax

        Return blnReturn

    End Function

    ''' <summary>
    ''' Counts the live lines (KUBN 21 to 39, DELDATE 0) of a slip matched by company, date, store,
    ''' DDATE and slip number, without looking at SEQ. Returns the count, 0 when none match, or -1
    ''' when the query fails.
    ''' </summary>
    Public Function fnc支払伝票_Check() As Integer


        mstrSQL = ""
        mstrSQL = " SELECT "
        mstrSQL = mstrSQL & "    COUNT(*) "
        mstrSQL = mstrSQL & "  FROM SITZT "
        mstrSQL = mstrSQL & " WHERE "
        mstrSQL = mstrSQL & "       KAISYA = " & mintKaisya
        mstrSQL = mstrSQL & "   AND S_DATE = " & mudtKey.intS_DATE
        mstrSQL = mstrSQL & "   AND TENPO  = " & mudtKey.intTENPO
        mstrSQL = mstrSQL & "   AND KUBN BETWEEN 21 AND 39 "
        mstrSQL = mstrSQL & "   AND DDATE  = " & mudtKey.intDDATE
        mstrSQL = mstrSQL & "   AND DENP   = " & mudtKey.intDENP
        mstrSQL = mstrSQL & "   AND DELDATE = 0 "


        If fncSQL_Read_Exec() Then

            With mdrdMate
                If .Read Then
                    fnc支払伝票_Check = .Item(0)
                Else
                    fnc支払伝票_Check = 0
                End If
            End With

        Else
            fnc支払伝票_Check = -1

        End If

        If Not mdrdMate Is Nothing Then mdrdMate.Close()

    End Function

    ''' <summary>
    ''' Counts how many distinct SEQ values the matching live slip rows use, by grouping on SEQ and
    ''' counting the groups. Date, store, DDATE and slip number are filtered only when greater than
    ''' 0, so a 0 in the key acts as a wildcard. Example: rows with SEQ 5, 5 and 7 give 2. Returns
    ''' -1 when the query fails.
    ''' </summary>
    Public Function fnc支払伝票_Check_SEQ() As Integer


        mstrSQL = ""
        mstrSQL = " SELECT "
        mstrSQL = mstrSQL & "    COUNT(*) AS COUNT "
        mstrSQL = mstrSQL & "  FROM ( SELECT SEQ "
        mstrSQL = mstrSQL & "           FROM SITZT "
        mstrSQL = mstrSQL & " WHERE "
        mstrSQL = mstrSQL & "       KAISYA = " & mintKaisya

        If 0 < mudtKey.intS_DATE Then
            mstrSQL = mstrSQL & "   AND S_DATE = " & mudtKey.intS_DATE
        End If

        If 0 < mudtKey.intTENPO Then
            mstrSQL = mstrSQL & "   AND TENPO  = " & mudtKey.intTENPO
        End If

        mstrSQL = mstrSQL & "   AND KUBN BETWEEN 21 AND 39 "

        If 0 < mudtKey.intDDATE Then
            mstrSQL = mstrSQL & "   AND DDATE  = " & mudtKey.intDDATE
        End If

        If 0 < mudtKey.intDENP Then
            mstrSQL = mstrSQL & "   AND DENP   = " & mudtKey.intDENP
        End If

        mstrSQL = mstrSQL & "   AND DELDATE = 0 "
        mstrSQL = mstrSQL & "          GROUP BY SEQ ) "

        If fncSQL_Read_Exec() Then

            With mdrdMate
                If .Read Then
                    fnc支払伝票_Check_SEQ = .Item(0)
                Else
                    fnc支払伝票_Check_SEQ = 0
                End If
            End With

        Else
            fnc支払伝票_Check_SEQ = -1

        End If

        If Not mdrdMate Is Nothing Then mdrdMate.Close()

    End Function

    ''' <summary>
    ''' Copies the SEQ of the first matching live row into mudtKey.intSEQ, treating zero key fields
    ''' as wildcards in the same way as fnc支払伝票_Check_SEQ. No ORDER BY is given, so when several SEQ
    ''' values match, the database decides which row comes first. Returns False when nothing matches
    ''' or the query fails, and intSEQ is then left unchanged.
    ''' </summary>
    Public Function fnc支払伝票_SEQ_Get() As Boolean

        fnc支払伝票_SEQ_Get = True

        mstrSQL = ""

        mstrSQL = mstrSQL & " SELECT NVL(SEQ , 0) AS SEQ  FROM SITZT "
        mstrSQL = mstrSQL & " WHERE "
        mstrSQL = mstrSQL & "       KAISYA = " & mintKaisya

        If 0 < mudtKey.intS_DATE Then
            mstrSQL = mstrSQL & "   AND S_DATE = " & mudtKey.intS_DATE
        End If

        If 0 < mudtKey.intTENPO Then
            mstrSQL = mstrSQL & "   AND TENPO  = " & mudtKey.intTENPO
        End If

        mstrSQL = mstrSQL & "   AND KUBN BETWEEN 21 AND 39 "

        If 0 < mudtKey.intDDATE Then
            mstrSQL = mstrSQL & "   AND DDATE  = " & mudtKey.intDDATE
        End If

        If 0 < mudtKey.intDENP Then
            mstrSQL = mstrSQL & "   AND DENP   = " & mudtKey.intDENP
        End If

        mstrSQL = mstrSQL & "   AND DELDATE = 0 "

        If fncSQL_Read_Exec() Then

            If mdrdMate.Read Then
                mudtKey.intSEQ = mdrdMate.Item("SEQ")
                fnc支払伝票_SEQ_Get = True
            Else
                fnc支払伝票_SEQ_Get = False
            End If
        Else
            fnc支払伝票_SEQ_Get = False

        End If

        If Not mdrdMate Is Nothing Then mdrdMate.Close()

    End Function

End Class
