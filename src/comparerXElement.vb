Imports System.Xml.Linq

''' <summary>
''' Holds one form field built from a label row and its value row; a non-numeric ordine makes CLng
''' throw in the constructor.
''' </summary>
Friend Structure olioTemp
 Friend Property ID As String
 Friend Property Desc As String
 Friend Property Valore As String
 Friend Property CampoChiave As String
 Friend Property Ordine As Long

 ' descrizione is the label row (id 100) of dtmdata, valore the value row (id 101) of the same form_id.
 Friend Sub New(descrizione As XElement, valore As XElement)
  ID = descrizione.@form_id
  Desc = descrizione.@testo
  Me.Valore = valore.@testo
  CampoChiave = descrizione.@campo_chiave
  Ordine = CLng(descrizione.@ordine)
 End Sub
End Structure

''' <summary>
''' Treats two XElements as equal when all ten listed attributes match, so it can serve as the
''' comparer for LINQ set operations on these rows.
''' </summary>
Friend Class comparerXElementFromTagdata
Implements IEqualityComparer(Of XElement)

Friend Function Uguale(ByVal x As XElement, ByVal y As XElement) As Boolean
 If x Is y Then Return True
 If x Is Nothing OrElse y Is Nothing Then Return False

 ' Each element must carry all ten attributes. RifIDTagliando is compared as a decimal after a
 ' comma becomes a point, so "1,50" equals "1.5". The other attributes compare as text.
 Return x.@Ordine = y.@Ordine AndAlso
  x.@OrdTag = y.@OrdTag AndAlso
  x.@RifIDVerifica = y.@RifIDVerifica AndAlso
  x.@RifIDControllo = y.@RifIDControllo AndAlso
  Convert.ToDecimal(x.@RifIDTagliando.Replace(",", "."), System.Globalization.CultureInfo.InvariantCulture) = Convert.ToDecimal(y.@RifIDTagliando.Replace(",", "."), System.Globalization.CultureInfo.InvariantCulture) AndAlso
  x.@RifIDDoc = y.@RifIDDoc AndAlso
  x.@TGGNumber = y.@TGGNumber AndAlso
  x.@DOCNumber = y.@DOCNumber AndAlso
  x.@RifIDMach = y.@RifIDMach AndAlso
  x.@WDBNumber = y.@WDBNumber
End Function
Private Function Equals1(ByVal x As XElement, ByVal y As XElement) As Boolean Implements IEqualityComparer(Of XElement).Equals
 Return Uguale(x, y)
End Function

''' <summary>
''' A missing attribute makes GetHashCode throw here.
''' </summary>
Friend Function PrendiCodiceHash(ByVal _item As XElement) As Integer
 If _item Is Nothing Then Return 0

 Dim hashOrdine = _item.@Ordine.GetHashCode
 Dim hashOrdTag = _item.@OrdTag.GetHashCode
 Dim hashRifIDVerifica = _item.@RifIDVerifica.GetHashCode
 Dim hashRifIDControllo = _item.@RifIDControllo.GetHashCode
 ' Hashing the decimal rather than the text keeps the hash in step with Uguale: "1,50" and "1.5"
 ' both hash as 1.5.
 Dim hashRifIDTagliando = Convert.ToDecimal(_item.@RifIDTagliando.Replace(",", "."), System.Globalization.CultureInfo.InvariantCulture).GetHashCode
 Dim hashRifIDDoc = _item.@RifIDDoc.GetHashCode
 Dim hashTGGNumber = _item.@TGGNumber.GetHashCode
 Dim hashDOCNumber = _item.@DOCNumber.GetHashCode
 Dim hashRifIDMach = _item.@RifIDMach.GetHashCode
 Dim hashWDBNumber = _item.@WDBNumber.GetHashCode

 ' XOR of the ten parts gives elements that Uguale calls equal the same hash.
 Return hashOrdine Xor hashOrdTag Xor hashRifIDVerifica Xor hashRifIDControllo Xor hashRifIDTagliando Xor hashRifIDDoc Xor hashTGGNumber Xor hashDOCNumber Xor hashRifIDMach Xor hashWDBNumber
End Function

Private Function GetHashCode1(ByVal _item As XElement) As Integer Implements IEqualityComparer(Of XElement).GetHashCode
 Return PrendiCodiceHash(_item)
End Function
End Class
