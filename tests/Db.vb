Imports Npgsql

''' <summary>The program's database, as the settings name it.</summary>
Public Module Db

    Public Const CONNECT As String = "Host=127.0.0.1;Port=54554;Username=postgres;Database=mt0554"

    Private Function Cmd(cnn As NpgsqlConnection, strSQL As String, prm() As Object) As NpgsqlCommand
        Dim c As New NpgsqlCommand(strSQL, cnn)
        For i = 0 To prm.Length - 1
            c.Parameters.AddWithValue("p" & i, prm(i))
        Next
        Return c
    End Function

    ''' <summary>Runs SQL whose values are the parameters :p0, :p1 …</summary>
    Public Function Rows(strSQL As String, ParamArray prm() As Object) As DataTable
        Using cnn As New NpgsqlConnection(CONNECT)
            cnn.Open()
            Dim dtb As New DataTable
            dtb.Load(Cmd(cnn, strSQL, prm).ExecuteReader())
            Return dtb
        End Using
    End Function

    Public Sub Exec(strSQL As String, ParamArray prm() As Object)
        Using cnn As New NpgsqlConnection(CONNECT)
            cnn.Open()
            Cmd(cnn, strSQL, prm).ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>The first column of every row, joined by spaces.</summary>
    Public Function Joined(strSQL As String, ParamArray prm() As Object) As String
        Return String.Join(" ", Rows(strSQL, prm).Rows.Cast(Of DataRow).Select(Function(r) r(0)))
    End Function

    Public Function Value(strSQL As String, ParamArray prm() As Object) As Object
        Dim dtb = Rows(strSQL, prm)
        Return If(dtb.Rows.Count = 0, Nothing, dtb.Rows(0)(0))
    End Function

    ''' <summary>Empties the data tables; the messages stay.</summary>
    Public Sub Reset()
        Exec("TRUNCATE SYSTM, SNAME, TAXMF, TENPO, SYOHN, SYOHNPR, SYOHN_SOUSIN, KAKUDOUP, IDOTZ, SIRTZ")
    End Sub

    ''' <summary>Inserts rows given as comma-separated values of the listed columns.</summary>
    Public Sub Seed(strTable As String, strColumns As String, ParamArray strRows() As String)
        Dim n = strColumns.Split(","c).Length
        Dim strSQL = "INSERT INTO " & strTable & " (" & strColumns & ") VALUES (" &
                     String.Join(", ", Enumerable.Range(0, n).Select(Function(i) ":p" & i)) & ")"
        For Each strRow In strRows
            Exec(strSQL, strRow.Split(","c).Select(Function(v) If(IsNumeric(v), CObj(CDec(v)), CObj(v))).ToArray())
        Next
    End Sub

End Module
