' Builds oil recommendation elements for a car from the remote mechanical-data rows. gestioneOli
' fetches and pairs the rows, normalises each value with ricavaValoreDefinitivo, and groups
' specification, viscosity and ACEA values into entries through aggiungiOlio. aggiungiOlio resets
' the caller's grouping variables through ByRef arguments. A last pass stamps the litres on every
' entry and strips repeated parenthesised alternatives. A nested comparer makes articles equal
' when their GenericArticleId matches.
Imports System.Web
Imports System.Web.Hosting
Imports System.Security.Cryptography
Imports System.Web.UI
Imports System.ServiceModel.DomainServices
Imports System.ServiceModel.DomainServices.Hosting
Imports System.ServiceModel.DomainServices.Server

Imports A4Library


Partial Public Class dllDomainService

    Inherits System.ServiceModel.DomainServices.Server.DomainService

    ''' <summary>
    ''' Adds entries to xeAllOli in place and changes every element in it, including any that were
    ''' there before the call. Any exception ends the work silently, so the list keeps whatever was
    ''' added up to that point.
    ''' </summary>
    Private Sub gestioneOli(ByRef xeAllOli As List(Of XElement), xeWdbParametersDatiMeccanici As List(Of XElement))
        Try
            If xeWdbParametersDatiMeccanici IsNot Nothing AndAlso xeWdbParametersDatiMeccanici.Count > 0 Then
                ' Only the first parameter element's wdbCarId is used, even when the list holds
                ' more elements.
                Dim xeDatiMeccanici As XElement = XElement.Parse(wdbData.APICall(String.Format("car/{0}/dtmdata.ado", xeWdbParametersDatiMeccanici(0).@wdbCarId)))
                Dim xesVolBody = From t1 In xeDatiMeccanici...<table>.<row> Where (t1.@id = "100") Select t1
                Dim xesCorBody = From t1 In xeDatiMeccanici...<table>.<row> Where (t1.@id = "101") Select t1
                If xesVolBody.Any AndAlso xesCorBody.Any Then
                    ' Rows 100 and 101 are paired by form_id, with row 100 giving the description
                    ' and row 101 the value of each olioTemp.
                    Dim xesOliTemp = From t1 In xesVolBody _
                                     Join t2 In xesCorBody On t1.@form_id Equals t2.@form_id _
                                     Select New olioTemp(descrizione:=t1, valore:=t2)
                    If xesOliTemp.Any Then
                        ' Sorting by Ordine matters because the loop below groups fields by their
                        ' order of arrival.
                        Dim xlOliToMerge = (From f In xesOliTemp Where f.CampoChiave <> "ALTRO" Order By f.Ordine).ToList()
                        If xlOliToMerge IsNot Nothing AndAlso xlOliToMerge.Count > 0 Then
                            Dim sSpecifica As String = ""
                            Dim sViscosita As String = ""
                            Dim sAcea As String = ""

                            Dim sSpecificaOld As String = ""
                            Dim sViscositaOld As String = ""

                            Dim sLitriAlternativa As String = ""
                            Dim bDoppioAcea As Boolean = False
                            ' A group is flushed when a field that is already set comes round
                            ' again. For example, SPECIFICA A, VISCOSITA 5W30, ACEA C3, ACEA C2
                            ' yields the entry (C3, 5W30, A) at the second ACEA. The final flush
                            ' then adds (C2, 5W30, A), because a trailing ACEA reuses the previous
                            ' group's viscosity and specification.
                            For Each oaa In xlOliToMerge
                                Dim valoreFinale As String = ricavaValoreDefinitivo(oaa.CampoChiave, oaa.Valore, oaa.Desc)
                                Select Case oaa.CampoChiave
                                    Case "SPECIFICA"
                                        If sSpecifica <> "" Then
                                            aggiungiOlio(sSpecifica, sViscosita, sAcea, sSpecificaOld, sViscositaOld, xeAllOli, False)
                                        End If
                                        sSpecifica = valoreFinale
                                        bDoppioAcea = False
                                    Case "VISCOSITA"
                                        If sViscosita <> "" Then
                                            aggiungiOlio(sSpecifica, sViscosita, sAcea, sSpecificaOld, sViscositaOld, xeAllOli, False)
                                        End If
                                        sViscosita = valoreFinale
                                        bDoppioAcea = False
                                    Case "ACEA"
                                        If sAcea <> "" Then
                                            ' An ACEA that follows another ACEA with no
                                            ' specification or viscosity in between takes the
                                            ' saved previous pair instead of empty values.
                                            aggiungiOlio(sSpecifica, sViscosita, sAcea, sSpecificaOld, sViscositaOld, xeAllOli, sSpecifica = "" AndAlso sViscosita = "")
                                        End If
                                        sAcea = valoreFinale
                                        bDoppioAcea = True
                                    Case "LITRI"
                                        sLitriAlternativa = valoreFinale
                                End Select
                            Next
                            ' A lone LITRI value still adds an entry with empty value2 to value4,
                            ' so the litres have an element to be written onto.
                            If (sSpecifica <> "" OrElse sViscosita <> "" OrElse sAcea <> "") OrElse (sLitriAlternativa <> "") Then
                                aggiungiOlio(sSpecifica, sViscosita, sAcea, sSpecificaOld, sViscositaOld, xeAllOli, If(bDoppioAcea, sSpecifica = "" AndAlso sViscosita = "", False))
                            End If
                            ' The litres go onto every entry. After that, the text in brackets in
                            ' value3 or value4 is removed when it repeats one already seen in an
                            ' earlier attribute of the same entry.
                            For Each xe In xeAllOli
                                xe.@value1 = sLitriAlternativa

                                Dim lAlternativa As New List(Of String)
                                If xe.@value2.Contains("(") AndAlso xe.@value2.Contains(")") Then
                                    Dim iStart As Integer = xe.@value2.IndexOf("(") + 1
                                    Dim sLitri As String = xe.@value2.Substring(iStart, xe.@value2.IndexOf(")") - iStart).Trim
                                    lAlternativa.Add(sLitri)
                                End If

                                If xe.@value3.Contains("(") AndAlso xe.@value3.Contains(")") Then
                                    Dim iStart As Integer = xe.@value3.IndexOf("(") + 1
                                    Dim iEnd As Integer = xe.@value3.IndexOf(")") - iStart
                                    Dim sLitri As String = xe.@value3.Substring(iStart, iEnd).Trim
                                    If lAlternativa.Contains(sLitri) Then
                                        ' Removes from "(" through ")" inclusive. For "5W30  (
                                        ' 0W30 )", iStart is 7 and iEnd is 6, so Remove(6, 8)
                                        ' leaves "5W30".
                                        xe.@value3 = xe.@value3.Remove(iStart - 1, iEnd + 2).Trim
                                    Else
                                        lAlternativa.Add(sLitri)
                                    End If
                                End If

                                If xe.@value4.Contains("(") AndAlso xe.@value4.Contains(")") Then
                                    Dim iStart As Integer = xe.@value4.IndexOf("(") + 1
                                    Dim iEnd As Integer = xe.@value4.IndexOf(")") - iStart
                                    Dim sLitri As String = xe.@value4.Substring(iStart, iEnd).Trim
                                    If lAlternativa.Contains(sLitri) Then
                                        xe.@value4 = xe.@value4.Remove(iStart - 1, iEnd + 2).Trim
                                    Else
                                        lAlternativa.Add(sLitri)
                                    End If
                                End If

                            Next
                        End If

                    End If
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Every entry gets id 2.0020 and an empty value1, which is filled in later by gestioneOli.
    ''' </summary>
    Private Sub aggiungiOlio(ByRef sSpecifica As String, ByRef sViscosita As String, ByRef sAcea As String, ByRef sSpecificaOld As String, ByRef sViscositaOld As String, ByRef xeAllOli As List(Of XElement), bDoppioAcea As Boolean)

        If Not bDoppioAcea Then
            xeAllOli.Add(<wdbOlio id="2.0020" value1="" value2=<%= sAcea %> value3=<%= sViscosita %> value4=<%= sSpecifica %>></wdbOlio>)
        Else
            ' In the doppio-ACEA case, the viscosity and specification come from the previously
            ' flushed group rather than the current one.
            xeAllOli.Add(<wdbOlio id="2.0020" value1="" value2=<%= sAcea %> value3=<%= sViscositaOld %> value4=<%= sSpecificaOld %>></wdbOlio>)

        End If
        ' The previous pair is kept only after a normal flush. It is cleared after a doppio-ACEA
        ' flush, so a third chained ACEA gets empty viscosity and specification.
        If Not bDoppioAcea Then
            sSpecificaOld = sSpecifica
            sViscositaOld = sViscosita
        Else
            sSpecificaOld = ""
            sViscositaOld = ""

        End If
        ' Clearing these through ByRef is what lets the caller's loop start the next group.
        sSpecifica = ""
        sViscosita = ""
        sAcea = ""
    End Sub

    ''' <summary>
    ''' Returns the value followed by its cleaned description in brackets. Any exception makes it
    ''' return an empty string.
    ''' </summary>
    Private Function ricavaValoreDefinitivo(chiave As String, valore As String, descrizione As String) As String
        Dim valoreFinale As String = ""
        Try
            Select Case chiave
                Case "ACEA"
                    If descrizione.ToLower.StartsWith("alternativo") Then
                        descrizione = descrizione.Remove(0, 11).Trim
                    End If
                Case "VISCOSITA"
                    ' The match checks 8 letters, but 9 characters are removed, so the character
                    ' right after the prefix goes too.
                    If descrizione.ToLower.StartsWith("viscosit") Then
                        descrizione = descrizione.Remove(0, 9).Trim
                    End If
                Case "SPECIFICA"
                    If descrizione.ToLower.StartsWith("specifica costruttore") Then
                        descrizione = descrizione.Remove(0, 21).Trim
                    End If
                Case "LITRI"
                    ' For a range such as "4-5", the positive parts are averaged and rounded to
                    ' one decimal, giving 4.5, which is formatted with the current culture.
                    If valore.Contains("-") Then
                        Dim sappar As String() = valore.Split(New String() {"-"}, StringSplitOptions.RemoveEmptyEntries)
                        Dim lLitri As New List(Of Double)
                        For Each item In sappar
                            Dim sItem As String = item.Trim
                            If item IsNot Nothing AndAlso item <> "" Then
                                Dim dItem As Double = 0
                                Double.TryParse(item, dItem)
                                If dItem > 0 Then
                                    lLitri.Add(dItem)
                                End If
                            End If
                        Next
                        ' If no part parses to a positive number, Average throws on the empty
                        ' list, and the Catch makes the result empty.
                        valore = Math.Round(lLitri.Average, 1).ToString
                    End If
                    ' Litres never carry a description.
                    descrizione = ""
            End Select
            ' A description already starting with "(" or ending with ")" is left unwrapped. For
            ' example, "Viscosità 0W30" with value 5W30 becomes "5W30  ( 0W30 )".
            If descrizione.Length > 0 AndAlso Not descrizione.StartsWith("(") AndAlso Not descrizione.EndsWith(")") Then
                descrizione = "( " + descrizione + " )"
            End If
            valoreFinale = (valore + "  " + descrizione).Trim
        Catch ex As Exception

        End Try
        Return valoreFinale
    End Function

    ''' <summary>
    ''' Compares articles only by GenericArticleId, so two articles with the same id but different
    ''' other fields count as duplicates.
    ''' </summary>
    Private Class comparerA4GenericArticlesByManufacturer6D
        Implements IEqualityComparer(Of A4GenericArticlesByManufacturer6D)

        Friend Function Uguale(ByVal x As A4GenericArticlesByManufacturer6D, ByVal y As A4GenericArticlesByManufacturer6D) As Boolean Implements IEqualityComparer(Of A4GenericArticlesByManufacturer6D).Equals
            If x Is y Then Return True
            ' Verify whether x or y is null. 

            If x Is Nothing OrElse y Is Nothing Then
                Return False
            End If
            ' Two non-null articles are equal exactly when their ids match, which keeps this
            ' consistent with the hash below.
            Return (x.GenericArticleId = y.GenericArticleId)

        End Function

        Friend Function PrendiCodiceHash(ByVal _item As A4GenericArticlesByManufacturer6D) As Integer Implements IEqualityComparer(Of A4GenericArticlesByManufacturer6D).GetHashCode
            'Check whether the object is null 

            If _item Is Nothing Then
                ' All null items share hash 0, which matches Uguale treating two Nothing values as
                ' equal through the reference check.
                Return 0
            End If
            'Get hash code for the GenericArticleId field. 
            Dim hashGenericArticleId As Integer = _item.GenericArticleId.GetHashCode()
            Return hashGenericArticleId
        End Function
    End Class

End Class
