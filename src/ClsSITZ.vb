' Keeps the shared state and helpers for posting purchase data to Oracle: one connection, a set of
' helper objects for product, stock, move, sales and master tables, and key, line-array and
' counter fields. Sub初期設定 must run after the connection and mudtKey are set. It points every
' helper at the same connection and mobjcommDB, resets the counters, and loads switches from the
' other-name master and from two table probes. FncAll_原価変更処理 then pushes a new cost for one JAN
' through stock, purchase lines and their totals, moves, sales and the product master, in that
' order, and stops at the first failure. Most SQL is built as text in mstrSQL just before an
' execute helper is called.
Option Strict Off
Option Explicit On

Imports System.Data.OracleClient

Partial Public Class ClsSITZ

    ''' <summary>
    ''' The one connection for the whole class; Sub初期設定 sets each helper object's mcnnMate to this
    ''' same instance, so all their work goes through it.
    ''' </summary>
    Public mcnnMate As New OracleConnection

    ''' <summary>
    ''' Common database helper. It supplies the Xml初期設定 settings, the system date and time, and the
    ''' monitor sequence, and Sub初期設定 hands it to every other helper.
    ''' </summary>
    Public mobjcommDB As New clsCommDB.mclsCommDB
    Public mobjSyohn As New clsSYOHN.mclsSYOHN
    Public mobjHinban As New clsHINBAN.mclsHINBAN
    Public mobjTagtr As New clsTAGTR.mclsTAGTR
    Public mobjBunpai As New clsBUNPAI.mclsBUNPAI
    Public mobjZAIT As New clsZAITZ.mclsZAITZ
    Public mobjIdot As New clsIDOT.ClsIDOT
    Public mobjUrtz As New clsURTZ.ClsURTZ
    Public mobjLastSiire As New ClsLASTSIIRE.mclsLastSiire
    Public mobjSname As New clsSNAME.mclsSNAME
    Public mobjTenpo As New clsTENPO.mclsTENPO

    Public mintKaisya As Integer
    Public mintGyo As Integer
    Public mstrPGMID As String '20090812
    Public mintM_Raed_Max As Integer    'MO Table Read MAX Gyo
    Public mintM_udt_Max As Integer     'MO Table CUD    MAX Gyo
    Public mintMB_udt_Max As Integer    'MO Table CUD    MAX Gyo   '輸入時'   2008/06/24
    Public mintMBD_udt_Max As Integer   'MO Table CUD    MAX Gyo   '輸入時'   2008/06/24

    Public mblnMoniter As Boolean       'モニター実行時にTrueとしてMoniter用テーブル(SIRTZ)のUpdateをする。
    Public mintMoniterSEQ As Integer
    Public mlngTANTO As Long
    Public mintTNMTNO As Integer

    Public mudtM() As Data_M
    Public mudtMB() As Data_M
    Public mudtMBD() As Data_M

    Public mudtT As Data_T

    '2011.04.15 (S定番単価不一致データ修正)---
    '仕入れは、発注訂正からも発生するので、キーは、S_DATEは要らなくなる。
    '発注JANのKEYで、Updateすることになる。
    '2011.04.15 (e定番単価不一致データ修正)---
    Public mudtKey As Data_Key

    Public blnKey_New As Boolean = False
    Public mudtKey_New As Data_Key

    Public mudtMD() As Data_D
    Public mintMD_udt_Max As Integer

    Public mintKeyT_Raed_Max As Integer 'SITRT Table Read MAX Gyo
    Public mintKeyT_udt_Max As Integer       'SITRT Table UPD    MAX Gyo
    Public mudtKeyT() As Data_KeyT

    ''' <summary>
    ''' Date as a yyyyMMdd integer and time as an HHmmss integer. Sub初期設定 fills them from
    ''' mobjcommDB, and FncAll_原価変更処理 refreshes them from the local clock.
    ''' </summary>
    Public mintSysDate As Integer
    Public mintSystime As Integer

    '-------- その他名マスタのKEYを読込む為 2014/03/07 ------------Start
    Public gintInsert_Gyo_Type As Integer = 0
    ''' <summary>
    ''' Lower and upper bounds in pairs; each default spans the full width of its field: 0 to 99999
    ''' for store, 0 to 99999999 for the two eight-digit dates, and 0 to 999999 for supplier.
    ''' </summary>
    Public gintTenpo_S As Integer = 0
    Public gintTenpo_E As Integer = 99999
    Public gintSDate_S As Integer = 0
    Public gintSDate_E As Integer = 99999999
    Public gintDDate_S As Integer = 0
    Public gintDDate_E As Integer = 99999999
    Public gintSIIRE_S As Integer = 0
    Public gintSIIRE_E As Integer = 999999
    Public gblnITAK_UToS As Boolean = False
    '-------- その他名マスタのKEYを読込む為 2014/03/07 ------------End

    '(発注書ﾃﾞｰﾀ取込時)
    Public gblnUseDataTanto As Boolean = False

    Public mstrSQL As String
    Private mdrdMate As OracleDataReader
    Private ndrdMate As OracleDataReader
    ''' <summary>
    ''' One command object shared by both probe functions; each sets CommandText and Connection
    ''' again before it runs.
    ''' </summary>
    Private mcmdMate As New OracleCommand
    Public mtrnOracle As OracleTransaction
    Private mintIns_Co As Integer
    Private mintUpd_Co As Integer
    Private mintDel_Co As Integer
    Private mintLast_GYO As Integer
    Private mintMax As Integer
    ''' <summary>
    ''' Declared with upper bound 9999, so it holds 10000 slots, indices 0 through 9999.
    ''' </summary>
    Private mintudtGyo(9999) As Integer
    ''' <summary>
    ''' Sign applied to the KKEI, KKEIS, KKEIN and PKEIN values that Fnc仕入_原価変更処理 writes. Only
    ''' subSign_Check sets it, so subSign_Check must run for the current mudtKey first.
    ''' </summary>
    Private mintSign As Integer

    ''' <summary>
    ''' Derives mintSign from the kind in mudtKey. Kinds 2, 3, 4 and 12 give -1 and every other kind
    ''' gives 1. For example, kind 12 gives -1 and kind 1 gives 1.
    ''' </summary>
    Private Sub subSign_Check()
        Select Case mudtKey.intKUBN
            Case 2, 3, 4, 12
                mintSign = -1
            Case Else
                mintSign = 1
        End Select
    End Sub

    '000000000000000000000000000000000000000000000000000000000000000000000000000000000
    '商品関連データのカウント
    '000000000000000000000000000000000000000000000000000000000000000000000000000000000
    Private mintSyohn_Add As Integer
    Private mintSyohn_Chg As Integer
    Private mintSyohn_Del As Integer
    Private mintHinban_Add As Integer
    Private mintHinban_Chg As Integer
    Private mintHinban_del As Integer
    Private mintTagTR_Add As Integer
    Private mintTagTR_Chg As Integer
    Private mintTagTR_Del As Integer
    Private mintBunpaiTR_Add As Integer
    Private mintBunpaiTR_Chg As Integer
    Private mintBunpaiTR_Del As Integer
    Private mintHacyu_Chg As Integer
    Private mintAll_TR_Chg As Integer
    Private mintMate As Integer
    Private mint分配 As Integer
    Private mintZaikoUp As Integer
    ''' <summary>
    ''' Company code taken from the mobjcommDB settings and used for the store and other-name master
    ''' lookups. It is separate from mintKaisya, which the cost-change SQL filters on.
    ''' </summary>
    Private gintini会社 As Integer
    Private mintSyohnTenpoLock As Integer
    ''' <summary>
    ''' Public, unlike the field above it. Both are loaded in one lookup of other-name key 999/40,
    ''' this one from VALUE2.
    ''' </summary>
    Public mintSyohnTenpoLock_Zaiko As Integer
    Private mbln単価対応値引 As Boolean
    Private mintNDATE_To_SSDATE As Integer
    Private mintNDATE_Set As Integer        '仕入締日よりも優先されるセットマスタ
    Private blnTAGTR_CM As Boolean = False  ' CMの定価確認
    Private mbln為替 As Boolean = False     '為替対応として、SITZN,SITZT,SIPRN,SIPRTの項目追加
    Private mintTENPO_TanaDate As Integer

    ''' <summary>
    ''' Must be called once the connection is open and mudtKey.intTENPO is set. It wires the
    ''' helpers, reads the store's stocktake date, clears the counters, takes the system date and
    ''' monitor sequence, and loads the switches that later steps read.
    ''' </summary>
    Public Sub Sub初期設定()
        '空調・保安等の場合の指標'
        mintMate = mobjcommDB.Xml初期設定.XmlMATE
        '発注・仕入分配するか'
        mint分配 = mobjcommDB.Xml初期設定.Xml発仕分配

        'OBJECTの設定'
        mobjSyohn.mcnnMate = mcnnMate : mobjSyohn.mobjcommDB = mobjcommDB
        mobjHinban.mcnnMate = mcnnMate : mobjHinban.mobjcommDB = mobjcommDB
        mobjTagtr.mcnnMate = mcnnMate : mobjTagtr.mobjcommDB = mobjcommDB
        mobjBunpai.mcnnMate = mcnnMate : mobjBunpai.mobjcommDB = mobjcommDB
        mobjZAIT.mcnnMate = mcnnMate : mobjZAIT.mobjcommDB = mobjcommDB
        mobjIdot.mcnnMate = mcnnMate : mobjIdot.mobjcommDB = mobjcommDB
        mobjUrtz.mcnnMate = mcnnMate : mobjUrtz.mobjcommDB = mobjcommDB
        mobjLastSiire.mcnnMate = mcnnMate : mobjLastSiire.mobjcommDB = mobjcommDB
        mobjSname.mcnnMate = mcnnMate : mobjSname.mobjcommDB = mobjcommDB
        gintini会社 = mobjcommDB.Xml初期設定.Xml会社
        mobjTenpo.mcnnMate = mcnnMate : mobjTenpo.mobjcommDB = mobjcommDB
        mintTENPO_TanaDate = 0
        ' Looks up the store in mudtKey.intTENPO for company gintini会社. If the lookup fails,
        ' mintTENPO_TanaDate keeps the 0 set just above.
        With mobjTenpo
            ReDim .mudtTENPO(0)
            .mudtTENPO(0).mintKAISYA = gintini会社
            .mudtTENPO(0).mintCD = mudtKey.intTENPO
            If .fnc店舗_get Then
                mintTENPO_TanaDate = .mudtTENPO(0).mintTANA_DATE
            End If
        End With

        '--------商品関連データのカウント'
        mintSyohn_Add = 0
        mintSyohn_Chg = 0
        mintSyohn_Del = 0
        mintHinban_Add = 0
        mintHinban_Chg = 0
        mintHinban_del = 0
        mintTagTR_Add = 0
        mintTagTR_Chg = 0
        mintTagTR_Del = 0
        mintBunpaiTR_Add = 0
        mintBunpaiTR_Chg = 0
        mintBunpaiTR_Del = 0
        mintHacyu_Chg = 0
        mintBunpaiTR_Add = 0
        mintAll_TR_Chg = 0

        'システムDATE & モニター用SEQの取得'
        Call mobjcommDB.pfcGetSysdate()
        mintSysDate = mobjcommDB.mintSYSDATE
        mintSystime = mobjcommDB.mintSYSDATE_Time

        '2009.01.13 追加分'
        Call mobjcommDB.pfcGetSirtzSEQ_888()
        mintMoniterSEQ = mobjcommDB.mintSirtzSEQ_888

        mintIns_Co = 0
        mintUpd_Co = 0
        mintDel_Co = 0
        mintZaikoUp = 0

        ' Other-name key 999/25. When found, VALUE1 becomes mintZaikoUp; otherwise the 0 set above
        ' stays. Convert.ToInt32 rounds a decimal to the nearest even integer, so 2.5 would give
        ' 2.
        With mobjSname
            .mudtSNAME(0).mintKAISYA = gintini会社   '会社
            .mudtSNAME(0).mintMAIN = 999        '主キー
            .mudtSNAME(0).mlngSUB = 25        '従キー
            If .fncその他名_get() = True Then
                mintZaikoUp = Convert.ToInt32(.mudtSNAME(0).mdecVALUE1)
            End If
        End With
        ' Both fields are reset before the 999/40 lookup, so a missing row leaves each at 0 rather
        ' than a value from an earlier run.
        mintSyohnTenpoLock = 0
        mintSyohnTenpoLock_Zaiko = 0
        With mobjSname
            .mudtSNAME(0).mintKAISYA = gintini会社   '会社
            .mudtSNAME(0).mintMAIN = 999        '主キー
            .mudtSNAME(0).mlngSUB = 40        '従キー
            If .fncその他名_get() = True Then
                mintSyohnTenpoLock = Convert.ToInt32(.mudtSNAME(0).mdecVALUE1)
                mintSyohnTenpoLock_Zaiko = Convert.ToInt32(.mudtSNAME(0).mdecVALUE2)
            End If
        End With

        '単価対応'
        mbln単価対応値引 = Fnc単価対応値引_Check()
        mintNDATE_To_SSDATE = 0
        With mobjSname
            .mudtSNAME(0).mintKAISYA = gintini会社   '会社
            .mudtSNAME(0).mintMAIN = 999        '主キー
            .mudtSNAME(0).mlngSUB = 66        '従キー
            If .fncその他名_get() = True Then
                mintNDATE_To_SSDATE = Convert.ToInt32(.mudtSNAME(0).mdecVALUE1)
            End If
        End With
        'セットマスタが仕入れ締日よりも優先されるか'
        mintNDATE_Set = 0
        With mobjSname
            .mudtSNAME(0).mintKAISYA = gintini会社   '会社
            .mudtSNAME(0).mintMAIN = 999        '主キー
            .mudtSNAME(0).mlngSUB = 71        '従キー
            If .fncその他名_get() = True Then
                mintNDATE_Set = Convert.ToInt32(.mudtSNAME(0).mdecVALUE1)
            End If
        End With
        'CM定価は常に上代
        mobjTagtr.SubTAGTR_CMTEIKA_Check()
        ' True only when every column listed in Fnc為替_Check can be queried.
        mbln為替 = Fnc為替_Check()
    End Sub

    ''' <summary>
    ''' Probe: runs a one-row query on SITZN and closes the reader. Any exception, such as the table
    ''' not existing, is swallowed and leaves the result False.
    ''' </summary>
    Private Function Fnc単価対応値引_Check() As Boolean
        Fnc単価対応値引_Check = False
        Dim strSQL As String = " SELECT KAISYA FROM SITZN WHERE ROWNUM = 1 "
        Try
            With mcmdMate
                .CommandText = strSQL
                .Connection = mcnnMate
            End With
            mdrdMate = mcmdMate.ExecuteReader()
            mdrdMate.Close()
            Fnc単価対応値引_Check = True
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Probe: the four tables are cross-joined and limited to one row, so the statement fails, and
    ''' the result stays False, if any listed column or table is absent. An empty table still yields
    ''' True, because the reader is only opened and closed.
    ''' </summary>
    Private Function Fnc為替_Check() As Boolean
        Fnc為替_Check = False
        Dim strSQL As String = "" _
        & "  select A.WDKIN, A.SENDFLAG, B.EXCODE, B.EXDATE, B.EXRATE, B.NDATE, B.ODATE" _
        & "      , C.WDKIN,             D.EXCODE, D.EXDATE, D.EXRATE, D.NDATE, D.ODATE" _
        & " from SITZM A, SITZT B, SIPRM C, SIPRT D where ROWNUM = 1 "


        Try
            With mcmdMate
                .CommandText = strSQL
                .Connection = mcnnMate
            End With
            mdrdMate = mcmdMate.ExecuteReader()
            mdrdMate.Close()
            Fnc為替_Check = True
        Catch ex As Exception
        End Try
    End Function

    Shared Sub New()
        ' .NET has Shift_JIS, which Fncバイトカット uses, only once the code-page encodings are registered.
        System.Text.Encoding.RegisterProvider(System.Text.CodePagesEncodingProvider.Instance)
    End Sub

    ''' <summary>
    ''' Cuts a string so that its Shift_JIS form fits in intBYTE bytes. A string already within the
    ''' limit comes back unchanged; a longer one is encoded, decoded from its first intBYTE bytes,
    ''' and shortened by one more byte when that decoded text ends in "・".
    ''' </summary>
    Private Function Fncバイトカット(ByVal strDATA As String, _
                                     ByVal intBYTE As Integer) As String

        Dim intLen As Integer
        Dim b As System.Text.Encoding
        Dim bBuff() As Byte
        Dim strDATA_Cat As String = ""


        b = System.Text.Encoding.GetEncoding("Shift_JIS")

        ' In VB, comparing a string to Nothing with = also matches "", so both null and empty
        ' input return "".
        If strDATA = Nothing Then
        Else
            intLen = b.GetByteCount(strDATA)

            If intLen <= intBYTE Then
                strDATA_Cat = strDATA
            Else
                'バイト配列に変換
                bBuff = b.GetBytes(strDATA)
                '指定バイト数で文字に
                strDATA_Cat = b.GetString(bBuff, 0, intBYTE)
                ' Example: three full-width characters take 6 bytes. With intBYTE 5, the cut falls
                ' inside the third character; if the decoded text then ends in "・", only the first
                ' 4 bytes are decoded.
                If strDATA_Cat.EndsWith("・") Then
                    strDATA_Cat = b.GetString(bBuff, 0, intBYTE - 1)
                End If
            End If
        End If

        Return strDATA_Cat

    End Function

    '555555555555555555555555555555555555555555555555555555555555555555555555555555555
    'すべてに移動・売上の原単価を変更する
    '555555555555555555555555555555555555555555555555555555555555555555555555555555555
    Private Function FncAll_原価変更処理(ByVal Item As Data_M) As Boolean
        ' Starts at True, so a JAN of 0 or less returns True with nothing changed.
        FncAll_原価変更処理 = True

        ' With Option Strict Off, the formatted strings convert to integers. For example, 14:05:09
        ' becomes 140509, and all five steps stamp that same date and time.
        mintSysDate = Format(Now, "yyyyMMdd")
        mintSystime = Format(Now, "HHmmss")
        ' The five steps run in a fixed order, each only if the one before returned True.
        ' mintAll_TR_Chg grows only when all five succeed; any failure returns False and skips the
        ' steps after it.
        If Item.lngJAN > 0 Then
            If Fnc在庫_原価変更処理(Item) = True Then
                If Fnc仕入_原価変更処理(Item) = True Then
                    If Fnc移動_原価変更処理(Item) = True Then
                        If Fnc売上_原価変更処理(Item) = True Then
                            If Fnc商品_原価変更処理(Item) = True Then
                                mintAll_TR_Chg = mintAll_TR_Chg + 1
                            Else
                                FncAll_原価変更処理 = False
                            End If
                        Else
                            FncAll_原価変更処理 = False
                        End If
                    Else
                        FncAll_原価変更処理 = False
                    End If
                Else
                    FncAll_原価変更処理 = False
                End If
            Else
                FncAll_原価変更処理 = False
            End If
        End If

    End Function
    '555555555555555555555555555555555555555555555555555555555555555555555555555555555
    '予定在庫の原単価を変更する
    '555555555555555555555555555555555555555555555555555555555555555555555555555555555
    Private Function Fnc在庫_原価変更処理(ByVal Item As Data_M) As Boolean
        ' Hands the company and JAN to the stock helper, then lets its result replace the initial
        ' True. Only DKIN and DKINS are passed; the move and sales steps do the same.
        Fnc在庫_原価変更処理 = True
        With mobjZAIT
            .mintZKAISYA = mintKaisya
            .mlngZJAN = Item.lngJAN
            Fnc在庫_原価変更処理 = .Fnc在庫_原価変更処理(mintSysDate, mintSystime, Item.decDKIN, Item.decDKINS)

        End With

    End Function

    '555555555555555555555555555555555555555555555555555555555555555555555555555555555
    '仕入の原単価を変更する
    '555555555555555555555555555555555555555555555555555555555555555555555555555555555
    Private Function Fnc仕入_原価変更処理(ByVal Item As Data_M) As Boolean
        ' Rewrites every SITZM line for this company and JAN, whatever its date, store or slip.
        ' The DKEI columns are recomputed in SQL as KOSU times the new unit price.
        Fnc仕入_原価変更処理 = True
        mstrSQL = ""
        mstrSQL = mstrSQL + " UPDATE SITZM SET "
        mstrSQL = mstrSQL + "   DKIN   = " & Item.decDKIN
        mstrSQL = mstrSQL + "  ,DKINS  = " & Item.decDKINS
        mstrSQL = mstrSQL + "  ,DKINN  = " & Item.decDKINN
        mstrSQL = mstrSQL + "  ,DKEI   = KOSU  * " & Item.decDKIN
        mstrSQL = mstrSQL + "  ,DKEIS  = KOSU  * " & Item.decDKINS
        mstrSQL = mstrSQL + "  ,DKEIN  = KOSU  * " & Item.decDKINN
        ' Amounts are multiplied by mintSign before being written. For example, decKKEI 1200 under
        ' kind 3 (sign -1) is stored as -1200.
        mstrSQL = mstrSQL + "  ,KKEI   = " & Item.decKKEI * mintSign
        mstrSQL = mstrSQL + "  ,KKEIS  = " & Item.decKKEIS * mintSign
        mstrSQL = mstrSQL + "  ,KKEIN  = " & Item.decKKEIN * mintSign
        mstrSQL = mstrSQL + "  ,PKEIN  = " & Item.decPKEIN * mintSign
        mstrSQL = mstrSQL + "  ,HENDATE    = " & mintSysDate
        mstrSQL = mstrSQL + "  ,KOSDATE    = " & mintSysDate
        mstrSQL = mstrSQL + "  ,KOSTIME    = " & mintSystime

        mstrSQL = mstrSQL + " WHERE "
        mstrSQL = mstrSQL + "       KAISYA = " & mintKaisya
        mstrSQL = mstrSQL + "   AND JAN    = " & Item.lngJAN
        ' The header totals are recomputed only after the line update succeeds, so they are summed
        ' from the new line values.
        If FncSQL_Write_Exec() = True Then
            Fnc仕入_原価変更処理 = Fnc仕入合計_原価変更処理(Item.lngJAN)
        Else
            Fnc仕入_原価変更処理 = False
        End If
    End Function
    '555555555555555555555555555555555555555555555555555555555555555555555555555555555
    '仕入の合計原単価を変更する
    '555555555555555555555555555555555555555555555555555555555555555555555555555555555
    Private Function Fnc仕入合計_原価変更処理(ByVal lngJAN As Long) As Boolean
        ' For each SITZT header keyed by KAISYA, S_DATE, TENPO and SEQ that has at least one SITZM
        ' line with this JAN, sets its totals to sums over all of that header's lines, not just
        ' this JAN's. SZEI_TAISYO_K sums KKEI only where TAXKUBN is 0; NVL makes missing amounts
        ' count as 0.
        Fnc仕入合計_原価変更処理 = True
        mstrSQL = ""

        mstrSQL = mstrSQL + " UPDATE SITZT T  SET   "
        mstrSQL = mstrSQL + "      (TDKEI,TDKEIS,TDKEIN,TKKEI,TKKEIS,TKKEIN,TPKEIN,SZEI_TAISYO_K) =  "
        mstrSQL = mstrSQL + "        ( SELECT  "
        mstrSQL = mstrSQL + "           SUM(NVL(DKEI  ,0 )) AS  ADKEI  "
        mstrSQL = mstrSQL + "          ,SUM(NVL(DKEIS ,0 )) AS  ADKEIS  "
        mstrSQL = mstrSQL + "          ,SUM(NVL(DKEIN ,0 )) AS  ADKEIN  "
        mstrSQL = mstrSQL + "          ,SUM(NVL(KKEI  ,0 )) AS  AKKEI  "
        mstrSQL = mstrSQL + "          ,SUM(NVL(KKEIS ,0 )) AS  AKKEIS  "
        mstrSQL = mstrSQL + "          ,SUM(NVL(KKEIN ,0 )) AS  AKKEIN  "
        mstrSQL = mstrSQL + "          ,SUM(NVL(PKEIN ,0 )) AS  APKEIN  "
        mstrSQL = mstrSQL + "          ,SUM(DECODE(TAXKUBN ,0, NVL(KKEI  ,0 ),0)) AS  ATAISYO  "
        mstrSQL = mstrSQL + "         FROM  SITZM  A  "
        mstrSQL = mstrSQL + "          ,( select   "
        mstrSQL = mstrSQL + "                   Y.kaisya  as  Zkaisya  "
        mstrSQL = mstrSQL + "                  ,Y.s_date  as  Zsdate  "
        mstrSQL = mstrSQL + "                  ,Y.tenpo   as  Ztenpo  "
        mstrSQL = mstrSQL + "                  ,Y.seq     as  Zseq  "
        mstrSQL = mstrSQL + "            FROM  SITZM Y  "
        mstrSQL = mstrSQL + "           WHERE KAISYA = " & mintKaisya
        mstrSQL = mstrSQL + "             AND JAN =  " & lngJAN
        mstrSQL = mstrSQL + "           GROUP BY Y.KAISYA , Y.S_DATE , Y.TENPO , Y.SEQ ) Z   "
        mstrSQL = mstrSQL + "        WHERE  "
        mstrSQL = mstrSQL + "            A.KAISYA = Z.ZKAISYA  "
        mstrSQL = mstrSQL + "          AND A.S_DATE = Z.ZSDATE "
        mstrSQL = mstrSQL + "          AND A.TENPO  = Z.ZTENPO "
        mstrSQL = mstrSQL + "          AND A.SEQ    = Z.ZSEQ   "
        mstrSQL = mstrSQL + "          AND A.KAISYA = T.KAISYA "
        mstrSQL = mstrSQL + "          AND A.S_DATE = T.S_DATE "
        mstrSQL = mstrSQL + "          AND A.TENPO  = T.TENPO  "
        mstrSQL = mstrSQL + "          AND A.SEQ    = T.SEQ    "
        mstrSQL = mstrSQL + "        GROUP BY A.KAISYA , A.S_DATE , A.TENPO , A.SEQ  )  "
        ' The EXISTS limits the update to headers that contain the JAN. Without it, the correlated
        ' subquery would return no row for every other header and set its totals to NULL.
        mstrSQL = mstrSQL + " WHERE  EXISTS  ( SELECT 1 FROM    "
        mstrSQL = mstrSQL + "                    ( select   "
        mstrSQL = mstrSQL + "                         Y.kaisya  as  Zkaisya  "
        mstrSQL = mstrSQL + "                        ,Y.s_date  as  Zsdate  "
        mstrSQL = mstrSQL + "                        ,Y.tenpo   as  Ztenpo  "
        mstrSQL = mstrSQL + "                        ,Y.seq     as  Zseq  "
        mstrSQL = mstrSQL + "                        FROM  SITZM Y  "
        mstrSQL = mstrSQL + "                       WHERE KAISYA = " & mintKaisya
        mstrSQL = mstrSQL + "                         AND JAN = " & lngJAN
        mstrSQL = mstrSQL + "                       GROUP BY Y.KAISYA , Y.S_DATE , Y.TENPO , Y.SEQ ) Z   "
        mstrSQL = mstrSQL + "                    WHERE  T.KAISYA = Z.ZKAISYA  "
        mstrSQL = mstrSQL + "                      AND  T.S_DATE = Z.ZSDATE  "
        mstrSQL = mstrSQL + "                      AND  T.TENPO  = Z.ZTENPO  "
        mstrSQL = mstrSQL + "                      AND  T.SEQ    = Z.ZSEQ  "
        mstrSQL = mstrSQL + "                )  "
        Fnc仕入合計_原価変更処理 = FncSQL_Write_Exec()
    End Function

    '555555555555555555555555555555555555555555555555555555555555555555555555555555555
    '移動の原単価を変更する
    '555555555555555555555555555555555555555555555555555555555555555555555555555555555
    Private Function Fnc移動_原価変更処理(ByVal Item As Data_M) As Boolean
        ' Same pattern as the stock step, applied to the move helper with the company and JAN set
        ' first.
        Fnc移動_原価変更処理 = True

        With mobjIdot
            .mintKaisya = mintKaisya
            .mlngJAN = Item.lngJAN
            Fnc移動_原価変更処理 = .Fnc移動_原価変更処理(mintSysDate, mintSystime, Item.decDKIN, Item.decDKINS)
        End With

    End Function
    '555555555555555555555555555555555555555555555555555555555555555555555555555555555
    '売上の原単価を変更する
    '555555555555555555555555555555555555555555555555555555555555555555555555555555555
    Private Function Fnc売上_原価変更処理(ByVal Item As Data_M) As Boolean
        ' Same pattern applied to the sales helper.
        Fnc売上_原価変更処理 = True
        With mobjUrtz
            .mintKaisya = mintKaisya
            .mlngJAN = Item.lngJAN
            Fnc売上_原価変更処理 = .Fnc売上_原価変更処理(mintSysDate, mintSystime, Item.decDKIN, Item.decDKINS)

        End With

    End Function
    '555555555555555555555555555555555555555555555555555555555555555555555555555555555
    '商品の原単価を変更する
    'この処理を呼ぶ前にObjectの設定をしてください。
    '555555555555555555555555555555555555555555555555555555555555555555555555555555555
    Private Function Fnc商品_原価変更処理(ByVal Item As Data_M) As Boolean
        ' Needs mobjSyohn already wired to the connection by Sub初期設定.
        Fnc商品_原価変更処理 = True
        With mobjSyohn
            .mintKaisya = mintKaisya
            .mlngCd = Item.lngJAN
            ' Clearing the buffer first means only the four fields set from Item below carry
            ' values into the product update.
            .sub商品_Clear_All()
            .mudtSYOHN(0).mdecDKIN = Item.decDKIN
            .mudtSYOHN(0).mdecDKINS = Item.decDKINS
            .mudtSYOHN(0).mintGENKA = Item.intGENKA
            .mudtSYOHN(0).mintPRES = Item.intPRES   '2009/03/25 追加
            Fnc商品_原価変更処理 = .Fnc商品_原価変更処理(mintSysDate, mintSystime)
        End With
    End Function

    ''' <summary>
    ''' Write-only setter for gintInsert_Gyo_Type; the value can be set from outside but not read
    ''' back through the property.
    ''' </summary>
    Public WriteOnly Property PintInsert_Gyo_Type() As Integer
        Set(ByVal value As Integer)
            gintInsert_Gyo_Type = value
        End Set
    End Property

    Private Function FncSITZN_Data_Get(ByRef Item As Data_M) As Boolean
        ' Fills Item's N-prefixed fields from the single SITZN row that matches the full mudtKey
        ' plus Item's MKUBN and GYO. Item is passed ByRef, so the caller sees the values. If no
        ' row matches, Item is left as it was and the result stays True; only a failed read
        ' returns False.
        FncSITZN_Data_Get = True

        mstrSQL = ""
        mstrSQL = " SELECT "
        mstrSQL = mstrSQL + "   NVL(NKOSU   ,0 ) AS NKOSU   "
        mstrSQL = mstrSQL + "  ,NVL(NODKIN  ,0 ) AS NODKIN  "
        mstrSQL = mstrSQL + "  ,NVL(NODKINS ,0 ) AS NODKINS "
        mstrSQL = mstrSQL + "  ,NVL(NNDKIN  ,0 ) AS NNDKIN  "
        mstrSQL = mstrSQL + "  ,NVL(NNDKINS ,0 ) AS NNDKINS "
        mstrSQL = mstrSQL + "  ,NVL(NRITU   ,0 ) AS NRITU   "
        mstrSQL = mstrSQL + "  ,NVL(NOUKIN  ,0 ) AS NOUKIN  "
        mstrSQL = mstrSQL + "  ,NVL(NOUKINS ,0 ) AS NOUKINS "
        mstrSQL = mstrSQL + "  ,NVL(NNUKIN  ,0 ) AS NNUKIN  "
        mstrSQL = mstrSQL + "  ,NVL(NNUKINS ,0 ) AS NNUKINS "
        mstrSQL = mstrSQL + "  ,NVL(NRITUU  ,0 ) AS NRITUU  "

        mstrSQL = mstrSQL + " FROM SITZN "
        mstrSQL = mstrSQL + " WHERE "
        mstrSQL = mstrSQL + "       KAISYA = " & mintKaisya
        ' Only rows with DELDATE 0 or 99999999 count; any other DELDATE value excludes the row.
        mstrSQL = mstrSQL + "   AND ( DELDATE = 0 OR DELDATE = 99999999 )"
        mstrSQL = mstrSQL + "   AND S_DATE = " & mudtKey.intS_DATE
        mstrSQL = mstrSQL + "   AND TENPO  = " & mudtKey.intTENPO
        mstrSQL = mstrSQL + "   AND KUBN   = " & mudtKey.intKUBN
        mstrSQL = mstrSQL + "   AND SIIRE  = " & mudtKey.intSIIRE
        mstrSQL = mstrSQL + "   AND SEQ    = " & mudtKey.intSEQ
        mstrSQL = mstrSQL + "   AND DDATE  = " & mudtKey.intDDATE
        mstrSQL = mstrSQL + "   AND DENP   = " & mudtKey.intDENP
        mstrSQL = mstrSQL + "   AND MKUBN  = " & Item.intMKUBN
        mstrSQL = mstrSQL + "   AND GYO    = " & Item.intGYO

        ' The read goes through ndrdMate, not mdrdMate, which the probe functions use. The NVL
        ' wrappers turn NULLs into 0, so each assignment gets a number rather than DBNull.
        If fncSQL_Read_Exec_N() = True Then
            If ndrdMate.Read = True Then
                Item.decNKOSU = ndrdMate("NKOSU")
                Item.decNODKIN = ndrdMate("NODKIN")
                Item.decNODKINS = ndrdMate("NODKINS")
                Item.decNNDKIN = ndrdMate("NNDKIN")
                Item.decNNDKINS = ndrdMate("NNDKINS")
                Item.decNRITU = ndrdMate("NRITU")
                Item.decNOUKIN = ndrdMate("NOUKIN")
                Item.decNOUKINS = ndrdMate("NOUKINS")
                Item.decNNUKIN = ndrdMate("NNUKIN")
                Item.decNNUKINS = ndrdMate("NNUKINS")
                Item.decNRITUU = ndrdMate("NRITUU")
            End If
        Else
            FncSITZN_Data_Get = False
        End If
        ' Closes the reader whether or not a row was found. The Nothing check covers a read that
        ' never opened one.
        If Not ndrdMate Is Nothing Then ndrdMate.Close()
    End Function

    ''' <summary>
    ''' Fixed identifiers for the two tables, kept as class constants.
    ''' </summary>
    Private Const C_PGMID_M As String = "clsSITZM"       '　2016/05/23
    Private Const C_PGMID_T As String = "clsSITZT"       '　2016/05/23

End Class
