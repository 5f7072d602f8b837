' Small working replacement of the catalogue client libraries (see README): the parameter
' and result types that the domain service reads and sets, with the members that it uses.
' Result types that the service only hands on to its client carry plain fields.
Imports net.belrelix.functions

Namespace A4Library

    Public Enum ArticlesResultMode
        ArticleCriteria
    End Enum

    Public Enum ArticlesSorting
        GenericArticleDescription
    End Enum

    Public Enum TypesOfComponentPrice
        directarticle
        numberoe
    End Enum

#Region "Vehicles"
    Public Class ParamVehicleManufacturers3
        Public Property LinkingTargetType As String
        Public Property CountriesCarSelection As String
        Public Property CountryGroupFlag As Boolean
        Public Property EvalFavor As Boolean
        Public Property FavouredList As Integer
    End Class

    Public Class ParamVehicleModels3
        Inherits ParamVehicleManufacturers3
        Public Property ManuId As Long
    End Class

    Public Class A4VehicleModels
        Public Property ModelId As Long
        Public Property ModelName As String
        Public Property YearOfConstrFrom As Integer
        Public Property YearOfConstrTo As Integer
    End Class

    Public Class ParamVehicleIdsByCarTypeManuIdModelIdCriteria3
        Public Property LinkedTargetType As String
        Public Property manuId As Long
        Public Property modId As Long
    End Class

    Public Class A4VehicleIdsByCarTypeManuIdModelIdCriteria3
        Public Property carId As Long
    End Class

    Public Class ParamVehicleByIds2
        Public Property CarIds As Integer?()
        Public Property Axles As Boolean
        Public Property Cabs As Boolean
        Public Property CountryGroupFlag As Boolean
        Public Property CountryUserSetting As String
        Public Property MotorCodes As Boolean
        Public Property SecondaryTypes As Boolean
        Public Property VehicleDetails2 As Boolean
        Public Property VehicleTerms As Boolean
        Public Property Wheelbases As Boolean
    End Class

    Public Class A4VehiclesByIds
        Public Property CarId As Long
        Public Property ManuId As Long
        Public Property ModId As Long
        Public Property ManuName As String
        Public Property ModelName As String
        Public Property TypeName As String
        Public Property PowerKW As Integer
        Public Property PowerHP As Integer
        Public Property YearOfConstrFrom As Integer
        Public Property YearOfConstrTo As Integer
        Public Property MotorCodes As String()
    End Class

    Public Class ParamMotorsByCarTypeManuIdTerm
        Public Property CarType As String
        Public Property CountriesCarSelection As String
        Public Property CountryGroupFlag As Boolean
        Public Property ManuId As Long
        Public Property MotorCode As String
        Public Property SearchExact As Boolean
    End Class

    Public Class A4MotorsByCarTypeManuIdTerm
        Public Property MotorId As Long
        Public Property MotorCode As String
    End Class

    Public Class ParamVehicleIdsByMotor2
        Public Property CarType As String
        Public Property CountriesCarSelection As String
        Public Property CountryGroupFlag As Boolean
        Public Property MotorId As Long
    End Class

    Public Class A4VehicleIdsByMotor2
        Public Property CarId As Long
    End Class
#End Region

#Region "Categories"
    Public Class ParamLinkedChildNodesAllLink
        Public Property LinkingTargetId As Long
        Public Property LinkingTargetType As String
        Public Property ParentNodeId As Long
        Public Property ChildNodes As Boolean
    End Class

    Public Class A4LinkedChildNodesAllLinkingTarget
        Public Property AssemblyGroupNodeId As Long
        Public Property ParentNodeId As Long
        Public Property AssemblyGroupName As String
        Public Property HasChilds As Boolean
    End Class

    Public Class ParamChildNodesPattern
        Public Property LinkingTargetId As Long
        Public Property LinkingTargetType As String
        Public Property SearchPattern As String
    End Class

    Public Class A4ChildNodesPattern
        Public Property AssemblyGroupNodeId As Long
        Public Property ParentNodeId As Long
        Public Property AssemblyGroupName As String
    End Class
