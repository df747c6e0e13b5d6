Imports System.Threading

Public Class HttpReadAsyncTests

    <Fact>
    Public Sub Read_CallsBackWithTheReply_AndNotWithoutServer()
        ' Listening on port 0 lets the system pick a free port. Stopping the probe at once frees
        ' that port, so the HttpListener below can claim the same URL.
        Dim probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        probe.Start()
        Dim url As String = "http://127.0.0.1:" & CType(probe.LocalEndpoint, Net.IPEndPoint).Port & "/"
        probe.Stop()

        Dim reply As String = Nothing
        Dim replied As New ManualResetEvent(False)
        Using listener As New Net.HttpListener
            listener.Prefixes.Add(url)
            listener.Start()
            ' Read must return before the reply exists, since this same thread then blocks in
            ' GetContext. The callback therefore runs later on another thread, and the event hands
            ' its text back to the test.
            HttpReadAsync.Read(url & "com/?a=vercheck", Sub(text)
                                                            reply = text
                                                            replied.Set()
                                                        End Sub, Nothing, 5)
            Dim context As Net.HttpListenerContext = listener.GetContext()
            Assert.Equal("vercheck", context.Request.QueryString("a"))
            Dim bytes As Byte() = Text.Encoding.UTF8.GetBytes("15.0.2")
            context.Response.OutputStream.Write(bytes, 0, bytes.Length)
            context.Response.Close()
            Assert.True(replied.WaitOne(5000))
            Assert.Equal("15.0.2", reply)
        End Using

        ' The listener has been disposed, so nothing answers at this URL, and the callback must
        ' stay silent for the full three seconds.
        Dim called As New ManualResetEvent(False)
        HttpReadAsync.Read(url & "com/?a=vercheck", Sub(text) called.Set(), Nothing, 1)
        Assert.False(called.WaitOne(3000))
    End Sub

End Class
