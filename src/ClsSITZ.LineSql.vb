' Builds the SQL text that writes detail lines of table SITZM into the shared field mstrSQL, for
' insert, update and logical delete. Each builder overwrites mstrSQL, so the caller must run each
' statement before building the next. The header key mudtKey, the company mintKaisya, the system
' date and time, and mstrPGMID come from class fields. The detail values come from a Data_M item
' or from the mudtM array. Flags mbln単価対応値引 and mbln為替 add optional columns, and mintSign sets the
' sign of quantities and totals.
Option Strict Off
Option Explicit On 

Imports System.Data.OracleClient
Imports Microsoft.VisualBasic

Partial Public Class ClsSITZ

    'mintSign:符号反転時に使用(返品）

    Private Sub subMakeSQL_Insert_M(ByVal Item As Data_M)
        ' These hold the colour and size names after Fncバイトカット is applied with a limit of 10, and
        ' they are what is stored in COLOR and SSIZE.
        Dim strColoName As String
        Dim strSizeName As String


        strColoName = Fncバイトカット(Item.strCOLONAME, 10)
        strSizeName = Fncバイトカット(Item.strSIZENAME, 10)


        ' When mintMate is below 2, the KKEI totals are copied from the DKEI totals before the SQL
        ' is built, so that columns KKEI, KKEIS and KKEIN receive the delivered totals.
        If mintMate < 2 Then
            Item.decKKEI = Item.decDKEI '納品形態以外の発注の時、仮計<実エリア>に納品計<実エリア>を設定する
            Item.decKKEIS = Item.decDKEIS '納品形態以外の発注の時、仮計<小計エリア>に納品計<小計エリア>を設定する
            Item.decKKEIN = Item.decDKEIN '納品形態以外の発注の時、仮計<伝票計エリア>に納品計<伝票計エリア>を設定する
        End If

        ' The column list and the VALUES list must stay in the same order, column for column, and
        ' any column added to one list must be added to the other at the same position.
        mstrSQL = ""
        mstrSQL = mstrSQL & " INSERT   INTO  SITZM  ( "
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
        ' The optional columns are appended under the same flags that later add their values;
        ' otherwise the column count and the value count would differ.
        If mbln単価対応値引 Then
            mstrSQL = mstrSQL & "  ,NFLAG   "
        End If
        If mbln為替 Then
            mstrSQL = mstrSQL & "  ,WDKIN    "
            mstrSQL = mstrSQL & "  ,SENDFLAG "
        End If
        ' The key values come from mudtKey and are shared by every line of one slip; only MKUBN
        ' onward comes from the item.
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
        mstrSQL = mstrSQL & " ," & Item.intBGYO
        ' When gblnUseDataTanto is set, the person code is taken from each line, otherwise from
        ' the single class value mlngTANTO.
        If gblnUseDataTanto Then
            mstrSQL = mstrSQL & " ," & Item.lngTANTO
        Else
            mstrSQL = mstrSQL & " ," & mlngTANTO
        End If
        mstrSQL = mstrSQL & " ," & Item.intMAKER
        mstrSQL = mstrSQL & " ," & Item.intBUMON
        mstrSQL = mstrSQL & " ," & Item.lngJAN
        mstrSQL = mstrSQL & " ," & Item.intTOKUBAI
        mstrSQL = mstrSQL & " ," & Item.intHAHOU
        mstrSQL = mstrSQL & " ," & Item.intITAK
        mstrSQL = mstrSQL & " ," & Item.intTAXKUBN
        ' Quantity and all totals are multiplied by mintSign, but the unit prices DKIN through
        ' UKINN are not. For example, with mintSign = -1, KOSU 3 and DKEI 1500 are stored as -3
        ' and -1500, while DKIN 500 stays 500.
        mstrSQL = mstrSQL & " ," & Item.decKOSU * mintSign
        mstrSQL = mstrSQL & " ," & Item.decDKIN
        mstrSQL = mstrSQL & " ," & Item.decDKINS
        mstrSQL = mstrSQL & " ," & Item.decDKINN
        mstrSQL = mstrSQL & " ," & Item.decUKIN
        mstrSQL = mstrSQL & " ," & Item.decUKINS
        mstrSQL = mstrSQL & " ," & Item.decUKINN
        mstrSQL = mstrSQL & " ," & Item.decDKEI * mintSign
        mstrSQL = mstrSQL & " ," & Item.decDKEIS * mintSign
        mstrSQL = mstrSQL & " ," & Item.decDKEIN * mintSign
        mstrSQL = mstrSQL & " ," & Item.decUKEI * mintSign
        mstrSQL = mstrSQL & " ," & Item.decUKEIS * mintSign
        mstrSQL = mstrSQL & " ," & Item.decUKEIN * mintSign
        mstrSQL = mstrSQL & " ," & Item.intZKOSIN
        ' SETDATE is set to the system date and HENDATE to 0. DELDATE takes Item.intERR, so the
        ' item decides whether a new row starts live, with 0 or 99999999, which are the values the
        ' update and delete filters match.
        mstrSQL = mstrSQL & " , " & mintSysDate
        mstrSQL = mstrSQL & " , 0 "
        mstrSQL = mstrSQL & " ,  " & Item.intERR
        mstrSQL = mstrSQL & " , " & mintSysDate
        mstrSQL = mstrSQL & " , " & mintSystime
        mstrSQL = mstrSQL & " , " & mintTNMTNO
        ' Every text value is quoted, with each single quote doubled so that it stays inside the
        ' SQL literal.
        mstrSQL = mstrSQL & " , '" & Replace(mstrPGMID, "'", "''") & "'"
        mstrSQL = mstrSQL & " ,  '" & Replace(Item.strHINBAN, "'", "''") & "'"
        mstrSQL = mstrSQL & " ,  " & Item.intCOLONO
        mstrSQL = mstrSQL & " ,  " & Item.intSIZENO
        mstrSQL = mstrSQL & " ,  " & Item.intKISETU
        mstrSQL = mstrSQL & " ,  " & Item.decKKEI * mintSign
        mstrSQL = mstrSQL & " ,  " & Item.decKKEIS * mintSign
        mstrSQL = mstrSQL & " ,  " & Item.decKKEIN * mintSign
        mstrSQL = mstrSQL & " ,  " & Item.decPKEIN * mintSign
        mstrSQL = mstrSQL & " ,  " & Item.intNDATE
        mstrSQL = mstrSQL & " ,  " & Item.intHSDate
        mstrSQL = mstrSQL & " ,  " & Item.intHDenp
        mstrSQL = mstrSQL & " ,  " & Item.intHGyo
        mstrSQL = mstrSQL & " ,  " & Item.intMGyo
        mstrSQL = mstrSQL & " ,  " & mudtKey.intCYOUAI
        ' SSIZE and COLOR take the cut names prepared at the start, not the raw item fields.
        mstrSQL = mstrSQL & " ,'" & Replace(strSizeName, "'", "''") & "'"
        mstrSQL = mstrSQL & " ,'" & Replace(strColoName, "'", "''") & "'"
        mstrSQL = mstrSQL & " ,  " & Item.intMPOS
        mstrSQL = mstrSQL & " ,  " & Item.intSIZEPAT
        ' The NFLAG value, and the WDKIN and SENDFLAG values below, must follow the same flag
        ' tests as their columns above.
        If mbln単価対応値引 Then
            mstrSQL = mstrSQL & " ,  " & Item.intNFLAG
        End If
        If mbln為替 Then
            mstrSQL = mstrSQL & " ,  " & Item.decWDKIN
            mstrSQL = mstrSQL & " ,  " & Item.intSENDFLAG
        End If
        ' This only closes the statement; the method executes nothing.
        mstrSQL = mstrSQL & "     ) "


    End Sub

    Private Sub subMakeSQL_UpDate_M(ByVal intLine As Integer)

        ' Colour and size names are cut with the same limit of 10 as on insert, so updated rows
        ' match inserted ones.
        Dim strColoName As String
        Dim strSizeName As String

        strColoName = Fncバイトカット(mudtM(intLine).strCOLONAME, 10)
        strSizeName = Fncバイトカット(mudtM(intLine).strSIZENAME, 10)

        ' Unlike the insert, this writes into the mudtM array element itself, so the copied KKEI
        ' totals remain in mudtM after the call.
        If mintMate < 2 Then
            mudtM(intLine).decKKEI = mudtM(intLine).decDKEI '納品形態以外の発注の時、仮計<実エリア>に納品計<実エリア>を設定する
            mudtM(intLine).decKKEIS = mudtM(intLine).decDKEIS '納品形態以外の発注の時、仮計<小計エリア>に納品計<小計エリア>を設定する
            mudtM(intLine).decKKEIN = mudtM(intLine).decDKEIN '納品形態以外の発注の時、仮計<伝票計エリア>に納品計<伝票計エリア>を設定する
        End If

        ' The key columns KAISYA through SEQ and GYO, along with SETDATE and the HSDATE, HDENP,
        ' HGYO and MGYO references, are left as inserted; DDATE and DENP are rewritten from
        ' mudtKey.
        mstrSQL = " UPDATE SITZM SET "
        mstrSQL = mstrSQL & "  MKUBN      = " & mudtM(intLine).intMKUBN
        mstrSQL = mstrSQL & " ,BGYO       = " & mudtM(intLine).intBGYO
        ' The person code follows the same gblnUseDataTanto rule as the insert.
        If gblnUseDataTanto Then
            mstrSQL = mstrSQL & " ,TANTO      = " & mudtM(intLine).lngTANTO
        Else
            mstrSQL = mstrSQL & " ,TANTO      = " & mlngTANTO
        End If
        mstrSQL = mstrSQL & " ,MAKER      = " & mudtM(intLine).intMAKER
        mstrSQL = mstrSQL & " ,BUMON      = " & mudtM(intLine).intBUMON
        mstrSQL = mstrSQL & " ,JAN        = " & mudtM(intLine).lngJAN
        mstrSQL = mstrSQL & " ,TOKUBAI    = " & mudtM(intLine).intTOKUBAI
        mstrSQL = mstrSQL & " ,HAHOU      = " & mudtM(intLine).intHAHOU
        mstrSQL = mstrSQL & " ,ITAK       = " & mudtM(intLine).intITAK
        mstrSQL = mstrSQL & " ,TAXKUBN    = " & mudtM(intLine).intTAXKUBN
        ' The same mintSign rule applies here, with quantity and totals signed and unit prices
        ' unchanged.
        mstrSQL = mstrSQL & " ,KOSU       = " & mudtM(intLine).decKOSU * mintSign
        mstrSQL = mstrSQL & " ,DKIN       = " & mudtM(intLine).decDKIN
        mstrSQL = mstrSQL & " ,DKINS      = " & mudtM(intLine).decDKINS
        mstrSQL = mstrSQL & " ,DKINN      = " & mudtM(intLine).decDKINN
        mstrSQL = mstrSQL & " ,UKIN       = " & mudtM(intLine).decUKIN
        mstrSQL = mstrSQL & " ,UKINS      = " & mudtM(intLine).decUKINS
        mstrSQL = mstrSQL & " ,UKINN      = " & mudtM(intLine).decUKINN
        mstrSQL = mstrSQL & " ,DKEI       = " & mudtM(intLine).decDKEI * mintSign
        mstrSQL = mstrSQL & " ,DKEIS      = " & mudtM(intLine).decDKEIS * mintSign
        mstrSQL = mstrSQL & " ,DKEIN      = " & mudtM(intLine).decDKEIN * mintSign
        mstrSQL = mstrSQL & " ,UKEI       = " & mudtM(intLine).decUKEI * mintSign
        mstrSQL = mstrSQL & " ,UKEIS      = " & mudtM(intLine).decUKEIS * mintSign
        mstrSQL = mstrSQL & " ,UKEIN      = " & mudtM(intLine).decUKEIN * mintSign
        mstrSQL = mstrSQL & " ,ZKOSIN     = " & mudtM(intLine).intZKOSIN
        ' HENDATE records the update date, while SETDATE keeps the date from the insert.
        mstrSQL = mstrSQL & " ,HENDATE    = " & mintSysDate
        mstrSQL = mstrSQL & " ,KOSDATE    = " & mintSysDate
        mstrSQL = mstrSQL & " ,KOSTIME    = " & mintSystime
        mstrSQL = mstrSQL & " ,PGMID      = '" & Replace(mstrPGMID, "'", "''") & "'"
        mstrSQL = mstrSQL & "  ,HINBAN    = '" & Replace(mudtM(intLine).strHINBAN, "'", "''") & "'"
        mstrSQL = mstrSQL & "  ,COLONO    = " & mudtM(intLine).intCOLONO
        mstrSQL = mstrSQL & "  ,SIZENO    = " & mudtM(intLine).intSIZENO
        mstrSQL = mstrSQL & "  ,KISETU    = " & mudtM(intLine).intKISETU
        mstrSQL = mstrSQL & "  ,KKEI      = " & mudtM(intLine).decKKEI * mintSign
        mstrSQL = mstrSQL & "  ,KKEIS     = " & mudtM(intLine).decKKEIS * mintSign
        mstrSQL = mstrSQL & "  ,KKEIN     = " & mudtM(intLine).decKKEIN * mintSign
        mstrSQL = mstrSQL & "  ,PKEIN     = " & mudtM(intLine).decPKEIN * mintSign
        mstrSQL = mstrSQL & "  ,NDATE     = " & mudtM(intLine).intNDATE
        mstrSQL = mstrSQL & "  ,CYOUAI     = " & mudtKey.intCYOUAI
        ' DELDATE is overwritten from intERR, so an update can itself mark the line with a
        ' non-live value.
        mstrSQL = mstrSQL & " ,DELDATE = " & mudtM(intLine).intERR
        mstrSQL = mstrSQL & "  ,DDATE  = " & mudtKey.intDDATE
        mstrSQL = mstrSQL & "  ,DENP   = " & mudtKey.intDENP
        mstrSQL = mstrSQL & "  ,MPOS      = " & mudtM(intLine).intMPOS
        mstrSQL = mstrSQL & "  ,SIZEPAT   = " & mudtM(intLine).intSIZEPAT
        If mbln単価対応値引 Then
            mstrSQL = mstrSQL & "  ,NFLAG     = " & mudtM(intLine).intNFLAG
        End If
        If mbln為替 Then
            mstrSQL = mstrSQL & "  ,WDKIN   = " & mudtM(intLine).decWDKIN
            mstrSQL = mstrSQL & "  ,SENDFLAG   = " & mudtM(intLine).intSENDFLAG
        End If
        mstrSQL = mstrSQL & " ,SSIZE    = '" & Replace(strSizeName, "'", "''") & "'"
        mstrSQL = mstrSQL & " ,COLOR    = '" & Replace(strColoName, "'", "''") & "'"
        ' The row is found by the slip key from mudtKey plus the line number GYO.
        mstrSQL = mstrSQL & " WHERE "
        mstrSQL = mstrSQL & "       KAISYA = " & mintKaisya
        mstrSQL = mstrSQL & "   AND S_DATE = " & mudtKey.intS_DATE
        mstrSQL = mstrSQL & "   AND TENPO  = " & mudtKey.intTENPO
        mstrSQL = mstrSQL & "   AND KUBN   = " & mudtKey.intKUBN
        mstrSQL = mstrSQL & "   AND SIIRE  = " & mudtKey.intSIIRE
        mstrSQL = mstrSQL & "   AND SEQ    = " & mudtKey.intSEQ
        mstrSQL = mstrSQL & "   AND GYO    = " & mudtM(intLine).intGYO
        ' Only live rows, with DELDATE 0 or 99999999, are matched. A row already stamped by
        ' subMakeSQL_Delete_M, or by a DELDATE from intERR, is left untouched.
        mstrSQL = mstrSQL & "   AND DELDATE IN ( 0 , 99999999 ) "

    End Sub

    ''' <summary>
    ''' The delete is logical. No row is removed; the rows are stamped with the delete date and
    ''' moved to another KUBN value.
    ''' </summary>
    Private Sub subMakeSQL_Delete_M(ByVal blnGYO_Delete As Boolean, ByVal intLine As Integer)

        mstrSQL = " UPDATE SITZM SET "
        ' DELDATE becomes the system date, which takes the row out of the live filter used by both
        ' update and delete.
        mstrSQL = mstrSQL & "  DELDATE    = " & mintSysDate
        mstrSQL = mstrSQL & " ,KOSDATE    = " & mintSysDate
        mstrSQL = mstrSQL & " ,KOSTIME    = " & mintSystime
        ' KUBN is raised by 80 while the WHERE clause still matches the original value. For
        ' example, KUBN 1 becomes 81, and a second run of the same statement then matches no rows.
        mstrSQL = mstrSQL & " ,KUBN       = " & mudtKey.intKUBN + 80
        mstrSQL = mstrSQL & " WHERE "
        mstrSQL = mstrSQL & "       KAISYA = " & mintKaisya
        mstrSQL = mstrSQL & "   AND S_DATE = " & mudtKey.intS_DATE
        mstrSQL = mstrSQL & "   AND TENPO  = " & mudtKey.intTENPO
        mstrSQL = mstrSQL & "   AND KUBN   = " & mudtKey.intKUBN
        mstrSQL = mstrSQL & "   AND SIIRE  = " & mudtKey.intSIIRE
        mstrSQL = mstrSQL & "   AND SEQ    = " & mudtKey.intSEQ
        ' If blnGYO_Delete is False, every live line of the slip is stamped and intLine is not
        ' read. If it is True, only the line whose GYO is taken from mudtM(intLine) is stamped.
        If blnGYO_Delete Then
            mstrSQL = mstrSQL & "  AND GYO  = " & mudtM(intLine).intGYO
        End If
        ' The same live filter as the update keeps already deleted rows from being stamped again
        ' with a later date.
        mstrSQL = mstrSQL & "  AND DELDATE IN ( 0 , 99999999 ) "

    End Sub

    '*************************************************************************
    '*  Sub Name    : subMakeSQL_Insert_M
    '*  Arguments   : (i)Item : ZAIKO_M型構造体の１レコード
    '*  ReturnValues: None
    '*  Explanation : SITZMへのインサートSQLを生成する
    '*-----------------------------------------------------------------------
    '*   Date       : 2009.03.03
    '*   Explanation: 新規作成
    '*************************************************************************

    '*************************************************************************
    '*  Sub Name    : subMakeSQL_UpDate_M
    '*  Arguments   : (i)intLine : 明細の行位置
    '*  ReturnValues: None
    '*  Explanation : SITZMへのUPDATE SQLを生成する
    '*-----------------------------------------------------------------------
    '*   Date       : 2009.03.03
    '*   Explanation: 新規作成
    '*************************************************************************

    '*************************************************************************
    '*  Sub Name    : subMakeSQL_Delete_M
    '*  Arguments   : (i)blnGYO_Delete : 行単位で削除するか
    '*                (i)intLine : 明細の行位置
    '*  ReturnValues: None
    '*  Explanation : SITZMへのDELETE SQLを生成する
    '*-----------------------------------------------------------------------
    '*   Date       : 2009.03.03
    '*   Explanation: 新規作成
    '*************************************************************************

End Class