#End Region

#Region "Article lists"
    Public Class ParamGenericArticleByManufacturer6
        Public Property AssemblyGroupNodeId As Long?
        Public Property GenericArticleId As Integer?()
        Public Property BrandNo As Integer?()
        Public Property LinkingTargetId As Long
        Public Property LinkingTargetType As String
        Public Property ResultMode As ArticlesResultMode
        Public Property Sort As ArticlesSorting
    End Class

    Public Class A4GenericArticlesByManufacturer6
        Public Property ArticleNormName As String
        Public Property BrandName As String
        Public Property BrandNo As Long
        Public Property GenericArticleId As Long
    End Class

    Public Class ParamArticleIds3
        Public Property AssemblyGroupNodeId As Long?
        Public Property BrandNo As Integer?()
        Public Property GenericArticleId As Integer?()
        Public Property LinkingTargetId As Long
        Public Property LinkingTargetType As String
        Public Property Sort As Integer
    End Class

    Public Class A4ArticlesIds
        Public Property ArticleId As Long
        Public Property ArticleLinkId As Long
        Public Property ArticleNo As String
        Public Property BrandNo As Long
        Public Property GenericArticleName As String
    End Class

    Public Class A4ArticleIdsPairs
        Public Property ArticleId As Long
        Public Property ArticleLinkId As Long
    End Class
#End Region

