''' <summary>
''' Wraps one provider connection, built from the factory and connection-string format that
''' modGlobal holds. Every query goes through CreateCommand, which opens the connection when needed
''' and attaches dictionary entries as named parameters. GetDataTable always closes the connection
''' afterwards, while ExecuteQry and GetValueFromTbl close it only when closeConn is True.
''' </summary>
Public Class classConnection
    Dim objCn As DbConnection

    Public Sub New(ByVal dbname As String)
        objCn = objFactory.CreateConnection()
        ' objFactory and strConnection must already be set by initializeConnectionObject. For
        ' example, the format "Data Source={0}" with dbname "chat.db" gives "Data Source=chat.db".
        objCn.ConnectionString = String.Format(strConnection, dbname)
    End Sub

    Private Function CreateCommand(ByVal qry As String, ByVal params As Dictionary(Of String, Object), ByVal timeout As Integer) As DbCommand
        If objCn.State <> ConnectionState.Open Then objCn.Open()
        Dim cmd As DbCommand = objCn.CreateCommand()
        cmd.CommandText = qry
        cmd.CommandTimeout = timeout
        If params IsNot Nothing Then
            For Each param In params
                Dim prm As DbParameter = cmd.CreateParameter()
                prm.ParameterName = param.Key
                prm.Value = param.Value
                cmd.Parameters.Add(prm)
            Next
        End If
        Return cmd
    End Function

    Public Function GetDataTable(ByVal qry As String, ByVal params As Dictionary(Of String, Object)) As DataTable
        Dim dt As New DataTable
        Try
            Using reader As DbDataReader = CreateCommand(qry, params, 30).ExecuteReader()
                dt.Load(reader)
            End Using
            Return dt
        Finally
            objCn.Close()
        End Try
    End Function

    Public Function ExecuteQry(ByVal qry As String, ByVal closeConn As Boolean, ByVal params As Dictionary(Of String, Object), ByVal timeout As Integer) As Integer
        Try
            Return CreateCommand(qry, params, timeout).ExecuteNonQuery()
        Finally
            ' With closeConn False the connection stays open, and the next CreateCommand reuses
            ' it.
            If closeConn Then objCn.Close()
        End Try
    End Function

    Public Function GetValueFromTbl(ByVal qry As String, ByVal closeConn As Boolean, ByVal params As Dictionary(Of String, Object), ByVal timeout As Integer) As Object
        Try
            Return CreateCommand(qry, params, timeout).ExecuteScalar()
        Finally
            If closeConn Then objCn.Close()
        End Try
    End Function
End Class
