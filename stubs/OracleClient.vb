' Stand-in for System.Data.OracleClient. Oracle cannot run here, so the connection and the
' transaction hand on to PostgreSQL through Npgsql; the connection string is an Npgsql one.
Imports Npgsql

Namespace System.Data.OracleClient

    Public Class OracleConnection
        Friend cnn As New NpgsqlConnection

        Public Property ConnectionString As String
            Get
                Return cnn.ConnectionString
            End Get
            Set(value As String)
                cnn.ConnectionString = value
            End Set
        End Property

        Public ReadOnly Property State As ConnectionState
            Get
                Return cnn.State
            End Get
        End Property

        Public Sub Open()
            cnn.Open()
        End Sub

        Public Sub Close()
            cnn.Close()
        End Sub

        Public Function BeginTransaction() As OracleTransaction
            Return New OracleTransaction With {.trn = cnn.BeginTransaction()}
        End Function
    End Class

    Public Class OracleTransaction
        Friend trn As NpgsqlTransaction

        Public Sub Commit()
            trn.Commit()
        End Sub

        Public Sub Rollback()
            trn.Rollback()
        End Sub
    End Class

    ''' <summary>
    ''' What the stubs use to run SQL: values go in as :NAME parameters, given as name, value pairs.
    ''' </summary>
    Friend Module OracleSql

        Private Function Cmd(cnn As OracleConnection, trn As OracleTransaction, strSQL As String, prm() As Object) As NpgsqlCommand
            Dim objCmd As New NpgsqlCommand(strSQL, cnn.cnn)
            If trn IsNot Nothing Then objCmd.Transaction = trn.trn
            For i As Integer = 0 To prm.Length - 2 Step 2
                objCmd.Parameters.AddWithValue(CStr(prm(i)), If(prm(i + 1), DBNull.Value))
            Next
            Return objCmd
        End Function

        Friend Function Fill(cnn As OracleConnection, strSQL As String, ParamArray prm() As Object) As DataTable
            Dim dtb As New DataTable
            Using rdr = Cmd(cnn, Nothing, strSQL, prm).ExecuteReader()
                dtb.Load(rdr)
            End Using
            Return dtb
        End Function

        Friend Function Exec(cnn As OracleConnection, trn As OracleTransaction, strSQL As String, ParamArray prm() As Object) As Integer
            Return Cmd(cnn, trn, strSQL, prm).ExecuteNonQuery()
        End Function

        Friend Function Scalar(cnn As OracleConnection, strSQL As String, ParamArray prm() As Object) As Object
            Return Cmd(cnn, Nothing, strSQL, prm).ExecuteScalar()
        End Function

        ''' <summary>
        ''' Runs the work; True when it throws nothing.
        ''' </summary>
        Friend Function Succeeds(ByVal work As Action) As Boolean
            Try
                work()
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' The column of a field is its name without the type prefix: mintTENPO and intTENPO are TENPO.
        ''' </summary>
        Friend Function ColumnName(ByVal strField As String) As String
            Return System.Text.RegularExpressions.Regex.Replace(strField, "^m?(int|lng|dec|str|bln)", "").ToUpper()
        End Function

        ''' <summary>
        ''' Copies the columns of a row into the fields of the same name.
        ''' </summary>
        Friend Function FromRow(Of T As Structure)(ByVal row As DataRow, ByVal udt As T) As T
            Dim obj As ValueType = udt
            For Each fld In GetType(T).GetFields()
                If row.Table.Columns.Contains(ColumnName(fld.Name)) Then
                    fld.SetValue(obj, Convert.ChangeType(row(ColumnName(fld.Name)), fld.FieldType))
                End If
            Next
            Return CType(obj, T)
        End Function

        ''' <summary>
        ''' The columns and values of the fields of the given structures; a later structure wins where
        ''' two have the same column.
        ''' </summary>
        Friend Function FieldValues(ParamArray udts() As Object) As Dictionary(Of String, Object)
            Dim dic As New Dictionary(Of String, Object)
            For Each udt In udts
                For Each fld In udt.GetType().GetFields()
                    dic(ColumnName(fld.Name)) = If(fld.GetValue(udt), "")
                Next
            Next
            Return dic
        End Function

        Friend Function Insert(cnn As OracleConnection, trn As OracleTransaction, strTable As String, dic As Dictionary(Of String, Object)) As Integer
            Dim prm As New List(Of Object)
            For Each kv In dic
                prm.Add(kv.Key)
                prm.Add(kv.Value)
            Next
            Return Exec(cnn, trn, "INSERT INTO " & strTable & " (" & String.Join(", ", dic.Keys) & ") VALUES (:" & String.Join(", :", dic.Keys) & ")", prm.ToArray())
        End Function

        ''' <summary>
        ''' Writes the rows of a slip, each with the program id, terminal and monitor number; True on success.
        ''' </summary>
        Friend Function InsertSlip(cnn As OracleConnection, trn As OracleTransaction, strTable As String, strPGMID As String, intTNMTNO As Integer,
                                   intMoniterSEQ As Integer, rows As IEnumerable(Of Dictionary(Of String, Object))) As Boolean
            Return Succeeds(Sub()
                                For Each dic In rows
                                    dic("PGMID") = strPGMID
                                    dic("TNMTNO") = intTNMTNO
                                    dic("MONITERSEQ") = intMoniterSEQ
                                    Insert(cnn, trn, strTable, dic)
                                Next
                            End Sub)
        End Function

    End Module

End Namespace
