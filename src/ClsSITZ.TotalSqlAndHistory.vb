' Builds the SQL text that updates or logically deletes SITZT header rows, and writes a history
' row into SIPRM for one detail line. The two SITZT builders only leave their statement in
' mstrSQL; the history writer builds its own statement in mstrSQL and runs it through
' FncSQL_Write_Exec. All three use the key fields in mudtKey, the company code and the system date
' and time. FncSITZ_DATA_Get sets mbln為替, which decides whether the exchange columns appear in the
' SITZT update and in the SIPRM insert. It must therefore run before those builders for the
' columns to be included. Amount columns are multiplied by mintSign, so -1 writes them negated.
Imports clsCommDB
Imports clsSYOHN
Imports clsHINBAN
Imports clsTAGTR
Imports clsBUNPAI
Imports clsZAITZ
Imports clsIDOT

Imports clsURTZ
Imports ClsLASTSIIRE
Imports clsSNAME
Imports clsTENPO

Partial Public Class ClsSITZ
	'
	'************************************************************************************************
	'*　販売分析システム
	'*
	'*　機能　：ClsSITZCのオーバーライド・・・業種別に処理をオーバーライドする
	'************************************************************************************************
	'================================================================================================
	'共通変数定義
	'================================================================================================

	'========================================================
	'//機能説明：Size_Max
	'========================================================

	Private Sub subMakeSQL_UpDate_T(Optional ByVal blnFlgKeyT As Boolean = False)
		' When mintMate is below 2, the K totals have no values of their own and are copied from
		' the D totals. For example, a TDKEI of 5000 makes TKKEI 5000 as well. The copy is
		' assigned into mudtT itself, so it is still there after this method returns.
		If mintMate < 2 Then
			mudtT.decTKKEI = mudtT.decTDKEI
			mudtT.decTKKEIS = mudtT.decTDKEIS
			mudtT.decTKKEIN = mudtT.decTDKEIN
			mudtT.decSZEI_TAISYO_K = mudtT.decSZEI_TAISYO_D
			mudtT.decTAXKKIN = mudtT.decTAXKIN
		End If
		' Numeric values are joined into the statement as text by default conversion. blnFlgKeyT
		' chooses between updating every live row of the key and updating only the row whose GYO
		' matches mudtT.intGYO.
		mstrSQL = " UPDATE SITZT SET "
		mstrSQL = mstrSQL & "   TANTO         = " & mlngTANTO
		mstrSQL = mstrSQL & "  ,TKOSU         = " & mudtT.decTKOSU * mintSign
		' Only amounts are multiplied by mintSign. ITAK, TEGATA, TEDATE, ZAN, DENPR and CYOUAI are
		' written as they are.
		mstrSQL = mstrSQL & "  ,TDKEI         = " & mudtT.decTDKEI * mintSign
		mstrSQL = mstrSQL & "  ,TDKEIS        = " & mudtT.decTDKEIS * mintSign
		mstrSQL = mstrSQL & "  ,TDKEIN        = " & mudtT.decTDKEIN * mintSign
		mstrSQL = mstrSQL & "  ,TUKEI         = " & mudtT.decTUKEI * mintSign
		mstrSQL = mstrSQL & "  ,TUKEIS        = " & mudtT.decTUKEIS * mintSign
		mstrSQL = mstrSQL & "  ,TUKEIN        = " & mudtT.decTUKEIN * mintSign
		mstrSQL = mstrSQL & "  ,SZEI_TAISYO_D = " & mudtT.decSZEI_TAISYO_D * mintSign
		mstrSQL = mstrSQL & "  ,SZEI_TAISYO_U = " & mudtT.decSZEI_TAISYO_U * mintSign
		mstrSQL = mstrSQL & "  ,UZEI_TAISYO_D = " & mudtT.decUZEI_TAISYO_D * mintSign
		mstrSQL = mstrSQL & "  ,UZEI_TAISYO_U = " & mudtT.decUZEI_TAISYO_U * mintSign
		mstrSQL = mstrSQL & "  ,HZEI_TAISYO_D = " & mudtT.decHZEI_TAISYO_D * mintSign
		mstrSQL = mstrSQL & "  ,HZEI_TAISYO_U = " & mudtT.decHZEI_TAISYO_U * mintSign
		mstrSQL = mstrSQL & "  ,NEBIKI        = " & mudtT.decNEBIKI * mintSign
		mstrSQL = mstrSQL & "  ,SORYO         = " & mudtT.decSORYO * mintSign
		mstrSQL = mstrSQL & "  ,TAXKIN        = " & mudtT.decTAXKIN * mintSign
		mstrSQL = mstrSQL & "  ,ITAK          = " & mudtT.intITAK
		mstrSQL = mstrSQL & "  ,SKEI          = " & mudtT.decSKEI * mintSign
		mstrSQL = mstrSQL & "  ,TEGATA        = " & mudtT.lngTEGATA
		mstrSQL = mstrSQL & "  ,TEDATE        = " & mudtT.intTEDATE
		mstrSQL = mstrSQL & "  ,TESURYO       = " & mudtT.decTESURYO * mintSign
		mstrSQL = mstrSQL & "  ,ZAN           = " & mudtT.lngZAN
		' Single quotes in the memo are doubled so they stay inside the SQL literal. For example,
		' O'K becomes 'O''K'.
		mstrSQL = mstrSQL & "  ,MEMO          = '" & Replace(mudtT.strMEMO, "'", "''") & "'"
		mstrSQL = mstrSQL & "  ,HENDATE       = " & mintSysDate
		mstrSQL = mstrSQL & "  ,KOSDATE       = " & mintSysDate
		mstrSQL = mstrSQL & "  ,KOSTIME       = " & mintSystime
		mstrSQL = mstrSQL & "  ,PGMID         = '" & mstrPGMID & "'"
		mstrSQL = mstrSQL & "  ,DENPR         = " & mudtT.intDENPR
		mstrSQL = mstrSQL & "  ,TKKEI         = " & mudtT.decTKKEI * mintSign
		mstrSQL = mstrSQL & "  ,TKKEIS        = " & mudtT.decTKKEIS * mintSign
		mstrSQL = mstrSQL & "  ,TKKEIN        = " & mudtT.decTKKEIN * mintSign
		mstrSQL = mstrSQL & "  ,TPKEIN        = " & mudtT.decTPKEIN * mintSign
		mstrSQL = mstrSQL & "  ,SZEI_TAISYO_K = " & mudtT.decSZEI_TAISYO_K * mintSign
		mstrSQL = mstrSQL & "  ,TAXKKIN       = " & mudtT.decTAXKKIN * mintSign
		mstrSQL = mstrSQL & "  ,CYOUAI        = " & mudtKey.intCYOUAI
		' The exchange columns are written only when Fnc為替_Check reported true during
		' FncSITZ_DATA_Get. EXRATE is not multiplied by mintSign.
		If (mbln為替 = True) Then
			mstrSQL = mstrSQL & " ,EXCODE = " & mudtT.intEXCODE
			mstrSQL = mstrSQL & " ,EXDATE = " & mudtT.intEXDATE
			mstrSQL = mstrSQL & " ,EXRATE = " & mudtT.decEXRATE
			mstrSQL = mstrSQL & " ,NDATE  = " & mudtT.intNDATE
			mstrSQL = mstrSQL & " ,ODATE  = " & mudtT.intODATE
		End If
		' DDATE and DENP are taken from mudtKey, not from mudtT, so the row picks up the key's
		' current date and slip number.
		mstrSQL = mstrSQL & "  ,DDATE  = " & mudtKey.intDDATE
		mstrSQL = mstrSQL & "  ,DENP   = " & mudtKey.intDENP

		' The DELDATE = 0 condition keeps rows that are already logically deleted from being
		' changed.
		mstrSQL = mstrSQL & " WHERE "
		mstrSQL = mstrSQL & "       KAISYA = " & mintKaisya
		mstrSQL = mstrSQL & "   AND S_DATE = " & mudtKey.intS_DATE
		mstrSQL = mstrSQL & "   AND TENPO  = " & mudtKey.intTENPO
		mstrSQL = mstrSQL & "   AND KUBN   = " & mudtKey.intKUBN
		mstrSQL = mstrSQL & "   AND SIIRE  = " & mudtKey.intSIIRE
		mstrSQL = mstrSQL & "   AND SEQ    = " & mudtKey.intSEQ
		If (blnFlgKeyT) Then
			mstrSQL = mstrSQL & "   AND GYO = " & mudtT.intGYO
		End If
		mstrSQL = mstrSQL & "   AND DELDATE = 0 "
	End Sub
	''' <summary>
	''' The delete is logical. It stamps DELDATE and moves KUBN to a new value that the key's KUBN
	''' no longer matches. A single line (blnFlgKeyT) gets 99. A whole key gets its KUBN plus 80, so
	''' KUBN 1 becomes 81. Running the statement again then matches nothing, because both the old
	''' KUBN and DELDATE = 0 are required.
	''' </summary>
	Private Sub subMakeSQL_Delete_T(Optional ByVal blnFlgKeyT As Boolean = False)

		mstrSQL = " UPDATE SITZT SET "
		mstrSQL = mstrSQL & "  DELDATE    = " & mintSysDate
		mstrSQL = mstrSQL & " ,KOSDATE    = " & mintSysDate
		mstrSQL = mstrSQL & " ,KOSTIME    = " & mintSystime
		If (blnFlgKeyT) Then
			mstrSQL = mstrSQL & " ,KUBN       = 99"
		Else
			mstrSQL = mstrSQL & " ,KUBN       = " & mudtKey.intKUBN + 80
		End If
		mstrSQL = mstrSQL & " WHERE "
		mstrSQL = mstrSQL & "       KAISYA = " & mintKaisya
		mstrSQL = mstrSQL & "   AND S_DATE = " & mudtKey.intS_DATE
		mstrSQL = mstrSQL & "   AND TENPO  = " & mudtKey.intTENPO
		mstrSQL = mstrSQL & "   AND KUBN   = " & mudtKey.intKUBN
		mstrSQL = mstrSQL & "   AND SIIRE  = " & mudtKey.intSIIRE
		mstrSQL = mstrSQL & "   AND SEQ    = " & mudtKey.intSEQ
		If (blnFlgKeyT) Then
			mstrSQL = mstrSQL & "   AND GYO = " & mudtT.intGYO
		End If
		mstrSQL = mstrSQL & "  AND DELDATE = 0 "

	End Sub

	''' <summary>
	''' Sets the exchange flag first, then reads the transaction data and, only if that succeeds,
	''' the master data. It returns False as soon as either read fails, and the master read is
	''' skipped when the transaction read fails.
	''' </summary>
	Public Function FncSITZ_DATA_Get() As Boolean
		Dim blnRtn As Boolean
		blnRtn = True

		mbln為替 = Fnc為替_Check()

		'トランの取得
		If (FncSITZT_Data_Get()) Then
			'マスタの取得
			If (FncSITZM_Data_Get()) Then
				' On success, mintMax as left by the master read is saved in mintM_Raed_Max.
				mintM_Raed_Max = mintMax
				blnRtn = True
			Else
				blnRtn = False
			End If
		Else
			blnRtn = False
		End If

		Return blnRtn
	End Function

	''' <summary>
	''' Inserts one history row into SIPRM for detail line intLine of mudtM. The row is tagged with
	''' mintMoniterSEQ, intMODE and intTYPE. It returns True without writing when history is
	''' switched off in the XML settings; otherwise it returns the result of FncSQL_Write_Exec.
	''' </summary>
	Private Function Fnc仕入明細履歴_Write_Syori _
		(ByVal intMODE As Integer _
		, ByVal intTYPE As Integer _
		, ByVal intLine As Integer _
		) As Boolean
		'◇返り値
		'　　 Fnc仕入明細履歴_Write_Syori = True     処理成功
		'　　 Fnc仕入明細履歴_Write_Syori = False    処理失敗
		'◇機能
		'　　項目設定
		'　　仕入明細テーブル書き込み（履歴テーブル）
		'◇備考
		'　　作成日付　　　：2002/05/28

		'******************************************

		Dim blnRtn As Boolean
		blnRtn = True

		Dim udtValue_M As Data_M
		udtValue_M = mudtM(intLine)
		Dim strCOLONAME As String ''//着色名
		Dim strSIZENAME As String ''//サイズ名

		strCOLONAME = "" : strSIZENAME = ""
		' The colour and size names are cut by Fncバイトカット with a limit of 10 before they are quoted
		' into the insert. This happens even when the history switch turns out to be off.
		strCOLONAME = Fncバイトカット(udtValue_M.strCOLONAME, 10)
		strSIZENAME = Fncバイトカット(udtValue_M.strSIZENAME, 10)


		' The switch is read again on every call. When it is off, True is returned, so callers see
		' success and carry on.
		mblnMoniter = mobjcommDB.Xml初期設定.Xml履歴実行
		If (mblnMoniter = False) Then
			Return blnRtn
		End If
		' As in the header update, a mintMate below 2 makes the K totals copies of the D totals.
		' Here the copy is made on udtValue_M, the value taken from mudtM(intLine).
		If (mintMate < 2) Then
			udtValue_M.decKKEI = udtValue_M.decDKEI
			udtValue_M.decKKEIS = udtValue_M.decDKEIS
			udtValue_M.decKKEIN = udtValue_M.decDKEIN
		End If

		mstrSQL = ""

		'仕入明細INSERT文
		mstrSQL = ""
		' The column list and the VALUES list must stay in the same order, with the optional
		' groups at the same position in both. Any column added here needs its value added at the
		' matching place below.
		mstrSQL = mstrSQL & " INSERT   INTO  SIPRM  ( "
		mstrSQL = mstrSQL & "  PR_SEQ    "
		mstrSQL = mstrSQL & " ,PR_MODE    "
		mstrSQL = mstrSQL & " ,PR_TYPE    "
		mstrSQL = mstrSQL & " ,KAISYA    "
		mstrSQL = mstrSQL & " ,S_DATE    "
		mstrSQL = mstrSQL & " ,TENPO     "
		mstrSQL = mstrSQL & " ,KUBN      "
		mstrSQL = mstrSQL & " ,SIIRE     "
		mstrSQL = mstrSQL & " ,SEQ       "
		mstrSQL = mstrSQL & " ,DDATE     "
		mstrSQL = mstrSQL & " ,DENP      "
		mstrSQL = mstrSQL & " ,MKUBN     "
		mstrSQL = mstrSQL & " ,GYO     "
		mstrSQL = mstrSQL & " ,BGYO    "
		mstrSQL = mstrSQL & " ,TANTO   "
		mstrSQL = mstrSQL & " ,MAKER   "
		mstrSQL = mstrSQL & " ,BUMON   "
		mstrSQL = mstrSQL & " ,JAN     "
		mstrSQL = mstrSQL & " ,TOKUBAI "
		mstrSQL = mstrSQL & " ,HAHOU   "
		mstrSQL = mstrSQL & " ,ITAK    "
		mstrSQL = mstrSQL & " ,TAXKUBN "
		mstrSQL = mstrSQL & " ,KOSU    "
		mstrSQL = mstrSQL & " ,DKIN    "
		mstrSQL = mstrSQL & " ,DKINS   "
		mstrSQL = mstrSQL & " ,DKINN   "
		mstrSQL = mstrSQL & " ,UKIN    "
		mstrSQL = mstrSQL & " ,UKINS   "
		mstrSQL = mstrSQL & " ,UKINN   "
		mstrSQL = mstrSQL & " ,DKEI    "
		mstrSQL = mstrSQL & " ,DKEIS   "
		mstrSQL = mstrSQL & " ,DKEIN   "
		mstrSQL = mstrSQL & " ,UKEI    "
		mstrSQL = mstrSQL & " ,UKEIS   "
		mstrSQL = mstrSQL & " ,UKEIN   "
		mstrSQL = mstrSQL & " ,ZKOSIN  "
		mstrSQL = mstrSQL & " ,SETDATE "
		mstrSQL = mstrSQL & " ,HENDATE "
		mstrSQL = mstrSQL & " ,DELDATE "
		mstrSQL = mstrSQL & " ,KOSDATE "
		mstrSQL = mstrSQL & " ,KOSTIME "
		mstrSQL = mstrSQL & " ,TNMTNO  "
		mstrSQL = mstrSQL & " ,PGMID   "
		mstrSQL = mstrSQL & " ,HINBAN "
		mstrSQL = mstrSQL & " ,COLONO "
		mstrSQL = mstrSQL & " ,SIZENO "
		mstrSQL = mstrSQL & " ,KISETU "
		mstrSQL = mstrSQL & " ,KKEI   "
		mstrSQL = mstrSQL & " ,KKEIS  "
		mstrSQL = mstrSQL & " ,KKEIN  "
		mstrSQL = mstrSQL & " ,PKEIN  "
		mstrSQL = mstrSQL & " ,NDATE  "
		mstrSQL = mstrSQL & " ,HSDATE "
		mstrSQL = mstrSQL & " ,HDENP  "
		mstrSQL = mstrSQL & " ,HGYO   "
		mstrSQL = mstrSQL & " ,MGYO   "
		mstrSQL = mstrSQL & " ,CYOUAI "
		mstrSQL = mstrSQL & "  ,SSIZE "
		mstrSQL = mstrSQL & "  ,COLOR "
		mstrSQL = mstrSQL & "  ,MPOS  "
		mstrSQL = mstrSQL & "  ,SIZEPAT "

		' When unit-price discount handling is on, twelve columns are added, matched by the twelve
		' values under the same flag further down. None of these values are multiplied by
		' mintSign.
		If (mbln単価対応値引 = True) Then
			mstrSQL = mstrSQL & "  ,NFLAG   "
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
			mstrSQL = mstrSQL & "  ,NRITUU   "
		End If

		If (mbln為替 = True) Then
			mstrSQL = mstrSQL & "  ,WDKIN    "
		End If

		mstrSQL = mstrSQL & "     )  VALUES (  "
		' The first three values are the history sequence and the mode and type passed in by the
		' caller. The key fields follow, taken from mudtKey.
		mstrSQL = mstrSQL & "   " & mintMoniterSEQ                               'PR_SEQ   '
		mstrSQL = mstrSQL & " , " & intMODE                                      'PR_MODE   '
		mstrSQL = mstrSQL & " , " & intTYPE                                      'PR_TYPE   '
		mstrSQL = mstrSQL & " , " & mintKaisya                                   '会社コード
		mstrSQL = mstrSQL & " , " & mudtKey.intS_DATE                            'Ｈ伝票日付
		mstrSQL = mstrSQL & " , " & mudtKey.intTENPO                             '店舗コード
		mstrSQL = mstrSQL & " , " & mudtKey.intKUBN                              '区分
		mstrSQL = mstrSQL & " , " & mudtKey.intSIIRE                             '仕入先コード
		mstrSQL = mstrSQL & " , " & mudtKey.intSEQ                               '番号
		mstrSQL = mstrSQL & " , " & mudtKey.intDDATE                             '値引日付
		mstrSQL = mstrSQL & " , " & mudtKey.intDENP                              '値引伝票番号
		mstrSQL = mstrSQL & " , " & udtValue_M.intMKUBN                          '値引区分コード
		mstrSQL = mstrSQL & " ," & udtValue_M.intGYO                             '値引行Ｎｏ
		mstrSQL = mstrSQL & " ," & udtValue_M.intBGYO                            '前行Ｎｏ
		'担当者コード
		If (gblnUseDataTanto = True) Then
			mstrSQL = mstrSQL & " ," & udtValue_M.lngTANTO
		Else
			mstrSQL = mstrSQL & " ," & mlngTANTO
		End If
		mstrSQL = mstrSQL & " ," & udtValue_M.intMAKER                           'メーカーコード
		mstrSQL = mstrSQL & " ," & udtValue_M.intBUMON                           '部門コード
		mstrSQL = mstrSQL & " ," & udtValue_M.lngJAN                             'ＪＡＮ
		mstrSQL = mstrSQL & " ," & udtValue_M.intTOKUBAI                         '特売コード
		mstrSQL = mstrSQL & " ," & udtValue_M.intHAHOU                           '荷姿
		mstrSQL = mstrSQL & " ," & udtValue_M.intITAK                            '委託コード
		mstrSQL = mstrSQL & " ," & udtValue_M.intTAXKUBN                         '消費税区分
		' The count and the totals are signed, but the unit prices are not. For example, with KOSU
		' 3, DKIN 100, DKEI 300 and mintSign -1, the row stores -3, 100 and -300.
		mstrSQL = mstrSQL & " ," & udtValue_M.decKOSU * mintSign                 '個数
		mstrSQL = mstrSQL & " ," & udtValue_M.decDKIN                            '伝票単価
		mstrSQL = mstrSQL & " ," & udtValue_M.decDKINS                           '伝票単価Ｆ
		mstrSQL = mstrSQL & " ," & udtValue_M.decDKINN                           '伝票単価明細
		mstrSQL = mstrSQL & " ," & udtValue_M.decUKIN                            '売単価
		mstrSQL = mstrSQL & " ," & udtValue_M.decUKINS                           '売単価Ｆ
		mstrSQL = mstrSQL & " ," & udtValue_M.decUKINN                           '売単価明細
		mstrSQL = mstrSQL & " ," & udtValue_M.decDKEI * mintSign                 '伝票単価計
		mstrSQL = mstrSQL & " ," & udtValue_M.decDKEIS * mintSign                '伝票単価計Ｆ
		mstrSQL = mstrSQL & " ," & udtValue_M.decDKEIN * mintSign                '伝票単価計明細
		mstrSQL = mstrSQL & " ," & udtValue_M.decUKEI * mintSign                 '売単価計
		mstrSQL = mstrSQL & " ," & udtValue_M.decUKEIS * mintSign                '売単価計Ｆ
		mstrSQL = mstrSQL & " ," & udtValue_M.decUKEIN * mintSign                '売単価計明細
		mstrSQL = mstrSQL & " ," & udtValue_M.intZKOSIN                          '在庫更新フラグ
		' A new history row gets the system date as its creation and update date, and 0 for its
		' change and delete dates.
		mstrSQL = mstrSQL & " , " & mintSysDate                                  '作成日付
		mstrSQL = mstrSQL & " , 0 "                                              '変更日付
		mstrSQL = mstrSQL & " , 0 "                                              '削除日付
		mstrSQL = mstrSQL & " , " & mintSysDate                                  '更新日付
		mstrSQL = mstrSQL & " , " & mintSystime                                  '更新時刻
		mstrSQL = mstrSQL & " , " & mintTNMTNO                                   '更新担当者
		mstrSQL = mstrSQL & " , '" & mstrPGMID & "'"                             '更新プログラムＩＤ
		mstrSQL = mstrSQL & " ,  '" & Replace(udtValue_M.strHINBAN, "'", "''") & "'"   '品番
		mstrSQL = mstrSQL & " ,  " & udtValue_M.intCOLONO                        '着色ｎｏ
		mstrSQL = mstrSQL & " ,  " & udtValue_M.intSIZENO                        'サイズｎｏ
		mstrSQL = mstrSQL & " ,  " & udtValue_M.intKISETU                        '季節
		mstrSQL = mstrSQL & " ,  " & udtValue_M.decKKEI * mintSign               '仮計
		mstrSQL = mstrSQL & " ,  " & udtValue_M.decKKEIS * mintSign              '仮計税込
		mstrSQL = mstrSQL & " ,  " & udtValue_M.decKKEIN * mintSign              '仮計内税
		mstrSQL = mstrSQL & " ,  " & udtValue_M.decPKEIN * mintSign              '発注内税
		mstrSQL = mstrSQL & " ,  " & udtValue_M.intNDATE                         '納品日
		mstrSQL = mstrSQL & " ,  " & udtValue_M.intHSDate                        '伝票日付（値引修正の場合）
		mstrSQL = mstrSQL & " ,  " & udtValue_M.intHDenp                         '伝票番号（値引修正の場合）
		mstrSQL = mstrSQL & " ,  " & udtValue_M.intHGyo                          '伝票行番号（値引修正の場合）
		mstrSQL = mstrSQL & " ,  " & udtValue_M.intMGyo                          '行番号（値引修正の場合）
		mstrSQL = mstrSQL & " ,  " & mudtKey.intCYOUAI                              '調整区分
		' The size name goes to SSIZE and the colour name to COLOR, following the order of the
		' column list.
		mstrSQL = mstrSQL & " ,'" & Replace(strSIZENAME, "'", "''") & "'"                   'サイズ名 
		mstrSQL = mstrSQL & " ,'" & Replace(strCOLONAME, "'", "''") & "'"                  '着色名	
		mstrSQL = mstrSQL & " ,  " & udtValue_M.intMPOS                   '値引行					
		mstrSQL = mstrSQL & " ,  " & udtValue_M.intSIZEPAT                   'サイズパターン				

		If (mbln単価対応値引 = True) Then
			mstrSQL = mstrSQL & " ,  " & udtValue_M.intNFLAG
			mstrSQL = mstrSQL & " ,  " & udtValue_M.decNKOSU
			mstrSQL = mstrSQL & " ,  " & udtValue_M.decNODKIN
			mstrSQL = mstrSQL & " ,  " & udtValue_M.decNODKINS
			mstrSQL = mstrSQL & " ,  " & udtValue_M.decNNDKIN
			mstrSQL = mstrSQL & " ,  " & udtValue_M.decNNDKINS
			mstrSQL = mstrSQL & " ,  " & udtValue_M.decNRITU
			mstrSQL = mstrSQL & " ,  " & udtValue_M.decNOUKIN
			mstrSQL = mstrSQL & " ,  " & udtValue_M.decNOUKINS
			mstrSQL = mstrSQL & " ,  " & udtValue_M.decNNUKIN
			mstrSQL = mstrSQL & " ,  " & udtValue_M.decNNUKINS
			mstrSQL = mstrSQL & " ,  " & udtValue_M.decNRITUU
		End If

		' WDKIN is present only when the exchange flag is set, matching the column added at the
		' end of the column list.
		If (mbln為替 = True) Then
			mstrSQL = mstrSQL & "  , " & udtValue_M.decWDKIN
		End If

		' The statement is closed and run at once, and its result becomes this method's return
		' value.
		mstrSQL = mstrSQL & "     ) "
		blnRtn = FncSQL_Write_Exec()

		Return blnRtn
	End Function

End Class
