''' <summary>Tag rows TAGTR, one per slip line (record keys) and found by the search keys (_N).</summary>
Public Class mclsTAGTR
    Inherits clsCommDB.mclsTableBase

    Public Structure TAGTR_Data
        Public mintLABELNO As Integer
        Public mintNDATE As Integer
        Public mlngTANTO As Long
        Public mintITAK As Integer
        Public mintMaker As Integer
        Public mintBUMON As Integer
        Public mstrBUMONNm As String
        Public mlngJAN As Long
        Public mstrJANNM As String
        Public mintTOKUBAI As Integer
        Public mdecKOSU As Decimal
        Public mdecUKIN As Decimal
        Public mdecUKINS As Decimal
        Public mdecDKIN As Decimal
        Public mdecDKINS As Decimal
        Public mstrHINBAN As String
        Public mintCOLONO As Integer
        Public mstrCOLONM As String
        Public mintSIZENO As Integer
        Public mstrSIZENM As String
        Public mintKISETU As Integer
        Public mstrMEMO1 As String
        Public mstrMEMO2 As String
        Public mstrKISETUNM As String
        Public mstrHINKUBNNM As String
        Public mintCM1 As Integer
        Public mintCM2 As Integer
        Public mdecTEIKA As Decimal
    End Structure

    'レコードキー
    Public mintKAISYA As Integer
    Public mintS_DATE As Integer
    Public mintTENPO As Integer
    Public mintDENPNO As Integer
    Public mintKUBN As Integer
    Public mintSIIRE As Integer
    Public mintDENP As Integer
    Public mintSEQ As Integer
    Public mintGYO As Integer
    Public mintMGYO As Integer
    '検索キー
    Public mintS_DATE_N As Integer
    Public mintTENPO_N As Integer
    Public mintDENPNO_N As Integer
    Public mintKUBN_N As Integer
    Public mintSIIRE_N As Integer
    Public mintDENP_N As Integer
    Public mintSEQ_N As Integer

    Public mintTNMTNO As Integer
    Public mstrPGMID As String
    Public mudtTAGTR(0) As TAGTR_Data

    Public Sub subTAG_Clear_All()
        Throw New NotImplementedException()
    End Sub

    Public Sub SubTAGTR_CMTEIKA_Check()
        Throw New NotImplementedException()
    End Sub

    Public Sub subTAG_Delete_SQL(ByRef strSQL As String)
        Throw New NotImplementedException()
    End Sub

    Public Sub subTAG_Insert_SQL(ByRef strSQL As String)
        Throw New NotImplementedException()
    End Sub

    Public Sub subTAG_UpDate_SQL(ByRef strSQL As String)
        Throw New NotImplementedException()
    End Sub
End Class
