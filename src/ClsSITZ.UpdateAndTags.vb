' Writes purchase slips to the Oracle database as part of ClsSITZ: it inserts, updates or deletes
' the detail rows held in mudtM, writes a history record for each row, then handles distribution,
' the Bara statements and the slip total, and logs the counters that the steps advanced. Before
' anything is written, every helper object is handed the same mtrnOracle, so their writes share
' one transaction. The insert path relies on a transaction that is already open. The update path
' begins one on mcnnMate itself and commits it only on request. TAG transaction helpers and
' SENDFLAG update statements for SITZM sit alongside.
Option Strict Off
Option Explicit On

Imports System.Data.OracleClient

Partial Public Class ClsSITZ
    '    以下、データの処理

    Function FncSITZ_Insert_NonCmmit(ByVal intSEQ As Integer) As Boolean
        ' The result starts True and any failing step clears it; each later stage tests it, so the
        ' first failure skips the remaining writes.
        FncSITZ_Insert_NonCmmit = True

        ' ReDim discards earlier contents and sizes mintudtGyo to indexes 0 to 9999; each detail
        ' index that is written successfully records its assigned line number here.
        ReDim mintudtGyo(9999)

        ' The key sequence is set first because the TAG helpers and the final log message read
        ' mudtKey.intSEQ.
        mudtKey.intSEQ = intSEQ

        Call subSign_Check()

        ' Numbering restarts at zero, so new rows are numbered 1, 2, 3 in array order.
        mintLast_GYO = 0

        ' This method never begins a transaction itself, so the caller must have opened
        ' mtrnOracle; passing it on makes the product, part-number, TAG and distribution writes
        ' join that transaction.
        mobjSyohn.mtrnOracle = mtrnOracle
        mobjHinban.mtrnOracle = mtrnOracle

        mobjTagtr.mtrnOracle = mtrnOracle
        mobjBunpai.mtrnOracle = mtrnOracle

        ' FncSITZM_BGyo_Delete must succeed before any detail row is written; when it fails, the
        ' result is False and nothing else runs, including the logging.
        If FncSITZM_BGyo_Delete() Then

            ' Rows with intchkDelete <> 0 are skipped and use up no line number. For example,
            ' flags 0, 1, 0 give rows 1 and 3 the numbers 1 and 2 when the numbering type is 0.
            For LNG_Cnt = 1 To mintM_udt_Max
                If mudtM(LNG_Cnt).intchkDelete = 0 Then
                    mintLast_GYO = mintLast_GYO + 1
                    ' Type 0 numbers rows in sequence; type 1 keeps the row's own intLine; any
                    ' other value leaves intGYO as it is.
                    Select Case gintInsert_Gyo_Type
                        Case 0
                            mudtM(LNG_Cnt).intGYO = mintLast_GYO
                        Case 1
                            mudtM(LNG_Cnt).intGYO = mudtM(LNG_Cnt).intLine
                    End Select
                    mudtM(LNG_Cnt).intBGYO = 0

                    ' Each row is written and then gets a history record with arguments 1, 1; its
                    ' line number is stored in mintudtGyo only when both succeed, and the first
                    ' failure exits the loop, so later rows stay unwritten.
                    If FncSITZM_Insert_Sub(LNG_Cnt) Then
                        If Fnc仕入明細履歴_Write_Syori(1, 1, LNG_Cnt) Then
                            mintudtGyo(LNG_Cnt) = mudtM(LNG_Cnt).intGYO
                        Else
                            '仕入明細履歴登録エラー
                            FncSITZ_Insert_NonCmmit = False
                            Exit For
                        End If
                    Else
                        '仕入明細ファイル登録エラー
                        FncSITZ_Insert_NonCmmit = False
                        Exit For
                    End If
                End If
            Next LNG_Cnt

            ' When gblnITAK_UToS is True, distribution and the Bara insert are skipped entirely,
            ' whatever mint分配 holds.
            If gblnITAK_UToS = False Then
                '分配ファイル処理
                If FncSITZ_Insert_NonCmmit = True And mint分配 = 1 Then
                    ' Distribution runs only when every detail row succeeded and mint分配 = 1; its
                    ' result becomes the overall result.
                    FncSITZ_Insert_NonCmmit = Fnc分配ファイル処理(0)
                End If

                '明細の処理終了後
                If FncSITZ_Insert_NonCmmit = True Then
                    If FncMakeSQL_Insert_Bara() = False Then
                        FncSITZ_Insert_NonCmmit = False
                    End If
                End If
            End If

            If FncSITZ_Insert_NonCmmit = True Then
                ' The total record and its history are written only when mintIns_Co > 0; with a
                ' count of zero the method can still return True without writing a total.
                If mintIns_Co > 0 Then
                    ' subMakeSQL_Insert_T builds the shared statement and FncSQL_Write_Exec runs
                    ' it; the total history of type 1 is written only after the total write
                    ' succeeds.
                    Call subMakeSQL_Insert_T(999)
                    If FncSQL_Write_Exec() Then
                        If Not Fnc仕入合計履歴_Write_Syori(1) Then
                            'エラー
                            FncSITZ_Insert_NonCmmit = False
                        End If
                    Else
                        FncSITZ_Insert_NonCmmit = False
                    End If
                End If
            End If
        Else
            FncSITZ_Insert_NonCmmit = False
        End If

        ' Logging happens only on success, and each counter message appears only when its counter
        ' is nonzero.
        If FncSITZ_Insert_NonCmmit Then
            mobjcommDB.psbログ出力("clsSITZ ,仕入登録で仕入伝票を  " & _
                                                    ",仕入伝票連番 : " & mudtKey.intSEQ & _
                                                    " ,仕入伝票番号 : " & mudtKey.intDENP & _
                                                    " ,仕入日付 : " & Format(mudtKey.intS_DATE, "0000/00/00") & _
                                                    " ,仕入店舗 : " & mudtKey.intTENPO & _
                                                    " ,担当者 : " & Format(mlngTANTO, "#############0") & _
                                                    " ," & mintIns_Co & " 件追加登録しました。")
            If mintHinban_Add <> 0 Then
                mobjcommDB.psbログ出力("clsSITZ ,仕入登録で品番を  ," & mintHinban_Add & " 件追加登録しました。")
            End If
            If mintHinban_Chg <> 0 Then
                mobjcommDB.psbログ出力("clsSITZ ,仕入登録で品番を  ," & mintHinban_Chg & " 件変更登録しました。")
            End If

            If mintSyohn_Add <> 0 Then
                mobjcommDB.psbログ出力("clsSITZ ,仕入登録で商品を  ," & mintSyohn_Add & " 件追加登録しました。")
            End If
            If mintSyohn_Chg <> 0 Then
                mobjcommDB.psbログ出力("clsSITZ ,仕入登録で商品を     ," & mintSyohn_Chg & " 件変更登録しました。")
            End If

            If mintTagTR_Add <> 0 Then
                mobjcommDB.psbログ出力("clsSITZ ,仕入登録でＴＡＧトランザクションを  ," & mintTagTR_Add & " 件追加登録しました。")
            End If

            If mintBunpaiTR_Add <> 0 Then
                mobjcommDB.psbログ出力("clsSITZ ,仕入登録で分配ファイルを  ," & mintBunpaiTR_Add & " 件追加登録しました。")
            End If

            If mintHacyu_Chg <> 0 Then
                mobjcommDB.psbログ出力("clsSITZ ,仕入登録で発注ファイルを  ," & mintHacyu_Chg & " 件変更登録しました。")
            End If
        End If

    End Function

    Function FncSITZ_Update_Syori() As Boolean
        ' The parameterless overload always commits on success.
        FncSITZ_Update_Syori = FncSITZ_Update_Syori(True)
    End Function

    ''' <summary>
    ''' With blnCommit False, a successful run leaves the transaction open in mtrnOracle for the
    ''' caller to commit or roll back. On failure, this method's body neither commits nor rolls
    ''' back.
    ''' </summary>
    Function FncSITZ_Update_Syori(ByVal blnCommit As Boolean) As Boolean

        FncSITZ_Update_Syori = True

        ' In this path mintudtGyo holds indexes 0 to 1000, and it is indexed by detail position in
        ' the loop below.
        ReDim mintudtGyo(1000)

        Call Sub初期設定()

        ' When mintZaikoUp = 1, SubBara_Data_Get runs before the transaction is opened.
        If mintZaikoUp = 1 Then
            Call SubBara_Data_Get()
        End If

        ' mintLast_GYO is not reset here, so new rows continue from the value it holds after
        ' FncSITZMLast_Gyo_Get. When that call fails, no transaction is begun and the result is
        ' False.
        If FncSITZMLast_Gyo_Get() Then
            ' The transaction begins here and is shared with every helper, including the stock,
            ' movement and sales objects that the insert path does not set.
            mtrnOracle = mcnnMate.BeginTransaction

            mobjSyohn.mtrnOracle = mtrnOracle
            mobjHinban.mtrnOracle = mtrnOracle

            mobjTagtr.mtrnOracle = mtrnOracle
            mobjBunpai.mtrnOracle = mtrnOracle

            mobjZAIT.mtrnOracle = mtrnOracle
            mobjIdot.mtrnOracle = mtrnOracle
            mobjUrtz.mtrnOracle = mtrnOracle

            If FncSITZM_BGyo_Delete() Then

                ' Rows with intGYO > 0 already exist; they are updated (history 2, 2) when not
                ' flagged and deleted (history 2, 3) when flagged. Other rows are new and are
                ' inserted (history 2, 1) when not flagged. New rows that are flagged for deletion
                ' are skipped.
                For LNG_Cnt = 1 To mintM_udt_Max

                    ' In this path subSign_Check runs once per row, not once per call.
                    Call subSign_Check()

                    If mudtM(LNG_Cnt).intGYO > 0 Then
                        If mudtM(LNG_Cnt).intchkDelete = 0 Then
                            mudtM(LNG_Cnt).intBGYO = 0
                            If FncSITZM_Update_Sub(LNG_Cnt) Then
                                If (Fnc仕入明細履歴_Write_Syori(2, 2, LNG_Cnt)) Then
                                    mintudtGyo(LNG_Cnt) = mudtM(LNG_Cnt).intGYO
                                Else
                                    '仕入明細履歴登録エラー
                                    FncSITZ_Update_Syori = False
                                    Exit For
                                End If
                            Else
                                '仕入明細ファイル更新エラー
                                FncSITZ_Update_Syori = False
                                Exit For
                            End If
                        Else
                            If FncSITZM_DELETE_Sub(LNG_Cnt) Then
                                If Fnc仕入明細履歴_Write_Syori(2, 3, LNG_Cnt) Then
                                    mintudtGyo(LNG_Cnt) = mudtM(LNG_Cnt).intGYO
                                Else
                                    '仕入明細履歴登録エラー
                                    FncSITZ_Update_Syori = False
                                    Exit For
                                End If
                            Else
                                '仕入明細ファイル更新エラー
                                FncSITZ_Update_Syori = False
                                Exit For
                            End If
                        End If
                    ElseIf mudtM(LNG_Cnt).intchkDelete = 0 Then
                        ' New rows follow the last existing number; if mintLast_GYO is 5, two new
                        ' rows get 6 and 7.
                        mintLast_GYO = mintLast_GYO + 1
                        mudtM(LNG_Cnt).intGYO = mintLast_GYO
                        mudtM(LNG_Cnt).intBGYO = 0

                        If FncSITZM_Insert_Sub(LNG_Cnt) Then
                            If Fnc仕入明細履歴_Write_Syori(2, 1, LNG_Cnt) Then
                                mintudtGyo(LNG_Cnt) = mudtM(LNG_Cnt).intGYO
                            Else
                                '仕入明細履歴登録エラー
                                FncSITZ_Update_Syori = False
                                Exit For
                            End If
                        Else
                            '仕入明細ファイル登録エラー
                            FncSITZ_Update_Syori = False
                            Exit For
                        End If
                    End If
                Next LNG_Cnt

                '分配ファイル処理
                If FncSITZ_Update_Syori = True And mint分配 = 1 Then
                    ' Distribution runs only after every row succeeded and only when mint分配 = 1.
                    FncSITZ_Update_Syori = Fnc分配ファイル処理(0)
                End If

                '明細の処理終了後
                If FncSITZ_Update_Syori = True Then
                    ' The Bara delete runs only after the Bara insert succeeds; a failure in
                    ' either clears the result.
                    If FncMakeSQL_Insert_Bara() = False Then
                        'エラー
                        FncSITZ_Update_Syori = False
                    Else
                        If FncMakeSQL_Delete_Bara() = False Then
                            'エラー
                            FncSITZ_Update_Syori = False
                        End If
                    End If
                End If

                If FncSITZ_Update_Syori = True Then
                    ' When no insert or update was counted, the total record is deleted and no
                    ' total history is written. Otherwise the total is updated, and the history of
                    ' type 2 is written only if that update succeeds.
                    If mintIns_Co = 0 And mintUpd_Co = 0 Then
                        Call subMakeSQL_Delete_T(False)
                        If FncSQL_Write_Exec() = False Then
                            'エラー
                            FncSITZ_Update_Syori = False
                        End If
                    Else
                        Call subMakeSQL_UpDate_T(False)
                        If FncSQL_Write_Exec() Then
                            If Not Fnc仕入合計履歴_Write_Syori(2) Then
                                'エラー
                                FncSITZ_Update_Syori = False
                            End If
                        Else
                            '仕入合計ファイル更新エラー
                            FncSITZ_Update_Syori = False
                        End If
                    End If
                End If

            Else
                FncSITZ_Update_Syori = False
            End If

        Else
            FncSITZ_Update_Syori = False
        End If

        If FncSITZ_Update_Syori Then

            If (blnCommit = True) Then
                ' The commit happens only when every step succeeded and the caller asked for it.
                mtrnOracle.Commit()
            End If

            ' The summary log reports the insert, update and delete counts, followed by one line
            ' for each nonzero side-effect counter.
            mobjcommDB.psbログ出力("clsSITZ 仕入登録  ,仕入伝票連番 : " & mudtKey.intSEQ & _
                                                    " ,仕入伝票番号 : " & mudtKey.intDENP & _
                                                    " ," & mintIns_Co & "件追加登録しました。" & _
                                                    " ," & mintUpd_Co & "件変更登録しました。" & _
                                                    " ," & mintDel_Co & "件削除登録しました。")

            If mintHinban_Add <> 0 Then
                mobjcommDB.psbログ出力("clsSITZ ,仕入登録で品番を  ," & mintHinban_Add & " 件追加登録しました。")
            End If
            If mintHinban_Chg <> 0 Then
                mobjcommDB.psbログ出力("clsSITZ ,仕入登録で品番を  ," & mintHinban_Chg & " 件変更登録しました。")
            End If

            If mintSyohn_Add <> 0 Then
                mobjcommDB.psbログ出力("clsSITZ ,仕入登録で商品を  ," & mintSyohn_Add & " 件追加登録しました。")
            End If
            If mintSyohn_Chg <> 0 Then
                mobjcommDB.psbログ出力("clsSITZ ,仕入登録で商品を     ," & mintSyohn_Chg & " 件変更登録しました。")
            End If
            If mintSyohn_Del <> 0 Then
                mobjcommDB.psbログ出力("clsSITZ ,仕入登録で商品を     ," & mintSyohn_Del & " 件削除登録しました。")
            End If

            If mintTagTR_Add <> 0 Then
                mobjcommDB.psbログ出力("clsSITZ ,仕入登録でＴＡＧトランザクションを  ," & mintTagTR_Add & " 件追加登録しました。")
            End If
            If mintTagTR_Chg <> 0 Then
                mobjcommDB.psbログ出力("clsSITZ ,仕入登録でＴＡＧトランザクションを  ," & mintTagTR_Chg & " 件変更登録しました。")
            End If
            If mintTagTR_Del <> 0 Then
                mobjcommDB.psbログ出力("clsSITZ ,仕入登録でＴＡＧトランザクションを  ," & mintTagTR_Del & " 件削除登録しました。")
            End If

            If mintBunpaiTR_Add <> 0 Then
                mobjcommDB.psbログ出力("clsSITZ ,仕入登録で分配ファイルを  ," & mintBunpaiTR_Add & " 件追加登録しました。")
            End If

            If mintHacyu_Chg <> 0 Then
                mobjcommDB.psbログ出力("clsSITZ ,仕入登録で発注ファイルを  ," & mintHacyu_Chg & " 件変更登録しました。")
            End If

            If mintAll_TR_Chg <> 0 Then
                mobjcommDB.psbログ出力("clsSITZ ,仕入登録で原価関係を全データ  ," & mintAll_TR_Chg & " 件変更登録しました。")
            End If
        End If

    End Function

    ''' <summary>
    ''' Updates one detail row and then cascades in a fixed order: detail SQL, FncMakeSQL_UpDate_N,
    ''' order slip, product master, then for mintMate = 2 part number, TAG, stock and cost revision,
    ''' otherwise stock only. The first failure returns False and skips the rest. Afterwards the
    ''' product dates and the last-purchase record are updated.
    ''' </summary>
    Function FncSITZM_Update_Sub(ByVal intLine As Integer) As Boolean
        FncSITZM_Update_Sub = True

        ' subMakeSQL_UpDate_M builds the shared statement that FncSQL_Write_Exec runs next.
        Call subMakeSQL_UpDate_M(intLine)

        If FncSQL_Write_Exec() Then

            If FncMakeSQL_UpDate_N(intLine) Then
                mintudtGyo(intLine) = mudtM(intLine).intGYO
                ' The update is counted before the downstream steps run, so it stays counted even
                ' if a later step returns False.
                mintUpd_Co = mintUpd_Co + 1

                '発注伝票処理
                If Fnc発注伝票処理(mudtM(intLine)) Then

                    '商品マスター
                    If Fnc商品マスター処理(mudtM(intLine)) Then

                        '商品マスタ更新個別処理(一括納品確定では行わない)
                        If mintMate = 2 Then

                            '品番マスター処理
                            If Fnc品番マスター処理(mudtM(intLine)) Then
                                'TAGTR
                                If FncＴＡＧＴＲ処理(mudtM(intLine)) Then
                                    '在庫
                                    If Fnc商品マスター在庫処理(mudtM(intLine), 2) Then


                                        '原価の変更があった場合
                                        If mudtM(intLine).intALL_DKIN_Chg = 1 Then
                                            '全データの単価、原単価を訂正する
                                            '仕入伝票の単価、原単価を仕入データで訂正
                                            If FncAll_原価変更処理(mudtM(intLine)) Then
                                            Else
                                                ' A cost revision runs only when intALL_DKIN_Chg =
                                                ' 1, and it updates every related record of the
                                                ' item; a failure returns at once.
                                                Return False
                                            End If
                                        End If

                                    Else
                                        '在庫ファイル更新エラー
                                        Return False
                                    End If
                                Else
                                    'TAGTR更新エラー
                                    Return False
                                End If
                            Else
                                'Ｆ_HINBAN更新エラー
                                Return False
                            End If
                        Else    '確定取消時、在庫の処理を行う
                            ' When mintMate is not 2, only stock is processed, and only when
                            ' mintZaikoUp = 1.
                            If mintZaikoUp = 1 Then
                                If (Fnc商品マスター在庫処理(mudtM(intLine), 2)) Then
                                Else
                                    '在庫ファイル更新エラー
                                    Return False
                                End If
                            End If

                        End If
                    Else
                        '商品マスタ更新エラー
                        Return False
                    End If

                Else
                    '発注伝票更新エラー
                    Return False
                End If
            Else
                '仕入明細ファイル追加更新エラー
                Return False
            End If

            'SYOHN TENPOLOCK = 1 の場合、商品マスタの店舗を変更しない。
            Dim intWkTenpo As Integer
            intWkTenpo = mudtKey.intTENPO
            ' With mintSyohnTenpoLock = 1, store 0 is passed to the product date routines instead
            ' of the slip store; the last-purchase record below still uses the slip store.
            If mintSyohnTenpoLock = 1 Then
                intWkTenpo = 0
            End If

            'ここから　再配置
            If FncSITZM_Update_Sub = True Then
                ' Product dates are updated only for rows with a positive JAN on slips with KUBN 1
                ' or 11. mintNDATE_To_SSDATE = 0 selects the trade-date routine; any other value
                ' selects the store-arrival routine, which uses the row's intNDATE.
                If (mudtM(intLine).lngJAN > 0 And (mudtKey.intKUBN = 1 Or mudtKey.intKUBN = 11)) Then
                    mobjSyohn.mtrnOracle = mtrnOracle
                    If (mintNDATE_To_SSDATE = 0) Then
                        FncSITZM_Update_Sub = mobjSyohn.Fnc取引日付_Syori(36, mudtKey.intS_DATE, mintKaisya, intWkTenpo, mudtM(intLine).lngJAN, mintSysDate, mintSystime)
                    Else
                        FncSITZM_Update_Sub = mobjSyohn.Fnc店頭投入日_Syori(mudtM(intLine).intNDATE, mudtKey.intS_DATE, intWkTenpo, mintKaisya, mudtM(intLine).lngJAN)
                    End If

                End If
            End If
            '再配置 end

            If FncSITZM_Update_Sub Then

                ' The last-purchase record is written only when the XML setting is 1, the JAN is
                ' positive and the row is not a special-sale row.
                If mobjcommDB.Xml初期設定.Xml最終仕入Set = 1 Then

                    If (mudtM(intLine).lngJAN > 0) And _
                        (mudtM(intLine).intTOKUBAI = 0) Then

                        '仕入伝票
                        If (((mudtKey.intKUBN = 1) Or (mudtKey.intKUBN = 11)) And _
                            ((mudtM(intLine).decDKIN <> 0) Or (mudtM(intLine).decDKINS <> 0))) And _
                           mudtM(intLine).intERR = 0 Then
                            ' For KUBN 1 or 11 with a nonzero cost amount or quantity and no row
                            ' error, the regular amounts are written; the result of the write
                            ' becomes the method's result.
                            With mobjLastSiire
                                .mtrnOracle = mtrnOracle                      'トランザクション
                                .mintKAISYA = mintKaisya                      '会社コード
                                .mintTENPO = mudtKey.intTENPO                 '店舗コード   H_CNT
                                .mlngJAN = mudtM(intLine).lngJAN              'JANコード    M_JAN
                                .mintLDATE = mudtKey.intS_DATE                '最終日付    =S_DATE
                                .mintSIIRE = mudtKey.intSIIRE                 '仕入先コード H_SIIRE
                                .mdecDKIN = mudtM(intLine).decDKIN            '仕入金額
                                .mdecDKINS = mudtM(intLine).decDKINS          '仕入数量
                                .mdecUKIN = mudtM(intLine).decUKIN            '売上金額
                                .mdecUKINS = mudtM(intLine).decUKINS          '売上数量
                                .mintTNMTNO = mintTNMTNO
                                .mstrPGMID = mstrPGMID                        'PGMID
                                FncSITZM_Update_Sub = .Fnc最終仕入書込み()
                            End With
                        End If

                        ' For KUBN 3 with intNFLAG = 1, the NN amounts are written instead. The
                        ' two branches need different KUBN values, so at most one of them runs for
                        ' a row.
                        If ((mudtKey.intKUBN = 3) And _
                            (mudtM(intLine).intNFLAG = 1)) And _
                           mudtM(intLine).intERR = 0 Then

                            '荷受情報は行をわけてセットする
                            With mobjLastSiire
                                .mtrnOracle = mtrnOracle                      'トランザクション
                                .mintKAISYA = mintKaisya                      '会社コード
                                .mintTENPO = mudtKey.intTENPO                 '店舗コード   H_CNT
                                .mlngJAN = mudtM(intLine).lngJAN              'JANコード    M_JAN
                                .mintLDATE = mudtKey.intS_DATE                '最終日付    =S_DATE
                                .mintSIIRE = mudtKey.intSIIRE                 '仕入先コード H_SIIRE
                                .mdecDKIN = mudtM(intLine).decNNDKIN            '仕入金額
                                .mdecDKINS = mudtM(intLine).decNNDKINS          '仕入数量
                                .mdecUKIN = mudtM(intLine).decNNUKIN            '売上金額
                                .mdecUKINS = mudtM(intLine).decNNUKINS          '売上数量
                                .mintTNMTNO = mintTNMTNO
                                .mstrPGMID = mstrPGMID                        'PGMID
                                FncSITZM_Update_Sub = .Fnc最終仕入書込み()
                            End With

                        End If

                    End If

                End If

            End If

        Else
            '仕入明細ファイル追加更新エラー
            FncSITZM_Update_Sub = False
        End If

    End Function

    ''' <summary>
    ''' intTAG_Flag 1 updates the TAG row and 2 recreates it; any other value does no TAG work and
    ''' returns True.
    ''' </summary>
    Private Function FncＴＡＧＴＲ処理(ByVal Item As Data_M) As Boolean
        FncＴＡＧＴＲ処理 = True

        Select Case Item.intTAG_Flag
            Case 1
                FncＴＡＧＴＲ処理 = FncＴＡＧＴＲ_変更(Item)
            Case 2
                FncＴＡＧＴＲ処理 = FncＴＡＧＴＲ_新規(Item)
        End Select

    End Function

    ''' <summary>
    ''' Deletes this row's TAG record, keyed by the slip fields, the fixed document number 36 and
    ''' the row's intGYO and intMGyo.
    ''' </summary>
    Private Function FncＴＡＧＴＲ_削除(ByVal Item As Data_M) As Boolean
        FncＴＡＧＴＲ_削除 = True

        Dim strSQL As String

        strSQL = ""

        With mobjTagtr

            'Key項目セットON
            .mintKAISYA = mintKaisya            'mintKAISYA         :仕入れ会社
            .mintS_DATE = mudtKey.intS_DATE     'mintS_DATE         :仕入れ日付
            .mintTENPO = mudtKey.intTENPO       'mintTENPO          :仕入れ店舗
            ' The same value 36 is used in subTAGTR_KEY_SET and passed to Fnc取引日付_Syori, so every
            ' TAG key written by this class carries it.
            .mintDENPNO = 36                    'mintDENPNO         :伝票№
            .mintKUBN = mudtKey.intKUBN         'mintKUBN           :仕入レコード区分
            .mintSIIRE = mudtKey.intSIIRE       'mintSIIRE          :取引先
            .mintDENP = mudtKey.intDENP         'mintDENP           :仕入伝票№
            .mintSEQ = mudtKey.intSEQ           'mintSEQ            :伝票内連番
            .mintGYO = Item.intGYO              'mintGYO            :行No
            .mintMGYO = Item.intMGyo            'mintMGyo           :Mate行No

            ' The statement is built into strSQL and then run by FncSQL_write_Exec_No.
            .subTAG_Delete_SQL(strSQL)

            If .FncSQL_write_Exec_No(strSQL) Then
            Else
                '削除処理エラー
                FncＴＡＧＴＲ_削除 = False
            End If

            mintTagTR_Del = mintTagTR_Del + 1
        End With

    End Function

    ''' <summary>
    ''' Recreates the TAG row: the row is deleted by its key and then inserted, so running this
    ''' again for the same line leaves a single row. The insert is attempted only if the delete
    ''' succeeded.
    ''' </summary>
    Private Function FncＴＡＧＴＲ_新規(ByVal Item As Data_M) As Boolean
        FncＴＡＧＴＲ_新規 = True

        Dim strSQL As String

        strSQL = ""

        'Ｋey項目設定
        Call subTAGTR_KEY_SET(Item)

        With mobjTagtr

            .subTAG_Delete_SQL(strSQL)

            If .FncSQL_write_Exec_No(strSQL) Then

                '現在の値の初期化

                .subTAG_Clear_All()

                ' Under Option Strict Off, the eight-digit date string and the six-digit time
                ' string convert implicitly to the numeric fields.
                .mobjcommDB.mintSYSDATE = Format(Now, "yyyyMMdd")      '現在の日付
                .mobjcommDB.mintSYSDATE_Time = Format(Now, "HHmmss")   '現在の時刻

                Call subTAGTR_ITEM_SET(Item)

                .mintTNMTNO = mintTNMTNO
                .mstrPGMID = mstrPGMID

                .subTAG_Insert_SQL(strSQL)
                If .FncSQL_write_Exec_No(strSQL) Then

                    mintTagTR_Add = mintTagTR_Add + 1
                Else
                    '新規登録処理エラー
                    FncＴＡＧＴＲ_新規 = False
                End If
            Else
                '削除処理エラー
                FncＴＡＧＴＲ_新規 = False
            End If

        End With

    End Function
    ''' <summary>
    ''' Updates the existing TAG row in place; the row is located through the _N search keys set by
    ''' subTAGTR_KEY_SET, and the change counter advances only on success.
    ''' </summary>
    Private Function FncＴＡＧＴＲ_変更(ByVal Item As Data_M) As Boolean
        FncＴＡＧＴＲ_変更 = True

        Dim strSQL As String

        strSQL = ""

        'Key項目設定
        Call subTAGTR_KEY_SET(Item)

        With mobjTagtr

            .subTAG_Clear_All()

            .mobjcommDB.mintSYSDATE = Format(Now, "yyyyMMdd")      '現在の日付
            .mobjcommDB.mintSYSDATE_Time = Format(Now, "HHmmss")   '現在の時刻

            Call subTAGTR_ITEM_SET(Item)

            .mintTNMTNO = mintTNMTNO
            .mstrPGMID = mstrPGMID

            .subTAG_UpDate_SQL(strSQL)
            If .FncSQL_write_Exec_No(strSQL) Then

                mintTagTR_Chg = mintTagTR_Chg + 1
            Else
                '変更登録処理エラー
                FncＴＡＧＴＲ_変更 = False
            End If
        End With

    End Function
    ''' <summary>
    ''' Sets both the search keys (_N) that locate the existing row and the key values to be
    ''' written; both come from the same slip fields, so an update leaves the key unchanged.
    ''' </summary>
    Private Sub subTAGTR_KEY_SET(ByVal Item As Data_M)

        With mobjTagtr
            'Key項目セット
            .mintS_DATE_N = mudtKey.intS_DATE       'mintS_DATE_N       :検索日付
            .mintTENPO_N = mudtKey.intTENPO         'mintTENPO_N        :検索店舗
            .mintDENPNO_N = 36                      'mintDENPNO_N       :検索伝票№
            .mintKUBN_N = mudtKey.intKUBN           'mintKUBN_N         :検索仕入レコード区分
            .mintSIIRE_N = mudtKey.intSIIRE         'mintSIIRE_N        :検索取引先
            .mintDENP_N = mudtKey.intDENP           'mintDENP_N         :検索仕入伝票№
            .mintSEQ_N = mudtKey.intSEQ             'mintSEQ_N          :検索伝票内連番

            .mintKAISYA = mintKaisya                'mintKAISYA         :仕入れ会社
            .mintS_DATE = mudtKey.intS_DATE         'mintS_DATE         :仕入れ日付
            .mintTENPO = mudtKey.intTENPO           'mintTENPO          :仕入れ店舗
            .mintDENPNO = 36                        'mintDENPNO         :伝票№
            .mintKUBN = mudtKey.intKUBN             'mintKUBN           :仕入レコード区分
            .mintSIIRE = mudtKey.intSIIRE           'mintSIIRE          :取引先
            .mintDENP = mudtKey.intDENP             'mintDENP           :仕入伝票№
            .mintSEQ = mudtKey.intSEQ               'mintSEQ            :伝票内連番
            .mintGYO = Item.intGYO                  'mintGYO            :行No
            .mintMGYO = Item.intMGyo                'mintMGyo           :Mate行No
        End With
    End Sub


    ''' <summary>
    ''' Fills only element 0 of mudtTAGTR. gblnUseDataTanto chooses the class-level operator over
    ''' the row's own operator, and intNFLAG = 1 replaces the four sales and cost amounts with the
    ''' NN values.
    ''' </summary>
    Private Sub subTAGTR_ITEM_SET(ByVal Item As Data_M)

        With mobjTagtr

            Dim lngCNT As Integer

            lngCNT = 0

            .mudtTAGTR(lngCNT).mintLABELNO = Item.intLABELNO            'mintLABELNO        :ラベルＮｏ
            .mudtTAGTR(lngCNT).mintNDATE = Item.intNDATE                'mintNDATE          :入荷日付
            If gblnUseDataTanto Then
                .mudtTAGTR(lngCNT).mlngTANTO = mlngTANTO                    'mlngTANTO          :担当者
            Else
                .mudtTAGTR(lngCNT).mlngTANTO = Item.lngTANTO                '担当者
            End If
            .mudtTAGTR(lngCNT).mintITAK = Item.intITAK                  'mintITAK           :対象［委託　直営］
            .mudtTAGTR(lngCNT).mintMaker = Item.intMAKER                'mintMaker          :商品ベンダー
            .mudtTAGTR(lngCNT).mintBUMON = Item.intBUMON                'mintBUMON          :売上部門
            .mudtTAGTR(lngCNT).mstrBUMONNm = Item.strBUMONNM            'mstrBUMONNm        :売上部門名
            .mudtTAGTR(lngCNT).mlngJAN = Item.lngJAN                    'mlngJAN            :JANコード
            .mudtTAGTR(lngCNT).mstrJANNM = Item.strNAME                 'mstrJANNM          :JAN名称
            .mudtTAGTR(lngCNT).mintTOKUBAI = Item.intTOKUBAI            'mintTOKUBAI        :特売対象
            .mudtTAGTR(lngCNT).mdecKOSU = Item.decTAGKOSU              'mdecKOSU           :個数
            .mudtTAGTR(lngCNT).mdecUKIN = Item.decUKIN                   'mdecUKIN           :売上金額
            .mudtTAGTR(lngCNT).mdecUKINS = Item.decUKINS                 'mdecUKINS          :売上数量
            .mudtTAGTR(lngCNT).mdecDKIN = Item.decDKIN                   'mdecDKIN           :仕入金額
            .mudtTAGTR(lngCNT).mdecDKINS = Item.decDKINS                 'mdecDKINS          :仕入数量
            .mudtTAGTR(lngCNT).mstrHINBAN = Item.strHINBAN              'mstrHINBAN         :品番
            .mudtTAGTR(lngCNT).mintCOLONO = Item.intCOLONO              'mintCOLONO         :カラーコード
            .mudtTAGTR(lngCNT).mstrCOLONM = Item.strCOLONAME            'mstrCOLONM         :カラー名
            .mudtTAGTR(lngCNT).mintSIZENO = Item.intSIZENO              'mintSIZENO         :サイズコード
            .mudtTAGTR(lngCNT).mstrSIZENM = Item.strSIZENAME            'mstrSIZENM         :サイズ名
            .mudtTAGTR(lngCNT).mintKISETU = Item.intKISETU              'mintKISETU         :季節
            .mudtTAGTR(lngCNT).mstrMEMO1 = mudtT.strMEMO               'mstrMEMO1          :備考１
            .mudtTAGTR(lngCNT).mstrMEMO2 = " "                          'mstrMEMO2          :備考２

            .mudtTAGTR(lngCNT).mstrKISETUNM = Item.strKISETUNM          'mstrKISETUNM       :季節名称
            .mudtTAGTR(lngCNT).mstrHINKUBNNM = Item.strHINKUBNNM        'mstrHINKUBNNM      :品区分名
            .mudtTAGTR(lngCNT).mintCM1 = Item.intCM1                    'mintCM1            :素材表示区分
            .mudtTAGTR(lngCNT).mintCM2 = Item.intCM2                    'mintCM2            :国内外区分
            .mudtTAGTR(lngCNT).mdecTEIKA = Item.decTAGTEIKA            'mdecTEIKA          :定価()

            If Item.intNFLAG = 1 Then
                .mudtTAGTR(lngCNT).mdecUKIN = Item.decNNUKIN                   'mdecUKIN           :売上金額
                .mudtTAGTR(lngCNT).mdecUKINS = Item.decNNUKINS                 'mdecUKINS          :売上数量
                .mudtTAGTR(lngCNT).mdecDKIN = Item.decNNDKIN                   'mdecDKIN           :仕入金額
                .mudtTAGTR(lngCNT).mdecDKINS = Item.decNNDKINS                 'mdecDKINS          :仕入数量
            End If

        End With

    End Sub

    Private Function Fnc発注タグ削除(ByVal Item As Data_M) As Boolean
        Fnc発注タグ削除 = True

    End Function

    ''' <summary>
    ''' Returns True only if a one-row SELECT of CM1 from TAGTR runs without an exception; any
    ''' exception is swallowed and the result stays False.
    ''' </summary>
    Private Function FncTAGTR_CM_Check() As Boolean
        FncTAGTR_CM_Check = False

        Dim strSQL As String

        strSQL = " SELECT CM1 FROM TAGTR WHERE ROWNUM = 1 "

        Try
            With mcmdMate
                .CommandText = strSQL
                .Connection = mcnnMate
            End With

            mdrdMate = mcmdMate.ExecuteReader()
            mdrdMate.Close()

            FncTAGTR_CM_Check = True
        Catch oExcept As Exception

        End Try

    End Function
    ''' <summary>
    ''' Only builds the statement into mstrSQL and does not run it. It sets SENDFLAG to intSet on
    ''' the company's active SITZM rows of the listed kinds that currently hold intWhere, for one
    ''' date, supplier and sequence.
    ''' </summary>
    Public Sub SubSendFlag_Set_TZ0382_Sql(ByVal intWhere As Integer, ByVal intSet As Integer, ByVal intSDATE As Integer, ByVal intSIIRE As Integer, ByVal intSEQ As Integer)

        mstrSQL = ""


        mstrSQL = " UPDATE SITZM SET "
        mstrSQL = mstrSQL & "  SENDFLAG     = " & intSet

        mstrSQL = mstrSQL & " WHERE "
        mstrSQL = mstrSQL & "       KAISYA   = " & mintKaisya

        mstrSQL = mstrSQL & "   AND KUBN  IN( 1,2,3,11,12 )"
        mstrSQL = mstrSQL & "   AND MKUBN IN( 0,1 ) "
        mstrSQL = mstrSQL & "   AND DELDATE  = 0 "
        mstrSQL = mstrSQL & "   AND SENDFLAG = " & intWhere
        mstrSQL = mstrSQL & "   AND S_DATE = " & intSDATE
        mstrSQL = mstrSQL & "   AND SIIRE  = " & intSIIRE
        mstrSQL = mstrSQL & "   AND SEQ    = " & intSEQ


    End Sub
    ''' <summary>
    ''' Runs the SENDFLAG update on every matching active SITZM row of the company within mtrnOracle
    ''' and returns the number of rows changed, 0 when none match, or -1 on an exception.
    ''' </summary>
    Function FncSend_Flag_Set1(ByVal intWhere As Integer, ByVal intset As Integer, ByVal blnAuto As Boolean) As Integer
        FncSend_Flag_Set1 = -1

        mstrSQL = " UPDATE SITZM SET "
        mstrSQL = mstrSQL & "  SENDFLAG     = " & intset

        mstrSQL = mstrSQL & " WHERE "
        mstrSQL = mstrSQL & "       KAISYA   = " & mintKaisya

        mstrSQL = mstrSQL & "   AND KUBN  IN( 1,2,3,11,12 )"
        mstrSQL = mstrSQL & "   AND MKUBN IN( 0,1 ) "
        mstrSQL = mstrSQL & "   AND DELDATE  = 0 "
        mstrSQL = mstrSQL & "   AND SENDFLAG = " & intWhere

        Try

            ' The command joins mtrnOracle, so the change stays uncommitted until the owner of
            ' that transaction commits it.
            mcmdMate.Transaction = mtrnOracle

            With mcmdMate
                .CommandType = CommandType.Text
                .Connection = mcnnMate
                .CommandText = mstrSQL
            End With

            FncSend_Flag_Set1 = mcmdMate.ExecuteNonQuery()

        Catch ex As Exception

            ' On an exception the whole shared transaction is rolled back, not just this
            ' statement. blnAuto then chooses between the plain log and the error log, and both
            ' record the SQL text.
            mtrnOracle.Rollback()

            If blnAuto = True Then
                mobjcommDB.psbログ出力(mstrSQL)

            Else
                mobjcommDB.psbログ出力ERR(C_PGMID, mstrSQL, Nothing)

            End If
            FncSend_Flag_Set1 = -1

        End Try

    End Function

End Class
