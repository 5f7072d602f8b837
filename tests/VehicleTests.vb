''' <summary>
''' Checks the service's vehicle lookups (makes, models, versions, engine codes and vehicle details)
''' against the data the service reaches. xUnit builds a new instance for each test, so every test
''' signs in afresh through Login in the field initializer. Each test asserts exact ids, names and
''' counts, so the expected values are tied to that data.
''' </summary>
Public Class VehicleTests
    Private ReadOnly ul As utente_loggato = Login()
    Private ReadOnly svc As New dllDomainService()

    <Fact>
    Public Sub GetMarche()
        Dim makes = svc.GetMarche("P", ul)
        ' The result is indexed by make id; 35, which holds FIAT, is the make passed to the other
        ' lookups in this class.
        Assert.Equal({"ALFA ROMEO", "FIAT"}, {makes(2), makes(35)})
    End Sub

    <Fact>
    Public Sub GetModelli()
        Assert.Equal({1001L, 1002L}, svc.GetModelli("P", 35, ul).Select(Function(m) m.ModelId))
    End Sub

    <Fact>
    Public Sub GetAllestimenti()
        Dim cars = svc.GetAllestimenti("P", "35", "1001", ul)
        ' Twenty-seven consecutive ids, 10001 through 10027, are expected in that order.
        Assert.Equal(Enumerable.Range(10001, 27).Select(Function(i) CLng(i)), cars.Select(Function(c) c.CarId))
        Assert.Equal("1.2 60", cars(0).TypeName)
    End Sub

    <Theory>
    <InlineData("937A", "Nessun risultato trovato!", 0, 0)>
    <InlineData("350a1", "", 0, 2)>
    <InlineData("188A", "", 4, 0)>
    <InlineData(Nothing, "Servizio non disponibile!", 0, 0)>
    Public Sub GetCodiciMotore(term As String, message As String, motors As Integer, cars As Integer)
        Dim r = svc.GetCodiciMotore(term, "P", "IT", "35", ul)
        Assert.Equal(message, r.messaggio)
        Assert.Equal(motors, r.listaCodiciMotore.Count)
        Assert.Equal(cars, r.listaAllestimenti.Count)
    End Sub

    <Fact>
    Public Sub GetCodiciMotore2()
        Dim r = svc.GetCodiciMotore2("P", 510, ul)
        Assert.Equal({20001L, 20002L}, r.listaAllestimenti.Select(Function(c) c.CarId))
        Assert.All(r.listaAllestimenti, Sub(c) Assert.Contains("937A1.000", c.MotorCodes))
    End Sub

    <Fact>
    Public Sub GetDettagliVeicolo()
        Assert.Equal("1.2 16V 80", svc.GetDettagliVeicolo("35", "1001", "10002", False, ul).veicoloAM.TypeName)
        ' The False call is checked on veicoloAM with a numeric id, and the True call on veicoloOE
        ' with the id E1001B.
        Assert.Equal("PUNTO 1.2 16V 80 5P", svc.GetDettagliVeicolo("35", "1001", "E1001B", True, ul).veicoloOE.Description)
    End Sub

    <Fact>
    Public Sub GetDettagliVeicoloPerCSV()
        Dim ids = Enumerable.Range(10001, 27).Select(Function(i) CLng(i)).Concat({20001L}).ToArray()
        Assert.Equal(ids, svc.GetDettagliVeicoloPerCSV(ids, ul).Select(Function(c) c.CarId))
    End Sub
End Class
