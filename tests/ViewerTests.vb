Imports System.IO
Imports System.Net
Imports System.Text
Imports Xunit

' Each test starts the built blueskyview.exe under Mono as a user does and reads the page
' that Form1 hands to the WebBrowser from Mono's trace of set_DocumentText (shared/HOST.md).
Public Class ViewerTests

    ''' <summary>
    ''' Serves both as the method filter passed to mono's --trace and, after "LEAVE: ", as the
    ''' marker that tells Page the traced call has returned.
    ''' </summary>
    Private Const Traced As String = "System.Windows.Forms.WebBrowser:set_DocumentText"

    Private Shared Function Start(lang As String, ParamArray args As String()) As Process
        Dim exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "blueskyview.exe")
        ' Only the exe path is quoted; the viewer arguments are joined with single spaces, so the
        ' first one is the data file path.
        Dim info As New ProcessStartInfo("mono", "--trace=M:" & Traced & " """ & exe & """ " & String.Join(" ", args))
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        info.StandardOutputEncoding = Encoding.UTF8
        ' LANG is set only when a locale is given; otherwise the child inherits the test runner's
        ' environment.
        If lang IsNot Nothing Then info.EnvironmentVariables("LANG") = lang
        Return Process.Start(info)
    End Function

    ' Writes the file, runs the viewer on it and returns the page it set; the viewer is then killed.
    Private Shared Function Page(data As Byte(), lang As String, ParamArray rest As String()) As String
        Dim file As String = Path.GetTempFileName()
        IO.File.WriteAllBytes(file, data)
        Dim text As String
        Using p As Process = Start(lang, {file}.Concat(rest).ToArray())
            ' The output is read on a separate task so that the 60-second wait below bounds a
            ' viewer that never sets a page.
            Dim reading As Task(Of String) = Task.Run(
                Function()
                    Dim sb As New StringBuilder
                    Dim line As String = p.StandardOutput.ReadLine()
                    ' Reading stops at the LEAVE line, so the buffer holds the ENTER trace line
                    ' with the page argument, or everything printed if the stream ends first.
                    Do Until line Is Nothing OrElse line.Contains("LEAVE: " & Traced)
                        sb.AppendLine(line)
                        line = p.StandardOutput.ReadLine()
                    Loop
                    Return sb.ToString()
                End Function)
            reading.Wait(TimeSpan.FromSeconds(60))
            ' The viewer is killed because it keeps its window open. Result then waits for the
            ' reader task to finish.
            If Not p.HasExited Then p.Kill()
            text = reading.Result
        End Using
        IO.File.Delete(file)
        ' The traced argument looks like "[STRING:0x…:page])". Skipping past the colon after
        ' STRING and then the next colon lands on the page's first character, which runs up to
        ' "])".
        Dim first As Integer = text.IndexOf(":", text.IndexOf("[STRING:0x")) + 1
        first = text.IndexOf(":", first) + 1
        Return text.Substring(first, text.IndexOf("])", first) - first)
    End Function

    Private Shared Function Rows(page As String) As String
        ' Cuts off everything before the first table, so pages that differ only in their head
        ' (such as charset) can still be compared.
        Return page.Substring(page.IndexOf("<table"))
    End Function

    Private Shared Function Xdotool(args As String) As String
        Dim info As New ProcessStartInfo("xdotool", args)
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        info.StandardOutputEncoding = Encoding.UTF8
        Using p As Process = Process.Start(info)
            ' The output is read to the end before WaitForExit, so a full pipe cannot block the
            ' child.
            Dim output As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return output.Trim()
        End Using
    End Function

    <Fact>
    Public Sub NoFileShowsErrorBoxAndEnds()
        Using p As Process = Start(Nothing)
            Dim box As String = Nothing
            Dim deadline As Date = Date.Now.AddSeconds(60)
            Do While box Is Nothing AndAlso Date.Now < deadline
                Threading.Thread.Sleep(500)
                ' Polls every 500 ms, for up to 60 seconds, over every named window for one titled
                ' "エラー".
                box = Xdotool("search --name .").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).
                    FirstOrDefault(Function(id) Xdotool("getwindowname " & id) = "エラー")
            Loop
            Assert.NotNull(box)
            ' Pressing Return in the box should end the viewer with code 0, without it ever having
            ' set a page.
            Xdotool("windowfocus --sync " & box & " key Return")
            Assert.True(p.WaitForExit(30000))
            Assert.Equal(0, p.ExitCode)
            Assert.DoesNotContain(Traced, p.StandardOutput.ReadToEnd())
        End Using
    End Sub

    <Fact>
    Public Sub HorizontalNumbersEscapedLinesInOrder()
        ' Each line gets a 1-based number cell and a text cell that starts with U+3000 and is
        ' HTML-escaped. Empty input yields an empty table.
        Dim html As String = Page(Encoding.ASCII.GetBytes("<b>" & vbLf & "a&b" & vbLf), Nothing)
        Assert.Contains("<tr><td class=""tdx"">1</td><td>" & ChrW(12288) & "&lt;b&gt;</td></tr>" & vbLf &
                        "<tr><td class=""tdx"">2</td><td>" & ChrW(12288) & "a&amp;b</td></tr>" & vbLf & "</table>", html)

        Assert.EndsWith("<table border=""0"" cellspacing=""0""></table></body></html>", Page({}, Nothing))
    End Sub

    <Fact>
    Public Sub VerticalNumbersAndLinesLastFirst()
        ' With "1", three lines give a number row of 3, 2, 1 and a text row in the same reversed
        ' order.
        Dim html As String = Page(Encoding.ASCII.GetBytes("one" & vbLf & "two" & vbLf & "three" & vbLf), Nothing, "1")
        Assert.Contains("<tr><td class=""cno"">3</td><td class=""cno"">2</td><td class=""cno"">1</td></tr>" &
                        "<tr><td class=""cdt"">" & ChrW(12288) & "three</td><td class=""cdt"">" & ChrW(12288) & "two</td>" &
                        "<td class=""cdt"">" & ChrW(12288) & "one</td></tr>", html)
    End Sub

    <Fact>
    Public Sub EncodingSixReadsUtf8AndDefaultReadsShiftJis()
        Const text As String = "吾輩は猫である" & vbLf
        Dim utf8 As String = Page(Encoding.UTF8.GetBytes(text), Nothing, "0", "6")
        ' Code page 932 is Shift-JIS. No encoding argument is given here, so the viewer has to
        ' pick Shift-JIS itself.
        Dim sjis As String = Page(Encoding.GetEncoding(932).GetBytes(text), "ja_JP.SJIS")
        Assert.Contains("charset=utf-8", utf8)
        Assert.Contains("charset=shift-jis", sjis)
        ' The page is decoded first so that the match holds even if the characters were written as
        ' entities.
        Assert.Contains(ChrW(12288) & "吾輩は猫である</td>", WebUtility.HtmlDecode(utf8))
        Assert.Equal(Rows(utf8), Rows(sjis))
    End Sub

End Class
