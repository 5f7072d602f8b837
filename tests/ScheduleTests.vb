''' <summary>The service schedule jobs, against the Wdb stand-in started here on the port that tests/app.config names.</summary>
Public Class ScheduleTests
    ' The address that tests/app.config gives wdbData as its WdbBaseUrl.
    Private Const Prefix As String = "http://127.0.0.1:8093/"
    Private ReadOnly ul As utente_loggato = Login()
    Private ReadOnly svc As New dllDomainService()

    Shared Sub New()
        WdbServer.Start(Prefix)
    End Sub

    Private Shared Function Steps(car As String, ParamArray links As String()) As XElement()
        Return links.Select(Function(k) <p wdbCarId=<%= car %> wdbLinkID=<%= k %> wdbDescription=<%= k %>/>).ToArray()
    End Function

    Private Shared Function Services(primoStep As String) As String
        Return String.Join(", ", XElement.Parse(primoStep).Elements.Select(Function(c) c.@wdbDescription & c.<wdbPrimoStepChild02>.@OpText))
    End Function

    Private Shared Function Oil(o As String) As String
        Return String.Join("|", XElement.Parse(o).Attributes.Skip(1).Select(Function(a) a.Value))
    End Function

    <Fact>
    Public Sub CheckTagliandi()
        Dim rows = svc.checkTagliandi("1001", "car/{0}/series.ado", ul)
        Assert.Equal({"30.000 km", "60.000 km"}, rows.Select(Function(r) XElement.Parse(r).<DESC>.Value))
    End Sub

    <Fact>
    Public Sub RipristinaTagliandi()
        Assert.Equal(2, svc.ripristinaTagliandi("1001", ul).Count)
    End Sub

    <Fact>
    Public Sub PrimoStep()
        Dim r = svc.GetTagliandiPrimoStep(Steps("1001", "1"), {<p wdbCarId="1001"/>}, ul)
        Assert.Equal("Sostituzione filtro olio+, Sostituzione olio motore+", Services(r.xePrimoStep.Single()))
        Assert.Equal("101", XElement.Parse(r.xeTagDataRicambi.Single()).@rife_id_art)
        Assert.Equal("4,2|C3|5W-40|9.55535-S2", Oil(r.xeAllOli.Single()))
    End Sub

    <Fact>
    Public Sub SecondoStep()
        Assert.True(svc.GetTagliandiSecondoStep(Steps("1001", "1"), "#", "1", ul).haRicambi)
        Dim c = svc.GetTagliandiSecondoStep(Nothing, "Controlli", "", ul)
        Assert.Equal({2, 2}, {c.xeControlli.Count, c.xeVerifiche.Count})
        Dim r = svc.GetTagliandiSecondoStep(Nothing, "Ricambi", "", ul)
        Assert.Equal({2, 2, 3}, {r.xeControlli.Count, r.xeVerifiche.Count, r.xeCrossGA_WDB_Code.Count})
    End Sub

    ' Groups close when a kind repeats; a second ACEA takes the previous group's oil; litres are averaged
    ' and shared; a bracket repeated within a group is dropped; ALTRO is left out.
    <Fact>
    Public Sub OilsGroupedInOrder()
        Dim r = svc.GetTagliandiPrimoStep(Steps("1001", "1"), {<p wdbCarId="1002"/>}, ul)
        Assert.Equal({"4,5|C3  (4,5)|5W-30|VW 504 00", "4,5|C2  (3,8)|5W-30  (4,5)|VW 504 00"},
                     r.xeAllOli.Select(AddressOf Oil))
    End Sub

    ' Services by ord_tag; parts gathered over the steps once each, disabled ones left out; "+" where a part is tied.
    <Fact>
    Public Sub StepsAndParts()
        Dim r = svc.GetTagliandiPrimoStep(Steps("1002", "1", "2", "3"), New XElement() {}, ul)
        Assert.Equal({"Sostituzione filtro olio+, Sostituzione olio motore+", "Sostituzione olio motore+", "Sostituzione filtro aria"}, r.xePrimoStep.Select(AddressOf Services))
        Assert.Equal(3, r.xeTagDataRicambi.Count)
    End Sub

    <Fact>
    Public Sub TokenRenewedWhenServerForgetsIt()
        svc.ripristinaTagliandi("1002", ul)
        WdbServer.Stop()
        WdbServer.Start(Prefix)
        Assert.Single(svc.ripristinaTagliandi("1002", ul))
    End Sub
End Class
