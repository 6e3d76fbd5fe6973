' Stand-in for the Jet OLE DB provider (System.Data.OleDb), which exists only on Windows and which
' Mono does not implement. It reads the Access file through System.Data.Odbc and the MDBTools ODBC
' driver, running the command's own SQL; only the members that main.vb calls are here.
Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Friend ReadOnly OdbcConnection As New Odbc.OdbcConnection

        Public Sub New(ByVal connectionString As String)
            Dim jet As New Common.DbConnectionStringBuilder With {.ConnectionString = connectionString}
            OdbcConnection.ConnectionString = "Driver=MDBTools;DBQ=" & jet("Data Source") & ";"
        End Sub

        Public Sub Open()
            OdbcConnection.Open()
        End Sub

        Public Sub Close()
            OdbcConnection.Close()
        End Sub
    End Class

    Public Class OleDbCommand
        Public Property Connection As OleDbConnection
        Public Property CommandText As String
    End Class

    Public Class OleDbDataAdapter
        Public Property SelectCommand As OleDbCommand

        Public Function Fill(ByVal dataTable As DataTable) As Integer
            Using adapter As New Odbc.OdbcDataAdapter(SelectCommand.CommandText, SelectCommand.Connection.OdbcConnection)
                Return adapter.Fill(dataTable)
            End Using
        End Function
    End Class

End Namespace
