Imports System.Configuration
Imports Npgsql

Namespace Cylaza.Sysatro.CAS.Core
    ''' <summary>
    ''' PostgreSQL access for the BLL classes. The connection string is "EMR" of the configuration; every
    ''' value goes into the SQL as a parameter, @p0, @p1, ... in the order given (Nothing as NULL).
    ''' </summary>
    Friend Module Db
        Function Connect() As NpgsqlConnection
            Dim cn As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("EMR").ConnectionString)
            cn.Open()
            Return cn
        End Function

        Function Command(ByVal cn As NpgsqlConnection, ByVal tx As NpgsqlTransaction, ByVal sql As String, ByVal values() As Object) As NpgsqlCommand
            Dim cmd As New NpgsqlCommand(sql, cn, tx)
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("p" & i, If(values(i), DBNull.Value))
            Next
            Return cmd
        End Function

        ''' <summary>The rows of a query, with the columns named as the query names them.</summary>
        Function Table(ByVal sql As String, ByVal ParamArray values() As Object) As DataTable
            Dim dt As New DataTable
            Using cn = Connect(), cmd = Command(cn, Nothing, sql, values), rd = cmd.ExecuteReader()
                For i As Integer = 0 To rd.FieldCount - 1
                    dt.Columns.Add(rd.GetName(i), rd.GetFieldType(i))
                Next
                Dim row(rd.FieldCount - 1) As Object
                While rd.Read()
                    rd.GetValues(row)
                    dt.Rows.Add(row)
                End While
            End Using
            Return dt
        End Function

        Function Execute(ByVal sql As String, ByVal ParamArray values() As Object) As Integer
            Using cn = Connect(), cmd = Command(cn, Nothing, sql, values)
                Return cmd.ExecuteNonQuery()
            End Using
        End Function
    End Module
End Namespace
