Imports System.Collections.Concurrent
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Text
Imports System.Threading
Imports Newtonsoft.Json

' Shared helpers: the analyzer's side of the ASTM link, and the LIS as an HttpListener of the test
Module Helpers

    Public ReadOnly Latin1 As Encoding = Encoding.GetEncoding(28591)

    Public Function FreePort() As Integer
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim port As Integer = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Return port
    End Function

    ' Creates FrmMain without showing it (so its Load, and the licence check, never run), starts
    ' its listener as FrmMain_Load does and connects to it as the analyzer
    Public Function ConnectAnalyzer(apiEndPoint As String) As NetworkStream
        Global.Lab_Link_ABL9.My.MySettings.Default.ApiEndPoint = apiEndPoint
        Global.Lab_Link_ABL9.My.MySettings.Default.DeviceID = "ABL9-TEST"
        Dim form As New Global.Lab_Link_ABL9.FrmMain()
        Dim port As Integer = FreePort()
        Dim flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
        GetType(Global.Lab_Link_ABL9.FrmMain).GetField("listenEndPoint", flags).SetValue(form, New IPEndPoint(IPAddress.Loopback, port))
        Dim listen As MethodInfo = GetType(Global.Lab_Link_ABL9.FrmMain).GetMethod("ListenForAnalyzer", flags)
        Dim t As New Thread(Sub() listen.Invoke(form, Nothing))
        t.IsBackground = True
        t.Start()
        For i As Integer = 1 To 50
            Try
                Dim client As New TcpClient()
                client.Connect(IPAddress.Loopback, port)
                client.GetStream().ReadTimeout = 15000
                Return client.GetStream()
            Catch ex As SocketException
                Thread.Sleep(100)
            End Try
        Next
        Throw New TimeoutException("FrmMain is not listening")
    End Function

    ' STX FN text CR ETX C1 C2 CR LF, the checksum taken over FN to ETX
    Public Function Frame(fn As Integer, record As String) As Byte()
        Dim body As String = (fn Mod 8).ToString() & record & vbCr & ChrW(3)
        Dim sum As Integer = Latin1.GetBytes(body).Sum(Function(b) CInt(b)) Mod 256
        Return Latin1.GetBytes(ChrW(2) & body & sum.ToString("X2") & vbCrLf)
    End Function

    Public Sub Send(s As NetworkStream, ParamArray data As Byte())
        s.Write(data, 0, data.Length)
    End Sub

    ' Sends the records as one message, a frame each, and returns the answers to ENQ and each frame
    Public Function SendMessage(s As NetworkStream, ParamArray records As String()) As String
        Send(s, 5)
        Dim answers As String = ChrW(s.ReadByte())
        For i As Integer = 0 To records.Length - 1
            Send(s, Frame(i + 1, records(i)))
            answers &= ChrW(s.ReadByte())
        Next
        Send(s, 4)
        Return answers
    End Function

    Public Function Acks(count As Integer) As String
        Return New String(ChrW(6), count)
    End Function

End Module

' The LIS REST API: keeps each request as {method, path and query, body}
Public Class Lis
    Implements IDisposable

    Public ReadOnly Url As String = "http://127.0.0.1:" & FreePort()
    Public ReadOnly Requests As New BlockingCollection(Of String())()
    Public Answer As String = "{""status"":""success""}"
    Private ReadOnly listener As New HttpListener()

    Public Sub New()
        listener.Prefixes.Add(Url & "/")
        listener.Start()
        Dim t As New Thread(AddressOf Serve)
        t.IsBackground = True
        t.Start()
    End Sub

    Private Sub Serve()
        Try
            While True
                Dim ctx As HttpListenerContext = listener.GetContext()
                Using r As New StreamReader(ctx.Request.InputStream)
                    Requests.Add({ctx.Request.HttpMethod, ctx.Request.Url.PathAndQuery, r.ReadToEnd()})
                End Using
                Dim b As Byte() = Encoding.UTF8.GetBytes(Answer)
                ctx.Response.ContentType = "application/json"
                ctx.Response.OutputStream.Write(b, 0, b.Length)
                ctx.Response.Close()
            End While
        Catch ex As Exception
            ' listener stopped
        End Try
    End Sub

    Public Function NextRequest() As String()
        Dim r As String() = Nothing
        Assert.True(Requests.TryTake(r, 15000), "no request reached the LIS")
        Return r
    End Function

    ' The JSON body of the next request, which must be a POST to saveLabResults
    Public Function NextPost() As Dictionary(Of String, String)
        Dim r As String() = NextRequest()
        Assert.Equal("POST", r(0))
        Assert.EndsWith("/saveLabResults", r(1))
        Return JsonConvert.DeserializeObject(Of Dictionary(Of String, String))(r(2))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        listener.Close()
    End Sub

End Class
