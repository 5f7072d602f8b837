' Builds two spare-part lists for one vehicle and returns them together in a listeArticoli object.
' Aftermarket articles come from tds, selected by assembly group node or by generic article ids,
' are left-joined to the brand entries of ourBrands(ul), extended with the listaOE items they
' lack, and narrowed to matching brands when any match exists. When national codes are given,
' original parts with repair times are fetched for the collected generic article ids, and their
' dates, times and sides are normalised. Duplicate rows are then collapsed per group, and their
' repair times are copied onto the aftermarket articles. Every step writes into the shared result
' rl, and any exception ends the run with its message stored there instead of being rethrown.
Imports System.ServiceModel.DomainServices.Hosting
Imports System.ServiceModel.DomainServices.Server
Imports System.Web

Imports net.belrelix.functions
Imports A4Library

Partial Public Class dllDomainService
    Inherits DomainService

#Region "Methods"

#Region "dll tecdoc a4"

#Region "get articoli"

    ''' <summary>
    ''' HasSideEffects:=True makes RIA Services expose this as an invoke operation sent with HTTP
    ''' POST, so clients do not get cached GET results.
    ''' </summary>
    <Invoke(HasSideEffects:=True)>
    Public Function GetArticoli(carIdPass As String, assemblyGroupNodeIdPass As Long, lGenericArticle As Long(), nationalCodesPass() As EurotaxNationalCodes, listaOE As List(Of A4GenericArticlesByManufacturer6D), ul As utente_loggato) As listeArticoli
        ' The result and both of its lists are created before the Try, so the caller always
        ' receives non-null lists, even when an exception is caught.
        Dim rl As New listeArticoli
        rl.listaAM = New List(Of A4GenericArticlesByManufacturer6D)
        rl.listaOE = New List(Of A4PartsEurotaxByTecdocD)

        Try
            Dim listaAM As New List(Of A4GenericArticlesByManufacturer6D)

            Dim paramAM As New ParamGenericArticleByManufacturer6
            ' A positive node id filters by node and clears the article ids. Otherwise each Long
            ' id is narrowed with CInt, and an id outside the Integer range raises
            ' OverflowException, which the Catch turns into the message.
            If assemblyGroupNodeIdPass > 0 Then
                paramAM.AssemblyGroupNodeId = assemblyGroupNodeIdPass
                paramAM.GenericArticleId = Nothing
            Else
                ' A Nothing array leaves GenericArticleId as Nothing; it is not an empty array.
                paramAM.GenericArticleId = If(lGenericArticle Is Nothing, Nothing, lGenericArticle.Select(Function(id) New Integer?(CInt(id))).ToArray)
                paramAM.AssemblyGroupNodeId = Nothing
            End If
            paramAM.BrandNo = Nothing
            paramAM.LinkingTargetId = carIdPass
            paramAM.LinkingTargetType = "P"
            paramAM.ResultMode = ArticlesResultMode.ArticleCriteria
            paramAM.Sort = ArticlesSorting.GenericArticleDescription

            ' Runs before the first tds query below.
            checkservice(ul)

            Dim artsAM As List(Of A4GenericArticlesByManufacturer6) = tds.GetGenericArticlesByManufacturer6(paramAM)

            ' With a Nothing or empty response, listaAM starts empty and can only receive the
            ' listaOE items added below.
            If artsAM IsNot Nothing AndAlso artsAM.Count > 0 Then
                ' Group Join with DefaultIfEmpty is a left outer join, so every returned article
                ' is kept; for an article whose BrandNo has no key in ourBrands(ul), result is a
                ' default pair and Partner is the default of the value type.
                Dim partsList = From a1 In artsAM
                                Group Join a2 In ourBrands(ul) On a1.BrandNo Equals a2.Key Into Group
                                From result In Group.DefaultIfEmpty()
                                Select Elemento = a1, Partner = result.Value
                For Each riga In partsList
                    ' Each article is wrapped together with its brand partner, which may be the
                    ' default value.
                    listaAM.Add(New A4GenericArticlesByManufacturer6D(riga.Elemento, riga.Partner))
                Next
            End If
            Dim articoliAGGIUNTIVI As New List(Of A4GenericArticlesByManufacturer6D)

            ' Original parts that the comparer does not find among the aftermarket articles
            ' are appended. If listaOE is Nothing this throws, and the result comes back empty
            ' with the exception's message.
            articoliAGGIUNTIVI.AddRange(listaOE.Except(listaAM, New comparerA4GenericArticlesByManufacturer6D))
            ' Except returns distinct items, so listaOE entries the comparer sees as equal are
            ' appended once, while duplicates already in listaAM stay.
            listaAM.AddRange(articoliAGGIUNTIVI)


            ' listaAM is never Nothing here, so only the count matters; an empty list skips
            ' everything and leads to the empty-result message.
            If listaAM IsNot Nothing AndAlso listaAM.Count > 0 Then

                Dim dictionary = ourBrands(ul)
                ' Inner join from the brand entries to the articles, keeping articles whose
                ' BrandNo is a key of ourBrands(ul). The query is deferred and runs again for
                ' Count and AddRange.
                Dim articoliPreferiti = From a In dictionary
                                        Join articolo In listaAM On a.Key Equals articolo.BrandNo Select articolo

                Dim listaAM_filtered As New List(Of A4GenericArticlesByManufacturer6D)

                ' With brand keys {10, 20} and article brands 10, 30, 30, only the brand-10
                ' article is kept; with brand keys {40}, no article matches, so all three are
                ' kept.
                If articoliPreferiti.Count = 0 Then
                    listaAM_filtered.AddRange(listaAM)
                Else
                    listaAM_filtered.AddRange(articoliPreferiti)
                End If

                ' Distinct generic article ids are taken from the full listaAM, not the
                ' brand-filtered one, and turned into strings for the repair-time request, so ids
                ' 5, 5, 8 give {"5", "8"}.
                Dim listaGenericArticleId = From a In listaAM
                                            Group By k = a.GenericArticleId Into Group
                                            Select k
                Dim listaGenericArticle = From a In listaGenericArticleId Select id = a.ToString

                ' Without national codes the original-part list stays empty and no tempario is set
                ' on the aftermarket articles.
                If nationalCodesPass IsNot Nothing AndAlso nationalCodesPass.Length > 0 Then

                    ' Final original-part rows, raw rows with repeats, and the same rows after
                    ' their sides are merged.
                    Dim lista_articoliOE_ricambi As New List(Of A4PartsEurotaxByTecdocD)
                    Dim lista_articoliOE_Completa_conDoppioni As New List(Of A4PartsEurotaxByTecdocD)
                    Dim lista_articoliOE_nodoppioni1 As New List(Of A4PartsEurotaxByTecdocD)

                    Dim param = New A4EurotaxRepairTimesParams
                    param.GenericArticles = listaGenericArticle.ToArray
                    param.IkeCodes = nationalCodesPass
                    ' A Nothing or empty result skips the whole original-part processing.
                    Dim result = A4TecdocService2.GetPartsEurotaxRepairTimes(param)
                    If result IsNot Nothing AndAlso result.Length > 0 Then
                        For Each a As A4PartsEurotaxRepairTimes In result
                            Dim myeurotax = New A4PartsEurotaxByTecdocD
                            ' ImportStart and ImportEnd are expected as yyyyMM text. A non-empty
                            ' value shorter than six characters makes Substring throw, which ends
                            ' in the Catch.
                            Dim prima = a.ImportStart.Trim
                            Dim dopo = a.ImportEnd.Trim
                            Dim prima_e_dopo = ""
                            Dim dataDopo As Date
                            ' The string "01/MM/yyyy" is converted to Date implicitly, which uses
                            ' the current culture. "201503" gives "01/03/2015", shown as "MMM yy".
                            Dim dataPrima As Date = String.Format("01/{0}/{1}", prima.Substring(4, 2), prima.Substring(0, 4))
                            ' An empty end gives only the start month; otherwise the text is
                            ' "start - end", each part in "MMM yy" form.
                            If dopo = "" Then
                                prima_e_dopo = dataPrima.ToString("MMM yy")
                            Else
                                dataDopo = String.Format("01/{0}/{1}", dopo.Substring(4, 2), dopo.Substring(0, 4))
                                prima_e_dopo = String.Format("{0} - {1}", dataPrima.ToString("MMM yy"), dataDopo.ToString("MMM yy"))
                            End If

                            ' RepairTime is read as "hh:mm", so hours come from the first two
                            ' characters and minutes from positions 3 and 4.
                            Dim tempario = a.RepairTime '' hh:mm
                            ' CInt removes the leading zero of the hours, so "02:30" becomes "h:mm
                            ' 2:30", with the literal "h:mm " prefix kept in the text.
                            tempario = String.Format("h:mm {0}:{1}", CInt(tempario.Substring(0, 2)).ToString, tempario.Substring(3, 2))

                            myeurotax.allestimento_OE = a.TypeDescription
                            myeurotax.GenericArticle = a.GenericArticle
                            ' The text fields are trimmed because they are later compared for
                            ' equality in groupings and joins.
                            myeurotax.Grouptext = a.Grouptext.Trim()
                            myeurotax.Mastercode = a.Mastercode
                            myeurotax.Mastertext = a.Mastertext.Trim()
                            myeurotax.Partnumber = a.Partnumber.Trim()
                            myeurotax.periodo_produzione_OE = prima_e_dopo
                            myeurotax.Price = a.Price
                            myeurotax.Side = a.Side
                            myeurotax.SubGrouptext = a.SubGrouptext.Trim()
                            myeurotax.tempario = tempario
                            myeurotax.type_code_OE = a.TypeCode
                            ' TryParse sets principale to False when Principal is not "True" or
                            ' "False" text.
                            Boolean.TryParse(a.Principal, myeurotax.principale)
                            lista_articoliOE_Completa_conDoppioni.Add(myeurotax)
                        Next

                        '' da qui toglo i doppioni lato

                        Dim groupingNoDoppioni1 = From t In lista_articoliOE_Completa_conDoppioni
                                                  Group By t.Grouptext, t.Mastertext, t.SubGrouptext, t.Partnumber
                                                  Into Group
                                                  Select Grouptext, Mastertext, SubGrouptext, Partnumber

                        ''senza dopppioni vado a prendere tutti i lati che vanno bene, poi li uniamo come testo eliminando i doppioni 
                        ''li riordino nella lista con i doppioni e aggiorno la proprieta del lato con la somma di tutti i lati
                        For Each nodo In groupingNoDoppioni1
                            ' For each part identified by the three texts and part number, its
                            ' distinct sides are merged into one label.
                            Dim lato_di_questo_nodo = ""
                            Dim lati = (From t In lista_articoliOE_Completa_conDoppioni
                                        Where t.Grouptext = nodo.Grouptext AndAlso t.Mastertext = nodo.Mastertext AndAlso t.SubGrouptext = nodo.SubGrouptext AndAlso t.Partnumber = nodo.Partnumber
                                        Order By t.Side
                                        Select t.Side).Distinct
                            ' Each group comes from at least one row, so lati always holds at
                            ' least one side here.
                            If lati IsNot Nothing AndAlso lati.Count > 0 Then
                                If lati.Count = 1 Then
                                    ' Indexing the query takes its first element.
                                    lato_di_questo_nodo = lati(0)
                                Else
                                    For Each lato In lati
                                        ' Sides "R", "L", "R" give "L / R": each side is followed
                                        ' by " / ", and the last separator is then removed.
                                        lato_di_questo_nodo &= lato & " / "
                                    Next
                                    lato_di_questo_nodo = lato_di_questo_nodo.Remove(lato_di_questo_nodo.LastIndexOf(" / "), 3)
                                End If
                            End If
                            ' Each row of the same part gets the merged label. The rows are shared
                            ' objects, so the change is seen through every list that holds them.
                            Dim query = From t In lista_articoliOE_Completa_conDoppioni
                                        Where t.Grouptext = nodo.Grouptext AndAlso t.Mastertext = nodo.Mastertext AndAlso t.SubGrouptext = nodo.SubGrouptext AndAlso t.Partnumber = nodo.Partnumber
                                        Select t

                            ' Side is not a grouping key of groupingNoDoppioni1, so changing it
                            ' while that query is enumerated leaves the groups unchanged.
                            For Each ricambioOE In query
                                ricambioOE.Side = lato_di_questo_nodo
                            Next

                        Next

                        '' la lista senza dipplioni la metto dentro la lista nuova
                        For Each artt In lista_articoliOE_Completa_conDoppioni
                            ' References are copied, so this list holds the same objects with
                            ' merged sides, and the repeated rows are still present.
                            lista_articoliOE_nodoppioni1.Add(artt)
                        Next

                        '' qui metto le info aggiuntive che poi leverò dalla griglia cioè quando sono più d 1 per nodogenerico /laltita codice_tipo / codice nazionale / partnumber

                        Dim groupingInfoAggiuntive = From t In lista_articoliOE_nodoppioni1
                                                     Group By t.Grouptext, t.Mastertext, t.Side, t.SubGrouptext
                                                     Into Group
                                                     Select Grouptext, Mastertext, Side, SubGrouptext

                        ''questo ciclio lo uso per andare a bullementare tutti i ricambi dello stesso gruppo cioè uguale codine nazionale e basta, mi conta quanti ricambi aggiuntivi devo mettere

                        For Each gruppo In groupingInfoAggiuntive

                            ' All rows sharing the three texts and the merged side form one
                            ' display group.
                            Dim nodi_del_gruppo = From t In lista_articoliOE_nodoppioni1
                                                  Where t.Grouptext = gruppo.Grouptext AndAlso t.Mastertext = gruppo.Mastertext AndAlso t.Side = gruppo.Side AndAlso t.SubGrouptext = gruppo.SubGrouptext
                                                  Select t

                            ''senza dopppioni
                            Dim groupingNoDoppioni = From t In nodi_del_gruppo
                                                     Group By t.Grouptext, t.Mastertext, t.Partnumber, t.Price, t.tempario, t.Side, t.SubGrouptext
                                                     Into Group
                                                     Select Grouptext, Mastertext, Partnumber, Price, tempario, Side, SubGrouptext, GenericArticle = Group.Max(Function(t) t.GenericArticle)

                            ' When the group has a single part, price and repair-time combination,
                            ' one row is written without period or trim detail; GenericArticle is
                            ' the highest one in the group.
                            If groupingNoDoppioni.Count = 1 Then
                                Dim nuovaRiga = New A4PartsEurotaxByTecdocD
                                nuovaRiga.Grouptext = groupingNoDoppioni(0).Grouptext
                                nuovaRiga.Mastertext = groupingNoDoppioni(0).Mastertext
                                nuovaRiga.Partnumber = groupingNoDoppioni(0).Partnumber
                                nuovaRiga.Price = groupingNoDoppioni(0).Price
                                nuovaRiga.tempario = groupingNoDoppioni(0).tempario
                                nuovaRiga.Side = groupingNoDoppioni(0).Side
                                nuovaRiga.SubGrouptext = groupingNoDoppioni(0).SubGrouptext
                                nuovaRiga.GenericArticle = groupingNoDoppioni(0).GenericArticle
                                lista_articoliOE_ricambi.Add(nuovaRiga)
                            Else
                                ' c_ho_aggiunto_in_noduplicate_list counts the parts that no
                                ' unique production period could tell apart, and
                                ' ho_gia_fatto_volte counts those that no unique trim could tell
                                ' apart.
                                Dim ho_inserito_noduplicate_list As Boolean = False
                                Dim c_ho_aggiunto_in_noduplicate_list = 0
                                Dim ho_gia_fatto_volte = 0

                                ' Distinct combinations of part, price, repair time and production
                                ' period inside the group, with Mastercode also taken as a key.
                                Dim groupingPeriodi = From t In nodi_del_gruppo
                                                      Group By t.Grouptext, t.Mastercode, t.Mastertext, t.Partnumber, t.Price, t.tempario, t.Side, t.SubGrouptext, t.periodo_produzione_OE
                                                      Into Group
                                                      Select Partnumber, Price, tempario, periodo_produzione_OE

                                Dim datiNoDoppioniContaLISTATUTTA As New List(Of A4PartsEurotaxByTecdocD)

                                For Each ricambio In groupingNoDoppioni

                                    ' All periods listed for this part, price and repair time.
                                    Dim periodiDelRicambio = From t In groupingPeriodi
                                                             Where t.Partnumber = ricambio.Partnumber AndAlso t.Price = ricambio.Price AndAlso t.tempario = ricambio.tempario
                                                             Select t

                                    Dim raggruppo As Boolean = False

                                    For Each periodo In periodiDelRicambio

                                        ' A period identifies the part only when exactly one
                                        ' combination in the group carries it.
                                        Dim groupingNoDoppio_nopartnumber = From t In groupingPeriodi
                                                                            Where t.periodo_produzione_OE = periodo.periodo_produzione_OE
                                                                            Select t
                                        ' Part A with period "Jan 10" and part B with "Feb 15"
                                        ' each find their own period, so both get a row with that
                                        ' period and the counter stays 0.
                                        If groupingNoDoppio_nopartnumber IsNot Nothing AndAlso groupingNoDoppio_nopartnumber.Count = 1 Then
                                            Dim nuovaRiga = New A4PartsEurotaxByTecdocD
                                            nuovaRiga.Grouptext = ricambio.Grouptext
                                            nuovaRiga.Mastertext = ricambio.Mastertext
                                            nuovaRiga.Partnumber = ricambio.Partnumber
                                            nuovaRiga.Price = ricambio.Price
                                            nuovaRiga.tempario = ricambio.tempario
                                            nuovaRiga.Side = ricambio.Side
                                            nuovaRiga.SubGrouptext = ricambio.SubGrouptext
                                            nuovaRiga.GenericArticle = ricambio.GenericArticle
                                            nuovaRiga.periodo_produzione_OE = periodo.periodo_produzione_OE
                                            nuovaRiga.mostra_info_aggiuntive = True
                                            datiNoDoppioniContaLISTATUTTA.Add(nuovaRiga)
                                            raggruppo = True
                                            Exit For
                                        End If

                                    Next

                                    ' When A and B share their only period, no unique one is
                                    ' found: the row takes the part's first period and the counter
                                    ' goes up.
                                    If raggruppo = False Then
                                        Dim nuovaRiga = New A4PartsEurotaxByTecdocD
                                        nuovaRiga.Grouptext = ricambio.Grouptext
                                        nuovaRiga.Mastertext = ricambio.Mastertext
                                        nuovaRiga.Partnumber = ricambio.Partnumber
                                        nuovaRiga.Price = ricambio.Price
                                        nuovaRiga.tempario = ricambio.tempario
                                        nuovaRiga.Side = ricambio.Side
                                        nuovaRiga.SubGrouptext = ricambio.SubGrouptext
                                        nuovaRiga.GenericArticle = ricambio.GenericArticle
                                        ' periodiDelRicambio holds at least this part's own
                                        ' combination, so its first element exists.
                                        nuovaRiga.periodo_produzione_OE = periodiDelRicambio(0).periodo_produzione_OE
                                        nuovaRiga.mostra_info_aggiuntive = True
                                        datiNoDoppioniContaLISTATUTTA.Add(nuovaRiga)
                                        c_ho_aggiunto_in_noduplicate_list += 1
                                    End If
                                Next

                                Dim lista_dei_nodi_per_mostra_info_aggiuntive = New List(Of A4PartsEurotaxByTecdocD)

                                ' A counter of 0 means every part was told apart by period, so
                                ' those rows are used and the flag blocks the trim choice below.
                                If c_ho_aggiunto_in_noduplicate_list = 0 Then ''' mi vuol dire che tutti i nodi aggiaunti erano uguali quindi mostro il nodo assieme a tutti i ricambi che sono staati raggruppati senza info aggiuntive
                                    lista_articoliOE_ricambi.AddRange(datiNoDoppioniContaLISTATUTTA)
                                    ho_inserito_noduplicate_list = True
                                Else ''' sono presenti piu link ad uno stesso nodo e dunque dovro cliccare
                                    ' The same test runs again using the trim description
                                    ' allestimento_OE instead of the production period.
                                    Dim grouping_causa_di_info_aggiuntive = From t In nodi_del_gruppo
                                                                            Group By t.Grouptext, t.Mastercode, t.Mastertext, t.Partnumber, t.Price, t.tempario, t.Side, t.SubGrouptext, t.allestimento_OE
                                                                            Into Group
                                                                            Select Partnumber, Price, tempario, allestimento_OE

                                    For Each ricambio In groupingNoDoppioni

                                        Dim allestimentiDelRicambio = From t In grouping_causa_di_info_aggiuntive
                                                                      Where t.Partnumber = ricambio.Partnumber AndAlso t.Price = ricambio.Price AndAlso t.tempario = ricambio.tempario
                                                                      Select t

                                        Dim ho_gia_inserito = False

                                        For Each allestimento In allestimentiDelRicambio

                                            Dim stesso_allestimento = From t In grouping_causa_di_info_aggiuntive
                                                                      Where t.allestimento_OE = allestimento.allestimento_OE
                                                                      Select t

                                            ' A trim carried by exactly one combination becomes
                                            ' the row's distinguishing detail, and the search for
                                            ' this part stops.
                                            If stesso_allestimento IsNot Nothing AndAlso stesso_allestimento.Count = 1 Then
                                                Dim nuovaRiga = New A4PartsEurotaxByTecdocD
                                                nuovaRiga.Grouptext = ricambio.Grouptext
                                                nuovaRiga.Mastertext = ricambio.Mastertext
                                                nuovaRiga.Partnumber = ricambio.Partnumber
                                                nuovaRiga.Price = ricambio.Price
                                                nuovaRiga.tempario = ricambio.tempario
                                                nuovaRiga.Side = ricambio.Side
                                                nuovaRiga.SubGrouptext = ricambio.SubGrouptext
                                                nuovaRiga.GenericArticle = ricambio.GenericArticle
                                                nuovaRiga.allestimento_OE = allestimento.allestimento_OE
                                                nuovaRiga.mostra_info_aggiuntive = True
                                                lista_dei_nodi_per_mostra_info_aggiuntive.Add(nuovaRiga)
                                                ho_gia_inserito = True
                                                Exit For
                                            End If
                                        Next
                                        ' Otherwise the part's first trim is used and the trim
                                        ' failure count goes up.
                                        If ho_gia_inserito = False Then
                                            Dim nuovaRiga = New A4PartsEurotaxByTecdocD
                                            nuovaRiga.Grouptext = ricambio.Grouptext
                                            nuovaRiga.Mastertext = ricambio.Mastertext
                                            nuovaRiga.Partnumber = ricambio.Partnumber
                                            nuovaRiga.Price = ricambio.Price
                                            nuovaRiga.tempario = ricambio.tempario
                                            nuovaRiga.Side = ricambio.Side
                                            nuovaRiga.SubGrouptext = ricambio.SubGrouptext
                                            nuovaRiga.GenericArticle = ricambio.GenericArticle
                                            nuovaRiga.allestimento_OE = allestimentiDelRicambio(0).allestimento_OE
                                            nuovaRiga.mostra_info_aggiuntive = True
                                            lista_dei_nodi_per_mostra_info_aggiuntive.Add(nuovaRiga)
                                            ho_gia_fatto_volte += 1
                                        End If
                                    Next

                                End If

                                ' When periods failed for some part but trims separated every
                                ' part, the trim rows are used.
                                If ho_inserito_noduplicate_list = False AndAlso ho_gia_fatto_volte = 0 Then

                                    lista_articoliOE_ricambi.AddRange(lista_dei_nodi_per_mostra_info_aggiuntive)

                                ElseIf ho_inserito_noduplicate_list = False Then

                                    ' When both failed, the option with fewer failures wins and
                                    ' ties go to the period rows; 2 period failures against 1 trim
                                    ' failure pick the trim rows.
                                    If c_ho_aggiunto_in_noduplicate_list <= ho_gia_fatto_volte Then
                                        '' è buono
                                        lista_articoliOE_ricambi.AddRange(datiNoDoppioniContaLISTATUTTA)
                                    Else
                                        lista_articoliOE_ricambi.AddRange(lista_dei_nodi_per_mostra_info_aggiuntive)
                                    End If
                                End If
                            End If

                        Next


                        '' stata aggiunta la proprieta genericarticle al dato che ora lo tolgo da tutte le parti

                        Dim listaGenericarticleTempi = New List(Of String())

                        ' The final rows are joined back to the merged source rows on seven fields
                        ' to get back their principale flags and generic articles; a source row is
                        ' repeated once for each matching final row.
                        Dim nodi_ricambi = From t1 In lista_articoliOE_nodoppioni1
                                           Join t2 In lista_articoliOE_ricambi
                                           On t1.Grouptext Equals t2.Grouptext And t1.Mastertext Equals t2.Mastertext And t1.Partnumber Equals t2.Partnumber And t1.Price Equals t2.Price And t1.tempario Equals t2.tempario And t1.Side Equals t2.Side And t1.SubGrouptext Equals t2.SubGrouptext
                                           Select t1

                        ' Rows are grouped by repair time and generic article; principale is True
                        ' when any row of the group is marked principal.
                        Dim groupingalfieri = From t In nodi_ricambi
                                              Group By t.tempario, t.GenericArticle
                                              Into Group
                                              Select tempario, GenericArticle, principale = Group.Max(Function(t) t.principale)

                        If groupingalfieri IsNot Nothing AndAlso groupingalfieri.Count > 0 Then
                            ' A single combination is used even when it is not principal; with
                            ' several, only the principal ones are kept, so the list can be empty.
                            If groupingalfieri.Count = 1 Then
                                Dim tempoArticolo() As String = {groupingalfieri(0).GenericArticle, groupingalfieri(0).tempario}
                                listaGenericarticleTempi.Add(tempoArticolo)
                            Else
                                For Each g In groupingalfieri
                                    If g.principale Then
                                        Dim tempoArticolo() As String = {g.GenericArticle, g.tempario}
                                        listaGenericarticleTempi.Add(tempoArticolo)
                                    End If
                                Next
                            End If
                        End If

                        ' Only the brand-filtered articles get a repair time, matched by the text
                        ' form of GenericArticleId. The first match wins, and articles without a
                        ' match keep their current value.
                        For Each art In listaAM_filtered
                            Dim trovati = From d In listaGenericarticleTempi Where d(0) = art.GenericArticleId.ToString Select d
                            If trovati IsNot Nothing AndAlso trovati.Count > 0 Then
                                art.tempario = trovati(0)(1)
                            End If
                        Next

                        ' ToArray never returns Nothing, so only the length check has any effect
                        ' here.
                        Dim ricambi_array = lista_articoliOE_ricambi.ToArray
                        If ricambi_array IsNot Nothing AndAlso ricambi_array.Length > 0 Then
                            rl.listaOE.AddRange(ricambi_array)
                        End If

                    End If
                End If

                ' Articles are sorted by brand name, then by generic article id.
                Dim listaAM_ordinata = (From a As A4GenericArticlesByManufacturer6D In listaAM_filtered Order By a.BrandName, a.GenericArticleId Select a).ToList
                If listaAM_ordinata IsNot Nothing AndAlso listaAM_ordinata.Count > 0 Then
                    ' Only the first sorted article's BrandNo is tested; when it is zero or less,
                    ' no aftermarket article is returned at all.
                    If listaAM_ordinata(0).BrandNo > 0 Then
                        rl.listaAM.AddRange(listaAM_ordinata)
                    End If
                End If
            End If

            ' After a run without exceptions, the message is set only when both lists are empty.
            If rl.listaOE.Count = 0 AndAlso rl.listaAM.Count = 0 Then
                rl.messaggio = "Nessun ricambio disponibile per questo elemento!"
            End If

        Catch ex As Exception
            ' The exception is not rethrown, so the caller sees the failure only through
            ' messaggio.
            rl.messaggio = ex.Message
        End Try
        ' After an exception, rl holds whatever was added before the failure, and its message.
        Return rl
    End Function
#End Region

#End Region
#End Region

End Class
