''' <summary>
''' Opening the page and the form's own controls (jobs 1 to 5 and 9), over HTTP against the
''' running host, on the sample data.
''' </summary>
<TestFixture>
Public Class PageTests
    ''' <summary>
    ''' Each test reloads the sample data, which has a single shop and two services for it.
    ''' </summary>
    <SetUp>
    Public Sub LoadSample()
        Db.Reset()
    End Sub

    <Test>
    Public Sub OpensWithTheShopItsServicesAndTheFirstDuration()
        Dim page As New PageClient()
        ' With a single shop, its name is shown as a label and the shop list is not rendered at
        ' all.
        Assert.That(page.Text("lblShopName"), [Is].EqualTo("สาขาสีลม"))
        Assert.That(page.Shows("cboShopID"), [Is].False)
        ' Services are listed as code and name. The duration box follows the first service, which
        ' is 60 minutes.
        Assert.That(page.Options("cboReserveProduct"), [Is].EqualTo({"S01 นวดแผนไทย", "S02 นวดน้ำมัน"}))
        Assert.That(page.Text("txtProductDurationTime"), [Is].EqualTo("60"))
        ' Hours run through 24 options and start on the current hour, read in the same HH form.
        ' Minutes are offered in quarter-hours.
        Assert.That(page.Options("cboReserveHour").Length, [Is].EqualTo(24))
        Assert.That(page.Text("cboReserveHour"), [Is].EqualTo(Now.ToString("HH")))
        Assert.That(page.Options("cboReserveMinute"), [Is].EqualTo({"00", "15", "30", "45"}))
        Assert.That(page.Text("txtNoCustomer"), [Is].EqualTo("1"))
        Assert.That(page.Text("cmdSearchReserve"), [Is].Not.EqualTo("หน้าต่อไป"))

        ' With no shop left and no Property row, the page still opens. The name falls back to "-",
        ' no services are listed and the duration is 0.
        Db.Exec("UPDATE ProductLevel SET Deleted = 1", "DELETE FROM Property")
        page = New PageClient()
        Assert.That(page.Text("lblShopName"), [Is].EqualTo("-"))
        Assert.That(page.Options("cboReserveProduct"), [Is].Empty)
        Assert.That(page.Text("txtProductDurationTime"), [Is].EqualTo("0"))
    End Sub

    <Test>
    Public Sub ChangingTheShopReloadsItsServicesAndBooksThere()
        ' Adds a second shop with a group, a department and a service chained to it, plus a room
        ' and a staff member linked to that service, so it can be booked there.
        Db.Exec("INSERT INTO ProductLevel (ProductLevelID, ProductLevelName, IsShop, OpenHour, CloseHour) VALUES (3, 'สาขาอโศก', 1, '2000-01-01 10:00:00', '2000-01-01 22:00:00')",
                "INSERT INTO ProductGroup (ProductGroupID, ProductLevelID) VALUES (2, 3)",
                "INSERT INTO ProductDept (ProductDeptID, ProductGroupID) VALUES (2, 2)",
                "INSERT INTO Products (ProductID, ProductCode, ProductName, ProductDeptID, DurationTime) VALUES (201, 'S10', 'ขัดผิว', 2, 45)",
                "INSERT INTO SpaProductRoom (ProductID, RoomID) VALUES (201, 2)",
                "INSERT INTO SpaProductStaff (ProductID, StaffID) VALUES (201, 3)")
        Dim page As New PageClient()
        ' With two shops, the label is hidden and the list offers both.
        Assert.That(page.Shows("lblShopName"), [Is].False)
        Assert.That(page.Options("cboShopID"), [Is].EqualTo({"สาขาสีลม", "สาขาอโศก"}))
        ' The list posts back on change, and the services and duration are reloaded for shop 3.
        page.Change("cboShopID", "cboShopID=3")
        Assert.That(page.Options("cboReserveProduct"), [Is].EqualTo({"S10 ขัดผิว"}))
        Assert.That(page.Text("txtProductDurationTime"), [Is].EqualTo("45"))
        page.Search()
        page.Click("cmdSubmitReservation")
        ' The transaction's shop and the detail's product show the booking went to the chosen
        ' shop, not to the first one.
        Assert.That(Db.Scalar("SELECT CONCAT(ShopID, '/', ProductID) FROM OrderTransactionFront t, OrderDetailFront d WHERE t.TransactionID = d.TransactionID"), [Is].EqualTo("3/201"))
    End Sub

    <Test>
    Public Sub ChangingTheServiceShowsItsDuration()
        Dim page As New PageClient()
        ' Choosing service 102 replaces the duration with its own, 90.
        page.Change("cboReserveProduct", "cboReserveProduct=102")
        Assert.That(page.Text("txtProductDurationTime"), [Is].EqualTo("90"))
    End Sub

    <Test>
    Public Sub MemberChoiceSwitchesTheEditableBoxes()
        Dim page As New PageClient()
        ' The page opens as non-member, so the member code box starts disabled.
        Assert.That(page.Disabled("txtMemberCode"), [Is].True)
        page.Change("optMember", "MemberType=optMember")
        Assert.That(page.Disabled("txtMemberCode"), [Is].False)
        Assert.That(page.Disabled("txtCustomerFirstName") AndAlso page.Disabled("txtCustomerLastName"), [Is].True)
        page.Change("optNonMember", "MemberType=optNonMember")
        Assert.That(page.Disabled("txtMemberCode"), [Is].True)
        Assert.That(page.Disabled("txtCustomerFirstName") OrElse page.Disabled("txtCustomerLastName"), [Is].False)
    End Sub

    <Test>
    Public Sub ClearResetsTheForm()
        Dim page As New PageClient()
        page.Change("optMember", "MemberType=optMember")
        ' The field changes are posted together with the clear button. The checks below therefore
        ' show the clear replacing posted values: non-member again, empty code and note, one
        ' customer, minute 00.
        page.Click("cmdClearReserveForm", "txtMemberCode=M0001", "txtNoCustomer=3", "txtReserveNote=ริมหน้าต่าง", "cboReserveMinute=30")
        Assert.That(page.Fields()("MemberType"), [Is].EqualTo({"optNonMember"}))
        Assert.That(page.Disabled("txtMemberCode"), [Is].True)
        Assert.That(page.Text("txtMemberCode") & page.Text("txtReserveNote"), [Is].Empty)
        Assert.That(page.Text("txtNoCustomer"), [Is].EqualTo("1"))
        Assert.That(page.Text("cboReserveMinute"), [Is].EqualTo("00"))
    End Sub

    ''' <summary>
    ''' Passes only when the form panel is rendered and neither the result panel nor the
    ''' staff-and-room panel is.
    ''' </summary>
    Private Shared Sub AssertOnForm(ByVal page As PageClient)
        Assert.That(page.Shows("pnlSearchReservation"), [Is].True)
        Assert.That(page.Shows("pnlReservationResult") OrElse page.Shows("pnlSelectStaffRoom"), [Is].False)
    End Sub

    <Test>
    Public Sub BackButtonsReturnToTheForm()
        Dim page As PageClient = PageClient.Searched("txtReserveNote=ริมหน้าต่าง")
        ' Going back from the search result keeps what was typed.
        page.Click("cmdFromSearchResultToMain")
        AssertOnForm(page)
        Assert.That(page.Text("txtReserveNote"), [Is].EqualTo("ริมหน้าต่าง"))

        ' Searches again with the fields still held from the form page.
        page.Click("cmdSearchReserve")
        page.Click("cmdSubmitReservation")
        ' Going back after a confirm empties the form for the next booking.
        page.Click("cmdFromConfirmReserveToMain")
        AssertOnForm(page)
        Assert.That(page.Text("txtReserveNote") & page.Text("txtCustomerFirstName"), [Is].Empty)

        ' Letting staff be chosen makes the search open the selection panel, and going back from
        ' there keeps the names.
        Db.Exec("UPDATE Property SET ReserveAllowSelectStaff = 1")
        page = PageClient.Searched()
        Assert.That(page.Shows("pnlSelectStaffRoom"), [Is].True)
        page.Click("cmdFromSelectStaffRoomToMain")
        AssertOnForm(page)
        Assert.That(page.Text("txtCustomerFirstName"), [Is].EqualTo("สมชาย"))
    End Sub
End Class
