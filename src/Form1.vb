' Reads the text file named by the first command-line argument and shows it in the `brw` browser
' control as generated HTML. The second argument picks horizontal rows with line numbers ("0") or
' vertical columns; the third picks the encoding. After the text is HTML-encoded, ｜…《…》 markers
' become ruby annotations.
Imports System.Text

Public Class Form1

    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim encodingArg As String
        Dim mode As String
        Dim code As System.Text.Encoding
        Dim strcode As String
        Dim sb As StringBuilder = New StringBuilder
        ' Index 0 holds the program path, so the file name is at index 1.
        Dim args As String() = System.Environment.GetCommandLineArgs
        Dim s As String
        If args.Length < 2 Then
            'ファイルを指定
            MsgBox("ファイルを指定してください", MsgBoxStyle.Exclamation, "エラー")
            End
        End If
        '第一引数 ファイル名
        '第二引数 0:横書き表示 それ以外:縦書き表示

        '第3引数 6:UTF-8 それ以外:SHIFT-JIS

        Me.Text = args(1)
        ' With no further arguments, the defaults are horizontal mode and shift-jis.
        mode = "0"

        encodingArg = "1"
        If args.Length > 2 Then
            mode = args(2)
        End If
        If args.Length > 3 Then
            encodingArg = args(3)
        End If
        code = System.Text.Encoding.UTF8
        strcode = "utf-8"
        ' Only "6" picks UTF-8. Encoding.Default is the system ANSI code page, while the meta tag
        ' always claims shift-jis.
        If encodingArg <> "6" Then
            code = System.Text.Encoding.Default
            strcode = "shift-jis"
        End If
        ' Any mode value other than "0", for example "1", selects vertical layout.
        If mode <> "0" Then
            Dim lines As String() = System.IO.File.ReadAllLines(args(1), code)
            sb.Append("<html><head>" _
                & "<meta http-equiv=""Content-Type"" content=""text/html; charset=" & strcode & """>" _
                & "<style type=""text/css""><!-- td {vertical-align:top;line-height:30px;writing-mode: tb-rl;  direction: ltr; } .cno {height:3em;vertical-align:bottom;direction: rtl;background-color:#ccccff;border-bottom:1px dotted green } .cdt {height:20em;}--></style></head>" _
                & "<body onload=""window.scroll(9999999,0);"" style=""margin-top:0px;""><div style=""height:25em;""><table border=""0"" cellspacing=""0"" style=""height:25em;"">")
            sb.Append("<tr>")
            For j As Integer = lines.Length - 1 To 0 Step -1
                sb.Append("<td class=""cno"">" & (j + 1) & "</td>")
            Next
            sb.Append("</tr><tr>")
            For j As Integer = lines.Length To 1 Step -1
                ' j runs from Length down to 1, so `lines(j - 1)` matches the number cells.
                ' ChrW(12288) is the ideographic space indenting each line.
                sb.Append("<td class=""cdt"">" & ChrW(12288) & System.Net.WebUtility.HtmlEncode(lines(j - 1)) & "</td>")
            Next
            Me.Width = 800
            Me.Height = 473
            sb.Append("</tr></table></div></body></html>")
            s = sb.ToString
            ' These replacements run after HTML encoding, and that encoding does not alter ｜ or
            ' 《》.
            s = s.Replace("｜", "<ruby><rb>")
            s = s.Replace("《", "</rb><rp>《</rp><rt>")
            s = s.Replace("》", "</rt><rp>》</rp></ruby>")
            brw.DocumentText = s
        Else
            Dim linecount As Integer = 1
            Dim objReader As New System.IO.StreamReader(args(1), code)
            sb.Append("<html><meta http-equiv=""Content-Type"" content=""text/html; charset=" & strcode & """>" _
                      & "<style type=""text/css"">" _
                      & "<!-- td {vertical-align:top;line-height:30px; }" _
                      & ".tdx {width:40; border-right:1px dotted green;text-align:right;background-color:#e0e0ff}" _
                      & "--></style></head><body style=""margin-left:0px;"">" _
                      & "<table border=""0"" cellspacing=""0"">")
            ' Peek returns -1 at end of file, which ends the loop.
            Do While objReader.Peek() >= 0
                sb.Append("<tr><td class=""tdx"">" & linecount & "</td><td>" & ChrW(12288) & System.Net.WebUtility.HtmlEncode(objReader.ReadLine()) & "</td></tr>" & Environment.NewLine)
                linecount = linecount + 1
            Loop
            sb.Append("</table></body></html>")
            s = sb.ToString
            s = s.Replace("｜", "<ruby><rb>")
            ' This must run before the general 《 replacement, or 《、》 would be consumed by it.
            s = s.Replace("《、》", "<rt>、</ruby>")
            s = s.Replace("《", "</rb><rp>《</rp><rt>")
            s = s.Replace("》", "</rt><rp>》</rp></ruby>")
            brw.DocumentText = s

            objReader.Close()
        End If
    End Sub

End Class
