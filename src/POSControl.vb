Imports MySql.Data.MySqlClient
Imports System.Configuration

Namespace POSMySQL.POSControl

    Public Class CDBUtil

        'Opens the connection that web.config names "POSConnection".
        Public Function EstablishConnection() As MySqlConnection
            ' The caller gets an opened connection and owns it.
            Dim objCnn As New MySqlConnection(ConfigurationManager.ConnectionStrings("POSConnection").ConnectionString)
            objCnn.Open()
            Return objCnn
        End Function

        'Runs a query; values are bound in order as @p0, @p1, ...
        Public Function List(ByVal sqlStatement As String, ByVal objCnn As MySqlConnection, ByVal ParamArray values() As Object) As DataTable
            Dim dt As New DataTable
            ' The command has no transaction; Fill loads every result row into dt.
            Dim adapter As New MySqlDataAdapter(CreateCommand(sqlStatement, objCnn, Nothing, values))
            adapter.Fill(dt)
            Return dt
        End Function

        Public Function sqlExecute(ByVal sqlStatement As String, ByVal objCnn As MySqlConnection, ByVal objTrans As MySqlTransaction, ByVal ParamArray values() As Object) As Integer
            ' The result is the affected-row count; when objTrans is not Nothing, it runs inside
            ' that transaction.
            Return CreateCommand(sqlStatement, objCnn, objTrans, values).ExecuteNonQuery()
        End Function

        Private Function CreateCommand(ByVal sqlStatement As String, ByVal objCnn As MySqlConnection, ByVal objTrans As MySqlTransaction, ByVal values() As Object) As MySqlCommand
            Dim cmd As New MySqlCommand(sqlStatement, objCnn, objTrans)
            ' Binding is by position: values(i) becomes @p{i}, so SQL text built with
            ' ParameterNames must start at the same index; an empty array binds nothing.
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            Return cmd
        End Function
    End Class

    Public Class FormatClass
    End Class

End Namespace
