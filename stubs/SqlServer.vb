' Stand-in for SQL Server on machines that have none: an ADO.NET provider that hands the T-SQL of the data layers and schema.sql to SQLite.
Public Class SqlServerFactory
    Inherits DbProviderFactory
    Public Shared ReadOnly Instance As New SqlServerFactory

    Public Overrides Function CreateConnection() As DbConnection
        Return New SqlServerConnection
    End Function
End Class

Public Class SqlServerConnection
    Inherits SqliteConnection

    Public Overrides Function CreateCommand() As SqliteCommand
        Return New SqlServerCommand With {.Connection = Me}
    End Function
End Class

Public Class SqlServerCommand
    Inherits SqliteCommand

    Public Overrides Property CommandText As String
        Get
            Return MyBase.CommandText
        End Get
        Set(value As String)
            value = Regex.Replace(value, "select\s+top\s+(\d+)\s+([^()]*)", "select $2 limit $1", RegexOptions.IgnoreCase)
            MyBase.CommandText = Regex.Replace(value, "\bint\s+identity\(1,\s*1\)", "integer", RegexOptions.IgnoreCase)
        End Set
    End Property
End Class
