Imports System.Runtime.Serialization.Json
Imports System.Web
Imports System.Web.Hosting
Imports A4Library

Public Class SessionTests
    Private Const Site As String = "http://127.0.0.1:8090/"

    <Fact>
    Public Sub LoggedIn()
        Dim ul = Login()
        Assert.True(New dllDomainService().GetUserIsLogged(ul.userinfo, ul.token))
    End Sub

    <Fact>
    Public Sub UserInfosRegisterTheClientAddress()
        Dim ul = Login()
        A4TecdocService2.DynamicAddresses.Clear()
        HttpContext.Current = New HttpContext(New SimpleWorkerRequest("/", "", "", "", IO.TextWriter.Null))
        Assert.Equal({ul.userinfo, ul.token, ul.gruppo}, New dllDomainService().GetUserInfos(ul.userinfo))
        HttpContext.Current = Nothing
        Assert.Equal({"127.0.0.1"}, A4TecdocService2.DynamicAddresses)
    End Sub

    <Fact>
    Public Sub UserWithoutAccountNotSignedIn()
        Assert.False(dllDomainService.AddAbsoluteUser("mario", "segreta", True))
    End Sub

    ' Over the site that example/start.sh starts: the files of its image folders; nothing for a wrong token.
    <Fact>
    Public Sub ResourcesList()
        Using wc As New System.Net.WebClient()
            Dim token = wc.UploadString(Site & "Login", "{""user"":""mario@officina"",""password"":""segreta"",""group"":""officine""}").Trim(""""c)
            Dim list = Function(t As String) CType(New DataContractJsonSerializer(GetType(Dictionary(Of String, String))).ReadObject(New IO.MemoryStream(wc.UploadData(Site & "Services/dllDomainService.svc/GetResourcesList",
                Text.Encoding.UTF8.GetBytes("{""ul"":{""userinfo"":""mario@officina"",""token"":""" & t & """}}")))), Dictionary(Of String, String))
            Dim files = From d In {"Immagini", "ImgAlbero", "ImgFornAM"}, f In IO.Directory.GetFiles("../../../../example/" & d) Select New KeyValuePair(Of String, String)(IO.Path.GetFileName(f), d)
            Assert.Equal(files.OrderBy(Function(p) p.Key), list(token).OrderBy(Function(p) p.Key))
            Assert.Empty(list("scaduto"))
        End Using
    End Sub

    ' Over the site: a parameter that is an array of numbers reaches the operation.
    <Fact>
    Public Sub VehicleDetailsForCsvOverTheSite()
        Using wc As New System.Net.WebClient()
            Dim token = wc.UploadString(Site & "Login", "{""user"":""mario@officina"",""password"":""segreta"",""group"":""officine""}").Trim(""""c)
            Dim cars = CType(New DataContractJsonSerializer(GetType(List(Of A4VehiclesByIds))).ReadObject(New IO.MemoryStream(wc.UploadData(Site & "Services/dllDomainService.svc/GetDettagliVeicoloPerCSV",
                Text.Encoding.UTF8.GetBytes("{""lCarIds"":[10001,10002],""ul"":{""userinfo"":""mario@officina"",""token"":""" & token & """}}")))), List(Of A4VehiclesByIds))
            Assert.Equal({"10001 1.2 60", "10002 1.2 16V 80"}, cars.Select(Function(c) c.CarId & " " & c.TypeName))
        End Using
    End Sub

    <Fact>
    Public Sub VehicleSelected()
        Dim ul = Login()
        Assert.True(New dllDomainService().SetVeicoloSelezionato(ul.userinfo, "FIAT", "Panda", "1.2", "169A4000", "35", "1234", "5678", "P", "69", "51"))
        Dim v = veicoli_selezionati.lista_veicoli_selezionati.Last()
        Assert.Equal({ul.userinfo, "FIAT", "Panda", "169A4000", "5678", "P", "51"}, {v.userinfo, v.manuName, v.modName, v.motorCodes, v.carId, v.carType, v.KW})
    End Sub

    <Fact>
    Public Sub ArticlesSelected()
        Dim ul = Login("anna@officina")
        Dim art = Function(n As String) XElement.Parse("<a><articleNumber> " & n & " </articleNumber><descrizione>Filtro olio - h:mm 0:30</descrizione>" &
            "<descrizioneAggiuntiva>lungo; 12V </descrizioneAggiuntiva><prezzoUnitario>12.50</prezzoUnitario><quantitaInteger>2</quantitaInteger><tempo>0:30</tempo></a>")
        Assert.True(New dllDomainService().SetArticoloSelezionato(ul.userinfo, {art("OC 90"), art("OC 91")}))
        Dim l = articoli_selezionati.lista_articoli_selezionati.Where(Function(a) a.userinfo = ul.userinfo).ToList()
        Assert.Equal({"OC 90", "OC 91"}, l.Select(Function(a) a.articleNumber))
        Assert.Equal({"Filtro olio", "12,5", "2", "0:30"}, {l(0).articleDescription, l(0).articlePrice, l(0).quantity, l(0).time})
        Assert.Equal({"lungo", "12V"}, l(0).articleAdditionaDescriptions)
    End Sub
End Class
