Imports System.Text.RegularExpressions
Imports System.Web
Imports System.ServiceModel.DomainServices.Hosting
Imports System.ServiceModel.DomainServices.Server
Imports net.belrelix.functions

<EnableClientAccess()>
Partial Public Class dllDomainService
    Inherits DomainService

    Private Const _CountriesCarSelection As String = "IT"
    Private Const _CountryGroupFlag As Boolean = False
    Private Const _EvalFavor As Boolean = False
    Private Const _FavouredList As Integer = 0
    Private Const _Lang As String = "IT"
    Private Const _CountryUserSetting As String = "IT"

    Private _ourBrands As Dictionary(Of Long, String)

    Private Shared tds As A4Library.A4TecdocService2 = Nothing

    ''' <summary>
    ''' Builds the brand map lazily on the first call and returns the cached map after that,
    ''' whatever ul is passed later. Keys are each brand's Id, trimmed and converted to Long, and
    ''' values are its Partner text. Because _ourBrands is assigned before the loop, an exception
    ''' such as a duplicate Id leaves a partly filled map that is never rebuilt.
    ''' </summary>
    Private Function ourBrands(ByVal ul As utente_loggato) As Dictionary(Of Long, String)
        Try
            If _ourBrands Is Nothing Then
                _ourBrands = New Dictionary(Of Long, String)
                Dim AF As AbsoluteFunctions = New AbsoluteFunctions()
                Dim ui As String = ul.userinfo
                ' Only the part before the first "@" is sent: "mario@shop" becomes "mario", and a
                ' value without "@" is sent as it is.
                If ui.Contains("@") Then
                    ui = ui.Split("@"c)(0)
                End If
                Dim ABI() As AbsoluteBrandInfo
                ABI = AF.GetAbsoluteBrandsWithPartnerSetting(ui)
                For Each ab As AbsoluteBrandInfo In ABI
                    _ourBrands.Add(CLng(ab.Id.Trim()), ab.Partner)
                Next
                AF = Nothing
                ABI = Nothing
            End If
        Catch ex As Exception

        End Try
        Return _ourBrands
    End Function

    Public Shared Function AddAbsoluteUser(ByVal sUser As String, ByVal sPassword As String, ByVal bConServizio As Boolean) As Boolean
        Dim bRis As Boolean = False
        Try
            Dim ss As String = sUser
            If ss.Contains("@") Then
                ss = ss.Split("@"c)(0)
                Dim ver As String = "1.0.0.0"
                Dim aut As net.belrelix.AbsoluteSecurity.AbsoluteUserAuthenticated = Nothing
                bRis = A4Library.A4TecdocService2.AddAbsoluteUser(ss, sPassword, ver, aut)
                If bConServizio Then
                    tds = New A4Library.A4TecdocService2()
                End If
            End If
        Catch ex As Exception

        End Try
        Return bRis
    End Function

    ''' <summary>
    ''' Works like AddAbsoluteUser but also passes sUserAdditional. Whenever the "@" branch
    ''' completes, it always recreates the shared tds, whether or not registration returned True.
    ''' </summary>
    Private Function AddAbsoluteUserAdditional(ByVal sUser As String, ByVal sPassword As String, ByVal sUserAdditional As String) As Boolean
        Dim bRis As Boolean = False
        Try
            Dim ss As String = sUser
            If ss.Contains("@") Then
                ss = ss.Split("@"c)(0)
                Dim ver As String = "1.0.0.0"
                Dim aut As net.belrelix.AbsoluteSecurity.AbsoluteUserAuthenticated = Nothing
                bRis = A4Library.A4TecdocService2.AddAbsoluteUserAddictional(ss, sPassword, ver, aut, sUserAdditional)
                tds = New A4Library.A4TecdocService2()
            End If
        Catch ex As Exception

        End Try
        Return bRis
    End Function

    ''' <summary>
    ''' Every catalog method calls this guard before touching tds. It throws "Sessione scaduta!"
    ''' when ul is Nothing or its userinfo and token pair is not in the logged-in list. On first use
    ''' it registers the fixed account with ul.userinfo as the additional user. It then creates tds
    ''' again, so tds is non-null even if that registration threw and the error was swallowed.
    ''' </summary>
    Private Sub checkservice(ByVal ul As utente_loggato)
        'controllare che l'utente sia loggato
        If ul Is Nothing OrElse Not GetUserIsLogged(ul.userinfo, ul.token) Then
            Throw New Exception("Sessione scaduta!")
        End If
        If tds Is Nothing Then
            AddAbsoluteUserAdditional("API_USER@API_ACCOUNT", "API_PASSWORD", ul.userinfo)
            tds = New A4Library.A4TecdocService2()
        End If
    End Sub


    ''' <summary>
    ''' Sends the client address found by cercaIP to the service. It returns True only when an
    ''' address was found and the call did not throw. GetUserInfos calls it after a successful
    ''' lookup.
    ''' </summary>
    Private Function registerClientIP() As Boolean
        Dim bRis As Boolean = False
        Try
            Dim sIp As String = cercaIP()
            If Not sIp = "" Then
                A4Library.A4TecdocService2.AddDynamicAddressWithIp(sIp)
                bRis = True
            End If
        Catch ex As Exception

        End Try
        Return bRis
    End Function

    Private Function cercaIP() As String
        Dim sRis As String = ""
        Try
            Dim sIp As String = ""
            ' ServerVariables gives Nothing for an absent header, which is why each value is
            ' null-checked before Trim.
            sIp = HttpContext.Current.Request.ServerVariables("HTTP_CLIENT_IP")
            If sIp IsNot Nothing Then
                sIp = sIp.Trim()
                If verificaIP(sIp) Then
                    sRis = sIp
                    Return sRis
                End If
            End If

            sIp = HttpContext.Current.Request.ServerVariables("HTTP_X_FORWARDED_FOR")
            If sIp IsNot Nothing Then
                sIp = sIp.Trim()
                If verificaIP(sIp) Then
                    sRis = sIp
                    Return sRis
                End If
            End If

            sIp = HttpContext.Current.Request.ServerVariables("HTTP_X_FORWARDED")
            If sIp IsNot Nothing Then
                sIp = sIp.Trim()
                If verificaIP(sIp) Then
                    sRis = sIp
                    Return sRis
                End If
            End If
            sIp = HttpContext.Current.Request.ServerVariables("HTTP_X_CLUSTER_CLIENT_IP")
            If sIp IsNot Nothing Then
                sIp = sIp.Trim()
                If verificaIP(sIp) Then
                    sRis = sIp
                    Return sRis
                End If
            End If
            sIp = HttpContext.Current.Request.ServerVariables("HTTP_FORWARDED_FOR")
            If sIp IsNot Nothing Then
                sIp = sIp.Trim()
                If verificaIP(sIp) Then
                    sRis = sIp
                    Return sRis
                End If
            End If
            sIp = HttpContext.Current.Request.ServerVariables("HTTP_FORWARDED")
            If sIp IsNot Nothing Then
                sIp = sIp.Trim()
                If verificaIP(sIp) Then
                    sRis = sIp
                    Return sRis
                End If
            End If
            ' REMOTE_ADDR is the directly connected peer. It is only consulted after every
            ' forwarding header has failed, and UserHostAddress comes last.
            sIp = HttpContext.Current.Request.ServerVariables("REMOTE_ADDR")
            If sIp IsNot Nothing Then
                sIp = sIp.Trim()
                If verificaIP(sIp) Then
                    sRis = sIp
                    Return sRis
                End If
            End If
            sIp = HttpContext.Current.Request.UserHostAddress
            If sIp IsNot Nothing Then
                sIp = sIp.Trim()
                If verificaIP(sIp) Then
                    sRis = sIp
                    Return sRis
                End If
            End If

        Catch ex As Exception

        End Try

        Return sRis
    End Function

    Private Function verificaIP(ByVal sTesto As String) As Boolean
        Dim bRis As Boolean = False
        Try
            Dim rg As Regex = New Regex("^(([01]?\d\d?|2[0-4]\d|25[0-5])\.){3}([01]?\d\d?|25[0-5]|2[0-4]\d)$")
            bRis = rg.IsMatch(sTesto)
        Catch ex As Exception

        End Try
        Return bRis
    End Function

    ''' <summary>
    ''' HasSideEffects makes RIA Services clients send the call as POST. The result is True only
    ''' when some entry in the shared logged-in list matches both userinfo and token exactly. Any
    ''' exception gives False.
    ''' </summary>
    <Invoke(HasSideEffects:=True)>
    Public Function GetUserIsLogged(ByVal userinfo As String, ByVal tokeninfo As String) As Boolean
        Dim bRis As Boolean = False

        Try
            bRis = (From ul As utente_loggato In utenti_loggati.lista_utenti_loggati
                    Where ul.userinfo = userinfo AndAlso ul.token = tokeninfo
                    ).Any()
        Catch ex As Exception

        End Try

        Return bRis
    End Function

    ''' <summary>
    ''' Returns {userinfo, token, gruppo} for the first list entry with this userinfo, and only
    ''' while the current HTTP identity is authenticated under the same name. In that case it also
    ''' registers the client IP. Otherwise it returns Nothing.
    ''' </summary>
    <Invoke(HasSideEffects:=True)>
    Public Function GetUserInfos(ByVal userinfo As String) As String()
        Dim ullist As utente_loggato
        Dim res As String() = Nothing
        Try
            ullist = (From ul As utente_loggato In utenti_loggati.lista_utenti_loggati
                      Where ul.userinfo = userinfo AndAlso HttpContext.Current.User.Identity.IsAuthenticated AndAlso HttpContext.Current.User.Identity.Name = userinfo
                                    ).FirstOrDefault()
            If ullist IsNot Nothing Then

                res = New String() {ullist.userinfo, ullist.token, ullist.gruppo}
                registerClientIP()
            End If

        Catch ex As Exception

        End Try
        Return res
    End Function

    ''' <summary>
    ''' Maps each file name to the folder it was found in, across three image folders under the site
    ''' root. Because Add throws on a repeated key, a file name present in two folders stops the
    ''' scan, and the entries gathered so far are returned. A failed session check yields an empty
    ''' map.
    ''' </summary>
    <Invoke(HasSideEffects:=True)>
    Public Function GetResourcesList(ByVal ul As utente_loggato) As Dictionary(Of String, String)
        Dim res As Dictionary(Of String, String) = New Dictionary(Of String, String)

        Try
            Dim path As String = ""
            checkservice(ul)
            path = HttpContext.Current.Server.MapPath(".")
            ' Removes the 9-character "\Services" segment at its last occurrence, so
            ' "C:\site\Services" becomes "C:\site". If the segment is absent, LastIndexOf gives -1
            ' and Remove throws, so the result is empty.
            path = path.Remove(path.LastIndexOf(IO.Path.DirectorySeparatorChar & "Services"), 9)
            Dim diImmagini As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(path & "\Immagini")
            For Each fi As System.IO.FileInfo In diImmagini.GetFiles()
                res.Add(fi.Name, "Immagini")
            Next
            Dim diImmMenuAlbero As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(path & "\ImgAlbero")
            For Each fi As System.IO.FileInfo In diImmMenuAlbero.GetFiles()
                res.Add(fi.Name, "ImgAlbero")
            Next
            Dim diImmFornitoriAM As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(path & "\ImgFornAM")
            For Each fi As System.IO.FileInfo In diImmFornitoriAM.GetFiles()
                res.Add(fi.Name, "ImgFornAM")
            Next
        Catch ex As Exception

        End Try
        Return res
    End Function

    ''' <summary>
    ''' Manufacturer parameters combine the caller's car type with the fixed class settings. The
    ''' session check runs before the call, and any failure, including an expired session, returns
    ''' Nothing.
    ''' </summary>
    <Invoke(HasSideEffects:=True)>
    Public Function GetMarche(ByVal carTypePass As String, ByVal ul As utente_loggato) As Dictionary(Of Long, String)
        Dim res As Dictionary(Of Long, String) = Nothing
        Try
            Dim pvm3 As A4Library.ParamVehicleManufacturers3 = New A4Library.ParamVehicleManufacturers3()
            pvm3.LinkingTargetType = carTypePass
            pvm3.CountriesCarSelection = _CountriesCarSelection
            pvm3.CountryGroupFlag = _CountryGroupFlag
            pvm3.EvalFavor = _EvalFavor
            pvm3.FavouredList = _FavouredList
            checkservice(ul)

            res = tds.GetManufacturers(pvm3)
            Return res

        Catch ex As Exception

        End Try

        Return res
    End Function

    ''' <summary>
    ''' Like GetMarche, but it adds ManuIdPass to limit models to one manufacturer. It returns
    ''' Nothing on any failure.
    ''' </summary>
    <Invoke(HasSideEffects:=True)>
    Public Function GetModelli(ByVal carTypePass As String, ByVal ManuIdPass As Integer, ByVal ul As utente_loggato) As List(Of A4Library.A4VehicleModels)
        Dim res As List(Of A4Library.A4VehicleModels) = Nothing
        Try
            Dim vms As A4Library.ParamVehicleModels3 = New A4Library.ParamVehicleModels3()
            vms.LinkingTargetType = carTypePass
            vms.CountriesCarSelection = _CountriesCarSelection
            vms.CountryGroupFlag = _CountryGroupFlag
            vms.EvalFavor = _EvalFavor
            vms.FavouredList = _FavouredList
            vms.ManuId = ManuIdPass
            checkservice(ul)

            res = tds.GetVehicleModels3(vms)

        Catch ex As Exception

        End Try
        Return res
    End Function

    ''' <summary>
    ''' There is no Try here, so a failed session check, or an id that CType cannot convert to Long,
    ''' reaches the caller as an exception. Matching vehicle ids are fetched first, and their
    ''' details are then requested in batches of 25.
    ''' </summary>
    <Invoke(HasSideEffects:=True)>
    Public Function GetAllestimenti(ByVal carTypePass As String, ByVal ManuIdPass As String, ByVal ModIdPass As String, ByVal ul As utente_loggato) As List(Of A4Library.A4VehiclesByIds)
        Dim vs As A4Library.ParamVehicleIdsByCarTypeManuIdModelIdCriteria3 = New A4Library.ParamVehicleIdsByCarTypeManuIdModelIdCriteria3()
        vs.LinkedTargetType = carTypePass
        vs.manuId = CType(ManuIdPass, Long)
        vs.modId = CType(ModIdPass, Long)
        checkservice(ul)

        Dim vri3 = tds.GetVehicleIdsByCriteria(vs)
        Dim vri32 As List(Of A4Library.A4VehiclesByIds) = New List(Of A4Library.A4VehiclesByIds)
        If (vri3) IsNot Nothing Then
            Dim cont As Integer
            ' VB "/" divides in floating point. With 60 ids, Truncate(2.4) = 2, so i runs 0..2
            ' with batches of 25, 25 and 10. With exactly 50 ids the third batch is an empty
            ' array, which is still passed to get25vehicles.
            cont = Convert.ToInt32(Math.Truncate(vri3.Count() / 25))
            For i As Integer = 0 To cont
                ' Each id is cast to Integer? as the request expects, and Skip/Take cut out the
                ' i-th window of 25.
                vri32.AddRange(get25vehicles(vri3.Select(Function(veh As A4Library.A4VehicleIdsByCarTypeManuIdModelIdCriteria3) CType(veh.carId, Integer?)).Skip(i * 25).Take(25).ToArray()))
            Next

        End If
        Return vri32
    End Function

    ''' <summary>
    ''' Requests details with motor codes and extended vehicle details switched on. A null result,
    ''' an empty result or an exception gives an empty list, so callers can always AddRange the
    ''' result.
    ''' </summary>
    Private Function get25vehicles(ByVal CarIds() As Integer?) As List(Of A4Library.A4VehiclesByIds)
        Dim res As List(Of A4Library.A4VehiclesByIds) = New List(Of A4Library.A4VehiclesByIds)
        Try

            Dim pvbi3 As A4Library.ParamVehicleByIds2 = New A4Library.ParamVehicleByIds2()
            pvbi3.CarIds = CarIds
            pvbi3.MotorCodes = True
            pvbi3.VehicleDetails2 = True

            Dim resv3 As List(Of A4Library.A4VehiclesByIds) = tds.GetVehicleByIds3(pvbi3)
            If resv3 IsNot Nothing AndAlso resv3.Count > 0 Then
                res.AddRange(resv3)
            End If
        Catch ex As Exception

        End Try
        Return res

    End Function
    ''' <summary>
    ''' listaCategorie is created before the Try, so callers always get a non-null list, even if the
    ''' call fails partway.
    ''' </summary>
    <Invoke(HasSideEffects:=True)>
    Public Function GetMacroCategorie(ByVal carIdPass As String, ByVal ul As utente_loggato) As macroCategorie
        Dim res As macroCategorie = New macroCategorie()
        res.listaCategorie = New List(Of A4LinkedChildNodesAllLinkingTargetD)()
        Try
            Dim pcna As New A4Library.ParamLinkedChildNodesAllLink
            ' A non-numeric carIdPass makes CLng throw, which skips both the category and
            ' datiEurotax lookups.
            pcna.LinkingTargetId = CLng(carIdPass)
            ' ChildNodes False with ParentNodeId 0 and type "P" requests the top-level assembly
            ' groups for the vehicle. GetCategorie then drills into them by node id.
            pcna.ChildNodes = False
            pcna.LinkingTargetType = "P"
            pcna.ParentNodeId = 0
            checkservice(ul)
            Dim resC As List(Of A4Library.A4LinkedChildNodesAllLinkingTarget) = tds.GetLinkedChildNodesAllLinkingTarget2(pcna)
            If (resC) IsNot Nothing AndAlso resC.Count > 0 Then
                For Each c As A4Library.A4LinkedChildNodesAllLinkingTarget In resC
                    res.listaCategorie.Add(New A4LinkedChildNodesAllLinkingTargetD(c))
                Next
            End If
            ' Repair data is fetched through the shared static call using the raw id string,
            ' independently of tds.
            res.datiEurotax = A4Library.A4TecdocService2.GetRepairTimesAndNatCodes(carIdPass)
        Catch ex As Exception

        End Try
        Return res

    End Function

    ''' <summary>
    ''' Returns the child nodes under assemblyGroupNodeIdPass for the vehicle, with ChildNodes True
    ''' and type "P" as in GetMacroCategorie. The list is empty on an expired session, a bad id or
    ''' an empty reply.
    ''' </summary>
    <Invoke(HasSideEffects:=True)>
    Public Function GetCategorie(ByVal carIdPass As String, ByVal assemblyGroupNodeIdPass As Int64, ByVal ul As utente_loggato) As List(Of A4LinkedChildNodesAllLinkingTargetD)
        Dim res As List(Of A4LinkedChildNodesAllLinkingTargetD) = New List(Of A4LinkedChildNodesAllLinkingTargetD)()
        Try
            Dim pcna As New A4Library.ParamLinkedChildNodesAllLink
            pcna.LinkingTargetId = CLng(carIdPass)
            pcna.ChildNodes = True
            pcna.LinkingTargetType = "P"
            pcna.ParentNodeId = assemblyGroupNodeIdPass
            checkservice(ul)
            Dim resC As List(Of A4Library.A4LinkedChildNodesAllLinkingTarget) = tds.GetLinkedChildNodesAllLinkingTarget2(pcna)
            If (resC) IsNot Nothing AndAlso resC.Count > 0 Then
                For Each c As A4Library.A4LinkedChildNodesAllLinkingTarget In resC
                    res.Add(New A4LinkedChildNodesAllLinkingTargetD(c))
                Next
            End If
        Catch ex As Exception

        End Try
        Return res

    End Function

End Class
