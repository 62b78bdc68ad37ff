' Runs a booking form for a timed service. The user picks a shop, product, date, start time and
' customer count, and either gives a member code or types a name. The page then checks that enough
' rooms and staff are free for that window. Availability comes from per-day time-slot strings that
' ConvertHexToBinary turns into bit arrays, tests against the request and marks as taken. Three
' panels act as steps: search form, optional staff/room selection, and a result panel whose submit
' button saves everything in one transaction. Values needed across postbacks live in controls such
' as lblShopID, lblMemberID and txtProductDurationTime.
Imports Microsoft.Data.Odbc
Imports POSMySQL

''' <summary>
''' Only one of pnlSearchReservation, pnlSelectStaffRoom and pnlReservationResult is meant to be
''' visible at a time. Each handler below switches their Visible flags to move the user between the
''' steps.
''' </summary>
Public Class ReservepRoMiSe
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Used only in Page_Load to open reserveCnn. Every query helper on this page reads through
    ''' reserveCnn, so the connection has to exist before any control event handler runs, which Load
    ''' guarantees.
    ''' </summary>
    Private conn As New POSMySQL.POSControl.CDBUtil
    Private reserveCnn As OdbcConnection
    ''' <summary>
    ''' Number of time slots per hour. With 4, the minute list offers 00, 15, 30 and 45, and 4 × 15
    ''' = 60, so the slots cover a whole hour.
    ''' </summary>
    Private MinuteRangeInHour As Integer = 4
    ''' <summary>
    ''' Length of one slot in minutes. It is passed with MinuteRangeInHour to every bit-array
    ''' helper, so all of them map an hour and minute to the same bit positions.
    ''' </summary>
    Private NumberMinutePerRange As Integer = 15
    ''' <summary>
    ''' Fixed computer ID passed to the transaction, order, link and slot-detail inserts when a
    ''' booking is saved.
    ''' </summary>
    Private ReserveComputerID As Integer = 0
    ''' <summary>
    ''' Permission flags. Page fields are not kept between requests, so Page_Load sets them again on
    ''' every request, postbacks included, before any handler reads them.
    ''' </summary>
    Private allowSelectStaff As Boolean
    Private allowSelectRoom As Boolean

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    ''' <summary>
    ''' Designer hook that runs before Load and calls the empty InitializeComponent.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Runs on every request before the control event handlers. It opens the connection and
    ''' restores the two permission flags those handlers depend on.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim dt As DataTable
        Dim reserveSQL As New clsReserveMySQL

        ' Opens the connection that every query on this request uses, including the transaction
        ' begun in cmdSubmitReservation.
        reserveCnn = conn.EstablishConnection()
        dt = reserveSQL.GetAllowReserveProperty(reserveCnn)
        ' With no settings row, the flags come from GlobalParam defaults. Otherwise any nonzero
        ' column value counts as allowed, so 1 or 2 both give True and only 0 gives False.
        If dt.Rows.Count = 0 Then
            allowSelectStaff = GlobalParam.AllowSelectReserveStaff
            allowSelectRoom = GlobalParam.AllowSelectReserveRoom
        Else
            If dt.Rows(0).Item("ReserveAllowSelectStaff") = 0 Then
                allowSelectStaff = False
            Else
                allowSelectStaff = True
            End If

            If dt.Rows(0).Item("ReserveAllowSelectRoom") = 0 Then
                allowSelectRoom = False
            Else
                allowSelectRoom = True
            End If
        End If

        ' Setup runs on the first load only. On postbacks the controls carry the user's posted
        ' choices, and rebinding them here would overwrite those choices.
        If Not IsPostBack Then
            InitialComboBox()
            ' When either kind of selection is allowed, the search button leads to the selection
            ' panel instead of the summary, so its caption is replaced.
            If allowSelectStaff = True Or allowSelectRoom = True Then
                cmdSearchReserve.Text = "หน้าต่อไป"
            End If
            optNonMember.Checked = True
            ' "0" in lblMemberID means no validated member. CheckValidReserveData writes the real
            ' MemberID only after a successful lookup, and DisplayReservationResult tests for a
            ' value above 0.
            lblMemberID.Text = "0"
            txtNoCustomer.Text = "1"
            pnlSearchReservation.Visible = True
            pnlReservationResult.Visible = False
            pnlSelectStaffRoom.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Fills the hour, minute, shop and product lists and sets the date to today. It is called only
    ''' on first load, and it also decides which of cboShopID or lblShopName is visible, which later
    ''' tells the handlers where the shop ID lives.
    ''' </summary>
    Private Sub InitialComboBox()
        Dim reserveSQL As New clsReserveMySQL
        Dim dt As DataTable
        Dim minuteValue As Integer
        Dim hourString As String
        Dim shopID As Integer

        cboReserveHour.Items.Clear()
        ' Hours are zero-padded to two characters, so the items are "00" to "23".
        For i As Integer = 0 To 23
            If i < 10 Then
                hourString = "0" & i
            Else
                hourString = CStr(i)
            End If
            cboReserveHour.Items.Add(hourString)
        Next
        ' Item i holds hour i, so the current hour can be used directly as the index. For example,
        ' at 14:40 the item "14" is selected.
        cboReserveHour.SelectedIndex = Hour(Now())

        cboReserveMinute.Items.Clear()
        ' Each option is i × (60 / MinuteRangeInHour). With 4 that gives 0, 15, 30 and 45. The
        ' first is added as the literal "00", and any other value below 10 gets a leading zero.
        For i As Integer = 0 To MinuteRangeInHour - 1
            If i = 0 Then
                cboReserveMinute.Items.Add("00")
            Else
                minuteValue = i * (60 / MinuteRangeInHour)
                If minuteValue < 10 Then
                    hourString = "0" & minuteValue
                Else
                    hourString = CStr(minuteValue)
                End If
                cboReserveMinute.Items.Add(hourString)
            End If
        Next

        dt = reserveSQL.LoadShopName(reserveCnn)
        ' Three cases: several shops show a dropdown, exactly one shows its name in a label, and
        ' none shows "-" with shop ID 0. The label being visible is what cmdSearchReserve and
        ' CheckValidReserveData test to choose between lblShopID and the dropdown.
        If dt.Rows.Count > 1 Then
            cboShopID.DataSource = dt
            cboShopID.DataTextField = "ProductLevelName"
            cboShopID.DataValueField = "ProductLevelID"
            cboShopID.DataBind()
            cboShopID.Visible = True
            lblShopName.Visible = False
            lblShopID.Visible = False
            ' After DataBind the dropdown shows its first row, so lblShopID is set to that row's
            ' ID to match. cboShopID_SelectedIndexChanged keeps it in step afterwards, and the
            ' submit step reads lblShopID directly.
            lblShopID.Text = dt.Rows(0).Item("ProductLevelID")
            shopID = dt.Rows(0).Item("ProductLevelID")
        ElseIf dt.Rows.Count = 1 Then
            lblShopName.Text = dt.Rows(0).Item("ProductLevelName")
            lblShopID.Text = dt.Rows(0).Item("ProductLevelID")
            cboShopID.Visible = False
            lblShopName.Visible = True
            lblShopID.Visible = False
            shopID = dt.Rows(0).Item("ProductLevelID")
        Else
            cboShopID.Visible = False
            lblShopID.Text = "0"
            lblShopName.Visible = True
            lblShopName.Text = "-"
            shopID = 0
        End If

        ' Products are loaded for the shop now shown, or for shop 0 when there is none.
        LoadProductName(shopID)
        cldReserveDate.SelectedDate = Now()
    End Sub

    ''' <summary>
    ''' Rebuilds the product list for one shop. Each item's text is the product code, a space and
    ''' the name, and its value is the ProductID. For example, code P1 and name Foot give "P1 Foot".
    ''' </summary>
    Private Sub LoadProductName(ByVal shopID As Integer)
        Dim dt As DataTable
        Dim dt2 As DataTable
        Dim reserveSQL As New clsReserveMySQL
        Dim dr As DataRow

        dt2 = New DataTable()
        dt2.Columns.Add("ProductID")
        dt2.Columns.Add("ProductName")

        dt = reserveSQL.LoadProductName(reserveCnn, shopID)

        For i As Integer = 0 To dt.Rows.Count - 1
            dr = dt2.NewRow
            dr("ProductID") = dt.Rows(i).Item("ProductID")
            dr("ProductName") = dt.Rows(i).Item("ProductCode") & " " & dt.Rows(i).Item("ProductName")
            dt2.Rows.Add(dr)
        Next
        cboReserveProduct.Items.Clear()

        ' The combo selects its first item after binding, so the duration shown is the first
        ' product's. With no products the list stays empty and the duration is "0".
        If dt.Rows.Count > 0 Then
            cboReserveProduct.DataSource = dt2
            cboReserveProduct.DataTextField = "ProductName"
            cboReserveProduct.DataValueField = "ProductID"
            cboReserveProduct.DataBind()
            txtProductDurationTime.Text = dt.Rows(0).Item("DurationTime")
        Else
            txtProductDurationTime.Text = "0"
        End If
    End Sub

    ''' <summary>
    ''' Reloads the products for the newly chosen shop and copies its ID into lblShopID. This keeps
    ''' the label in line with the dropdown for the submit step.
    ''' </summary>
    Private Sub cboShopID_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboShopID.SelectedIndexChanged
        LoadProductName(cboShopID.Items(cboShopID.SelectedIndex).Value)
        lblShopID.Text = cboShopID.Items(cboShopID.SelectedIndex).Value
    End Sub

    Private Sub cmdClearReserveForm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClearReserveForm.Click
        ClearReserveForm()
    End Sub

    ''' <summary>
    ''' Restores the search form to its first-load defaults. The shop and product lists and their
    ''' selections are left as they are. The staff and room lists are emptied, and
    ''' LoadStaffAndRoomForSelection refills them on the next search.
    ''' </summary>
    Private Sub ClearReserveForm()
        optNonMember.Checked = True
        optMember.Checked = False
        txtMemberCode.Enabled = False
        txtMemberCode.Text = ""
        txtCustomerFirstName.Text = ""
        txtCustomerLastName.Text = ""
        txtCustomerFirstName.Enabled = True
        txtCustomerLastName.Enabled = True
        txtNoCustomer.Text = "1"
        lstReserveStaff.Items.Clear()
        lstReserveRoom.Items.Clear()
        cldReserveDate.SelectedDate = Now
        cboReserveHour.SelectedIndex = Hour(Now())
        cboReserveMinute.SelectedIndex = 0
        txtReserveNote.Text = ""
    End Sub

    ''' <summary>
    ''' This handler and optNonMember_CheckedChanged mirror each other. Member mode enables only the
    ''' member code box, and non-member mode enables only the name boxes. In member mode the names
    ''' are filled from the member record during validation.
    ''' </summary>
    Private Sub optMember_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optMember.CheckedChanged
        If optMember.Checked = True Then
            optNonMember.Checked = False
            txtMemberCode.Enabled = True
            txtCustomerFirstName.Enabled = False
            txtCustomerLastName.Enabled = False
        Else
            optNonMember.Checked = True
            txtMemberCode.Enabled = False
            txtCustomerFirstName.Enabled = True
            txtCustomerLastName.Enabled = True
        End If
    End Sub

    Private Sub optNonMember_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optNonMember.CheckedChanged
        If optNonMember.Checked = True Then
            optMember.Checked = False
            txtMemberCode.Enabled = False
            txtCustomerFirstName.Enabled = True
            txtCustomerLastName.Enabled = True
        Else
            optMember.Checked = True
            txtMemberCode.Enabled = True
            txtCustomerFirstName.Enabled = False
            txtCustomerLastName.Enabled = False
        End If
    End Sub

    Private Sub LoadSpaRoomInList(ByVal selProductID As Integer)
        Dim dt As DataTable
        Dim reserveSQL As New clsReserveMySQL
        Dim insertItem As ListItem

        dt = reserveSQL.LoadRoomName(reserveCnn, selProductID)
        For i As Integer = 0 To dt.Rows.Count - 1
            insertItem = New ListItem
            If dt.Rows(i).Item("RoomCapacity") > 1 Then
                insertItem.Text = dt.Rows(i).Item("RoomName") & " - " & dt.Rows(i).Item("SubRoomNumber")
            Else
                insertItem.Text = dt.Rows(i).Item("RoomName")
            End If
            insertItem.Value = dt.Rows(i).Item("SubRoomID")
        Next
    End Sub

    Private Sub LoadSpaStaffInList(ByVal selProductID As Integer)
        Dim dt As DataTable
        Dim reserveSQL As New clsReserveMySQL
        Dim insertItem As ListItem

        dt = reserveSQL.LoadStaffName(reserveCnn, selProductID)
        For i As Integer = 0 To dt.Rows.Count - 1
            insertItem = New ListItem
            insertItem.Text = dt.Rows(i).Item("StaffCode") & " " & dt.Rows(i).Item("StaffFirstName") & "  " & dt.Rows(i).Item("StaffLastName")
            insertItem.Value = dt.Rows(i).Item("StaffID")
        Next
    End Sub

    ''' <summary>
    ''' Fetches the chosen product's duration from the database into txtProductDurationTime. That
    ''' text box is the booking length read by both the search and submit steps.
    ''' </summary>
    Private Sub cboReserveProduct_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboReserveProduct.SelectedIndexChanged
        Dim selProductID As Integer
        Dim reserveSQL As New clsReserveMySQL

        selProductID = cboReserveProduct.Items(cboReserveProduct.SelectedIndex).Value
        txtProductDurationTime.Text = CStr(reserveSQL.GetDurationTime(reserveCnn, selProductID))
    End Sub

    ''' <summary>
    ''' Search step. Validation shows its own messages, so a False result just stops here. Otherwise
    ''' the form values are read and either the selection panel or an availability preview follows.
    ''' </summary>
    Private Sub cmdSearchReserve_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSearchReserve.Click
        Dim checkCustomerFormat As Boolean
        Dim noSubRoomAvailable As Integer
        Dim noOfCustomer As Integer
        Dim noOfStaffAvailable As Integer
        Dim productID As Integer
        Dim shopID As Integer
        Dim reserveMinute As Integer
        Dim reserveHour As Integer
        Dim durationTime As Integer
        Dim reserveDate As Date
        Dim errorString As String

        checkCustomerFormat = CheckValidReserveData()
        If checkCustomerFormat = False Then
            Exit Sub
        End If

        ' A visible shop label means there is one shop or none, so the ID is in lblShopID.
        ' Otherwise it comes from the dropdown's selected item.
        If lblShopName.Visible = True Then
            shopID = CInt(lblShopID.Text)
        Else
            shopID = CInt(cboShopID.Items(cboShopID.SelectedIndex).Value)
        End If
        productID = CInt(cboReserveProduct.Items(cboReserveProduct.SelectedIndex).Value)
        noOfCustomer = CInt(txtNoCustomer.Text)
        reserveDate = cldReserveDate.SelectedDate
        reserveHour = CInt(cboReserveHour.Items(cboReserveHour.SelectedIndex).Text)
        reserveMinute = CInt(cboReserveMinute.Items(cboReserveMinute.SelectedIndex).Text)
        durationTime = CInt(txtProductDurationTime.Text)

        ' With selection allowed, no counts are checked here. The selection lists show only free
        ' staff and rooms, and cmdSubmitSelectStaffAndRoom checks that the number picked matches
        ' the customer count.
        If allowSelectStaff = True Or allowSelectRoom = True Then
            LoadStaffAndRoomForSelection(productID, reserveDate, reserveHour, reserveMinute, durationTime, shopID)
        Else
            ' The rooms and staff are counted outside any transaction, as a preview only.
            ' cmdSubmitReservation repeats both checks inside its transaction before writing, so a
            ' slot taken between the two requests is caught there.
            noSubRoomAvailable = CheckSubRoomAvailability(productID, durationTime, reserveDate, reserveHour, reserveMinute, noOfCustomer)
            ' Example: 3 customers with 2 free rooms shows the room message with 2 and 3, then
            ' stops without checking staff.
            If noSubRoomAvailable < noOfCustomer Then
                errorString = "มีห้องว่างในช่วงเวลาที่เลือก " & CStr(noSubRoomAvailable) & " ห้องซึ่งไม่พอกับจำนวนลูกค้า " & CStr(noOfCustomer) & " คน<br>"
                DisplayErrorString(errorString)
                Exit Sub
            End If

            noOfStaffAvailable = CheckStaffAvailability(shopID, productID, durationTime, reserveDate, reserveHour, reserveMinute, noOfCustomer)
            If noOfStaffAvailable < noOfCustomer Then
                errorString = "มีพนักงานที่ว่างในช่วงเวลาที่เลือก " & CStr(noOfStaffAvailable) & " คนซึ่งไม่พอกับจำนวนลูกค้า " & CStr(noOfCustomer) & " คน<br>"
                DisplayErrorString(errorString)
                Exit Sub
            End If

            ' Both counts are enough, so the summary is shown with the submit button.
            DisplayReservationResult(DisplayFrom.FromSearchResult)
        End If
    End Sub

    ''' <summary>
    ''' Counts sub-rooms free for the requested window on the given date. A null TimeSlot means the
    ''' room has no slot record that day, so it counts as free. The loop stops once the count
    ''' reaches noOfCustomer. The result therefore equals noOfCustomer when there are enough rooms,
    ''' and is the full free count only when there are too few, which is the case the error message
    ''' reports.
    ''' </summary>
    Private Function CheckSubRoomAvailability(ByVal productID As Integer, ByVal durationTime As Integer, ByVal reserveDate As Date, ByVal reserveHour As Integer, ByVal reserveMinute As Integer, ByVal noOfCustomer As Integer) As Integer
        Dim reserveSQL As New clsReserveMySQL
        Dim i As Integer
        Dim dt As DataTable
        Dim occupiedSlot As BitArray
        Dim validRoomSlot As Integer

        validRoomSlot = 0
        dt = reserveSQL.GetSubRoomTimeSlot(reserveCnn, productID, reserveDate, "")
        For i = 0 To dt.Rows.Count - 1
            If IsDBNull(dt.Rows(i).Item("TimeSlot")) Then
                validRoomSlot = validRoomSlot + 1
            Else
                ' The stored slot string is turned into one bit per slot.
                ' CompareTimeSlotForAvailability then tests the start hour, start minute and
                ' duration against those bits.
                occupiedSlot = ConvertHexToBinary.ConvertTimeSlotToBitArray(dt.Rows(i).Item("TimeSlot"), MinuteRangeInHour)
                If ConvertHexToBinary.CompareTimeSlotForAvailability(occupiedSlot, reserveHour, reserveMinute, durationTime, MinuteRangeInHour, NumberMinutePerRange) = True Then
                    validRoomSlot = validRoomSlot + 1
                End If
            End If

            If validRoomSlot >= noOfCustomer Then
                Exit For
            End If
        Next
        Return validRoomSlot
    End Function

    ''' <summary>
    ''' Fills the selection panel's lists with only the staff and rooms that are free for the whole
    ''' requested window. For whichever kind is not allowed, the list and its label are hidden
    ''' instead. It is called only when at least one flag is set.
    ''' </summary>
    Private Sub LoadStaffAndRoomForSelection(ByVal selProductID As Integer, ByVal reserveDate As Date, ByVal reserveHour As Integer, ByVal reserveMinute As Integer, ByVal durationTime As Integer, ByVal selShopID As Integer)
        Dim dt As DataTable
        Dim occupiedSlot As BitArray
        Dim isAvailable As Boolean
        Dim reserveSQL As New clsReserveMySQL
        Dim insertItem As ListItem
        Dim i As Integer

        If allowSelectStaff = True Then
            lstReserveStaff.Items.Clear()
            Dim useQueue As Boolean
            ' The shop's queue setting is passed to the staff query. CheckStaffAvailability and
            ' RetrieveAvailableStaff read the same setting for the same shop before their own
            ' staff queries.
            useQueue = reserveSQL.HasToCheckStaffInQueue(reserveCnn, selShopID)
            dt = reserveSQL.GetStaffTimeSlotDetail(reserveCnn, selProductID, reserveDate, useQueue)
            For i = 0 To dt.Rows.Count - 1
                insertItem = New ListItem
                If IsDBNull(dt.Rows(i).Item("TimeSlot")) Then
                    isAvailable = True
                Else
                    occupiedSlot = ConvertHexToBinary.ConvertTimeSlotToBitArray(dt.Rows(i).Item("TimeSlot"), MinuteRangeInHour)
                    If ConvertHexToBinary.CompareTimeSlotForAvailability(occupiedSlot, reserveHour, reserveMinute, durationTime, MinuteRangeInHour, NumberMinutePerRange) = True Then
                        isAvailable = True
                    Else
                        isAvailable = False
                    End If
                End If

                ' Busy staff are left out rather than listed, so anything the user selects was
                ' free when the search ran.
                If isAvailable = True Then
                    insertItem.Text = dt.Rows(i).Item("StaffCode") & " " & dt.Rows(i).Item("StaffFirstName") & " " & dt.Rows(i).Item("StaffLastName")
                    insertItem.Value = dt.Rows(i).Item("StaffID")
                    lstReserveStaff.Items.Add(insertItem)
                End If
            Next
        Else
            lblReserveStaff.Visible = False
            lstReserveStaff.Visible = False
        End If

        If allowSelectRoom = True Then
            lstReserveRoom.Items.Clear()
            ' Unlike the staff query, the room query takes no queue setting.
            dt = reserveSQL.GetSubRoomTimeSlotDetail(reserveCnn, selProductID, reserveDate)
            For i = 0 To dt.Rows.Count - 1
                If IsDBNull(dt.Rows(i).Item("TimeSlot")) Then
                    isAvailable = True
                Else
                    occupiedSlot = ConvertHexToBinary.ConvertTimeSlotToBitArray(dt.Rows(i).Item("TimeSlot"), MinuteRangeInHour)
                    If ConvertHexToBinary.CompareTimeSlotForAvailability(occupiedSlot, reserveHour, reserveMinute, durationTime, MinuteRangeInHour, NumberMinutePerRange) = True Then
                        isAvailable = True
                    Else
                        isAvailable = False
                    End If
                End If
                If isAvailable = True Then
                    insertItem = New ListItem
                    ' Rooms with a capacity above 1 show "RoomName - SubRoomNumber" so their
                    ' sub-rooms can be told apart. Single-capacity rooms show the name only.
                    If dt.Rows(i).Item("RoomCapacity") > 1 Then
                        insertItem.Text = dt.Rows(i).Item("RoomName") & " - " & dt.Rows(i).Item("SubRoomNumber")
                    Else
                        insertItem.Text = dt.Rows(i).Item("RoomName")
                    End If
                    insertItem.Value = dt.Rows(i).Item("SubRoomID")
                    lstReserveRoom.Items.Add(insertItem)
                End If
            Next
        Else
            lblReserveRoom.Visible = False
            lstReserveRoom.Visible = False
        End If

        ' Switches to the selection panel and hides any error message left from an earlier submit.
        pnlSelectStaffRoom.Visible = True
        lblStaffRoomErrorMessage.Visible = False
        pnlSearchReservation.Visible = False
        pnlReservationResult.Visible = False
    End Sub

    ''' <summary>
    ''' Staff counterpart of CheckSubRoomAvailability. A null TimeSlot counts as free, and the count
    ''' is capped at noOfCustomer in the same way by the early exit.
    ''' </summary>
    Private Function CheckStaffAvailability(ByVal shopID As Integer, ByVal productID As Integer, ByVal durationTime As Integer, ByVal reserveDate As Date, ByVal reserveHour As Integer, ByVal reserveMinute As Integer, ByVal noOfCustomer As Integer) As Integer
        Dim reserveSQL As New clsReserveMySQL
        Dim i As Integer
        Dim dt As DataTable
        Dim occupiedSlot As BitArray
        Dim useQueue As Boolean
        Dim noOfAvailableStaff As Integer

        noOfAvailableStaff = 0
        useQueue = reserveSQL.HasToCheckStaffInQueue(reserveCnn, shopID)
        dt = reserveSQL.GetStaffTimeSlot(reserveCnn, productID, reserveDate, useQueue, "")
        For i = 0 To dt.Rows.Count - 1
            If IsDBNull(dt.Rows(i).Item("TimeSlot")) Then
                noOfAvailableStaff = noOfAvailableStaff + 1
            Else
                occupiedSlot = ConvertHexToBinary.ConvertTimeSlotToBitArray(dt.Rows(i).Item("TimeSlot"), MinuteRangeInHour)
                If ConvertHexToBinary.CompareTimeSlotForAvailability(occupiedSlot, reserveHour, reserveMinute, durationTime, MinuteRangeInHour, NumberMinutePerRange) = True Then
                    noOfAvailableStaff = noOfAvailableStaff + 1
                End If
            End If

            If noOfAvailableStaff >= noOfCustomer Then
                Exit For
            End If
        Next
        Return noOfAvailableStaff
    End Function

    ''' <summary>
    ''' Validates the search form and gathers every failure into one HTML string joined by
    ''' &lt;br&gt;, shown once at the end; it returns True only when nothing failed. As side effects
    ''' it sets lblMemberID, and for a valid member it overwrites the name boxes.
    ''' </summary>
    Private Function CheckValidReserveData() As Boolean
        Dim errorFound As Boolean
        Dim errorDescription As String
        Dim reserveSQL As New clsReserveMySQL
        Dim openCloseTime As Date
        Dim dt As DataTable
        Dim openHour As Integer
        Dim openMinute As Integer
        Dim endHour As Integer
        Dim endMinute As Integer
        Dim shopID As Integer
        Dim inputHour As Integer
        Dim inputMinute As Integer
        Dim inputTimeValid As Boolean
        Dim isTimeBetweenOpenClose As Boolean

        errorFound = False
        ' The customer checks run first, so their message is assigned rather than appended. Later
        ' checks append to it; VB treats the initial Nothing as an empty string when
        ' concatenating.
        If optNonMember.Checked = True Then
            lblMemberID.Text = "0"
            If Trim(txtCustomerFirstName.Text) = "" Then
                errorDescription = "กรุณาใส่ชื่อ นามสกุลของผู้จองด้วย<br>"
                errorFound = True
            End If
        ElseIf optMember.Checked = True Then
            If Trim(txtMemberCode.Text) = "" Then
                lblMemberID.Text = "0"
                errorDescription = "สำหรับสมาชิก กรุณาใส่รหัสสมาชิกก่อน<br>"
                errorFound = True
            Else
                ' Looks the member up by the trimmed code and rejects three cases: not found,
                ' Activated = 0, or an expiry date before today. A null expiry never expires, and
                ' an expiry equal to today still passes because the comparison is strict.
                dt = reserveSQL.GetMemberDetail(reserveCnn, Trim(txtMemberCode.Text))
                If dt.Rows.Count = 0 Then
                    lblMemberID.Text = "0"
                    ' The code is HTML-encoded because the label renders its text as HTML.
                    errorDescription = "ไม่พบรหัสสมาชิก " & Server.HtmlEncode(Trim(txtMemberCode.Text)) & " ในระบบ กรุณาตรวจสอบรหัสสมาชิกอีกครั้ง<br>"
                    errorFound = True
                Else
                    If dt.Rows(0).Item("Activated") = 0 Then
                        lblMemberID.Text = "0"
                        errorDescription = "สถานะสมาชิกท่านนี้ไม่ได้อยู่ในสถานะทีใช้ได้(Active) กรุณาตรวจสอบรหัสสมาชิกอีกครั้ง<br>"
                        errorFound = True
                    Else
                        If Not IsDBNull(dt.Rows(0).Item("MemberExpiration")) Then
                            If dt.Rows(0).Item("MemberExpiration") < Now.Date Then
                                lblMemberID.Text = "0"
                                errorDescription = "สมาชิกท่านหมดอายุการเป็นสมาชิกตั้งแต่วันที่ " & Format(dt.Rows(0).Item("MemberExpiration"), "Medium Date") & " แล้ว กรุณาใส่รหัสสมาชิกใหม่ด้วย<br>"
                                errorFound = True
                            Else
                                ' For a valid member, lblMemberID carries the ID to the save step.
                                ' The member's names replace whatever was in the disabled name
                                ' boxes, so the summary and the saved booking use them.
                                lblMemberID.Text = dt.Rows(0).Item("MemberID")
                                txtCustomerFirstName.Text = dt.Rows(0).Item("FirstName")
                                txtCustomerLastName.Text = dt.Rows(0).Item("LastName")
                            End If
                        Else
                            lblMemberID.Text = dt.Rows(0).Item("MemberID")
                            txtCustomerFirstName.Text = dt.Rows(0).Item("FirstName")
                            txtCustomerLastName.Text = dt.Rows(0).Item("LastName")
                        End If
                    End If
                End If
            End If
        End If

        ' Only the first failing count check reports. Examples: an empty value gives the first
        ' message, "abc" gives the second, and "0" gives the third. "1.5" passes IsNumeric and
        ' CInt rounds it to 2.
        If Trim(txtNoCustomer.Text) = "" Then
            errorDescription = errorDescription & "กรุณาใส่จำนวนลูกค้าที่จะมาใช้บริการ<br>"
            errorFound = True
        ElseIf Not IsNumeric(txtNoCustomer.Text) Then
            errorDescription = errorDescription & "จำนวนลูกค้าที่จะมาใช้บริการต้องเป็นตัวเลขเท่านั้น<br>"
            errorFound = True
        ElseIf CInt(txtNoCustomer.Text) < 1 Then
            errorDescription = errorDescription & "จำนวนลูกค้าที่จะมาใช้บริการต้องเป็นมากกว่าเท่ากับหนึ่งเท่านั้น<br>"
            errorFound = True
        End If

        ' Only the date parts are compared, so any time today passes this check.
        If cldReserveDate.SelectedDate.Date < Now.Date Then
            errorDescription = errorDescription & "วันที่ต้องการจองต้องมากกว่าหรือเท่ากับวันนี้เท่านั้น<br>"
            errorFound = True
        End If

        isTimeBetweenOpenClose = True
        ' Uses the same rule as cmdSearchReserve for where the shop ID lives.
        If lblShopName.Visible = True Then
            shopID = CInt(lblShopID.Text)
        Else
            shopID = CInt(cboShopID.Items(cboShopID.SelectedIndex).Value)
        End If
        ' Reads the first row of the shop's hours. A null opening time falls back to 08:00 and a
        ' null closing time to 02:00.
        dt = reserveSQL.GetShopOpenCloseTime(reserveCnn, shopID)
        If Not IsDBNull(dt.Rows(0).Item("OpenHour")) Then
            openCloseTime = CDate(dt.Rows(0).Item("OpenHour"))
            openHour = openCloseTime.Hour
            openMinute = openCloseTime.Minute
        Else
            openHour = 8
            openMinute = 0
        End If

        If Not IsDBNull(dt.Rows(0).Item("CloseHour")) Then
            openCloseTime = CDate(dt.Rows(0).Item("CloseHour"))
            endHour = openCloseTime.Hour
            endMinute = openCloseTime.Minute
        Else
            endHour = 2
            endMinute = 0
        End If

        inputHour = CInt(cboReserveHour.Items(cboReserveHour.SelectedIndex).Text)
        inputMinute = CInt(cboReserveMinute.Items(cboReserveMinute.SelectedIndex).Text)

        ' This branch handles a start after the opening hour: it is valid before closing, or at
        ' any time when the shop closes after midnight (openHour > endHour). Example: open 10:00,
        ' close 22:00, input 14:15 passes. Example: open 08:00, close 02:00, input 23:00 fails the
        ' first two tests but passes because 8 > 2.
        If openHour < inputHour Then
            If endHour > inputHour Then
                inputTimeValid = True
            ElseIf endHour = inputHour And endMinute >= inputMinute Then
                inputTimeValid = True
            ElseIf openHour > endHour Then
                inputTimeValid = True
            Else
                inputTimeValid = False
            End If
        ElseIf inputHour = openHour And inputMinute >= openMinute Then
            inputTimeValid = True
        ElseIf openHour >= endHour And openHour > inputHour Then
            If endHour > inputHour Then
                inputTimeValid = True
            ElseIf endHour = inputHour And endMinute >= inputMinute Then
                inputTimeValid = True
            Else
                inputTimeValid = False
            End If
        Else
            inputTimeValid = False
        End If

        If inputTimeValid = False Then
            errorDescription = errorDescription & "เวลาที่จองไม่ได้อยู่ในช่วงเวลาเปิดทำการของร้าน กรุณาเลือกเวลาที่จองใหม่ด้วย<br>"
            errorFound = True
        End If

        ' All collected messages are shown together, so the user sees every problem at once.
        If errorFound = True Then
            DisplayErrorString(errorDescription)
        End If

        Return Not errorFound
    End Function

    ''' <summary>
    ''' Back button after a confirmed booking. It clears the form so the next booking starts fresh.
    ''' </summary>
    Private Sub cmdFromConfirmReserveToMain_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFromConfirmReserveToMain.Click
        ClearReserveForm()
        pnlReservationResult.Visible = False
        pnlSelectStaffRoom.Visible = False
        pnlSearchReservation.Visible = True
    End Sub

    ''' <summary>
    ''' Back button from a summary or error. It keeps the entered values so the user can adjust them
    ''' and search again.
    ''' </summary>
    Private Sub cmdFromSearchResultToMain_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFromSearchResultToMain.Click
        pnlReservationResult.Visible = False
        pnlSelectStaffRoom.Visible = False
        pnlSearchReservation.Visible = True
    End Sub

    ''' <summary>
    ''' Builds the rooms to book, inside the submit transaction. Each row holds a free room's IDs,
    ''' its slot string with the requested window marked as taken, and HasTimeSlot. HasTimeSlot is 0
    ''' when no slot row exists for the day (insert) and 1 when one does (update).
    ''' </summary>
    Private Function RetrieveAvailableSubRoom(ByVal productID As Integer, ByVal durationTime As Integer, ByVal reserveDate As Date, ByVal reserveHour As Integer, ByVal reserveMinute As Integer, ByVal noOfCustomer As Integer, ByVal objTrans As OdbcTransaction) As DataTable
        Dim reserveSQL As New clsReserveMySQL
        Dim i As Integer
        Dim dt As DataTable
        Dim dt2 As DataTable
        Dim occupiedSlot As BitArray
        Dim dr As DataRow
        Dim selectedRoom As String

        dt2 = New DataTable
        dt2.Columns.Add("RoomID")
        dt2.Columns.Add("SubRoomID")
        dt2.Columns.Add("HasTimeSlot")
        dt2.Columns.Add("NewTimeSlot")

        If allowSelectRoom = True Then
            selectedRoom = ""
            ' Selected room values are joined into a comma list. For example, 3 and 7 become "3,
            ' 7, ", and Mid drops the last two characters to give "3, 7". With no selection, or
            ' with selection off, the string stays "", the same value the search preview passes.
            For i = 0 To lstReserveRoom.Items.Count - 1
                If lstReserveRoom.Items(i).Selected = True Then
                    selectedRoom = selectedRoom & lstReserveRoom.Items(i).Value & ", "
                End If
            Next
            If selectedRoom <> "" Then
                selectedRoom = Mid(selectedRoom, 1, Len(selectedRoom) - 2)
            End If
        Else
            selectedRoom = ""
        End If
        ' The query receives objTrans, so it runs inside the Serializable transaction opened by
        ' cmdSubmitReservation. The slot strings it reads are the ones the following updates build
        ' on.
        dt = reserveSQL.GetSubRoomTimeSlot(reserveCnn, productID, reserveDate, selectedRoom, objTrans)
        For i = 0 To dt.Rows.Count - 1
            If IsDBNull(dt.Rows(i).Item("TimeSlot")) Then
                ' A room with no slot row gets a fresh bit array built from "0". The requested
                ' window is then marked on it, and the encoded result becomes the row to insert.
                occupiedSlot = ConvertHexToBinary.ConvertTimeSlotToBitArray("0", MinuteRangeInHour)
                occupiedSlot = ConvertHexToBinary.SetOccupiedTimeSlot(occupiedSlot, reserveHour, reserveMinute, durationTime, MinuteRangeInHour, NumberMinutePerRange)
                dr = dt2.NewRow
                dr("RoomID") = dt.Rows(i).Item("RoomID")
                dr("SubRoomID") = dt.Rows(i).Item("SubRoomID")
                dr("HasTimeSlot") = 0
                dr("NewTimeSlot") = ConvertHexToBinary.ConvertBitArrayToTimeSlot(occupiedSlot)
                dt2.Rows.Add(dr)
            Else
                occupiedSlot = ConvertHexToBinary.ConvertTimeSlotToBitArray(dt.Rows(i).Item("TimeSlot"), MinuteRangeInHour)
                ' Rooms busy in any part of the window are skipped. Free ones get the window set
                ' on top of their existing bits.
                If ConvertHexToBinary.CompareTimeSlotForAvailability(occupiedSlot, reserveHour, reserveMinute, durationTime, MinuteRangeInHour, NumberMinutePerRange) = True Then
                    occupiedSlot = ConvertHexToBinary.SetOccupiedTimeSlot(occupiedSlot, reserveHour, reserveMinute, durationTime, MinuteRangeInHour, NumberMinutePerRange)
                    dr = dt2.NewRow
                    dr("RoomID") = dt.Rows(i).Item("RoomID")
                    dr("SubRoomID") = dt.Rows(i).Item("SubRoomID")
                    dr("HasTimeSlot") = 1
                    dr("NewTimeSlot") = ConvertHexToBinary.ConvertBitArrayToTimeSlot(occupiedSlot)
                    dt2.Rows.Add(dr)
                End If
            End If

            ' Rows stop at noOfCustomer, so the table has exactly that many rows when enough rooms
            ' are free. The caller compares Rows.Count with noOfCustomer to detect a shortage.
            If dt2.Rows.Count >= noOfCustomer Then
                Exit For
            End If
        Next
        Return dt2
    End Function

    ''' <summary>
    ''' Staff counterpart of RetrieveAvailableSubRoom, with the same HasTimeSlot meaning and the
    ''' same cap at noOfCustomer rows. It has no RoomID column, because the staff slot insert takes
    ''' only the StaffID.
    ''' </summary>
    Private Function RetrieveAvailableStaff(ByVal shopID As Integer, ByVal productID As Integer, ByVal durationTime As Integer, ByVal reserveDate As Date, ByVal reserveHour As Integer, ByVal reserveMinute As Integer, ByVal noOfCustomer As Integer, ByVal objTrans As OdbcTransaction) As DataTable
        Dim reserveSQL As New clsReserveMySQL
        Dim i As Integer
        Dim dt As DataTable
        Dim dt2 As DataTable
        Dim occupiedSlot As BitArray
        Dim dr As DataRow
        Dim selectedStaff As String
        Dim useQueue As Boolean

        dt2 = New DataTable
        dt2.Columns.Add("StaffID")
        dt2.Columns.Add("HasTimeSlot")
        dt2.Columns.Add("NewTimeSlot")
        ' The queue setting is read inside the transaction, through objTrans.
        useQueue = reserveSQL.HasToCheckStaffInQueue(reserveCnn, shopID, objTrans)

        If allowSelectStaff = True Then
            selectedStaff = ""
            For i = 0 To lstReserveStaff.Items.Count - 1
                If lstReserveStaff.Items(i).Selected = True Then
                    selectedStaff = selectedStaff & lstReserveStaff.Items(i).Value & ", "
                End If
            Next
            If selectedStaff <> "" Then
                selectedStaff = Mid(selectedStaff, 1, Len(selectedStaff) - 2)
            End If
        Else
            selectedStaff = ""
        End If

        dt = reserveSQL.GetStaffTimeSlot(reserveCnn, productID, reserveDate, useQueue, selectedStaff, objTrans)
        For i = 0 To dt.Rows.Count - 1
            If IsDBNull(dt.Rows(i).Item("TimeSlot")) Then
                occupiedSlot = ConvertHexToBinary.ConvertTimeSlotToBitArray("0", MinuteRangeInHour)
                occupiedSlot = ConvertHexToBinary.SetOccupiedTimeSlot(occupiedSlot, reserveHour, reserveMinute, durationTime, MinuteRangeInHour, NumberMinutePerRange)
                dr = dt2.NewRow
                dr("StaffID") = dt.Rows(i).Item("StaffID")
                dr("HasTimeSlot") = 0
                dr("NewTimeSlot") = ConvertHexToBinary.ConvertBitArrayToTimeSlot(occupiedSlot)
                dt2.Rows.Add(dr)
            Else
                occupiedSlot = ConvertHexToBinary.ConvertTimeSlotToBitArray(dt.Rows(i).Item("TimeSlot"), MinuteRangeInHour)
                If ConvertHexToBinary.CompareTimeSlotForAvailability(occupiedSlot, reserveHour, reserveMinute, durationTime, MinuteRangeInHour, NumberMinutePerRange) = True Then
                    occupiedSlot = ConvertHexToBinary.SetOccupiedTimeSlot(occupiedSlot, reserveHour, reserveMinute, durationTime, MinuteRangeInHour, NumberMinutePerRange)
                    dr = dt2.NewRow
                    dr("StaffID") = dt.Rows(i).Item("StaffID")
                    dr("HasTimeSlot") = 1
                    dr("NewTimeSlot") = ConvertHexToBinary.ConvertBitArrayToTimeSlot(occupiedSlot)
                    dt2.Rows.Add(dr)
                End If
            End If

            If dt2.Rows.Count >= noOfCustomer Then
                Exit For
            End If
        Next
        Return dt2
    End Function

    ''' <summary>
    ''' Saves the booking. Values are read again from the posted controls, so they are whatever the
    ''' summary showed. Inside one transaction, rooms and staff are re-checked, then one set of rows
    ''' per customer is written.
    ''' </summary>
    Private Sub cmdSubmitReservation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSubmitReservation.Click
        Dim reserveSQL As New clsReserveMySQL
        Dim productPrice As Decimal
        Dim dt As DataTable
        Dim availableSubRoom As DataTable
        Dim availableStaff As DataTable
        Dim shopID As Integer
        Dim productID As Integer
        Dim noOfCustomer As Integer
        Dim reserveDate As Date
        Dim reserveHour As Integer
        Dim reserveMinute As Integer
        Dim durationTime As Integer
        Dim reserveEndTime As Date
        Dim i As Integer
        Dim reservationLinkID As Integer
        Dim newOrderID As Integer
        Dim newTransactionID As Integer
        Dim customerName As String
        Dim memberID As Integer
        ' Every per-customer transaction is written with one person. The full customer count goes
        ' only to the reservation header and the product slot update.
        Dim noPerson As Integer = 1
        Dim newStartReserveDateTime As String
        Dim newDate As String
        Dim startTimeSlot As Integer
        Dim endTimeSlot As Integer
        Dim newTrans As OdbcTransaction
        Dim referenceNumber As String

        shopID = CInt(lblShopID.Text)
        memberID = CInt(lblMemberID.Text)
        productID = CInt(cboReserveProduct.Items(cboReserveProduct.SelectedIndex).Value)
        noOfCustomer = CInt(txtNoCustomer.Text)
        reserveDate = cldReserveDate.SelectedDate
        newDate = UtilModule.FormatDate(reserveDate)
        reserveHour = CInt(cboReserveHour.Items(cboReserveHour.SelectedIndex).Text)
        reserveMinute = CInt(cboReserveMinute.Items(cboReserveMinute.SelectedIndex).Text)
        durationTime = CInt(txtProductDurationTime.Text)

        Dim reserveStartTime As Date
        ' The start combines the chosen date with the selected hour and minute, and the end is the
        ' start plus the duration. For example, 14:30 with 90 minutes ends at 16:00. Both are
        ' formatted by UtilModule for the slot-detail insert.
        reserveStartTime = New Date(reserveDate.Year, reserveDate.Month, reserveDate.Day, reserveHour, reserveMinute, 0)
        reserveEndTime = reserveStartTime.AddMinutes(durationTime)
        newStartReserveDateTime = UtilModule.FormatDateTime(reserveStartTime)

        dt = reserveSQL.GetProductPrice(reserveCnn, productID)
        ' No price rows give 0 and one row gives its price. With several rows, the row whose
        ' MainPrice is 1 wins, the last such row if there are more than one, and the price stays 0
        ' if none is marked.
        If dt.Rows.Count = 0 Then
            productPrice = 0
        ElseIf dt.Rows.Count = 1 Then
            productPrice = dt.Rows(0).Item("ProductPrice")
        Else
            For i = 0 To dt.Rows.Count - 1
                If dt.Rows(i).Item("MainPrice") = 1 Then
                    productPrice = dt.Rows(i).Item("ProductPrice")
                End If
            Next
        End If
        ' Row 0 of the product detail supplies DiscountAllow, VATType and HasServiceCharge for
        ' every order line in the loop.
        dt = reserveSQL.GetProductDetail(reserveCnn, productID)

        ' One Serializable transaction covers these checks, the reservation, all time slots,
        ' transactions, orders, links and the reference, so they commit or roll back together.
        newTrans = reserveCnn.BeginTransaction(IsolationLevel.Serializable)
        ' Rooms are checked first, then staff. Either shortage rolls the transaction back before
        ' anything is written and shows the same message as the search preview.
        availableSubRoom = RetrieveAvailableSubRoom(productID, durationTime, reserveDate, reserveHour, reserveMinute, noOfCustomer, newTrans)
        If availableSubRoom.Rows.Count < noOfCustomer Then
            Dim errorString As String
            errorString = "มีห้องว่างในช่วงเวลาที่เลือก " & CStr(availableSubRoom.Rows.Count) & " ห้องซึ่งไม่พอกับจำนวนลูกค้า " & CStr(noOfCustomer) & " คน<br>"
            newTrans.Rollback()
            DisplayErrorString(errorString)
            Exit Sub
        End If
        availableStaff = RetrieveAvailableStaff(shopID, productID, durationTime, reserveDate, reserveHour, reserveMinute, noOfCustomer, newTrans)
        If availableStaff.Rows.Count < noOfCustomer Then
            Dim errorString As String
            errorString = "มีพนักงานที่ว่างในช่วงเวลาที่เลือก " & CStr(availableStaff.Rows.Count) & " คนซึ่งไม่พอกับจำนวนลูกค้า " & CStr(noOfCustomer) & " คน<br>"
            newTrans.Rollback()
            DisplayErrorString(errorString)
            Exit Sub
        End If

        ' First and last names are joined with two spaces, the same separator the summary uses.
        customerName = Trim(txtCustomerFirstName.Text) & "  " & Trim(txtCustomerLastName.Text)

        ' Start and end are bit positions within the day, and the end is the start plus the slot
        ' count the duration covers. Every customer shares this window, so the values are computed
        ' once.
        startTimeSlot = ConvertHexToBinary.GetTimePositionInBitArray(reserveHour, reserveMinute, MinuteRangeInHour, NumberMinutePerRange)
        endTimeSlot = startTimeSlot + ConvertHexToBinary.GetNoOfBitInBitArray(durationTime, NumberMinutePerRange)

        Try
            ' The reservation header is written first because its ID ties each customer's
            ' transaction to the booking through InsertReserveLink and InsertReserveReference.
            reservationLinkID = reserveSQL.InsertReservationDetail(reserveCnn, newTrans, newDate, Trim(txtCustomerFirstName.Text), Trim(txtCustomerLastName.Text), memberID, noPerson, noOfCustomer, Trim(txtReserveNote.Text), "")
            ' Row i of availableStaff is paired with row i of availableSubRoom. Both tables have
            ' at least noOfCustomer rows because of the checks above. Each customer gets one staff
            ' member, one room, one transaction, one order, one link and one slot-detail row.
            For i = 0 To noOfCustomer - 1
                ' HasTimeSlot from the Retrieve functions decides whether the day's slot row is
                ' inserted or updated.
                If availableStaff.Rows(i).Item("HasTimeSlot") = 0 Then
                    reserveSQL.InsertNewStaffTimeSlot(reserveCnn, newTrans, availableStaff.Rows(i).Item("StaffID"), newDate, availableStaff.Rows(i).Item("NewTimeSlot"))
                Else
                    reserveSQL.UpdateStaffTimeSlot(reserveCnn, newTrans, availableStaff.Rows(i).Item("StaffID"), newDate, availableStaff.Rows(i).Item("NewTimeSlot"))
                End If

                If availableSubRoom.Rows(i).Item("HasTimeSlot") = 0 Then
                    reserveSQL.InsertNewSubRoomTimeSlot(reserveCnn, newTrans, availableSubRoom.Rows(i).Item("RoomID"), availableSubRoom.Rows(i).Item("SubRoomID"), newDate, availableSubRoom.Rows(i).Item("NewTimeSlot"))
                Else
                    reserveSQL.UpdateSubRoomTimeSlot(reserveCnn, newTrans, availableSubRoom.Rows(i).Item("SubRoomID"), newDate, availableSubRoom.Rows(i).Item("NewTimeSlot"))
                End If

                ' The transaction ID is obtained first because GetNewOrderID and all the inserts
                ' that follow need it.
                newTransactionID = reserveSQL.GetNewTransactionID(reserveCnn, newTrans, ReserveComputerID)

                'Add new transaction
                reserveSQL.AddNewReserveTransaction(reserveCnn, newTrans, newTransactionID, ReserveComputerID, noPerson, customerName, 1, reserveDate, shopID)

                'Add Order Detail
                newOrderID = reserveSQL.GetNewOrderID(reserveCnn, newTrans, newTransactionID, ReserveComputerID)
                ' Every order line is for a quantity of one at the product price, tagged with this
                ' customer's staff, room, start time and duration.
                reserveSQL.AddNewOrderDetail(reserveCnn, newTrans, newOrderID, newTransactionID, ReserveComputerID, productID, 1, productPrice, productPrice, 0, dt.Rows(0).Item("DiscountAllow"), "", dt.Rows(0).Item("VATType"), 0, 0, availableStaff.Rows(i).Item("StaffID"), availableSubRoom.Rows(i).Item("SubRoomID"), newStartReserveDateTime, durationTime, 3, 6, dt.Rows(0).Item("HasServiceCharge"))
                reserveSQL.InsertReserveLink(reserveCnn, newTrans, reservationLinkID, newTransactionID, ReserveComputerID)

                reserveSQL.InsertNewSlotDetail(reserveCnn, newTrans, newTransactionID, ReserveComputerID, newOrderID, availableStaff.Rows(i).Item("StaffID"), availableSubRoom.Rows(i).Item("SubRoomID"), productID, newDate, startTimeSlot, endTimeSlot, Trim(txtCustomerFirstName.Text), Trim(txtCustomerLastName.Text), memberID, 3, UtilModule.FormatDateTime(reserveStartTime), UtilModule.FormatDateTime(reserveEndTime))

            Next
            ' The product-level slot count is updated once, for all customers, after the loop.
            reserveSQL.InsertOrUpdateProductTimeSlot(reserveCnn, newTrans, productID, newDate, startTimeSlot, endTimeSlot, noOfCustomer)
            referenceNumber = reserveSQL.InsertReserveReference(reserveCnn, newTrans, reservationLinkID, reserveDate)
            ' Commit happens only after the reference is stored. Any exception inside the Try
            ' rolls back every write, including the header, and shows a generic failure message
            ' instead.
            newTrans.Commit()
        Catch ex As Exception
            newTrans.Rollback()
            DisplayErrorString("บันทึกการจองไม่สำเร็จ กรุณาลองใหม่อีกครั้ง<br>")
            Exit Sub
        End Try

        ' Reaching this line means the Try completed, so referenceNumber has been set before it is
        ' shown.
        DisplayReservationResult(DisplayFrom.FromConfirmReservation, referenceNumber)
    End Sub

    ''' <summary>
    ''' Shows a message in red on the result panel and hides the search panel. Only the
    ''' back-to-search button is visible, so the user returns to the form with their values kept.
    ''' </summary>
    Private Sub DisplayErrorString(ByVal errorDescription As String)
        lblSearchResult.ForeColor = Drawing.Color.Red
        lblSearchResult.Text = errorDescription
        lblBetweenButton.Visible = False
        cmdFromSearchResultToMain.Visible = True
        cmdSubmitReservation.Visible = False
        cmdFromConfirmReserveToMain.Visible = False
        pnlReservationResult.Visible = True
        pnlSearchReservation.Visible = False
    End Sub

    ''' <summary>
    ''' Builds the HTML summary from the current control values, HTML-encoding the text the user
    ''' typed. FromSearchResult shows the submit button. FromConfirmReservation adds the reference
    ''' number and offers only the button that starts a new booking.
    ''' </summary>
    Private Sub DisplayReservationResult(ByVal displayAt As DisplayFrom, Optional ByVal referenceNumber As String = "")
        Dim searchResult As String

        searchResult = ""
        ' The member code line appears only when validation stored a member ID above 0.
        If CInt(lblMemberID.Text) > 0 Then
            searchResult = searchResult & "สมาชิกรหัส " & Server.HtmlEncode(txtMemberCode.Text) & " "
        End If
        searchResult = searchResult & "คุณ" & Server.HtmlEncode(txtCustomerFirstName.Text) & "  " & Server.HtmlEncode(txtCustomerLastName.Text) & "<br>"
        searchResult = searchResult & "จำนวนที่จอง " & Server.HtmlEncode(txtNoCustomer.Text) & " คน <br>"
        searchResult = searchResult & "บริการที่จอง " & Server.HtmlEncode(cboReserveProduct.Items(cboReserveProduct.SelectedIndex).Text) & "<br>"
        ' The hour and minute come from fixed list items, so they are not encoded.
        searchResult = searchResult & "วันที่จอง " & Format(cldReserveDate.SelectedDate, "Medium Date") & " เวลา " & cboReserveHour.Items(cboReserveHour.SelectedIndex).Text & ":" & cboReserveMinute.Items(cboReserveMinute.SelectedIndex).Text & "<br>"
        If displayAt = DisplayFrom.FromConfirmReservation Then
            searchResult = searchResult & "<br>เลขที่อ้างอิงสำหรับการจอง : " & Server.HtmlEncode(referenceNumber)
        End If
        lblSearchResult.Text = searchResult
        lblSearchResult.ForeColor = Drawing.Color.Black


        pnlSearchReservation.Visible = False
        pnlReservationResult.Visible = True
        pnlSelectStaffRoom.Visible = False
        Select Case displayAt
            Case DisplayFrom.FromConfirmReservation
                cmdFromSearchResultToMain.Visible = False
                cmdFromConfirmReserveToMain.Visible = True
                cmdSubmitReservation.Visible = False
                lblBetweenButton.Visible = False
            Case DisplayFrom.FromSearchResult
                cmdFromSearchResultToMain.Visible = True
                cmdFromConfirmReserveToMain.Visible = False
                cmdSubmitReservation.Visible = True
                lblBetweenButton.Visible = True
        End Select
    End Sub

    ''' <summary>
    ''' Back button from the selection panel. It keeps the entered values.
    ''' </summary>
    Private Sub cmdFromSelectStaffRoomToMain_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFromSelectStaffRoomToMain.Click
        pnlSelectStaffRoom.Visible = False
        pnlReservationResult.Visible = False
        pnlSearchReservation.Visible = True
    End Sub

    ''' <summary>
    ''' Checks that, for each kind of selection that is on, exactly one staff member and exactly one
    ''' room are picked per customer. For example, 2 customers with 3 staff selected gives the "more
    ''' than" staff message. On success the summary is shown, and the submit step then limits the
    ''' Retrieve functions to the selected IDs.
    ''' </summary>
    Private Sub cmdSubmitSelectStaffAndRoom_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSubmitSelectStaffAndRoom.Click
        Dim i As Integer
        Dim errorFound As Boolean
        Dim noCustomer As Integer
        Dim noStaffSelected As Integer
        Dim noRoomSelected As Integer
        Dim errorDescription As String

        errorFound = False
        ' The selection counters start at 0 by default. When staff selection is off, the room
        ' message is the first one, so appending to the initial Nothing still gives the message
        ' alone.
        noCustomer = CInt(txtNoCustomer.Text)
        If allowSelectStaff = True Then
            For i = 0 To lstReserveStaff.Items.Count - 1
                If lstReserveStaff.Items(i).Selected = True Then
                    noStaffSelected = noStaffSelected + 1
                End If
            Next
            If noStaffSelected <> noCustomer Then
                errorFound = True
                If noStaffSelected < noCustomer Then
                    errorDescription = "จำนวนพนักงานที่เลือกน้อยกว่าจำนวนลูกค้า " & CStr(noCustomer) & " คน<br>"
                Else
                    errorDescription = "จำนวนพนักงานที่เลือกมากกว่าจำนวนลูกค้า " & CStr(noCustomer) & " คน<br>"
                End If
            End If
        End If

        If allowSelectRoom = True Then
            For i = 0 To lstReserveRoom.Items.Count - 1
                If lstReserveRoom.Items(i).Selected = True Then
                    noRoomSelected = noRoomSelected + 1
                End If
            Next
            If noRoomSelected <> noCustomer Then
                errorFound = True
                If noRoomSelected < noCustomer Then
                    errorDescription = errorDescription & "จำนวนห้องที่เลือกน้อยกว่าจำนวนลูกค้า " & CStr(noCustomer) & " คน<br>"
                Else
                    errorDescription = errorDescription & "จำนวนห้องที่เลือกมากกว่าจำนวนลูกค้า " & CStr(noCustomer) & " คน<br>"
                End If
            End If
        End If

        If errorFound = True Then
            lblStaffRoomErrorMessage.Text = errorDescription
            lblStaffRoomErrorMessage.Visible = True
        Else
            lblStaffRoomErrorMessage.Visible = False
            DisplayReservationResult(DisplayFrom.FromSearchResult)
        End If
    End Sub
End Class
