' Declares a two-member enumeration that callers use to pick between two cases.
Imports System
Imports System.Web
Imports System.Web.SessionState
Imports System.Data.OleDb
Imports System.Security.Cryptography
Imports System.Collections.Hashtable
Imports System.Web.UI

Public Enum DisplayFrom
	''' <summary>
	''' With no explicit values, this member is 0 and the next is 1.
	''' </summary>
	FromSearchResult
	FromConfirmReservation
End Enum
