' Runs SQL text against SQL Server through one shared module-level connection and returns the
' result as a DataSet, a DataTable, an ADODB Recordset, a single value as a string, or a count of
' affected rows. openConnection builds a connection from INI settings but neither opens nor stores
' it, so a caller must assign its result to Connection before any helper runs, since every helper
' uses Connection directly. Each helper opens Connection if it is closed and then fills or
' executes. getdatatable fills a DataTable and hands it to ConvertToRecordset, which uses
' TranslateType to pick each field's type.
Imports System.Data.Common
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports ADODB

Module modSql
    ''' <summary>
    ''' Every helper shares this one connection. Each opens it when closed and none closes
    ''' it, so it stays open between calls.
    ''' </summary>
    Public Connection As SqlConnection
    ''' <summary>
    ''' Host and port are joined with a comma, so URL "db1" and port "1433" give "Server=db1,1433".
    ''' The database name and password pass through Decrypt with encText, while the URL and port are
    ''' used exactly as read.
    ''' </summary>
    Public Function openConnection() As SqlConnection
        Dim srvr As String
        srvr = ReadIni("SETTINGS", "URL", "")
        Dim db As String = Decrypt(ReadIni("SETTINGS", "dbName", ""), encText)
        Dim pass As String = Decrypt(ReadIni("SETTINGS", "dbPass", ""), encText)
        Dim port As String = ReadIni("SETTINGS", "dbPort", "")
        Dim cstring As String
        cstring = "Server=" & srvr & "," & port & ";Database=" & db & ";User Id=sa;Password=" & pass & ";MultipleActiveResultSets=true"
        Dim cs As SqlConnection
        cs = New SqlConnection(cstring)
        Return cs
    End Function

    Public Function getsqldata(ByVal squry As String) As DataSet
        Dim da As SqlDataAdapter
        Dim ds As New DataSet
        If Connection.State = ConnectionState.Closed Then
            Connection.Open()
        End If
        da = New SqlDataAdapter(squry, Connection)
        ' Fill puts each result set into its own table, so a batch of two SELECT statements yields
        ' two tables in the DataSet.
        da.Fill(ds)
        Return ds
    End Function
    Public Function getsqldatatable(ByVal squry As String) As DataTable
        Dim da As SqlDataAdapter
        Dim d2 As New DataTable
        If Connection.State = ConnectionState.Closed Then
            Connection.Open()
        End If
        da = New SqlDataAdapter(squry, Connection)
        ' A timeout of 0 waits without limit, whereas getsqldata keeps the default command
        ' timeout.
        da.SelectCommand.CommandTimeout = 0
        da.Fill(d2)
        Return d2
    End Function

    Public Function getdatatable(ByVal squry As String) As ADODB.Recordset
        Dim da As SqlDataAdapter
        Dim d2 As New DataTable
        If Connection.State = ConnectionState.Closed Then
            Connection.Open()
        End If
        da = New SqlDataAdapter(squry, Connection)
        da.SelectCommand.CommandTimeout = 0
        da.Fill(d2)
        ' Returns the same rows as getsqldatatable, but as an in-memory ADODB recordset.
        Return ConvertToRecordset(d2)
    End Function


    Public Function changedata(ByVal squery As String) As Integer
        Dim cmd As SqlClient.SqlCommand
        Dim Retval As Integer
        ' The command is bound before the connection is opened because only execution needs an
        ' open connection.
        cmd = New SqlClient.SqlCommand(squery, Connection)
        If Connection.State = ConnectionState.Closed Then
            Connection.Open()
        End If
        ' Gives the number of rows changed by INSERT, UPDATE or DELETE, and -1 for other statement
        ' types.
        Retval = cmd.ExecuteNonQuery
        Return Retval
    End Function
    Public Function ReturnFieldName(ByVal squry As String) As String
        Dim dtst As New DataSet
        Dim ReturnVal As String
        If Connection.State = ConnectionState.Closed Then
            Connection.Open()
        End If
        Dim da As New SqlDataAdapter(squry, Connection)
        da.Fill(dtst)
        ' Reads only the first column of the first row of the first table. No rows gives Nothing,
        ' and a DBNull value becomes an empty string through ToString.
        If dtst.Tables(0).Rows.Count > 0 Then
            ReturnVal = dtst.Tables(0).Rows(0).Item(0).ToString
            Return ReturnVal
        End If
        Return Nothing
    End Function


    ''' <summary>
    ''' Take DataTable object and transform entire table into ADODB Recordset object
    ''' </summary>
    Public Function ConvertToRecordset(ByVal inTable As DataTable) As ADODB.Recordset
        Dim result As New ADODB.Recordset()
        ' A client-side cursor lets the recordset hold rows with no data source behind it.
        result.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        Dim resultFields As ADODB.Fields = result.Fields
        Dim inColumns As System.Data.DataColumnCollection = inTable.Columns
        Dim dc As DataColumn

        For Each dc In inColumns
            ' A MaxLength of -1 means no set limit and is sent as Integer.MaxValue. A string
            ' column with MaxLength 50 gets a defined size of 50.
            resultFields.Append(dc.ColumnName, TranslateType(dc.DataType), If(dc.MaxLength < 0, Integer.MaxValue, dc.MaxLength),
                                If(dc.AllowDBNull, ADODB.FieldAttributeEnum.adFldIsNullable,
                                    ADODB.FieldAttributeEnum.adFldUnspecified), Nothing)
        Next

        ' Opening with missing source and connection makes a disconnected recordset, so all fields
        ' must be appended before this call.
        result.Open(Reflection.Missing.Value, Reflection.Missing.Value,
                    ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic, 0)

        For Each dr As DataRow In inTable.Rows
            result.AddNew(Reflection.Missing.Value, Reflection.Missing.Value)
            For columnIndex As Integer = 0 To inColumns.Count - 1
                ' Values are copied by index, which matches because the fields were appended in
                ' the same inColumns order.
                resultFields(columnIndex).Value = dr(columnIndex)
            Next
        Next

        Return result
    End Function
    Private Function TranslateType(ByVal columnType As Type) As ADODB.DataTypeEnum
        ' Matching is on the type's full name. Decimal maps to currency, and unlisted types such
        ' as String or Guid fall through to adVarChar.
        Select Case columnType.UnderlyingSystemType.ToString()
            Case "System.Boolean"
                Return ADODB.DataTypeEnum.adBoolean

            Case "System.Byte"
                Return ADODB.DataTypeEnum.adUnsignedTinyInt

            Case "System.Char"
                Return ADODB.DataTypeEnum.adChar

            Case "System.DateTime"
                Return ADODB.DataTypeEnum.adDate

            Case "System.Decimal"
                Return ADODB.DataTypeEnum.adCurrency

            Case "System.Double"
                Return ADODB.DataTypeEnum.adDouble

            Case "System.Int16"
                Return ADODB.DataTypeEnum.adSmallInt

            Case "System.Int32"
                Return ADODB.DataTypeEnum.adInteger

            Case "System.Int64"
                Return ADODB.DataTypeEnum.adBigInt

            Case "System.SByte"
                Return ADODB.DataTypeEnum.adTinyInt

            Case "System.Single"
                Return ADODB.DataTypeEnum.adSingle

            Case "System.UInt16"
                Return ADODB.DataTypeEnum.adUnsignedSmallInt

            Case "System.UInt32"
                Return ADODB.DataTypeEnum.adUnsignedInt

            Case "System.UInt64"
                Return ADODB.DataTypeEnum.adUnsignedBigInt

            Case Else
                Return ADODB.DataTypeEnum.adVarChar

        End Select
    End Function


End Module
