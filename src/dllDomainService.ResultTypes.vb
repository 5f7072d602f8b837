' Plain result containers that a domain service can return, plus an empty partial part of the
' service class, which inherits DomainService and adds no members here. Most result classes pair
' one or two lists with a messaggio string whose two values the inline comments describe. List
' properties are created empty at construction, while array and single-object properties start as
' Nothing. P_RicambiDGItem is the only class with behaviour: each of its setters compares the new
' value with the stored one and raises PropertyChanged only on a change, so a bound view refreshes
' just the property that moved.
Imports System.ComponentModel
Imports System.ServiceModel.DomainServices.Hosting
Imports System.ServiceModel.DomainServices.Server

Partial Public Class dllDomainService
    Inherits DomainService

End Class

''' <summary>
''' Both vehicle properties start as Nothing, so a caller must check them before use; messaggio is
''' the only member with a non-Nothing default.
''' </summary>
Public Class dettagliVecolo_AM_OE
    Public Property veicoloOE As net.belrelix.functions.A4EurotaxModelType = Nothing
    Public Property veicoloAM As A4Library.A4VehiclesByIds = Nothing
    Public Property messaggio As String = "" ' Può essere valorizzato a 2 modi = "" --> vettore valorizzato oppure = "ERRORE" vettore vuoto
End Class

Public Class listaAllestimentiDaCodiceMotore
    ''' <summary>
    ''' Both lists are built by their initializers, so a fresh instance has two empty lists rather
    ''' than Nothing and can be filled with Add directly.
    ''' </summary>
    Public Property listaCodiciMotore As New List(Of A4Library.A4MotorsByCarTypeManuIdTerm)
    Public Property listaAllestimenti As New List(Of A4Library.A4VehiclesByIds)
    Public Property messaggio As String = "" ' Può essere valorizzato a 2 modi = "" --> vettore valorizzato oppure = "ERRORE" vettore vuoto
End Class

Public Class listeCategorie
    ''' <summary>
    ''' Both lists hold the same record type and start empty, so a reader can loop over them without
    ''' a Nothing check unless a caller replaces them.
    ''' </summary>
    Public Property lCatIniziali As New List(Of A4ChildNodesPattern_SL)
    Public Property lSearch_Tecdoc As New List(Of A4ChildNodesPattern_SL)
    Public Property messaggio As String = "" ' Può essere valorizzato a 2 modi = "" --> vettore valorizzato oppure = "ERRORE" vettore vuoto
End Class

''' <summary>
''' Flat record: each node refers to its parent only through ParentNodeId matched against another
''' record's AssemblyGroupNodeId, and no child collection is held.
''' </summary>
Public Class A4ChildNodesPattern_SL
    Public Property AssemblyGroupName As String
    Public Property AssemblyGroupNodeId As Long
    Public Property ParentNodeId As Long
End Class

Public Class ArticoliRD
    ''' <summary>
    ''' The article list starts empty, while lIds below starts as Nothing, so code reading lIds must
    ''' check for Nothing first.
    ''' </summary>
    Public Property lArticoliRD As New List(Of P_RicambiDGItem)
    Public Property lIds() As Long() = Nothing
End Class

