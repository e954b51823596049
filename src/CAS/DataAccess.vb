' Each call opens its own connection from the "CAS" connection string, builds a command whose
' values become the parameters p0, p1, … in the order given, and closes the connection and command
' before it returns. GetDataTable fills a new DataTable through an adapter. Execute runs the whole
' SQL text inside a transaction that is committed only after ExecuteNonQuery returns, so an
' exception skips the commit.
Imports System.Configuration
Imports Npgsql

Namespace Cylaza.Mediware.CAS.Core

    ''' <summary>Runs SQL on the database named by the connection string "CAS"; values go in as @p0, @p1, …</summary>
    Public Class DataAccess

        Private Shared Function NewCommand(con As NpgsqlConnection, sql As String, values() As Object) As NpgsqlCommand
            Dim cmd As New NpgsqlCommand(sql, con)
            For i As Integer = 0 To values.Length - 1
                ' The name "p" & i matches "@p0", "@p1", … in the SQL, so values must be passed in
                ' placeholder order. Nothing is sent as DBNull.Value, which the SQL sees as NULL.
                ' AddWithValue takes the parameter type from the .NET value, so a String() becomes
                ' an array parameter, as unnest(@p3) and cardinality(@p3) expect.
                cmd.Parameters.AddWithValue("p" & i, If(values(i), DBNull.Value))
            Next
            Return cmd
        End Function

        Private Shared Function Open() As NpgsqlConnection
            Dim con As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("CAS").ConnectionString)
            con.Open()
            Return con
        End Function

        Public Shared Function GetDataTable(sql As String, ParamArray values() As Object) As DataTable
            Dim dt As New DataTable
            Using con As NpgsqlConnection = Open(), cmd As NpgsqlCommand = NewCommand(con, sql, values)
                Call New NpgsqlDataAdapter(cmd).Fill(dt)
            End Using
            Return dt
        End Function

        ''' <summary>Runs one or more statements in one transaction; returns the rows changed</summary>
        Public Shared Function Execute(sql As String, ParamArray values() As Object) As Integer
            Using con As NpgsqlConnection = Open(), tran As NpgsqlTransaction = con.BeginTransaction(), cmd As NpgsqlCommand = NewCommand(con, sql, values)
                ' With several statements in one text, this is the sum of the rows that all of
                ' them changed.
                Dim rows As Integer = cmd.ExecuteNonQuery()
                tran.Commit()
                Return rows
            End Using
        End Function

    End Class

End Namespace
