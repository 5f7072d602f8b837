' The example host's part: the site's login (POST /Login) and the endpoint of the domain
' service's operations (POST /Services/dllDomainService.svc/<Operation>), JSON in and out.
Imports System.Reflection
Imports System.Runtime.Serialization.Json
Imports System.ServiceModel.DomainServices.Server
Imports System.Web
Imports System.Web.Security
Imports System.Xml
Imports Absolute_RIA.Service

Public Class Handler
    Implements IHttpHandler

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim args As XElement = XElement.Load(JsonReaderWriterFactory.CreateJsonReader(context.Request.InputStream, XmlDictionaryReaderQuotas.Max))
        Dim path As String = context.Request.Path
        Dim op As String = path.Substring(path.LastIndexOf("/") + 1)
        If path = "/Login" Then
            Dim user As String = CStr(args.Element("user"))
            If Not dllDomainService.AddAbsoluteUser(user, CStr(args.Element("password")), True) Then
                context.Response.StatusCode = 401
                Return
            End If
            Dim ul As New utente_loggato With {.userinfo = user, .token = Guid.NewGuid().ToString(), .gruppo = CStr(args.Element("group"))}
            utenti_loggati.clearOlds(user, True, False, False)
            utenti_loggati.lista_utenti_loggati.Add(ul)
            FormsAuthentication.SetAuthCookie(user, False)
            Write(context, GetType(String), ul.token)
            Return
        End If
        Dim m As MethodInfo = GetType(dllDomainService).GetMethod(op)
        If Not path.StartsWith("/Services/dllDomainService.svc/") OrElse m Is Nothing OrElse m.GetCustomAttribute(Of InvokeAttribute)() Is Nothing Then
            context.Response.StatusCode = 404
            Return
        End If
        ' The user that the login's cookie names (GetUserInfos answers that user alone); a cookie that this
        ' site can't read, such as one from before its restart, names nobody.
        Dim auth As HttpCookie = context.Request.Cookies(FormsAuthentication.FormsCookieName), ticket As FormsAuthenticationTicket = Nothing
        Try
            If auth IsNot Nothing Then ticket = FormsAuthentication.Decrypt(auth.Value)
        Catch ex As Exception
        End Try
        If ticket IsNot Nothing AndAlso Not ticket.Expired Then context.User = New System.Security.Principal.GenericPrincipal(New FormsIdentity(ticket), Nothing)
        Dim values As New List(Of Object)
        For Each p As ParameterInfo In m.GetParameters()
            Dim x As XElement = args.Element(p.Name)
            If x Is Nothing OrElse CStr(x.Attribute("type")) = "null" Then values.Add(Nothing) : Continue For
            ' Written back to JSON and read from there: Mono reads arrays of numbers from a JSON stream only.
            x.Name = "root"
            Dim json As New IO.MemoryStream(), writer As XmlDictionaryWriter = JsonReaderWriterFactory.CreateJsonWriter(json)
            x.WriteTo(writer) : writer.Flush() : json.Position = 0
            values.Add(New DataContractJsonSerializer(p.ParameterType).ReadObject(json))
        Next
        Write(context, m.ReturnType, m.Invoke(New dllDomainService(), values.ToArray()))
    End Sub

    Private Sub Write(context As HttpContext, type As Type, value As Object)
        context.Response.ContentType = "application/json"
        Call New DataContractJsonSerializer(type).WriteObject(context.Response.OutputStream, value)
    End Sub
End Class
