Imports System.Diagnostics
Imports System.Net.WebSockets
Imports System.Text.Json
Imports System.Threading

''' <summary>Headless Chromium (Debian's) driven over its DevTools protocol: one tab, scripts run in its page.</summary>
Public Class Browser
  Implements IDisposable
  ''' <summary>
  ''' The Chromium process started by the constructor; Dispose ends it.
  ''' </summary>
  Private ReadOnly _chromium As Process
  ''' <summary>
  ''' The one socket to the tab's debugger; every command and its reply go over it, so Send calls
  ''' must not overlap.
  ''' </summary>
  Private ReadOnly _socket As New ClientWebSocket()
  ''' <summary>
  ''' Id of the last command sent; Send raises it before each request and matches the reply by it.
  ''' </summary>
  Private _id As Integer

  Public Sub New()
    ' Each instance gets a new profile folder under the temp path, named by a fresh GUID, so
    ' browsers do not share state.
    Dim profile As String = IO.Path.Combine(IO.Path.GetTempPath(), "chromium-" & Guid.NewGuid.ToString("N"))
    ' With port 0 Chromium chooses a free debugging port and announces it on stderr, which is why
    ' stderr is redirected.
    _chromium = Process.Start(New ProcessStartInfo("chromium", "--headless --no-sandbox --disable-gpu --no-first-run --disable-background-networking " &
      $"--disable-component-update --disable-sync --disable-popup-blocking --remote-debugging-port=0 --user-data-dir={profile} about:blank") With {.RedirectStandardError = True})
    Dim line As String
    ' Stderr lines before the announcement are read and skipped.
    Do
      line = _chromium.StandardError.ReadLine()
    Loop Until line.StartsWith("DevTools listening on ")
    Dim port As Integer = New Uri(line.Substring(22)).Port
    ' /json/list returns the debugging targets as a JSON array, including the tab opened at
    ' about:blank.
    Dim targets As JsonElement = JsonDocument.Parse(New HttpClient().GetStringAsync($"http://127.0.0.1:{port}/json/list").Result).RootElement
    ' The first target of type "page" is the tab, and other kinds of target are passed over.
    Dim tab As JsonElement = targets.EnumerateArray().First(Function(t) t.GetProperty("type").GetString() = "page")
    _socket.ConnectAsync(New Uri(tab.GetProperty("webSocketDebuggerUrl").GetString()), CancellationToken.None).Wait()
  End Sub

  Private Function Send(ByVal method As String, ByVal params As Object) As JsonElement
    _id += 1
    ' This serializes to {"id":n,"method":…,"params":…}, with the names taken from the anonymous
    ' members.
    Dim request As Byte() = JsonSerializer.SerializeToUtf8Bytes(New With {.id = _id, method, params})
    _socket.SendAsync(New ArraySegment(Of Byte)(request), WebSocketMessageType.Text, True, CancellationToken.None).Wait()
    ' The VB bound 65535 gives 65536 bytes; longer replies arrive as several frames that the inner
    ' loop joins into one message.
    Dim buffer(65535) As Byte
    ' Whole messages are read until one carries this command's id.
    Do
      Dim message As New IO.MemoryStream()
      Dim received As WebSocketReceiveResult
      Do
        received = _socket.ReceiveAsync(New ArraySegment(Of Byte)(buffer), CancellationToken.None).Result
        message.Write(buffer, 0, received.Count)
      Loop Until received.EndOfMessage
      Dim answer As JsonElement = JsonDocument.Parse(message.ToArray()).RootElement
      Dim id As JsonElement
      ' Events have no "id", and replies to other ids are stale, so both are dropped.
      If Not answer.TryGetProperty("id", id) OrElse id.GetInt32() <> _id Then Continue Do
      Dim failure As JsonElement
      ' A protocol error fails the test and names the method.
      If answer.TryGetProperty("error", failure) Then Assert.Fail(method & ": " & failure.ToString())
      Return answer.GetProperty("result")
    Loop
  End Function

  Public Sub Open(ByVal path As String)
    ' Callers follow with WaitFor before using the page.
    Send("Page.navigate", New With {.url = Site.Root & path})
  End Sub

  ''' <summary>Runs the script in the page (a promise is awaited) and returns its value as text.</summary>
  Public Function Run(ByVal script As String) As String
    ' returnByValue returns the value itself as JSON; the first "result" is the command's reply,
    ' and the inner one is the evaluated object.
    Dim result As JsonElement = Send("Runtime.evaluate", New With {.expression = script, .awaitPromise = True, .returnByValue = True}).GetProperty("result")
    Dim value As JsonElement
    ' A result of undefined has no "value", so this returns "". A JSON true comes back as "True".
    Return If(result.TryGetProperty("value", value), value.ToString(), "")
  End Function

  ''' <summary>Waits, 20 seconds at most, until the script's condition holds in the page.</summary>
  Public Sub WaitFor(ByVal condition As String)
    ' 100 tries with 200 ms between them make about 20 seconds.
    For i As Integer = 1 To 100
      ' The try/catch turns a condition on objects that are not yet defined into false, and !!
      ' makes the value a boolean.
      If Run("(function () { try { return !!(" & condition & "); } catch (e) { return false; } })()") = "True" Then Return
      Thread.Sleep(200)
    Next
    Assert.Fail("Timed out waiting for " & condition)
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    ' Kill(True) ends Chromium's child processes along with it.
    _chromium.Kill(True)
  End Sub
End Class
