''' <summary>Last purchase per KAISYA, TENPO, JAN (LASTSIIRE).</summary>
Public Class mclsLastSiire
    Inherits clsCommDB.mclsTableBase

    Public mintKAISYA As Integer
    Public mintTENPO As Integer
    Public mlngJAN As Long
    Public mintLDATE As Integer
    Public mintSIIRE As Integer
    Public mdecDKIN As Decimal
    Public mdecDKINS As Decimal
    Public mdecUKIN As Decimal
    Public mdecUKINS As Decimal
    Public mintTNMTNO As Integer
    Public mstrPGMID As String

    Public Function Fnc最終仕入書込み() As Boolean
        Throw New NotImplementedException()
    End Function
End Class
