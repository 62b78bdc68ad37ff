Partial Public Class ReservepRoMiSe

    '''<summary>
    '''Control cmdFromSelectStaffRoomToMain.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cmdFromSelectStaffRoomToMain As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''Control cmdFromConfirmReserveToMain.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cmdFromConfirmReserveToMain As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''Control lblReserveStaff.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblReserveStaff As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Control lstReserveStaff.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstReserveStaff As Global.System.Web.UI.WebControls.ListBox

    '''<summary>
    '''Control lblReserveRoom.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblReserveRoom As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Control lstReserveRoom.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstReserveRoom As Global.System.Web.UI.WebControls.ListBox

    '''<summary>
    '''Control lblMemberID.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblMemberID As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Control cmdSubmitSelectStaffAndRoom.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cmdSubmitSelectStaffAndRoom As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''Control lblBetweenButton2.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblBetweenButton2 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Control lblSelectStaffRoomNote.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblSelectStaffRoomNote As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Control lblBetweenButton.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblBetweenButton As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Control pnlSelectStaffRoom.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlSelectStaffRoom As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''Control lblStaffRoomErrorMessage.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblStaffRoomErrorMessage As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Control lblShopID.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblShopID As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Control pnlReservationResult.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlReservationResult As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''Control cmdSubmitReservation.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cmdSubmitReservation As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''Control cmdFromSearchResultToMain.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cmdFromSearchResultToMain As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''Control lblSearchResult.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblSearchResult As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Control lblShopNameHeader.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblShopNameHeader As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Control lblShopName.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblShopName As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Control cboShopID.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboShopID As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Control cmdClearReserveForm.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cmdClearReserveForm As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''Control cmdSearchReserve.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cmdSearchReserve As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''Control txtReserveNote.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtReserveNote As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Control lblReserveNote.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblReserveNote As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Control cboReserveMinute.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboReserveMinute As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Control lblNothing1.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblNothing1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Control cboReserveHour.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboReserveHour As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Control lblReserveTime.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblReserveTime As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Control cldReserveDate.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cldReserveDate As Global.System.Web.UI.WebControls.Calendar

    '''<summary>
    '''Control lblReserveDate.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblReserveDate As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Control lblMinute.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblMinute As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Control txtProductDurationTime.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtProductDurationTime As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Control lblProductDurationTime.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblProductDurationTime As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Control cboReserveProduct.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboReserveProduct As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Control lblReserveProduct.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblReserveProduct As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Control txtNoCustomer.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtNoCustomer As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Control lblNoOfCustomer.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblNoOfCustomer As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Control txtCustomerLastName.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtCustomerLastName As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Control lblCustomerLastName.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblCustomerLastName As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Control txtCustomerFirstName.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtCustomerFirstName As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Control lblCustomerFirstName.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblCustomerFirstName As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Control txtMemberCode.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtMemberCode As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Control optMember.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents optMember As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''Control optNonMember.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents optNonMember As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''Control pnlSearchReservation.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlSearchReservation As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''Control lblHeader.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblHeader As Global.System.Web.UI.WebControls.Label
End Class
