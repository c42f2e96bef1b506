''' <summary>
''' Reads and writes chat data through one classConnection made in the constructor: employee and
''' role lists, session messages, new sessions and their messages, the customer id and routing keys.
''' genRoutingKey builds a key from a customer id such as getCustomerId returns. insertChatInfo
''' stores a routing key in a session header and returns the session id that getChatMessageList
''' reads. Numeric ids pass through CLng, and text values have single quotes doubled, before being
''' concatenated into SQL.
''' </summary>
Public Class Chat_datalayer

    Dim objCn As classConnection
    ''' <summary>
    ''' InitApplicationPrep and initializeConnectionObject run before getLocalData, and then the
    ''' connection is opened on the database name read under DBNAME and LOCAL.
    ''' </summary>
    Public Sub New(ByVal prdname As String)
        InitApplicationPrep(prdname)
        initializeConnectionObject(prdname)
        Dim ldbdata As String = getLocalData("DBNAME", "LOCAL")
        objCn = New classConnection(ldbdata)

    End Sub
    Public Function getListNameWise() As DataTable
        Try
            Dim dtR As New DataTable
            dtR = objCn.GetDataTable("Select REM_EMP_USERID,rem_emp_id from RSM_EMPLOYEE_MASTER WHERE REM_EMP_ID < 5001", Nothing)
            Return dtR
        Catch ex As Exception
            Throw
        End Try
    End Function
    Public Function getRoleNameWise() As DataTable
        Try
            Dim dtR As New DataTable
            dtR = objCn.GetDataTable("SELECT rrm_role_name,RRM_ROLE_ID FROM RSM_ROLE_MASTER", Nothing)
            Return dtR
        Catch ex As Exception
            Throw
        End Try
    End Function


    Public Function getChatMessageList(ByVal sessionId As String) As DataTable
        Try
            Dim dtR As New DataTable
            ' CLng converts the string id, so a non-numeric id fails before any SQL runs; messages
            ' come back in wcd_id order, each with its in/out status.
            dtR = objCn.GetDataTable("select wcd_message, wcd_in_out_sts from wns_chat_dtl inner join wns_chat_hdr on wns_chat_dtl.wcd_hdr_id = wns_chat_hdr.wch_session_id where wns_chat_hdr.wch_session_id = " & CLng(sessionId) & " order by wns_chat_dtl.wcd_id asc", Nothing)
            Return dtR
        Catch ex As Exception
            ' Only database exceptions reach the caller; any other exception, such as a failed
            ' CLng, ends the function with Nothing.
            If TypeOf ex Is DbException Then Throw
        End Try
    End Function

    ''' <summary>
    ''' A sessionId of 0 starts a new session. Any other value reuses that session and creates its
    ''' header only if it is missing. The function returns the session id used.
    ''' </summary>
    Public Function insertChatInfo(ByVal sessionId As Long, ByVal message As String, ByVal inout As String, UserOrRoleId As String, ByVal routingKey As String) As Long
        Try
            Dim dt1 As New DataTable
            Dim dt2 As New DataTable
            If sessionId = 0 Then
                dt1 = objCn.GetDataTable("select * from wns_chat_hdr", Nothing)
                If dt1.Rows.Count = 0 Then
                    sessionId = 0
                Else
                    ' A new id is the current maximum plus one, so with headers up to 41 the new
                    ' session is 42; an empty table gives 1.
                    sessionId = CLng(objCn.GetDataTable("select max(wch_session_id) from wns_chat_hdr", Nothing).Rows(0)(0))
                End If
                sessionId = sessionId + 1
                ' Doubling single quotes keeps a routing key such as a'b inside one SQL literal,
                ' and it is stored as a'b.
                Dim qry = "insert into wns_chat_hdr(wch_session_id,wch_user_group_id,wch_routing_key) values(" & sessionId & "," & CLng(UserOrRoleId) & ",'" & Replace(routingKey, "'", "''") & "')"
                objCn.ExecuteQry(qry, True, Nothing, 30000)
            Else
                dt2 = objCn.GetDataTable("select * from wns_chat_hdr where wch_session_id = " & sessionId & "", Nothing)
                If dt2.Rows.Count = 0 Then
                    Dim qry = "insert into wns_chat_hdr(wch_session_id,wch_user_group_id,wch_routing_key) values(" & sessionId & "," & CLng(UserOrRoleId) & ",'" & Replace(routingKey, "'", "''") & "')"
                    objCn.ExecuteQry(qry, True, Nothing, 30000)
                End If

            End If
            ' Each call ends by adding one detail row to the chosen session, and UserOrRoleId also
            ' fills WCD_USER_ID.
            Dim qry1 = "insert into wns_chat_dtl(WCD_HDR_ID,WCD_MESSAGE,WCD_IN_OUT_STS,WCD_USER_ID) VALUES(" & sessionId & ",'" & Replace(message, "'", "''") & "','" & Replace(inout, "'", "''") & "'," & CLng(UserOrRoleId) & ")"
            objCn.ExecuteQry(qry1, True, Nothing, 30000)
            Return sessionId
        Catch ex As Exception
            Throw
        End Try
    End Function
    Public Function getCustomerId() As String
        Dim dt As New DataTable
        Try
            dt = objCn.GetDataTable("select msm_customerid from med_shop_mast", Nothing)
            ' Only the first row is used; an empty table raises IndexOutOfRangeException, which
            ' the handler does not rethrow, so the function returns Nothing.
            Return dt.Rows(0)(0)
        Catch ex As Exception
            If TypeOf ex Is DbException Then Throw
        End Try
    End Function

    Public Function genRoutingKey(ByVal UserOrRole As String, ByVal UserOrRoleId As String, ByVal CustomerId As String) As String
        Dim RKName As String
        Dim RoutingKey As String
        Dim qry As String
        Try
            ' U looks up the employee's user id and R looks up the role name; the id must convert
            ' with CLng.
            If UserOrRole = "U" Then
                qry = "select rem_emp_userid from rsm_employee_master where rem_emp_id = " & CLng(UserOrRoleId) & ""
            ElseIf UserOrRole = "R" Then
                qry = "select rrm_role_name from rsm_role_master where rrm_role_id = " & CLng(UserOrRoleId) & ""
            End If
            RKName = objCn.GetDataTable(qry, Nothing).Rows(0)(0)
            If UserOrRole = "U" Then

                ' With customer C7 and user jdoe, this gives /customers/C7/users/jdoe; roles use
                ' the /roles/ segment instead.
                RoutingKey = "/customers/" & CustomerId & "/users/" & RKName
            ElseIf UserOrRole = "R" Then
                RoutingKey = "/customers/" & CustomerId & "/roles/" & RKName
            End If
            Return RoutingKey
        Catch ex As Exception
            If TypeOf ex Is DbException Then Throw
        End Try
    End Function

End Class
