''' <summary>
''' clsReserveMySQL against the running MariaDB, on the sample data.
''' </summary>
<TestFixture>
Public Class ReserveSqlTests
    Private ReadOnly reserveSQL As New pRoMiSeReserve.clsReserveMySQL

    <SetUp>
    Public Sub LoadSample()
        Db.Reset()
    End Sub

    ''' <summary>
    ''' Runs work on its own connection and transaction and commits only when work returns. If work
    ''' throws, the connection is disposed and nothing is committed.
    ''' </summary>
    Private Function InTransaction(Of T)(ByVal work As Func(Of OdbcConnection, OdbcTransaction, T)) As T
        Using cnn As OdbcConnection = Db.Connect()
            Dim trans As OdbcTransaction = cnn.BeginTransaction()
            Dim result As T = work(cnn, trans)
            trans.Commit()
            Return result
        End Using
    End Function

    ''' <summary>
    ''' Each call takes the next ID in a separate committed transaction, so each call sees the
    ''' counter left by the one before.
    ''' </summary>
    Private Function NextTransactionID(ByVal comID As Integer) As Integer
        Return InTransaction(Function(cnn, trans) reserveSQL.GetNewTransactionID(cnn, trans, comID))
    End Function

    <Test>
    Public Sub NewTransactionIDIsSeededOnceThenCountsUp()
        ' Computer 1 has 50 in OrderTransaction. Computer 2 has 70 there and 120 in
        ' OrderTransactionFront. Computer 0 has no rows.
        Db.Exec("INSERT INTO OrderTransaction (TransactionID, ComputerID) VALUES (50, 1), (70, 2)",
                "INSERT INTO OrderTransactionFront (TransactionID, ComputerID) VALUES (120, 2)")
        ' With no rows the result is 1. Computer 1 gets 50 + 1, and computer 2 starts from the
        ' higher of its two tables, 120 + 1.
        Assert.That(NextTransactionID(0), [Is].EqualTo(1))
        Assert.That(NextTransactionID(1), [Is].EqualTo(51))
        Assert.That(NextTransactionID(2), [Is].EqualTo(121))
        ' A later call counts on from the stored counter, which then holds 122.
        Assert.That(NextTransactionID(2), [Is].EqualTo(122))
        Assert.That(Db.Scalar("SELECT MaxTransactionNo FROM MaxTransactionNo WHERE ComputerID = 2"), [Is].EqualTo("122"))
    End Sub

    <Test>
    Public Sub ReferenceCountsUpWithinAMonthAndRestartsInTheNext()
        ' Two bookings fall in one month and one in the next.
        Db.Exec("INSERT INTO ReserveDetail (ReserveID, ReserveDate) VALUES (1, '2026-03-02'), (2, '2026-03-20'), (3, '2026-04-01')")
        Dim march As New Date(2026, 3, 2), april As New Date(2026, 4, 1)
        ' The result is the month, the year and a per-month number padded to four digits. The
        ' first booking in the month gets 0001, the second 0002, and the next month starts again
        ' at 0001.
        Assert.That(InTransaction(Function(cnn, trans) reserveSQL.InsertReserveReference(cnn, trans, 1, march)), [Is].EqualTo("0320260001"))
        Assert.That(InTransaction(Function(cnn, trans) reserveSQL.InsertReserveReference(cnn, trans, 2, march)), [Is].EqualTo("0320260002"))
        Assert.That(InTransaction(Function(cnn, trans) reserveSQL.InsertReserveReference(cnn, trans, 3, april)), [Is].EqualTo("0420260001"))
        ' The parts are stored in separate columns, with the month kept without its leading zero.
        Assert.That(Db.Scalar("SELECT CONCAT(ReferenceID, '/', ReferenceMonth, '/', ReferenceYear) FROM ReserveDetail WHERE ReserveID = 2"), [Is].EqualTo("2/3/2026"))
    End Sub

    <Test>
    Public Sub ProductSlotsAreRaisedWhereTheyExistAndInsertedElsewhere()
        ' Product 101 already has slots 5 and 6 with one order each. Product 102 has slot 4 on the
        ' same day.
        Db.Exec("INSERT INTO ReserveProductTimeSlot (ProductID, ReserveDate, SlotNumber, NoOrder) VALUES (101, '2026-03-02', 5, 1), (101, '2026-03-02', 6, 1), (102, '2026-03-02', 4, 7)")
        ' Adds 2 orders for slots 4 up to 8 on that date, with 8 itself excluded. Slots 5 and 6 go
        ' from 1 to 3, the missing slots 4 and 7 are inserted with 2, and product 102 stays at 7.
        InTransaction(Function(cnn, trans) reserveSQL.InsertOrUpdateProductTimeSlot(cnn, trans, 101, "{ d '2026-03-02' }", 4, 8, 2))
        Dim slots As DataTable = Db.Rows("SELECT SlotNumber, NoOrder FROM ReserveProductTimeSlot WHERE ProductID = 101 ORDER BY SlotNumber")
        Assert.That(slots.AsEnumerable().Select(Function(r) r(0) & ":" & r(1)), [Is].EqualTo({"4:2", "5:3", "6:3", "7:2"}))
        Assert.That(Db.Scalar("SELECT NoOrder FROM ReserveProductTimeSlot WHERE ProductID = 102"), [Is].EqualTo("7"))
        ' A day with no rows yet, from slot 0 (midnight).
        InTransaction(Function(cnn, trans) reserveSQL.InsertOrUpdateProductTimeSlot(cnn, trans, 101, "{ d '2026-03-03' }", 0, 2, 1))
        Assert.That(Db.Scalar("SELECT GROUP_CONCAT(SlotNumber, ':', NoOrder ORDER BY SlotNumber) FROM ReserveProductTimeSlot WHERE ReserveDate = '2026-03-03'"), [Is].EqualTo("0:1,1:1"))
    End Sub

    <Test>
    Public Sub ReservationIDIsTheRowThisInsertAdded()
        ' Another terminal's booking is inserted and committed while this insert's trigger waits.
        Db.WithSlowReserveInserts("AFTER", Sub()
                                               ' The AFTER trigger holds the slow insert for two
                                               ' seconds after its row is written. Meanwhile, at
                                               ' 500 ms, another ReserveDetail row is inserted on a
                                               ' separate connection.
                                               Dim otherTerminal As Task = Task.Run(Sub()
                                                                                        Thread.Sleep(500)
                                                                                        Db.Exec("INSERT INTO ReserveDetail (ReserveDate) VALUES (CURDATE())")
                                                                                    End Sub)
                                               Dim reserveID As Integer = InTransaction(Function(cnn, trans) reserveSQL.InsertReservationDetail(cnn, trans, "CURDATE()", "สมชาย", "ใจดี", 0, 1, 1, "slow", ""))
                                               otherTerminal.Wait()
                                               ' The ID returned must be the slow row's own ID, not
                                               ' the ID of the row added meanwhile.
                                               Assert.That(CStr(reserveID), [Is].EqualTo(Db.Scalar("SELECT ReserveID FROM ReserveDetail WHERE ReserveNote = 'slow'")))
                                           End Sub)
    End Sub

    ''' <summary>
    ''' Lists each staff member as StaffID:TimeSlot for product 101 on one day, with - where that
    ''' staff member has no slot row that day. selected is a comma list of staff IDs, and an empty
    ''' one returns all.
    ''' </summary>
    Private Function StaffSlots(ByVal useQueue As Boolean, ByVal selected As String) As String()
        Using cnn As OdbcConnection = Db.Connect()
            Dim dt As DataTable = reserveSQL.GetStaffTimeSlot(cnn, 101, New Date(2026, 3, 2), useQueue, selected)
            Return dt.AsEnumerable().Select(Function(r) CStr(r("StaffID") & ":" & If(IsDBNull(r("TimeSlot")), "-", r("TimeSlot")))).ToArray()
        End Using
    End Function

    <Test>
    Public Sub StaffSlotsComeForTheDayFromStaffOrTheQueue()
        ' Staff 3 is deactivated but queued on the day. Staff 1 has a slot row and a queue entry
        ' only on the next day.
        Db.Exec("UPDATE Staffs SET Activated = 0 WHERE StaffID = 3",
                "INSERT INTO ReserveStaffTimeSlot (StaffID, ReserveDate, TimeSlot) VALUES (2, '2026-03-02', 'F'), (1, '2026-03-03', 'F')",
                "INSERT INTO StaffQueue (StaffID, WorkingDate) VALUES (2, '2026-03-02'), (3, '2026-03-02'), (1, '2026-03-03')")
        ' Without the queue, active staff 1 and 2 are returned, and staff 1's next-day row is not
        ' used.
        Assert.That(StaffSlots(False, ""), [Is].EqualTo({"1:-", "2:F"}))
        ' With the queue, the staff queued that day are returned, staff 3 included even though
        ' deactivated, and staff 1 is left out.
        Assert.That(StaffSlots(True, ""), [Is].EqualTo({"3:-", "2:F"}))
        Assert.That(StaffSlots(False, "2"), [Is].EqualTo({"2:F"}))
        ' A selection narrows the list. Staff 1 in "3, 1" is dropped because it is not queued that
        ' day.
        Assert.That(StaffSlots(True, "3, 1"), [Is].EqualTo({"3:-"}))
        Using cnn As OdbcConnection = Db.Connect()
            Assert.That(reserveSQL.GetStaffTimeSlotDetail(cnn, 101, New Date(2026, 3, 2), True).Rows.Count, [Is].EqualTo(2))
        End Using
    End Sub
End Class
