''' <summary>
''' Holds the provider factory and connection-string format that classConnection uses.
''' initializeConnectionObject fills both from a named section of LocalData.ini beside the
''' executable, and getLocalData reads that file on every call.
''' </summary>
Public Module modGlobal
    Dim _prdname As String
    Friend objFactory As DbProviderFactory
    Friend strConnection As String

    Public Sub InitApplicationPrep(ByVal prdname As String)
        _prdname = prdname
    End Sub

    Public Sub initializeConnectionObject(ByVal prdname As String)
        DbProviderFactories.RegisterFactory(prdname, getLocalData("PROVIDER", prdname))
        objFactory = DbProviderFactories.GetFactory(prdname)
        strConnection = getLocalData("CONNECTION", prdname)
    End Sub

    Public Function getLocalData(ByVal key As String, ByVal section As String) As String
        Dim inSection As Boolean
        For Each line As String In File.ReadAllLines(Path.Combine(AppContext.BaseDirectory, "LocalData.ini"))
            line = line.Trim
            If line.StartsWith("[") Then
                ' Each header line resets the flag, so a key matches only under its own section,
                ' ignoring case. The "=" must follow the key directly: "DBNAME=x.db" yields
                ' "x.db", and a missing key yields Nothing.
                inSection = line.ToUpper = "[" & section.ToUpper & "]"
            ElseIf inSection AndAlso line.ToUpper.StartsWith(key.ToUpper & "=") Then
                Return line.Substring(key.Length + 1).Trim
            End If
        Next
        Return Nothing
    End Function
End Module
