' Writes one slip's rows to the database: FncSITZ_Insert_Syori and FncSITZ_Delete_Syori each run
' all their writes for the header key in mudtKey and the detail lines in mudtM inside one Oracle
' transaction. Each step builds its statement in the shared field mstrSQL and runs it through
' FncSQL_Write_Exec, so a helper must finish building before the next one overwrites mstrSQL. The
' required order is Sub初期設定, then BeginTransaction, which is handed to the helper objects, then
' FncSITZM_BGyo_Delete, then the per-line loop. After the loop come the distribution, bara and
' total steps, and the commit comes last. Every step is guarded by the running Boolean result, so
' the first failure skips all later writes and the commit.
Option Strict Off
Option Explicit On

Imports System.Data.OracleClient
Imports clsCommDB

Partial Public Class ClsSITZ


    '''*************************************************************************************
    '''*
    '''* Visual Basic .NET 連番票登録クラス definitions 
    '''*
    '''* （使用上注意事項）
    '''*
    '''* プロジェクトプロパティ - コンパイル - Option Strict を "Off"
    '''*
    '''* （注意事項） 
    '''*
    '''*************************************************************************************

    '---> データベースコネクション

    '---> 共通DBクラス

    '---> 商品マスタークラス

    '---> 品番マスタークラス

    '---> ＴＡＧトランザクションクラス

    '---> 分配トランザクションクラス

    '---> 最終仕入ファイルクラス

    '---> DataReader

    '---> 会社コード

    '---> ＰＧＭＩＤ

    '---> 明細最大件数

    '---> 担当者コード

    '---> 更新用ターミナル番号


    '---> 連番票ヘッダー部


    '---> 連番票キー条件

    '---> システム日付

    '---> システム時間

    '---> 伝票登録時に 詳細行途中挿入の機能を 追加する 20030312
    '                          0 =  新規行は,最下行に追加する,一般的
    '                          1 =  新規行は,入力行に追加する,
    '                               一般的ではない


    ' 2004/10/19 ＩＴＡＫからのデータを変更できるようにする ->
    '---> ＩＴＡＫ用UTOS
    ' <- 2004/10/19 ＩＴＡＫからのデータを変更できるようにする

    '---> SQL文

    '---> オラクルトランザクション用

    '2007.06.26 追加
    '請求日?SSDATE

    '************************************* データセット項目定義 ******************************

    '---> DB更新のための 待避データ


    '2013/03/12

    '2015.10.02 仕入日対応
    Private Function FncMakeSQL_Insert_N(ByVal Item As Data_M) As Boolean

        ' Defaults to True, so a line that needs no SITZN row lets the caller carry on as if the
        ' write had succeeded.
        FncMakeSQL_Insert_N = True

        ' A SITZN row is written only when mbln単価対応値引 is on and this line's intNFLAG is 1; every
        ' other combination writes nothing.
        If mbln単価対応値引 = True Then
            If Item.intNFLAG = 1 Then

                ' mstrSQL is a shared field, so it is cleared before this statement is built.
                mstrSQL = ""
                mstrSQL = mstrSQL & " INSERT   INTO  SITZN  ( "
                mstrSQL = mstrSQL & "  KAISYA    "
                mstrSQL = mstrSQL & " ,S_DATE    "
                mstrSQL = mstrSQL & " ,TENPO     "
                mstrSQL = mstrSQL & " ,KUBN      "
                mstrSQL = mstrSQL & " ,SIIRE     "
                mstrSQL = mstrSQL & " ,SEQ       "
                mstrSQL = mstrSQL & " ,DDATE     "
                mstrSQL = mstrSQL & " ,DENP      "
                mstrSQL = mstrSQL & " ,MKUBN     "
                mstrSQL = mstrSQL & " ,GYO     "
                mstrSQL = mstrSQL & " ,SETDATE "
                mstrSQL = mstrSQL & " ,HENDATE "
                mstrSQL = mstrSQL & " ,DELDATE "
                mstrSQL = mstrSQL & " ,KOSDATE "
                mstrSQL = mstrSQL & " ,KOSTIME "
                mstrSQL = mstrSQL & " ,TNMTNO  "
                mstrSQL = mstrSQL & " ,PGMID   "

                mstrSQL = mstrSQL & "  ,NKOSU   "
                mstrSQL = mstrSQL & "  ,NODKIN  "
                mstrSQL = mstrSQL & "  ,NODKINS "
                mstrSQL = mstrSQL & "  ,NNDKIN  "
                mstrSQL = mstrSQL & "  ,NNDKINS "
                mstrSQL = mstrSQL & "  ,NRITU   "
                mstrSQL = mstrSQL & "  ,NOUKIN  "

                mstrSQL = mstrSQL & "  ,NOUKINS "
                mstrSQL = mstrSQL & "  ,NNUKIN  "
                mstrSQL = mstrSQL & "  ,NNUKINS "
                mstrSQL = mstrSQL & "  ,NRITUU  "

                ' The values follow the column list above in the same order; the key columns come
                ' from mudtKey, and the line columns come from Item.
                mstrSQL = mstrSQL & "     )  VALUES (  "
                mstrSQL = mstrSQL & "   " & mintKaisya
                mstrSQL = mstrSQL & " , " & mudtKey.intS_DATE
                mstrSQL = mstrSQL & " , " & mudtKey.intTENPO
                mstrSQL = mstrSQL & " , " & mudtKey.intKUBN
                mstrSQL = mstrSQL & " , " & mudtKey.intSIIRE
                mstrSQL = mstrSQL & " , " & mudtKey.intSEQ
                mstrSQL = mstrSQL & " , " & mudtKey.intDDATE
                mstrSQL = mstrSQL & " , " & mudtKey.intDENP
                mstrSQL = mstrSQL & " ," & Item.intMKUBN
                mstrSQL = mstrSQL & " ," & Item.intGYO
                mstrSQL = mstrSQL & " , " & mintSysDate
                ' HENDATE starts at 0 for a new row, while SETDATE and KOSDATE both take
                ' mintSysDate.
                mstrSQL = mstrSQL & " , 0 "
                ' DELDATE is filled from Item.intERR. Update and delete only match DELDATE IN (0,
                ' 99999999), so a row inserted with any other intERR value is not touched by them
                ' later.
                mstrSQL = mstrSQL & " ,  " & Item.intERR
                mstrSQL = mstrSQL & " , " & mintSysDate
                mstrSQL = mstrSQL & " , " & mintSystime
                mstrSQL = mstrSQL & " , " & mintTNMTNO
                ' PGMID is the only quoted value; doubling any single quote keeps it from ending
                ' the literal early.
                mstrSQL = mstrSQL & " , '" & Replace(mstrPGMID, "'", "''") & "'"

                mstrSQL = mstrSQL & " ,  " & Item.decNKOSU
                mstrSQL = mstrSQL & " ,  " & Item.decNODKIN
                mstrSQL = mstrSQL & " ,  " & Item.decNODKINS
                mstrSQL = mstrSQL & " ,  " & Item.decNNDKIN
                mstrSQL = mstrSQL & " ,  " & Item.decNNDKINS
                mstrSQL = mstrSQL & " ,  " & Item.decNRITU
                mstrSQL = mstrSQL & " ,  " & Item.decNOUKIN

                mstrSQL = mstrSQL & " ,  " & Item.decNOUKINS
                mstrSQL = mstrSQL & " ,  " & Item.decNNUKIN
                mstrSQL = mstrSQL & " ,  " & Item.decNNUKINS
                mstrSQL = mstrSQL & " ,  " & Item.decNRITUU

                mstrSQL = mstrSQL & "     ) "

                ' The result is the execution result, and False makes FncSITZM_Insert_Sub fail the
                ' line.
                FncMakeSQL_Insert_N = FncSQL_Write_Exec()

            End If
        End If

    End Function


    ''' <summary>
    ''' Rewrites the SITZN row of line intLine of mudtM, under the same mbln単価対応値引 and intNFLAG gate
    ''' as the insert.
    ''' </summary>
    Private Function FncMakeSQL_UpDate_N(ByVal intLine As Integer) As Boolean

        FncMakeSQL_UpDate_N = True

        If mbln単価対応値引 = True Then
            If mudtM(intLine).intNFLAG = 1 Then

                With mudtM(intLine)

                    mstrSQL = ""
                    mstrSQL = mstrSQL & " UPDATE SITZN SET "
                    mstrSQL = mstrSQL & "   MKUBN      = " & .intMKUBN
                    ' DDATE and DENP are in the SET list but not in the WHERE clause, so a changed
                    ' date or slip number in mudtKey is carried onto the existing row.
                    mstrSQL = mstrSQL & "  ,DDATE  = " & mudtKey.intDDATE
                    mstrSQL = mstrSQL & "  ,DENP   = " & mudtKey.intDENP
                    mstrSQL = mstrSQL & " ,HENDATE    = " & mintSysDate
                    mstrSQL = mstrSQL & " ,KOSDATE    = " & mintSysDate
                    mstrSQL = mstrSQL & " ,KOSTIME    = " & mintSystime
                    mstrSQL = mstrSQL & " ,PGMID      = '" & Replace(mstrPGMID, "'", "''") & "'"
                    ' DELDATE is overwritten with the line's intERR, as on insert.
                    mstrSQL = mstrSQL & " ,DELDATE = " & .intERR

                    mstrSQL = mstrSQL & "  ,NKOSU     = " & .decNKOSU
                    mstrSQL = mstrSQL & "  ,NODKIN    = " & .decNODKIN
                    mstrSQL = mstrSQL & "  ,NODKINS   = " & .decNODKINS
                    mstrSQL = mstrSQL & "  ,NNDKIN    = " & .decNNDKIN
                    mstrSQL = mstrSQL & "  ,NNDKINS   = " & .decNNDKINS
                    mstrSQL = mstrSQL & "  ,NRITU     = " & .decNRITU
                    mstrSQL = mstrSQL & "  ,NOUKIN    = " & .decNOUKIN

                    mstrSQL = mstrSQL & "  ,NOUKINS   = " & .decNOUKINS
                    mstrSQL = mstrSQL & "  ,NNUKIN    = " & .decNNUKIN
                    mstrSQL = mstrSQL & "  ,NNUKINS   = " & .decNNUKINS
                    mstrSQL = mstrSQL & "  ,NRITUU    = " & .decNRITUU

                    ' The row is found by the key columns plus GYO. The DELDATE filter skips rows
                    ' that delete has already stamped with a system date.
                    mstrSQL = mstrSQL & " WHERE "
                    mstrSQL = mstrSQL & "       KAISYA = " & mintKaisya
                    mstrSQL = mstrSQL & "   AND S_DATE = " & mudtKey.intS_DATE
                    mstrSQL = mstrSQL & "   AND TENPO  = " & mudtKey.intTENPO
                    mstrSQL = mstrSQL & "   AND KUBN   = " & mudtKey.intKUBN
                    mstrSQL = mstrSQL & "   AND SIIRE  = " & mudtKey.intSIIRE
                    mstrSQL = mstrSQL & "   AND SEQ    = " & mudtKey.intSEQ
                    mstrSQL = mstrSQL & "   AND GYO    = " & mudtM(intLine).intGYO
                    mstrSQL = mstrSQL & "   AND DELDATE IN ( 0 , 99999999 ) "

                    FncMakeSQL_UpDate_N = FncSQL_Write_Exec()

                End With

            End If
        End If


    End Function


    ''' <summary>
    ''' Marks SITZN rows deleted rather than removing them, by stamping DELDATE and moving KUBN. It
    ''' is gated on intNFLAG of mudtM(intLine) even when the GYO filter is off.
    ''' </summary>
    Private Function FncMakeSQL_Delete_N(ByVal blnGYO_Delete As Boolean, ByVal intLine As Integer) As Boolean

        FncMakeSQL_Delete_N = True

        If mbln単価対応値引 = True Then

            If mudtM(intLine).intNFLAG = 1 Then

                mstrSQL = " UPDATE SITZN SET "
                mstrSQL = mstrSQL & "  DELDATE    = " & mintSysDate

                mstrSQL = mstrSQL & " ,KOSDATE    = " & mintSysDate
                mstrSQL = mstrSQL & " ,KOSTIME    = " & mintSystime

                ' + binds tighter than &, so the number is added before it is turned into text: a
                ' key KUBN of 3 is written as 83, while the WHERE clause below still matches 3.
                mstrSQL = mstrSQL & " ,KUBN       = " & mudtKey.intKUBN + 80
                mstrSQL = mstrSQL & " WHERE "
                mstrSQL = mstrSQL & "       KAISYA = " & mintKaisya
                mstrSQL = mstrSQL & "   AND S_DATE = " & mudtKey.intS_DATE
                mstrSQL = mstrSQL & "   AND TENPO  = " & mudtKey.intTENPO
                mstrSQL = mstrSQL & "   AND KUBN   = " & mudtKey.intKUBN
                mstrSQL = mstrSQL & "   AND SIIRE  = " & mudtKey.intSIIRE
                mstrSQL = mstrSQL & "   AND SEQ    = " & mudtKey.intSEQ

                ' With blnGYO_Delete False there is no GYO condition, so every active row under
                ' the key is marked; FncSITZM_DELETE_Sub always passes True.
                If blnGYO_Delete = True Then
                    mstrSQL = mstrSQL & "  AND GYO  = " & mudtM(intLine).intGYO
                End If

                ' Only rows with DELDATE 0 or 99999999 are changed, so a row already marked
                ' deleted keeps its first DELDATE and KUBN.
                mstrSQL = mstrSQL & "  AND DELDATE IN ( 0 , 99999999 ) "

                FncMakeSQL_Delete_N = FncSQL_Write_Exec()

            End If

        End If

    End Function


    ''' <summary>
    ''' Overload that deletes and commits in one call.
    ''' </summary>
    Public Function FncSITZ_Delete_Syori() As Boolean

        Return FncSITZ_Delete_Syori(True)

    End Function

    '''****************************************************************************************
    '''*
    '''* <summary> SubName   : FncSITZ_Delete_Syori
    '''*
    '''* [機能説明] :伝票ファイルの削除を行う
    '''*
    '''* [戻り値]   :
    '''*
    '''*>
    '''****************************************************************************************
    Public Function FncSITZ_Delete_Syori(ByVal blnCommit As Boolean) As Boolean

        ' Indexes mudtM from 1 to mintM_udt_Max.
        Dim intLine As Integer

        ' Stays True unless a step fails; every later block checks it.
        FncSITZ_Delete_Syori = True

        '---> 変数初期化
        Call Sub初期設定()

        'H22/03/04　削除前のバラデータを退避
        '2013/03/12
        If mintZaikoUp = 1 Then
            ' Runs before BeginTransaction and before any row is changed, so it reads the data as
            ' it was before this deletion.
            Call SubBara_Data_Get()
        End If

        ' The same transaction object is given to mobjSyohn, mobjTagtr and mobjBunpai, so their
        ' writes are committed together with this class's own writes.
        mtrnOracle = mcnnMate.BeginTransaction

        mobjSyohn.mtrnOracle = mtrnOracle
        mobjTagtr.mtrnOracle = mtrnOracle
        mobjBunpai.mtrnOracle = mtrnOracle

        ' If FncSITZM_BGyo_Delete fails, no line is processed, the result is False and nothing is
        ' committed here.
        If FncSITZM_BGyo_Delete() = True Then

            ' Every line is processed in order. The first failure leaves the result False and
            ' leaves the loop, so the later lines are not touched.
            For intLine = 1 To mintM_udt_Max

                Call subSign_Check()

                If FncSITZM_DELETE_Sub(intLine) = True Then


                    ' History mode 3, 3 is used on delete; the insert path passes 1, 1.
                    If Fnc仕入明細履歴_Write_Syori(3, 3, intLine) Then
                    Else
                        FncSITZ_Delete_Syori = False
                        Exit For
                    End If
                Else

                    FncSITZ_Delete_Syori = False
                    Exit For

                End If

            Next intLine

            ' The distribution step runs only when mint分配 is 1, with argument 1 on delete where
            ' insert passes 0.
            If FncSITZ_Delete_Syori = True And mint分配 = 1 Then
                FncSITZ_Delete_Syori = Fnc分配ファイル処理(1)
            End If

            If FncSITZ_Delete_Syori = True Then
                If Not FncMakeSQL_Delete_Bara() Then FncSITZ_Delete_Syori = False
            End If

            '---> 仕入合計更新 ＡＮＤ履歴
            If FncSITZ_Delete_Syori = True Then

                '---> 仕入合計更新
                Call subMakeSQL_Delete_T(False)

                If FncSQL_Write_Exec() Then

                    '---> 仕入合計履歴
                    If Fnc仕入合計履歴_Write_Syori(3) Then
                    Else
                        FncSITZ_Delete_Syori = False
                    End If

                Else

                    FncSITZ_Delete_Syori = False

                End If

            End If

            If FncSITZ_Delete_Syori = True Then
                ' When blnCommit is False the transaction is left open for the caller to commit
                ' with its own work. The log line is still written, because it depends only on
                ' success.
                If blnCommit = True Then
                    mtrnOracle.Commit()
                End If

                'H20.05.22　伝票リスト対応
                Call mobjcommDB.psbログ出力("clsSITZ ,仕入登録  ,仕入伝票連番 : " & mudtKey.intSEQ & " ,仕入伝票番号 : " & mudtKey.intDENP & " ,削除登録しました。")
            End If


        Else
            ' Reached when FncSITZM_BGyo_Delete fails.
            FncSITZ_Delete_Syori = False
        End If

    End Function

    '/*********************************************************************************************/
    'FUNCTION 	: FncSITZM_DELETE_Sub
    '
    '返礼値		: 成功の場合　 = True
    '	                  失敗の場合　 = False
    '
    '機能		: 仕入ファイルから引数－１のレコードを削除する
    '
    '備考		:
    '/*********************************************************************************************/
    Public Function FncSITZM_DELETE_Sub(ByVal intLine As Integer) As Boolean

        ' Each step runs only if the one before it succeeded. The first failure sets False, and
        ' the nesting skips the rest.
        FncSITZM_DELETE_Sub = True

        ' The detail-row delete statement is built with the GYO condition on (True) for this line
        ' and run next.
        Call subMakeSQL_Delete_M(True, intLine)

        If FncSQL_Write_Exec() = True Then

            ' The SITZN mark for the same line is made before mintDel_Co counts it. The order and
            ' stock steps come after the count, so the count can include a line whose later step
            ' failed.
            If FncMakeSQL_Delete_N(True, intLine) = True Then

                mintDel_Co = mintDel_Co + 1

                If (Fnc発注伝票処理(mudtM(intLine)) = True) Then

                    '----- >Start  2004.07.23
                    If mintMate = 2 Then

                        If FncＴＡＧＴＲ_削除(mudtM(intLine)) Then

                            If Fnc商品マスター在庫処理(mudtM(intLine), 3) Then

                            Else
                                FncSITZM_DELETE_Sub = False
                            End If

                        Else
                            FncSITZM_DELETE_Sub = False
                        End If

                    Else
                        '2013/03/12
                        If mintZaikoUp = 1 Then
                            If Fnc商品マスター在庫処理(mudtM(intLine), 3) Then
                            Else
                                FncSITZM_DELETE_Sub = False
                            End If
                        End If
                        '<---- /1 2004.07.23
                    End If

                Else
                    FncSITZM_DELETE_Sub = False
                End If

            Else
                FncSITZM_DELETE_Sub = False
            End If

        Else
            FncSITZM_DELETE_Sub = False
        End If

    End Function

    ''' <summary>
    ''' Overload that inserts and commits in one call.
    ''' </summary>
    Public Function FncSITZ_Insert_Syori() As Boolean
        Return FncSITZ_Insert_Syori(True)
    End Function
    Public Function FncSITZ_Insert_Syori(ByVal blnCommit As Boolean) As Boolean

        Dim intLine As Integer

        FncSITZ_Insert_Syori = True

        ' Resizes and clears mintudtGyo to indexes 0 to 9999. It is indexed by line number and
        ' receives the GYO given to each inserted line.
        ReDim mintudtGyo(9999)

        '---> 変数初期化
        Call Sub初期設定()

        ' Pre-pass before the sequence number or transaction is taken: each line that is not
        ' marked deleted and has intJAN_Flag 2 gets intMENKUBN from BUMON for its intBUMON, with
        ' nvl turning NULL into 0.
        For intLine = 1 To mintM_udt_Max
            With mudtM(intLine)
                If .intchkDelete = 0 And .intJAN_Flag = 2 Then
                    mstrSQL = "select nvl(MENKUBN, 0) as MENKUBN from BUMON "
                    ' This lookup filters by gintini会社, not by mintKaisya.
                    mstrSQL = mstrSQL & " where KAISYA = " & gintini会社
                    mstrSQL = mstrSQL & " and CD = " & mudtM(intLine).intBUMON

                    ' A failed query, or no BUMON row, ends the insert at once with False, before
                    ' anything has been written.
                    If fncSQL_Read_Exec() AndAlso mdrdMate.Read() Then
                        mudtM(intLine).intMENKUBN = mdrdMate!MENKUBN
                    Else
                        ' The reader may not exist when fncSQL_Read_Exec failed, so it is only
                        ' closed if present.
                        If Not mdrdMate Is Nothing Then mdrdMate.Close()
                        Return False
                    End If
                    mdrdMate.Close()
                End If
            End With
        Next

        ' The new sequence number is fetched outside the transaction and stored in mudtKey.intSEQ,
        ' so every row built from mudtKey below shares it.
        Call mobjcommDB.pfcGetSirtzSEQ_999()   '2017.01.21 999に変更

        mudtKey.intSEQ = mobjcommDB.mintSirtzSEQ_999

        Call subSign_Check()

        ' mintLast_GYO is advanced from whatever value it holds after FncSITZMLast_Gyo_Get; a
        ' False result skips the whole insert.
        If FncSITZMLast_Gyo_Get() = True Then

            ' The transaction is shared with mobjSyohn, mobjHinban, mobjTagtr and mobjBunpai, so
            ' master, TAG and distribution writes commit or stay pending together.
            mtrnOracle = mcnnMate.BeginTransaction

            mobjSyohn.mtrnOracle = mtrnOracle
            mobjHinban.mtrnOracle = mtrnOracle
            mobjTagtr.mtrnOracle = mtrnOracle
            mobjBunpai.mtrnOracle = mtrnOracle

            If FncSITZM_BGyo_Delete() = True Then

                For intLine = 1 To mintM_udt_Max

                    ' Lines marked deleted are skipped and get no GYO, no row and no history.
                    If mudtM(intLine).intchkDelete = 0 Then

                        ' mintLast_GYO rises for every line written, even under type 1. Example:
                        ' starting from 5, three lines get GYO 6, 7 and 8 under type 0, but GYO
                        ' equal to their own intLine under type 1.
                        mintLast_GYO = mintLast_GYO + 1

                        ' Any other value of gintInsert_Gyo_Type leaves intGYO as it was.
                        Select Case gintInsert_Gyo_Type
                            Case 0    ' 新規行は,常に最下行に追加する
                                mudtM(intLine).intGYO = mintLast_GYO
                            Case 1    ' 新規行は,伝票全体の途中に追加する
                                mudtM(intLine).intGYO = mudtM(intLine).intLine
                        End Select

                        ' intBGYO is reset to 0 for every inserted line before its row is built.
                        mudtM(intLine).intBGYO = 0

                        If FncSITZM_Insert_Sub(intLine) = True Then

                            If Fnc仕入明細履歴_Write_Syori(1, 1, intLine) Then
                                ' FncSITZM_Insert_Sub already stores this GYO; it is stored again
                                ' here once the history write has succeeded.
                                mintudtGyo(intLine) = mudtM(intLine).intGYO
                            Else
                                FncSITZ_Insert_Syori = False
                                Exit For
                            End If
                        Else

                            FncSITZ_Insert_Syori = False
                            Exit For

                        End If

                    End If
                Next intLine

                ' The distribution step uses argument 0 on insert and runs only when mint分配 is 1.
                If FncSITZ_Insert_Syori = True And mint分配 = 1 Then
                    FncSITZ_Insert_Syori = Fnc分配ファイル処理(0)
                End If

                If FncSITZ_Insert_Syori = True Then
                    If Not FncMakeSQL_Insert_Bara() Then FncSITZ_Insert_Syori = False
                End If

                If FncSITZ_Insert_Syori = True Then

                    ' The total row is written only if FncSITZM_Insert_Sub counted at least one
                    ' line in mintIns_Co; with no lines, success is returned without a total.
                    If mintIns_Co > 0 Then

                        ' subMakeSQL_Insert_T(999) only builds mstrSQL; the call below runs it,
                        ' and a failure blocks the total history and the commit.
                        Call subMakeSQL_Insert_T(999) '2017.01.21 999に変更

                        If FncSQL_Write_Exec() Then

                            If Fnc仕入合計履歴_Write_Syori(1) Then
                            Else
                                FncSITZ_Insert_Syori = False
                            End If

                        Else
                            FncSITZ_Insert_Syori = False
                        End If

                    End If

                End If

            Else
                ' Reached when FncSITZM_BGyo_Delete fails.
                FncSITZ_Insert_Syori = False
            End If

        Else
            ' Reached when FncSITZMLast_Gyo_Get fails; no transaction was begun on this path.
            FncSITZ_Insert_Syori = False
        End If


        ' Commit and logging happen only on full success. Each per-type counter is logged only
        ' when it is nonzero.
        If FncSITZ_Insert_Syori = True Then

            ' With blnCommit False the caller must commit mtrnOracle itself.
            If blnCommit = True Then
                mtrnOracle.Commit()
            End If

            'H20.05.22　伝票リスト対応
            Call mobjcommDB.psbログ出力("clsSITZ ,仕入登録で仕入伝票を  ,仕入伝票連番 : " & mudtKey.intSEQ & " ,仕入伝票番号 : " & mudtKey.intDENP & " ,仕入日付 : " & Format(mudtKey.intS_DATE, "0000/00/00") & " ,仕入店舗 : " & mudtKey.intTENPO & " ,担当者 : " & Format(mlngTANTO, "#############0") & " ," & mintIns_Co & " 件追加登録しました。")

            '20050523　追加
            If mintHinban_Add <> 0 Then
                Call mobjcommDB.psbログ出力("clsSITZ ,仕入登録で品番を  ," & mintHinban_Add & " 件追加登録しました。")
            End If
            If mintHinban_Chg <> 0 Then
                Call mobjcommDB.psbログ出力("clsSITZ ,仕入登録で品番を  ," & mintHinban_Chg & " 件変更登録しました。")
            End If

            If mintSyohn_Add <> 0 Then
                Call mobjcommDB.psbログ出力("clsSITZ ,仕入登録で商品を  ," & mintSyohn_Add & " 件追加登録しました。")
            End If
            If mintSyohn_Chg <> 0 Then
                Call mobjcommDB.psbログ出力("clsSITZ ,仕入登録で商品を     ," & mintSyohn_Chg & " 件変更登録しました。")
            End If
            If mintTagTR_Add <> 0 Then
                Call mobjcommDB.psbログ出力("clsSITZ ,仕入登録でＴＡＧトランザクションを  ," & mintTagTR_Add & " 件追加登録しました。")
            End If
            If mintBunpaiTR_Add <> 0 Then
                Call mobjcommDB.psbログ出力("clsSITZ ,仕入登録で分配ファイルを  ," & mintBunpaiTR_Add & " 件追加登録しました。")
            End If
            If mintHacyu_Chg <> 0 Then
                Call mobjcommDB.psbログ出力("clsSITZ ,仕入登録で発注ファイルを  ," & mintHacyu_Chg & " 件変更登録しました。")
            End If
        End If

    End Function

    ''' <summary>
    ''' Writes one line in a fixed order: the detail row, then the SITZN row, then the order,
    ''' master, TAG and stock steps, then the product date and last-purchase updates. A step is
    ''' skipped once the result is False.
    ''' </summary>
    Public Function FncSITZM_Insert_Sub(ByVal intLine As Integer) As Boolean

        FncSITZM_Insert_Sub = True

        Call subMakeSQL_Insert_M(mudtM(intLine))

        If FncSQL_Write_Exec() = True Then

            If FncMakeSQL_Insert_N(mudtM(intLine)) = True Then

                ' The GYO is recorded, and mintIns_Co is counted, as soon as both row writes
                ' succeed, even if a later step fails.
                mintudtGyo(intLine) = mudtM(intLine).intGYO
                mintIns_Co = mintIns_Co + 1

                ' When gblnITAK_UToS is set, only the detail and SITZN rows are written; every
                ' master, stock, date and last-purchase step is skipped.
                If Not gblnITAK_UToS Then

                    ' 2004/09/21 VENDER 追加 ->
                    If (Fnc発注伝票処理(mudtM(intLine)) = True) Then
                        ' <- 2004/09/21 VENDER 追加

                        If Fnc商品マスター処理(mudtM(intLine)) = True Then

                            ' mintMate 2 adds FncＴＡＧＴＲ処理 and then stock mode 1, with no
                            ' mintZaikoUp check. Otherwise stock mode 1 runs only when mintZaikoUp
                            ' is 1.
                            If mintMate = 2 Then

                                If Fnc品番マスター処理(mudtM(intLine)) Then

                                    If FncＴＡＧＴＲ処理(mudtM(intLine)) Then

                                        If Fnc商品マスター在庫処理(mudtM(intLine), 1) Then

                                        Else
                                            FncSITZM_Insert_Sub = False
                                        End If

                                    Else
                                        FncSITZM_Insert_Sub = False
                                    End If

                                Else
                                    FncSITZM_Insert_Sub = False
                                End If

                            Else
                                '2013/03/12
                                If mintZaikoUp = 1 Then
                                    If Fnc商品マスター在庫処理(mudtM(intLine), 1) Then
                                    Else
                                        FncSITZM_Insert_Sub = False
                                    End If
                                End If
                                '<------

                            End If

                        Else
                            FncSITZM_Insert_Sub = False
                        End If

                    Else
                        FncSITZM_Insert_Sub = False
                    End If


                    '2009/01/13
                    Dim intTENPO As Integer
                    ' The product date calls get store 0 instead of the slip's store when
                    ' mintSyohnTenpoLock is 1. The last-purchase write below always uses
                    ' mudtKey.intTENPO.
                    intTENPO = mudtKey.intTENPO

                    If mintSyohnTenpoLock = 1 Then
                        intTENPO = 0
                    End If
                    ' Runs only for lines with a JAN above 0 on slips whose KUBN is 1 or 11, and
                    ' only if every earlier step succeeded.
                    If FncSITZM_Insert_Sub = True Then
                        If mudtM(intLine).lngJAN > 0 Then
                            '2007.07.09 JANコードの入っているもの
                            If mudtKey.intKUBN = 1 Or mudtKey.intKUBN = 11 Then
                                ' The transaction is assigned again here, because this public
                                ' method can be called without going through FncSITZ_Insert_Syori.
                                mobjSyohn.mtrnOracle = mtrnOracle

                                ' mintNDATE_To_SSDATE selects the call: when it is 0,
                                ' Fnc取引日付_Syori is called with the slip date; otherwise
                                ' Fnc店頭投入日_Syori is called with the line's intNDATE.
                                If mintNDATE_To_SSDATE = 0 Then
                                    FncSITZM_Insert_Sub = _
                                        mobjSyohn.Fnc取引日付_Syori(36, mudtKey.intS_DATE, mintKaisya, intTENPO, mudtM(intLine).lngJAN, mintSysDate, mintSystime)
                                Else
                                    FncSITZM_Insert_Sub = _
                                        mobjSyohn.Fnc店頭投入日_Syori(mudtM(intLine).intNDATE, mudtKey.intS_DATE, intTENPO, mintKaisya, mudtM(intLine).lngJAN)

                                End If

                            End If
                        End If
                    End If

                    If FncSITZM_Insert_Sub = True Then

                        ' A last-purchase record is written only when Xml最終仕入Set is 1, the line
                        ' has a JAN above 0 and intTOKUBAI is 0.
                        If (mobjcommDB.Xml初期設定.Xml最終仕入Set = 1) Then

                            If mudtM(intLine).lngJAN > 0 Then
                                If mudtM(intLine).intTOKUBAI = 0 Then
                                    ' KUBN 1 or 11 with a nonzero DKIN or DKINS writes the line's
                                    ' normal prices. The KUBN 3 case below cannot also match, so
                                    ' each line makes at most one write.
                                    If (mudtKey.intKUBN = 1 Or mudtKey.intKUBN = 11) And (mudtM(intLine).decDKIN <> 0 Or mudtM(intLine).decDKINS <> 0) Then
                                        If mudtM(intLine).intERR = 0 Then
                                            With mobjLastSiire
                                                .mtrnOracle = mtrnOracle
                                                .mintKAISYA = mintKaisya
                                                .mintTENPO = mudtKey.intTENPO
                                                .mlngJAN = mudtM(intLine).lngJAN
                                                .mintLDATE = mudtKey.intS_DATE
                                                .mintSIIRE = mudtKey.intSIIRE
                                                .mdecDKIN = mudtM(intLine).decDKIN
                                                .mdecDKINS = mudtM(intLine).decDKINS
                                                .mdecUKIN = mudtM(intLine).decUKIN
                                                .mdecUKINS = mudtM(intLine).decUKINS
                                                .mintTNMTNO = mintTNMTNO
                                                .mstrPGMID = mstrPGMID
                                                ' The writer's result replaces this method's result,
                                                ' so a failed write fails the line.
                                                FncSITZM_Insert_Sub = .Fnc最終仕入書込み()
                                            End With
                                        End If
                                    End If
                                    '2015.10.02 仕入日対応
                                    If mudtKey.intKUBN = 3 And mudtM(intLine).intNFLAG = 1 Then
                                        If mudtM(intLine).intERR = 0 Then
                                            With mobjLastSiire
                                                .mtrnOracle = mtrnOracle
                                                .mintKAISYA = mintKaisya
                                                .mintTENPO = mudtKey.intTENPO
                                                .mlngJAN = mudtM(intLine).lngJAN
                                                .mintLDATE = mudtKey.intS_DATE
                                                .mintSIIRE = mudtKey.intSIIRE
                                                ' NNDKIN, NNDKINS, NNUKIN and NNUKINS fill the DKIN,
                                                ' DKINS, UKIN and UKINS fields of the writer.
                                                .mdecDKIN = mudtM(intLine).decNNDKIN
                                                .mdecDKINS = mudtM(intLine).decNNDKINS
                                                .mdecUKIN = mudtM(intLine).decNNUKIN
                                                .mdecUKINS = mudtM(intLine).decNNUKINS
                                                .mintTNMTNO = mintTNMTNO
                                                .mstrPGMID = mstrPGMID
                                                FncSITZM_Insert_Sub = .Fnc最終仕入書込み()
                                            End With
                                        End If
                                    End If
                                End If
                            End If

                        End If

                    End If
                    '2009/01/13
                End If

            Else
                ' The SITZN insert failed after the detail row had been written; both writes
                ' remain in the uncommitted transaction.
                FncSITZM_Insert_Sub = False
            End If

        Else
            ' The detail-row insert failed, so no SITZN row or later step runs.
            FncSITZM_Insert_Sub = False
        End If

    End Function

End Class
