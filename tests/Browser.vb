Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions

' A browser for the tests: it keeps the session cookie, and posts a page's form back with its
' hidden fields, the selected option of each list and the text of each enabled box, as a browser does.
Public Class Browser
    Private ReadOnly client As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer()})
    Public Property Url As Uri
    Public Property Page As String

    Public Function [Get](address As String) As Browser
        Return Send(client.GetAsync(address).Result)
    End Function

    Public Function Post(ParamArray fields() As String) As Browser
        Dim values As New Dictionary(Of String, String)
        For Each m As Match In Regex.Matches(Page, "<input type=""hidden"" name=""([^""]+)"" id=""[^""]*"" value=""([^""]*)""")
            values(m.Groups(1).Value) = WebUtility.HtmlDecode(m.Groups(2).Value)
        Next
        For Each m As Match In Regex.Matches(Page, "<select name=""([^""]+)""[^>]*>(.*?)</select>", RegexOptions.Singleline)
            Dim selected = Regex.Match(m.Groups(2).Value, "<option selected=""selected"" value=""([^""]*)""")
            If Not selected.Success Then selected = Regex.Match(m.Groups(2).Value, "<option value=""([^""]*)""")
            If selected.Success Then values(m.Groups(1).Value) = WebUtility.HtmlDecode(selected.Groups(1).Value)
        Next
        For Each m As Match In Regex.Matches(Page, "<input[^>]*type=""text""[^>]*>")
            If m.Value.Contains("disabled") Then Continue For
            Dim value = Regex.Match(m.Value, "value=""([^""]*)""")
            values(Regex.Match(m.Value, "name=""([^""]+)""").Groups(1).Value) = WebUtility.HtmlDecode(value.Groups(1).Value)
        Next
        For i = 0 To fields.Length - 1 Step 2
            values(fields(i)) = fields(i + 1)
        Next
        Dim action = WebUtility.HtmlDecode(Regex.Match(Page, "<form[^>]*action=""([^""]*)""").Groups(1).Value)
        Return Send(client.PostAsync(New Uri(Url, action), New FormUrlEncodedContent(values)).Result)
    End Function

    Public Function Click(button As String) As Browser
        Return Post(button, "x")
    End Function

    Public Function ClickImage(button As String) As Browser
        Return Post(button & ".x", "1", button & ".y", "1")
    End Function

    ' Follows the n-th javascript:__doPostBack link whose text is the given one, with the given fields.
    Public Function Link(text As String, n As Integer, ParamArray fields() As String) As Browser
        Dim m = Regex.Matches(Page, "__doPostBack\(&#39;([^&]+)&#39;,&#39;([^&]*)&#39;\)"">" & Regex.Escape(text) & "<")(n)
        Return Post(fields.Concat({"__EVENTTARGET", m.Groups(1).Value, "__EVENTARGUMENT", m.Groups(2).Value}).ToArray())
    End Function

    ' The name of the input whose name ends with the given id.
    Public Function Name(id As String) As String
        Return Regex.Match(Page, "name=""([^""]*" & Regex.Escape(id) & ")""").Groups(1).Value
    End Function

    ' The tag of the element with the given id.
    Public Function Tag(id As String) As String
        Return Regex.Match(Page, "<[^>]*id=""" & id & """[^>]*>").Value
    End Function

    Public Function Text(id As String) As String
        Return WebUtility.HtmlDecode(Regex.Match(Page, "<span id=""" & id & """[^>]*>(.*?)</span>").Groups(1).Value)
    End Function

    ' The text of each option of the list with the given name.
    Public Function Options(name As String) As String()
        Dim list = Regex.Match(Page, "<select name=""" & name & """.*?</select>", RegexOptions.Singleline).Value
        Return Regex.Matches(list, "<option[^>]*>(.*?)</option>").Select(Function(m) WebUtility.HtmlDecode(m.Groups(1).Value)).ToArray()
    End Function

    ' The cells' text of each row of the table with the given id.
    Public Function Grid(id As String) As List(Of String())
        Return Regex.Matches(Element(id), "<tr[^>]*>(.*?)</tr>", RegexOptions.Singleline).Select(
            Function(row) Regex.Matches(row.Groups(1).Value, "<t[dh][^>]*>(.*?)</t[dh]>", RegexOptions.Singleline).Select(
                Function(c) WebUtility.HtmlDecode(Regex.Replace(c.Groups(1).Value, "</?[a-z][^>]*>", "")).Trim()).ToArray()).ToList()
    End Function

    Public Function ActiveForm() As String
        Return Regex.Match(Page, "<form[^>]*id=""([^""]+)""").Groups(1).Value
    End Function

    Private Function Element(id As String) As String
        Dim start = Page.IndexOf("id=""" & id & """")
        If start < 0 Then Return ""
        Return Page.Substring(start, Page.IndexOf("</table>", start) - start)
    End Function

    Private Function Send(response As HttpResponseMessage) As Browser
        Page = response.Content.ReadAsStringAsync().Result
        If Not response.IsSuccessStatusCode Then Throw New HttpRequestException(CInt(response.StatusCode) & " " & Page)
        Url = response.RequestMessage.RequestUri
        Return Me
    End Function
End Class
