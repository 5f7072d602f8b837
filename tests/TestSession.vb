Imports System.Globalization
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Signs a user in as the example host's login does, under the it-IT culture the service expects.</summary>
Public Module TestSession
    Public Function Login(Optional user As String = "mario@officina") As utente_loggato
        Thread.CurrentThread.CurrentCulture = New CultureInfo("it-IT")
        ' wdbData reads its settings (app.config) before a test gives System.Web a request: on Mono the
        ' first HttpContext turns the configuration into the web one, which lacks them.
        Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(GetType(wdbData).TypeHandle)
        Assert.True(dllDomainService.AddAbsoluteUser(user, "segreta", True))
        Dim ul As New utente_loggato With {.userinfo = user, .token = Guid.NewGuid().ToString(), .gruppo = "officine"}
        utenti_loggati.clearOlds(user, True, False, False)
        utenti_loggati.lista_utenti_loggati.Add(ul)
        Return ul
    End Function
End Module
