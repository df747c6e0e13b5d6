' STAND-IN for the vendor's server (http://vendor.example/com/), which can't be had here. It does
' the server's part of SW_Init's three requests on port 80, and prints each request it records:
'   a=vercheck1  a new install: records r, answers OK
'   a=vercheck   the update check: answers the newest version, given as the first argument
'   a=usage      the usage report: records b (the counters) and r, answers OK
Imports System.Net

Module Program

    Sub Main(args As String())
        Dim newest As String = If(args.Length > 0, args(0), "15.0.1")
        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://+:80/com/")
        listener.Start()
        Console.WriteLine("Vendor server stand-in on port 80; newest version " & newest)
        Do
            Dim context As HttpListenerContext = listener.GetContext()
            Dim query As Specialized.NameValueCollection = context.Request.QueryString
            Dim reply As String = "OK"
            Select Case query("a")
                Case "vercheck1"
                    Console.WriteLine("new install: r=" & query("r"))
                Case "vercheck"
                    reply = newest
                    Console.WriteLine("update check: r=" & query("r") & ", answered " & newest)
                Case "usage"
                    Console.WriteLine("usage: b=" & query("b") & " r=" & query("r"))
                Case Else
                    context.Response.StatusCode = 404
                    reply = ""
            End Select
            Dim bytes As Byte() = Text.Encoding.UTF8.GetBytes(reply)
            context.Response.OutputStream.Write(bytes, 0, bytes.Length)
            context.Response.Close()
        Loop
    End Sub

End Module
