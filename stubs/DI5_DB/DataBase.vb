' Stand-in for the data layer DI5_DB, which no registry serves: only the members that the report
' calls, running real queries through MySqlConnector. There is no Access, SQL Server or Oracle
' here: MariaDB on this machine stands in whatever the database type.
Imports MySqlConnector

Public Class DataBase
    Private ReadOnly moConnection As MySqlConnection

    ' Opens the database sDBName on the server sSource as sUser.
    Public Sub New(ByVal eDBType As Integer, ByVal sDBName As String, ByVal sPassword As String, ByVal sSource As String, ByVal sUser As String)
        Dim oBuilder As New MySqlConnectionStringBuilder With {.Server = sSource, .Database = sDBName, .UserID = sUser, .Password = sPassword}
        moConnection = New MySqlConnection(oBuilder.ConnectionString)
        moConnection.Open()
    End Sub

    Public Function ExecuteReader(ByVal sSQL As String, ByVal eBehavior As CommandBehavior) As IDataReader
        Return New MySqlCommand(sSQL, moConnection).ExecuteReader(eBehavior)
    End Function

    Public Function ExtractDataView(ByVal sSQL As String) As DataView
        Dim dt As New DataTable
        Using oAdapter As New MySqlDataAdapter(sSQL, moConnection)
            oAdapter.Fill(dt)
        End Using
        Return dt.DefaultView
    End Function

    Public Sub Dispose()
        moConnection.Dispose()
    End Sub
End Class
