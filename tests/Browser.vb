Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions

''' <summary>
''' Posts the page's form back as a browser does, keeping the session cookie, and holds the HTML
''' that came back.
''' </summary>
Public Class Browser
    Private ReadOnly Client As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer})
    Private ReadOnly Url As String = If(Environment.GetEnvironmentVariable("PAGE_URL"), "http://127.0.0.1:8081/Reasontext_ReasonText.aspx")
    Public Html As String

    Public Sub New()
        Html = Client.GetStringAsync(Url).Result
    End Sub

    Private Shared Function Tags(ByVal Html As String) As IEnumerable(Of Dictionary(Of String, String))
        Return Regex.Matches(Html, "<(?:input|a)\s[^>]*>").Select(
            Function(Tag) Regex.Matches(Tag.Value, "(\w+)=""([^""]*)""").ToDictionary(
                Function(Attr) Attr.Groups(1).Value, Function(Attr) WebUtility.HtmlDecode(Attr.Groups(2).Value)))
    End Function

    Private Shared Function PostedName(ByVal Tag As Dictionary(Of String, String)) As String
        Return If(Tag.ContainsKey("name"), Tag("name"), Regex.Match(If(Tag.ContainsKey("href"), Tag("href"), ""), "__doPostBack\('([^']*)'").Groups(1).Value)
    End Function

    ''' <summary>The tag of the control with this ID whose tabindex is given.</summary>
    Private Function Find(ByVal ControlID As String, ByVal TabIndex As Integer) As Dictionary(Of String, String)
        Dim Found = Tags(Html).FirstOrDefault(Function(Tag) PostedName(Tag).EndsWith("$" & ControlID) AndAlso If(Tag.ContainsKey("tabindex"), Tag("tabindex"), "0") = TabIndex.ToString)
        If Found Is Nothing Then Throw New Exception(ControlID & " with tabindex " & TabIndex & " is not on the page")
        Return Found
    End Function

    Public Function Name(ByVal ControlID As String, ByVal TabIndex As Integer) As String
        Return PostedName(Find(ControlID, TabIndex))
    End Function

    ''' <summary>The ReasonIDs listed, in their order on the page.</summary>
    Public Function Listed() As List(Of Integer)
        Return Tags(Html).Where(Function(Tag) Tag.ContainsKey("href") AndAlso Tag("href").Contains("$LbntEdit'")).Select(Function(Tag) CInt(Tag("tabindex"))).ToList
    End Function

    ''' <summary>The up and down arrow images of a listed reason.</summary>
    Public Function Arrows(ByVal ReasonID As Integer) As String()
        Return {"ImgUp", "ImgDown"}.Select(Function(ControlID) Find(ControlID, ReasonID)("src")).ToArray
    End Function

    ''' <summary>Posts the form with the given fields besides its hidden and text inputs.</summary>
    Public Sub Post(ParamArray Fields() As String)
        Dim Form As New Dictionary(Of String, String)
        For Each Tag In Tags(Html).Where(Function(T) T.ContainsKey("name") AndAlso (T("type") = "hidden" OrElse T("type") = "text"))
            Form(Tag("name")) = If(Tag.ContainsKey("value"), Tag("value"), "")
        Next
        For i As Integer = 0 To Fields.Length - 1 Step 2
            Form(Fields(i)) = Fields(i + 1)
        Next
        Html = Client.PostAsync(Url, New FormUrlEncodedContent(Form)).Result.Content.ReadAsStringAsync.Result
    End Sub

    Public Sub ClickImage(ByVal ControlID As String, ByVal TabIndex As Integer)
        Dim PostedName As String = Name(ControlID, TabIndex)
        Post(PostedName & ".x", "5", PostedName & ".y", "5")
    End Sub

    Public Sub ClickLink(ByVal ControlID As String, ByVal ReasonID As Integer)
        Post("__EVENTTARGET", Name(ControlID, ReasonID), "__EVENTARGUMENT", "")
    End Sub

    ''' <summary>Types the text into the group's text box and clicks one of its buttons.</summary>
    Public Sub ClickButton(ByVal ControlID As String, ByVal GroupID As Integer, ByVal Text As String)
        Dim Button As String = Name(ControlID, GroupID - 1)
        Post(Button.Replace("$" & ControlID, "$TxtReason"), Text, Button, "x")
    End Sub
End Class
