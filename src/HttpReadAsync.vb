' Fetches an address on a background thread and calls back with the reply text. A failed
' request does not call back.
Friend Class HttpReadAsync

    Delegate Sub CallBackDelegate(ByVal text As String)

    ' The third argument (Nothing at every call) is not used here.
    Friend Shared Sub Read(ByVal url As String, ByVal callback As CallBackDelegate, ByVal state As Object, ByVal timeoutSeconds As Integer)
        Dim thread As New Threading.Thread(
            Sub()
                Dim text As String
                Try
                    Dim request As Net.WebRequest = Net.WebRequest.Create(url)
                    request.Timeout = timeoutSeconds * 1000
                    Using response As Net.WebResponse = request.GetResponse(), reader As New IO.StreamReader(response.GetResponseStream())
                        text = reader.ReadToEnd()
                    End Using
                Catch ex As Exception
                    Return
                End Try
                callback(text)
            End Sub)
        thread.IsBackground = True
        thread.Start()
    End Sub

End Class
