' Data access for spa reservations over an ODBC connection. It reads shops, spa products, the
' rooms, sub-rooms and staff linked to a product, and the per-day time-slot rows for sub-rooms,
' staff and products, then writes the rows that make up a reservation. Integers and preformatted
' date strings are joined straight into the SQL text, while free text such as names, notes,
' comments and slot strings is bound as positional '?' parameters through ExecuteParamSQL or
' ListParamSQL. Every writer takes a connection and an OdbcTransaction, so a caller can write a
' whole reservation in one transaction. GetNewTransactionID, GetNewOrderID and
' InsertReserveReference work out the next number from maximums read on that same transaction.
Option Strict Off
Option Explicit On
Imports Microsoft.Data.Odbc
Imports POSMySQL.POSControl
Public Class clsReserveMySQL
    ''' <summary>
    ''' Helper used by every method that runs SQL without bound parameters, through List for reads
    ''' and sqlExecute for writes; where a method has a transaction, it passes it on.
    ''' </summary>
    Dim DBUtil As New CDBUtil

    Private Function ExecuteParamSQL(ByVal strSQL As String, ByVal objCnn As OdbcConnection, ByVal objTrans As OdbcTransaction, ByVal ParamArray paramValues() As String) As Integer
        Dim dataCmd As New OdbcCommand(strSQL, objCnn, objTrans)
        Dim i As Integer
        For i = 0 To paramValues.Length - 1
            ' Joining with "" turns a Nothing value into an empty string, so a missing value is
            ' bound as "" rather than as an unset parameter.
            dataCmd.Parameters.Add(New OdbcParameter("@p" & i, paramValues(i) & ""))
        Next
        Return dataCmd.ExecuteNonQuery()
    End Function

    ''' <summary>
    ''' Turns a comma-separated ID string into a clean SQL IN list: each part is trimmed, parsed as
    ''' an integer and written back in invariant form. For example, "3, 7 ,12" becomes "3, 7, 12".
    ''' An empty part, as in "3,,4" or a trailing comma, and any part that is not an integer make
    ''' Integer.Parse throw, so nothing but integers reaches the SQL.
    ''' </summary>
    Private Function ToIDList(ByVal strIDList As String) As String
        Dim provider As System.Globalization.CultureInfo = System.Globalization.CultureInfo.InvariantCulture
        Dim parts() As String = strIDList.Split(","c)
        Dim i As Integer
        For i = 0 To parts.Length - 1
            ' Parsing and formatting both use InvariantCulture, so the current culture's number
            ' settings cannot change the digits that are written.
            parts(i) = Integer.Parse(parts(i).Trim(), provider).ToString(provider)
        Next
        Return String.Join(", ", parts)
    End Function

    ''' <summary>
    ''' Read counterpart of ExecuteParamSQL with the same positional binding. It takes no
    ''' transaction, so it suits only reads made outside an open transaction on this connection. The
    ''' adapter fills and returns a new DataTable, which has no rows when nothing matches.
    ''' </summary>
    Private Function ListParamSQL(ByVal strSQL As String, ByVal objCnn As OdbcConnection, ByVal ParamArray paramValues() As String) As DataTable
        Dim dataCmd As New OdbcCommand(strSQL, objCnn)
        Dim i As Integer
        For i = 0 To paramValues.Length - 1
            dataCmd.Parameters.Add(New OdbcParameter("@p" & i, paramValues(i) & ""))
        Next
        Dim dataAdapter As New OdbcDataAdapter(dataCmd)
        Dim dataTbl As New DataTable
        dataAdapter.Fill(dataTbl)
        Return dataTbl
    End Function

    ''' <summary>
    ''' Lists shops, meaning ProductLevel rows flagged IsShop that are not deleted, sorted by name.
    ''' The row with ProductLevelID 1 is left out.
    ''' </summary>
    Public Function LoadShopName(ByVal objCnn As OdbcConnection) As DataTable
        Dim strSQL As String = "Select ProductLevelID, ProductLevelName From ProductLevel " & _
                                "Where IsShop = 1 AND ProductLevelID <> 1 AND Deleted = 0 Order by ProductLevelName "

        Return DBUtil.List(strSQL, objCnn)
    End Function
    ''' <summary>
    ''' Lists the active, non-deleted products of one shop with ProductSet 3. It walks from the
    ''' product to its department, then to the department's group, and keeps products whose group
    ''' belongs to shopID. The department and the group must also be undeleted.
    ''' </summary>
    Public Function LoadProductName(ByVal objCnn As OdbcConnection, ByVal shopID As Integer) As DataTable
        Dim strSQL As String = "Select p.ProductID, ProductName, ProductCode, DurationTime From Products p, ProductDept pd, ProductGroup pg " & _
                                    "Where p.ProductSet = 3 AND p.Deleted = 0 AND p.ProductActivate = 1 AND " & _
                                    " p.ProductDeptID = pd.ProductDeptID AND pd.ProductGroupID = pg.ProductGroupID AND " & _
                                    " pg.ProductLevelID = " & shopID & _
                                    " AND pd.Deleted = 0 AND pg.Deleted = 0 Order by ProductCode, ProductName "
        Return DBUtil.List(strSQL, objCnn)
    End Function

    ''' <summary>
    ''' Gives one row per non-deleted sub-room of each non-deleted room linked to the product in
    ''' SpaProductRoom. Room name and capacity come from the TableNo row whose TableID is the room
    ''' ID.
    ''' </summary>
    Public Function LoadRoomName(ByVal objCnn As OdbcConnection, ByVal productID As Integer) As DataTable
        Dim strSQL As String = "Select t.TableName as RoomName, t.Capacity as RoomCapacity, sr.SubRoomNumber, sr.SubRoomID, sr.RoomID From SubRoom sr, SpaProductRoom spr, TableNo t" & _
                                   " Where spr.RoomID = t.TableID AND t.TableID = sr.RoomID AND t.Deleted = 0 AND sr.Deleted = 0 AND " & _
                                   "  spr.ProductID = " & productID & _
                                   " Order by RoomName, SubRoomNumber "

        Return DBUtil.List(strSQL, objCnn)
    End Function

    ''' <summary>
    ''' Lists the non-deleted staff linked to the product in SpaProductStaff, sorted by staff code
    ''' and then by first name. The Activated flag is not checked here.
    ''' </summary>
    Public Function LoadStaffName(ByVal objCnn As OdbcConnection, ByVal productID As Integer) As DataTable
        Dim strSQL As String = "Select s.StaffID, s.StaffCode, s.StaffFirstName, s.StaffLastName From Staffs s, SpaProductStaff sps " & _
                                        "Where s.StaffID = sps.StaffID AND s.Deleted = 0 AND " & _
                                        "sps.ProductID = " & productID & _
                                        " Order by s.StaffCode, s.StaffFirstName "
        Return DBUtil.List(strSQL, objCnn)
    End Function

    ''' <summary>
    ''' Returns the product's pricing and discount settings as a table. It has no rows when the ID
    ''' does not exist.
    ''' </summary>
    Public Function GetProductDetail(ByVal objCnn As OdbcConnection, ByVal productID As Integer) As DataTable
        Dim strSQL As String = "Select p.ProductID, p.ProductName, p.DiscountAllow, p.VATType, p.DurationTime, p.HasServiceCharge, " & _
                                " p.LimitDiscountAmount, p.LimitDiscountPercent" & _
                               " From Products p " & _
                               "Where p.ProductID = " & productID
        Return DBUtil.List(strSQL, objCnn)

    End Function

    ''' <summary>
    ''' Returns every ProductPrice row for the product, so a caller that expects one price must pick
    ''' a row itself.
    ''' </summary>
    Public Function GetProductPrice(ByVal objCnn As OdbcConnection, ByVal productID As Integer) As DataTable
        Dim strSQL As String = "Select ProductPrice, MainPrice From ProductPrice" & _
                                " Where ProductID = " & productID

        Return DBUtil.List(strSQL, objCnn)

    End Function

    ''' <summary>
    ''' Returns the product's DurationTime, or 0 when no product has that ID.
    ''' </summary>
    Public Function GetDurationTime(ByVal objCnn As OdbcConnection, ByVal productID As Integer) As Integer
        Dim strSQL As String = "Select DurationTime From Products Where ProductID = " & productID
        Dim dataTbl As DataTable = DBUtil.List(strSQL, objCnn)
        If dataTbl.Rows.Count = 0 Then
            Return 0
        Else
            Return CInt(dataTbl.Rows(0)("DurationTime"))
        End If
    End Function

    ''' <summary>
    ''' Lists the booked time slots of each non-deleted sub-room that serves the product on
    ''' reserveDate. The LEFT OUTER JOIN keeps sub-rooms that have no row for that date, with a NULL
    ''' TimeSlot. strSelSubRoomID may narrow the result to chosen sub-rooms. The optional
    ''' transaction lets the check read rows written earlier in the same transaction.
    ''' </summary>
    Public Function GetSubRoomTimeSlot(ByVal objCnn As OdbcConnection, ByVal productID As Integer, ByVal reserveDate As Date, ByVal strSelSubRoomID As String, Optional ByVal objTrans As OdbcTransaction = Nothing) As DataTable
        Dim strSelSubRoomWhere As String
        ' An empty selection adds no filter, so every sub-room of the product is returned.
        ' Otherwise ToIDList turns "12,15" into " AND sr.SubRoomID IN (12, 15) ".
        If strSelSubRoomID = "" Then
            strSelSubRoomWhere = " "
        Else
            strSelSubRoomWhere = " AND sr.SubRoomID IN (" & ToIDList(strSelSubRoomID) & ") "
        End If

        ' In MySQL a comma join binds more loosely than LEFT JOIN, so the outer join pairs only
        ' SubRoom with ReserveSubRoomTimeSlot, and its ON clause may refer only to sr and rsr. The
        ' link to SpaProductRoom is made in the WHERE clause.
        Dim strSQL As String = " Select spr.RoomID, sr.SubRoomID, rsr.TimeSlot " & _
                                                          " From SpaProductRoom spr, SubRoom sr LEFT OUTER JOIN ReserveSubRoomTimeSlot rsr  " & _
                                                          " ON sr.SubRoomID = rsr.SubRoomID AND rsr.ReserveDate = " & FormatDate(reserveDate) & _
                                                          " Where spr.RoomID = sr.RoomID AND sr.Deleted = 0 AND spr.ProductID = " & productID & _
                                                          strSelSubRoomWhere & _
                                                          " Order by rsr.TimeSlot, spr.RoomID, sr.SubRoomID "

        Return DBUtil.List(strSQL, objCnn, objTrans)
    End Function

    ''' <summary>
    ''' Same pattern as GetSubRoomTimeSlot, but for staff: one row per bookable staff member and
    ''' date-matched ReserveStaffTimeSlot row, with a NULL TimeSlot when the person has no booking
    ''' that day. checkInQueue chooses where the staff come from. strSelStaffID may narrow the list
    ''' through ToIDList.
    ''' </summary>
    Public Function GetStaffTimeSlot(ByVal objCnn As OdbcConnection, ByVal productID As Integer, ByVal reserveDate As Date, ByVal checkInQueue As Boolean, ByVal strSelStaffID As String, Optional ByVal objTrans As OdbcTransaction = Nothing) As DataTable
        Dim strSelStaffWhere As String
        If strSelStaffID = "" Then
            strSelStaffWhere = " "
        Else
            strSelStaffWhere = " AND sps.StaffID IN (" & ToIDList(strSelStaffID) & ") "
        End If

        Dim strSQL As String
        ' When false, staff are any non-deleted, activated Staffs linked to the product. When
        ' true, only staff with a StaffQueue entry whose WorkingDate is the reserve date are
        ' eligible, and the Deleted and Activated flags are not checked. The outer join must sit
        ' next to the table its ON clause refers to, which is s in the first branch and sq in the
        ' second.
        If checkInQueue = False Then
            strSQL = "Select sps.StaffID, rss.TimeSlot " & _
                                      "From SpaProductStaff sps, Staffs s LEFT OUTER JOIN ReserveStaffTimeSlot rss " & _
                                      " ON rss.StaffID = s.StaffID AND rss.ReserveDate = " & FormatDate(reserveDate) & _
                                      " Where sps.ProductID = " & productID & _
                                      " AND sps.StaffID = s.StaffID AND s.Deleted = 0 AND  s.Activated = 1 " & _
                                      strSelStaffWhere & _
                                      "Order by rss.TimeSlot, sps.StaffID "

        Else
            strSQL = "Select sps.StaffID, rss.TimeSlot " & _
                                      "From SpaProductStaff sps, StaffQueue sq LEFT OUTER JOIN ReserveStaffTimeSlot rss " & _
                                      " ON rss.StaffID = sq.StaffID AND rss.ReserveDate = " & FormatDate(reserveDate) & _
                                      " Where sps.ProductID = " & productID & _
                                      " AND sps.StaffID = sq.StaffID AND " & _
                                      " sq.WorkingDate = " & FormatDate(reserveDate) & _
                                      strSelStaffWhere & _
                                      "Order by rss.TimeSlot, sps.StaffID "

        End If

        Return DBUtil.List(strSQL, objCnn, objTrans)
    End Function

    ''' <summary>
    ''' Reads the stored TimeSlot rows for one product and date inside the caller's transaction, so
    ''' rows added earlier in that transaction are seen.
    ''' </summary>
    Public Function GetProductTimeSlot(ByVal objCnn As OdbcConnection, ByVal objTrans As OdbcTransaction, ByVal productID As Integer, ByVal reserveDate As Date) As DataTable
        Dim strSQL As String = "Select ProductID, TimeSlot From ReserveProductTimeSlot" & _
                                " Where ProductID = " & productID & _
                                " AND ReserveDate = " & FormatDate(reserveDate)

        Return DBUtil.List(strSQL, objCnn, objTrans)
    End Function

    ''' <summary>
    ''' Display version of GetStaffTimeSlot with staff code and names, sorted for showing rather
    ''' than by slot. In the queue branch, Staffs is joined through the WHERE clause only to add the
    ''' names. It runs without a transaction.
    ''' </summary>
    Public Function GetStaffTimeSlotDetail(ByVal objCnn As OdbcConnection, ByVal productID As Integer, ByVal reserveDate As Date, ByVal checkInQueue As Boolean) As DataTable
        Dim strSQL As String
        If checkInQueue = False Then
            strSQL = "Select sps.StaffID, s.StaffCode, s.StaffFirstName, s.StaffLastName, rss.TimeSlot " & _
                                      "From SpaProductStaff sps, Staffs s LEFT OUTER JOIN ReserveStaffTimeSlot rss " & _
                                      " ON rss.StaffID = s.StaffID AND rss.ReserveDate = " & FormatDate(reserveDate) & _
                                      " Where sps.ProductID = " & productID & _
                                      " AND sps.StaffID = s.StaffID AND s.Deleted = 0 AND  s.Activated = 1 " & _
                                      "Order by s.StaffCode, s.StaffFirstName "
        Else
            strSQL = "Select sps.StaffID, s.StaffCode, s.StaffFirstName, s.StaffLastName, rss.TimeSlot " & _
                                      "From SpaProductStaff sps, Staffs s, StaffQueue sq LEFT OUTER JOIN ReserveStaffTimeSlot rss " & _
                                      " ON rss.StaffID = sq.StaffID AND rss.ReserveDate = " & FormatDate(reserveDate) & _
                                      " Where sps.ProductID = " & productID & _
                                      " AND sps.StaffID = sq.StaffID AND " & _
                                      " sq.WorkingDate = " & FormatDate(reserveDate) & _
                                      " AND s.StaffID = sps.StaffID Order by s.StaffCode, s.StaffFirstName "

        End If

        Return DBUtil.List(strSQL, objCnn)

    End Function

    ''' <summary>
    ''' Display version of GetSubRoomTimeSlot: it adds room name, capacity and sub-room number from
    ''' TableNo and sorts by room name and sub-room number. It runs without a transaction and has no
    ''' sub-room filter.
    ''' </summary>
    Public Function GetSubRoomTimeSlotDetail(ByVal objCnn As OdbcConnection, ByVal productID As Integer, ByVal reserveDate As Date) As DataTable
        Dim strSQL As String = " Select spr.RoomID, sr.SubRoomID, t.TableName as RoomName, " & _
                                    "t.Capacity as RoomCapacity, " & _
                                    "  sr.SubRoomNumber, rsr.TimeSlot " & _
                                                            " From SpaProductRoom spr, TableNo t, SubRoom sr LEFT OUTER JOIN ReserveSubRoomTimeSlot rsr  " & _
                                                            " ON sr.SubRoomID = rsr.SubRoomID AND rsr.ReserveDate = " & FormatDate(reserveDate) & _
                                                            " Where spr.RoomID = sr.RoomID AND sr.Deleted = 0 AND spr.ProductID = " & productID & _
                                                           " AND  sr.RoomID = t.TableID " & _
                                                            " Order by RoomName, sr.SubRoomNumber "

        Return DBUtil.List(strSQL, objCnn)
    End Function

    ''' <summary>
    ''' Reads the shop's OrderSpaStaffByQueue flag. Its result is the checkInQueue argument of
    ''' GetStaffTimeSlot and GetStaffTimeSlotDetail.
    ''' </summary>
    Public Function HasToCheckStaffInQueue(ByVal objCnn As OdbcConnection, ByVal shopID As Integer, Optional ByVal objTrans As OdbcTransaction = Nothing) As Boolean
        Dim strSQL As String = "Select OrderSpaStaffByQueue From ProductLevel Where ProductLevelID = " & shopID
        Dim dataTbl As DataTable = DBUtil.List(strSQL, objCnn, objTrans)
        ' The shop row must exist, because the flag is read from the first row with no count
        ' check. Zero means staff come from Staffs, and any other value means they come from
        ' StaffQueue.
        If dataTbl.Rows(0)("OrderSpaStaffByQueue") = 0 Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Finds a non-deleted member by code, with the code bound as a parameter. It returns an empty
    ''' table when no member has that code.
    ''' </summary>
    Public Function GetMemberDetail(ByVal objCnn As OdbcConnection, ByVal memberCode As String) As DataTable
        Dim strSQL As String = "Select m.MemberID, m.MemberGroupID as GroupID, m.MemberFirstName as FirstName, " & _
                                " m.MemberLastName as LastName, m.Activated, m.LastUseDate, m.MemberExpiration From Members m " & _
                                "Where m.MemberCode = ? AND m.Deleted = 0 "

        Return ListParamSQL(strSQL, objCnn, memberCode)
    End Function

    ''' <summary>
    ''' Returns the shop's OpenHour and CloseHour as stored, with no conversion.
    ''' </summary>
    Public Function GetShopOpenCloseTime(ByVal objCnn As OdbcConnection, ByVal shopID As Integer) As DataTable
        Dim strSQL As String = "Select OpenHour, CloseHour From ProductLevel Where ProductLevelID = " & shopID

        Return DBUtil.List(strSQL, objCnn)
    End Function

    ''' <summary>
    ''' Overwrites the slot string of the sub-room's row for one date and returns the affected-row
    ''' count. The count is 0 when no row exists yet for that sub-room and date, which is the case
    ''' InsertNewSubRoomTimeSlot covers. reserveDate is placed unquoted in the SQL, so it must
    ''' already be a valid SQL date expression.
    ''' </summary>
    Public Function UpdateSubRoomTimeSlot(ByVal objCnn As OdbcConnection, ByVal objTrans As OdbcTransaction, ByVal subRoomID As Integer, ByVal reserveDate As String, ByVal timeSlot As String) As Integer

        Dim strSQL As String = "Update ReserveSubRoomTimeSlot Set TimeSlot = ?" & _
                                " Where ReserveDate = " & reserveDate & _
                                " AND SubRoomID = " & subRoomID

        Return ExecuteParamSQL(strSQL, objCnn, objTrans, timeSlot)
    End Function

    ''' <summary>
    ''' Staff counterpart of UpdateSubRoomTimeSlot, with the same rules for reserveDate and the same
    ''' 0-row result when the staff member has no row for that date.
    ''' </summary>
    Public Function UpdateStaffTimeSlot(ByVal objCnn As OdbcConnection, ByVal objTrans As OdbcTransaction, ByVal staffID As Integer, ByVal reserveDate As String, ByVal timeSlot As String) As Integer

        Dim strSQL As String = "Update ReserveStaffTimeSlot Set TimeSlot = ?" & _
                               " Where ReserveDate = " & reserveDate & _
                               " AND StaffID = " & staffID

        Return ExecuteParamSQL(strSQL, objCnn, objTrans, timeSlot)
    End Function

    ''' <summary>
    ''' Adds noOrder to the product's booking count for each slot from startTimeslot to endTimeSlot
    ''' - 1 on one date. Slots with no row get a new row with NoOrder = noOrder, and slots that
    ''' already have a row are added to by one batched UPDATE. For start 4, end 8, existing 5 and 6,
    ''' noOrder 2: slots 4 and 7 are inserted with 2, and 5 and 6 get NoOrder + 2. Nothing is
    ''' returned explicitly, so the result is 0.
    ''' </summary>
    Public Function InsertOrUpdateProductTimeSlot(ByVal objCnn As OdbcConnection, ByVal objTrans As OdbcTransaction, ByVal productID As Integer, ByVal reserveDate As String, ByVal startTimeslot As Integer, ByVal endTimeSlot As Integer, ByVal noOrder As Integer) As Integer
        Dim i As Integer
        Dim nextIndex As Integer
        Dim existSlot As String
        Dim nextExistSlot As Integer
        Dim dataTbl As DataTable

        ' Existing rows come back sorted by SlotNumber, which the merge walk below relies on. The
        ' range includes endTimeSlot, but the loop stops one slot earlier, so a row at endTimeSlot
        ' is neither inserted nor updated.
        Dim strSQL As String = " Select ProductID, ReserveDate, SlotNumber From ReserveProductTimeSlot Where ReserveDate = " & reserveDate & _
                                " AND ProductID = " & productID & _
                                " AND  SlotNumber >= " & startTimeslot & _
                                " AND SlotNumber <= " & endTimeSlot & _
                                " Order by SlotNumber "

        dataTbl = DBUtil.List(strSQL, objCnn, objTrans)

        ' Begin the walk at the first existing slot. With no rows, -1 is used, so no loop value
        ' matches and every slot is inserted.
        If dataTbl.Rows.Count > 0 Then
            nextIndex = 0
            nextExistSlot = dataTbl.Rows(nextIndex)("SlotNumber")
        Else
            nextExistSlot = -1
        End If

        ' Merge walk over the sorted existing slot numbers. Once the rows run out, nextExistSlot
        ' keeps the last value, which is below every later i, so nothing else matches.
        For i = startTimeslot To endTimeSlot - 1
            If nextExistSlot = i Then
                existSlot = existSlot & i & ", "
                nextIndex = nextIndex + 1
                If nextIndex < dataTbl.Rows.Count Then
                    nextExistSlot = dataTbl.Rows(nextIndex)("SlotNumber")
                End If
            Else
                ' Each missing slot is inserted with its own statement in the caller's
                ' transaction.
                strSQL = "Insert INTO ReserveProductTimeSlot(ProductID, ReserveDate, SlotNumber, NoOrder) " & _
                            " VALUES(" & productID & "," & reserveDate & "," & i & "," & noOrder & " )"
                DBUtil.sqlExecute(strSQL, objCnn, objTrans)
            End If
        Next

        ' existSlot starts as Nothing, which VB compares equal to "", so the update runs only when
        ' at least one slot matched.
        If existSlot <> "" Then
            ' Drops the trailing ", " and wraps the list, turning "5, 6, " into "(5, 6)" for the
            ' IN clause.
            existSlot = "(" & Mid(existSlot, 1, Len(existSlot) - 2) & ")"

            strSQL = " Update ReserveProductTimeSlot Set NoOrder = NoOrder + " & noOrder & _
                        " Where ReserveDate = " & reserveDate & _
                        " AND ProductID = " & productID & _
                        " AND SlotNumber IN " & existSlot

            DBUtil.sqlExecute(strSQL, objCnn, objTrans)
        End If

    End Function

    ''' <summary>
    ''' Creates the sub-room's day row holding its slot string, bound as a parameter, and returns
    ''' the affected-row count. reserveDate must already be a valid SQL date expression.
    ''' </summary>
    Public Function InsertNewSubRoomTimeSlot(ByVal objCnn As OdbcConnection, ByVal objTrans As OdbcTransaction, ByVal roomID As Integer, ByVal subRoomID As Integer, ByVal reserveDate As String, ByVal timeSlot As String) As Integer

        Dim strSQL As String = "Insert INTO ReserveSubRoomTimeSlot(RoomID, SubRoomID, ReserveDate, TimeSlot) VALUES ( " & _
                                roomID & ", " & subRoomID & ", " & reserveDate & ", ?) "

        Return ExecuteParamSQL(strSQL, objCnn, objTrans, timeSlot)
    End Function
    ''' <summary>
    ''' Creates the staff member's day row with its slot string. It pairs with UpdateStaffTimeSlot
    ''' in the same way that InsertNewSubRoomTimeSlot pairs with UpdateSubRoomTimeSlot.
    ''' </summary>
    Public Function InsertNewStaffTimeSlot(ByVal objCnn As OdbcConnection, ByVal objTrans As OdbcTransaction, ByVal staffID As Integer, ByVal reserveDate As String, ByVal timeSlot As String) As Integer
        Dim strSQL As String = "Insert INTO ReserveStaffTimeSlot(StaffID, ReserveDate, TimeSlot) VALUES ( " & _
                                staffID & ", " & reserveDate & ", ?) "

        Return ExecuteParamSQL(strSQL, objCnn, objTrans, timeSlot)
    End Function
    ''' <summary>
    ''' Inserts the reservation header with the hard-coded status 3 and returns the new ReserveID.
    ''' The caller's transaction is used for both the insert and the ID read.
    ''' </summary>
    Public Function InsertReservationDetail(ByVal objCnn As OdbcConnection, ByVal objTrans As OdbcTransaction, ByVal reserveDate As String, _
                                                 ByVal reserveFirstName As String, ByVal reserveLastName As String, ByVal reserveMemberID As Integer, _
                                                 ByVal reserveStaffID As Integer, ByVal noOfCustomer As Integer, ByVal reserveNote As String, ByVal reservePhone As String) As Integer
        ' The four '?' markers take first name, last name, note and phone in this order, matching
        ' the ExecuteParamSQL call. IDs and the customer count are joined into the text.
        Dim strSQL As String = "Insert INTO ReserveDetail(ReserveDate, ReserveFirstName, " & _
                                                        "ReserveLastName, ReserveStaffID, ReserveMemberID, " & _
                                                        "  ReserveStatusID, ReserveNote, NoOfCustomer, ReserveTelephone ) VALUES (" & reserveDate & ", ?, ?, " & _
                                                        reserveStaffID & ", " & reserveMemberID & ", " & _
                                                        "3, ?, " & noOfCustomer & ", ? )"

        '3: Holding
        ExecuteParamSQL(strSQL, objCnn, objTrans, reserveFirstName, reserveLastName, reserveNote, reservePhone)

        ' The new row's ID is the last one that this connection generated, so the insert above
        ' must run on the same connection.
        Dim dataTbl As DataTable
        strSQL = "Select LAST_INSERT_ID() as ReserveID "
        dataTbl = DBUtil.List(strSQL, objCnn, objTrans)
        ' With Option Strict Off, the ID read from the table is converted to Integer when it is
        ' returned.
        Return dataTbl.Rows(0)("ReserveID")
    End Function

    Public Function InsertReserveLink(ByVal objCnn As OdbcConnection, ByVal objTrans As OdbcTransaction, ByVal reserveID As Integer, ByVal transID As Integer, ByVal comID As Integer) As Integer
        Dim strSQL As String = "Insert INTO ReserveLink(ReserveID, TransactionID, ComputerID) VALUES (" & _
                                reserveID & ", " & transID & "," & comID & ")"

        Return DBUtil.sqlExecute(strSQL, objCnn, objTrans)
    End Function

    ''' <summary>
    ''' Gives the reservation a number that runs per year and month, taken from the ReserveDetail
    ''' rows already numbered for the month of reserveDate. It stores the number with its year and
    ''' month on the reservation, then returns the string built by GetReserveReference. Because the
    ''' number comes from a MAX read, two writers numbering the same month at the same time can get
    ''' the same value.
    ''' </summary>
    Public Function InsertReserveReference(ByVal objCnn As OdbcConnection, ByVal objTrans As OdbcTransaction, ByVal reserveID As Integer, ByVal reserveDate As Date) As String
        Dim reserveYear As Integer = reserveDate.Year
        Dim strSQL As String = "Select Max(ReferenceID) + 1 as NewReferenceID, Count(*) as NumRow From ReserveDetail " & _
                                "Where ReferenceYear = " & reserveYear & _
                                " AND ReferenceMonth = " & reserveDate.Month

        Dim dataTbl As DataTable = DBUtil.List(strSQL, objCnn, objTrans)
        Dim referID As Integer
        ' MAX over no rows gives NULL, so the row count decides. The first reservation of a month
        ' gets 1, and a month that already has 1 to 4 gets 5.
        If dataTbl.Rows(0)("NumRow") = 0 Then
            referID = 1
        Else
            referID = dataTbl.Rows(0)("NewReferenceID")
        End If
        'Update Refereneid in ReserveDetai Table
        strSQL = "Update ReserveDetail Set ReferenceID = " & referID & ", ReferenceYear = " & reserveYear & " , ReferenceMonth = " & _
                        reserveDate.Month & " Where ReserveID = " & reserveID

        ' Writes the number together with the year and month, so later calls for that month count
        ' this row.
        DBUtil.sqlExecute(strSQL, objCnn, objTrans)

        Return GetReserveReference(reserveYear, reserveDate.Month, referID)
    End Function

    ''' <summary>
    ''' Inserts one order line of the transaction. Only comment is bound as a parameter, and every
    ''' other value is joined into the text. startTime must already be a valid SQL expression.
    ''' newOrderID is expected to come from GetNewOrderID for the same transaction and computer.
    ''' Returns the affected-row count.
    ''' </summary>
    Public Function AddNewOrderDetail(ByVal objCnn As OdbcConnection, ByVal objTrans As OdbcTransaction, _
                                        ByVal newOrderID As Integer, ByVal transID As Integer, ByVal transComID As Integer, _
                                        ByVal productID As Integer, ByVal amount As Double, ByVal retailPrice As Decimal, ByVal price As Decimal, _
                                        ByVal minimumPrice As Decimal, ByVal discountAllow As Integer, ByVal comment As String, _
                                        ByVal productVATType As Integer, ByVal promoID As Integer, ByVal promoNID As Integer, _
                                        ByVal staffID As Integer, ByVal subRoomID As Integer, _
                                        ByVal startTime As String, ByVal durationTime As Integer, _
                                        ByVal productSet As Integer, ByVal orderStatus As Integer, ByVal hasServiceCharge As Integer) As Integer

        Dim strSQL As String
        ' The single '?' sits in the Comment column. Column order and value order must stay
        ' aligned when either changes.
        strSQL = "Insert INTO OrderDetailFront(TransactionID, ComputerID, OrderDetailID, ProductID, Amount, RetailPrice, Price, " & _
                           "MinimumPrice, Comment, VATType, DiscountAllow, OrderStatusID, PromotionPriceID, " & _
                           "PromotionNPriceID, StaffID, SubRoomID, StartTime, DurationTime, ProductSetType, HasServiceCharge) " & _
                           "Values(" & transID & ", " & transComID & ", " & newOrderID & _
                           " , " & productID & ", " & amount & ", " & retailPrice & "," & price & ", " & minimumPrice & _
                           ", ?, " & productVATType & ", " & discountAllow & ", " & _
                           orderStatus & ", " & promoID & ", " & promoNID & ", " & _
                           staffID & ", " & subRoomID & ", " & startTime & "," & durationTime & ", " & productSet & ", " & hasServiceCharge & ")"

        Return ExecuteParamSQL(strSQL, objCnn, objTrans, comment)
    End Function

    Public Function GetNewOrderID(ByVal objCnn As OdbcConnection, ByVal objTrans As OdbcTransaction, ByVal transID As Integer, ByVal transComID As Integer) As Integer
        Dim retValue As Integer
        Dim dataCmd As OdbcCommand
        Dim strSQL As String

        strSQL = "Select Max(OrderDetailID) From OrderDetailFront " & _
                " Where ComputerID = " & transComID & _
                " AND TransactionID = " & transID

        dataCmd = New OdbcCommand(strSQL, objCnn, objTrans)
        ' MAX over no matching rows gives DBNull, so the first line of a transaction gets 1. The
        ' scalar query runs again for the non-null case.
        If IsDBNull(dataCmd.ExecuteScalar) = True Then
            retValue = 1
        Else
            retValue = dataCmd.ExecuteScalar + 1
        End If
        Return retValue
    End Function


    ''' <summary>
    ''' Opens the order transaction for a reservation with status 3, the shop and the sale date,
    ''' stamped with the current date and time from MyDateTime. The customer name is bound as the
    ''' only parameter. Returns the affected-row count.
    ''' </summary>
    Public Function AddNewReserveTransaction(ByVal objCnn As OdbcConnection, ByVal objTrans As OdbcTransaction, ByVal newTransID As Integer, _
                                             ByVal transComID As Integer, ByVal staffID As Integer, ByVal customerName As String, _
                                             ByVal noCustomer As Integer, ByVal saleDate As Date, ByVal shopID As Integer) As Integer
        Dim onStrSQL As String
        Dim onDateTime As New POSMySQL.GlobalFunctions.MyDateTime()
        'create order transaction
        onStrSQL = "Insert INTO OrderTransactionFront(TransactionID, ComputerID, OpenStaffID, " & _
                                                        " OpenTime, TransactionName, TransactionStatusID, NoCustomer, SaleDate, ShopID ) " & _
                                                        "Values(" & newTransID & ", " & transComID & ", " & staffID & ", " & _
                                                         onDateTime.CurrentDateTime() & ", ?, 3, " & noCustomer & ", " & FormatDate(saleDate) & ", " & shopID & " )"

        '3: Holding
        Return ExecuteParamSQL(onStrSQL, objCnn, objTrans, customerName)

    End Function
    ''' <summary>
    ''' Hands out the next transaction number for one computer, using a counter row in
    ''' MaxTransactionNo and raising it in the caller's transaction. For example, a stored 41 gives
    ''' 42, and 42 is written back. With no counter row, the number is seeded from the order tables
    ''' and a counter row is created.
    ''' </summary>
    Public Function GetNewTransactionID(ByVal objCnn As OdbcConnection, ByVal objTrans As OdbcTransaction, ByVal comID As Integer) As Integer
        Dim dataTbl As DataTable
        Dim newTransID As Integer
        Dim strSQL As String

        'Sua thanh doc tu MaxTransactionNo (tu version 080)
        strSQL = "Select MaxTransactionNo From MaxTransactionNo Where ComputerID = " & comID
        dataTbl = DBUtil.List(strSQL, objCnn, objTrans)
        ' There is no counter yet for this computer. The highest existing TransactionID in
        ' OrderTransactionFront is used first, or in OrderTransaction if that table has none, and
        ' 1 is used if neither has any.
        If dataTbl.Rows.Count = 0 Then
            'Phai mo phong nhu cu (loai bo kiem tra bang cu khi tao moi CSDL)
            strSQL = "Select Max(TransactionID) as MaxTrans, Count(TransactionID) as RowCount From OrderTransactionFront Where ComputerID = " & comID
            dataTbl = DBUtil.List(strSQL, objCnn, objTrans)
            ' The count is tested because MAX over no rows gives NULL, which cannot be used as a
            ' base for adding 1.
            If dataTbl.Rows(0)("RowCount") = 0 Then
                strSQL = "Select Max(TransactionID) as MaxTrans, Count(TransactionID) as RowCount From OrderTransaction Where ComputerID = " & comID
                dataTbl = DBUtil.List(strSQL, objCnn, objTrans)
                If dataTbl.Rows(0)("RowCount") = 0 Then
                    newTransID = 1
                Else
                    newTransID = dataTbl.Rows(0)("MaxTrans") + 1
                End If
            Else
                newTransID = dataTbl.Rows(0)("MaxTrans") + 1
            End If
            'Insert into MaxTransactionNo
            strSQL = "Insert INTO MaxTransactionNo(MaxTransactionNo, ComputerID) VALUES(" & newTransID & ", " & comID & ")"
            DBUtil.sqlExecute(strSQL, objCnn, objTrans)
        Else
            'Lay so tiep theo de cap nhat vao MaxTransactionNo (tu version 080)
            newTransID = dataTbl.Rows(0)("MaxTransactionNo") + 1
            ' The counter always holds the last number handed out, so the next call adds 1 to it.
            strSQL = " Update MaxTransactionNo Set MaxTransactionNo = " & newTransID & _
                    " Where ComputerID = " & comID
            DBUtil.sqlExecute(strSQL, objCnn, objTrans)
        End If

        Return newTransID
    End Function

    ''' <summary>
    ''' Reads the reservation flags that allow choosing staff and room. It has no WHERE clause, so
    ''' every Property row is returned and the caller picks one.
    ''' </summary>
    Public Function GetAllowReserveProperty(ByVal objCnn As OdbcConnection) As DataTable
        Dim strSQL As String = "Select ReserveAllowSelectStaff, ReserveAllowSelectRoom From Property "
        Return DBUtil.List(strSQL, objCnn)
    End Function

    ''' <summary>
    ''' Records the slot range of one order line for a staff member and sub-room, linked by
    ''' transaction, computer and order line, with the customer and member. Names are bound as
    ''' parameters. orderDate, startTime and endTime are joined into the text, so they must already
    ''' be valid SQL expressions.
    ''' </summary>
    Public Function InsertNewSlotDetail(ByVal objCnn As OdbcConnection, ByVal objTrans As OdbcTransaction, _
                                                ByVal newTransID As Integer, ByVal transComID As Integer, _
                                                ByVal orderID As Integer, ByVal staffID As Integer, _
                                                ByVal subRoomID As Integer, ByVal productID As Integer, ByVal orderDate As String, _
                                                ByVal startSlot As Integer, ByVal endSlot As Integer, ByVal customerFirstName As String, _
                                                ByVal customerLastName As String, ByVal memberID As Integer, ByVal statusID As Integer, _
                                                ByVal startTime As String, ByVal endTime As String) As Integer

        Dim onStrSQL As String
        ' The two '?' markers take the first and then the last name, in the order they are passed
        ' to ExecuteParamSQL.
        onStrSQL = "Insert INTO SlotDetailFront(TransactionID, ComputerID, OrderDetailID, OrderDate, StartSlot, " & _
                                                        "EndSlot,  ProductID, SubRoomID, StaffID, " & _
                                                        "CustomerFirstName, CustomerLastName, MemberID, TransactionStatus, " & _
                                                        " StartTime, EndTime) " & _
                                                        "Values(" & newTransID & ", " & transComID & ", " & orderID & ", " & _
                                                        orderDate & ", " & startSlot & ", " & _
                                                        endSlot & ", " & productID & ", " & subRoomID & ", " & staffID & ", ?, ?, " & _
                                                        memberID & ", " & _
                                                        statusID & ", " & startTime & ", " & endTime & " )"

        Return ExecuteParamSQL(onStrSQL, objCnn, objTrans, customerFirstName, customerLastName)

    End Function

End Class
