Imports System.IO
Imports System.Net
Imports System.Resources
Imports System.Security.Cryptography
Imports System.Text

Imports System.Xml.Linq

Imports net.belrelix.functions

Public Class wdbData

#Region "Dichiarazioni Globali"

 Const BASEURL As String = "http://webapi.wdbdata.net/v1/ralvaria"
 Private Shared ReadOnly urlBase As String = If(System.Configuration.ConfigurationManager.AppSettings("WdbBaseUrl"), BASEURL)
 Const APPKEY As String = "00000000-0000-0000-0000-000000000000"
 Const PREFIX As String = "RALVARIA-WDB-"
 ' Specs in base64
 ' AES-256/CBC/PKCS7Padding 256 chiave - PBKDF2 rfc2898

 Const AESbit As Integer = 256
 Const IVsize As Integer = 128

 Private Shared _tokenWDB As String = ""
 Private Shared ReadOnly Property tokenWDB() As String
  Get
   If _tokenWDB = "" Then
    _tokenWDB = GetToken()
   End If
   Return _tokenWDB
  End Get
 End Property

 Private Shared _xeControlli As IEnumerable(Of XElement) = Nothing ' Inizializzazione della variabile per ricevere il XElement (all'inizio e' nullo)
 Friend Shared ReadOnly Property xeControlli() As IEnumerable(Of XElement)
  Get
   If _xeControlli Is Nothing Then
    Dim res As String = wdbData.APICall("tables/TCONTROLLO.ado")
    If res <> "" Then
     ' come da <xsd:element name="rows"> ora puntiamo a TUTTI gli elementi"row"
     _xeControlli = XElement.Parse(res).Descendants("row")
    End If
   End If
   Return _xeControlli
  End Get
 End Property
 Private Shared _xeVerifiche As IEnumerable(Of XElement) = Nothing ' Inizializzazione della variabile per ricevere il XElement (all'inizio e' nullo)
 Friend Shared ReadOnly Property xeVerifiche() As IEnumerable(Of XElement)
  Get
   If _xeVerifiche Is Nothing Then
    Dim res As String = wdbData.APICall("tables/TVERIFICA.ado")
    If res <> "" Then
     ' come da <xsd:element name="rows"> ora puntiamo a TUTTI gli elementi"row"
     _xeVerifiche = XElement.Parse(res).Descendants("row")
    End If
   End If
   Return _xeVerifiche
  End Get
 End Property
 Private Shared _xeCrossGA_WDB_Code As net.belrelix.functions.A4WdbCrossGA() = Nothing
 Friend Shared ReadOnly Property xeCrossGA_WDB_Code() As net.belrelix.functions.A4WdbCrossGA()
  Get
   If _xeCrossGA_WDB_Code Is Nothing Then
    Dim res As net.belrelix.functions.A4WdbCrossGA() = Nothing
    Try
     res = A4Library.Originals.Eurotax.EurotaxFunctions.GetGAListFromWDBCode("")
    Catch ex As Exception
    End Try
    _xeCrossGA_WDB_Code = res
   End If
   Return _xeCrossGA_WDB_Code
  End Get
 End Property

#End Region