Public Class P_RicambiDGItem
    Implements System.ComponentModel.INotifyPropertyChanged

    ''' <summary>
    ''' Leaves every field at its initializer: empty strings, zero ids, Ori and isTempario False,
    ''' carrelloAbilitato True and imgMarca Nothing.
    ''' </summary>
    Public Sub New()
        'do nothing
    End Sub

    ''' <summary>
    ''' Most values go straight into backing fields, so no PropertyChanged is raised for them. Ori
    ''' and isTempario pass through their setters, but during construction no handler can be
    ''' attached yet. carrelloAbilitato is not a parameter and stays True.
    ''' </summary>
    Public Sub New(ByVal imgMarcaPass As String, ByVal BrandNamePass As String, ByVal BrandNoPass As String, ByVal GenericArticleIdPass As Long, ByVal OriPass As Boolean, ByVal statoPass As String, ByVal imgStatoPass As String, ByVal imgArtPass As String, ByVal descAggiuntivaPass As String, ByVal prezzoPass As String, ByVal temparioPass As String, ByVal articleNamePass As String, ByVal articleIdPass As Long, ByVal articleNumberPass As String, ByVal isTemparioPass As Boolean)
        _imgMarca = imgMarcaPass
        _BrandName = BrandNamePass
        _BrandNo = BrandNoPass
        _GenericArticleId = GenericArticleIdPass
        Ori = OriPass
        _stato = statoPass
        _imgStato = imgStatoPass
        _imgArt = imgArtPass
        _descAggiuntiva = descAggiuntivaPass
        _prezzo = prezzoPass
        _tempario = temparioPass
        _articleName = articleNamePass
        _articleId = articleIdPass
        _articleNumber = articleNumberPass
        isTempario = isTemparioPass
    End Sub

    Private _imgMarca As String = Nothing
    Public Property imgMarca As String
        Get
            Return _imgMarca
        End Get
        Set(ByVal value As String)
            ' String overrides Equals, so assigning text equal to the current value raises
            ' nothing. Nothing and "" still count as different, so going from Nothing to "" does
            ' raise the event.
            If Not Object.Equals(_imgMarca, value) Then
                _imgMarca = value
                Me.OnPropertyChanged("imgMarca")
            End If
        End Set
    End Property

    Private _BrandName As String = ""
    Public Property BrandName As String
        Get
            Return _BrandName
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(_BrandName, value) Then
                _BrandName = value
                Me.OnPropertyChanged("BrandName")
            End If
        End Set
    End Property

    Private _BrandNo As String = ""
    Public Property BrandNo As String
        Get
            Return _BrandNo
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(_BrandNo, value) Then
                _BrandNo = value
                Me.OnPropertyChanged("BrandNo")
            End If
        End Set
    End Property

    Private _GenericArticleId As Long = 0
    Public Property GenericArticleId As Long
        Get
            Return _GenericArticleId
        End Get
        Set(ByVal value As Long)
            ' Both Longs are boxed for Object.Equals, which still compares their values. For
            ' example, 5 against 5 raises nothing and 5 against 6 raises the event.
            If Not Object.Equals(_GenericArticleId, value) Then
                _GenericArticleId = value
                Me.OnPropertyChanged("GenericArticleId")
            End If
        End Set
    End Property

    Private _Ori As Boolean = False
    Public Property Ori As Boolean
        Get
            Return _Ori
        End Get
        Set(ByVal value As Boolean)
            ' The comparison reads through the Ori getter, which returns _Ori, so it behaves the
            ' same as the field comparisons in the other setters.
            If Not Object.Equals(Ori, value) Then
                _Ori = value
                Me.OnPropertyChanged("Ori")
            End If
        End Set
    End Property

    Private _stato As String = ""
    Public Property stato As String
        Get
            Return _stato
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(_stato, value) Then
                _stato = value
                Me.OnPropertyChanged("stato")
            End If
        End Set
    End Property

    Private _imgStato As String = ""
    Public Property imgStato As String
        Get
            Return _imgStato
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(_imgStato, value) Then
                _imgStato = value
                Me.OnPropertyChanged("imgStato")
            End If
        End Set
    End Property

    Private _imgArt As String = ""
    Public Property imgArt As String
        Get
            Return _imgArt
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(_imgArt, value) Then
                _imgArt = value
                Me.OnPropertyChanged("imgArt")
            End If
        End Set
    End Property

    Private _descAggiuntiva As String = ""
    Public Property descAggiuntiva As String
        Get
            Return _descAggiuntiva
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(_descAggiuntiva, value) Then
                _descAggiuntiva = value
                Me.OnPropertyChanged("descAggiuntiva")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Price is kept as a String, so no number formatting or parsing happens here. Whatever text
    ''' the caller supplies is what a bound view shows.
    ''' </summary>
    Private _prezzo As String = ""
    Public Property prezzo As String
        Get
            Return _prezzo
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(_prezzo, value) Then
                _prezzo = value
                Me.OnPropertyChanged("prezzo")
            End If
        End Set
    End Property

    Private _tempario As String = ""
    Public Property tempario As String
        Get
            Return _tempario
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(_tempario, value) Then
                _tempario = value
                Me.OnPropertyChanged("tempario")
            End If
        End Set
    End Property

    Private _articleName As String = ""
    Public Property articleName As String
        Get
            Return _articleName
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(_articleName, value) Then
                _articleName = value
                Me.OnPropertyChanged("articleName")
            End If
        End Set
    End Property

    Private _articleId As Long = 0
    Public Property articleId As Long
        Get
            Return _articleId
        End Get
        Set(ByVal value As Long)
            If Not Object.Equals(_articleId, value) Then
                _articleId = value
                Me.OnPropertyChanged("articleId")
            End If
        End Set
    End Property

    Private _articleNumber As String = ""
    Public Property articleNumber As String
        Get
            Return _articleNumber
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(_articleNumber, value) Then
                _articleNumber = value
                Me.OnPropertyChanged("articleNumber")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Defaults to True, and no constructor sets it, so only a later assignment through the setter
    ''' turns it off and notifies listeners.
    ''' </summary>
    Private _carrelloAbilitato As Boolean = True
    Public Property carrelloAbilitato As Boolean
        Get
            Return _carrelloAbilitato
        End Get
        Set(ByVal value As Boolean)
            If Not Object.Equals(_carrelloAbilitato, value) Then
                _carrelloAbilitato = value
                Me.OnPropertyChanged("carrelloAbilitato")
            End If
        End Set
    End Property

    Private _isTempario As Boolean = False
    Public Property isTempario As Boolean
        Get
            Return _isTempario
        End Get
        Set(ByVal value As Boolean)
            If Not Object.Equals(_isTempario, value) Then
                _isTempario = value
                Me.OnPropertyChanged("isTempario")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Listeners receive the property name as a string. It must match the public property name
    ''' exactly for data binding to refresh the right member.
    ''' </summary>
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' RaiseEvent does nothing when no handler is attached, so setters are safe to call before
    ''' anything subscribes. Because the method is Overridable, a subclass can intercept every
    ''' notification in one place.
    ''' </summary>
    Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class

