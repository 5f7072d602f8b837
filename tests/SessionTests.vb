Imports System.Runtime.Serialization.Json
Imports System.Security.Principal
Imports System.Web
Imports System.Web.Hosting
Imports A4Library

Public Class SessionTests
    ''' <summary>
    ''' Post appends operation paths directly to this address, so it keeps its trailing slash.
    ''' </summary>
    Private Const Site As String = "http://127.0.0.1:8090/"

    <Fact>
    Public Sub LoggedIn()
        Dim ul = Login()
        Assert.True(New dllDomainService().GetUserIsLogged(ul.userinfo, ul.token))
    End Sub

    <Fact>
    Public Sub UserInfosRegisterTheClientAddress()
        ' Signing in a second user first means GetUserInfos runs against a list that holds two
        ' sessions.
        Dim other = Login("anna@officina")
        Dim ul = Login()
        ' Emptied so that the final assertion sees only what the GetUserInfos calls record.
        A4TecdocService2.DynamicAddresses.Clear()
        ' The calls below run inside this simulated request, whose principal is named ul.userinfo
        ' and has no roles.
        HttpContext.Current = New HttpContext(New SimpleWorkerRequest("/", "", "", "", IO.TextWriter.Null)) With {.User = New GenericPrincipal(New GenericIdentity(ul.userinfo), Nothing)}
        Assert.Equal({ul.userinfo, ul.token, ul.gruppo}, New dllDomainService().GetUserInfos(ul.userinfo))
        ' another user's session is not handed to the signed-in user
        Assert.Null(New dllDomainService().GetUserInfos(other.userinfo))
        ' Reset so the simulated request does not leak into later tests, which run one at a time.
        HttpContext.Current = Nothing
        ' Exactly one entry, the simulated request's client address, is expected after both calls.
        Assert.Equal({"127.0.0.1"}, A4TecdocService2.DynamicAddresses)
    End Sub

    <Fact>
    Public Sub UserWithoutAccountNotSignedIn()
        ' Login registers the same password under mario@officina and expects True, but this bare
        ' name is refused.
        Assert.False(dllDomainService.AddAbsoluteUser("mario", "segreta", True))
    End Sub

    ' Posts JSON to the site that example/start.sh starts and reads the JSON answer.
    Private Shared Function Post(Of T)(path As String, json As String) As T
        Using wc As New System.Net.WebClient()
            ' UploadData posts the JSON bytes and returns the raw response, which
            ' DataContractJsonSerializer reads as T.
            Return CType(New DataContractJsonSerializer(GetType(T)).ReadObject(New IO.MemoryStream(wc.UploadData(Site & path, Text.Encoding.UTF8.GetBytes(json)))), T)
        End Using
    End Function

    Private Shared Function SiteToken() As String
        Return Post(Of String)("Login", "{""user"":""mario@officina"",""password"":""segreta"",""group"":""officine""}")
    End Function

    ' Over the site: the files of its image folders; nothing for a wrong token.
    <Fact>
    Public Sub ResourcesList()
        ' The answer maps each file name to the folder it was found in.
        Dim list = Function(t As String) Post(Of Dictionary(Of String, String))("Services/dllDomainService.svc/GetResourcesList", "{""ul"":{""userinfo"":""mario@officina"",""token"":""" & t & """}}")
        ' The expected pairs are read from disk, relative to the test's working directory.
        Dim files = From d In {"Immagini", "ImgAlbero", "ImgFornAM"}, f In IO.Directory.GetFiles("../../../../example/" & d) Select New KeyValuePair(Of String, String)(IO.Path.GetFileName(f), d)
        ' Sorting both sides by file name compares the contents, not the order of the answer.
        Assert.Equal(files.OrderBy(Function(p) p.Key), list(SiteToken()).OrderBy(Function(p) p.Key))
        ' A token the site did not issue yields an empty map rather than an error.
        Assert.Empty(list("scaduto"))
    End Sub

    ' Over the site: a parameter that is an array of numbers reaches the operation.
    <Fact>
    Public Sub VehicleDetailsForCsvOverTheSite()
        ' Cars are checked by id and type name, in the order they were requested.
        Dim cars = Post(Of List(Of A4VehiclesByIds))("Services/dllDomainService.svc/GetDettagliVeicoloPerCSV", "{""lCarIds"":[10001,10002],""ul"":{""userinfo"":""mario@officina"",""token"":""" & SiteToken() & """}}")
        Assert.Equal({"10001 1.2 60", "10002 1.2 16V 80"}, cars.Select(Function(c) c.CarId & " " & c.TypeName))
    End Sub

    ' Over the site: a parameter sent as JSON null reaches the operation as Nothing.
    <Fact>
    Public Sub NullParameterOverTheSite()
        ' Alongside the null, the body also sends a number, a one-element array and an empty
        ' array.
        Dim r = Post(Of listeArticoli)("Services/dllDomainService.svc/GetArticoli", "{""carIdPass"":""20001"",""assemblyGroupNodeIdPass"":0,""lGenericArticle"":[7],""nationalCodesPass"":null,""listaOE"":[],""ul"":{""userinfo"":""mario@officina"",""token"":""" & SiteToken() & """}}")
        Assert.Equal({"FILTRALIA", "OLIOCLEAN"}, r.listaAM.Select(Function(a) a.BrandName))
    End Sub

    <Fact>
    Public Sub VehicleSelected()
        Dim ul = Login()
        Assert.True(New dllDomainService().SetVeicoloSelezionato(ul.userinfo, "FIAT", "Punto", "1.2 60", "188A4000", "35", "1001", "10001", "P", "60", "44"))
        Assert.True(New dllDomainService().SetVeicoloSelezionato(ul.userinfo, "FIAT", "Panda", "1.2", "169A4000", "35", "1234", "5678", "P", "69", "51"))
        ' the vehicle selected before is replaced
        Dim v = veicoli_selezionati.lista_veicoli_selezionati.Single(Function(x) x.userinfo = ul.userinfo)
        ' Single fails unless exactly one entry exists for the user, so the first selection must
        ' have been removed.
        Assert.Equal({ul.userinfo, "FIAT", "Panda", "169A4000", "5678", "P", "51"}, {v.userinfo, v.manuName, v.modName, v.motorCodes, v.carId, v.carType, v.KW})
    End Sub

    <Fact>
    Public Sub ArticlesSelected()
        Dim ul = Login("anna@officina")
        ' The number is padded with spaces, the description has an h:mm suffix, the extra
        ' description is split by ';' with blanks, and the price uses a dot; the checks below
        ' expect each to be trimmed, cut or converted.
        Dim art = Function(n As String) XElement.Parse("<a><articleNumber> " & n & " </articleNumber><descrizione>Filtro olio - h:mm 0:30</descrizione>" &
            "<descrizioneAggiuntiva>lungo; 12V </descrizioneAggiuntiva><prezzoUnitario>12.50</prezzoUnitario><quantitaInteger>2</quantitaInteger><tempo>0:30</tempo></a>")
        Dim svc As New dllDomainService()
        Assert.True(svc.SetVeicoloSelezionato(ul.userinfo, "FIAT", "Panda", "1.2", "169A4000", "35", "1234", "5678", "P", "69", "51"))
        Assert.True(svc.SetArticoloSelezionato(ul.userinfo, {art("OC 80")}))
        Assert.True(svc.SetArticoloSelezionato(ul.userinfo, {art("OC 90"), art("OC 91")}))
        ' the articles sent replace those selected before and keep the vehicle; a new vehicle keeps the articles
        Assert.Equal("5678", veicoli_selezionati.lista_veicoli_selezionati.Single(Function(v) v.userinfo = ul.userinfo).carId)
        Assert.True(svc.SetVeicoloSelezionato(ul.userinfo, "FIAT", "Punto", "1.2 60", "188A4000", "35", "1001", "10001", "P", "60", "44"))
        Dim l = articoli_selezionati.lista_articoli_selezionati.Where(Function(a) a.userinfo = ul.userinfo).ToList()
        Assert.Equal({"OC 90", "OC 91"}, l.Select(Function(a) a.articleNumber))
        ' 12.50 comes back as 12,5 because Login sets it-IT, whose decimal separator is a comma.
        Assert.Equal({"Filtro olio", "12,5", "2", "0:30"}, {l(0).articleDescription, l(0).articlePrice, l(0).quantity, l(0).time})
        Assert.Equal({"lungo", "12V"}, l(0).articleAdditionaDescriptions)
    End Sub
End Class
