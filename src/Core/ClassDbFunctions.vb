Namespace Cylaza.Mediware.CAS.Core
    ''' <summary>
    ''' Holds no state, so every call opens, uses and disposes its own connection, and callers such
    ''' as PatientFeedBackBLL can create a new instance for each query.
    ''' </summary>
    Public Class ClassDbFunctions
        ''' <summary>Fills a DataTable from a parameterised command on the PatientFeedback connection string.</summary>
        Public Function GetDataTable(ByVal sql As String, ByVal parameters As Dictionary(Of String, Object)) As Data.DataTable
            Dim table As New Data.DataTable
            ' The connection is never opened explicitly, because the adapter's Fill opens a closed
            ' connection and closes it again afterwards; the Using blocks dispose everything even
            ' when Fill throws.
            Using connection As New Npgsql.NpgsqlConnection(Configuration.ConfigurationManager.ConnectionStrings("PatientFeedback").ConnectionString)
                Using command As New Npgsql.NpgsqlCommand(sql, connection)
                    For Each parameter In parameters
                        ' Keys become parameter names and must match the @name placeholders in
                        ' sql. A Nothing value is sent as SQL NULL through DBNull.Value, and an
                        ' empty dictionary adds no parameters.
                        command.Parameters.AddWithValue(parameter.Key, If(parameter.Value, DBNull.Value))
                    Next
                    Using adapter As New Npgsql.NpgsqlDataAdapter(command)
                        ' Fill adds one column per result column and one row per result row, so a
                        ' query that matches nothing returns an empty table that still has its
                        ' columns.
                        adapter.Fill(table)
                    End Using
                End Using
            End Using
            Return table
        End Function
    End Class
End Namespace
