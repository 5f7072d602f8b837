' Defines data containers for article lists, category nodes and detail rows, with no behavior
' beyond holding values. Three classes extend external base types, and each of their parameterized
' constructors copies a fixed subset of base properties from a source instance and leaves the
' added properties at their defaults. The wrapper classes group these objects into lists together
' with a message, criteria, id pairs or step results. Most list properties start as Nothing, so a
' caller must create each list before adding to it.
Imports System.Collections.Generic
Imports System.Web

''' <summary>
''' Every list here starts as Nothing and bIsExpanded starts as False, so a freshly built instance
''' exposes no collections until a caller assigns them.
''' </summary>
Public Class listeArticoliAM
    Public Property bIsExpanded As Boolean = False
    Public Property listaArticleIds As List(Of articleIdsPair) = Nothing
    Public Property listaCriteri As List(Of criterio) = Nothing
    Public Property listaDettagliAM As List(Of P_RicambiDettaglio_Server) = Nothing
    ''' <summary>
    ''' Has the same element type as listaDettagliAM, and this class never copies or links data
    ''' between the two lists.
    ''' </summary>
    Public Property listaDettagliAM_Back As List(Of P_RicambiDettaglio_Server) = Nothing
End Class
''' <summary>
''' Both ids are Long value types that default to 0, so an unset pair cannot be told apart from a
''' pair whose ids are really 0.
''' </summary>
Public Class articleIdsPair
    Public Property ArticleId As Long = 0
    Public Property ArticleLinkId As Long = 0
End Class
''' <summary>
''' A new instance has Key as an empty string but Value as Nothing, so reading Value.Count before a
''' list is assigned throws.
''' </summary>
Public Class criterio
    Public Property Key As String = ""
    Public Property Value As List(Of String) = Nothing
End Class
''' <summary>
''' Only messaggio has a usable default (an empty string), so it can be read without a null check,
''' while both lists and nonNecessaria stay Nothing until set.
''' </summary>
Public Class listeArticoli
    Public Property listaAM As List(Of A4GenericArticlesByManufacturer6D) = Nothing
    Public Property listaOE As List(Of A4PartsEurotaxByTecdocD) = Nothing
    Public Property messaggio As String = ""
    Public Property nonNecessaria As net.belrelix.functions.A4PartsEurotaxRepairTimes = Nothing
End Class
''' <summary>
''' Pairs one external data object with a list of category nodes, and both start as Nothing.
''' </summary>
Public Class macroCategorie
    Public Property datiEurotax As net.belrelix.functions.EurotaxRepairTimesByNationalCodes = Nothing
    Public Property listaCategorie As List(Of A4LinkedChildNodesAllLinkingTargetD) = Nothing
End Class
Public Class A4LinkedChildNodesAllLinkingTargetD
    Inherits A4Library.A4LinkedChildNodesAllLinkingTarget

    ''' <summary>
    ''' Declaring any Sub New removes the implicit parameterless constructor, so this empty one
    ''' keeps plain New and object-initializer construction possible.
    ''' </summary>
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Copies four base properties from the source node. Any other base members keep their
    ''' defaults, and isOE and Mastercode stay False and an empty string. Passing Nothing throws
    ''' NullReferenceException on the first property read.
    ''' </summary>
    Public Sub New(ByVal a As A4Library.A4LinkedChildNodesAllLinkingTarget)
        Me.AssemblyGroupNodeId = a.AssemblyGroupNodeId
        Me.ParentNodeId = a.ParentNodeId
        Me.AssemblyGroupName = a.AssemblyGroupName
        Me.HasChilds = a.HasChilds
    End Sub

    Private _isOE As Boolean = False
    Public Property isOE() As Boolean
        Get
            Return _isOE
        End Get
        Set(ByVal value As Boolean)
            _isOE = value
        End Set
    End Property
    Private _Mastercode As String = ""
    Public Property Mastercode() As String
        Get
            Return _Mastercode
        End Get
        Set(ByVal value As String)
            _Mastercode = value
        End Set
    End Property
