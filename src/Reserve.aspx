<%@ Page Language="C#" AutoEventWireup="false" Inherits="pRoMiSeReserve.ReservepRoMiSe" %>
<!DOCTYPE html>
<html>
<head>
  <meta charset="utf-8">
  <title>จองบริการสปา</title>
</head>
<body>
<form id="frmReserve" runat="server">
  <asp:Panel ID="pnlSearchReservation" runat="server">
    <h2><asp:Label ID="lblHeader" runat="server" Text="จองบริการสปา" /></h2>
    <table>
      <tr>
        <td><asp:RadioButton ID="optNonMember" runat="server" GroupName="MemberType" Text="ไม่ใช่สมาชิก" AutoPostBack="true" /></td>
        <td><asp:RadioButton ID="optMember" runat="server" GroupName="MemberType" Text="สมาชิก รหัส" AutoPostBack="true" />
          <asp:TextBox ID="txtMemberCode" runat="server" Enabled="false" /></td>
      </tr>
      <tr>
        <td><asp:Label ID="lblCustomerFirstName" runat="server" Text="ชื่อ" /></td>
        <td><asp:TextBox ID="txtCustomerFirstName" runat="server" /></td>
      </tr>
      <tr>
        <td><asp:Label ID="lblCustomerLastName" runat="server" Text="นามสกุล" /></td>
        <td><asp:TextBox ID="txtCustomerLastName" runat="server" /></td>
      </tr>
      <tr>
        <td><asp:Label ID="lblNoOfCustomer" runat="server" Text="จำนวนลูกค้า" /></td>
        <td><asp:TextBox ID="txtNoCustomer" runat="server" /></td>
      </tr>
      <tr>
        <td><asp:Label ID="lblShopNameHeader" runat="server" Text="สาขา" /></td>
        <td><asp:Label ID="lblShopName" runat="server" />
          <asp:DropDownList ID="cboShopID" runat="server" AutoPostBack="true" />
          <asp:Label ID="lblShopID" runat="server" Visible="false" /></td>
      </tr>
      <tr>
        <td><asp:Label ID="lblReserveProduct" runat="server" Text="บริการ" /></td>
        <td><asp:DropDownList ID="cboReserveProduct" runat="server" AutoPostBack="true" /></td>
      </tr>
      <tr>
        <td><asp:Label ID="lblProductDurationTime" runat="server" Text="ระยะเวลา" /></td>
        <td><asp:TextBox ID="txtProductDurationTime" runat="server" ReadOnly="true" />
          <asp:Label ID="lblMinute" runat="server" Text="นาที" /></td>
      </tr>
      <tr>
        <td><asp:Label ID="lblReserveDate" runat="server" Text="วันที่จอง" /></td>
        <td><asp:Calendar ID="cldReserveDate" runat="server" /></td>
      </tr>
      <tr>
        <td><asp:Label ID="lblReserveTime" runat="server" Text="เวลา" /></td>
        <td><asp:DropDownList ID="cboReserveHour" runat="server" />
          <asp:Label ID="lblNothing1" runat="server" Text=":" />
          <asp:DropDownList ID="cboReserveMinute" runat="server" /></td>
      </tr>
      <tr>
        <td><asp:Label ID="lblReserveNote" runat="server" Text="หมายเหตุ" /></td>
        <td><asp:TextBox ID="txtReserveNote" runat="server" /></td>
      </tr>
    </table>
    <asp:Button ID="cmdSearchReserve" runat="server" Text="ค้นหา" />
    <asp:Button ID="cmdClearReserveForm" runat="server" Text="ล้างข้อมูล" />
    <asp:Label ID="lblMemberID" runat="server" Visible="false" />
  </asp:Panel>

  <asp:Panel ID="pnlReservationResult" runat="server">
    <p><asp:Label ID="lblSearchResult" runat="server" /></p>
    <asp:Button ID="cmdSubmitReservation" runat="server" Text="ยืนยันการจอง" />
    <asp:Label ID="lblBetweenButton" runat="server" Text=" " />
    <asp:Button ID="cmdFromSearchResultToMain" runat="server" Text="กลับ" />
    <asp:Button ID="cmdFromConfirmReserveToMain" runat="server" Text="กลับหน้าจอง" />
  </asp:Panel>

  <asp:Panel ID="pnlSelectStaffRoom" runat="server">
    <table>
      <tr>
        <td><asp:Label ID="lblReserveStaff" runat="server" Text="พนักงาน" /></td>
        <td><asp:ListBox ID="lstReserveStaff" runat="server" SelectionMode="Multiple" Rows="8" /></td>
      </tr>
      <tr>
        <td><asp:Label ID="lblReserveRoom" runat="server" Text="ห้อง" /></td>
        <td><asp:ListBox ID="lstReserveRoom" runat="server" SelectionMode="Multiple" Rows="8" /></td>
      </tr>
    </table>
    <p><asp:Label ID="lblSelectStaffRoomNote" runat="server" Text="เลือกพนักงานและห้องให้เท่ากับจำนวนลูกค้า" /></p>
    <asp:Button ID="cmdSubmitSelectStaffAndRoom" runat="server" Text="ตกลง" />
    <asp:Label ID="lblBetweenButton2" runat="server" Text=" " />
    <asp:Button ID="cmdFromSelectStaffRoomToMain" runat="server" Text="กลับ" />
    <p><asp:Label ID="lblStaffRoomErrorMessage" runat="server" ForeColor="Red" /></p>
  </asp:Panel>
</form>
</body>
</html>
