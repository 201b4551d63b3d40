Imports System.IO

''' <summary>
''' Common database object of the system: the connection the host program opened, the settings,
''' the system date, the SIRTZ counters and the log.
''' </summary>
Public Class mclsCommDB

    Public mcnnMate As OracleConnection
    Public Xml初期設定 As New clsXml初期設定

    Public mintSYSDATE As Integer           'yyyyMMdd
    Public mintSYSDATE_Time As Integer      'HHmmss
    Public mintSirtzSEQ_888 As Integer
    Public mintSirtzSEQ_999 As Integer

    Private Const C_LOG As String = "clsCommDB.log"

    ''' <summary>Puts the database's date and time into mintSYSDATE and mintSYSDATE_Time.</summary>
    Public Function pfcGetSysdate() As Boolean
        Try
            Dim rdr As OracleDataReader = New OracleCommand("SELECT LOCALTIMESTAMP AS SYSTIME FROM DUAL", mcnnMate).ExecuteReader()
            rdr.Read()
            Dim dtmNow As Date = CDate(rdr("SYSTIME"))
            rdr.Close()
            mintSYSDATE = CInt(dtmNow.ToString("yyyyMMdd"))
            mintSYSDATE_Time = CInt(dtmNow.ToString("HHmmss"))
            Return True
        Catch ex As Exception
            psbログ出力ERR("clsCommDB", "pfcGetSysdate", ex)
            Return False
        End Try
    End Function

    Public Function pfcGetSirtzSEQ_888() As Boolean
        Return pfcGetSirtzSEQ(888, mintSirtzSEQ_888)
    End Function

    Public Function pfcGetSirtzSEQ_999() As Boolean
        Return pfcGetSirtzSEQ(999, mintSirtzSEQ_999)
    End Function

    ''' <summary>Raises counter intCD of SIRTZ by one; a missing row starts at 1.</summary>
    Private Function pfcGetSirtzSEQ(ByVal intCD As Integer, ByRef intSEQ As Integer) As Boolean
        Try
            Dim cmd As New OracleCommand("UPDATE SIRTZ SET SEQ = SEQ + 1 WHERE CD = :CD", mcnnMate)
            cmd.Parameters.AddWithValue("CD", intCD)
            If cmd.ExecuteNonQuery() = 0 Then
                cmd.CommandText = "INSERT INTO SIRTZ (CD, SEQ) VALUES (:CD, 1)"
                cmd.ExecuteNonQuery()
            End If
            cmd.CommandText = "SELECT SEQ FROM SIRTZ WHERE CD = :CD"
            Dim rdr As OracleDataReader = cmd.ExecuteReader()
            rdr.Read()
            intSEQ = CInt(rdr("SEQ"))
            rdr.Close()
            Return True
        Catch ex As Exception
            psbログ出力ERR("clsCommDB", "SIRTZ " & intCD, ex)
            Return False
        End Try
    End Function

    ''' <summary>Appends a dated line to the log file in the program's folder.</summary>
    Public Sub psbログ出力(ByVal strMsg As String)
        File.AppendAllText(Path.Combine(AppContext.BaseDirectory, C_LOG), Format(Now, "yyyy/MM/dd HH:mm:ss") & " " & strMsg & Environment.NewLine)
    End Sub

    Public Sub psbログ出力ERR(ByVal strPGMID As String, ByVal strSQL As String, ByVal ex As Exception)
        psbログ出力("ERR " & strPGMID & " ," & strSQL & If(ex Is Nothing, "", " ," & ex.Message))
    End Sub

End Class

''' <summary>Settings read from clsCommDB.xml beside the program when the object is made.</summary>
Public Class clsXml初期設定
    Public Property XmlMATE As Integer
    Public Property Xml発仕分配 As Integer
    Public Property Xml会社 As Integer
    Public Property Xml最終仕入Set As Integer
    Public Property Xml履歴実行 As Boolean

    Public Sub New()
        Dim xml = XElement.Load(Path.Combine(AppContext.BaseDirectory, "clsCommDB.xml"))
        XmlMATE = CInt(xml.Element("MATE").Value)
        Xml発仕分配 = CInt(xml.Element("発仕分配").Value)
        Xml会社 = CInt(xml.Element("会社").Value)
        Xml最終仕入Set = CInt(xml.Element("最終仕入Set").Value)
        Xml履歴実行 = CBool(xml.Element("履歴実行").Value)
    End Sub
End Class
