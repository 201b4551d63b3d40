' Builds Oracle SQL by string concatenation into the shared mstrSQL and runs it through the shared
' command, connection, reader and transaction fields (mcmdMate, mcnnMate, mdrdMate, mtrnOracle).
' Read methods either load a DataTable or step through mdrdMate and close it afterwards, while
' write methods hand the prepared statement to FncSQL_Write_Exec. FncKAKUDOUP_Insert_Syori drives
' slip registration: it gives the helper objects the same transaction, inserts each detail line
' and records its GYO in mintudtGyo, then writes the header. FncMakeSQL_Insert_Bara reads those
' recorded GYO values, so it must run after that loop on the same instance. Several lookups add a
' filter only for mudtKey fields above zero, so a zero key field widens the match instead of
' matching zero.
Imports System.Data.OracleClient
Imports clsCommDB.mclsCommDB
Imports clsSYOHN.mclsSYOHN
Imports clsHINBAN.mclsHINBAN
Imports clsTAGTR.mclsTAGTR
Imports clsBUNPAI.mclsBUNPAI

Partial Public Class ClsSITZ

#Region "メンバー定数"

#End Region

#Region "メンバー変数"

#Region "クラス変数"

#End Region

#Region "メンバー変数"

#End Region

#Region "レコードセットバッファ"

#End Region

#Region "クラス変数"

#End Region

#End Region

#Region "マスタアクセス"

