''' <summary>
''' Checks category navigation and search for car 10001, with each test instance sharing one
''' logged-in user and service. The top level is expected to hold two nodes, each with children,
''' plus the car's two Eurotax national codes, and below 100002 come three nodes, one of them
''' (100036) under 100035. The theory expects a text hit when all is set, no initial nodes when it
''' is not, and car 10027 to get the unavailable-service message with nothing found.
''' </summary>
Public Class CategoryTests
    Private ReadOnly ul As utente_loggato = Login()
    Private ReadOnly svc As New dllDomainService()

    <Fact>
    Public Sub GetMacroCategorie()
        Dim r = svc.GetMacroCategorie("10001", ul)
        Assert.Equal({100002L, 100005L}, r.listaCategorie.Select(Function(c) c.AssemblyGroupNodeId))
        Assert.All(r.listaCategorie, Sub(c) Assert.True(c.HasChilds))
        Assert.Equal({"IKE10001A", "IKE10001B"}, r.datiEurotax.NationalCodes.Select(Function(c) c.NationalCode))
    End Sub

    <Fact>
    Public Sub GetCategorie()
        Dim r = svc.GetCategorie("10001", 100002, ul)
        Assert.Equal({100030L, 100035L, 100036L}, r.Select(Function(c) c.AssemblyGroupNodeId))
        Assert.Equal({100002L, 100002L, 100035L}, r.Select(Function(c) c.ParentNodeId))
    End Sub

    <Theory>
    <InlineData("filtro olio", "10001", True, "", 7, "100260")>
    <InlineData("freno", "10001", False, "", 0, "100030 100035 100036")>
    <InlineData("freno", "10027", True, "Servizio non disponibile!", 0, "")>
    Public Sub GetListaCategoriePerRicerca(text As String, car As String, all As Boolean, message As String, nodes As Integer, found As String)
        Dim r = svc.GetListaCategoriePerRicerca(text, car, all, ul)
        Assert.Equal(message, r.messaggio)
        Assert.Equal(nodes, r.lCatIniziali.Count)
        Assert.Equal(found, String.Join(" ", r.lSearch_Tecdoc.Select(Function(c) c.AssemblyGroupNodeId)))
    End Sub
End Class