#Region "Article details"
    ''' <summary>The blocks that an article lookup fills only when their flag asks for them.</summary>
    Public MustInherit Class ParamArticleBlocks
        Public Property Attributs As Boolean
        Public Property Documents As Boolean
        Public Property DocumentsData As Boolean
        Public Property EanNumbers As Boolean
        Public Property ImmediateAttributs As Boolean
        Public Property ImmediateInfo As Boolean
        Public Property Info As Boolean
        Public Property MainArticles As Boolean
        Public Property NormalAustauschPrice As Boolean
        Public Property OeNumbers As Boolean
        Public Property PriceDate As Date?
        Public Property Prices As Boolean
        Public Property ReplacedByNumbers As Boolean
        Public Property ReplacedNumbers As Boolean
        Public Property UsageNumbers As Boolean
    End Class

    Public Class ParamAssignedArticlesByIds2
        Inherits ParamArticleBlocks
        Public Property ArticleIdPair As A4ArticleIdsPairs()
        Public Property BrandNo As String
        Public Property LinkingTargetId As Long
        Public Property LinkingTargetType As String
        Public Property ManuId As Long
        Public Property ModId As Long
    End Class

    Public Class ParamDirectArticlesByIds2
        Inherits ParamArticleBlocks
        Public Property ArticleId As Integer?()
    End Class

    Public Class ParamThumbnailByArticleId
        Public Property ArticleId As Integer?()
    End Class

    Public Class A4ThumbnailByArticleId
        Public Property ArticleId As Long
        Public Property ThumbDocId As Long
    End Class

    Public Class A4AssignedArticleSearch
        Public Property ArticleId As Long
        Public Property ArticleNo As String
        Public Property ArticleAddName As String
        Public Property ArticleState As Long
        Public Property ArticleStateName As String
        Public Property BrandName As String
        Public Property BrandNo As Long
        Public Property GenericArticleId As Long
        Public Property PackingUnit As Integer
        Public Property QuantityPerPackingUnit As Integer
        Public Property PriceA4A As String
        Public Property SingleCodeA4A As String
    End Class

    Public Class A4DirectArticleSearch
        Inherits A4AssignedArticleSearch
    End Class

    Public Class A4ImmediateAttributs
        Public Property AttrBlockNo As Long
        Public Property AttrId As Long
        Public Property AttrIsConditional As Boolean
        Public Property AttrIsInterval As Boolean
        Public Property AttrName As String
        Public Property AttrShortName As String
        Public Property AttrSuccessorId As Long
        Public Property AttrType As String
        Public Property AttrUnit As String
        Public Property AttrValue As String
        Public Property AttrValueId As Long
    End Class

    Public Class A4NormalAustausch
        Public Property Currency As String
        Public Property Discount As String
        Public Property HasLessDiscount As Boolean
        Public Property Price As Integer
        Public Property PriceTypeId As Long
        Public Property PriceTypeName As String
        Public Property PriceUnitId As Long
        Public Property PriceUnitName As String
        Public Property QuantityUnitId As String
        Public Property QuantityUnitName As String
        Public Property ValidDateFrom As Integer
        Public Property ValidDateTo As Integer
    End Class

    Public Class A4AssignedArticleAttributs
        Public Property AttrId As Long
        Public Property AttrName As String
        Public Property AttrValue As String
    End Class

    Public Class A4ArticleDocuments
        Public Property DocId As Long
        Public Property DocName As String
        Public Property DocTypeName As String
    End Class

    Public Class A4ArticleDocumentsByDocId
        Public Property DocId As Long
        Public Property DocData As String
    End Class

    Public Class A4AssignedArticleInfos
        Public Property InfoType As String
        Public Property InfoText As String
    End Class

    Public Class A4ImmediateInfos
        Public Property InfoText As String
    End Class

    Public Class A4ArticlePrices
        Public Property Price As String
        Public Property Currency As String
    End Class

    Public Class A4MainArticles
        Public Property ArticleId As Long
        Public Property ArticleNo As String
    End Class

    Public Class A4ArticleOENumbers
        Public Property BrandName As String
        Public Property OeNumber As String
    End Class

    Public Class A4ReplacedByNumbers
        Public Property ArticleNo As String
    End Class

    Public Class A4ReplacedNumbers
        Public Property ArticleNo As String
    End Class

    Public Class A4AssignedArticlesByIds2
        Public Property AssignedArticle As A4AssignedArticleSearch
        Public Property ArticleAttributes As A4AssignedArticleAttributs()
        Public Property ArticleDocuments As A4ArticleDocuments()
        Public Property ArticleInfo As A4AssignedArticleInfos()
        Public Property ArticlePrices As A4ArticlePrices()
        Public Property DocumentData As A4ArticleDocumentsByDocId()
        Public Property EanNumber As String()
        Public Property ImmediateAttributs As A4ImmediateAttributs()
        Public Property ImmediateInfo As A4ImmediateInfos()
        Public Property MainArticle As A4MainArticles()
        Public Property NormalAustauschPrice As A4NormalAustausch()
        Public Property OenNumbers As A4ArticleOENumbers()
        Public Property ReplacedByNumber As A4ReplacedByNumbers()
        Public Property ReplacedNumber As A4ReplacedNumbers()
        Public Property UsageNumbers As String()
    End Class

    Public Class A4DirectArticlesByIds2
        Inherits A4AssignedArticlesByIds2
        Public Property DirectArticle As A4DirectArticleSearch
    End Class

    Public Class ParamArticleLinkedAllLinkingTarget2
        Public Property articleId As Long
        Public Property linkingTargetId As Long?
        Public Property linkingTargetManuId As Long?
        Public Property linkingTargetType As String
    End Class

    Public Class A4ArticleLinkedAllLinkingTarget
        Public Property ArticleLinkId As Long
        Public Property LinkingTargetId As Long
        Public Property LinkingTargetType As String
    End Class

    Public Class A4LinkedArticlePair
        Public Property articleLinkId As Long
        Public Property linkingTargetId As Long
    End Class

    Public Class ParamArticleLinkedAllLinkingTargetsByIds2
        Public Property articleId As Long
        Public Property immediateAttributs As Boolean
        Public Property linkedArticlePairs As A4LinkedArticlePair()
        Public Property linkingTargetType As String
    End Class

    Public Class A4ArticleLinkedAllLinkingTargetsByIds
        Public Property ArticleId As Long
        Public Property ArticleLinkId As Long
        Public Property LinkingTargetId As Long
        Public Property ManuName As String
        Public Property ModelName As String
        Public Property TypeName As String
    End Class

    Public Class ParamArticleSearchAll
        Public Property ArticleNumber As String
        Public Property NumberType As Integer
        Public Property SearchExact As Boolean
        Public Property SortType As Integer
    End Class

    Public Class A4ArticleDirectSearchAll
        Public Property ArticleId As Long
        Public Property ArticleName As String
        Public Property ArticleNo As String
        Public Property BrandName As String
        Public Property BrandNo As Long
        Public Property GenericArticleId As Long
    End Class

    Public Class ParamArticlePartList2
        Public Property articleId As Long
    End Class

    Public Class A4ArticlePartList
        Public Property partArticleId As Long
        Public Property articleName As String
        Public Property articleNo As String
        Public Property brandName As String
        Public Property brandNo As Long
        Public Property genericArticleId As Long
        Public Property quantity As Integer
    End Class

    Public Class ParamAccessoryList4
        Public Property articleId As Long
        Public Property linkingTargetType As String
    End Class

    Public Class A4ArticleAccessoryList4
        Public Property accessoryDetails As A4AccessoryDetails
    End Class

    Public Class A4AccessoryDetails
        Public Property accessoryArticleId As Long
        Public Property articleName As String
        Public Property articleNo As String
        Public Property brandName As String
        Public Property brandNo As Long
        Public Property genericArticleId As Long
    End Class
#End Region

End Namespace

Namespace A4Library.Originals.Eurotax
    Public Class ParamEurotaxByMakeAndModel
        Public Property MakeCode As String
        Public Property ModelCode As String
    End Class
End Namespace

Namespace net.belrelix.AbsoluteSecurity
    Public Class AbsoluteUserAuthenticated
        Public Property UserName As String
        Public Property UserAdditional As String
        Public Property Version As String
    End Class
End Namespace

Namespace net.belrelix.functions
    Public Class AbsoluteBrandInfo
        Public Property Id As String
        Public Property Partner As String
    End Class

    Public Class SingleComponentPrice
        Public Property Number As String
        Public Property BrandName As String
        Public Property Description As String
        Public Property Price As String
    End Class

    Public Class A4EurotaxModelType
        Public Property MakeCode As String
        Public Property ModelCode As String
        Public Property ModelTypeCode As String
        Public Property Description As String
        Public Property ImportStart As String
        Public Property ImportEnd As String
    End Class

    Public Class EurotaxNationalCodes
        Public Property NationalCode As String
        Public Property Description As String
    End Class

    Public Class A4EurotaxRepairTimesParams
        Public Property GenericArticles As String()
        Public Property IkeCodes As EurotaxNationalCodes()
    End Class

    Public Class A4PartsEurotaxByTecdoc
        Public Property GenericArticle As String
        Public Property Grouptext As String
        Public Property Mastercode As String
        Public Property Mastertext As String
        Public Property Partnumber As String
        Public Property Price As String
        Public Property Side As String
        Public Property SubGrouptext As String
    End Class

    Public Class A4PartsEurotaxRepairTimes
        Inherits A4PartsEurotaxByTecdoc
        Public Property ImportStart As String
        Public Property ImportEnd As String
        Public Property RepairTime As String
        Public Property TypeCode As String
        Public Property TypeDescription As String
        Public Property Principal As String
    End Class

    Public Class EurotaxRepairTimesByNationalCodes
        Public Property NationalCodes As EurotaxNationalCodes()
        Public Property RepairTimes As A4PartsEurotaxRepairTimes()
    End Class

    Public Class A4WdbCrossGA
        Public Property GA As String
        Public Property WDBCode As String
        Public Property WDB_CROSS_DESCR As String
    End Class
End Namespace
