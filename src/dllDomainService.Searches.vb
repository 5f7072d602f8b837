' Exposes article, vehicle, engine-code and category searches of the domain service. Most public
' methods fill a parameter object, call checkservice(ul), send the request to tds, and reshape the
' returned lists into the type the caller receives; the price lookups go to A4TecdocService2
' instead. Article lists of other shapes, such as part lists, accessories and filtered number
' searches, are first rewritten as A4ArticleDirectSearchAll so that caricaDati can fill every
' ArticoliRD result the same way. Requests that carry many ids are split into batches of 25, and
' each batch's results are appended to one shared list. Exceptions are caught inside each method,
' so the caller gets whatever was filled before the failure, and some methods also set a messaggio
' text. Country settings come from the class fields _CountryGroupFlag, _CountryUserSetting and
' _CountriesCarSelection.
Imports System.ServiceModel.DomainServices.Hosting
Imports System.ServiceModel.DomainServices.Server
Imports System.Web.Hosting
Imports System.Web.Configuration
Imports A4Library

Imports System.Resources


Partial Public Class dllDomainService
    Inherits DomainService


#Region "ricerca Lente"

    ''' <summary>
    ''' Builds a two-part result: R_Lista1 comes from a lookup of the articles in lIdsPass, and
    ''' R_Lista2 from the linking targets of ArticleIdPass. The two lookups sit in separate Try
    ''' blocks, so a failure in the first still lets the second run.
    ''' </summary>
    <Invoke(HasSideEffects:=True)> _
    Public Function GetDettagliLenteDG(ByVal ArticleIdPass As Int64, lIdsPass As Int64(), ul As utente_loggato) As R_GetDettagliLente

        Dim objRis As New R_GetDettagliLente

        Try
            'creo i parametri x chiamare GetDirectArticlesByIds6
            Dim objParametriDirectById2 As New ParamDirectArticlesByIds2
            ' Each Int64 id is narrowed with CInt. An id outside the Int32 range throws
            ' OverflowException, which the Catch below swallows, leaving R_Lista1 empty. A Nothing
            ' array is passed on as Nothing.
            objParametriDirectById2.ArticleId = If(lIdsPass Is Nothing, Nothing, lIdsPass.Select(Function(id) New Integer?(CInt(id))).ToArray())
            ' Every detail flag is switched on and PriceDate is left unset, so a single request
            ' asks for attributes, documents, numbers and prices at once.
            objParametriDirectById2.Attributs = True
            objParametriDirectById2.Documents = True
            objParametriDirectById2.DocumentsData = True
            objParametriDirectById2.EanNumbers = True
            objParametriDirectById2.ImmediateAttributs = True
            objParametriDirectById2.ImmediateInfo = True
            objParametriDirectById2.MainArticles = True
            objParametriDirectById2.NormalAustauschPrice = True
            objParametriDirectById2.OeNumbers = True
            objParametriDirectById2.PriceDate = Nothing
            objParametriDirectById2.Prices = True
            objParametriDirectById2.ReplacedByNumbers = True
            objParametriDirectById2.ReplacedNumbers = True
            objParametriDirectById2.UsageNumbers = True

            'carico gli articoli per id
            checkservice(ul)
            ' checkservice(ul) runs right before this request and again before every later tds
            ' call in this file.
            Dim loDirectArticlesById As List(Of A4DirectArticlesByIds2) = tds.GetDirectArticlesByIds6(objParametriDirectById2)


            ' A Nothing or empty response skips the mapping and leaves R_Lista1 as
            ' R_GetDettagliLente created it.
            If Not (loDirectArticlesById Is Nothing) AndAlso loDirectArticlesById.Any Then
                Dim loAssignedArticlesByIds As List(Of A4AssignedArticlesByIds2) = New List(Of A4AssignedArticlesByIds2)()

                ' Each direct article is copied field by field into the assigned-article shape.
                ' Packing unit and quantity are read from DirectArticle, so a Nothing
                ' DirectArticle throws and abandons the whole first block.
                For Each objDirectArticlesById As A4DirectArticlesByIds2 In loDirectArticlesById

                    'creo l'oggetto A4AssignedArticlesByIds2
                    Dim loAssignedArticlesById As A4AssignedArticlesByIds2 = New A4AssignedArticlesByIds2()
                    loAssignedArticlesById.ArticleAttributes = objDirectArticlesById.ArticleAttributes
                    loAssignedArticlesById.ArticleDocuments = objDirectArticlesById.ArticleDocuments
                    loAssignedArticlesById.ArticleInfo = objDirectArticlesById.ArticleInfo
                    loAssignedArticlesById.ArticlePrices = objDirectArticlesById.ArticlePrices
                    loAssignedArticlesById.DocumentData = objDirectArticlesById.DocumentData
                    loAssignedArticlesById.EanNumber = objDirectArticlesById.EanNumber
                    loAssignedArticlesById.ImmediateAttributs = objDirectArticlesById.ImmediateAttributs
                    loAssignedArticlesById.ImmediateInfo = objDirectArticlesById.ImmediateInfo
                    loAssignedArticlesById.MainArticle = objDirectArticlesById.MainArticle
                    loAssignedArticlesById.NormalAustauschPrice = objDirectArticlesById.NormalAustauschPrice
                    loAssignedArticlesById.OenNumbers = objDirectArticlesById.OenNumbers
                    loAssignedArticlesById.ReplacedByNumber = objDirectArticlesById.ReplacedByNumber
                    loAssignedArticlesById.ReplacedNumber = objDirectArticlesById.ReplacedNumber
                    loAssignedArticlesById.UsageNumbers = objDirectArticlesById.UsageNumbers
                    loAssignedArticlesById.AssignedArticle = New A4AssignedArticleSearch()
                    loAssignedArticlesById.AssignedArticle.PackingUnit = objDirectArticlesById.DirectArticle.PackingUnit
                    loAssignedArticlesById.AssignedArticle.QuantityPerPackingUnit = objDirectArticlesById.DirectArticle.QuantityPerPackingUnit
                    loAssignedArticlesByIds.Add(loAssignedArticlesById)

                Next


                If Not (loAssignedArticlesByIds Is Nothing) AndAlso loAssignedArticlesByIds.Count > 0 Then

                    For Each objDirById2 In loAssignedArticlesByIds

                        ' Only four of the copied fields reach R_Lista1: documents, the assigned
                        ' article, the EAN number and the usage numbers.
                        objRis.R_Lista1.Add(New A4AssignedArticlesByIds2_SL() With {.ArticleDocuments = objDirById2.ArticleDocuments, .AssignedArticle = objDirById2.AssignedArticle, .EanNumber = objDirById2.EanNumber, .UsageNumbers = objDirById2.UsageNumbers})

                    Next
                End If

            End If

        Catch ex As Exception

        End Try

        Try
            Dim loParamArticleLinkedAllLinkingById As ParamArticleLinkedAllLinkingTarget2
            loParamArticleLinkedAllLinkingById = New ParamArticleLinkedAllLinkingTarget2()
            ' Both linking target ids are fixed at 0 and the type at "P". Each returned entry is
            ' added to R_Lista2 unchanged.
            loParamArticleLinkedAllLinkingById.articleId = ArticleIdPass
            loParamArticleLinkedAllLinkingById.linkingTargetId = New Nullable(Of Long)(0)
            loParamArticleLinkedAllLinkingById.linkingTargetManuId = New Nullable(Of Long)(0)
            loParamArticleLinkedAllLinkingById.linkingTargetType = "P"

            checkservice(ul)
            Dim aLinkingTarget As System.Collections.Generic.List(Of A4ArticleLinkedAllLinkingTarget) = tds.GetArticleLinkedAllLinkingTarget3(loParamArticleLinkedAllLinkingById)
            If Not (aLinkingTarget Is Nothing) Then

                For Each objLinkt As A4ArticleLinkedAllLinkingTarget In aLinkingTarget

                    objRis.R_Lista2.Add(objLinkt)

                Next

            End If
        Catch ex As Exception

        End Try

        Return objRis

    End Function

#End Region

#Region "Ricerca veloce"
    ''' <summary>
    ''' Prices a single direct article number by wrapping it in a one-element array. There is no
    ''' checkservice call here, and any exception makes the method return Nothing.
    ''' </summary>
    <Invoke(HasSideEffects:=True)> _
    Public Function GetArticoliConPrezzo(articleNumberPass As String) As net.belrelix.functions.SingleComponentPrice()
        Dim aRis As net.belrelix.functions.SingleComponentPrice() = Nothing
        Try
            aRis = A4TecdocService2.GetComponentsPrices(TypesOfComponentPrice.directarticle, New String() {articleNumberPass}, Nothing)
        Catch ex As Exception

        End Try
        Return aRis
    End Function
    ''' <summary>
    ''' permette di effettuare una ricerca diretta
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Invoke(HasSideEffects:=True)> _
    Public Function GetArticoliRicercaDiretta(ByVal articleNumberPass As String, ByVal iNumberType As Integer, ByVal temparioPass As String, articleStates As Dictionary(Of Long, String), sDocsFromTecdoc As String, sPathImages As String, sImgForn As List(Of String), ul As utente_loggato) As ArticoliRD
        Dim objRis As New ArticoliRD
        ' Runs a non-exact number search with SortType 1 and hands the raw list to caricaDati,
        ' which fills objRis. A failure in either step returns objRis as far as it got.
        Try
            Dim oParameters As ParamArticleSearchAll = New ParamArticleSearchAll()
            oParameters.ArticleNumber = articleNumberPass
            oParameters.NumberType = iNumberType
            oParameters.SearchExact = False
            oParameters.SortType = 1
            checkservice(ul)
            Dim aArticleSearch As List(Of A4ArticleDirectSearchAll) = tds.GetArticleDirectSearchAllNumbersWithState(oParameters)

            caricaDati(aArticleSearch, objRis, temparioPass, articleStates, sDocsFromTecdoc, sPathImages, sImgForn, ul)

        Catch ex As Exception

        End Try
        Return objRis

    End Function

    ''' <summary>
    ''' permette di caricare gli articoli componenti
    ''' </summary>
    ''' <param name="lArticleIdPass"></param>
    ''' <param name="temparioPass"></param>
    ''' <param name="articleStates"></param>
    ''' <param name="sDocsFromTecdoc"></param>
    ''' <param name="sPathImages"></param>
    ''' <param name="sImgForn"></param>
    ''' <param name="ul"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Invoke(HasSideEffects:=True)> _
    Public Function GetArticoliComponenti(lArticleIdPass As Int64, ByVal temparioPass As String, articleStates As Dictionary(Of Long, String), sDocsFromTecdoc As String, sPathImages As String, sImgForn As List(Of String), ul As utente_loggato) As ArticoliRD
        Dim objRis As New ArticoliRD

        Try
            Dim myParameters As ParamArticlePartList2 = New ParamArticlePartList2()
            myParameters.articleId = lArticleIdPass
            checkservice(ul)
            Dim aArticlePartList As List(Of A4ArticlePartList) = tds.GetArticlePartList(myParameters)
            ' The part list of lArticleIdPass is rewritten into A4ArticleDirectSearchAll entries
            ' so that it can go through caricaDati like a number-search result. An empty list
            ' leaves objRis as created.
            If Not (aArticlePartList Is Nothing) AndAlso aArticlePartList.Count > 0 Then
                Dim loTemp As New List(Of A4ArticleDirectSearchAll)
                For Each oParList As A4ArticlePartList In aArticlePartList


                    ' Only id, name, number, brand and generic article id are filled; the other
                    ' fields keep their defaults. A value that Convert.ToInt64 cannot convert
                    ' throws, and caricaDati is then never reached.
                    Dim objT As New A4ArticleDirectSearchAll
                    objT.ArticleId = Convert.ToInt64(oParList.partArticleId)
                    objT.ArticleName = oParList.articleName
                    objT.ArticleNo = oParList.articleNo
                    objT.BrandName = oParList.brandName
                    objT.BrandNo = Convert.ToInt64(oParList.brandNo)
                    objT.GenericArticleId = Convert.ToInt64(oParList.genericArticleId)
                    loTemp.Add(objT)

                Next

                caricaDati(loTemp, objRis, temparioPass, articleStates, sDocsFromTecdoc, sPathImages, sImgForn, ul)

            End If


        Catch ex As Exception

        End Try
        Return objRis

    End Function
    ''' <summary>
    ''' permette di caricare gli articoli accessori
    ''' </summary>
    ''' <param name="lArticleIdPass"></param>
    ''' <param name="temparioPass"></param>
    ''' <param name="articleStates"></param>
    ''' <param name="sDocsFromTecdoc"></param>
    ''' <param name="sPathImages"></param>
    ''' <param name="sImgForn"></param>
    ''' <param name="ul"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Invoke(HasSideEffects:=True)> _
    Public Function GetArticoliAccessori(lArticleIdPass As Int64, ByVal temparioPass As String, articleStates As Dictionary(Of Long, String), sDocsFromTecdoc As String, sPathImages As String, sImgForn As List(Of String), ul As utente_loggato) As ArticoliRD
        Dim objRis As New ArticoliRD
        Try

            Dim oParame As ParamAccessoryList4 = New ParamAccessoryList4()
            oParame.articleId = lArticleIdPass
            ' Accessories are requested with linking target type "U", while the vehicle-link
            ' lookups in this file use "P".
            oParame.linkingTargetType = "U"
            checkservice(ul)
            Dim listAccessory As List(Of A4ArticleAccessoryList4) = tds.GetArticleAccessoryList4(oParame)

            If Not (listAccessory Is Nothing) AndAlso listAccessory.Count > 0 Then
                Dim lTemporanea As List(Of A4ArticleDirectSearchAll) = New List(Of A4ArticleDirectSearchAll)()
                For Each oAcc As A4ArticleAccessoryList4 In listAccessory

                    Dim objT As New A4ArticleDirectSearchAll
                    ' All fields come from accessoryDetails. A Nothing accessoryDetails on any
                    ' entry throws and stops the conversion before caricaDati.
                    objT.ArticleId = Convert.ToInt64(oAcc.accessoryDetails.accessoryArticleId)


                    objT.ArticleName = oAcc.accessoryDetails.articleName
                    objT.ArticleNo = oAcc.accessoryDetails.articleNo
                    objT.BrandName = oAcc.accessoryDetails.brandName
                    objT.BrandNo = Convert.ToInt64(oAcc.accessoryDetails.brandNo)
                    objT.GenericArticleId = Convert.ToInt64(oAcc.accessoryDetails.genericArticleId)
                    lTemporanea.Add(objT)

                Next

                caricaDati(lTemporanea, objRis, temparioPass, articleStates, sDocsFromTecdoc, sPathImages, sImgForn, ul)
            End If



        Catch ex As Exception

        End Try

        Return objRis

    End Function


    ''' <summary>
    ''' Resolves the links in lIntermedia_Veicoli for lArticleId in batches of 25. Each batch goes
    ''' through aggiungiGruppo, which appends its results to lDefinitiva.
    ''' </summary>
    <Invoke(HasSideEffects:=True)> _
    Public Function GetVeicoliLente(lArticleId As Int64, lIntermedia_Veicoli As List(Of A4ArticleLinkedAllLinkingTarget), ul As utente_loggato) As List(Of A4ArticleLinkedAllLinkingTargetsByIds)


        Dim lDefinitiva As New List(Of A4ArticleLinkedAllLinkingTargetsByIds)

        Try

            ' A Nothing list throws here, and the method returns an empty list.
            Dim lIntermedia As Integer = lIntermedia_Veicoli.Count
            ' Math.Floor yields a Double, which is narrowed to Integer, and the loop runs
            ' iTotGruppi + 1 times. For 60 links iTotGruppi is 2, giving batches 0 to 25, 25 to 50
            ' and 50 to 60. For exactly 50 links the third pass has lPartenza = lArrivo = 50 and
            ' sends an empty batch.
            Dim iTotGruppi As Integer = Math.Floor(lIntermedia / 25)

            For i = 0 To iTotGruppi

                Dim lPartenza As Integer = i * 25
                Dim lArrivo As Integer = 0

                ' The end index is clamped to the list size so that GetRange never reads past the
                ' end.
                If ((i + 1) * 25) > lIntermedia Then

                    lArrivo = lIntermedia

                Else

                    lArrivo = (i + 1) * 25

                End If

                Dim lTemporanea As List(Of A4ArticleLinkedAllLinkingTarget) = lIntermedia_Veicoli.GetRange(lPartenza, lArrivo - lPartenza)

                ' aggiungiGruppo has no Catch of its own, so an exception in one batch ends the
                ' loop here. Batches already appended stay in lDefinitiva.
                aggiungiGruppo(lArticleId, lTemporanea, lDefinitiva, ul)
            Next
        Catch ex As Exception

        End Try

        Return lDefinitiva
    End Function

    ''' <summary>
    ''' Prices all the OE numbers in ls in one call. A Nothing ls throws at ToArray, and the method
    ''' then returns Nothing.
    ''' </summary>
    <Invoke(HasSideEffects:=True)> _
    Public Function GetComparativeOE(ls As List(Of String)) As net.belrelix.functions.SingleComponentPrice()
        Dim aRis As net.belrelix.functions.SingleComponentPrice() = Nothing
        Try
            aRis = A4TecdocService2.GetComponentsPrices(TypesOfComponentPrice.numberoe, ls.ToArray(), Nothing)
        Catch ex As Exception

        End Try
        Return aRis
    End Function


    ''' <summary>
    ''' Runs the same non-exact number search as GetArticoliRicercaDiretta, but only hits of one
    ''' generic article go on to caricaDati.
    ''' </summary>
    <Invoke(HasSideEffects:=True)> _
    Public Function GetComparativeAM(ByVal articleNumberPass As String, iNumberTypePass As Integer, lGenericArticleId As Int64, ByVal temparioPass As String, articleStates As Dictionary(Of Long, String), sDocsFromTecdoc As String, sPathImages As String, sImgForn As List(Of String), ul As utente_loggato) As ArticoliRD

        Dim objRis As New ArticoliRD


        Try
            Dim oParameters As ParamArticleSearchAll = New ParamArticleSearchAll()
            oParameters.ArticleNumber = articleNumberPass
            oParameters.NumberType = iNumberTypePass
            oParameters.SearchExact = False
            oParameters.SortType = 1
            checkservice(ul)
            Dim aArticleSearch As List(Of A4ArticleDirectSearchAll) = tds.GetArticleDirectSearchAllNumbersWithState(oParameters)


            If Not (aArticleSearch Is Nothing) AndAlso aArticleSearch.Count > 0 Then
                Dim aTemp As New List(Of A4ArticleDirectSearchAll)
                ' For hits with generic ids 10, 10 and 42 and lGenericArticleId 10, aTemp holds
                ' the first two. When nothing matches, objRis is returned unfilled.
                aTemp.AddRange(From a As A4ArticleDirectSearchAll In aArticleSearch Where a.GenericArticleId = lGenericArticleId Select a)

                If Not (aTemp Is Nothing) AndAlso aTemp.Count > 0 Then
                    caricaDati(aTemp, objRis, temparioPass, articleStates, sDocsFromTecdoc, sPathImages, sImgForn, ul)
                End If
            End If


        Catch ex As Exception

        End Try


        Return objRis

    End Function


    ''' <summary>
    ''' Returns category nodes for car lCarID: optionally the full tree first, then the nodes that
    ''' match the search text. messaggio is the only failure signal; it is set on an empty full tree
    ''' or on any exception.
    ''' </summary>
    <Invoke(HasSideEffects:=True)> _
    Public Function GetListaCategoriePerRicerca(sTestoDaTrovare As String, lCarID As String, controllaAllCat As Boolean, ul As utente_loggato) As listeCategorie


        Dim objRis As New listeCategorie


        Try
            Dim myParameters As ParamChildNodesPattern = Nothing

            ' With controllaAllCat the full tree is loaded with an empty pattern. Because
            ' convertToA4ChildNodesPatternSL never returns Nothing, it is a zero count that marks
            ' the service as unavailable.
            If controllaAllCat Then

                myParameters = New ParamChildNodesPattern()
                myParameters.LinkingTargetId = lCarID
                myParameters.LinkingTargetType = "P"
                myParameters.SearchPattern = "" 'lascio vuoto

                checkservice(ul)
                objRis.lCatIniziali = convertToA4ChildNodesPatternSL(tds.GetChildNodesPattern(myParameters))

                If (objRis.lCatIniziali Is Nothing) OrElse objRis.lCatIniziali.Count = 0 Then
                    objRis.messaggio = "Servizio non disponibile!"
                End If

            End If

            ' The pattern search runs only when no message was set above, so an empty full tree
            ' stops it.
            If objRis.messaggio = "" Then
                ' Spaces are removed before matching, so "filtro olio" becomes "filtroolio". A
                ' Nothing sTestoDaTrovare throws and ends in the Catch with the unavailable
                ' message.
                Dim sTerm = sTestoDaTrovare.Replace(" ", "")
                ' The parameter object from the first request is reused when it exists; all three
                ' fields are set again either way.
                If myParameters Is Nothing Then
                    myParameters = New ParamChildNodesPattern()
                End If

                myParameters.LinkingTargetId = lCarID
                myParameters.LinkingTargetType = "P"
                myParameters.SearchPattern = sTerm
                checkservice(ul)
                objRis.lSearch_Tecdoc = convertToA4ChildNodesPatternSL(tds.GetChildNodesPattern(myParameters))
            End If

        Catch ex As Exception
            objRis.messaggio = "Servizio non disponibile!"
        End Try


        Return objRis

    End Function

    ''' <summary>
    ''' Searches engine codes by partial match for a maker and car type. A single hit goes straight
    ''' to the vehicle list for that engine, while several hits are returned in listaCodiciMotore
    ''' for the caller to choose from.
    ''' </summary>
    <Invoke(HasSideEffects:=True)> _
    Public Function GetCodiciMotore(ByVal sCerca As String, sCarType As String, sCountriesCarSelection As String, lManuID As String, ul As utente_loggato) As listaAllestimentiDaCodiceMotore

        Dim myRis As New listaAllestimentiDaCodiceMotore


        Try


            Dim oParameters As ParamMotorsByCarTypeManuIdTerm = New ParamMotorsByCarTypeManuIdTerm()
            oParameters.CarType = sCarType
            oParameters.CountriesCarSelection = sCountriesCarSelection
            ' CountriesCarSelection here comes from the argument, while GetCodiciMotore2 takes it
            ' from the _CountriesCarSelection field.
            oParameters.CountryGroupFlag = _CountryGroupFlag
            oParameters.ManuId = lManuID
            oParameters.MotorCode = sCerca
            oParameters.SearchExact = False

            checkservice(ul)
            Dim lMotori As List(Of A4MotorsByCarTypeManuIdTerm) = tds.GetMotorsByCarTypeManuIdTerm2(oParameters)

            If (lMotori Is Nothing) OrElse lMotori.Count = 0 Then
                myRis.messaggio = "Nessun risultato trovato!"
            Else
                ' With exactly one motor the whole result is replaced by GetCodiciMotore2's
                ' result. Its messaggio or listaAllestimenti is then what the caller sees, and
                ' listaCodiciMotore stays unset.
                If lMotori.Count = 1 Then
                    ' scelgo il veicolo
                    myRis = GetCodiciMotore2(sCarType, lMotori.Item(0).MotorId, ul)
                Else
                    ' popolo lista codici motore
                    myRis.listaCodiciMotore = lMotori
                End If
            End If
        Catch ex As Exception
            myRis.messaggio = "Servizio non disponibile!"
        End Try


        Return myRis

    End Function


    ''' <summary>
    ''' Lists the vehicles that carry motor lMotorID in two requests: first their ids, then their
    ''' details.
    ''' </summary>
    <Invoke(HasSideEffects:=True)> _
    Public Function GetCodiciMotore2(sCarType As String, lMotorID As Long, ul As utente_loggato) As listaAllestimentiDaCodiceMotore

        Dim myRis As New listaAllestimentiDaCodiceMotore

        Try


            Dim oParameters As ParamVehicleIdsByMotor2 = New ParamVehicleIdsByMotor2()
            oParameters.CarType = sCarType
            oParameters.CountriesCarSelection = _CountriesCarSelection
            oParameters.CountryGroupFlag = _CountryGroupFlag
            oParameters.MotorId = lMotorID

            checkservice(ul)
            Dim lVeicoli As List(Of A4VehicleIdsByMotor2) = tds.GetVehicleIdsByMotor2(oParameters)


            If (lVeicoli Is Nothing) OrElse lVeicoli.Count = 0 Then
                myRis.messaggio = "Nessun risultato trovato!"
            Else

                ' The array is grown one slot ahead of each write and trimmed after the loop. With
                ' three vehicles the writes go to indexes 0, 1 and 2, the array reaches four
                ' slots, and ReDim Preserve aIdsCar(2) cuts it back to three. The empty check
                ' above keeps i at least 1, so i - 1 is never negative.
                Dim aIdsCar(0) As Integer?
                Dim i = 0
                For Each oVeicolo As A4VehicleIdsByMotor2 In lVeicoli
                    aIdsCar(i) = oVeicolo.CarId
                    i = i + 1
                    ReDim Preserve aIdsCar(i)
                Next
                ReDim Preserve aIdsCar(i - 1)

                ' Only motor codes and VehicleDetails2 are requested. Axles, cabs, wheelbases,
                ' secondary types and vehicle terms are switched off.
                Dim ParamRicercaVeicoli As ParamVehicleByIds2 = New ParamVehicleByIds2()
                ParamRicercaVeicoli.Axles = False
                ParamRicercaVeicoli.Cabs = False
                ParamRicercaVeicoli.CarIds = aIdsCar
                ParamRicercaVeicoli.CountryGroupFlag = _CountryGroupFlag
                ParamRicercaVeicoli.CountryUserSetting = _CountryUserSetting
                ParamRicercaVeicoli.MotorCodes = True
                ParamRicercaVeicoli.SecondaryTypes = False
                ParamRicercaVeicoli.VehicleDetails2 = True
                ParamRicercaVeicoli.VehicleTerms = False
                ParamRicercaVeicoli.Wheelbases = False

                checkservice(ul)
                myRis.listaAllestimenti = tds.GetVehicleByIds3(ParamRicercaVeicoli)

            End If
        Catch ex As Exception
            myRis.messaggio = "Servizio non disponibile!"
        End Try

        Return myRis

    End Function

    ''' <summary>
    ''' Fetches one vehicle in one of two ways. With isSoloOriginali it reads the Eurotax originals
    ''' into veicoloOE; otherwise it uses the tds vehicle lookup and fills veicoloAM. The other
    ''' field is left untouched, and errors are swallowed with no message.
    ''' </summary>
    <Invoke(HasSideEffects:=True)> _
    Public Function GetDettagliVeicolo(ByVal lManuId As String, ByVal lModId As String, ByVal lCarId As String, isSoloOriginali As Boolean, ul As utente_loggato) As dettagliVecolo_AM_OE

        Dim myRis As New dettagliVecolo_AM_OE


        Try


            If isSoloOriginali Then
                ' ORIGINALI *******************************************************************

                Dim myParameters As A4Library.Originals.Eurotax.ParamEurotaxByMakeAndModel = New A4Library.Originals.Eurotax.ParamEurotaxByMakeAndModel()
                myParameters.MakeCode = lManuId
                myParameters.ModelCode = lModId
                ' This branch does not call checkservice. It queries by make and model codes, then
                ' picks the model type whose code equals lCarId.
                Dim model_types() As net.belrelix.functions.A4EurotaxModelType = Originals.Eurotax.EurotaxFunctions.GetEurotaxModelTypesByMakeModels(myParameters)

                If Not (model_types Is Nothing) AndAlso Enumerable.Count(model_types) > 0 Then

                    ' SingleOrDefault gives Nothing when no code matches and throws when more than
                    ' one does. The throw is caught, and veicoloOE then stays unset.
                    myRis.veicoloOE = model_types.SingleOrDefault(Function(m As net.belrelix.functions.A4EurotaxModelType) m.ModelTypeCode = lCarId)


                End If
            Else

                Dim ParamRicercaVeicoli As New ParamVehicleByIds2()
                ParamRicercaVeicoli.Axles = False
                ParamRicercaVeicoli.Cabs = False
                ' lCarId is a string converted with CInt. A non-numeric value throws and leaves
                ' veicoloAM unset.
                ParamRicercaVeicoli.CarIds = New Integer?() {CInt(lCarId)}
                ParamRicercaVeicoli.CountryGroupFlag = _CountryGroupFlag
                ParamRicercaVeicoli.CountryUserSetting = _CountryUserSetting
                ParamRicercaVeicoli.MotorCodes = True
                ParamRicercaVeicoli.SecondaryTypes = False
                ParamRicercaVeicoli.VehicleDetails2 = True
                ParamRicercaVeicoli.VehicleTerms = False
                ParamRicercaVeicoli.Wheelbases = False

                checkservice(ul)
                Dim lVeicoli As List(Of A4VehiclesByIds) = tds.GetVehicleByIds3(ParamRicercaVeicoli)

                ' Only the first returned vehicle is kept.
                If Not (lVeicoli Is Nothing) AndAlso lVeicoli.Count > 0 Then
                    myRis.veicoloAM = lVeicoli.Item(0)

                End If

            End If

        Catch ex As Exception

        End Try




        Return myRis

    End Function

    ''' <summary>
    ''' Fetches vehicle details for lCarIds in batches of 25, split the same way as in
    ''' GetVeicoliLente. For example, 30 ids give batches 0 to 25 and 25 to 30, and an exact
    ''' multiple of 25 ends with an empty batch.
    ''' </summary>
    <Invoke(HasSideEffects:=True)> _
    Public Function GetDettagliVeicoloPerCSV(ByVal lCarIds As Int64(), ul As utente_loggato) As List(Of A4VehiclesByIds)


        Dim objRis As New List(Of A4VehiclesByIds)


        Try

            ' A Nothing lCarIds throws here, and an empty list is returned.
            Dim lIntermedia As Integer = Enumerable.Count(lCarIds)
            ' The array is copied into a List so that GetRange can slice each batch.
            Dim lTemporaneaF As New List(Of Int64)(lCarIds)

            Dim iTotGruppi As Integer = Math.Floor(lIntermedia / 25)

            For i = 0 To iTotGruppi

                Dim lPartenza As Integer = i * 25
                Dim lArrivo As Integer = 0

                If ((i + 1) * 25) > lIntermedia Then

                    lArrivo = lIntermedia

                Else

                    lArrivo = (i + 1) * 25

                End If

                Dim aPassaggio As Int64() = lTemporaneaF.GetRange(lPartenza, lArrivo - lPartenza).ToArray()

                ' aggiungiGruppoCSV catches its own errors, so a failed batch is skipped and later
                ' batches still run.
                aggiungiGruppoCSV(objRis, aPassaggio, ul)
            Next


        Catch ex As Exception

        End Try



        Return objRis

    End Function


    ''' <summary>
    ''' Appends the vehicles for one batch of ids to l, which the caller shares across batches. Any
    ''' exception is swallowed, so only this batch is lost.
    ''' </summary>
    Private Sub aggiungiGruppoCSV(ByRef l As List(Of A4VehiclesByIds), lCarIds As Int64(), ul As utente_loggato)
        Try

            Dim ParamRicercaVeicoli As New ParamVehicleByIds2()
            ParamRicercaVeicoli.Axles = False
            ParamRicercaVeicoli.Cabs = False
            ' Ids are narrowed to Integer? with CInt. A single id outside the Int32 range makes
            ' the whole batch fail.
            ParamRicercaVeicoli.CarIds = If(lCarIds Is Nothing, Nothing, lCarIds.Select(Function(id) New Integer?(CInt(id))).ToArray())
            ParamRicercaVeicoli.CountryGroupFlag = _CountryGroupFlag
            ParamRicercaVeicoli.CountryUserSetting = _CountryUserSetting
            ParamRicercaVeicoli.MotorCodes = True
            ParamRicercaVeicoli.SecondaryTypes = False
            ParamRicercaVeicoli.VehicleDetails2 = True
            ParamRicercaVeicoli.VehicleTerms = False
            ParamRicercaVeicoli.Wheelbases = False

            checkservice(ul)
            Dim lVeicoli As List(Of A4VehiclesByIds) = tds.GetVehicleByIds3(ParamRicercaVeicoli)


            ' A Nothing or empty response adds nothing to l.
            If Not (lVeicoli Is Nothing) AndAlso lVeicoli.Count > 0 Then
                l.AddRange(lVeicoli)
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Copies the name, node id and parent id of each node into the _SL type. A Nothing input gives
    ''' an empty list rather than Nothing, so callers test Count.
    ''' </summary>
    Private Function convertToA4ChildNodesPatternSL(l As List(Of A4ChildNodesPattern)) As List(Of A4ChildNodesPattern_SL)
        Dim lDef As List(Of A4ChildNodesPattern_SL) = New List(Of A4ChildNodesPattern_SL)
        If Not (l Is Nothing) Then
            For Each a4 As A4ChildNodesPattern In l
                lDef.Add(New A4ChildNodesPattern_SL() With {.AssemblyGroupName = a4.AssemblyGroupName, .AssemblyGroupNodeId = a4.AssemblyGroupNodeId, .ParentNodeId = a4.ParentNodeId})
            Next
        End If
        Return lDef
    End Function

    ''' <summary>
    ''' Resolves one batch of linking targets. Each target becomes a pair of its ArticleLinkId and
    ''' LinkingTargetId, and all pairs go in one request for lArticleId with type "P" and no
    ''' immediate attributes. There is no Try here, so exceptions propagate to GetVeicoliLente.
    ''' </summary>
    Private Sub aggiungiGruppo(lArticleId As Int64, lTemporanea As List(Of A4ArticleLinkedAllLinkingTarget), ByRef lDefinitiva As List(Of A4ArticleLinkedAllLinkingTargetsByIds), ul As utente_loggato)
        Dim lLinkedArticlePairs As List(Of A4LinkedArticlePair) = New List(Of A4LinkedArticlePair)()

        For Each linkTarget As A4ArticleLinkedAllLinkingTarget In lTemporanea
            lLinkedArticlePairs.Add(New A4LinkedArticlePair() With {.articleLinkId = linkTarget.ArticleLinkId, .linkingTargetId = linkTarget.LinkingTargetId})
        Next

        Dim loParamArticleLinkingBy As New ParamArticleLinkedAllLinkingTargetsByIds2
        loParamArticleLinkingBy.articleId = lArticleId
        loParamArticleLinkingBy.immediateAttributs = False
        loParamArticleLinkingBy.linkedArticlePairs = lLinkedArticlePairs.ToArray
        loParamArticleLinkingBy.linkingTargetType = "P"

        checkservice(ul)
        Dim lArticleLinkingByIds As List(Of A4ArticleLinkedAllLinkingTargetsByIds) = tds.GetArticleLinkedAllLinkingTargetsByIds3(loParamArticleLinkingBy)
        ' Results are appended to the caller's list; a Nothing or empty response adds nothing.
        If Not (lArticleLinkingByIds Is Nothing) AndAlso lArticleLinkingByIds.Count > 0 Then
            lDefinitiva.AddRange(lArticleLinkingByIds)
        End If

    End Sub

#End Region


End Class
