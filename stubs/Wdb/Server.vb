' Stand-in for the service-data web API that wdbData calls (see README): an HttpListener that
' speaks the server side of the token exchange and answers each resource from an XML file of its
' data folder. Run Wdb.exe [prefix] (default http://127.0.0.1:8091/), or Start/Stop in-process.
Imports System.IO
Imports System.Net
Imports System.Security.Cryptography
Imports System.Text
Imports System.Threading

Public Module WdbServer
    Const BASEPATH As String = "/v1/ralvaria/"
    Const APPKEY As String = "00000000-0000-0000-0000-000000000000"

    Private _listener As HttpListener
    Private _dataDir As String
    Private ReadOnly _tokens As New HashSet(Of String)

    Sub Main(args As String())
        Dim prefix As String = If(args.Length > 0, args(0), "http://127.0.0.1:8091/")
        Start(prefix)
        Console.WriteLine("Wdb stand-in listening on " & prefix)
        Thread.Sleep(Timeout.Infinite)
    End Sub

    ''' <summary>Listens on prefix, answering from dataDir (by default the data folder beside this assembly). Tokens issued before are forgotten.</summary>
    Public Sub Start(prefix As String, Optional dataDir As String = Nothing)
        _dataDir = If(dataDir, Path.Combine(Path.GetDirectoryName(New Uri(GetType(WdbServer).Assembly.CodeBase).LocalPath), "data"))
        _tokens.Clear()
        _listener = New HttpListener()
        _listener.Prefixes.Add(prefix)
        _listener.Start()
        Dim t As New Thread(AddressOf Listen) With {.IsBackground = True}
        t.Start(_listener)
    End Sub

    Public Sub [Stop]()
        _listener.Close()
    End Sub

    Private Sub Listen(listener As Object)
        Dim l = DirectCast(listener, HttpListener)
        While l.IsListening
            Dim ctx As HttpListenerContext
            Try
                ctx = l.GetContext()
            Catch ex As Exception
                Return
            End Try
            Try
                Answer(ctx)
            Catch ex As Exception
                ctx.Response.StatusCode = 500
            End Try
            ctx.Response.Close()
        End While
    End Sub

    Private Sub Answer(ctx As HttpListenerContext)
        Dim p As String = ctx.Request.Url.AbsolutePath
        If Not p.StartsWith(BASEPATH) Then
            ctx.Response.StatusCode = 404
            Return
        End If
        p = p.Substring(BASEPATH.Length)
        Dim body As String
        If p = "auth/gettoken" Then
            body = GetToken(ctx.Request.QueryString("keyid"), ctx.Request.QueryString("userinfo"))
            If body Is Nothing Then
                ctx.Response.StatusCode = 403
                Return
            End If
        Else
            Dim slash As Integer = p.IndexOf("/"c)
            If slash < 0 OrElse Not _tokens.Contains(p.Substring(0, slash)) Then
                ctx.Response.StatusCode = 504
                Return
            End If
            Dim file As String = Path.Combine(_dataDir, p.Substring(slash + 1))
            If Not IO.File.Exists(file) Then
                ctx.Response.StatusCode = 404
                Return
            End If
            body = IO.File.ReadAllText(file)
            ctx.Response.ContentType = "application/xml"
        End If
        Dim bytes As Byte() = Encoding.UTF8.GetBytes(body)
        ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
    End Sub

    ''' <summary>A new token, encrypted as a quoted HEX string, for a known key id and a userinfo that decrypts to a user; Nothing otherwise.</summary>
    Private Function GetToken(keyId As String, userInfo As String) As String
        If keyId <> New Guid(APPKEY).GetHashCode().ToString() OrElse userInfo Is Nothing Then Return Nothing
        Try
            Dim user As XElement = XElement.Parse(Encoding.Default.GetString(Aes(0, Bin(userInfo), False)))
            If user.Name <> "user" Then Return Nothing
        Catch ex As Exception
            Return Nothing
        End Try
        Dim token As String = Guid.NewGuid().ToString("N")
        _tokens.Add(token)
        Dim enc As Byte() = Aes(16, Encoding.Default.GetBytes(token), True)
        Return """" & String.Concat(enc.Select(Function(b) b.ToString("X2"))) & """"
    End Function

    ''' <summary>AES-256/CBC/PKCS7 with key and IV from PBKDF2 over one half (at half) of the app key's HEX, salted by the UTC day.</summary>
    Private Function Aes(half As Integer, data As Byte(), encrypt As Boolean) As Byte()
        Dim utc As DateTime = DateTime.UtcNow
        Dim password As String = String.Concat(New Guid(APPKEY).ToByteArray().Select(Function(b) b.ToString("X2"))).Substring(half, 16)
        Dim derivation As New Rfc2898DeriveBytes(password, Encoding.ASCII.GetBytes("RALVARIA-WDB-" & utc.ToString("ddMMyyyy")), 1000 + utc.DayOfYear)
        Using r As New RijndaelManaged() With {.BlockSize = 128, .KeySize = 256, .Padding = PaddingMode.PKCS7, .Mode = CipherMode.CBC}
            r.Key = derivation.GetBytes(32)
            r.IV = derivation.GetBytes(16)
            Dim t As ICryptoTransform = If(encrypt, r.CreateEncryptor(), r.CreateDecryptor())
            Return t.TransformFinalBlock(data, 0, data.Length)
        End Using
    End Function

    Private Function Bin(h As String) As Byte()
        Return Enumerable.Range(0, h.Length \ 2).Select(Function(i) Convert.ToByte(h.Substring(i * 2, 2), 16)).ToArray()
    End Function
End Module
