Imports System.Globalization

''' <summary>
''' Confirming a booking (job 8) over HTTP against the running host, reading the database
''' afterwards.
''' </summary>
<TestFixture>
Public Class BookingTests
    ''' <summary>
    ''' Booking references begin with the two-digit month and the four-digit year of the booking, so
    ''' a booking made today ends with this text followed by its number within the month.
    ''' </summary>
    Private ReadOnly thisMonth As String = Today.ToString("MMyyyy", CultureInfo.InvariantCulture)

    ''' <summary>
    ''' Each test starts again from the sample data, so references such as 0001 and transaction IDs
    ''' such as 1 can be predicted.
    ''' </summary>
    <SetUp>
    Public Sub LoadSample()
        Db.Reset()
    End Sub

    ''' <summary>
    ''' Adds up the rows of the four tables that a confirmed booking writes to. "0" shows that a
    ''' refused or failed confirm left nothing behind, and Db.Scalar returns the sum as text.
    ''' </summary>
    Private Shared Function NothingWritten() As String
        Return Db.Scalar("SELECT (SELECT COUNT(*) FROM ReserveDetail) + (SELECT COUNT(*) FROM OrderTransactionFront) + (SELECT COUNT(*) FROM SlotDetailFront) + (SELECT COUNT(*) FROM ReserveProductTimeSlot)")
    End Function

    <Test>
    Public Sub ConfirmWritesTheWholeBookingAndShowsItsReference()
        ' Staff 2 and sub room 2 already work at 08:00, so their day rows are updated; staff 1 and
        ' sub room 1 get new rows. The second, non-main price is not used.
        Db.Exec("UPDATE Staffs SET Activated = 0 WHERE StaffID = 3", "UPDATE SubRoom SET Deleted = 1 WHERE SubRoomID = 3",
                "INSERT INTO ReserveStaffTimeSlot VALUES (2, CURDATE(), '00000000F000000000000000')",
                "INSERT INTO ReserveSubRoomTimeSlot VALUES (1, 2, CURDATE(), '00000000F000000000000000')",
                "INSERT INTO ProductPrice VALUES (101, 450, 0)")
        ' Search fills in a valid non-member booking at 11:00 for the first service, here for two
        ' customers, so two staff and two sub rooms are needed.
        Dim page As PageClient = PageClient.Searched("txtNoCustomer=2", "txtReserveNote=ริมหน้าต่าง")
        page.Click("cmdSubmitReservation")
        Assert.That(page.Text("lblSearchResult"), Does.EndWith("เลขที่อ้างอิงสำหรับการจอง : " & thisMonth & "0001"))
        ' After a confirm, only the button back to the main form is rendered, so the same booking
        ' cannot be confirmed twice.
        Assert.That(page.Shows("cmdFromConfirmReserveToMain") AndAlso Not page.Shows("cmdSubmitReservation"), [Is].True)

        ' ReserveDate = CURDATE() gives 1 when true. The status, the names, member 0 for a
        ' non-member, the note, the customer count and the month-year pair are joined with | so
        ' they can be compared in one string.
        Assert.That(Db.Scalar("SELECT GROUP_CONCAT(CONCAT_WS('|', ReserveDate = CURDATE(), ReserveStatusID, ReserveFirstName, ReserveLastName, ReserveMemberID, ReserveNote, NoOfCustomer, CONCAT(LPAD(ReferenceMonth, 2, '0'), ReferenceYear), ReferenceID)) FROM ReserveDetail"),
                    [Is].EqualTo("1|3|สมชาย|ใจดี|0|ริมหน้าต่าง|2|" & thisMonth & "|1"))
        ' Each hex digit is one hour of four quarter-hours, so F at position 11 marks 11:00 to
        ' 12:00. Staff 2 keeps its 08:00 F and gains the new one, while staff 1 gets a new row
        ' holding only 11:00.
        Assert.That(Db.Scalar("SELECT GROUP_CONCAT(StaffID, ':', TimeSlot ORDER BY StaffID) FROM ReserveStaffTimeSlot"), [Is].EqualTo("1:00000000000F000000000000,2:00000000F00F000000000000"))
        Assert.That(Db.Scalar("SELECT GROUP_CONCAT(SubRoomID, ':', TimeSlot ORDER BY SubRoomID) FROM ReserveSubRoomTimeSlot"), [Is].EqualTo("1:00000000000F000000000000,2:00000000F00F000000000000"))
        ' There is one transaction for each customer, each with one customer at shop 2, and the
        ' counter ends at the last ID used.
        Assert.That(Db.Scalar("SELECT GROUP_CONCAT(TransactionID, ':', TransactionStatusID, ':', NoCustomer, ':', ShopID ORDER BY TransactionID) FROM OrderTransactionFront"), [Is].EqualTo("1:3:1:2,2:3:1:2"))
        Assert.That(Db.Scalar("SELECT MaxTransactionNo FROM MaxTransactionNo"), [Is].EqualTo("2"))
        ' Both lines carry the 500.00 price. The 450 price inserted above is not the main price
        ' and is ignored.
        Assert.That(Db.Scalar("SELECT GROUP_CONCAT(TransactionID, ':', StaffID, ':', SubRoomID, ':', Price ORDER BY TransactionID) FROM OrderDetailFront"), [Is].EqualTo("1:1:1:500.00,2:2:2:500.00"))
        Assert.That(Db.Scalar("SELECT GROUP_CONCAT(ReserveID, ':', TransactionID ORDER BY TransactionID) FROM ReserveLink"), [Is].EqualTo("1:1,1:2"))
        ' Slots count quarter-hours from midnight, so 11:00 is 11 × 4 = 44 and the 60-minute end
        ' is 44 + 4 = 48.
        Assert.That(Db.Scalar("SELECT GROUP_CONCAT(TransactionID, ':', StartSlot, '-', EndSlot, ':', TIME(StartTime), '-', TIME(EndTime) ORDER BY TransactionID) FROM SlotDetailFront"), [Is].EqualTo("1:44-48:11:00:00-12:00:00,2:44-48:11:00:00-12:00:00"))
        ' The product's order count rises by the two customers in slots 44 to 47. The end slot 48
        ' is not included.
        Assert.That(Db.Scalar("SELECT GROUP_CONCAT(SlotNumber, ':', NoOrder ORDER BY SlotNumber) FROM ReserveProductTimeSlot"), [Is].EqualTo("44:2,45:2,46:2,47:2"))

        ' A second booking in the same month, at 14:00 so that it does not clash, gets the next
        ' number, 0002.
        page = PageClient.Searched("cboReserveHour=14")
        page.Click("cmdSubmitReservation")
        Assert.That(page.Text("lblSearchResult"), Does.EndWith(thisMonth & "0002"))
    End Sub

    <Test>
    Public Sub ConfirmIsRefusedWhenTakenAfterTheSearch()
        ' The search finds enough free staff and rooms. The insert below then takes them before
        ' the confirm is clicked.
        Dim page As PageClient = PageClient.Searched("txtNoCustomer=2")
        ' Sub room 1 is taken for all of 11:00, and C (1100) takes 11:00 and 11:15 of sub room 2,
        ' which leaves only sub room 3 for two customers.
        Db.Exec("INSERT INTO ReserveSubRoomTimeSlot VALUES (1, 1, CURDATE(), '00000000000F000000000000'), (1, 2, CURDATE(), '00000000000C000000000000')")
        page.Click("cmdSubmitReservation")
        Assert.That(page.Text("lblSearchResult"), Does.Contain("มีห้องว่างในช่วงเวลาที่เลือก 1 ห้องซึ่งไม่พอกับจำนวนลูกค้า 2 คน"))
        Assert.That(page.Shows("cmdSubmitReservation"), [Is].False)
        Assert.That(NothingWritten(), [Is].EqualTo("0"))

        ' The sub room rows are cleared so that the second case fails on staff alone.
        Db.Exec("DELETE FROM ReserveSubRoomTimeSlot")
        page = PageClient.Searched("txtNoCustomer=2")
        ' Hex 3 (0011) takes staff 2's 11:30 and 11:45, which leaves one free staff member for two
        ' customers.
        Db.Exec("INSERT INTO ReserveStaffTimeSlot VALUES (1, CURDATE(), '00000000000F000000000000'), (2, CURDATE(), '000000000003000000000000')")
        page.Click("cmdSubmitReservation")
        Assert.That(page.Text("lblSearchResult"), Does.Contain("มีพนักงานที่ว่างในช่วงเวลาที่เลือก 1 คนซึ่งไม่พอกับจำนวนลูกค้า 2 คน"))
        Assert.That(NothingWritten(), [Is].EqualTo("0"))
    End Sub

    <Test>
    Public Sub ConfirmThatTheDatabaseRejectsShowsAnErrorAndNoReference()
        ' The note is longer than ReserveDetail.ReserveNote takes.
        Dim page As PageClient = PageClient.Searched("txtReserveNote=" & New String("ก"c, 300))
        ' The ReserveDetail insert fails because the note is too long.
        page.Click("cmdSubmitReservation")
        Assert.That(page.Text("lblSearchResult"), Does.Contain("บันทึกการจองไม่สำเร็จ").And.Not.Contain("เลขที่อ้างอิง"))
        Assert.That(page.Shows("cmdFromSearchResultToMain") AndAlso Not page.Shows("cmdSubmitReservation"), [Is].True)
        ' No rows remain in any of the four tables, so whatever the confirm wrote before the
        ' failure is not kept.
        Assert.That(NothingWritten(), [Is].EqualTo("0"))
    End Sub

    <Test>
    Public Sub ConfirmThatReadTheLastSubRoomFreeLosesItToOneMadeMeanwhile()
        ' Staff 1 and sub room 1 are the only ones left; both already work at 08:00.
        Db.Exec("UPDATE Staffs SET Activated = 0 WHERE StaffID > 1", "UPDATE SubRoom SET Deleted = 1 WHERE SubRoomID > 1",
                "INSERT INTO ReserveStaffTimeSlot VALUES (1, CURDATE(), '00000000F000000000000000')",
                "INSERT INTO ReserveSubRoomTimeSlot VALUES (1, 1, CURDATE(), '00000000F000000000000000')")
        ' Both pages search while staff 1 and sub room 1 are still free at 11:00, so both offer
        ' the confirm button.
        Dim slow As PageClient = PageClient.Searched("txtReserveNote=slow"), other As PageClient = PageClient.Searched()
        ' The BEFORE trigger holds the slow page's ReserveDetail insert for two seconds before its
        ' row is written. The other page confirms 500 ms into that wait.
        Db.WithSlowReserveInserts("BEFORE", Sub()
                                                Dim waiting As Task = Task.Run(Sub() slow.Click("cmdSubmitReservation"))
                                                Thread.Sleep(500)
                                                other.Click("cmdSubmitReservation")
                                                waiting.Wait()
                                            End Sub)
        ' Exactly one booking is stored and exactly one page reports failure. Which of the two
        ' wins is not fixed.
        Assert.That(Db.Scalar("SELECT COUNT(*) FROM ReserveDetail"), [Is].EqualTo("1"))
        Assert.That({slow, other}.Count(Function(p) p.Text("lblSearchResult").Contains("บันทึกการจองไม่สำเร็จ")), [Is].EqualTo(1))
    End Sub

    <Test>
    Public Sub ConfirmUsesTheChosenStaffAndRooms()
        ' With both flags set, the search leads to the panel for choosing staff and rooms.
        Db.Exec("UPDATE Property SET ReserveAllowSelectStaff = 1, ReserveAllowSelectRoom = 1")
        Dim page As PageClient = PageClient.Searched("txtNoCustomer=2")
        ' Staff 2 and 3 and rooms 2 and 3 are chosen. The stored pairs show that the first staff
        ' member went with the first room and the second with the second.
        page.Click("cmdSubmitSelectStaffAndRoom", "lstReserveStaff=2,3", "lstReserveRoom=2,3")
        page.Click("cmdSubmitReservation")
        Assert.That(Db.Scalar("SELECT GROUP_CONCAT(StaffID, '/', SubRoomID ORDER BY StaffID) FROM SlotDetailFront"), [Is].EqualTo("2/2,3/3"))
    End Sub

    <Test>
    Public Sub MemberBookingStoresTheMember()
        ' The result text begins with the member code and the member's name as found in the sample
        ' data.
        Dim page As PageClient = PageClient.SearchedAsMember("M0001")
        page.Click("cmdSubmitReservation")
        Assert.That(page.Text("lblSearchResult"), Does.StartWith("สมาชิกรหัส M0001 คุณวิไล").And.EndWith(thisMonth & "0001"))
        ' Joins ReserveMemberID, the first name and SlotDetailFront.MemberID, so "1, name, 1"
        ' shows the member stored in both tables.
        Assert.That(Db.Scalar("SELECT CONCAT(d.ReserveMemberID, d.ReserveFirstName, s.MemberID) FROM ReserveDetail d, SlotDetailFront s"), [Is].EqualTo("1วิไล1"))

        ' Back to the form, switched to non-member: the member found before is not kept.
        page = PageClient.SearchedAsMember("M0001")
        page.Click("cmdFromSearchResultToMain")
        ' Switching to non-member posts back the radio group's new value.
        page.Change("optNonMember", "MemberType=optNonMember")
        ' Search supplies the non-member names, so the result now greets that customer instead of
        ' the member.
        page.Search()
        Assert.That(page.Text("lblSearchResult"), Does.StartWith("คุณสมชาย"))
        page.Click("cmdSubmitReservation")
        ' A non-member booking stores member ID 0, so the member found earlier on this page was
        ' dropped.
        Assert.That(Db.Scalar("SELECT ReserveMemberID FROM ReserveDetail WHERE ReserveFirstName = 'สมชาย'"), [Is].EqualTo("0"))
    End Sub
End Class
