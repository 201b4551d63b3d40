''' <summary>Item master HINBAN, one row per KAISYA, MAKER, HINBAN.</summary>
Public Class mclsHINBAN
    Inherits clsCommDB.mclsTableBase

    Public Structure HINBAN_Data
        Public mstrHINBAN_Nm As String
        Public mintKISETU As Integer
        Public mintITEM As Integer
        Public mintKIKAKCD1 As Integer
        Public mintKIKAKCD2 As Integer
        Public mintKIKAKCD3 As Integer
        Public mintKIKAKCD4 As Integer
        Public mintKIKAKCD5 As Integer
        Public mintKIKAKCD6 As Integer
        Public mintHINKUBN1 As Integer
        Public mintHINKUBN2 As Integer
        Public mintLABELNO As Integer
        Public mdecUKIN As Decimal
        Public mdecGENKA As Decimal
        Public mdecPRES As Decimal
        Public mintITAK As Integer
        Public mdecTEIKA As Decimal
        Public mstrCOLOR As String
        Public mintSIZEPAT As Integer
    End Structure

    Public mintKAISYA As Integer
    Public mintMAKER As Integer
    Public mstrHINBAN As String
    Public mintTNMTNO As Integer
    Public mstrPGMID As String

    Public mudtHINBAN(0) As HINBAN_Data
    Public mbln有効(HINBAN_COUNT - 1) As Boolean

    Public Sub sub品番_Clear_All()
        Throw New NotImplementedException()
    End Sub

    Public Sub sub品番_Delete_SQL(ByRef strSQL As String)
        Throw New NotImplementedException()
    End Sub

    Public Sub sub品番_Insert_SQL(ByRef strSQL As String)
        Throw New NotImplementedException()
    End Sub

    Public Sub sub品番_UpDate_SQL(ByRef strSQL As String)
        Throw New NotImplementedException()
    End Sub
End Class