#Region "SQL"

    ''' <summary>
    ''' Returns one row per SIIRE/TENPO pair among undeleted KUBN 0 rows in the given ranges,
    ''' keeping only pairs whose latest S_DATE (null read as 0) is strictly below intDate; e.g. a
    ''' latest S_DATE of 150 is kept for intDate 200 but dropped for intDate 150.
    ''' </summary>
    Public Function Fnc対象仕入先_Get(ByRef dtbTable As DataTable, _
                              intTenpo_S As Integer, intTenpo_E As Integer, _
                              intSiire_S As Integer, intSiire_E As Integer, _
                              intDate As Integer) As Boolean
        Dim blnRet As Boolean = True

        mstrSQL = ""
        mstrSQL &= " SELECT "
        mstrSQL &= "  NVL(SIIRE  , 0 )  AS SIIRE "
        mstrSQL &= " ,NVL(TENPO  , 0 )  AS TENPO "
        mstrSQL &= " ,MAX(NVL(S_DATE , 0 )) AS SDATE "
        mstrSQL &= " FROM SITZT "
        mstrSQL &= " WHERE KAISYA  = " & mintKaisya
        mstrSQL &= "   AND DELDATE = 0 "
        mstrSQL &= " 　AND TENPO BETWEEN " & intTenpo_S & " AND " & intTenpo_E
        mstrSQL &= " 　AND SIIRE BETWEEN " & intSiire_S & " AND " & intSiire_E
        mstrSQL &= "   AND KUBN = 0 "
        mstrSQL &= " GROUP BY SIIRE , TENPO "
        mstrSQL &= " HAVING MAX(NVL(S_DATE , 0 )) < " & intDate

        ' Cleared before querying, so a failure in ExecuteReader leaves the caller an empty table
        ' rather than the previous result.
        dtbTable.Clear()
        Try
            With mcmdMate
                .CommandText = mstrSQL
                .Connection = mcnnMate
            End With
            mdrdMate = mcmdMate.ExecuteReader()
            ' OverwriteChanges makes loaded values replace any existing row values that share the
            ' same primary key.
            dtbTable.Load(mdrdMate, LoadOption.OverwriteChanges)

        Catch objExcept As Exception
            ' Only the SQL text is logged; the exception itself is discarded and the caller just
            ' sees False.
            mobjcommDB.psbログ出力(mstrSQL)
            blnRet = False
        End Try
        ' Runs on both the success and failure paths because mdrdMate is a shared field that later
        ' reads reuse.
        If Not mdrdMate Is Nothing Then mdrdMate.Close()
        Return blnRet
    End Function

    ''' <summary>
    ''' Physically deletes SITZM rows with DELDATE 1109 and ITAK 2 whose TENPO and SIIRE match a
    ''' KAURKAN row for the given store and TNMTNO, when S_DATE is after SDATE and on or before
    ''' EDATE; with SDATE 100 and EDATE 130, S_DATE 100 is kept and 101 to 130 are deleted.
    ''' </summary>
    Public Function FncSITZM_ITAK_Clear(intTENPO As Integer, intTNMNO As Integer) As Boolean
        Dim blnRet As Boolean = True

        mstrSQL = ""
        mstrSQL &= "DELETE  FROM  SITZM A "
        mstrSQL &= " WHERE EXISTS "
        mstrSQL &= "(  SELECT * FROM KAURKAN Y "
        mstrSQL &= " WHERE Y.KAISYA = " & mintKaisya
        mstrSQL &= "   AND Y.TENPO  = " & intTENPO
        mstrSQL &= "   AND Y.TNMTNO = " & intTNMNO
        mstrSQL &= "   AND A.KAISYA = " & mintKaisya
        mstrSQL &= "   AND A.DELDATE = 1109 "
        mstrSQL &= "   AND A.ITAK = 2 "
        mstrSQL &= "   AND Y.TTENPO  = A.TENPO "
        mstrSQL &= "   AND Y.CD      = A.SIIRE "
        mstrSQL &= "   AND Y.SDATE   < A.S_DATE "
        mstrSQL &= "   AND Y.EDATE  >= A.S_DATE  )"

        blnRet = FncSQL_Write_Exec()

        Return blnRet
    End Function

    ''' <summary>
    ''' Uses the same correlated condition as FncSITZM_ITAK_Clear against the SITZT table, so
    ''' calling both removes the matching rows from both tables.
    ''' </summary>
    Public Function FncSITZT_ITAK_Clear(intTENPO As Integer, intTNMNO As Integer) As Boolean
        Dim blnRet As Boolean = True

        mstrSQL = ""
        mstrSQL &= "DELETE  FROM  SITZT A "
        mstrSQL &= " WHERE EXISTS "
        mstrSQL &= "(  SELECT * FROM KAURKAN Y "
        mstrSQL &= " WHERE Y.KAISYA = " & mintKaisya
        mstrSQL &= "   AND Y.TENPO  = " & intTENPO
        mstrSQL &= "   AND Y.TNMTNO = " & intTNMNO
        mstrSQL &= "   AND A.KAISYA = " & mintKaisya
        mstrSQL &= "   AND A.DELDATE = 1109 "
        mstrSQL &= "   AND A.ITAK = 2 "
        mstrSQL &= "   AND Y.TTENPO  = A.TENPO "
        mstrSQL &= "   AND Y.CD      = A.SIIRE "
        mstrSQL &= "   AND Y.SDATE   < A.S_DATE "
        mstrSQL &= "   AND Y.EDATE  >= A.S_DATE  )"

        blnRet = FncSQL_Write_Exec()

        Return blnRet
    End Function

    Public Function FncKAKUDOUP_Insert_Syori() As Boolean
        Dim blnRet As Boolean = True

        ' The helper objects receive this transaction before any write, so their writes commit or
        ' roll back together with this class's inserts.
        mobjSyohn.mtrnOracle = Me.mtrnOracle
        mobjHinban.mtrnOracle = Me.mtrnOracle
        mobjTagtr.mtrnOracle = Me.mtrnOracle
        mobjBunpai.mtrnOracle = Me.mtrnOracle

        Call subSign_Check()

        ' Detail entries run from index 1 to mintM_udt_Max; the first failed insert or history
        ' write stops the loop and the header is then not written.
        For intIndex As Integer = 1 To Me.mintM_udt_Max
            If FncSITZM_Insert_Sub(intIndex) = True Then
                If Fnc仕入明細履歴_Write_Syori(1, 1, intIndex) = False Then
                    blnRet = False
                    Exit For
                End If
                ' Recorded only after the detail insert and its history write both succeed;
                ' FncMakeSQL_Insert_Bara indexes this array by each bara row's intLine to copy the
                ' parent line's GYO.
                mintudtGyo(intIndex) = mudtM(intIndex).intGYO
            Else
                blnRet = False
                Exit For
            End If
        Next

        If blnRet = True Then
            ' The header is built and executed only when every detail line succeeded, and its
            ' history is written only after the header insert succeeds.
            Call subMakeSQL_Insert_T(999)
            If FncSQL_Write_Exec() = True Then
                If Fnc仕入合計履歴_Write_Syori(1) = False Then
                    blnRet = False
                End If
            Else
                blnRet = False
            End If
        End If

        ' The log line is written only on full success and reports mintIns_Co as the number of
        ' rows added.
        If blnRet = True Then
            Me.mobjcommDB.psbログ出力("clsSITZ ," & _
                                       "仕入登録で仕入伝票を " & _
                                       " ,仕入伝票連番 : " & mudtKey.intSEQ & _
                                       " ,仕入伝票番号 : " & mudtKey.intDENP & _
                                       " ,仕入日付 : " & Format(mudtKey.intS_DATE, "0000/00/00") & _
                                       " ,仕入店舗 : " & mudtKey.intTENPO & _
                                       " ,担当者 : " & Format(mlngTANTO, "#############0") & " ," & _
                                         mintIns_Co & " 件追加登録しました。")
        End If

        Return blnRet
    End Function

    ''' <summary>
    ''' Acts only when the item links to an order slip (intHDenp not zero) and updates that
    ''' undeleted HACYU line. SIDATE and SIDENP are set only when nonzero, so a zero keeps the
    ''' stored value. NDATE is set only when mintNDATE_Set is 1, and JAN only when mintMate is 2 and
    ''' the JAN is positive.
    ''' </summary>
    Private Function Fnc発注伝票処理(Item As Data_M) As Boolean
        Dim blnRet As Boolean = True

        If Item.intHDenp <> 0 Then
            mstrSQL = ""
            mstrSQL &= "UPDATE HACYU SET "
            mstrSQL &= "  SIKOSU    = " & Item.intHSIKosu
            If Item.intHSIDate <> 0 Then
                mstrSQL &= " ,SIDATE    = " & Item.intHSIDate
            End If
            If Item.intHSIDenp <> 0 Then
                mstrSQL &= " ,SIDENP    = " & Item.intHSIDenp
            End If
            If mintNDATE_Set = 1 Then
                mstrSQL &= " ,NDATE     = " & Item.intNDATE
            End If
            If mintMate = 2 And Item.lngJAN > 0 Then
                mstrSQL &= " ,JAN = " & Item.lngJAN
            End If
            mstrSQL &= " ,SIENDDATE = " & Item.intHSIENDDate
            ' Stamps come from the local clock as integers; at 14:05:09 KOSTIME becomes 140509.
            mstrSQL &= " ,HENDATE   = " & CInt(Format(Now, "yyyyMMdd"))
            mstrSQL &= " ,KOSDATE   = " & CInt(Format(Now, "yyyyMMdd"))
            mstrSQL &= " ,KOSTIME   = " & CInt(Format(Now, "HHmmss"))
            mstrSQL &= " WHERE "
            mstrSQL &= "       KAISYA = " & mintKaisya
            mstrSQL &= "   AND S_DATE = " & Item.intHSDate
            mstrSQL &= "   AND TENPO  = " & Item.intHTenpo
            mstrSQL &= "   AND SIIRE  = " & Item.intHSiire
            mstrSQL &= "   AND DENP   = " & Item.intHDenp
            mstrSQL &= "   AND GYO    = " & Item.intHGyo
            mstrSQL &= "   AND DELDATE = 0 "

            blnRet = FncSQL_Write_Exec()

            ' Incremented whenever an update is attempted, even if it failed or matched no row.
            mintHacyu_Chg = mintHacyu_Chg + 1
        End If

        Return blnRet
    End Function

    ''' <summary>
    ''' Moves SENDFLAG from intWhere to intSet on undeleted KUBN 32 headers inside the global date,
    ''' store and supplier ranges. Returns the number of rows changed, 0 when none match and -1 on
    ''' error.
    ''' </summary>
    Public Function FncSendFlag_Set_SITZT(ByVal intWhere As Integer, ByVal intSet As Integer, ByVal blnAuto As Boolean) As Integer
        Dim intRet As Integer = 0

        mstrSQL = " UPDATE SITZT SET "
        mstrSQL &= "  SENDFLAG      = " & intSet
        mstrSQL &= " WHERE "
        mstrSQL &= "       KAISYA   = " & mintKaisya
        mstrSQL &= "   AND KUBN     = 32 "
        mstrSQL &= "   AND DELDATE  =  0 "
        mstrSQL &= "   AND SENDFLAG =  " & intWhere
        mstrSQL &= "   AND S_DATE BETWEEN " & gintSDate_S & " AND " & gintSDate_E
        mstrSQL &= "   AND TENPO  BETWEEN " & gintTenpo_S & " AND " & gintTenpo_E
        mstrSQL &= "   AND SIIRE  BETWEEN " & gintSIIRE_S & " AND " & gintSIIRE_E

        Try
            ' Joins the current transaction, so this update commits or rolls back with the
            ' caller's other work.
            mcmdMate.Transaction = mtrnOracle
            With mcmdMate
                .CommandType = CommandType.Text
                .Connection = mcnnMate
                .CommandText = mstrSQL
            End With
            intRet = mcmdMate.ExecuteNonQuery()

        Catch objErr As Exception
            ' Rolls back the whole shared transaction, so earlier uncommitted writes made through
            ' it are also lost.
            mtrnOracle.Rollback()
            ' blnAuto selects the plain log for unattended runs and the error log with the program
            ' ID otherwise.
            If blnAuto = True Then
                mobjcommDB.psbログ出力(mstrSQL)
            Else
                mobjcommDB.psbログ出力ERR(C_PGMID, mstrSQL, Nothing)
            End If
            intRet = -1
        End Try

        Return intRet
    End Function

    ''' <summary>
    ''' Totals SKEI per TENPO and SIIRE over the rows that FncSendFlag_Set_SITZT's range filter
    ''' covers and that currently have SENDFLAG 1, ordered by store then supplier.
    ''' </summary>
    Public Function FncSITZT_SENDFLAG_GET(ByRef dtbTable As DataTable) As Boolean
        Dim blnRet As Boolean = True
        Dim intRsCnt As Integer

        mstrSQL = ""
        mstrSQL &= " SELECT "
        mstrSQL &= "   NVL(TENPO     , 0  ) AS TENPO "
        mstrSQL &= "  ,NVL(SIIRE     , 0  ) AS SIIRE "
        mstrSQL &= "  ,SUM(NVL(SKEI  , 0  )) AS SKEI  "
        mstrSQL &= " FROM SITZT "
        mstrSQL &= " WHERE KAISYA    = " & mintKaisya
        mstrSQL &= "   AND SENDFLAG  = 1 "
        mstrSQL &= "   AND DELDATE   = 0 "
        mstrSQL &= "   AND KUBN = 32 "
        mstrSQL &= "   AND S_DATE BETWEEN " & gintSDate_S & " AND " & gintSDate_E
        mstrSQL &= "   AND TENPO  BETWEEN " & gintTenpo_S & " AND " & gintTenpo_E
        mstrSQL &= "   AND SIIRE  BETWEEN " & gintSIIRE_S & " AND " & gintSIIRE_E
        mstrSQL &= " GROUP BY TENPO, SIIRE "
        mstrSQL &= " ORDER BY 1, 2 "

        intRsCnt = FncSQL_DataTable_EXEC(mstrSQL, dtbTable)

        ' Only a -1 result counts as failure; an empty result still returns True.
        If intRsCnt = -1 Then
            blnRet = False
        End If

        Return blnRet
    End Function

    ''' <summary>
    ''' Inserts each bara row as an SITZM line, stopping at the first failure.
    ''' </summary>
    Private Function FncMakeSQL_Insert_Bara() As Boolean
        Dim blnRet As Boolean = True

        For intIndex As Integer = 1 To Me.mintMB_udt_Max
            ' When intJAN_Flag is 2, the item is first prepared through FncBARA_Syohn_NEW with
            ' source store 0 before the line is written.
            If Me.mudtMB(intIndex).intJAN_Flag = 2 Then
                If Me.FncBARA_Syohn_NEW(0, Me.mudtMB(intIndex).lngJAN) = False Then
                    blnRet = False
                    Exit For
                End If
            End If
            ' intLine must point to a detail index already processed by FncKAKUDOUP_Insert_Syori,
            ' otherwise the GYO read here is 0 or out of range.
            Me.mudtMB(intIndex).intGYO = Me.mintudtGyo(Me.mudtMB(intIndex).intLine)
            ' MKUBN 2 marks bara lines, which is the same value SubBara_Data_Get filters on when
            ' reading them back.
            Me.mudtMB(intIndex).intMKUBN = 2
            Call Me.subMakeSQL_Insert_M(Me.mudtMB(intIndex))

            If FncSQL_Write_Exec() = True Then
                ' Stock is adjusted with mode 1 only when mintZaikoUp is 1; the delete path uses
                ' mode 3 for the reversal.
                If mintZaikoUp = 1 Then
                    If Me.Fnc商品マスター在庫処理(Me.mudtMB(intIndex), 1) = False Then
                        blnRet = False
                        Exit For
                    End If
                End If
            Else
                blnRet = False
                Exit For
            End If
        Next

        Return blnRet
    End Function

    ''' <summary>
    ''' Issues no SQL of its own and only reverses stock for the rows SubBara_Data_Get loaded into
    ''' mudtMBD; it returns True without doing anything when mintZaikoUp is not 1 or no rows were
    ''' loaded.
    ''' </summary>
    Private Function FncMakeSQL_Delete_Bara() As Boolean
        Dim blnRet As Boolean = True

        If mintZaikoUp = 1 Then
            For intIndex As Integer = 1 To mintMBD_udt_Max
                If Me.Fnc商品マスター在庫処理(Me.mudtMBD(intIndex), 3) = False Then
                    blnRet = False
                    Exit For
                End If
            Next
        End If
        Return blnRet
    End Function

    Private Sub SubBara_Data_Get()

        Me.mintMBD_udt_Max = 0
        ' ReDim to -1 leaves a zero-length array; the first ReDim Preserve to 1 creates two
        ' elements, so element 0 stays unused and entries start at 1.
        ReDim Me.mudtMBD(-1)

        mstrSQL = ""
        mstrSQL = " SELECT "
        mstrSQL &= "   NVL(JAN     ,0 ) AS JAN    "
        mstrSQL &= "  ,NVL(KOSU    ,0 ) AS KOSU   "
        mstrSQL &= "  ,NVL(DKEI    ,0 ) AS DKEI   "
        mstrSQL &= "  ,NVL(UKEI    ,0 ) AS UKEI   "
        mstrSQL &= " FROM SITZM "
        mstrSQL &= " WHERE "
        mstrSQL &= "       KAISYA = " & mintKaisya
        mstrSQL &= "   AND  MKUBN   = 2 "
        mstrSQL &= "   AND  DELDATE = 0 "
        ' Each key field adds a filter only when above zero; with every key field at zero, all
        ' undeleted MKUBN 2 lines of the company are read.
        If Me.mudtKey.intS_DATE > 0 Then
            mstrSQL &= "   AND S_DATE = " & Me.mudtKey.intS_DATE
        End If
        If Me.mudtKey.intTENPO > 0 Then
            mstrSQL &= "   AND TENPO  = " & Me.mudtKey.intTENPO
        End If
        If Me.mudtKey.intKUBN > 0 Then
            mstrSQL &= "   AND KUBN   = " & Me.mudtKey.intKUBN
        End If
        If Me.mudtKey.intSIIRE > 0 Then
            mstrSQL &= "   AND SIIRE  = " & Me.mudtKey.intSIIRE
        End If
        If Me.mudtKey.intSEQ > 0 Then
            mstrSQL &= "   AND SEQ    = " & Me.mudtKey.intSEQ
        End If
        If Me.mudtKey.intDDATE > 0 Then
            mstrSQL &= "   AND DDATE  = " & Me.mudtKey.intDDATE
        End If
        If Me.mudtKey.intDENP > 0 Then
            mstrSQL &= "   AND DENP   = " & Me.mudtKey.intDENP
        End If
        mstrSQL &= " ORDER BY SEQ , GYO "

        ' On a read failure the array simply stays empty, and the caller is not told.
        If Me.fncSQL_Read_Exec = True Then

            ' The rows are stored with the slip's sign; the _Old values are kept without it.
            Call subSign_Check()
            Do Until Me.mdrdMate.Read() = False

                Me.mintMBD_udt_Max = Me.mintMBD_udt_Max + 1
                ReDim Preserve Me.mudtMBD(Me.mintMBD_udt_Max)

                With Me.mudtMBD(Me.mintMBD_udt_Max)

                    ' Only the _Old fields are filled, and the amounts are multiplied by mintSign;
                    ' the other fields keep their defaults.
                    .lngJan_Old = CLng(mdrdMate("JAN"))        'JAN
                    .decZKOSU_Old = CDec(mdrdMate("KOSU")) * mintSign     '個数 
                    .decZDKEI_Old = CDec(mdrdMate("DKEI")) * mintSign     '定計(発注)
                    .decZUKEI_Old = CDec(mdrdMate("UKEI")) * mintSign     '売計(入荷・仕入)

                End With

            Loop
        End If
        If Not mdrdMate Is Nothing Then mdrdMate.Close()

    End Sub

    ''' <summary>
    ''' When mintSyohnTenpoLock is 1, this does nothing and returns True. Otherwise it sets
    ''' mobjSyohn's keys to the company, slip store, source store and JAN, runs its delete SQL and
    ''' then its copy SQL, and finally calls the send-file step. Each step runs only after the
    ''' previous one succeeds.
    ''' </summary>
    Private Function FncBARA_Syohn_NEW(intTenpo_S As Integer, lngJAN As Long) As Boolean
        Dim blnRet As Boolean = True
        If Me.mintSyohnTenpoLock = 1 Then
        Else
            Dim prmstrSQL As String
            With mobjSyohn
                .mintKaisya = Me.mintKaisya
                .mintTenpo = Me.mudtKey.intTENPO
                .mintTenpo_S = intTenpo_S
                .mlngCd = lngJAN

                .mintKinkyu = 0

                ' SQL作成
                prmstrSQL = ""
                .subSYOHN_Delete_SQL(prmstrSQL)

                If .FncSQL_write_Exec_No(prmstrSQL) Then

                    prmstrSQL = ""
                    .sub店間コピー_SQL_1(prmstrSQL)
                    If .FncSQL_write_Exec_No(prmstrSQL) Then
                        ' The buffers are cleared first so that entry 0 carries only the three key
                        ' fields set below when the send-file step runs.
                        Call .sub商品_Clear_All()

                        .mudtSYOHN(0).mintKAISYA = .mintKaisya
                        .mudtSYOHN(0).mintTENPO = .mintTenpo
                        .mudtSYOHN(0).mlngCD = .mlngCd

                        If .Fnc送信商品ファイル処理(1) = False Then
                            blnRet = False
                        End If
                    Else
                        blnRet = False
                    End If

                Else
                    blnRet = False
                End If
            End With

        End If
        Return blnRet
    End Function

    ''' <summary>
    ''' Counts SITZM lines (with GYO equal to mintGyo and BGYO 0) or SITZT headers that match the
    ''' nonzero key fields and have DELDATE 0 or 99999999. Returns -1 when the query fails, which
    ''' keeps a failure distinct from a count of 0.
    ''' </summary>
    Public Function FncSITZ_Check(blnGYO_Chk As Boolean) As Integer
        Dim intRet As Integer
        mstrSQL = ""
        mstrSQL = " SELECT "
        mstrSQL &= "    COUNT(*) "
        If blnGYO_Chk = True Then
            mstrSQL &= "  FROM SITZM "
        Else
            mstrSQL &= "  FROM SITZT "
        End If
        mstrSQL &= " WHERE "
        mstrSQL &= "       KAISYA = " & mintKaisya
        If Me.mudtKey.intS_DATE > 0 Then
            mstrSQL &= "   AND S_DATE = " & Me.mudtKey.intS_DATE
        End If
        If Me.mudtKey.intTENPO > 0 Then
            mstrSQL &= "   AND TENPO  = " & Me.mudtKey.intTENPO
        End If
        If Me.mudtKey.intKUBN > 0 Then
            mstrSQL &= "   AND KUBN   = " & Me.mudtKey.intKUBN
        End If
        If Me.mudtKey.intSIIRE > 0 Then
            mstrSQL &= "   AND SIIRE  = " & Me.mudtKey.intSIIRE
        End If
        If Me.mudtKey.intSEQ > 0 Then
            mstrSQL &= "   AND SEQ    = " & Me.mudtKey.intSEQ
        End If
        If Me.mudtKey.intDDATE > 0 Then
            mstrSQL &= "   AND DDATE  = " & Me.mudtKey.intDDATE
        End If
        If Me.mudtKey.intDENP > 0 Then
            mstrSQL &= "   AND DENP   = " & Me.mudtKey.intDENP
        End If
        If blnGYO_Chk = True Then
            mstrSQL &= "   AND GYO  = " & Me.mintGyo
            mstrSQL &= "   AND BGYO = 0 "
        End If
        mstrSQL &= "   AND DELDATE IN ( 0 , 99999999 ) "

        If Me.fncSQL_Read_Exec Then
            With Me.mdrdMate
                If .Read Then
                    intRet = CInt(.Item(0))
                Else
                    intRet = 0
                End If
            End With
        Else
            intRet = -1
        End If
        If Not mdrdMate Is Nothing Then mdrdMate.Close()
        Return intRet
    End Function

    ''' <summary>
    ''' Counts distinct SEQ values among the matching SITZT headers and ignores intSEQ; rows with
    ''' SEQ 5, 5 and 7 give 2, which shows whether the other key fields identify a single slip.
    ''' </summary>
    Public Function FncSITZ_Check_SEQ() As Integer
        Dim intRet As Integer
        mstrSQL = ""
        mstrSQL = " SELECT "
        mstrSQL &= "    COUNT(*) AS COUNT "
        mstrSQL &= "  FROM ( SELECT SEQ "
        mstrSQL &= "           FROM SITZT "
        mstrSQL &= " WHERE "
        mstrSQL &= "       KAISYA = " & mintKaisya
        If Me.mudtKey.intS_DATE > 0 Then
            mstrSQL &= "   AND S_DATE = " & Me.mudtKey.intS_DATE
        End If
        If Me.mudtKey.intTENPO > 0 Then
            mstrSQL &= "   AND TENPO  = " & Me.mudtKey.intTENPO
        End If
        If Me.mudtKey.intKUBN > 0 Then
            mstrSQL &= "   AND KUBN   = " & Me.mudtKey.intKUBN
        End If
        If Me.mudtKey.intSIIRE > 0 Then
            mstrSQL &= "   AND SIIRE  = " & Me.mudtKey.intSIIRE
        End If
        If Me.mudtKey.intDDATE > 0 Then
            mstrSQL &= "   AND DDATE  = " & Me.mudtKey.intDDATE
        End If
        If Me.mudtKey.intDENP > 0 Then
            mstrSQL &= "   AND DENP   = " & Me.mudtKey.intDENP
        End If
        mstrSQL &= "   AND DELDATE IN ( 0 , 99999999 ) "
        mstrSQL &= "          GROUP BY SEQ ) "

        If Me.fncSQL_Read_Exec Then
            With Me.mdrdMate
                If .Read Then
                    intRet = CInt(.Item("COUNT"))
                Else
                    intRet = 0
                End If
            End With
        Else
            intRet = -1
        End If
        If Not mdrdMate Is Nothing Then mdrdMate.Close()
        Return intRet
    End Function

    ''' <summary>
    ''' Copies SEQ from the first matching header into mudtKey.intSEQ. With no ORDER BY, the row
    ''' taken is whichever Oracle returns first when several match. Returns False and leaves intSEQ
    ''' unchanged when nothing matches or the query fails.
    ''' </summary>
    Public Function FncSITZ_SEQ_Get() As Boolean
        Dim blnRet As Boolean = True

        mstrSQL = ""
        mstrSQL &= " SELECT NVL(SEQ , 0) AS SEQ  FROM SITZT "
        mstrSQL &= " WHERE "
        mstrSQL &= "       KAISYA = " & mintKaisya
        If Me.mudtKey.intS_DATE > 0 Then
            mstrSQL &= "   AND S_DATE = " & Me.mudtKey.intS_DATE
        End If
        If Me.mudtKey.intTENPO > 0 Then
            mstrSQL &= "   AND TENPO  = " & Me.mudtKey.intTENPO
        End If
        If Me.mudtKey.intKUBN > 0 Then
            mstrSQL &= "   AND KUBN   = " & Me.mudtKey.intKUBN
        End If
        If Me.mudtKey.intSIIRE > 0 Then
            mstrSQL &= "   AND SIIRE  = " & Me.mudtKey.intSIIRE
        End If
        If Me.mudtKey.intDDATE > 0 Then
            mstrSQL &= "   AND DDATE  = " & Me.mudtKey.intDDATE
        End If
        If Me.mudtKey.intDENP > 0 Then
            mstrSQL &= "   AND DENP   = " & Me.mudtKey.intDENP
        End If
        mstrSQL &= "   AND DELDATE IN ( 0 , 99999999 ) "

        If Me.fncSQL_Read_Exec Then
            With Me.mdrdMate
                If .Read Then
                    Me.mudtKey.intSEQ = CInt(.Item("SEQ"))
                    blnRet = True
                Else
                    blnRet = False
                End If
            End With
        Else
            blnRet = False
        End If
        If Not mdrdMate Is Nothing Then mdrdMate.Close()

        Return blnRet
    End Function
#End Region

#End Region

End Class
