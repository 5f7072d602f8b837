Imports A4Library

''' <summary>
''' xUnit builds a new instance for each test, so each test gets its own service; states and imgs
''' are passed to the listing calls, and the expected imgStato and imgMarca values are these entries
''' returned unchanged.
''' </summary>
Public Class ArticleDetailTests
    Private ReadOnly states As New Dictionary(Of Long, String) From {{1, "normale.png"}}
    Private ReadOnly imgs As New List(Of String) From {"img/imgfornam/30.png"}
    Private ReadOnly svc As New dllDomainService()

    <Fact>
    Public Sub GetComparative()
        ' Single fails the test unless the comparison gives exactly one entry for article 5001,
        ' and ArticlePrices is expected to stay Nothing rather than become an empty list.
        Dim a = svc.GetComparative(5001, Login()).Single()
        Assert.Equal("FT 2301", a.DirectArticle.ArticleNo)
        Assert.Equal("77362216", a.OenNumbers.Single().OeNumber)
        Assert.Empty(a.ImmediateAttributs)
        Assert.Null(a.ArticlePrices)
    End Sub

    <Fact>
    Public Sub GetDettagliLente()
        Dim r = svc.GetDettagliLente(5001, 90001, "10001", "35", "1", "30", Login())
        Dim a = r.R_Lista1.Single()
        ' ArticleDocuments(1) is the second document, since the index is zero-based.
        Assert.Equal({"8012345000017", "FT2301U", "FT2301.pdf"}, {a.EanNumber.Single(), a.UsageNumbers.Single(), a.ArticleDocuments(1).DocName})
        Assert.Equal({10001L, 10002L}, r.R_Lista2.Select(Function(l) l.LinkingTargetId))
    End Sub

    <Fact>
    Public Sub GetDettagliLenteDG()
        Dim r = svc.GetDettagliLenteDG(5001, {5001L, 5003L}, Login())
        ' Sequences are compared element by element, so the quantities 4 and 1 must come back in
        ' the order of articles 5001 and 5003.
        Assert.Equal({4, 1}, r.R_Lista1.Select(Function(a) a.AssignedArticle.QuantityPerPackingUnit))
        Assert.Equal({90001L, 90002L}, r.R_Lista2.Select(Function(l) l.ArticleLinkId))
    End Sub

    <Fact>
    Public Sub GetVeicoliLente()
        Dim ul = Login()
        Dim links = svc.GetDettagliLente(5002, 90003, "10001", "35", "1", "40", ul).R_Lista2
        ' 27 links is more than the 25 car ids GetVehicleByIds3 accepts per call, so if the
        ' vehicles are fetched through it, the next assertion needs every batch joined back in
        ' link order.
        Assert.Equal(27, links.Count)
        Assert.Equal(links.Select(Function(l) l.ArticleLinkId), svc.GetVeicoliLente(5002, links, ul).Select(Function(v) v.ArticleLinkId))
    End Sub

    <Fact>
    Public Sub GetArticoliRicercaDiretta()
        ' The spaced term finds FT 2301 through its OE number 77362216; imgArt is the format with
        ' 7001 and 1 filled in, and the price that GetArticoliConPrezzo reports as 1234,5 is
        ' expected here as 1.234,50.
        Dim r = svc.GetArticoliRicercaDiretta("7736 2216", 1, "", states, "doc/{0}/{1}", "img/", imgs, Login())
        Dim a = r.lArticoliRD.Single()
        Assert.Equal({"img/imgfornam/30.png", "FT 2301", "doc/7001/1", "1.234,50", "normale.png"}, {a.imgMarca, a.articleNumber, a.imgArt, a.prezzo, a.imgStato})
        Assert.StartsWith("Specifica = Con sensore" & Environment.NewLine & "Lato montaggio = Assale anteriore" & Environment.NewLine & "Dal = 03/2015", a.descAggiuntiva)
        Assert.Equal({5001L}, r.lIds)
    End Sub

    <Fact>
    Public Sub CaricaDati_AllBatchesOf25_EveryBrandWhenNonePreferred()
        Dim ul = Login()
        Dim r = svc.GetArticoliRicercaDiretta("ft", 0, "", states, "doc/{0}/{1}", "img/", imgs, ul)
        ' 28 results is more than 25, and AUTOSTOP, which GetArticoli leaves out as not preferred,
        ' is expected below, matching the rule in the test name.
        Assert.Equal(28, r.lArticoliRD.Count)
        Assert.Equal(r.lArticoliRD.Select(Function(a) a.articleId), r.lIds)
        Assert.Equal({"AUTOSTOP"}, svc.GetArticoliRicercaDiretta("880", 0, "", states, "doc/{0}/{1}", "img/", imgs, ul).lArticoliRD.Select(Function(a) a.BrandName))
    End Sub

    <Fact>
    Public Sub GetArticoliComponenti()
        Dim a = svc.GetArticoliComponenti(5001, "", states, "doc/{0}/{1}", "img/", imgs, Login()).lArticoliRD.Single()
        Assert.Equal({"FT 99", "Sensore usura", "8,50"}, {a.articleNumber, a.articleName, a.prezzo})
    End Sub

    <Fact>
    Public Sub GetArticoliAccessori()
        Dim a = svc.GetArticoliAccessori(5001, "", states, "doc/{0}/{1}", "img/", imgs, Login()).lArticoliRD.Single()
        Assert.Equal({"FT 98", "Kit accessori"}, {a.articleNumber, a.articleName})
    End Sub

    <Fact>
    Public Sub GetComparativeAM()
        Dim ul = Login()
        ' The same OE number gives FT 2301 under generic article 402 but nothing under 82.
        Assert.Equal({"FT 2301"}, svc.GetComparativeAM("77362216", 1, 402, "", states, "", "img/", imgs, ul).lArticoliRD.Select(Function(a) a.articleNumber))
        Assert.Empty(svc.GetComparativeAM("77362216", 1, 82, "", states, "", "img/", imgs, ul).lArticoliRD)
    End Sub

    <Fact>
    Public Sub GetArticoliConPrezzo()
        Dim p = svc.GetArticoliConPrezzo("ft2301").Single()
        Assert.Equal({"FT 2301", "FRENOTEC", "1234,5"}, {p.Number, p.BrandName, p.Price})
    End Sub

    <Fact>
    Public Sub GetComparativeOE()
        ' The expected prices follow the order of the OE numbers asked, and 62 carries no
        ' decimals.
        Assert.Equal({"45,9", "62"}, svc.GetComparativeOE(New List(Of String) From {"77362216", "51749124"}).Select(Function(p) p.Price))
    End Sub
End Class
