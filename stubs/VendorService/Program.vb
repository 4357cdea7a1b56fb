' Stand-in for the vendor's web service that gives the first-run setup a site's database details:
' over HTTPS, GET /getDBDetails.aspx?i=<ip> answers "dbName^dbPass^port" for an IP listed in
' dbdetails.txt ("<ip> <answer>" a line), and "NOT FOUND" for any other.
' Usage: VendorServiceStandIn.exe <certificate .pfx> [port, default 443]; trust.sh makes the
' certificate, has Mono trust it and points the vendor's host name at 127.0.0.1.
Imports System.IO
Imports System.Net
Imports System.Net.Security
Imports System.Net.Sockets
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports System.Threading

Module Program
    Sub Main(args As String())
        Dim certificate As New X509Certificate2(args(0), "")
        Dim port As Integer = If(args.Length > 1, CInt(args(1)), 443)
        Dim details As New Dictionary(Of String, String)
        For Each line In File.ReadAllLines(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "dbdetails.txt"))
            Dim parts = line.Trim().Split({" "c}, 2)
            If parts.Length = 2 Then details(parts(0)) = parts(1)
        Next
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("Vendor service stand-in on https://127.0.0.1:" & port)
        Do
            Dim client = listener.AcceptTcpClient()
            Dim t As New Thread(Sub() Serve(client, certificate, details))
            t.IsBackground = True
            t.Start()
        Loop
    End Sub

    Private Sub Serve(client As TcpClient, certificate As X509Certificate2, details As Dictionary(Of String, String))
        Try
            Using ssl As New SslStream(client.GetStream())
                ssl.AuthenticateAsServer(certificate)
                Dim reader As New StreamReader(ssl, Encoding.ASCII)
                Dim request = reader.ReadLine()
                Dim header = reader.ReadLine()
                While Not String.IsNullOrEmpty(header)
                    header = reader.ReadLine()
                End While
                Dim target = request.Split(" "c)(1)
                Dim answer = "NOT FOUND"
                Dim query = target.IndexOf("?"c)
                If query > 0 AndAlso target.Substring(0, query).Equals("/getDBDetails.aspx", StringComparison.OrdinalIgnoreCase) Then
                    For Each pair In target.Substring(query + 1).Split("&"c)
                        Dim value As String = Nothing
                        If pair.StartsWith("i=") AndAlso details.TryGetValue(Uri.UnescapeDataString(pair.Substring(2)), value) Then answer = value
                    Next
                End If
                Dim body = Encoding.UTF8.GetBytes(answer)
                Dim head = Encoding.ASCII.GetBytes("HTTP/1.1 200 OK" & vbCrLf & "Content-Type: text/plain; charset=utf-8" & vbCrLf &
                                                  "Content-Length: " & body.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
                ssl.Write(head, 0, head.Length)
                ssl.Write(body, 0, body.Length)
            End Using
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        Finally
            client.Close()
        End Try
    End Sub
End Module