''' <summary>
''' classe che rappresenta il ritorno della query che estrae 
''' 
'''                                         Lista1
''' 
''' Soggetto della query sono gli item di A4Library.A4AssignedArticlesByIds2;
''' </summary>
''' <remarks></remarks>
Public Class R_GetDettagliLente
    ''' <summary>
    ''' Both lists are created empty by their initializers, so a result with no matches carries two
    ''' empty lists rather than Nothing.
    ''' </summary>
    Public Property R_Lista1 As List(Of A4AssignedArticlesByIds2_SL) = New List(Of A4AssignedArticlesByIds2_SL)
    Public Property R_Lista2 As List(Of A4Library.A4ArticleLinkedAllLinkingTarget) = New List(Of A4Library.A4ArticleLinkedAllLinkingTarget)
End Class


''' <summary>
''' None of these members has an initializer, so every array and the AssignedArticle object are
''' Nothing until a caller fills them.
''' </summary>
Public Class A4AssignedArticlesByIds2_SL
    Public Property ArticleDocuments As A4Library.A4ArticleDocuments()
    Public Property AssignedArticle As A4Library.A4AssignedArticleSearch
    Public Property EanNumber As String()
    Public Property UsageNumbers As String()
End Class

''' <summary>
''' There are no initializers here either, so every member starts as Nothing, and consumers must
''' check each one before use. Two members use the _SL types A4ImmediateAttributs_SL and
''' A4NormalAustausch_SL, and the rest come from A4Library.
''' </summary>
Public Class A4DirectArticlesByIds2_SL
    Public Property ArticleAttributes As A4Library.A4AssignedArticleAttributs()
    Public Property ArticleDocuments As A4Library.A4ArticleDocuments()
    Public Property ArticleInfo As A4Library.A4AssignedArticleInfos()
    Public Property ArticlePrices As A4Library.A4ArticlePrices()
    Public Property AssignedArticle As A4Library.A4AssignedArticleSearch
    Public Property DirectArticle As A4Library.A4DirectArticleSearch
    Public Property DocumentData As A4Library.A4ArticleDocumentsByDocId()
    Public Property EanNumber As String()
    Public Property ImmediateAttributs As A4ImmediateAttributs_SL()
    Public Property ImmediateInfo As A4Library.A4ImmediateInfos()
    Public Property MainArticle As A4Library.A4MainArticles()
    Public Property NormalAustauschPrice As A4NormalAustausch_SL()
    Public Property OenNumbers As A4Library.A4ArticleOENumbers()
    Public Property ReplacedByNumber As A4Library.A4ReplacedByNumbers()
    Public Property ReplacedNumber As A4Library.A4ReplacedNumbers()
    Public Property UsageNumbers As String()
End Class