End Class
Public Class A4GenericArticlesByManufacturer6D
    Inherits A4Library.A4GenericArticlesByManufacturer6

    Public Sub New()
    End Sub
    ''' <summary>
    ''' Copies four base properties from the source and stores PartnerPass in Partner. tempario
    ''' stays an empty string and ikecodes stays Nothing until assigned separately.
    ''' </summary>
    Public Sub New(ByVal a As A4Library.A4GenericArticlesByManufacturer6, ByVal PartnerPass As String)
        Me.ArticleNormName = a.ArticleNormName
        Me.BrandName = a.BrandName
        Me.BrandNo = a.BrandNo
        Me.GenericArticleId = a.GenericArticleId
        Me.Partner = PartnerPass
    End Sub

    Private _tempario As String = ""
    Public Property tempario() As String
        Get
            Return _tempario
        End Get
        Set(ByVal value As String)
            _tempario = value
        End Set
    End Property

    ''' <summary>
    ''' Has no initializer, unlike the String backing fields, so the array is Nothing rather than
    ''' empty until a caller sets it.
    ''' </summary>
    Private _ikecodes As net.belrelix.functions.EurotaxNationalCodes()
    Public Property ikecodes() As net.belrelix.functions.EurotaxNationalCodes()
        Get
            Return _ikecodes
        End Get
        Set(ByVal value As net.belrelix.functions.EurotaxNationalCodes())
            _ikecodes = value
        End Set
    End Property

    Private _Partner As String = ""
    Public Property Partner() As String
        Get
            Return _Partner
        End Get
        Set(ByVal value As String)
            _Partner = value
        End Set
    End Property

End Class
Public Class A4PartsEurotaxByTecdocD
    Inherits net.belrelix.functions.A4PartsEurotaxByTecdoc

    Public Sub New()
    End Sub
    ''' <summary>
    ''' Copies eight base properties from the source. The six added properties keep their initial
    ''' values (False or an empty string) until a caller sets them.
    ''' </summary>
    Public Sub New(ByVal a As net.belrelix.functions.A4PartsEurotaxByTecdoc)
        Me.GenericArticle = a.GenericArticle
        Me.Grouptext = a.Grouptext
        Me.Mastercode = a.Mastercode
        Me.Mastertext = a.Mastertext
        Me.Partnumber = a.Partnumber
        Me.Price = a.Price
        Me.Side = a.Side
        Me.SubGrouptext = a.SubGrouptext
    End Sub

    Private _tempario As String = ""
    Public Property tempario() As String
        Get
            Return _tempario
        End Get
        Set(ByVal value As String)
            _tempario = value
        End Set
    End Property

    Private _principale As Boolean = False
    Public Property principale() As Boolean
        Get
            Return _principale
        End Get
        Set(ByVal value As Boolean)
            _principale = value
        End Set
    End Property

    Private _type_code_OE As String = ""
    Public Property type_code_OE() As String
        Get
            Return _type_code_OE
        End Get
        Set(ByVal value As String)
            _type_code_OE = value
        End Set
    End Property

    Private _allestimento_OE As String = ""
    Public Property allestimento_OE() As String
        Get
            Return _allestimento_OE
        End Get
        Set(ByVal value As String)
            _allestimento_OE = value
        End Set
    End Property

    Private _periodo_produzione_OE As String = ""
    Public Property periodo_produzione_OE() As String
        Get
            Return _periodo_produzione_OE
        End Get
        Set(ByVal value As String)
            _periodo_produzione_OE = value
        End Set
    End Property

    Private _mostra_info_aggiuntive As Boolean = False
    Public Property mostra_info_aggiuntive() As Boolean
        Get
            Return _mostra_info_aggiuntive
        End Get
        Set(ByVal value As Boolean)
            _mostra_info_aggiuntive = value
        End Set
    End Property

