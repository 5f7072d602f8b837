' Serves article data for a vehicle by calling the tds service of A4Library and reshaping its
' results into types the client receives. GetArticoliAM lists article ids for one brand, generic
' article and vehicle, then fetches their details in batches of 25 through aggiungiGruppo.
' aggiungiGruppo builds each row's description with controllaChiave and gathers filter criteria
' with aggiungiCriterio. GetComparative and GetDettagliLente each look up a single article: the
' first copies direct-article data into _SL types, and the second combines assigned-article
' details with the vehicles the article links to. checkservice(ul) is called before every tds
' call, and each public method catches exceptions and returns whatever it has gathered so far.
Imports System.ServiceModel.DomainServices.Hosting
Imports System.ServiceModel.DomainServices.Server
Imports A4Library

Partial Public Class dllDomainService
    Inherits DomainService

#Region "Member Service"

#End Region

#Region "Get Ricambi Lista"

    ''' <summary>
    ''' HasSideEffects set to True makes RIA Services send this invoke as a POST that is not cached.
    ''' The returned listeArticoliAM starts with four empty lists, and any exception below is
    ''' caught, so the client gets an empty or partly filled result instead of a fault.
    ''' </summary>
    <Invoke(HasSideEffects:=True)>
    Public Function GetArticoliAM(brandNoPass As String, genericArticleIdPass As String, assemblyGroupNodeIdTreePass As Long, temparioPass As String, manuIdPass As String,
                                  modIdPass As String, carIdPass As String, artStates As Dictionary(Of Long, String), ul As utente_loggato) As listeArticoliAM
        Dim ric As listeArticoliAM = New listeArticoliAM()

        Try
            ric.listaDettagliAM = New List(Of P_RicambiDettaglio_Server)
            ric.listaDettagliAM_Back = New List(Of P_RicambiDettaglio_Server)
            ric.listaArticleIds = New List(Of articleIdsPair)
            ric.listaCriteri = New List(Of criterio)

            Dim l_APIDS As New List(Of A4ArticleIdsPairs)
            ' CInt throws on non-numeric brand or generic-article text, which jumps to the Catch
            ' and returns the still-empty lists. Each filter is wrapped in a one-element nullable
            ' array.
            Dim iBrandNo As Nullable(Of Integer)() = New Nullable(Of Integer)() {CInt(brandNoPass)}
            Dim iGenericArticleId As Nullable(Of Integer)() = New Nullable(Of Integer)() {CInt(genericArticleIdPass)}

            Dim paramAssIds As ParamArticleIds3 = New ParamArticleIds3()

            ' A node id of zero or less leaves AssemblyGroupNodeId unset, so the id search is not
            ' narrowed to one assembly group.
            If assemblyGroupNodeIdTreePass > 0 Then
                paramAssIds.AssemblyGroupNodeId = assemblyGroupNodeIdTreePass
            End If

            paramAssIds.BrandNo = iBrandNo
            paramAssIds.GenericArticleId = iGenericArticleId
            paramAssIds.LinkingTargetId = CLng(carIdPass)
            paramAssIds.LinkingTargetType = "P"
            paramAssIds.Sort = 2


            checkservice(ul)
            Dim articleIds As List(Of A4ArticlesIds) = tds.GetArticleIdsWithState(paramAssIds)

            If articleIds IsNot Nothing AndAlso articleIds.Count > 0 Then
                Dim iTot = articleIds.Count
                ' The loop runs iCicli + 1 times over slices of 25. For example, 60 ids give
                ' iCicli = 2 and batches 0–24, 25–49 and 50–59.
                Dim iCicli As Integer = CInt(Math.Floor(iTot / 25))

                For iC As Integer = 0 To iCicli
                    Dim myIndex As Integer = iC * 25

                    Dim mycount As Integer = 0
                    ' Clamps the end of the slice to the list length, so the last batch can be
                    ' shorter than 25.
                    If ((iC + 1) * 25) > iTot Then
                        mycount = iTot
                    Else
                        mycount = ((iC + 1) * 25)
                    End If

                    ' When the total is an exact multiple of 25, the final pass is empty. For
                    ' example, 50 ids give myIndex = 50 and mycount = 50. GetRange(50, 0) is valid
                    ' and returns an empty list, and the check below skips it.
                    Dim listaId As List(Of A4ArticlesIds) = articleIds.GetRange(myIndex, mycount - myIndex)

                    ' Only non-empty batches are passed on, because aggiungiGruppo reads lIds(0)
                    ' for the brand number.
                    If mycount > myIndex Then
                        aggiungiGruppo(listaId, ric.bIsExpanded, ric.listaDettagliAM, ric.listaDettagliAM_Back, l_APIDS, ric.listaCriteri, temparioPass, manuIdPass, modIdPass, carIdPass, artStates, ul)
                    End If

                Next

                ' l_APIDS holds the id pairs of every batch in order, because aggiungiGruppo
                ' appends to it. They are copied here into the client-side articleIdsPair type.
                For Each aid As A4ArticleIdsPairs In l_APIDS
                    ric.listaArticleIds.Add(New articleIdsPair With {
                                            .ArticleId = aid.ArticleId,
                                            .ArticleLinkId = aid.ArticleLinkId})
                Next

            End If
        Catch ex As Exception
        End Try

        Return ric
    End Function

    ''' <summary>
    ''' Recupera i dettagli di una lista di articles Ids assigned al brand
    ''' </summary>
    ''' <param name="lIds">Codici Ricambio</param>
    ''' <remarks></remarks>
    Private Sub aggiungiGruppo(lIds As List(Of A4ArticlesIds), ByRef bIsExpanded As Boolean,
                               ByRef _listaDettagliAM As List(Of P_RicambiDettaglio_Server),
                               ByRef _listaDettagliAM_Back As List(Of P_RicambiDettaglio_Server),
                               ByRef _listaArticleIds As List(Of A4ArticleIdsPairs),
                               ByRef criteri As List(Of criterio),
                               temparioPass As String, manuIdPass As String,
                               modIdPass As String, carIdPass As String, artStates As Dictionary(Of Long, String), ul As utente_loggato)
        ' Any exception, whether from a conversion, a missing attribute or a service call, ends
        ' the current batch silently. Rows already added stay in the lists, and the caller moves
        ' on to the next batch.
        Try
            Dim paramAssIds2 As ParamAssignedArticlesByIds2 = New ParamAssignedArticlesByIds2()

            ' iPrimo is the pair count before this batch, so Skip(iPrimo) below selects only the
            ' pairs added in this call.
            Dim iPrimo As Integer = _listaArticleIds.Count

            For Each aid As A4ArticlesIds In lIds
                Dim idPair As A4ArticleIdsPairs = New A4ArticleIdsPairs()
                idPair.ArticleId = aid.ArticleId
                idPair.ArticleLinkId = aid.ArticleLinkId
                _listaArticleIds.Add(idPair)
            Next

            ' The pairs of this batch are sent, and added to those of the batches before for the caller.
            paramAssIds2.ArticleIdPair = _listaArticleIds.Skip(iPrimo).ToArray()

            ' ImmediateAttributs is the only detail requested, because it is the only detail the
            ' description below reads. The other flags stay False to keep the response small.
            paramAssIds2.Attributs = False
            paramAssIds2.Documents = False
            paramAssIds2.DocumentsData = False
            paramAssIds2.EanNumbers = False
            paramAssIds2.ImmediateAttributs = True
            paramAssIds2.ImmediateInfo = False
            paramAssIds2.LinkingTargetId = CLng(carIdPass)
            paramAssIds2.LinkingTargetType = "P"
            paramAssIds2.MainArticles = False
            paramAssIds2.ManuId = CLng(manuIdPass)
            paramAssIds2.ModId = CLng(modIdPass)
            paramAssIds2.NormalAustauschPrice = False
            paramAssIds2.OeNumbers = False
            paramAssIds2.PriceDate = Nothing
            paramAssIds2.Prices = False
            paramAssIds2.ReplacedByNumbers = False
            paramAssIds2.ReplacedNumbers = False
            paramAssIds2.UsageNumbers = False
            ' The brand is taken from the first id of the batch. The caller never passes an empty
            ' batch.
            paramAssIds2.BrandNo = CStr(lIds(0).BrandNo)

            checkservice(ul)
            Dim impiantoArt As List(Of A4AssignedArticlesByIds2) = tds.GetAssignedArticlesByIds6(paramAssIds2)

            If impiantoArt IsNot Nothing AndAlso impiantoArt.Count > 0 Then
                ' carico le informazioni dell'articolo
                For Each ai As A4AssignedArticlesByIds2 In impiantoArt
                    ' Each returned article is matched back to its batch entry by ArticleId, which
                    ' supplies the link id, generic name and article number. Articles with no
                    ' match are skipped.
                    Dim artNumb As A4ArticlesIds = lIds.FirstOrDefault(Function(f) f.ArticleId = ai.AssignedArticle.ArticleId)
                    If artNumb Is Nothing Then Continue For

                    Dim sStato As String = ""
                    ' The state label comes from the caller's artStates map. An unknown state
                    ' leaves it empty rather than failing.
                    If artStates.ContainsKey(ai.AssignedArticle.ArticleState) Then
                        sStato = artStates.Item(ai.AssignedArticle.ArticleState)
                    End If

                    Dim sDescrizione = ""
                    Dim sChiavi As New List(Of String())
                    Dim bAggiungiCriterio As Boolean = False
                    ' A null ArticleAddName becomes an empty string before Trim. Empty text and
                    ' the placeholders "-" and "_" add no "Specifica" line.
                    Dim sArticleAddName As String = If(ai.AssignedArticle.ArticleAddName, "").Trim

                    If (sArticleAddName <> "") AndAlso (sArticleAddName <> "-") AndAlso (sArticleAddName <> "_") Then
                        Dim sChiave As String = "Specifica"
                        controllaChiave(sChiave, sChiavi, bAggiungiCriterio)
                        If bAggiungiCriterio Then aggiungiCriterio(sChiave, ai.AssignedArticle.ArticleAddName, 0, criteri, False)
                        sDescrizione = sChiave & " = " & ai.AssignedArticle.ArticleAddName & Environment.NewLine
                    End If

                    If ai.ImmediateAttributs IsNot Nothing AndAlso ai.ImmediateAttributs.Length > 0 Then
                        'Aggiungo le descrizioni
                        For y As Integer = 0 To ai.ImmediateAttributs.Length - 1

                            ' Attributes of type "D" are reformatted from the value's first six
                            ' characters. For example, "201905" becomes "05/2019". A value shorter
                            ' than six characters makes Substring throw, which ends the batch.
                            If ai.ImmediateAttributs(y).AttrType = "D" Then
                                Dim sChiave As String = ai.ImmediateAttributs(y).AttrName
                                Dim sValore As String = String.Format("{0}/{1}", ai.ImmediateAttributs(y).AttrValue.Substring(4, 2), ai.ImmediateAttributs(y).AttrValue.Substring(0, 4))
                                sChiave = sChiave.ToLower
                                ' For example, "Da anno" is lowercased to "da anno", replaced with
                                ' "dal" and then capitalised to "Dal".
                                sChiave = sChiave.Replace("da anno", "dal").Replace("a anno", "al")
                                ' An empty attribute name makes Substring(0, 1) throw here.
                                sChiave = sChiave.Substring(0, 1).ToUpper & sChiave.Substring(1, sChiave.Length - 1)
                                controllaChiave(sChiave, sChiavi, bAggiungiCriterio)
                                If bAggiungiCriterio Then aggiungiCriterio(sChiave, sValore, 0, criteri, False)
                                sDescrizione &= String.Format("{0} = {1}{2}", sChiave, sValore, Environment.NewLine)
                            Else
                                Dim sChiave As String = ai.ImmediateAttributs(y).AttrName
                                controllaChiave(sChiave, sChiavi, bAggiungiCriterio)
                                If bAggiungiCriterio Then aggiungiCriterio(sChiave, ai.ImmediateAttributs(y).AttrValue, 0, criteri, False)
                                sDescrizione &= String.Format("{0} = {1}{2}", sChiave, ai.ImmediateAttributs(y).AttrValue, Environment.NewLine)
                            End If
                        Next
                    End If
                    ' Trim removes the trailing newline left by the last "key = value" line.
                    sDescrizione = sDescrizione.Trim

                    Dim sThumbDocId As String = ""
                    ' One extra service call is made per article to fetch its thumbnail.
                    Dim imgDocumentIds As ParamThumbnailByArticleId = New ParamThumbnailByArticleId()
                    imgDocumentIds.ArticleId = New Nullable(Of Integer)() {CInt(ai.AssignedArticle.ArticleId)}

                    checkservice(ul)
                    Dim imgDocumentIds2 As List(Of A4ThumbnailByArticleId) = tds.GetDirectArticlesByIds6(imgDocumentIds)

                    If imgDocumentIds2 IsNot Nothing AndAlso imgDocumentIds2.Count > 0 Then
                        ' Only the first thumbnail's ThumbDocId is used to build the image
                        ' address. The address stays empty when no thumbnail is returned.
                        sThumbDocId = String.Format("https://webservice.tecalliance.services/pegasus-3-0/documents/125/{0}/{1}", imgDocumentIds2(0).ThumbDocId, "1")
                    End If

                    ' The price defaults to "0,00". Otherwise CDbl parses PriceA4A with the
                    ' current culture, and the "##,##0.00" pattern prints the culture's group and
                    ' decimal separators.
                    Dim sPrezzo As String = "0,00"
                    If ai.AssignedArticle.PriceA4A <> "" Then sPrezzo = CDbl(ai.AssignedArticle.PriceA4A).ToString("##,##0.00")
                    Dim rd = New P_RicambiDettaglio_Server With {
                                                               .articleId = ai.AssignedArticle.ArticleId,
                                                               .articleLinkId = artNumb.ArticleLinkId,
                                                               .articleName = artNumb.GenericArticleName,
                                                               .articleNumber = artNumb.ArticleNo,
                                                               .shortCode = ai.AssignedArticle.SingleCodeA4A,
                                                               .descAggiuntiva = sDescrizione,
                                                               .imgArt = sThumbDocId,
                                                               .imgStato = sStato,
                                                               .prezzo = sPrezzo,
                                                               .tempario = temparioPass,
                                                               .stato = ai.AssignedArticle.ArticleStateName}
                    ' Each row is appended to both lists in the same order.
                    _listaDettagliAM.Add(rd)
                    _listaDettagliAM_Back.Add(rd)
                    ' bIsExpanded is set only when at least one row is added. It keeps its
                    ' previous value when a batch yields nothing.
                    bIsExpanded = True
                Next
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' sChiavi records every key already used by the current article, together with its occurrence
    ''' number. The first use keeps the key and sets bAggiungiCriterio to True. A repeated key is
    ''' renamed with a suffix and does not feed the criteria. For example, a second "Colore" becomes
    ''' "Colore 2", and a third becomes "Colore 3".
    ''' </summary>
    Private Sub controllaChiave(ByRef sChiave As String, ByRef sChiavi As List(Of String()), ByRef bAggiungiCriterio As Boolean)
        bAggiungiCriterio = True
        Dim sChiaveCerca As String = sChiave

        Dim iIndice As Integer = 0
        If sChiavi.Count > 0 Then
            Dim oChiavi As New List(Of String())
            ' Matching uses the unsuffixed key, so every occurrence of the same attribute name
            ' counts toward one running index.
            oChiavi.AddRange(From s In sChiavi Where s(0) = sChiaveCerca Select s)
            If oChiavi.Count > 0 Then iIndice = oChiavi.Select(Function(a) CInt(a(1))).Max
        End If
        Dim sIndice = (iIndice + 1).ToString

        ' The stored entry keeps the original key and the new index. The next lookup's Max
        ' therefore sees 1, 2, 3 and so on for that name.
        Dim s1 As String() = {sChiave, sIndice}
        sChiavi.Add(s1)
        ' Only the first occurrence of a key contributes to the criteria. Later ones appear in the
        ' description with their suffix.
        If iIndice > 0 Then
            bAggiungiCriterio = False
            sChiave = sChiave & " " & sIndice
        End If
    End Sub

    ''' <summary>
    ''' Merges one key/value into the criteria list. An existing key gains the value only if it is
    ''' not already present. A new key is added with a one-value list. For example, adding
    ''' "Dal"/"05/2019" twice leaves a single value.
    ''' </summary>
    Private Sub aggiungiCriterio(sChiave As String, sValore As String, dWidthValore As Double, ByRef criteri As List(Of criterio), Optional bOrdina As Boolean = False)

        Dim criterio As criterio = criteri.FirstOrDefault(Function(f) f.Key = sChiave)
        If criterio IsNot Nothing Then
            ' Covers a criterio whose Value list was never created.
            If criterio.Value Is Nothing Then criterio.Value = New List(Of String)
            If Not criterio.Value.Contains(sValore) Then
                criterio.Value.Add(sValore)
                ' Sorting is by string order, so "10" comes before "9". Every call in this class
                ' passes False.
                If bOrdina Then criterio.Value = (From dMax In criterio.Value
                                             Order By dMax).ToList
            End If
        Else
            criterio = New criterio
            criterio.Key = sChiave
            criterio.Value = New List(Of String)
            criterio.Value.Add(sValore)
            criteri.Add(criterio)
        End If

    End Sub


#End Region


#Region "Comparative"

    ''' <summary>
    ''' Requests a single article with OE numbers and copies each result into the _SL types. Any
    ''' failure is caught and returns the list built so far, which may be empty.
    ''' </summary>
    <Invoke(HasSideEffects:=True)>
    Public Function GetComparative(lArticleId As Long, ul As utente_loggato) As List(Of A4DirectArticlesByIds2_SL)
        Dim lRes As List(Of A4DirectArticlesByIds2_SL) = New List(Of A4DirectArticlesByIds2_SL)

        Try
            Dim paramDirectArticlesByIds = New ParamDirectArticlesByIds2()
            ' An id beyond the Integer range makes CInt throw, so the method returns an empty
            ' list.
            paramDirectArticlesByIds.ArticleId = New Nullable(Of Integer)() {CInt(lArticleId)}
            paramDirectArticlesByIds.Attributs = False
            paramDirectArticlesByIds.Documents = False
            paramDirectArticlesByIds.DocumentsData = False
            paramDirectArticlesByIds.EanNumbers = False
            paramDirectArticlesByIds.ImmediateAttributs = False
            paramDirectArticlesByIds.ImmediateInfo = False
            paramDirectArticlesByIds.MainArticles = False
            paramDirectArticlesByIds.NormalAustauschPrice = False
            ' OeNumbers is the only detail flag set.
            paramDirectArticlesByIds.OeNumbers = True
            paramDirectArticlesByIds.PriceDate = Nothing
            paramDirectArticlesByIds.Prices = False
            paramDirectArticlesByIds.ReplacedByNumbers = False
            paramDirectArticlesByIds.ReplacedNumbers = False
            paramDirectArticlesByIds.UsageNumbers = False


            checkservice(ul)
            Dim lSearch As List(Of A4DirectArticlesByIds2) = tds.GetDirectArticlesByIds6(paramDirectArticlesByIds)

            If lSearch IsNot Nothing AndAlso lSearch.Count > 0 Then
                For Each a As A4DirectArticlesByIds2 In lSearch
                    ' Fields of the same type are assigned directly. ImmediateAttributs and
                    ' NormalAustauschPrice need their element types converted, which is done
                    ' below.
                    Dim a2 As A4DirectArticlesByIds2_SL = New A4DirectArticlesByIds2_SL With {
                                        .ArticleAttributes = a.ArticleAttributes,
                                        .ArticleDocuments = a.ArticleDocuments,
                                        .ArticleInfo = a.ArticleInfo,
                                        .ArticlePrices = a.ArticlePrices,
                                        .AssignedArticle = a.AssignedArticle,
                                        .DirectArticle = a.DirectArticle,
                                        .DocumentData = a.DocumentData,
                                        .EanNumber = a.EanNumber,
                                        .ImmediateInfo = a.ImmediateInfo,
                                        .MainArticle = a.MainArticle,
                                        .OenNumbers = a.OenNumbers,
                                        .ReplacedByNumber = a.ReplacedByNumber,
                                        .ReplacedNumber = a.ReplacedNumber,
                                        .UsageNumbers = a.UsageNumbers}

                    Dim lIA As New List(Of A4ImmediateAttributs_SL)
                    If a.ImmediateAttributs IsNot Nothing AndAlso a.ImmediateAttributs.Count > 0 Then
                        For Each iaa As A4ImmediateAttributs In a.ImmediateAttributs
                            Dim x As New A4ImmediateAttributs_SL
                            x.AttrBlockNo = iaa.AttrBlockNo
                            x.AttrId = iaa.AttrId
                            x.AttrIsConditional = iaa.AttrIsConditional
                            x.AttrIsInterval = iaa.AttrIsInterval
                            x.AttrName = iaa.AttrName
                            x.AttrShortName = iaa.AttrShortName
                            x.AttrSuccessorId = iaa.AttrSuccessorId
                            x.AttrType = iaa.AttrType
                            x.AttrUnit = iaa.AttrUnit
                            x.AttrValue = iaa.AttrValue
                            x.AttrValueId = iaa.AttrValueId
                            lIA.Add(x)
                        Next
                    End If
                    ' This is always a non-null array, empty when the source had no attributes.
                    a2.ImmediateAttributs = lIA.ToArray()

                    Dim lNA As New List(Of A4NormalAustausch_SL)
                    If a.NormalAustauschPrice IsNot Nothing AndAlso a.NormalAustauschPrice.Count > 0 Then
                        For Each iaa As A4NormalAustausch In a.NormalAustauschPrice
                            Dim x As New A4NormalAustausch_SL
                            x.Currency = iaa.Currency
                            x.Discount = iaa.Discount
                            x.HasLessDiscount = iaa.HasLessDiscount
                            x.Price = iaa.Price
                            x.PriceTypeId = iaa.PriceTypeId
                            x.PriceTypeName = iaa.PriceTypeName
                            x.PriceUnitId = iaa.PriceUnitId
                            x.PriceUnitName = iaa.PriceUnitName
                            x.QuantityUnitId = iaa.QuantityUnitId
                            x.QuantityUnitName = iaa.QuantityUnitName
                            x.ValidDateFrom = iaa.ValidDateFrom
                            x.ValidDateTo = iaa.ValidDateTo


                            lNA.Add(x)
                        Next
                    End If
                    ' As with the attributes, an empty array is assigned when there are no
                    ' exchange prices.
                    a2.NormalAustauschPrice = lNA.ToArray()

                    lRes.Add(a2)
                Next
            End If

        Catch ex As Exception
        End Try
        Return lRes

    End Function



#End Region


#Region "Dettagli Lente"

    ''' <summary>
    ''' Collects two independent results for one article: its full assigned-article details in
    ''' R_Lista1, and the targets it is linked to in R_Lista2. Each service call has its own Try, so
    ''' a failure in the first still lets the second run.
    ''' </summary>
    <Invoke(HasSideEffects:=True)>
    Public Function GetDettagliLente(ArticleIdPass As Long, ArticleLinkIdPass As Long, CarIdPass As String, ManuIDPass As String,
                     ModIdPass As String, BrandNoPass As String, ul As utente_loggato) As R_GetDettagliLente
        Dim R_Lente As R_GetDettagliLente = New R_GetDettagliLente


        Try
            Dim paramAssIds2 As ParamAssignedArticlesByIds2 = New ParamAssignedArticlesByIds2()

            ' The request carries exactly one id pair, built from the passed article id and link
            ' id.
            Dim l_a_Id_Pair(0) As A4ArticleIdsPairs
            l_a_Id_Pair(0) = New A4ArticleIdsPairs
            l_a_Id_Pair(0).ArticleId = ArticleIdPass
            l_a_Id_Pair(0).ArticleLinkId = ArticleLinkIdPass
            paramAssIds2.ArticleIdPair = l_a_Id_Pair
            ' Every detail flag is True, unlike the list search, which asks only for immediate
            ' attributes.
            paramAssIds2.Attributs = True
            paramAssIds2.Documents = True
            paramAssIds2.DocumentsData = True
            paramAssIds2.EanNumbers = True
            paramAssIds2.ImmediateAttributs = True
            paramAssIds2.ImmediateInfo = True
            paramAssIds2.LinkingTargetId = CLng(CarIdPass)
            paramAssIds2.LinkingTargetType = "P"
            paramAssIds2.MainArticles = True
            paramAssIds2.ManuId = CLng(ManuIDPass)
            paramAssIds2.ModId = CLng(ModIdPass)
            paramAssIds2.NormalAustauschPrice = True
            paramAssIds2.OeNumbers = True
            paramAssIds2.PriceDate = Nothing
            paramAssIds2.Prices = True
            paramAssIds2.ReplacedByNumbers = True
            paramAssIds2.ReplacedNumbers = True
            paramAssIds2.UsageNumbers = True
            paramAssIds2.BrandNo = BrandNoPass

            checkservice(ul)
            Dim impiantoArt As List(Of A4AssignedArticlesByIds2) = tds.GetAssignedArticlesByIds6(paramAssIds2)

            If impiantoArt IsNot Nothing AndAlso impiantoArt.Count > 0 Then
                ' carico le informazioni dell'articolo
                For Each ai As A4AssignedArticlesByIds2 In impiantoArt
                    ' Only documents, the assigned article, EAN numbers and usage numbers are
                    ' copied into the client type. The other requested details are not passed on.
                    R_Lente.R_Lista1.Add(New A4AssignedArticlesByIds2_SL() With {
                        .ArticleDocuments = ai.ArticleDocuments,
                        .AssignedArticle = ai.AssignedArticle,
                        .EanNumber = ai.EanNumber,
                        .UsageNumbers = ai.UsageNumbers})

                Next
            End If

        Catch ex As Exception
        End Try

        'altro WS
        Try
            ' This second lookup uses only the article id, independent of the vehicle ids used
            ' above.
            Dim paramArt As ParamArticleLinkedAllLinkingTarget2 = New ParamArticleLinkedAllLinkingTarget2()
            paramArt.articleId = ArticleIdPass
            ' Target id and manufacturer id are both zero, and the type is "P".
            paramArt.linkingTargetId = 0
            paramArt.linkingTargetManuId = 0
            paramArt.linkingTargetType = "P"

            checkservice(ul)
            Dim lltargetlistaPN As List(Of A4ArticleLinkedAllLinkingTarget) = tds.GetArticleLinkedAllLinkingTarget3(paramArt)

            ' A null result leaves R_Lista2 as it was, and an empty result adds nothing.
            If lltargetlistaPN IsNot Nothing Then
                For Each lt1 As A4ArticleLinkedAllLinkingTarget In lltargetlistaPN
                    R_Lente.R_Lista2.Add(lt1)
                Next
            End If

        Catch ex As Exception

        End Try

        ' R_Lente is returned even when both calls failed, carrying whatever each list received.
        Return R_Lente
    End Function


#End Region

End Class
