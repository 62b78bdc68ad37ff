''' <summary>
''' Searching for free rooms and staff, the form's checks and the selection screen (jobs 6 and 7),
''' over HTTP against the running host, on the sample data (shop open 10:00 to 22:00).
''' </summary>
<TestFixture>
Public Class SearchTests
    ''' <summary>
    ''' Time-slot mask string, quoted ready for SQL, used as the booked-slot value in the staff and
    ''' room slot rows that the tests insert.
    ''' </summary>
    Private Const ElevenToNoon As String = "'00000000000F000000000000'"

    ''' <summary>
    ''' Every test changes rows (slots, members, settings), so each one starts again from the sample
    ''' data.
    ''' </summary>
    <SetUp>
    Public Sub LoadSample()
        Db.Reset()
    End Sub

    ''' <summary>
    ''' Reads the search result label, where both the refusal message and the accepted summary
    ''' appear.
    ''' </summary>
    Private Shared Function Result(ByVal page As PageClient) As String
        Return page.Text("lblSearchResult")
    End Function

    ''' <summary>
    ''' A refusal must show the message, hide the submit button and still offer the way back to the
    ''' main form, so a failed search can be corrected.
    ''' </summary>
    Private Shared Sub Refused(ByVal page As PageClient, ByVal message As String)
        Assert.That(Result(page), Does.Contain(message))
        Assert.That(page.Shows("cmdSubmitReservation"), [Is].False)
        Assert.That(page.Shows("cmdFromSearchResultToMain"), [Is].True)
    End Sub

    ''' <summary>
    ''' The result text is passed as the assertion message, so a wrongly refused search reports its
    ''' reason when the test fails.
    ''' </summary>
    Private Shared Sub Accepted(ByVal page As PageClient)
        Assert.That(page.Shows("cmdSubmitReservation"), [Is].True, Result(page))
    End Sub

    <Test>
    Public Sub SearchWithEnoughRoomsAndStaffShowsTheSummary()
        ' Only the customer count differs from the default form entries, so the summary must carry
        ' the default customer, service and time.
        Dim page As PageClient = PageClient.Searched("txtNoCustomer=2")
        Accepted(page)
        Assert.That(Result(page), Does.Contain("คุณสมชาย  ใจดี").And.Contain("จำนวนที่จอง 2 คน").And.Contain("S01 นวดแผนไทย").And.Contain("เวลา 11:00"))
    End Sub

    <Test>
    Public Sub SearchRefusesTooFewFreeRoomsOrStaff()
        ' Four customers ask for more rooms than the three the page reports free at the default
        ' time.
        Refused(PageClient.Searched("txtNoCustomer=4"), "มีห้องว่างในช่วงเวลาที่เลือก 3 ห้องซึ่งไม่พอกับจำนวนลูกค้า 4 คน")
        ' After booked slots are added for two sub-rooms of room 1, the page reports two free
        ' rooms, still too few for three.
        Db.Exec("INSERT INTO ReserveSubRoomTimeSlot VALUES (1, 1, CURDATE(), " & ElevenToNoon & "), (1, 2, CURDATE(), '00000000000000000000000F')")
        Refused(PageClient.Searched("txtNoCustomer=3"), "มีห้องว่างในช่วงเวลาที่เลือก 2 ห้อง")
        ' Room bookings are cleared first so that only the two added staff slots decide the
        ' refusal.
        Db.Exec("DELETE FROM ReserveSubRoomTimeSlot", "INSERT INTO ReserveStaffTimeSlot VALUES (1, CURDATE(), '00000000000C000000000000'), (2, CURDATE(), '0000000000F0000000000000')")
        Refused(PageClient.Searched("txtNoCustomer=3"), "มีพนักงานที่ว่างในช่วงเวลาที่เลือก 2 คนซึ่งไม่พอกับจำนวนลูกค้า 3 คน")
    End Sub

    <Test>
    Public Sub FormChecksRefuseBadEntriesAndFillAValidMember()
        ' Adds one deactivated member and one whose membership ended yesterday, for the two
        ' member-status refusals below.
        Db.Exec("INSERT INTO Members (MemberID, MemberCode, MemberFirstName, Activated, MemberExpiration) VALUES (2, 'M0002', 'ปิด', 0, NULL), (3, 'M0003', 'เก่า', 1, CURDATE() - INTERVAL 1 DAY)")
        Refused(PageClient.Searched("txtCustomerFirstName="), "กรุณาใส่ชื่อ นามสกุลของผู้จองด้วย")
        Refused(PageClient.SearchedAsMember(""), "สำหรับสมาชิก กรุณาใส่รหัสสมาชิกก่อน")
        Refused(PageClient.SearchedAsMember("X999"), "ไม่พบรหัสสมาชิก X999 ในระบบ")
        Refused(PageClient.SearchedAsMember("M0002"), "สถานะสมาชิกท่านนี้ไม่ได้อยู่ในสถานะทีใช้ได้")
        Refused(PageClient.SearchedAsMember("M0003"), "สมาชิกท่านหมดอายุการเป็นสมาชิก")
        Dim valid As PageClient = PageClient.SearchedAsMember("M0001")
        Assert.That(Result(valid), Does.Contain("สมาชิกรหัส M0001 คุณวิไล  ศรีสุข"))
        ' Going back to the main form must copy the member's first and last name into the customer
        ' name fields.
        valid.Click("cmdFromSearchResultToMain")
        Assert.That(valid.Text("txtCustomerFirstName") & " " & valid.Text("txtCustomerLastName"), [Is].EqualTo("วิไล ศรีสุข"))

        Refused(PageClient.Searched("txtNoCustomer="), "กรุณาใส่จำนวนลูกค้าที่จะมาใช้บริการ")
        Refused(PageClient.Searched("txtNoCustomer=abc"), "จำนวนลูกค้าที่จะมาใช้บริการต้องเป็นตัวเลขเท่านั้น")
        Refused(PageClient.Searched("txtNoCustomer=0"), "ต้องเป็นมากกว่าเท่ากับหนึ่งเท่านั้น")
        Dim yesterday As New PageClient()
        yesterday.PickDate(Today.AddDays(-1))
        yesterday.Search()
        Refused(yesterday, "วันที่ต้องการจองต้องมากกว่าหรือเท่ากับวันนี้เท่านั้น")

        Const closed As String = "เวลาที่จองไม่ได้อยู่ในช่วงเวลาเปิดทำการของร้าน"
        ' The first three searches use the default 10:00 to 22:00 hours: a start at exactly
        ' closing time is accepted, while one minute range past either end is refused.
        Refused(PageClient.Searched("cboReserveHour=09", "cboReserveMinute=45"), closed)
        Accepted(PageClient.Searched("cboReserveHour=22"))
        Refused(PageClient.Searched("cboReserveHour=22", "cboReserveMinute=15"), closed)
        ' Moving the close hour onto the following day makes the opening window run past midnight,
        ' so 01:45 is accepted, 02:15 is refused and 09:00 is still before opening.
        Db.Exec("UPDATE ProductLevel SET CloseHour = '2000-01-02 02:00:00'")
        Accepted(PageClient.Searched("cboReserveHour=01", "cboReserveMinute=45"))
        Refused(PageClient.Searched("cboReserveHour=02", "cboReserveMinute=15"), closed)
        Refused(PageClient.Searched("cboReserveHour=09"), closed)
    End Sub

    <Test>
    Public Sub SelectionListsOnlyFreeStaffAndRoomsAndWantsOneEachPerCustomer()
        ' Turns on both selection lists, then books staff 2 and sub-room 1 of room 1, so these
        ' must drop out of or change in the lists.
        Db.Exec("UPDATE Property SET ReserveAllowSelectStaff = 1, ReserveAllowSelectRoom = 1",
                "INSERT INTO ReserveStaffTimeSlot VALUES (2, CURDATE(), " & ElevenToNoon & ")",
                "INSERT INTO ReserveSubRoomTimeSlot VALUES (1, 1, CURDATE(), " & ElevenToNoon & ")")
        Dim page As New PageClient()
        ' With selection on, the search button leads to a next page instead of the result.
        Assert.That(page.Text("cmdSearchReserve"), [Is].EqualTo("หน้าต่อไป"))
        page.Search("txtNoCustomer=2")
        Assert.That(page.Options("lstReserveStaff"), [Is].EqualTo({"T01 สมศรี ใจดี", "T03 มาลี สุขใจ"}))
        Assert.That(page.Options("lstReserveRoom"), [Is].EqualTo({"ห้องคู่ - 2", "ห้องเดี่ยว"}))
        ' Each customer needs one staff member and one room: one staff for two customers is
        ' refused, then one room, and only two of each is accepted.
        page.Click("cmdSubmitSelectStaffAndRoom", "lstReserveStaff=1", "lstReserveRoom=2,3")
        Assert.That(page.Text("lblStaffRoomErrorMessage"), Does.StartWith("จำนวนพนักงานที่เลือกน้อยกว่าจำนวนลูกค้า 2 คน"))
        page.Click("cmdSubmitSelectStaffAndRoom", "lstReserveStaff=1,3", "lstReserveRoom=3")
        Assert.That(page.Text("lblStaffRoomErrorMessage"), Does.StartWith("จำนวนห้องที่เลือกน้อยกว่าจำนวนลูกค้า 2 คน"))
        page.Click("cmdSubmitSelectStaffAndRoom", "lstReserveStaff=1,3", "lstReserveRoom=2,3")
        Accepted(page)
    End Sub

    <Test>
    Public Sub SelectionOfOnlyOneKindHidesTheOtherList()
        ' Only staff selection is enabled here, so the room label and list must stay hidden.
        Db.Exec("UPDATE Property SET ReserveAllowSelectStaff = 1")
        Dim page As PageClient = PageClient.Searched()
        Assert.That(page.Shows("lblReserveRoom") OrElse page.Shows("lstReserveRoom"), [Is].False)
        ' Choosing more staff than customers is refused just as choosing fewer is.
        page.Click("cmdSubmitSelectStaffAndRoom", "lstReserveStaff=1,2")
        Assert.That(page.Text("lblStaffRoomErrorMessage"), Does.StartWith("จำนวนพนักงานที่เลือกมากกว่าจำนวนลูกค้า 1 คน"))
        page.Click("cmdSubmitSelectStaffAndRoom", "lstReserveStaff=2")
        Accepted(page)

        ' The settings are swapped so that only room selection is on, and the same hiding and
        ' count checks apply to rooms.
        Db.Exec("UPDATE Property SET ReserveAllowSelectStaff = 0, ReserveAllowSelectRoom = 1")
        page = PageClient.Searched()
        Assert.That(page.Shows("lblReserveStaff") OrElse page.Shows("lstReserveStaff"), [Is].False)
        page.Click("cmdSubmitSelectStaffAndRoom", "lstReserveRoom=1,2")
        Assert.That(page.Text("lblStaffRoomErrorMessage"), Does.StartWith("จำนวนห้องที่เลือกมากกว่าจำนวนลูกค้า 1 คน"))
    End Sub
End Class
