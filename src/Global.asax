<%@ Application Language="C#" Inherits="pRoMiSeReserve.GlobalParam" %>
