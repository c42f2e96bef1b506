''' <summary>
''' Tests the data layers against a database made fresh for every test. The constructor writes
''' LocalData.ini with a temporary database file and DE and POS sections sharing one provider, then
''' loads schema.sql and three employees. Each test checks results on seeded rows, then drops a
''' table and expects the same call to throw.
''' </summary>
Public Class DataLayerTests
    Dim objCn As classConnection

    Public Sub New()
        Dim provider = "PROVIDER=stubs.SqlServerFactory, stubs" & vbLf & "CONNECTION=Data Source={0}" & vbLf
        ' Path.GetTempFileName creates a new empty file, and xUnit builds a new instance per test,
        ' so tests never share data.
        File.WriteAllText(Path.Combine(AppContext.BaseDirectory, "LocalData.ini"), "[LOCAL]" & vbLf & "DBNAME=" & Path.GetTempFileName() & vbLf & "[DE]" & vbLf & provider & "[POS]" & vbLf & provider)
        initializeConnectionObject("DE")
        ' initializeConnectionObject must run first, because the classConnection constructor uses
        ' the factory and format it sets.
        objCn = New classConnection(getLocalData("DBNAME", "LOCAL"))
        Exec(File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "schema.sql")))
        Exec("insert into rsm_employee_master(rem_emp_id,rem_emp_userid,rem_fullname) values(1,'admin','Ann Admin'),(5,'eve','Eve Cash'),(5001,'bot','Bot')")
    End Sub

    Sub Exec(ByVal qry As String)
        objCn.ExecuteQry(qry, True, Nothing, 30)
    End Sub

    Function Column(ByVal dt As DataTable) As String()
        ' Reads the first column of each row as text. CStr throws on DBNull, so queried columns
        ' must not be null.
        Return dt.Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))).ToArray
    End Function

    Sub SeedInbox()
        Exec("insert into push_notify_list(pnl_id,pnl_title,pnl_message) values(1,'one','one'),(2,'two',''),(3,'three','three'),(4,'four','four')")
        ' User 1 gets notifications 1 to 3 and user 5 gets notification 4. Notification 2 has an
        ' empty message.
        Exec("insert into push_notify_list_userwise values(1,1),(2,1),(3,1),(4,5)")
        ' The inbox tests expect DE to follow user 1, linked to C2, and POS to follow user 5,
        ' linked to C1, the local system's code.
        Exec("insert into current_user_login_info values(1,'C2'),(5,'C1')")
        Exec("insert into med_local_system values('C1')")
    End Sub

    <Fact>
    Sub getListNameWiseListsEmployeesBelow5001()
        Dim chat As New Chat_datalayer("DE")
        Assert.Equal({"admin", "eve"}, Column(chat.getListNameWise()))
        Exec("drop table rsm_employee_master")
        ' After the drop, the error is expected to reach the caller rather than give an empty
        ' table.
        Assert.ThrowsAny(Of Exception)(Sub() chat.getListNameWise())
    End Sub

    <Fact>
    Sub getRoleNameWiseListsRoles()
        Exec("insert into rsm_role_master values(3,'Cashier')")
        Dim chat As New Chat_datalayer("DE")
        Assert.Equal({"Cashier"}, Column(chat.getRoleNameWise()))
        Exec("drop table rsm_role_master")
        Assert.ThrowsAny(Of Exception)(Sub() chat.getRoleNameWise())
    End Sub

    <Fact>
    Sub insertChatInfoNumbersAndReusesSessions()
        Dim chat As New Chat_datalayer("DE")
        ' Session 0 gets a new number, 1 then 2, while an existing id such as 9 comes back
        ' unchanged.
        Assert.Equal(1L, chat.insertChatInfo(0, "a", "O", "5", "/k"))
        Assert.Equal(2L, chat.insertChatInfo(0, "b", "O", "5", "/k"))
        Assert.Equal(9L, chat.insertChatInfo(9, "c", "I", "5", "/k"))
        Assert.Equal(9L, chat.insertChatInfo(9, "it's", "I", "5", "/k"))
        ' Three headers exist, for sessions 1, 2 and 9, because reusing session 9 adds none. The
        ' count comes back as a Long.
        Assert.Equal(3L, objCn.GetValueFromTbl("select count(*) from wns_chat_hdr", True, Nothing, 30))
        ' Only session 9's messages are listed, with the apostrophe kept intact.
        Assert.Equal({"c", "it's"}, Column(chat.getChatMessageList("9")))
        Exec("drop table wns_chat_dtl")
        Assert.ThrowsAny(Of Exception)(Sub() chat.insertChatInfo(9, "d", "I", "5", "/k"))
    End Sub

    <Fact>
    Sub getChatMessageListKeepsInsertionOrder()
        Dim chat As New Chat_datalayer("DE")
        chat.insertChatInfo(0, "zeta", "O", "5", "/k")
        chat.insertChatInfo(0, "other", "O", "5", "/k")
        chat.insertChatInfo(1, "alpha", "I", "5", "/k")
        Assert.Equal({"zeta", "alpha"}, Column(chat.getChatMessageList("1")))
        ' A session id that is not a number gives Nothing, not an empty table.
        Assert.Null(chat.getChatMessageList("abc"))
        Exec("drop table wns_chat_dtl")
        Assert.ThrowsAny(Of Exception)(Sub() chat.getChatMessageList("1"))
    End Sub

    <Fact>
    Sub getCustomerIdReadsTheShop()
        Dim chat As New Chat_datalayer("DE")
        ' With no shop row, the customer id is Nothing.
        Assert.Null(chat.getCustomerId())
        Exec("insert into med_shop_mast values('C10')")
        Assert.Equal("C10", chat.getCustomerId())
        Exec("drop table med_shop_mast")
        Assert.ThrowsAny(Of Exception)(Sub() chat.getCustomerId())
    End Sub

    <Fact>
    Sub genRoutingKeyTakesUserOrRole()
        Exec("insert into rsm_role_master values(3,'Cashier')")
        Dim chat As New Chat_datalayer("DE")
        Assert.Equal("/customers/C10/users/eve", chat.genRoutingKey("U", "5", "C10"))
        Assert.Equal("/customers/C10/roles/Cashier", chat.genRoutingKey("R", "3", "C10"))
        ' A kind other than U or R gives Nothing.
        Assert.Null(chat.genRoutingKey("X", "3", "C10"))
        Exec("drop table rsm_role_master")
        Assert.ThrowsAny(Of Exception)(Sub() chat.genRoutingKey("R", "3", "C10"))
    End Sub

    <Fact>
    Sub InboxListsTheProductsUserNewestFirst()
        SeedInbox()
        ' The product name is lowercase here. Notification 2, whose message is empty, is absent
        ' from the expected list.
        Assert.Equal({"three", "one"}, Column(New inboxview_datalayer("de").getmessageList()))
        Assert.Equal({"four"}, Column(New inboxview_datalayer("POS").getmessageList()))
        Exec("drop table push_notify_list")
        Assert.ThrowsAny(Of Exception)(Sub() Call New inboxview_datalayer("DE").getmessageList())
    End Sub

    <Fact>
    Sub getLoginNameFollowsTheProduct()
        SeedInbox()
        Assert.Equal({"Ann Admin"}, Column(New inboxview_datalayer("DE").getLoginName()))
        Assert.Equal({"Eve Cash"}, Column(New inboxview_datalayer("POS").getLoginName()))
        Exec("drop table current_user_login_info")
        Assert.ThrowsAny(Of Exception)(Sub() Call New inboxview_datalayer("DE").getLoginName())
    End Sub

    <Fact>
    Sub isVisibleNotifyReadsInsertOptional()
        Dim inbox As New inboxview_datalayer("DE")
        ' isVisibleNotify reads back the flag that InsertOptional stores.
        inbox.InsertOptional("N")
        Assert.Equal("N", inbox.isVisibleNotify())
        inbox.InsertOptional("Y")
        Assert.Equal("Y", inbox.isVisibleNotify())
        Exec("drop table rsm_employee_master")
        Assert.ThrowsAny(Of Exception)(Sub() inbox.InsertOptional("N"))
        Assert.ThrowsAny(Of Exception)(Sub() inbox.isVisibleNotify())
    End Sub

    <Fact>
    Sub wnsListsEveryUserId()
        Dim wns As New wns_datalayer.wns_dataLayer("DE")
        Assert.Equal({"admin", "eve", "bot"}, Column(wns.getmessageList()))
        Exec("drop table rsm_employee_master")
        Assert.ThrowsAny(Of Exception)(Sub() wns.getmessageList())
    End Sub

    <Fact>
    Sub updateReadStatusMarksOneMessageRead()
        SeedInbox()
        Dim wns As New wns_datalayer.wns_dataLayer("DE")
        wns.updateReadStatus(3)
        ' coalesce turns unread nulls into empty strings so Column can convert them, and only
        ' notification 3 is marked.
        Assert.Equal({"", "", "Y", ""}, Column(objCn.GetDataTable("select coalesce(pnl_read_sts,'') from push_notify_list order by pnl_id", Nothing)))
        Exec("drop table push_notify_list")
        Assert.ThrowsAny(Of Exception)(Sub() wns.updateReadStatus(3))
    End Sub
End Class