#Region "Funzioni di Crypt"


 Private Shared Function HEX(b As Byte()) As String

  Dim sb = New StringBuilder(b.Length * 2)
  For Each v As Byte In b
   sb.Append(String.Format("{0:X2}", v))
  Next
  Return sb.ToString()
 End Function

 Private Shared Function BIN(h As String) As Byte()

  Dim b As Byte() = New Byte(h.Length \ 2 - 1) {}
  For i As Integer = 0 To h.Length - 1 Step 2
   b(i \ 2) = Convert.ToByte(h.Substring(i, 2), 16)
  Next
  Return b
 End Function

 Private Shared Function GetToken() As String

  Try

   Dim xeUserInfo As XElement = New XElement("user", New XAttribute("id", "ID_AbsoluteSL"))
   xeUserInfo.Add(New XElement("name", "AbsoluteSL"))

   Dim strUserInfo As String = xeUserInfo.ToString(SaveOptions.DisableFormatting)
   Dim KeyID As String = New Guid(APPKEY).GetHashCode().ToString()
   Dim E As String = HEX(AESCrypt(APPKEY, strUserInfo, True))
   Dim url As String = urlBase & "/auth/gettoken?keyid=" & KeyID & "&userinfo=" & E  ' HEX
   Dim HTTPReq As WebRequest = WebRequest.Create(url)
   Dim respC As String = wdbData.ReadContent(HTTPReq.GetResponse())
   ' rimuove quotes(")
   respC = respC.Replace("""", "")
   ' GetResponse Decrypt
   Return wdbData.AESDecrypt(APPKEY, wdbData.BIN(respC), True)

  Catch ex As WebException
   Dim webResponse As HttpWebResponse = DirectCast(ex.Response, HttpWebResponse)
   If webResponse IsNot Nothing Then webResponse.Close()
   Return ""
  Catch ex As Exception
   Return ""
  End Try
 End Function
 Friend Shared Function APICall(ByVal urlResource As String, Optional ByVal bRiprova As Boolean = True) As String
  Try
   ' per garantire che le chiamate (successive) vadano a buon fine bisogna reinstanziare l'http e quindi
   ' tokenWDB lo leggiamo necessariamente con la GET .... in questo modo si va a capo all'errore 504 e rigenera anche il token
   ' .... in caso di errore bisogna NECESSARIAMENTE riprovare ottenendo un potenzialmente NUOVO token ! ....
   If tokenWDB <> "" Then
    Dim url As String = urlBase & "/" & tokenWDB & "/" & urlResource
    Dim HTTPReq As WebRequest = WebRequest.Create(url)
    Using reader As New StreamReader(HTTPReq.GetResponse().GetResponseStream())
     Return reader.ReadToEnd()
    End Using

   Else
    Throw New Exception()
    ' errore di caricamento token
   End If
  Catch ex As WebException
   Dim webResponse As HttpWebResponse = DirectCast(ex.Response, HttpWebResponse)
   Dim bScaduto As Boolean = webResponse IsNot Nothing AndAlso webResponse.StatusCode = HttpStatusCode.GatewayTimeout
   If webResponse IsNot Nothing Then webResponse.Close()
   If bScaduto AndAlso bRiprova Then
    ' se e' scaduto riceverò un 504  e provvedo a ricevere un nuovo token e REINVIO la stessa richiesta
    _tokenWDB = GetToken()
    ' richiamo la funzione una sola volta: un secondo 504 col nuovo token restituisce ""
    Return APICall(urlResource, False)
   End If
   Return ""
  Catch ex As Exception
   Return ""
  End Try
 End Function
 Private Shared Function ReadContent(ByVal response As WebResponse) As String
  ' GetResponse Decrypt
  Using reader As New StreamReader(response.GetResponseStream())
   Return reader.ReadToEnd()
  End Using
 End Function
 Private Shared Function AESCrypt(ByVal guidAppKey As String, ByVal xmlUserInfo As String, Optional ByVal clientSide As Boolean = True) As Byte()

  ' Genera la chiave a partire dalla ParentID e comune a tutte le chiamate (la THIS).
  Dim UTCdate As DateTime = DateTime.UtcNow

  Dim Password As String = HEX(New Guid(guidAppKey).ToByteArray)

  ' inverte i primi e l'ultimi 16 caratteri e ora simmetrica con decrypt
  Password = Password.Substring(If(clientSide, 0, 16), 16)

  ' Genera il Sale a partire dalla data UTC (il formato stringa imposto DEVE essere sincrono con quello della chiamata a WADIG !!!
  Dim salt As Byte() = Encoding.ASCII.GetBytes(PREFIX & UTCdate.ToString("ddMMyyyy"))
  ' ad ogni giorno esce un hash diverso grazie ad un add unendo la conversione di un ordinale json del giorno dell'anno

  ' Genera i vettori IV e la Chiave.
  ' generazione secondo RFC 2898
  Dim Derivation As New Rfc2898DeriveBytes(Password, salt, 1000 + UTCdate.DayOfYear)
  ' ad ogni giorno esce un hash diverso grazie ad un passo in piu' riferita ad un valore del passato
  Dim key() As Byte = Derivation.GetBytes(AESbit \ 8)
  Dim IV() As Byte = Derivation.GetBytes(IVsize \ 8)
  Dim inArray As Byte() = Encoding.Default.GetBytes(xmlUserInfo)

  Using rijndaelManaged As New RijndaelManaged()
   rijndaelManaged.BlockSize = IVsize
   rijndaelManaged.KeySize = AESbit
   rijndaelManaged.Padding = PaddingMode.PKCS7
   rijndaelManaged.Mode = CipherMode.CBC
   rijndaelManaged.IV = IV
   rijndaelManaged.Key = key
   Return rijndaelManaged.CreateEncryptor().TransformFinalBlock(inArray, 0, inArray.Length)
  End Using
 End Function

 Private Shared Function AESDecrypt(ByVal guidAppKey As String, ByVal encrypted As Byte(), Optional ByVal clientSide As Boolean = True) As String

  Dim UTCdate As DateTime = DateTime.UtcNow
  Dim Password As String = HEX(New Guid(guidAppKey).ToByteArray)

  ' inverte i primi e l'ultimi 16 caratteri e ora simmetrica con l'encrypt
  Password = Password.Substring(If(clientSide, 16, 0), 16)

  ' Genera il Sale a partire dalla data UTC (il formato stringa imposto DEVE essere sincrono con quello della chiamata a WADIG !!!
  Dim salt As Byte() = Encoding.ASCII.GetBytes(PREFIX & UTCdate.ToString("ddMMyyyy"))
  ' ad ogni giorno esce un hash diverso grazie ad un add unendo la conversione di un ordinale json del giorno dell'anno

  ' Genera i vettori IV e la Chiave.
  ' generazione secondo RFC 2898
  Dim Derivation As New Rfc2898DeriveBytes(Password, salt, 1000 + UTCdate.DayOfYear)
  ' ad ogni giorno esce un hash diverso grazie ad un passo in piu' riferita ad un valore del passato
  Dim key() As Byte = Derivation.GetBytes(AESbit \ 8)
  Dim IV() As Byte = Derivation.GetBytes(IVsize \ 8)

  Using rijndaelManaged As New RijndaelManaged()
   rijndaelManaged.BlockSize = IVsize
   rijndaelManaged.KeySize = AESbit
   rijndaelManaged.Padding = PaddingMode.PKCS7
   rijndaelManaged.Mode = CipherMode.CBC
   rijndaelManaged.IV = IV
   rijndaelManaged.Key = key
   Dim l_decriptato() As Byte = rijndaelManaged.CreateDecryptor().TransformFinalBlock(encrypted, 0, encrypted.Length)
   Dim s_decriptata As String = System.Text.Encoding.Default.GetString(l_decriptato)
   Return s_decriptata
  End Using

 End Function

#End Region


End Class
