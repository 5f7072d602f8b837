' Serves a two-step lookup of a vehicle's service schedules through the wdbData API and returns
' every XML result as a list of strings. GetTagliandiPrimoStep fetches the car's schedule document
' and spare-part rows once. It then builds one tree per incoming parameter element, collecting
' enabled parts across steps and flagging the schedules that have them. GetTagliandiSecondoStep
' answers a follow-up request chosen by an extraction-type string. Both methods call checkservice
' with the logged user before any work and swallow every exception, so a failure returns the
' result object with only the fields set before it. convertItemToString serializes every list
' field.
Imports System.ServiceModel.DomainServices.Hosting
Imports System.ServiceModel.DomainServices.Server
Imports System.Data.SqlClient
Imports System.Linq
Imports System.Xml
Imports System.Xml.Linq
Imports System.Collections.Generic
Imports net.belrelix.functions

Partial Public Class dllDomainService
    Inherits DomainService


#Region "   Domain Method"

#Region "   Tagliandi"

    <Invoke(HasSideEffects:=True)>
    Public Function GetTagliandiPrimoStep(ByVal xeWdbParameters As IEnumerable(Of XElement), ByVal xeWdbParametersDatiMeccanici As IEnumerable(Of XElement), ByVal ul As utente_loggato) As returnTagliandiPrimoStep
        Dim ret As New returnTagliandiPrimoStep
        With ret

            Try
                ' Runs before any API call, so if it throws, every field of ret stays at its
                ' default.
                checkservice(ul)

                Dim primoStep As New List(Of XElement)
                Dim TagliandiRicambi As IEnumerable(Of XElement) = Nothing
                Dim xeAllOli As New List(Of XElement)

                'controllo che abbia ricambi e effettuo una nuova query
                'l'estrazione non legge le righe della gestione tagliandi
                Dim xeTagAllDataWithAttribute As XElement = XElement.Parse(wdbData.APICall(String.Format("car/{0}/doctag.ado", xeWdbParameters(0).@wdbCarId)))
                Dim xeTagAllData = XElement.Parse(wdbData.APICall(String.Format("car/{0}/tagdata.ado", xeWdbParameters(0).@wdbCarId)))
                'verifico se ha ricambi
                Dim xeGestioneTagAllData = xeTagAllData.Descendants("table").Where(Function(f) f.@Table = "TAGLIANDO2").Elements("row")

                ' Filled before the loop, so the client gets this field even if a later step
                ' throws.
                .xeTagAllData = Me.convertItemToString(xeGestioneTagAllData)

                'inserisco i datimeccanici
                Me.gestioneOli(xeAllOli, xeWdbParametersDatiMeccanici.ToList())

                ' Each parameter element becomes one wdbPrimoStep node, and its wdbLinkID selects
                ' the schedule rows that belong to that step.
                For Each xeParameters In xeWdbParameters

                    Dim PrimoStepPlus As XElement

                    PrimoStepPlus = <wdbPrimoStep wdbTitle=<%= xeParameters.@wdbDescription %>/>

                    Dim leg = xeParameters.@wdbLinkID

                    Dim xeTagliando = xeTagAllDataWithAttribute.Descendants("row").
                                   Where(Function(f) f.@rife_id_tagliando = leg)
                    'scollego su wdb_codice 
                    'filtro selezionando solo quelli applicabili sulla auto
                    Dim xeTagDataFilter = xeGestioneTagAllData.
                                        Where(Function(x) x.@enabled = True)
                    ' Ids are matched as numbers, read with "." as decimal separator whatever the
                    ' current culture. A non-numeric rife_id_art throws and ends the whole call.
                    Dim xeTagRicambiPlus = From t1 In xeTagDataFilter
                                           Join t2 In xeTagliando On Convert.ToDecimal(t1.@rife_id_art.Replace(",", "."), System.Globalization.CultureInfo.InvariantCulture) Equals Convert.ToDecimal(t2.@rife_id_art.Replace(",", "."), System.Globalization.CultureInfo.InvariantCulture)
                                           Select t1

                    ' Parts accumulate across steps. The first step keeps its query as it is, and
                    ' later steps append only the rows that comparerXElementFromTagdata does not
                    ' match to rows already held. Except also drops repeats within the new rows.
                    If TagliandiRicambi Is Nothing Then
                        TagliandiRicambi = xeTagRicambiPlus
                    Else
                        If xeTagRicambiPlus IsNot Nothing Then
                            Dim newList As New List(Of XElement)
                            newList.AddRange(TagliandiRicambi)
                            newList.AddRange(xeTagRicambiPlus.Except(TagliandiRicambi, New comparerXElementFromTagdata))
                            TagliandiRicambi = newList
                        End If
                    End If
                    ' Built from the accumulated set, so a schedule in this step can be flagged by
                    ' parts found in an earlier step.
                    Dim xeTagValid = (From t1 In TagliandiRicambi
                                      Select t1.@rife_id_tagliando).Distinct

                    ' This left outer join keeps every schedule row of the step, and HaRicambi is
                    ' true when its id matches a part's id as a number. For example, "12" and
                    ' "12,0" both become 12 and match. A non-numeric ord_tag makes CLng throw.
                    Dim tagliandiInthisStep = From t1 In xeTagliando
                                              Group Join t2 In xeTagValid On Convert.ToDecimal(t1.@rife_id_tagliando.Replace(",", "."), System.Globalization.CultureInfo.InvariantCulture) Equals Convert.ToDecimal(t2.Replace(",", "."), System.Globalization.CultureInfo.InvariantCulture) Into g = Group
                                              From ric In g.DefaultIfEmpty
                                              Select Tagliando = t1.@tagliando,
                                                     RifIDTagliando = t1.@rife_id_tagliando,
                                                     HaRicambi = ric IsNot Nothing,
                                                     OrdTag = CLng(t1.@ord_tag)


                    ' Children follow ord_tag order, and the "+" child is added only when
                    ' HaRicambi is true; it carries the first parameter's car id rather than the
                    ' current one.
                    For Each f In tagliandiInthisStep.OrderBy(Function(o) o.OrdTag)
                        PrimoStepPlus.Add(<wdbPrimoStepChild01 wdbCarId=<%= xeParameters.@wdbCarId %> wdbDescription=<%= f.Tagliando %> wdbRifIDTagliando=<%= f.RifIDTagliando %>>
                                              <%= If(f.HaRicambi = False, Nothing,
                                                  <wdbPrimoStepChild02 wdbCarId=<%= xeWdbParameters(0).@wdbCarId %> wdbRifIDTagliando=<%= f.RifIDTagliando %> OpText="+"/>) %>
                                          </wdbPrimoStepChild01>)

                    Next
                    primoStep.Add(PrimoStepPlus)
                Next

                'restituisco il contenuto dei ricambi in formato xml
                .xeTagDataRicambi = Me.convertItemToString(TagliandiRicambi)
                .xePrimoStep = Me.convertItemToString(primoStep)
                .xeAllOli = Me.convertItemToString(xeAllOli)

            Catch ex As Exception

            End Try

        End With

        ' Also reached after a swallowed exception, so a failure can only be told from empty data
        ' by the fields left unset.
        Return ret

    End Function



    <Invoke(HasSideEffects:=True)>
    Public Function GetTagliandiSecondoStep(ByVal xeWdbParameters As IEnumerable(Of XElement), ByVal sTipoEstrazione As String, ByVal sLinkId As String, ByVal ul As utente_loggato) As returnTagliandiSecondoStep
        Dim ret As New returnTagliandiSecondoStep
        With ret

            Try
                checkservice(ul)

                ' Any value other than the three handled cases leaves ret with its defaults.
                Select Case sTipoEstrazione
                    Case "#"

                        'controllo se il tagliando ha ricambi
                        Dim xeTagAllDataWithAttribute As XElement = XElement.Parse(wdbData.APICall(String.Format("car/{0}/doctag/{1}.ado", xeWdbParameters(0).@wdbCarId, sLinkId)))
                        Dim xeGestioneTagAllData = xeTagAllDataWithAttribute.Descendants("table").Where(Function(f) f.@Table = "TAGLIANDO2").Elements("row")
                        ' True when at least one TAGLIANDO2 row of this single schedule, fetched
                        ' by sLinkId, has an enabled attribute that CBool reads as true.
                        .haRicambi = xeGestioneTagAllData.Any(Function(f) CBool(f.@enabled) = True)

                    Case "Controlli"
                        .xeControlli = Me.convertItemToString(wdbData.xeControlli)
                        .xeVerifiche = Me.convertItemToString(wdbData.xeVerifiche)

                    ' Returns the same controls and checks as "Controlli", plus one serialized
                    ' xeGA_WDB_Code element per cross-reference entry held by wdbData.
                    Case "Ricambi"
                        'recupero informazioni su controlli e verifiche
                        .xeControlli = Me.convertItemToString(wdbData.xeControlli)
                        .xeVerifiche = Me.convertItemToString(wdbData.xeVerifiche)

                        For Each it In wdbData.xeCrossGA_WDB_Code
                            .xeCrossGA_WDB_Code.Add(<xeGA_WDB_Code GA=<%= it.GA %> WDBCode=<%= it.WDBCode %> WDBDescription=<%= it.WDB_CROSS_DESCR %>/>.ToString)
                        Next
                End Select

            Catch ex As Exception

            End Try

        End With

        Return ret

    End Function

    ''' <summary>
    ''' trasforma un oggetto di IEnumerable di XElement in un oggetto List(Of string)
    ''' utile per una corretta serializzazione lato server
    ''' </summary>
    Private Function convertItemToString(ByVal originale As IEnumerable(Of XElement)) As List(Of String)
        ' Each element is serialized on its own with XElement.ToString, so the client receives
        ' standalone XML fragments to parse again; a Nothing input throws at the For Each.
        Dim convertito As New List(Of String)
        For Each x In originale
            convertito.Add(x.ToString)
        Next
        Return convertito
    End Function

#End Region

#End Region


End Class
