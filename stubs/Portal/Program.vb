' Console start of the portal stand-in (see PortalServer.vb): Portal.exe [port] [data file] [update host port].
Module Program
    Sub Main(ByVal args As String())
        Dim port = If(args.Length > 0, CInt(args(0)), 8443)
        Dim data = If(args.Length > 1, args(1), IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "portal.xml"))
        Dim updatePort = If(args.Length > 2, CInt(args(2)), 0)
        Dim server As New PortalServer
        server.Start(port, data, updatePort)
        Console.WriteLine("Portal stand-in listening on https://localhost:" & port & "/ (data: " & data & ")" &
            If(updatePort > 0, ", update host through the proxy http://localhost:" & updatePort & "/ (HTTPS on port " & (updatePort + 1) & ")", ""))
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub
End Module
