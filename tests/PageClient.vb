Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' Drives Reserve.aspx on the running host like a browser: keeps the session cookie and posts
''' back every form field, __VIEWSTATE and __EVENTVALIDATION included.
''' </summary>
Public Class PageClient
    Public Const Url As String = "http://127.0.0.1:8080/Reserve.aspx"
    Private ReadOnly cookies As New CookieContainer()
    Public Html As String

    Public Sub New()
        Html = Send(Nothing)
    End Sub

    ''' <summary>
    ''' Clicks a button after setting fields; each change is "name=value", a list box's values
    ''' joined by commas.
    ''' </summary>
    Public Sub Click(ByVal button As String, ByVal ParamArray changes() As String)
        Submit("", button, changes)
    End Sub

    ''' <summary>
    ''' The post back of an AutoPostBack control (or a calendar day, with its argument).
    ''' </summary>
    Public Sub Change(ByVal target As String, ByVal ParamArray changes() As String)
        Submit(target, Nothing, changes)
    End Sub

    ''' <summary>
    ''' Clicks the search button with a valid non-member booking for 11:00, as changed.
    ''' </summary>
    Public Sub Search(ByVal ParamArray changes() As String)
        Click("cmdSearchReserve", {"txtCustomerFirstName=สมชาย", "txtCustomerLastName=ใจดี", "cboReserveHour=11", "cboReserveMinute=00"}.Concat(changes).ToArray())
    End Sub

    Public Shared Function Searched(ByVal ParamArray changes() As String) As PageClient
        Dim page As New PageClient()
        page.Search(changes)
        Return page
    End Function

    ''' <summary>
    ''' Ticks member and searches with the member code.
    ''' </summary>
    Public Shared Function SearchedAsMember(ByVal code As String) As PageClient
        Dim page As New PageClient()
        page.Change("optMember", "MemberType=optMember")
        page.Search("txtMemberCode=" & code)
        Return page
    End Function

    Public Sub PickDate(ByVal day As Date)
        Submit("cldReserveDate", Nothing, New String() {}, (day.Date - New Date(2000, 1, 1)).Days.ToString())
    End Sub

    Private Sub Submit(ByVal target As String, ByVal button As String, ByVal changes() As String, Optional ByVal argument As String = "")
        Html = Send(FormBody(target, argument, button, changes))
    End Sub

    Private Function FormBody(ByVal target As String, ByVal argument As String, ByVal button As String, ByVal changes() As String) As String
        Dim form As Dictionary(Of String, String()) = Fields()
        For Each change As String In changes
            Dim parts() As String = change.Split(New Char() {"="c}, 2)
            form(parts(0)) = parts(1).Split(","c)
        Next
        form("__EVENTTARGET") = New String() {target}
        form("__EVENTARGUMENT") = New String() {argument}
        If button IsNot Nothing Then form(button) = New String() {"x"}
        Dim body As New StringBuilder()
        For Each pair In form
            For Each value As String In pair.Value
                body.Append(Uri.EscapeDataString(pair.Key)).Append("="c).Append(Uri.EscapeDataString(value)).Append("&"c)
            Next
        Next
        Return body.ToString()
    End Function

    Private Function Send(ByVal body As String) As String
        Dim request As HttpWebRequest = CType(WebRequest.Create(Url), HttpWebRequest)
        request.CookieContainer = cookies
        If body IsNot Nothing Then
            request.Method = "POST"
            request.ContentType = "application/x-www-form-urlencoded"
            Dim data() As Byte = Encoding.UTF8.GetBytes(body)
            request.GetRequestStream().Write(data, 0, data.Length)
        End If
        Using response As WebResponse = request.GetResponse(), reader As New IO.StreamReader(response.GetResponseStream(), Encoding.UTF8)
            Return reader.ReadToEnd()
        End Using
    End Function

    ''' <summary>
    ''' The fields a browser would post: enabled inputs, checked radio buttons, selected options.
    ''' </summary>
    Public Function Fields() As Dictionary(Of String, String())
        Dim form As New Dictionary(Of String, String())
        For Each input As Match In Regex.Matches(Html, "<input([^>]*)>")
            Dim attributes As String = input.Groups(1).Value
            Dim type As String = Attribute(attributes, "type")
            If attributes.Contains("disabled=") OrElse type = "submit" Then Continue For
            If type = "radio" AndAlso Not attributes.Contains("checked=") Then Continue For
            form(Attribute(attributes, "name")) = New String() {Attribute(attributes, "value")}
        Next
        For Each list As Match In Regex.Matches(Html, "<select([^>]*)>(.*?)</select>", RegexOptions.Singleline)
            Dim chosen As New List(Of String)
            For Each item As Match In Regex.Matches(list.Groups(2).Value, "<option( selected=""selected"")? value=""([^""]*)""")
                If item.Groups(1).Success Then chosen.Add(WebUtility.HtmlDecode(item.Groups(2).Value))
            Next
            If chosen.Count = 0 AndAlso Not list.Groups(1).Value.Contains("multiple") Then
                chosen.Add(WebUtility.HtmlDecode(Regex.Match(list.Groups(2).Value, "value=""([^""]*)""").Groups(1).Value))
            End If
            form(Attribute(list.Groups(1).Value, "name")) = chosen.ToArray()
        Next
        Return form
    End Function

    Private Shared Function Attribute(ByVal attributes As String, ByVal name As String) As String
        Return WebUtility.HtmlDecode(Regex.Match(attributes, "\b" & name & "=""([^""]*)""").Groups(1).Value)
    End Function

    ''' <summary>True when the control is rendered (a server control with Visible False is not).</summary>
    Public Function Shows(ByVal id As String) As Boolean
        Return Html.Contains("id=""" & id & """")
    End Function

    ''' <summary>A label's text, an input's value or a list's selected value.</summary>
    Public Function Text(ByVal id As String) As String
        Dim label As Match = Regex.Match(Html, "<span id=""" & id & """[^>]*>(.*?)</span>", RegexOptions.Singleline)
        If label.Success Then Return WebUtility.HtmlDecode(label.Groups(1).Value)
        Dim input As Match = Regex.Match(Html, "<input[^>]*id=""" & id & """[^>]*>")
        If input.Success Then Return Attribute(input.Value, "value")
        Return String.Join(",", Fields()(id))
    End Function

    ''' <summary>True when the input is rendered disabled.</summary>
    Public Function Disabled(ByVal id As String) As Boolean
        Return Regex.Match(Html, "<input[^>]*id=""" & id & """[^>]*>").Value.Contains("disabled=")
    End Function

    ''' <summary>The texts of a list's options.</summary>
    Public Function Options(ByVal id As String) As String()
        Dim list As String = Regex.Match(Html, "<select[^>]*id=""" & id & """[^>]*>(.*?)</select>", RegexOptions.Singleline).Groups(1).Value
        Return (From item As Match In Regex.Matches(list, "<option[^>]*>([^<]*)</option>") Select WebUtility.HtmlDecode(item.Groups(1).Value)).ToArray()
    End Function
End Class
