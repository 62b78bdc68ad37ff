Imports System.Web
Imports System.Web.SessionState
Imports System.collections
Imports System.Globalization.CultureInfo
Imports System.String

Imports System.configuration


''' <summary>
''' This is also the application class. Its Shared fields exist once per application domain, so
''' every request and session reads the same values.
''' </summary>
Public Class GlobalParam
    Inherits System.Web.HttpApplication

#Region " Component Designer Generated Code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

    End Sub
    'Declare the Global parameter for all system
    Public Shared AdminBGColor As String = "#507093"
    Public Shared AdminTableWidth As String = "90%"
    ''' <summary>
    ''' The leading space lets this be appended straight inside an HTML body tag.
    ''' </summary>
    Public Shared BodyProp As String = " alink='blue' vlink='blue'"
    Public Shared DisabledTextColor As String = "#ececec"
    Public Shared YearType As Integer = 1
    Public Shared CompanyHeader As String = "Contoso Holdings"
    Public Shared AllowSelectReserveStaff As Boolean = False
    Public Shared AllowSelectReserveRoom As Boolean = False
    'Required by the Component designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

#End Region

    Sub Application_Start(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when the application is started
    End Sub

    Sub Session_Start(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when the session is started
    End Sub

    Sub Application_BeginRequest(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires at the beginning of each request
    End Sub

    Sub Application_AuthenticateRequest(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires upon attempting to authenticate the use
    End Sub

    Sub Application_Error(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when an error occurs
    End Sub

    Sub Session_End(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when the session ends
    End Sub

    Sub Application_End(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when the application ends
    End Sub

End Class