End Class
''' <summary>
''' All String fields start as empty strings rather than Nothing, so a default-constructed row can
''' be read and concatenated without null checks.
''' </summary>
Public Class P_RicambiDettaglio_Server
    Private _stato As String = ""
    Private _imgStato As String = ""
    Private _imgArt As String = ""
    Private _descAggiuntiva As String = ""
    Private _prezzo As String = ""
    Private _tempario As String = ""
    Private _articleName As String = ""
    Private _articleId As Long = 0
    Private _articleLinkId As Long = 0
    Private _articleNumber As String = ""
    ''' <summary>
    ''' Starts as True, and the eleven-argument constructor has no parameter for it, so it stays
    ''' True unless carrelloAbilitato is set after construction.
    ''' </summary>
    Private _carrelloAbilitato As Boolean = True
    Private _shortCode As String = ""

    Public Sub New()
    End Sub
    ''' <summary>
    ''' Writes straight to the backing fields, bypassing the property setters. Eight of the
    ''' parameters are String and three are Long, so swapping two arguments of the same type still
    ''' compiles and silently stores values in the wrong fields.
    ''' </summary>
    Public Sub New(ByVal statoPass As String, ByVal imgStatoPass As String, ByVal imgArtPass As String, ByVal descAggiuntivaPass As String, ByVal prezzoPass As String, ByVal temparioPass As String, ByVal articleNamePass As String, ByVal articleIdPass As Long, ByVal articleLinkIdPass As Long, ByVal articleNumberPass As String, ByVal shortCodePass As String)
        _stato = statoPass
        _imgStato = imgStatoPass
        _imgArt = imgArtPass
        _descAggiuntiva = descAggiuntivaPass
        _prezzo = prezzoPass
        _tempario = temparioPass
        _articleName = articleNamePass
        _articleId = articleIdPass
        _articleLinkId = articleLinkIdPass
        _articleNumber = articleNumberPass
        _shortCode = shortCodePass
    End Sub

    Public Property stato() As String
        Get
            Return _stato
        End Get
        Set(ByVal value As String)
            ' Object.Equals compares strings by value and treats two Nothing values as equal, so
            ' assigning the current value leaves the field untouched. With no change notification,
            ' the end state is the same as a plain assignment.
            If Not Object.Equals(_stato, value) Then
                _stato = value
            End If
        End Set
    End Property
    Public Property imgStato() As String
        Get
            Return _imgStato
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(_imgStato, value) Then
                _imgStato = value
            End If
        End Set
    End Property
    Public Property imgArt() As String
        Get
            Return _imgArt
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(_imgArt, value) Then
                _imgArt = value
            End If
        End Set
    End Property
    Public Property descAggiuntiva() As String
        Get
            Return _descAggiuntiva
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(_descAggiuntiva, value) Then
                _descAggiuntiva = value
            End If
        End Set
    End Property
    Public Property prezzo() As String
        Get
            Return _prezzo
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(_prezzo, value) Then
                _prezzo = value
            End If
        End Set
    End Property
    Public Property tempario() As String
        Get
            Return _tempario
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(_tempario, value) Then
                _tempario = value
            End If
        End Set
    End Property
    Public Property articleName() As String
        Get
            Return _articleName
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(_articleName, value) Then
                _articleName = value
            End If
        End Set
    End Property
    Public Property articleId() As Long
        Get
            Return _articleId
        End Get
        Set(ByVal value As Long)
            ' The Long values are boxed for Object.Equals, which still compares them by value, so
            ' setting 42 when the field already holds 42 skips the write.
            If Not Object.Equals(_articleId, value) Then
                _articleId = value
            End If
        End Set
    End Property
    Public Property articleLinkId() As Long
        Get
            Return _articleLinkId
        End Get
        Set(ByVal value As Long)
            If Not Object.Equals(_articleLinkId, value) Then
                _articleLinkId = value
            End If
        End Set
    End Property
    Public Property articleNumber() As String
        Get
            Return _articleNumber
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(_articleNumber, value) Then
                _articleNumber = value
            End If
        End Set
    End Property
    Public Property shortCode() As String
        Get
            Return _shortCode
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(_shortCode, value) Then
                _shortCode = value
            End If
        End Set
    End Property
    Public Property carrelloAbilitato() As Boolean
        Get
            Return _carrelloAbilitato
        End Get
        Set(ByVal value As Boolean)
            If Not Object.Equals(_carrelloAbilitato, value) Then
                _carrelloAbilitato = value
            End If
        End Set
    End Property
End Class
''' <summary>
''' All four lists start as Nothing and must be created by the caller before use.
''' </summary>
Public Class returnTagliandiPrimoStep
    Public Property xeTagAllData As List(Of String) = Nothing
    Public Property xeTagDataRicambi As List(Of String) = Nothing
    Public Property xePrimoStep As List(Of String) = Nothing
    Public Property xeAllOli As List(Of String) = Nothing
End Class
Public Class returnTagliandiSecondoStep
    Public Property xeControlli As List(Of String) = Nothing
    Public Property xeVerifiche As List(Of String) = Nothing
    ''' <summary>
    ''' Unlike xeControlli and xeVerifiche, this list is created empty at construction, so callers
    ''' can call Add on it right away, and it is never Nothing unless explicitly set to Nothing.
    ''' </summary>
    Public Property xeCrossGA_WDB_Code As List(Of String) = New List(Of String)
    ''' <summary>
    ''' Defaults to False and is never derived from the lists above, so it only changes when a
    ''' caller assigns it.
    ''' </summary>
    Public Property haRicambi As Boolean = False
End Class
