''' <summary>The search window as a browser holds it: the page's HTML, and its form posted back with the user's changes.</summary>
Public Class Browser
    Public Const Site As String = "http://127.0.0.1:8080/SearchMaterials.aspx?"
    ''' <summary>
    ''' Fixed for the instance: every Post goes back to the same address with the original query
    ''' string, as an ASP.NET postback does.
    ''' </summary>
    Private ReadOnly Url As String
    Public Html As String
    ''' <summary>
    ''' Replaced on each Send, with Html set to the response body and Location to the Location
    ''' header, which is Nothing unless the reply is a redirect.
    ''' </summary>
    Public Location As String

    Public Sub New(ByVal query As String)
        Url = Site & query
        ' The first request is a GET, because a Nothing form skips the POST body.
        Send(Nothing)
    End Sub

    ''' <summary>Posts every field's current value, as a browser does, with the changes given as name, value, name, value...</summary>
    Public Sub Post(ByVal ParamArray changes() As String)
        Dim fields As New Dictionary(Of String, String)
        For Each tag As Match In Regex.Matches(Html, "<input [^>]*>")
            Dim a = Attributes(tag.Value)
            ' A radio button counts only when it is checked, so each group sends its one chosen
            ' value; other inputs send their value, or an empty string when they have none. Every
            ' input is expected to carry a name.
            If a("type") <> "radio" OrElse a.ContainsKey("checked") Then fields(a("name")) = If(a.ContainsKey("value"), a("value"), "")
        Next
        For Each list As Match In Regex.Matches(Html, "<select name=""(\w+)""[^>]*>(.*?)</select>", RegexOptions.Singleline)
            ' Only an option marked selected counts; a list with no selected option is left out of
            ' the form.
            Dim chosen = Regex.Match(list.Groups(2).Value, "<option[^>]*selected[^>]*>")
            If chosen.Success Then fields(list.Groups(1).Value) = Attributes(chosen.Value)("value")
        Next
        ' Changes are read in pairs and applied after the scraped values, so they override them;
        ' the array must have an even length.
        For i = 0 To changes.Length - 1 Step 2
            fields(changes(i)) = changes(i + 1)
        Next
        ' Only the values are URL-encoded; the names are sent as they were scraped.
        Send(String.Join("&", fields.Select(Function(f) f.Key & "=" & WebUtility.UrlEncode(f.Value))))
    End Sub

    ''' <summary>The texts of a drop-down list's options.</summary>
    Public Function Options(ByVal name As String) As String()
        Dim list = Regex.Match(Html, "<select name=""" & name & """[^>]*>(.*?)</select>", RegexOptions.Singleline).Groups(1).Value
        Return Regex.Matches(list, "<option[^>]*>([^<]*)</option>").Cast(Of Match).Select(Function(m) WebUtility.HtmlDecode(m.Groups(1).Value)).ToArray()
    End Function

    ''' <summary>The material codes listed, in order.</summary>
    Public Function Codes() As String()
        ' Takes the text of each link that closes a table cell, which is how the listing renders
        ' its material codes.
        Return Regex.Matches(Html, ">([^<>]+)</a></td>").Cast(Of Match).Select(Function(m) m.Groups(1).Value).ToArray()
    End Function

    Private Shared Function Attributes(ByVal tag As String) As Dictionary(Of String, String)
        ' Captures only name="value" pairs, so a bare attribute such as checked without a value
        ' would not appear. Values are HTML-decoded so that they are posted back as plain text.
        Return Regex.Matches(tag, "(\w+)=""([^""]*)""").Cast(Of Match).ToDictionary(Function(m) m.Groups(1).Value, Function(m) WebUtility.HtmlDecode(m.Groups(2).Value))
    End Function

    Private Sub Send(ByVal form As String)
        Dim request = CType(WebRequest.Create(Url), HttpWebRequest)
        ' Redirects are not followed, so a redirect reply keeps its Location header for the tests
        ' to read.
        request.AllowAutoRedirect = False
        If form IsNot Nothing Then
            request.Method = "POST"
            request.ContentType = "application/x-www-form-urlencoded"
            ' Disposing the writer flushes the form into the request stream before GetResponse is
            ' called.
            Using body As New IO.StreamWriter(request.GetRequestStream())
                body.Write(form)
            End Using
        End If
        Using response = CType(request.GetResponse(), HttpWebResponse), reader As New IO.StreamReader(response.GetResponseStream())
            Html = reader.ReadToEnd()
            Location = response.Headers("Location")
        End Using
    End Sub
End Class
