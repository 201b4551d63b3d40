<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test starts on empty tables of the stand-in database, with a ClsSITZ set up as a calling
''' program sets it up: an open connection, an mclsCommDB given that connection, company 1.
''' </summary>
Public MustInherit Class DbTest
    Implements IDisposable

    Protected ReadOnly mcnn As New OracleConnection(Environment.GetEnvironmentVariable("ORACLE_STANDIN_CONNECTION"))
    Protected ReadOnly mobjCommDB As New clsCommDB.mclsCommDB
    Protected ReadOnly mobjSITZ As New clsSITZ.ClsSITZ

    Protected Sub New()
        mcnn.Open()
        Exec("DO $$ DECLARE t text; BEGIN FOR t IN SELECT tablename FROM pg_tables WHERE schemaname = 'public' LOOP EXECUTE 'TRUNCATE ' || t; END LOOP; END $$")
        mobjCommDB.mcnnMate = mcnn
        mobjSITZ.mcnnMate = mcnn
        mobjSITZ.mobjcommDB = mobjCommDB
        mobjSITZ.mintKaisya = 1
        mobjSITZ.mstrPGMID = "TEST"
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mcnn.Close()
    End Sub

    ''' <summary>Runs strSQL with values bound to :P0, :P1, ...</summary>
    Protected Function Exec(ByVal strSQL As String, ByVal ParamArray objValues() As Object) As Integer
        Return Cmd(strSQL, objValues).ExecuteNonQuery()
    End Function

    ''' <summary>Inserts one row: strColumns separated by commas, one value each.</summary>
    Protected Sub Ins(ByVal strTable As String, ByVal strColumns As String, ByVal ParamArray objValues() As Object)
        Dim strBinds = String.Join(",", objValues.Select(Function(o, i) ":P" & i))
        Exec("INSERT INTO " & strTable & " (" & strColumns & ") VALUES (" & strBinds & ")", objValues)
    End Sub

    ''' <summary>The rows of strSQL, values bound to :P0, :P1, ...</summary>
    Protected Function Rows(ByVal strSQL As String, ByVal ParamArray objValues() As Object) As DataRowCollection
        Dim dtb As New DataTable
        dtb.Load(Cmd(strSQL, objValues).ExecuteReader())
        Return dtb.Rows
    End Function

    Protected Function Scalar(ByVal strSQL As String, ByVal ParamArray objValues() As Object) As Object
        Dim drc = Rows(strSQL, objValues)
        Return If(drc.Count = 0, Nothing, drc(0)(0))
    End Function

    Protected Const KEY As String = "KAISYA,S_DATE,TENPO,KUBN,SIIRE,SEQ,DDATE,DENP,"

    Protected Sub SetKey(ByVal intS_DATE As Integer, ByVal intTENPO As Integer, ByVal intKUBN As Integer, ByVal intSIIRE As Integer, ByVal intSEQ As Integer, ByVal intDDATE As Integer, ByVal intDENP As Integer)
        With mobjSITZ.mudtKey
            .intS_DATE = intS_DATE : .intTENPO = intTENPO : .intKUBN = intKUBN : .intSIIRE = intSIIRE
            .intSEQ = intSEQ : .intDDATE = intDDATE : .intDENP = intDENP
        End With
    End Sub

    ''' <summary>The first column of strSQL's rows, as numbers.</summary>
    Protected Function Nums(ByVal strSQL As String, ByVal ParamArray objValues() As Object) As Decimal()
        Return Rows(strSQL, objValues).Cast(Of DataRow).Select(Function(r) CDec(r(0))).ToArray()
    End Function

    Protected Function LogText() As String
        Dim strPath = IO.Path.Combine(AppContext.BaseDirectory, "clsCommDB.log")
        Return If(IO.File.Exists(strPath), IO.File.ReadAllText(strPath), "")
    End Function

    Private Function Cmd(ByVal strSQL As String, ByVal objValues() As Object) As OracleCommand
        Dim cmdSQL As New OracleCommand(strSQL, mcnn)
        For i As Integer = 0 To objValues.Length - 1
            cmdSQL.Parameters.AddWithValue("P" & i, objValues(i))
        Next
        Return cmdSQL
    End Function
End Class
