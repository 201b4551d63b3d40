' Stand-in for System.Data.OracleClient and the Oracle server, which cannot be had here.
' Only the members that clsSITZ and its parts call. Every statement is handed on to PostgreSQL
' through Npgsql, after the Oracle forms that the code writes are turned into PostgreSQL's
' (see OracleSql). NVL, DECODE and DUAL come from oracle_compat.sql beside this file.
Imports System.Data.Common
Imports System.Text
Imports System.Text.RegularExpressions
Imports Npgsql

Public Class OracleConnection
    Implements IDisposable

    Friend ReadOnly mcnnPg As New NpgsqlConnection
    ''' <summary>The transaction begun on this connection until its Commit or Rollback.</summary>
    Friend mtrnOpen As NpgsqlTransaction

    Public Sub New()
    End Sub

    Public Sub New(ByVal strConnection As String)
        ConnectionString = strConnection
    End Sub

    Public Property ConnectionString As String
        Get
            Return mcnnPg.ConnectionString
        End Get
        Set(ByVal value As String)
            mcnnPg.ConnectionString = value
        End Set
    End Property

    Public ReadOnly Property State As ConnectionState
        Get
            Return mcnnPg.State
        End Get
    End Property

    Public Sub Open()
        mcnnPg.Open()
    End Sub

    Public Sub Close()
        mcnnPg.Close()
    End Sub

    ''' <summary>Every statement on this connection runs inside it until Commit or Rollback.</summary>
    Public Function BeginTransaction() As OracleTransaction
        mtrnOpen = mcnnPg.BeginTransaction()
        Return New OracleTransaction(Me, mtrnOpen)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        mcnnPg.Dispose()
    End Sub
End Class

Public Class OracleTransaction
    Private ReadOnly mcnn As OracleConnection
    Private ReadOnly mtrnPg As NpgsqlTransaction

    Friend Sub New(ByVal cnn As OracleConnection, ByVal trnPg As NpgsqlTransaction)
        mcnn = cnn
        mtrnPg = trnPg
    End Sub

    Public Sub Commit()
        mtrnPg.Commit()
        mcnn.mtrnOpen = Nothing
    End Sub

    Public Sub Rollback()
        mtrnPg.Rollback()
        mcnn.mtrnOpen = Nothing
    End Sub
End Class

Public Class OracleParameter
    Public Property ParameterName As String
    Public Property Value As Object

    Public Sub New(ByVal strName As String, ByVal objValue As Object)
        ParameterName = strName
        Value = objValue
    End Sub
End Class

Public Class OracleParameterCollection
    Inherits ObjectModel.Collection(Of OracleParameter)

    Public Function AddWithValue(ByVal strName As String, ByVal objValue As Object) As OracleParameter
        Dim prm As New OracleParameter(strName, objValue)
        Add(prm)
        Return prm
    End Function
End Class

