''' <summary>
''' Keeps three shared, process-wide lists of logged-in users, selected vehicles and selected
''' articles, each entry tagged with a userinfo string. clearOlds removes the entries with a given
''' userinfo from whichever lists its flags pick. The vehicle Add clears that userinfo's older
''' vehicles before appending, so after it runs only the newest vehicle for that userinfo remains.
''' The article Add passes every flag False and only appends.
''' </summary>
Public Module utenti_loggati
Public lista_utenti_loggati As New List(Of utente_loggato)
' clearOlds elimina eventuali elementi meno recenti della lista "utenti_loggati"/"veicoli_selezionati"/"articoli_selezionati" che hanno lo userinfo passato per parametro
Public Sub clearOlds(ByVal userinfo As String, ByVal alsoListaUtenti As Boolean, ByVal alsoListaVeicoli As Boolean, ByVal alsoListaArticoli As Boolean)
 ' Any exception is swallowed, so if one RemoveAll throws, the lists after it stay unchanged.
 Try
  ' VB string equality treats Nothing and "" as equal, so passing Nothing also removes entries
  ' whose userinfo is "".
  If alsoListaUtenti Then lista_utenti_loggati.RemoveAll(Function(f) f.userinfo = userinfo)
  If alsoListaVeicoli Then lista_veicoli_selezionati.RemoveAll(Function(f) f.userinfo = userinfo)
  If alsoListaArticoli Then lista_articoli_selezionati.RemoveAll(Function(f) f.userinfo = userinfo)
 Catch ex As Exception
 End Try
End Sub
End Module

Public Class utente_loggato
Public Property token As String
Public Property userinfo As String
Public Property gruppo As String

Public Sub New()
 token = ""
 userinfo = ""
 gruppo = ""
End Sub
End Class

 ' modulo Wrapper per utilizzare direttamente (permetterne il data-binding) lista_veicoli_selezionati
Public Module veicoli_selezionati
Public lista_veicoli_selezionati As New List(Of veicolo_selezionato)
Public Sub Add(ByVal vs As veicolo_selezionato)
 ' Example: with vehicles for "u1" and "u2" listed, adding a new "u1" vehicle leaves the "u2" one
 ' plus the new "u1" one.
 clearOlds(vs.userinfo, False, True, False)
 lista_veicoli_selezionati.Add(vs)
End Sub
End Module

Public Class veicolo_selezionato
Public Property userinfo As String
Public Property manuName As String
Public Property modName As String
Public Property carName As String
Public Property motorCodes As String
Public Property manuID As String
Public Property modId As String
Public Property carId As String
Public Property carType As String
Public Property CV As String
Public Property KW As String

Public Sub New()
 userinfo = ""
 manuName = ""
 modName = ""
 carName = ""
 motorCodes = ""
 manuID = ""
 modId = ""
 carId = ""
 carType = ""
 CV = ""
 KW = ""
End Sub
End Class

' modulo Wrapper per utilizzare direttamente (permetterne il data-binding) lista_articoli_selezionati
Public Module articoli_selezionati
Public lista_articoli_selezionati As New List(Of articolo_selezionato)
Public Sub Add(ByVal ar As articolo_selezionato)
 ' gli articoli meno recenti li elimina SetArticoloSelezionato, una volta per tutti quelli inviati insieme
 clearOlds(ar.userinfo, False, False, False)
 lista_articoli_selezionati.Add(ar)
End Sub
End Module

Public Class articolo_selezionato
Public Property userinfo As String
Public Property articleNumber As String
Public Property articleDescription As String
Public Property articleAdditionaDescriptions As String()
Public Property articlePrice As String
Public Property quantity As String
Public Property time As String

Public Sub New()
 userinfo = ""
 articleNumber = ""
 articleDescription = ""
 ' Unlike the string properties, this starts as Nothing, so readers must check for Nothing before
 ' indexing.
 articleAdditionaDescriptions = Nothing
 articlePrice = ""
 quantity = ""
 time = ""
End Sub
End Class
