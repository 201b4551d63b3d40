''' <summary>
''' What the table objects (clsSYOHN, clsHINBAN, clsTAGTR, ...) share: the connection, the
''' common object and the transaction ClsSITZ gives them, and the values of the statement that
''' their last sub..._SQL builder left in strSQL.
''' </summary>
Public MustInherit Class mclsTableBase

    Public mcnnMate As OracleConnection
    Public mobjcommDB As mclsCommDB
    Public mtrnOracle As OracleTransaction

    Private mlstValues As New List(Of OracleParameter)

    ''' <summary>Starts the values of a new statement.</summary>
    Protected Sub subValues_Clear()
        mlstValues = New List(Of OracleParameter)
    End Sub

    ''' <summary>Keeps a value for the statement being built and returns its bind name.</summary>
    Protected Function V(ByVal strName As String, ByVal objValue As Object) As String
        mlstValues.Add(New OracleParameter(strName, objValue))
        Return ":" & strName
    End Function

    ''' <summary>"INSERT INTO strTable (columns) VALUES (binds)", keeping the values.</summary>
    Protected Function FncInsert_SQL(ByVal strTable As String, ByVal strColumns() As String, ByVal objValues() As Object) As String
        Dim strBinds(strColumns.Length - 1) As String
        For i As Integer = 0 To strColumns.Length - 1
            strBinds(i) = V(strColumns(i), objValues(i))
        Next
        Return "INSERT INTO " & strTable & " (" & String.Join(", ", strColumns) & ") VALUES (" & String.Join(", ", strBinds) & ")"
    End Function

    ''' <summary>"column = bind, ..." for the columns whose flag is set (every one without flags).</summary>
    Protected Function FncSet_SQL(ByVal strColumns() As String, ByVal objValues() As Object, Optional ByVal blnFlags() As Boolean = Nothing) As String
        Dim lstSet As New List(Of String)
        For i As Integer = 0 To strColumns.Length - 1
            If blnFlags Is Nothing OrElse blnFlags(i) Then lstSet.Add(strColumns(i) & " = " & V(strColumns(i), objValues(i)))
        Next
        Return String.Join(", ", lstSet)
    End Function

    ''' <summary>
    ''' Sets the cost DKIN, DKINS and the costs of every row of intKaisya and lngJAN in strTable
    ''' (scheduled stock, transfers, sales): DKEI = KOSU * DKIN, DKEIS = KOSU * DKINS.
    ''' </summary>
    Protected Function Fnc原価変更(ByVal strTable As String, ByVal intKaisya As Integer, ByVal lngJAN As Long, ByVal intDate As Integer,
                                 ByVal intTime As Integer, ByVal decDKIN As Decimal, ByVal decDKINS As Decimal) As Boolean
        subValues_Clear()
        Return FncSQL_write_Exec_No("UPDATE " & strTable & " SET DKIN = " & V("DKIN", decDKIN) & ", DKINS = " & V("DKINS", decDKINS) _
            & ", DKEI = KOSU * " & V("DKEI", decDKIN) & ", DKEIS = KOSU * " & V("DKEIS", decDKINS) _
            & ", KOSDATE = " & V("KOSDATE", intDate) & ", KOSTIME = " & V("KOSTIME", intTime) _
            & " WHERE KAISYA = " & V("KAISYA", intKaisya) & " AND JAN = " & V("JAN", lngJAN))
    End Function

    Private Function FncCommand(ByVal strSQL As String) As OracleCommand
        Dim cmd As New OracleCommand(strSQL, mcnnMate)
        cmd.Transaction = mtrnOracle
        For Each prm As OracleParameter In mlstValues
            cmd.Parameters.AddWithValue(prm.ParameterName, prm.Value)
        Next
        Return cmd
    End Function

    ''' <summary>
    ''' Runs strSQL with the values kept for it. On failure the SQL is logged and False returned;
    ''' the transaction is left to its owner.
    ''' </summary>
    Public Function FncSQL_write_Exec_No(ByVal strSQL As String) As Boolean
        Return FncSQL_Count_Exec(strSQL) >= 0
    End Function

    ''' <summary>As FncSQL_write_Exec_No, returning the rows changed, or -1 on failure.</summary>
    Protected Function FncSQL_Count_Exec(ByVal strSQL As String) As Integer
        Try
            Return FncCommand(strSQL).ExecuteNonQuery()
        Catch ex As Exception
            mobjcommDB.psbログ出力ERR(Me.GetType().Name, strSQL, ex)
            Return -1
        End Try
    End Function

    ''' <summary>Reads strSQL with the values kept for it; Nothing (and a log line) on failure.</summary>
    Protected Function FncSQL_Read(ByVal strSQL As String) As OracleDataReader
        Try
            Return FncCommand(strSQL).ExecuteReader()
        Catch ex As Exception
            mobjcommDB.psbログ出力ERR(Me.GetType().Name, strSQL, ex)
            Return Nothing
        End Try
    End Function

End Class
