' Builds the text of SQL INSERT and UPDATE statements for the SITZT table into the shared field
' mstrSQL but does not run them, so a caller must execute the text after each build before the
' next build replaces it. Both methods take key values from mudtKey, amounts from mudtT, and
' operator, date, time and program values from other class members, all of which must be set
' first. Amounts are multiplied by mintSign before they are written, while codes, dates, keys, ZAN
' and DENPR are written as they stand. Option Strict Off lets the numbers be joined to the string
' by implicit conversion.
Option Strict Off
Option Explicit On

Imports System.Data.OracleClient

Partial Public Class ClsSITZ

    '伝票作成データ構造

    '-------------------------------------------------------------------------------
    ' 機能      : SQL文生成(支払伝票 挿入)
    '
    ' 返り値    : なし
    '
    ' 機能説明  :
    '
    ' 備考      :
    '-------------------------------------------------------------------------------
    Private Sub subMakeSQL_Insert_T_支払伝票(ByVal intGyo As Integer)

        ' Clearing first matters because every later line appends to mstrSQL, and a statement left
        ' from an earlier build would otherwise end up at the front.
        mstrSQL = ""
        ' The column list here and the values list after the values keyword are matched by
        ' position only. A column added, removed or moved in one list must be changed at the same
        ' place in the other, or values land in the wrong columns or the insert fails on a count
        ' mismatch.
        mstrSQL = mstrSQL & " INSERT   INTO  SITZT  ( "
        mstrSQL = mstrSQL & "  KAISYA    "       '//会社コード 
        mstrSQL = mstrSQL & " ,S_DATE    "       '//発生日付 
        mstrSQL = mstrSQL & " ,TENPO     "       '//店舗コード 
        mstrSQL = mstrSQL & " ,KUBN      "       '//区分
        mstrSQL = mstrSQL & " ,SIIRE     "       '//仕入先コード
        mstrSQL = mstrSQL & " ,SEQ       "       '//シーケンス
        mstrSQL = mstrSQL & " ,DDATE     "       '//伝票日付
        mstrSQL = mstrSQL & " ,DENP      "       '//伝票枝番
        ' GYO takes the intGyo argument rather than mudtT.intGYO, so the caller picks the line
        ' number; one call writes one row.
        mstrSQL = mstrSQL & " ,GYO       "       '//行
        mstrSQL = mstrSQL & " ,TANTO         "       '//担当
        mstrSQL = mstrSQL & " ,TKOSU         "       '//個数
        mstrSQL = mstrSQL & " ,TDKEI         "       '//伝票計
        mstrSQL = mstrSQL & " ,TDKEIS        "       '//伝票計消費税
        mstrSQL = mstrSQL & " ,TDKEIN        "       '//伝票計税抜く
        mstrSQL = mstrSQL & " ,TUKEI         "       '//累計
        mstrSQL = mstrSQL & " ,TUKEIS        "       '//累計消費税
        mstrSQL = mstrSQL & " ,TUKEIN        "       '//累計税抜
        mstrSQL = mstrSQL & " ,SZEI_TAISYO_D "       '//課税対象額４

        mstrSQL = mstrSQL & " ,SZEI_TAISYO_U "       '//課税対象額５
        mstrSQL = mstrSQL & " ,UZEI_TAISYO_D "       '//非課税対象額

        mstrSQL = mstrSQL & " ,UZEI_TAISYO_U "       '//非計上額税対象額

        mstrSQL = mstrSQL & " ,HZEI_TAISYO_D "       '//不課税対象額
        mstrSQL = mstrSQL & " ,HZEI_TAISYO_U "       '//非課税対象額
        mstrSQL = mstrSQL & " ,NEBIKI        "       '//値引
        mstrSQL = mstrSQL & " ,SORYO         "       '//送料
        mstrSQL = mstrSQL & " ,TAXKIN        "       '//消費税
        mstrSQL = mstrSQL & " ,ITAK          "       '//委託区分
        mstrSQL = mstrSQL & " ,SKEI          "       '//伝票計消費税
        mstrSQL = mstrSQL & " ,TEGATA        "       '//手形ｺｰﾄﾞ
        mstrSQL = mstrSQL & " ,TEDATE        "       '//手形回収日
        mstrSQL = mstrSQL & " ,TESURYO       "       '//手形手数料
        mstrSQL = mstrSQL & " ,ZAN           "       '//残高
        ' MEMO is the only user text in the values list; each single quote in it is doubled, so a
        ' memo such as it's is written as 'it''s' and stays one string literal.
        mstrSQL = mstrSQL & " ,MEMO          "       '//MEMO
        ' SETDATE and KOSDATE both receive mintSysDate while HENDATE and DELDATE are written as 0.
        ' A new row therefore counts as never changed and not deleted, which is the state the
        ' update's DELDATE = 0 filter looks for.
        mstrSQL = mstrSQL & " ,SETDATE       "       '//作成日付
        mstrSQL = mstrSQL & " ,HENDATE       "       '//変更日付
        mstrSQL = mstrSQL & " ,DELDATE       "       '//削除日付
        mstrSQL = mstrSQL & " ,KOSDATE       "       '//更新日付
        mstrSQL = mstrSQL & " ,KOSTIME       "       '//更新時間
        mstrSQL = mstrSQL & " ,TNMTNO        "       '//ユーザー認識番号
        mstrSQL = mstrSQL & " ,PGMID         "       '//プログラムID
        mstrSQL = mstrSQL & " ,DENPR         "       '//旧伝票番号
        mstrSQL = mstrSQL & " ,TKKEI         "       '//累計値引含む
        mstrSQL = mstrSQL & " ,TKKEIS        "       '//累計消費税値引含む
        mstrSQL = mstrSQL & " ,TKKEIN        "       '//累計消費税抜き
        mstrSQL = mstrSQL & " ,TPKEIN        "       '//累計税抜
        ' Like the other amounts, the reduced-rate base and tax below are signed by mintSign,
        ' while CYOUAI is taken from mudtKey rather than mudtT.
        mstrSQL = mstrSQL & " ,SZEI_TAISYO_K "       '//課税対象額（軽減税率）
        mstrSQL = mstrSQL & " ,TAXKKIN       "       '//軽減消費税
        mstrSQL = mstrSQL & " ,CYOUAI        "       '//端数処理調整区分
        ' From here values are appended in column order; the comment under each value names the
        ' column that value fills, not the one after it.
        mstrSQL = mstrSQL & "     )  values (  "

        '//会社コード 
        mstrSQL = mstrSQL & "   " & mintKaisya
        '//発生日付 
        mstrSQL = mstrSQL & " , " & mudtKey.intS_DATE
        '//店舗コード 
        mstrSQL = mstrSQL & " , " & mudtKey.intTENPO
        '//区分
        mstrSQL = mstrSQL & " , " & mudtKey.intKUBN
        '//仕入先コード
        mstrSQL = mstrSQL & " , " & mudtKey.intSIIRE
        'シーケンス
        mstrSQL = mstrSQL & " , " & mudtKey.intSEQ
        '//伝票日付
        mstrSQL = mstrSQL & " , " & mudtKey.intDDATE
        '//伝票枝番
        mstrSQL = mstrSQL & " , " & mudtKey.intDENP
        '//行
        mstrSQL = mstrSQL & " , " & intGyo.ToString
        '//担当
        mstrSQL = mstrSQL & " , " & mlngTANTO
        ' Each amount is multiplied by mintSign before it is joined as text. With mintSign = -1
        ' and decTKOSU = 3 the TKOSU value written is -3; with mintSign = 1 it stays 3. ITAK,
        ' TEGATA, TEDATE, ZAN and DENPR are never multiplied.
        mstrSQL = mstrSQL & " , " & mudtT.decTKOSU * mintSign
        '//個数
        mstrSQL = mstrSQL & " , " & mudtT.decTDKEI * mintSign
        '//伝票計
        mstrSQL = mstrSQL & " , " & mudtT.decTDKEIS * mintSign
        '//伝票計消費税
        mstrSQL = mstrSQL & " , " & mudtT.decTDKEIN * mintSign
        '//伝票計税抜く
        mstrSQL = mstrSQL & " , " & mudtT.decTUKEI * mintSign
        '//累計
        mstrSQL = mstrSQL & " , " & mudtT.decTUKEIS * mintSign
        '//累計消費税
        mstrSQL = mstrSQL & " , " & mudtT.decTUKEIN * mintSign
        '//累計税抜
        mstrSQL = mstrSQL & " , " & mudtT.decSZEI_TAISYO_D * mintSign
        '//課税対象額４
        mstrSQL = mstrSQL & " , " & mudtT.decSZEI_TAISYO_U * mintSign
        '//課税対象額５
        mstrSQL = mstrSQL & " , " & mudtT.decUZEI_TAISYO_D * mintSign
        '//非課税対象額

        mstrSQL = mstrSQL & " , " & mudtT.decUZEI_TAISYO_U * mintSign
        '//非計上額税対象額

        mstrSQL = mstrSQL & " , " & mudtT.decHZEI_TAISYO_D * mintSign
        '//不課税対象額
        mstrSQL = mstrSQL & " , " & mudtT.decHZEI_TAISYO_U * mintSign
        '//非課税対象額
        mstrSQL = mstrSQL & " , " & mudtT.decNEBIKI * mintSign
        '//値引
        mstrSQL = mstrSQL & " , " & mudtT.decSORYO * mintSign
        '//送料
        mstrSQL = mstrSQL & " , " & mudtT.decTAXKIN * mintSign
        '//消費税
        mstrSQL = mstrSQL & " , " & mudtT.intITAK
        '//委託区分
        mstrSQL = mstrSQL & " , " & mudtT.decSKEI * mintSign
        '//伝票計消費税
        mstrSQL = mstrSQL & " , " & mudtT.lngTEGATA
        '//手形ｺｰﾄﾞ
        mstrSQL = mstrSQL & " , " & mudtT.intTEDATE
        '//手形回収日
        mstrSQL = mstrSQL & " , " & mudtT.decTESURYO * mintSign
        '//手形手数料
        mstrSQL = mstrSQL & " , " & mudtT.lngZAN
        '//残高
        mstrSQL = mstrSQL & " , '" & Replace(mudtT.strMEMO, "'", "''") & "'"
        '//MEMO
        mstrSQL = mstrSQL & " , " & mintSysDate
        '//作成日付
        mstrSQL = mstrSQL & " , 0 "
        '//変更日付
        mstrSQL = mstrSQL & " , 0 "
        '//削除日付
        mstrSQL = mstrSQL & " , " & mintSysDate
        '//更新日付
        mstrSQL = mstrSQL & " , " & mintSystime
        '//更新時間
        mstrSQL = mstrSQL & " , " & mintTNMTNO
        '//ユーザー認識番号
        mstrSQL = mstrSQL & " , '" & mstrPGMID & "'"
        '//プログラムID
        mstrSQL = mstrSQL & " , " & mudtT.intDENPR
        '//旧伝票番号

        mstrSQL = mstrSQL & " , " & " " & mudtT.decTKKEI * mintSign
        '//累計値引含む
        mstrSQL = mstrSQL & " , " & " " & mudtT.decTKKEIS * mintSign
        '//累計消費税値引含む
        mstrSQL = mstrSQL & " , " & " " & mudtT.decTKKEIN * mintSign
        '//累計消費税抜き
        mstrSQL = mstrSQL & " , " & " " & mudtT.decTPKEIN * mintSign
        '//累計税抜

        mstrSQL = mstrSQL & " , " & " " & mudtT.decSZEI_TAISYO_K * mintSign
        '//課税対象額（軽減税率）
        mstrSQL = mstrSQL & " , " & " " & mudtT.decTAXKKIN * mintSign
        '//軽減消費税

        mstrSQL = mstrSQL & " , " & " " & mudtKey.intCYOUAI     '//調整
        ' Closing the values list leaves mstrSQL holding exactly one complete INSERT for the row
        ' numbered intGyo.
        mstrSQL = mstrSQL & "     ) "

    End Sub

    '-------------------------------------------------------------------------------
    ' 機能      : SQL文生成(支払伝票 更新)
    '
    ' 返り値    : なし
    '
    ' 機能説明  :
    '
    ' 備考      :
    '-------------------------------------------------------------------------------
    Private Sub subMakeSQL_UpDate_T_支払伝票(Optional ByVal blnFlgKeyT As Boolean = False)

        ' Plain assignment here replaces any earlier statement in mstrSQL, so no separate clearing
        ' step is needed.
        mstrSQL = " UPDATE SITZT SET "

        ' Only this first SET item lacks a leading comma, and each later item starts with one, so
        ' a new item must also begin with a comma. SETDATE, TNMTNO, GYO and the WHERE keys are not
        ' in the SET list and keep their stored values.
        mstrSQL = mstrSQL & "   TANTO         = " & mlngTANTO

        '//担当
        mstrSQL = mstrSQL & "  ,TKOSU         = " & mudtT.decTKOSU * mintSign
        '//個数
        mstrSQL = mstrSQL & "  ,TDKEI         = " & mudtT.decTDKEI * mintSign
        '//伝票計
        mstrSQL = mstrSQL & "  ,TDKEIS        = " & mudtT.decTDKEIS * mintSign
        '//伝票計消費税
        mstrSQL = mstrSQL & "  ,TDKEIN        = " & mudtT.decTDKEIN * mintSign
        '//伝票計税抜く
        mstrSQL = mstrSQL & "  ,TUKEI         = " & mudtT.decTUKEI * mintSign
        '//累計
        mstrSQL = mstrSQL & "  ,TUKEIS        = " & mudtT.decTUKEIS * mintSign
        '//累計消費税
        mstrSQL = mstrSQL & "  ,TUKEIN        = " & mudtT.decTUKEIN * mintSign
        '//累計税抜
        mstrSQL = mstrSQL & "  ,SZEI_TAISYO_D = " & mudtT.decSZEI_TAISYO_D * mintSign
        '//課税対象額４
        mstrSQL = mstrSQL & "  ,SZEI_TAISYO_U = " & mudtT.decSZEI_TAISYO_U * mintSign
        '//課税対象額５
        mstrSQL = mstrSQL & "  ,UZEI_TAISYO_D = " & mudtT.decUZEI_TAISYO_D * mintSign
        '//非課税対象額

        mstrSQL = mstrSQL & "  ,UZEI_TAISYO_U = " & mudtT.decUZEI_TAISYO_U * mintSign
        '//非計上額税対象額

        mstrSQL = mstrSQL & "  ,HZEI_TAISYO_D = " & mudtT.decHZEI_TAISYO_D * mintSign
        '//不課税対象額
        mstrSQL = mstrSQL & "  ,HZEI_TAISYO_U = " & mudtT.decHZEI_TAISYO_U * mintSign
        '//非課税対象額
        mstrSQL = mstrSQL & "  ,NEBIKI        = " & mudtT.decNEBIKI * mintSign
        '//値引
        mstrSQL = mstrSQL & "  ,SORYO         = " & mudtT.decSORYO * mintSign
        '//送料
        mstrSQL = mstrSQL & "  ,TAXKIN        = " & mudtT.decTAXKIN * mintSign
        '//消費税
        mstrSQL = mstrSQL & "  ,ITAK          = " & mudtT.intITAK
        '//委託区分
        mstrSQL = mstrSQL & "  ,SKEI          = " & mudtT.decSKEI * mintSign
        '//伝票計消費税
        mstrSQL = mstrSQL & "  ,TEGATA        = " & mudtT.lngTEGATA
        '//手形ｺｰﾄﾞ
        mstrSQL = mstrSQL & "  ,TEDATE        = " & mudtT.intTEDATE
        '//手形回収日
        mstrSQL = mstrSQL & "  ,TESURYO       = " & mudtT.decTESURYO * mintSign
        '//手形手数料
        mstrSQL = mstrSQL & "  ,ZAN           = " & mudtT.lngZAN
        '//残高
        mstrSQL = mstrSQL & "  ,MEMO          = '" & Replace(mudtT.strMEMO, "'", "''") & "'"
        '//MEMO
        mstrSQL = mstrSQL & "  ,HENDATE       = " & mintSysDate
        '//変更日付
        mstrSQL = mstrSQL & "  ,KOSDATE       = " & mintSysDate
        '//更新日付
        mstrSQL = mstrSQL & "  ,KOSTIME       = " & mintSystime
        '//更新時間
        mstrSQL = mstrSQL & "  ,PGMID         = '" & mstrPGMID & "'"
        '//プログラムID
        mstrSQL = mstrSQL & "  ,DENPR         = " & mudtT.intDENPR
        '//旧伝票番号

        mstrSQL = mstrSQL & "  ,TKKEI         = " & mudtT.decTKKEI * mintSign
        '//累計値引含む
        mstrSQL = mstrSQL & "  ,TKKEIS        = " & mudtT.decTKKEIS * mintSign
        '//累計消費税値引含む
        mstrSQL = mstrSQL & "  ,TKKEIN        = " & mudtT.decTKKEIN * mintSign
        '//累計消費税抜き
        mstrSQL = mstrSQL & "  ,TPKEIN        = " & mudtT.decTPKEIN * mintSign
        '//累計税抜
        mstrSQL = mstrSQL & "  ,SZEI_TAISYO_K = " & mudtT.decSZEI_TAISYO_K * mintSign
        '//課税対象額（軽減税率）
        mstrSQL = mstrSQL & "  ,TAXKKIN       = " & mudtT.decTAXKKIN * mintSign
        '//軽減消費税

        mstrSQL = mstrSQL & "  ,CYOUAI        = " & mudtKey.intCYOUAI     '//調整

        ' DDATE, DENP and KUBN are set rather than matched. An update can therefore move a row to
        ' a new slip date, branch number or category while the five WHERE keys stay fixed.
        mstrSQL = mstrSQL & "  ,DDATE  = " & mudtKey.intDDATE
        mstrSQL = mstrSQL & "  ,DENP   = " & mudtKey.intDENP
        mstrSQL = mstrSQL & "  ,KUBN   = " & mudtKey.intKUBN

        ' The row is found by company, S_DATE, store, supplier and sequence, the same key values
        ' the insert wrote.
        mstrSQL = mstrSQL & " WHERE "
        mstrSQL = mstrSQL & "       KAISYA = " & mintKaisya
        mstrSQL = mstrSQL & "   AND S_DATE = " & mudtKey.intS_DATE
        mstrSQL = mstrSQL & "   AND TENPO  = " & mudtKey.intTENPO
        mstrSQL = mstrSQL & "   AND SIIRE  = " & mudtKey.intSIIRE
        mstrSQL = mstrSQL & "   AND SEQ    = " & mudtKey.intSEQ

        If blnFlgKeyT = True Then
            mstrSQL = mstrSQL & "   AND GYO = " & mudtT.intGYO
        End If

        ' Rows with a nonzero DELDATE are skipped, so a deleted row is never overwritten. If no
        ' row matches, the statement changes nothing and does not fail on that account.
        mstrSQL = mstrSQL & "   AND DELDATE = 0 "

    End Sub

End Class
