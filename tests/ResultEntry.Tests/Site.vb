Imports System.Net
Imports System.Text.Json

''' <summary>Talks to the started site as a browser would: sign-in, pages, postbacks and page methods.</summary>
Public Class Site
  ''' <summary>
  ''' Every path is appended to this root.
  ''' </summary>
  Public Const Root As String = "http://127.0.0.1:8085"
  ''' <summary>
  ''' Each Site has its own client and cookie container, so two Sites are two separate sessions.
  ''' </summary>
  Public ReadOnly Client As HttpClient

  Public Sub New(Optional ByVal userCode As String = Nothing)
    Client = New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer()})
    ' Fetching Login.aspx with a UserCode signs in. Passing Nothing leaves the session signed out.
    If userCode IsNot Nothing Then Client.GetAsync(Root & "/Login.aspx?UserCode=" & userCode).Wait()
  End Sub

  Public Shared Function Entry(ByVal result As String, ByVal bmcSlno As String, ByVal bmcCnt As Integer, ByVal pdCode As String) As String
    ' Pdsubcode repeats pdCode; e.g. ("R","1001",2,"R02") gives
    ' …?Result=R&BmcSlno=1001&bmcCnt=2&PdCode=R02&Pdsubcode=R02.
    Return $"/LabResult/ResultEntryFormatedForm.aspx?Result={result}&BmcSlno={bmcSlno}&bmcCnt={bmcCnt}&PdCode={pdCode}&Pdsubcode={pdCode}"
  End Function

  Public Function [Get](ByVal path As String) As String
    ' GetStringAsync throws on a status that is not a success.
    Return Client.GetStringAsync(Root & path).Result
  End Function

  ''' <summary>Posts the page's form back as its button would, with the fields changed as given.</summary>
  Public Function PostBack(ByVal path As String, ByVal html As String, ByVal target As String, Optional ByVal changes As Dictionary(Of String, String) = Nothing) As String
    ' The form starts from the page's current fields, view state included, and __EVENTTARGET names
    ' the control that posts back.
    Dim form As Dictionary(Of String, String) = Fields(html)
    form("__EVENTTARGET") = target
    If changes IsNot Nothing Then
      For Each change In changes
        ' A Nothing value removes the field, as for an unchecked box; other values replace a field
        ' or add it.
        If change.Value Is Nothing Then form.Remove(change.Key) Else form(change.Key) = change.Value
      Next
    End If
    Return Client.PostAsync(Root & path, New FormUrlEncodedContent(form)).Result.Content.ReadAsStringAsync().Result
  End Function

  ''' <summary>Calls a page method of the entry page; returns its answer ("d").</summary>
  Public Function PageMethod(ByVal method As String, ByVal data As Object) As JsonElement
    Dim content As New StringContent(JsonSerializer.Serialize(data), System.Text.Encoding.UTF8, "application/json")
    Dim answer As String = Client.PostAsync(Root & "/LabResult/ResultEntryFormatedForm.aspx/" & method, content).Result.Content.ReadAsStringAsync().Result
    ' The page method's JSON answer is wrapped in "d".
    Return JsonDocument.Parse(answer).RootElement.GetProperty("d")
  End Function

  ''' <summary>The values a browser would post: enabled inputs (checkboxes when checked) and textareas.</summary>
  Public Shared Function Fields(ByVal html As String) As Dictionary(Of String, String)
    Dim form As New Dictionary(Of String, String)
    For Each input As Match In Regex.Matches(html, "<input\b[^>]*>")
      Dim name As String = Attr(input.Value, "name"), type As String = Attr(input.Value, "type")
      ' Unnamed, disabled, button, submit and file inputs are skipped, as a browser would not post
      ' them; "disabled" is found as text anywhere in the tag.
      If name = "" OrElse input.Value.Contains(" disabled") OrElse {"button", "submit", "file"}.Contains(type) Then Continue For
      ' A checkbox counts as checked if "checked" appears anywhere in its tag, and it posts "on"
      ' whatever its value.
      If type = "checkbox" AndAlso Not input.Value.Contains("checked") Then Continue For
      form(name) = If(type = "checkbox", "on", WebUtility.HtmlDecode(Attr(input.Value, "value")))
    Next
    ' Group 1 is the name and group 2 the text up to the first </textarea>, with one leading
    ' newline dropped. Singleline lets it span lines. A textarea overwrites an input of the same
    ' name.
    For Each area As Match In Regex.Matches(html, "<textarea[^>]*name=""([^""]+)""[^>]*>\n?(.*?)</textarea>", RegexOptions.Singleline)
      form(area.Groups(1).Value) = WebUtility.HtmlDecode(area.Groups(2).Value)
    Next
    Return form
  End Function

  Public Shared Function Attr(ByVal tag As String, ByVal name As String) As String
    ' The attribute must follow whitespace and be double-quoted, so "data-name" does not match
    ' "name". A missing attribute gives "".
    Dim m As Match = Regex.Match(tag, "\s" & name & "=""([^""]*)""")
    Return If(m.Success, m.Groups(1).Value, "")
  End Function

  ''' <summary>The text of the element with the id (its inner HTML, tags left in).</summary>
  Public Shared Function Text(ByVal html As String, ByVal id As String) As String
    ' The backreference closes the match at the first end tag of the same name as the opening tag.
    Dim m As Match = Regex.Match(html, "<(\w+)[^>]*\sid=""" & id & """[^>]*>(.*?)</\1>", RegexOptions.Singleline)
    ' Nothing means the element is missing, while "" means it is empty, and tests rely on the
    ' difference.
    Return If(m.Success, WebUtility.HtmlDecode(m.Groups(2).Value).Trim(), Nothing)
  End Function

  Public Shared Function Db(ByVal sql As String, ParamArray values() As Object) As String
    Using cn As New Npgsql.NpgsqlConnection("Host=127.0.0.1;Port=5433;Database=lab;Username=lab;Password=lab")
      cn.Open()
      Dim cmd As New Npgsql.NpgsqlCommand(sql, cn)
      For i As Integer = 0 To values.Length - 1
        ' Values are bound in order as @p0, @p1 and so on.
        cmd.Parameters.AddWithValue("p" & i, values(i))
      Next
      ' ExecuteScalar gives the first column of the first row. Convert.ToString gives "" for no
      ' row or a NULL, and a count comes back as text such as "1".
      Return Convert.ToString(cmd.ExecuteScalar())
    End Using
  End Function
End Class
