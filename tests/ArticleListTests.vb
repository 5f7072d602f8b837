Imports net.belrelix.functions

Public Class ArticleListTests
    ''' <summary>
    ''' Builds one EurotaxNationalCodes per argument, in order, with only NationalCode set.
    ''' </summary>
    Private Shared Function Codes(ParamArray c As String()) As EurotaxNationalCodes()
        Return c.Select(Function(n) New EurotaxNationalCodes With {.NationalCode = n}).ToArray()
    End Function

    <Fact>
    Public Sub GetArticoli()
        Dim r = New dllDomainService().GetArticoli("10001", 100002, Nothing, Codes("IKE10001A", "IKE10001B"), New List(Of A4GenericArticlesByManufacturer6D), Login())
        ' AUTOSTOP is not a preferred brand; with several repair times only the principal one (402) is set
        Assert.Equal({"DISCOPLUS 82 Ricambi Rossi ", "FRENOTEC 402 Ricambi Rossi h:mm 1:10"}, r.listaAM.Select(Function(a) $"{a.BrandName} {a.GenericArticleId} {a.Partner} {a.tempario}"))
        ' An empty side and period leave runs of spaces in the joined text, and
        ' mostra_info_aggiuntive is expected False only for that row.
        Assert.Equal({"77362216 DX / SX mar 14 - giu 18 True", "77365000 DX / SX lug 18 True", "51749124   False"},
                     r.listaOE.Select(Function(o) $"{o.Partnumber} {o.Side} {o.periodo_produzione_OE} {o.mostra_info_aggiuntive}"))
        ' An empty messaggio marks a successful lookup, while the same node for car 20001 yields
        ' the no-parts message instead.
        Assert.Equal("", r.messaggio)
        Dim none = New dllDomainService().GetArticoli("20001", 100002, Nothing, Codes("IKE20001A"), New List(Of A4GenericArticlesByManufacturer6D), Login())
        Assert.Equal("Nessun ricambio disponibile per questo elemento!", none.messaggio)
        ' two parts of one group in the same period, told apart by their trim
        Dim trims = New dllDomainService().GetArticoli("20001", 0, {7L}, Codes("IKE20001A"), New List(Of A4GenericArticlesByManufacturer6D), Login())
        ' 55256470 has no period and no trim, hence the two trailing spaces.
        Assert.Equal({"55256470  ", "60811111  147 1.6 TS", "60822222  147 1.6 TS ECO"}, trims.listaOE.Select(Function(o) $"{o.Partnumber} {o.periodo_produzione_OE} {o.allestimento_OE}"))
        ' A fresh utente_loggato, not one from Login(), is expected to get the expired-session
        ' message.
        Assert.Equal("Sessione scaduta!", New dllDomainService().GetArticoli("10001", 100002, Nothing, Nothing, New List(Of A4GenericArticlesByManufacturer6D), New utente_loggato()).messaggio)
    End Sub

    <Fact>
    Public Sub GetArticoli_ByGenericArticles_NoPreferredBrand_KeepsAll()
        Dim r = New dllDomainService().GetArticoli("20001", 0, {7L}, Nothing, New List(Of A4GenericArticlesByManufacturer6D), Login())
        ' With generic article 7 and no national codes, both brands stay and no repair time is
        ' set; listaOE stays empty, unlike the earlier call that passed code IKE20001A.
        Assert.Equal({"FILTRALIA", "OLIOCLEAN"}, r.listaAM.Select(Function(a) a.BrandName))
        Assert.All(r.listaAM, Sub(a) Assert.Equal("", a.tempario))
        Assert.Empty(r.listaOE)
    End Sub

    <Fact>
    Public Sub GetArticoliAM()
        Dim states As New Dictionary(Of Long, String) From {{1, "normale.png"}}
        Dim r = New dllDomainService().GetArticoliAM("30", "402", 0, "h:mm 1:10", "35", "1", "10001", states, Login())
        ' 26 rows is more than 25, and the next assertion expects listaArticleIds to follow the
        ' details in the same order.
        Assert.Equal(26, r.listaDettagliAM.Count)
        Assert.Equal(r.listaDettagliAM.Select(Function(a) a.articleLinkId), r.listaArticleIds.Select(Function(p) p.ArticleLinkId))
        Dim d = r.listaDettagliAM(0)
        Assert.Equal({"FT 2301", "1.234,50", "normale.png", "Normale", "h:mm 1:10", "90001"}, {d.articleNumber, d.prezzo, d.imgStato, d.stato, d.tempario, CStr(d.articleLinkId)})
        ' a repeated key is numbered in the description and left out of the criteria
        Assert.Equal(String.Join(Environment.NewLine, "Specifica = Con sensore", "Lato montaggio = Assale anteriore", "Dal = 03/2015", "Al = 06/2018", "Spessore = 17,5", "Spessore 2 = 18"), d.descAggiuntiva)
        ' The repeated Spessore key appears once here, and its criterion keeps only the first
        ' value, 17,5, not 18.
        Assert.Equal({"Specifica", "Lato montaggio", "Dal", "Al", "Spessore"}, r.listaCriteri.Select(Function(c) c.Key))
        Assert.Equal({"17,5"}, r.listaCriteri(4).Value)
        ' The last row, index 25, is expected to show its price formatted as 0,00.
        Assert.Equal("0,00", r.listaDettagliAM(25).prezzo)
        Assert.True(r.bIsExpanded)
    End Sub
End Class
