''' <summary>The page's RTF to HTML call on a RichTextBox, which loads only under Mono: a short program is compiled
''' with stubs/vbnc (Roslyn's vbc.exe) against src/bin/App.dll and run with xvfb-run, its X server with -noreset:
''' by default the server resets when Mono closes its first connection and may drop the next.</summary>
Public Class FromRtfTests
  <Fact>
  Public Sub TurnsBoldItalicSpecialCharactersAndLinesIntoHtml()
    Dim repo As String = AppContext.BaseDirectory
    While Not IO.File.Exists(IO.Path.Combine(repo, "src", "App.vbproj"))
      repo = IO.Path.GetDirectoryName(repo.TrimEnd("/"c))
    End While
    Dim work As String = IO.Directory.CreateTempSubdirectory("fromrtf").FullName
    IO.File.WriteAllText(IO.Path.Combine(work, "P.vb"),
      "Module P" & vbLf & "  Sub Main()" & vbLf & "    Dim box As New System.Windows.Forms.RichTextBox()" & vbLf &
      "    box.Rtf = ""{\rtf1\ansi\deff0{\fonttbl{\f0 Arial;}}\f0\fs24 One {\b strong} & {\i slanted}\par next row\par}""" & vbLf &
      "    Console.Write(LR_ResultEntryFormatedForm.FromRtf(box))" & vbLf & "  End Sub" & vbLf & "End Module" & vbLf)
    Dim bin As String = IO.Path.Combine(repo, "src", "bin"), mono As String = "/usr/lib/mono/4.5/"
    Run(work, IO.Path.Combine(repo, "stubs", "vbnc"), $"-nologo -sdkpath:{mono} -r:{bin}/App.dll -r:{mono}System.Windows.Forms.dll -r:{mono}System.Web.dll -r:{mono}System.Drawing.dll -out:P.exe P.vb", bin)
    Dim html As String = Run(work, "xvfb-run", "-a -s -noreset mono P.exe", bin)
    Assert.Contains("One&nbsp;<b>strong</b>&nbsp;&amp;&nbsp;<i>slanted</i><br />next&nbsp;row<br />", html)
  End Sub

  Private Shared Function Run(ByVal folder As String, ByVal program As String, ByVal arguments As String, ByVal monoPath As String) As String
    Dim start As New ProcessStartInfo(program, arguments) With {.WorkingDirectory = folder, .RedirectStandardOutput = True}
    start.Environment("MONO_PATH") = monoPath
    Using child As Process = Process.Start(start)
      Dim output As String = child.StandardOutput.ReadToEnd()
      child.WaitForExit()
      Assert.True(child.ExitCode = 0, output)
      Return output
    End Using
  End Function
End Class