Public Class OracleCommand
    Public Property CommandText As String
    Public Property Connection As OracleConnection
    ''' <summary>Kept for the callers; a statement always runs in the connection's open transaction.</summary>
    Public Property Transaction As OracleTransaction
    Public Property CommandType As CommandType = CommandType.Text
    Public ReadOnly Property Parameters As New OracleParameterCollection

    Public Sub New()
    End Sub

    Public Sub New(ByVal strSQL As String, ByVal cnn As OracleConnection)
        CommandText = strSQL
        Connection = cnn
    End Sub

    Public Function ExecuteNonQuery() As Integer
        Return Run(Function(cmd) cmd.ExecuteNonQuery())
    End Function

    Public Function ExecuteReader() As OracleDataReader
        Return Run(AddressOf ReadAll)
    End Function

    ''' <summary>
    ''' Runs the statement. Inside a transaction, a statement that fails undoes only itself and the
    ''' transaction goes on, as in Oracle; PostgreSQL would abort the whole transaction.
    ''' </summary>
    Private Function Run(Of T)(ByVal fncRun As Func(Of NpgsqlCommand, T)) As T
        Dim trn As NpgsqlTransaction = Connection.mtrnOpen
        If trn IsNot Nothing Then trn.Save("ORACLE_STATEMENT")
        Try
            Dim objResult As T
            Using cmd As NpgsqlCommand = MakeCommand()
                objResult = fncRun(cmd)
            End Using
            If trn IsNot Nothing Then trn.Release("ORACLE_STATEMENT")
            Return objResult
        Catch When trn IsNot Nothing
            trn.Rollback("ORACLE_STATEMENT")
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Reads the rows whole, so that several readers can stay open on one connection, as Oracle
    ''' allows. Column names come back upper case, as Oracle gives unquoted names.
    ''' </summary>
    Private Function ReadAll(ByVal cmd As NpgsqlCommand) As OracleDataReader
        Dim dtb As New DataTable
        Using rdr As NpgsqlDataReader = cmd.ExecuteReader()
            For i As Integer = 0 To rdr.FieldCount - 1
                Dim strName As String = rdr.GetName(i).ToUpperInvariant()
                ' Oracle hands back repeated column names unchanged, but here a repeated
                ' upper-case name gets its ordinal appended. For example, columns ID at 0 and id
                ' at 2 read back as ID and ID2, so the later one has to be looked up by the
                ' suffixed name.
                If dtb.Columns.Contains(strName) Then strName &= i.ToString()
                dtb.Columns.Add(strName, rdr.GetFieldType(i))
            Next
            Dim objValues(rdr.FieldCount - 1) As Object
            While rdr.Read()
                rdr.GetValues(objValues)
                dtb.Rows.Add(objValues)
            End While
        End Using
        Return New OracleDataReader(dtb)
    End Function

    Private Function MakeCommand() As NpgsqlCommand
        Dim cmd As New NpgsqlCommand(OracleSql.ToPostgres(CommandText), Connection.mcnnPg)
        For Each prm As OracleParameter In Parameters
            ' As in Oracle, an empty string is NULL.
            Dim objValue As Object = If(prm.Value, DBNull.Value)
            If TypeOf objValue Is String AndAlso CStr(objValue) = "" Then objValue = DBNull.Value
            cmd.Parameters.AddWithValue(prm.ParameterName.TrimStart(":"c), objValue)
        Next
        Return cmd
    End Function
End Class

''' <summary>Rows read whole by OracleCommand.ExecuteReader; it also serves DataTable.Load.</summary>
Public Class OracleDataReader
    Inherits DbDataReader

    Private ReadOnly mrdr As DataTableReader

    Friend Sub New(ByVal dtb As DataTable)
        mrdr = dtb.CreateDataReader()
    End Sub

    Public Overrides ReadOnly Property Depth As Integer
        Get
            Return mrdr.Depth
        End Get
    End Property
    Public Overrides ReadOnly Property FieldCount As Integer
        Get
            Return mrdr.FieldCount
        End Get
    End Property
    Public Overrides ReadOnly Property HasRows As Boolean
        Get
            Return mrdr.HasRows
        End Get
    End Property
    Public Overrides ReadOnly Property IsClosed As Boolean
        Get
            Return mrdr.IsClosed
        End Get
    End Property
    Public Overrides ReadOnly Property RecordsAffected As Integer
        Get
            Return mrdr.RecordsAffected
        End Get
    End Property
    Default Public Overloads Overrides ReadOnly Property Item(ByVal ordinal As Integer) As Object
        Get
            Return mrdr(ordinal)
        End Get
    End Property
    Default Public Overloads Overrides ReadOnly Property Item(ByVal name As String) As Object
        Get
            Return mrdr(name)
        End Get
    End Property
    Public Overrides Sub Close()
        mrdr.Close()
    End Sub
    Public Overrides Function GetSchemaTable() As DataTable
        Return mrdr.GetSchemaTable()
    End Function
    Public Overrides Function Read() As Boolean
        Return mrdr.Read()
    End Function
    Public Overrides Function NextResult() As Boolean
        Return mrdr.NextResult()
    End Function
    Public Overrides Function GetBoolean(ByVal ordinal As Integer) As Boolean
        Return mrdr.GetBoolean(ordinal)
    End Function
    Public Overrides Function GetByte(ByVal ordinal As Integer) As Byte
        Return mrdr.GetByte(ordinal)
    End Function
    Public Overrides Function GetBytes(ByVal ordinal As Integer, ByVal dataOffset As Long, ByVal buffer() As Byte, ByVal bufferOffset As Integer, ByVal length As Integer) As Long
        Return mrdr.GetBytes(ordinal, dataOffset, buffer, bufferOffset, length)
    End Function
    Public Overrides Function GetChar(ByVal ordinal As Integer) As Char
        Return mrdr.GetChar(ordinal)
    End Function
    Public Overrides Function GetChars(ByVal ordinal As Integer, ByVal dataOffset As Long, ByVal buffer() As Char, ByVal bufferOffset As Integer, ByVal length As Integer) As Long
        Return mrdr.GetChars(ordinal, dataOffset, buffer, bufferOffset, length)
    End Function
    Public Overrides Function GetDataTypeName(ByVal ordinal As Integer) As String
        Return mrdr.GetDataTypeName(ordinal)
    End Function
    Public Overrides Function GetDateTime(ByVal ordinal As Integer) As Date
        Return mrdr.GetDateTime(ordinal)
    End Function
    Public Overrides Function GetDecimal(ByVal ordinal As Integer) As Decimal
        Return mrdr.GetDecimal(ordinal)
    End Function
    Public Overrides Function GetDouble(ByVal ordinal As Integer) As Double
        Return mrdr.GetDouble(ordinal)
    End Function
    Public Overrides Function GetEnumerator() As IEnumerator
        Return mrdr.GetEnumerator()
    End Function
    Public Overrides Function GetFieldType(ByVal ordinal As Integer) As Type
        Return mrdr.GetFieldType(ordinal)
    End Function
    Public Overrides Function GetFloat(ByVal ordinal As Integer) As Single
        Return mrdr.GetFloat(ordinal)
    End Function
    Public Overrides Function GetGuid(ByVal ordinal As Integer) As Guid
        Return mrdr.GetGuid(ordinal)
    End Function
    Public Overrides Function GetInt16(ByVal ordinal As Integer) As Short
        Return mrdr.GetInt16(ordinal)
    End Function
    Public Overrides Function GetInt32(ByVal ordinal As Integer) As Integer
        Return mrdr.GetInt32(ordinal)
    End Function
    Public Overrides Function GetInt64(ByVal ordinal As Integer) As Long
        Return mrdr.GetInt64(ordinal)
    End Function
    Public Overrides Function GetName(ByVal ordinal As Integer) As String
        Return mrdr.GetName(ordinal)
    End Function
    Public Overrides Function GetOrdinal(ByVal name As String) As Integer
        Return mrdr.GetOrdinal(name)
    End Function
    Public Overrides Function GetString(ByVal ordinal As Integer) As String
        Return mrdr.GetString(ordinal)
    End Function
    Public Overrides Function GetValue(ByVal ordinal As Integer) As Object
        Return mrdr.GetValue(ordinal)
    End Function
    Public Overrides Function GetValues(ByVal values() As Object) As Integer
        Return mrdr.GetValues(values)
    End Function
    Public Overrides Function IsDBNull(ByVal ordinal As Integer) As Boolean
        Return mrdr.IsDBNull(ordinal)
    End Function
