''' <summary>
''' Writes a LocalData.ini that points the DE section at chat.db beside the executable. It runs
''' schema.sql only when that file did not exist yet. It then stores each command-line argument as a
''' chat message and prints the session id and that session's messages.
''' </summary>
Module Program
    Sub Main(args As String())
        Dim db As String = Path.Combine(AppContext.BaseDirectory, "chat.db")
        Dim isNew As Boolean = Not File.Exists(db)
        File.WriteAllText(Path.Combine(AppContext.BaseDirectory, "LocalData.ini"), "[LOCAL]" & vbLf & "DBNAME=" & db & vbLf & "[DE]" & vbLf & "PROVIDER=stubs.SqlServerFactory, stubs" & vbLf & "CONNECTION=Data Source={0}" & vbLf)
        Dim chat As New Chat_datalayer("DE")
        If isNew Then
            Dim objCn As New classConnection(db)
            objCn.ExecuteQry(File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "schema.sql")), True, Nothing, 30)
        End If
        Dim sessionId As Long = 0
        For Each message As String In args
            ' Session 0 starts a new session, and the returned id is fed back so every later
            ' argument joins it.
            sessionId = chat.insertChatInfo(sessionId, message, "O", "1", "")
        Next
        Console.WriteLine("Session " & sessionId)
        For Each row As DataRow In chat.getChatMessageList(sessionId).Rows
            Console.WriteLine(row("wcd_message"))
        Next
    End Sub
End Module
