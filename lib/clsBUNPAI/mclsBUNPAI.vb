''' <summary>Distribution rows BUNPAI of a slip (KAISYA, BFLAG, SDATE, DENP).</summary>
Public Class mclsBUNPAI
    Inherits clsCommDB.mclsTableBase

    Public Structure BUNPAI_Data
        Public mintTENPO As Integer
        Public mintMGYO As Integer
        Public mintGYO As Integer
        Public mstrHINBAN As String
        Public mintCOLONO As Integer
        Public mintSIZENO As Integer
        Public mlngJAN As Long
        Public mintOUTTENPO As Integer
        Public mintKOSU As Integer
    End Structure

    Public mintKAISYA As Integer
    Public mintBFLAG As Integer
    Public mintSDATE As Integer
    Public mintDENP As Integer
    Public mintTNMTNO As Integer
    Public mstrPGMID As String
    Public mudtBUNPAI(0) As BUNPAI_Data

    Public Sub sub分配_Clear_All()
        Throw New NotImplementedException()
    End Sub

    Public Sub sub分配_Delete_SQL(ByRef strSQL As String)
        Throw New NotImplementedException()
    End Sub

    Public Sub sub分配_Insert_SQL(ByVal intIdx As Integer, ByRef strSQL As String)
        Throw New NotImplementedException()
    End Sub
End Class
