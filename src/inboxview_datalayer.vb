''' <summary>
''' Serves the inbox view with push notifications for the current user, that user's full name and
''' the notification flag of employee 1. The product name given to the constructor decides the user.
''' For DE, in any letter case, the queries fix the user id at 1; otherwise they take the user
''' logged in at the local counter.
''' </summary>
Public Class inboxview_datalayer
    Dim _prdname As String
    Dim objCn As classConnection
    ''' <summary>
    ''' The product name is kept because the list and name queries branch on it.
    ''' </summary>
    Public Sub New(ByVal prdname As String)
        InitApplicationPrep(prdname)
        _prdname = prdname
        initializeConnectionObject(prdname)
        Dim ldbdata As String = getLocalData("DBNAME", "LOCAL")
        objCn = New classConnection(ldbdata)

    End Sub

    Public Function getmessageList() As DataTable

        Try
            Dim dtR As New DataTable
            If _prdname.ToUpper = "DE" Then
                dtR = objCn.GetDataTable("select PNL_TITLE,PNL_MESSAGE,PNL_TS,PNL_ID,PNL_OTHERS from push_notify_list inner join PUSH_NOTIFY_LIST_USERWISE on push_notify_list.PNL_ID = PUSH_NOTIFY_LIST_USERWISE.PNLU_PNL_ID where PUSH_NOTIFY_LIST_USERWISE.PNLU_USERID = 1  and PNL_MESSAGE<>'' order by PNL_ID desc", Nothing)
            Else
                ' The subquery takes the first login whose counter code matches med_local_system;
                ' empty messages are left out, and the highest PNL_ID comes first.
                dtR = objCn.GetDataTable("select PNL_TITLE,PNL_MESSAGE,PNL_TS,PNL_ID,PNL_OTHERS from push_notify_list inner join PUSH_NOTIFY_LIST_USERWISE on push_notify_list.PNL_ID = PUSH_NOTIFY_LIST_USERWISE.PNLU_PNL_ID where PUSH_NOTIFY_LIST_USERWISE.PNLU_USERID = ( select top 1 CULI_USER_ID from CURRENT_USER_LOGIN_INFO inner join med_local_system on CULI_COUNTER_CODE = mls_ctr_code)  and PNL_MESSAGE<>'' order by PNL_ID desc", Nothing)
            End If
            Return dtR
        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Function getLoginName() As DataTable
        Try
            Dim dtR As New DataTable
            If _prdname.ToUpper = "DE" Then
                dtR = objCn.GetDataTable("select rem_fullname from CURRENT_USER_LOGIN_INFO inner join rsm_employee_master on CURRENT_USER_LOGIN_INFO.culi_user_id = rsm_employee_master.rem_emp_id and rem_emp_id=1 ", Nothing)
            Else
                ' One name comes back per login row that joins to the local counter, so callers
                ' may get several rows or none.
                dtR = objCn.GetDataTable("select rem_fullname from CURRENT_USER_LOGIN_INFO inner join rsm_employee_master on CURRENT_USER_LOGIN_INFO.culi_user_id = rsm_employee_master.rem_emp_id inner join med_local_system  on CULI_COUNTER_CODE = mls_ctr_code", Nothing)
            End If
            Return dtR
        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Sub InsertOptional(ByVal status As String)
        Try
            ' Writes the flag for employee 1 whatever the product, with quotes in status doubled.
            objCn.ExecuteQry("update rsm_employee_master set rem_notify_enbsts = '" & Replace(status, "'", "''") & "' where rem_emp_id = 1", True, Nothing, 30000)
        Catch ex As Exception
            Throw
        End Try

    End Sub
    Public Function isVisibleNotify() As String

        Try
            ' Reads the flag that InsertOptional writes.
            Return objCn.GetValueFromTbl("select rem_notify_enbsts from rsm_employee_master where REM_EMP_ID = 1", True, Nothing, 30)
        Catch ex As Exception
            Throw
        End Try

    End Function

End Class
