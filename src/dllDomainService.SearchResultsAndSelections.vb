Imports System.ServiceModel.DomainServices.Hosting
Imports System.ServiceModel.DomainServices.Server
Imports System.Data.SqlClient
Imports System.Web
Imports System.Data.Common
Imports Microsoft.VisualBasic
Imports System.Data.Objects.DataClasses
Imports A4Library
Imports System.Xml.Serialization

Partial Public Class dllDomainService
    Inherits DomainService

    ''' <summary>
    ''' Splits the search results into batches of 25 and passes each batch to aggiungiGruppo, which
    ''' appends to _return.lArticoliRD and _return.lIds. A Nothing or empty list leaves _return
    ''' untouched.
    ''' </summary>
    Private Sub caricaDati(ByVal l As List(Of A4ArticleDirectSearchAll), ByRef _return As ArticoliRD, ByVal temparioPass As String, ByVal articleStates As Dictionary(Of Long, String), ByVal sDocsFromTecdoc As String, ByVal sPathImages As String, ByVal sImgForn As List(Of String), ByVal ul As utente_loggato)
        If l IsNot Nothing AndAlso l.Any() Then
            ' Keeps only the results whose BrandNo is a key of ourBrands(ul). The join yields them
            ' in ourBrands order, not in the order of l.
            Dim primaryFound As IEnumerable(Of A4ArticleDirectSearchAll) = (From n In ourBrands(ul) Join b In l On n.Key Equals b.BrandNo Select b)
            Dim DefinitiveList As New List(Of A4ArticleDirectSearchAll)
            ' When no result belongs to those brands, the whole list is used instead, so the brand
            ' filter never empties the result.
            If primaryFound Is Nothing OrElse Not primaryFound.Any() Then
                DefinitiveList.AddRange(l)
            Else
                DefinitiveList.AddRange(primaryFound)
            End If
            Dim count As Integer = DefinitiveList.Count
            Const limit As Integer = 25
            ' g is the index of the last batch. For 60 items, Floor(59/25) = 2 gives batches 0 to
            ' 2, covering [0,25), [25,50) and [50,60). For exactly 25 items g is 0 and one batch
            ' is made. DefinitiveList is never empty here, so count - 1 is at least 0.
            Dim g As Integer = Math.Floor((count - 1) / limit)
            For i = 0 To g
                Dim li As Integer = i * limit
                Dim lf As Integer = 0
                ' The last batch is cut at count so that GetRange stays inside the list.
                If (i + 1) * limit > count Then
                    lf = count
                Else
                    lf = (i + 1) * limit
                End If
                Dim lPrimaria As List(Of A4ArticleDirectSearchAll) = DefinitiveList.GetRange(li, lf - li)
                aggiungiGruppo(lPrimaria, _return.lArticoliRD, _return.lIds, temparioPass, articleStates, sDocsFromTecdoc, sPathImages, sImgForn, ul)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Fetches the details for one batch in a single service call and appends one grid item per
    ''' returned article to lDefinitiva. Any exception ends the batch silently, and items already
    ''' appended stay in the list.
    ''' </summary>
    Private Sub aggiungiGruppo(ByVal lPrimaria As List(Of A4ArticleDirectSearchAll), ByRef lDefinitiva As List(Of P_RicambiDGItem), ByRef lIds() As Long, ByVal temparioPass As String, ByVal articleStates As Dictionary(Of Long, String), ByVal sDocsFromTecdoc As String, ByVal sPathImages As String, ByVal sImgForn As List(Of String), ByVal ul As utente_loggato)
        Try
            Dim a As New ParamDirectArticlesByIds2
            ' The batch ids are appended before the service call, so lIds also holds ids of
            ' articles that later fail or are not returned.
            lIds = If(lIds, New Long() {}).Concat(From n In lPrimaria Select n.ArticleId).ToArray()
            ' CInt throws for an ArticleId outside the Integer range, and the catch then drops the
            ' whole batch.
            a.ArticleId = (From n In lPrimaria Select CType(CInt(n.ArticleId), Integer?)).ToArray()
            a.Attributs = False
            a.Documents = False
            a.DocumentsData = False
            a.EanNumbers = False
            ' Only ImmediateAttributs is requested; apart from DirectArticle, the loop below reads
            ' nothing else.
            a.ImmediateAttributs = True
            a.ImmediateInfo = False
            a.Info = False
            a.MainArticles = False
            a.NormalAustauschPrice = False
            a.OeNumbers = False
            a.PriceDate = Nothing
            a.Prices = False
            a.ReplacedByNumbers = False
            a.ReplacedNumbers = False
            a.UsageNumbers = False
            checkservice(ul)
            Dim artList As List(Of A4DirectArticlesByIds2) = tds.GetDirectArticlesByIds6(a)
            If artList IsNot Nothing AndAlso artList.Count > 0 Then

                For Each artItem In artList

                    ' Each returned article is matched back to its batch entry by ArticleId, which
                    ' supplies the brand, name and numbers. Articles not in the batch are skipped.
                    Dim t01Prevalente As A4ArticleDirectSearchAll = (From n In lPrimaria Where n.ArticleId = artItem.DirectArticle.ArticleId).FirstOrDefault()
                    If t01Prevalente Is Nothing Then Continue For
                    Dim articleState As String = ""
                    ' An unknown state code gives an empty articleState rather than an error.
                    If articleStates.ContainsKey(CLng(artItem.DirectArticle.ArticleState)) Then
                        articleState = articleStates(CLng(artItem.DirectArticle.ArticleState))
                    End If
                    Dim specificaArticolo As String = ""

                    Dim tempAddname As String = If(artItem.DirectArticle.ArticleAddName, "").Trim()
                    Select Case tempAddname
                    ' Placeholder add-names are left out of the specification text.
                    Case "", "-", "_"
                        'no needed
                    Case Else
                        specificaArticolo = "Specifica = " & artItem.DirectArticle.ArticleAddName & Environment.NewLine
                    End Select
                    If artItem.ImmediateAttributs IsNot Nothing AndAlso artItem.ImmediateAttributs.Length > 0 Then
                        For t = 0 To artItem.ImmediateAttributs.Length - 1
                            ' Type "D" values are read as four digits of year followed by two of
                            ' month, so "201203" becomes "03/2012". A value shorter than six
                            ' characters throws and ends the batch.
                            If artItem.ImmediateAttributs(t).AttrType = "D" Then
                                Dim sAttrName As String = artItem.ImmediateAttributs(t).AttrName
                                Dim sAttrValue As String = String.Format("{0}/{1}", artItem.ImmediateAttributs(t).AttrValue.Substring(4, 2), artItem.ImmediateAttributs(t).AttrValue.Substring(0, 4))
                                sAttrName = sAttrName.ToLower()
                                ' The name is lower-cased so that the lower-case replacements
                                ' match, and then its first letter is capitalised. An empty name
                                ' throws on Substring.
                                sAttrName = sAttrName.Replace("da anno", "dal").Replace("a anno", "al")
                                sAttrName = sAttrName.Substring(0, 1).ToUpper() & sAttrName.Substring(1, sAttrName.Length - 1)
                                specificaArticolo &= String.Format("{0} = {1}{2}", sAttrName, sAttrValue, Environment.NewLine)
                            Else
                                specificaArticolo &= String.Format("{0} = {1}{2}", artItem.ImmediateAttributs(t).AttrName, artItem.ImmediateAttributs(t).AttrValue, Environment.NewLine)
                            End If
                        Next
                    End If

                    ' Removes the trailing newline left by the last line.
                    specificaArticolo = specificaArticolo.Trim()

                    Dim sThumb As String = ""
                    Dim pt As New ParamThumbnailByArticleId
                    pt.ArticleId = New Integer?() {CInt(artItem.DirectArticle.ArticleId)}
                    checkservice(ul)
                    ' A separate service call is made for every article to get its first
                    ' thumbnail. sDocsFromTecdoc is a format string that takes the document id as
                    ' {0} and "1" as {1}.
                    Dim thumbnails As List(Of A4ThumbnailByArticleId) = tds.GetDirectArticlesByIds6(pt)
                    If thumbnails IsNot Nothing AndAlso thumbnails.Count > 0 Then
                        sThumb = String.Format(sDocsFromTecdoc, thumbnails(0).ThumbDocId, "1")
                    End If
                    ' When PriceA4A is Nothing or empty, the default "0,00" is kept, because VB
                    ' compares Nothing as equal to "". Otherwise CDbl parses it with the current
                    ' culture, and the number is formatted with group separators and two decimals.
                    Dim sPrezzo As String = "0,00"
                    If Not artItem.DirectArticle.PriceA4A = "" Then
                        sPrezzo = CDbl(artItem.DirectArticle.PriceA4A).ToString("##,##0.00")
                    End If
                    Dim vPar As New P_RicambiDGItem(getImgPartBrand(t01Prevalente.BrandNo, sPathImages, sImgForn), t01Prevalente.BrandName, CStr(t01Prevalente.BrandNo), t01Prevalente.GenericArticleId, False, artItem.DirectArticle.ArticleStateName, articleState, sThumb, specificaArticolo, sPrezzo, temparioPass, t01Prevalente.ArticleName, t01Prevalente.ArticleId, t01Prevalente.ArticleNo, False)

                    lDefinitiva.Add(vPar)

                Next

            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Looks for the brand logo in sImgForn as a .png first, then as a .jpg. For brand 12 the first
    ''' candidate is sPathImages &amp; "imgfornam/12.png". Returns an empty string when neither is
    ''' listed.
    ''' </summary>
    Private Function getImgPartBrand(ByVal brandNo As Long, ByVal sPathImages As String, ByVal sImgForn As List(Of String)) As String
        Dim imgPart As String = sPathImages & String.Format("imgfornam/{0}.png", brandNo)
        If Not sImgForn.Contains(imgPart) Then
            imgPart = sPathImages & String.Format("imgfornam/{0}.jpg", brandNo)
            If Not sImgForn.Contains(imgPart) Then
                imgPart = ""
            End If
        End If
        Return imgPart
    End Function

    ''' <summary>
    ''' Adds a selection without clearing the user's earlier ones, and returns False only if the Add
    ''' throws.
    ''' </summary>
    <Invoke(HasSideEffects:=True)>
    Public Function SetVeicoloSelezionato(ByVal userinfo As String, ByVal manuName As String, ByVal modName As String, ByVal carName As String, ByVal motorCodes As String, ByVal manuID As String, ByVal modId As String, ByVal carId As String, ByVal carType As String, ByVal CV As String, ByVal KW As String) As Boolean
        Dim isOk As Boolean = False
        Try
            veicoli_selezionati.Add(New veicolo_selezionato() With {.userinfo = userinfo, .manuName = manuName, .modName = modName, .carName = carName, .motorCodes = motorCodes, .manuID = manuID, .modId = modId, .carId = carId, .carType = carType, .CV = CV, .KW = KW})
            isOk = True
        Catch ex As Exception

        End Try
        Return isOk
    End Function

    <Invoke(HasSideEffects:=True)>
    Public Function SetArticoloSelezionato(ByVal userinfo As String, ByVal xeParameters As IEnumerable(Of XElement)) As Boolean
        Dim isOk As Boolean = False
        Try
            ' The articles sent replace those the user selected before.
            clearOlds(userinfo, False, False, True)
            For Each xeX In xeParameters
                Dim descrizioneArticolo As String = xeX.Element("descrizione").Value
                ' Cuts the description at the " - h:mm" marker, so "Filtro olio - h:mm 0:30"
                ' becomes "Filtro olio". A marker at position 0 is left in place.
                Dim separatorPosition As Integer = descrizioneArticolo.IndexOf(" - h:mm")
                If separatorPosition > 0 Then
                    descrizioneArticolo = descrizioneArticolo.Substring(0, separatorPosition)
                End If
                Dim sDescrizioniAggiuntive As New List(Of String)
                Dim descrizioneAggiuntiva As String = xeX.Element("descrizioneAggiuntiva").Value.Trim()
                ' A non-empty value is split on ";" and each part is trimmed. Empty parts are
                ' kept, so "a;;b" yields "a", "" and "b".
                If descrizioneAggiuntiva <> Nothing Then
                    Dim descrizioniAggiuntive_str As String() = descrizioneAggiuntiva.Split(";"c)
                    For Each s As String In descrizioniAggiuntive_str
                        sDescrizioniAggiuntive.Add(s.Trim())
                    Next
                End If
                Dim dblPrezzoSingolo As Double = 0
                ' A comma is turned into a point before an invariant parse, so "12,50" gives 12.5.
                ' Text with both separators, such as "1.234,50", fails to parse and leaves 0.
                ' Negative prices become 0.
                Double.TryParse(xeX.Element("prezzoUnitario").Value.Replace(",", "."), System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, dblPrezzoSingolo)
                If dblPrezzoSingolo < 0 Then
                    dblPrezzoSingolo = 0
                End If
                ' A missing element throws and the method returns False. By then the earlier
                ' selections are already cleared, and the articles added before the failure stay.
                articoli_selezionati.Add(New articolo_selezionato() With {.userinfo = userinfo, .articleNumber = xeX.Element("articleNumber").Value.Trim(), .articleDescription = descrizioneArticolo, .articleAdditionaDescriptions = sDescrizioniAggiuntive.ToArray(), .articlePrice = dblPrezzoSingolo.ToString(), .quantity = xeX.Element("quantitaInteger").Value, .time = xeX.Element("tempo").Value})
            Next
            isOk = True
        Catch ex As Exception

        End Try
        Return isOk
    End Function

    <Invoke(HasSideEffects:=True)>
    Public Function checkTagliandi(ByVal sCarID_Speciale As String, ByVal sQuery As String, ByVal ul As utente_loggato) As List(Of String)
        Dim returnCode As New List(Of String)

        Try
            checkservice(ul)
            ' sQuery is a format string that receives the car id as {0}. An empty id returns an
            ' empty list without calling the API.
            If sCarID_Speciale <> "" Then

                Dim t As IEnumerable(Of XElement) = XElement.Parse(wdbData.APICall(String.Format(sQuery, sCarID_Speciale))).Descendants(XName.Get("row", ""))
                ' Rows whose DESC starts with "TAGLIANDI" name the service groups. The join below
                ' returns every row whose SERIE equals one of those DESC values.
                Dim tagliandiLista = (From tlt As XElement In t Select New With {.ID = tlt.Element("DESC").Value, .Serie = tlt.Element("SERIE").Value.Split(New Char() {","c})}).Where(Function(t02) t02.ID.StartsWith("TAGLIANDI"))
                If tagliandiLista.Any Then
                    ' A row matches once for each group row with the same DESC, so duplicate DESC
                    ' values make it appear more than once in the result.
                    Dim fj As IEnumerable(Of XElement) = (From t01 As XElement In t Join t02 In tagliandiLista On t01.Element("SERIE").Value Equals t02.ID Select t01)
                    If fj IsNot Nothing AndAlso fj.Any() Then
                        ' Any exception before this point, including one from a row without DESC
                        ' or SERIE, returns an empty list.
                        returnCode.AddRange(convertItemToString(fj))
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
        Return returnCode
    End Function
    <Invoke(HasSideEffects:=True)>
    Public Function ripristinaTagliandi(ByVal sWdbNumber As String, ByVal ul As utente_loggato) As List(Of String)
        Dim returnCode As New List(Of String)

        Try
            checkservice(ul)
            ' Returns each row element of the listdoc response as a string, or an empty list if
            ' the call or the parse fails.
            Dim t As IEnumerable(Of XElement) = XElement.Parse(wdbData.APICall(String.Format("car/{0}/listdoc.ado", sWdbNumber))).Descendants(XName.Get("row", ""))
            If t IsNot Nothing AndAlso t.Any() Then
                returnCode.AddRange(convertItemToString(t))
            End If
        Catch ex As Exception

        End Try
        Return returnCode
    End Function

End Class
