''' <summary>
''' Product master SYOHN: one row per KAISYA, TENPO, CD (= JAN); store 0 holds the master when
''' products are locked to one store.
''' </summary>
Public Class mclsSYOHN
    Inherits clsCommDB.mclsTableBase

    Public Structure SYOHN_Data
        Public mintKAISYA As Integer
        Public mintTENPO As Integer
        Public mlngCD As Long
        Public mlngSCD As Long
        Public mstrNM As String
        Public mintSIIRE As Integer
        Public mintBUMON As Integer
        Public mintMAKER As Integer
        Public mstrHINBAN As String
        Public mstrCOLOR As String
        Public mstrSSIZE As String
        Public mintURITAX As Integer
        Public mintSIRTAX As Integer
        Public mintITAK As Integer
        Public mlngTANTO As Long
        Public mdecTEIKA As Decimal
        Public mdecUKINS As Decimal
        Public mdecUKIN As Decimal
        Public mdecDKINS As Decimal
        Public mdecDKIN As Decimal
        Public mintCOLONO As Integer
        Public mintSIZENO As Integer
        Public mintKISETU As Integer
        Public mintGENKA As Integer
        Public mintPRES As Integer
        Public mintKIKAKCD1 As Integer
        Public mintKIKAKCD2 As Integer
        Public mintKIKAKCD3 As Integer
        Public mintKIKAKCD4 As Integer
        Public mintKIKAKCD5 As Integer
        Public mintKIKAKCD6 As Integer
        Public mintHINKUBN1 As Integer
        Public mintHINKUBN2 As Integer
        Public mintKINKYU As Integer
        Public mintMENKUBN As Integer
        Public mintDELDATE As Integer
        Public mintTNMTNO As Integer
        Public mstrPGMID As String
    End Structure

    Public mintKaisya As Integer
    Public mintTenpo As Integer
    Public mintTenpo_S As Integer
    Public mlngCd As Long
    Public mintKinkyu As Integer

    Public mudtSYOHN(0) As SYOHN_Data
    Public mbln有効(SYOHN_COUNT - 1) As Boolean

    Public mdecZKOSU_Sa As Decimal
    Public mdecZDKEI_Sa As Decimal
    Public mdecZUKEI_sa As Decimal

    Public Sub sub商品_Clear_All()
        Throw New NotImplementedException()
    End Sub

    Public Sub subSYOHN_Delete_SQL(ByRef strSQL As String)
        Throw New NotImplementedException()
    End Sub

    Public Sub subSYOHN_Insert_SQL(ByRef strSQL As String)
        Throw New NotImplementedException()
    End Sub

    Public Sub subSYOHN_UpDate_SQL(ByRef strSQL As String)
        Throw New NotImplementedException()
    End Sub

    Public Sub sub店間コピー_SQL_1(ByRef strSQL As String)
        Throw New NotImplementedException()
    End Sub

    Public Function Fnc送信商品ファイル処理(ByVal intMode As Integer) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function Fnc在庫差分追加() As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function Fnc店舗固定_Insert(ByVal blnZaiko As Boolean) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function Fnc商品_原価変更処理(ByVal intDate As Integer, ByVal intTime As Integer) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function Fnc取引日付_Syori(ByVal intDENPNO As Integer, ByVal intSDate As Integer, ByVal intKaisya As Integer, ByVal intTenpo As Integer, ByVal lngJAN As Long, ByVal intDate As Integer, ByVal intTime As Integer) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function Fnc店頭投入日_Syori(ByVal intNDate As Integer, ByVal intSDate As Integer, ByVal intTenpo As Integer, ByVal intKaisya As Integer, ByVal lngJAN As Long) As Boolean
        Throw New NotImplementedException()
    End Function
End Class
