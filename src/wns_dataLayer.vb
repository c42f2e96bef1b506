''' <summary>
''' Lists employee user ids and marks push notifications as read, both through a classConnection
''' opened on the locally configured database.
''' </summary>
Public Class wns_dataLayer
    Private objCn As classConnection
    Public Sub New(ByVal prdname As String)
        initializeConnectionObject(prdname)
        Dim ldbdata As String = getLocalData("DBNAME", "LOCAL")
        objCn = New classConnection(ldbdata)
    End Sub
    Public Function getmessageList() As DataTable
        Try
            ' Returns every employee's REM_EMP_USERID.
            Return objCn.GetDataTable("SELECT REM_EMP_USERID FROM RSM_EMPLOYEE_MASTER", Nothing)
        Catch ex As Exception
            Throw
        End Try
    End Function
    Public Function updateReadStatus(ByVal messageId As Integer)
        Try
            ' The id goes in as the @id parameter, and setting PNL_READ_STS to Y marks that
            ' notification as read.
            objCn.ExecuteQry("update push_notify_list set PNL_READ_STS = 'Y' where PNL_ID = @id", True, New Dictionary(Of String, Object) From {{"@id", messageId}}, 30000)
        Catch ex As Exception
            Throw
        End Try
    End Function
End Class