End Class

''' <summary>Turns the Oracle forms that the code writes into PostgreSQL's.</summary>
Friend Module OracleSql

    Private ReadOnly rgxRownum As New Regex("\bROWNUM\s*=\s*1\b", RegexOptions.IgnoreCase)
    Private ReadOnly rgxFromParen As New Regex("\bFROM\s*\(", RegexOptions.IgnoreCase)
    Private ReadOnly rgxAliasNeeded As New Regex("^\s*($|\)|,|(WHERE|GROUP|ORDER|HAVING|UNION|LIMIT)\b)", RegexOptions.IgnoreCase)

    Friend Function ToPostgres(ByVal strSQL As String) As String
        ' Outside quoted text: a full-width space is a blank, :NAME binds a parameter, and the
        ' empty literal '' is NULL, as in Oracle. Inside quoted text '' is a quote.
        Dim sb As New StringBuilder(strSQL.Length + 16)
        Dim i As Integer = 0
        While i < strSQL.Length
            Dim c As Char = strSQL(i)
            If c = "'"c Then
                Dim intEnd As Integer = i + 1
                While intEnd < strSQL.Length - 1 AndAlso (strSQL(intEnd) <> "'"c OrElse strSQL(intEnd + 1) = "'"c)
                    intEnd += If(strSQL(intEnd) = "'"c, 2, 1)
                End While
                sb.Append(If(intEnd = i + 1, "NULL", strSQL.Substring(i, Math.Min(intEnd, strSQL.Length - 1) - i + 1)))
                i = intEnd + 1
                Continue While
            ElseIf c = ChrW(&H3000) Then
                c = " "c
            ElseIf c = ":"c AndAlso i + 1 < strSQL.Length AndAlso Char.IsLetter(strSQL(i + 1)) Then
                c = "@"c
            End If
            sb.Append(c)
            i += 1
        End While
        Dim strPg As String = sb.ToString()

        ' ROWNUM = 1 keeps the first row only.
        If rgxRownum.IsMatch(strPg) Then
            ' LIMIT 1 goes at the very end of the statement, after any ORDER BY, so the first row
            ' is taken after sorting. Oracle assigns ROWNUM before ORDER BY sorts the rows.
            strPg = rgxRownum.Replace(strPg, "1 = 1") & " LIMIT 1"
        End If

        ' A sub-select in FROM needs an alias in PostgreSQL.
        Dim intStart As Integer = 0
        Dim intAlias As Integer = 0
        Do
            Dim mt As Match = rgxFromParen.Match(strPg, intStart)
            If Not mt.Success Then Exit Do
            Dim intClose As Integer = FindClose(strPg, mt.Index + mt.Length - 1)
            If intClose < 0 Then Exit Do
            If rgxAliasNeeded.IsMatch(strPg.Substring(intClose + 1)) Then
                intAlias += 1
                strPg = strPg.Insert(intClose + 1, " SUBQ" & intAlias)
            End If
            intStart = mt.Index + mt.Length
        Loop
        Return strPg
    End Function

    Private Function FindClose(ByVal strSQL As String, ByVal intOpen As Integer) As Integer
        Dim intDepth As Integer = 0
        For i As Integer = intOpen To strSQL.Length - 1
            Select Case strSQL(i)
                Case "("c
                    intDepth += 1
                Case ")"c
                    intDepth -= 1
                    If intDepth = 0 Then Return i
            End Select
        Next
        Return -1
    End Function
End Module
