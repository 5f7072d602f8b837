' Part of the catalogue replacement (see README): article lookups, answered from the "articles"
' and "brands" sections of the catalogue data (vehicle names from the "vehicles" section). A "ga"
' row lists the nodes its generic article is filed under (the node and its parents); an article
' row holds its links to cars, attributes, documents (type "Miniatura" is the thumbnail), infos,
' OE numbers, part list, accessories, replaced numbers and exchange prices; "oepart" rows are
' original parts with their price. Number types of the number search: 0 article number,
' 1 OE number, 2 usage number, 3 EAN, 10 any of them. The car fixes make and model, so ManuId and
' ModId are not compared; sort modes, linking target types and price dates are not used.
Imports net.belrelix.functions

Namespace A4Library
    Partial Public Class A4TecdocService2

        Private Shared Function Articles() As IEnumerable(Of XElement)
            Return Catalogue.Rows("articles").Where(Function(r) r.Name = "article")
        End Function

        Private Shared Function GenericName(ga As String) As String
            Return (From g In Catalogue.Rows("articles") Where g.Name = "ga" AndAlso g.@id = ga Select g.@name).FirstOrDefault()
        End Function

        Private Shared Function BrandName(no As String) As String
            Return (From b In Catalogue.Rows("brands") Where b.Name = "brand" AndAlso b.@no = no Select b.@name).FirstOrDefault()
        End Function

        Private Shared Function Words(s As String) As String()
            Return If(s, "").Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
        End Function

        ''' <summary>Upper case, letters and digits only: the form in which numbers are compared.</summary>
        Private Shared Function Plain(s As String) As String
            Return New String(If(s, "").Where(AddressOf Char.IsLetterOrDigit).ToArray()).ToUpperInvariant()
        End Function

        Private Shared Function InList(ids As Integer?(), v As String) As Boolean
            Return ids Is Nothing OrElse ids.Contains(CInt(v))
        End Function

        ''' <summary>The article's generic article is filed under the node (or any node when Nothing).</summary>
        Private Shared Function UnderNode(a As XElement, node As Long?) As Boolean
            If node Is Nothing Then Return True
            Dim nodes = From g In Catalogue.Rows("articles") Where g.Name = "ga" AndAlso g.@id = a.@ga Select Words(g.@nodes)
            Return nodes.Any(Function(n) n.Contains(CStr(node)))
        End Function

        Private Shared Function Links(a As XElement, car As Long) As IEnumerable(Of XElement)
            Return a.Elements("link").Where(Function(l) l.@car = CStr(car))
        End Function

        ''' <summary>Articles linked to the car, filed under the node, of those generic articles and brands.</summary>
        Private Shared Function Linked(car As Long, node As Long?, gas As Integer?(), brands As Integer?()) As IEnumerable(Of XElement)
            Return From a In Articles()
                   Where Links(a, car).Any() AndAlso UnderNode(a, node) AndAlso InList(gas, a.@ga) AndAlso InList(brands, a.@brand)
        End Function

        ''' <summary>The articles that the rows (part list, accessories) of article id name, with their row.</summary>
        Private Shared Function Related(id As Long, kind As String) As IEnumerable(Of (Row As XElement, Article As XElement))
            Return From a In Articles() Where a.@id = CStr(id)
                   From r In a.Elements(kind)
                   From x In Articles() Where x.@id = r.@id
                   Select (r, x)
        End Function

        Private Shared Function Search(Of T As {A4AssignedArticleSearch, New})(a As XElement) As T
            Return New T With {
                .ArticleId = a.@id, .ArticleNo = a.@no, .ArticleAddName = If(a.@addName, ""), .ArticleState = a.@state,
                .ArticleStateName = (From s In Catalogue.Rows("articles") Where s.Name = "state" AndAlso s.@id = a.@state Select s.@name).FirstOrDefault(),
                .BrandName = BrandName(a.@brand), .BrandNo = a.@brand, .GenericArticleId = a.@ga, .PackingUnit = a.@pack,
                .QuantityPerPackingUnit = a.@qty, .PriceA4A = If(a.@price, ""), .SingleCodeA4A = a.@code}
        End Function

        ''' <summary>The article with each block that p asks for; the others stay Nothing.</summary>
        Private Shared Function Blocks(Of T As {A4AssignedArticlesByIds2, New})(a As XElement, p As ParamArticleBlocks) As T
            Dim r As New T
            Dim attrs = a.Elements("attr")
            Dim docs = a.Elements("doc")
            Dim infos = a.Elements("info")
            If p.Attributs Then r.ArticleAttributes = (From x In attrs Select New A4AssignedArticleAttributs With {.AttrId = x.@id, .AttrName = x.@name, .AttrValue = x.@value}).ToArray()
            If p.ImmediateAttributs Then r.ImmediateAttributs = (From x In attrs Select New A4ImmediateAttributs With {
                .AttrId = x.@id, .AttrName = x.@name, .AttrValue = x.@value, .AttrType = If(x.@type, "A"), .AttrUnit = x.@unit}).ToArray()
            If p.Documents Then r.ArticleDocuments = (From d In docs Select New A4ArticleDocuments With {.DocId = d.@id, .DocName = d.@name, .DocTypeName = d.@type}).ToArray()
            If p.DocumentsData Then r.DocumentData = (From d In docs Select New A4ArticleDocumentsByDocId With {.DocId = d.@id, .DocData = d.@data}).ToArray()
            If p.EanNumbers Then r.EanNumber = Words(a.@ean)
            If p.Info Then r.ArticleInfo = (From i In infos Select New A4AssignedArticleInfos With {.InfoType = i.@type, .InfoText = i.@text}).ToArray()
            If p.ImmediateInfo Then r.ImmediateInfo = (From i In infos Select New A4ImmediateInfos With {.InfoText = i.@text}).ToArray()
            If p.MainArticles Then r.MainArticle = (From m In Articles() Where m.Elements("part").Any(Function(x) x.@id = a.@id)
                                                    Select New A4MainArticles With {.ArticleId = m.@id, .ArticleNo = m.@no}).ToArray()
            If p.NormalAustauschPrice Then r.NormalAustauschPrice = (From x In a.Elements("exchange") Select New A4NormalAustausch With {
                .Price = x.@price, .Currency = x.@currency, .PriceTypeName = x.@type}).ToArray()
            If p.OeNumbers Then r.OenNumbers = (From x In a.Elements("oe") Select New A4ArticleOENumbers With {.BrandName = x.@brand, .OeNumber = x.@no}).ToArray()
            If p.Prices Then r.ArticlePrices = (From x In {a.@price} Where x IsNot Nothing Select New A4ArticlePrices With {.Price = x, .Currency = "EUR"}).ToArray()
            If p.ReplacedNumbers Then r.ReplacedNumber = (From x In a.Elements("replaces") Select New A4ReplacedNumbers With {.ArticleNo = x.@no}).ToArray()
            If p.ReplacedByNumbers Then r.ReplacedByNumber = (From m In Articles() Where m.Elements("replaces").Any(Function(x) x.@no = a.@no)
                                                              Select New A4ReplacedByNumbers With {.ArticleNo = m.@no}).ToArray()
            If p.UsageNumbers Then r.UsageNumbers = Words(a.@usage)
            Return r
        End Function

        Private Shared Function SearchAll(a As XElement) As A4ArticleDirectSearchAll
            Return New A4ArticleDirectSearchAll With {.ArticleId = a.@id, .ArticleName = GenericName(a.@ga), .ArticleNo = a.@no,
                .BrandName = BrandName(a.@brand), .BrandNo = a.@brand, .GenericArticleId = a.@ga}
        End Function

        ''' <summary>The article's numbers of that number type.</summary>
        Private Shared Function Numbers(a As XElement, type As Integer) As IEnumerable(Of String)
            Dim n As New List(Of String)
            If type = 0 OrElse type = 10 Then n.Add(a.@no)
            If type = 1 OrElse type = 10 Then n.AddRange(a.Elements("oe").Select(Function(x) x.@no))
            If type = 2 OrElse type = 10 Then n.AddRange(Words(a.@usage))
            If type = 3 OrElse type = 10 Then n.AddRange(Words(a.@ean))
            Return n
        End Function

        ''' <summary>The brand/generic article pairs of the articles linked to the car, by generic article name.</summary>
        Public Function GetGenericArticlesByManufacturer6(p As ParamGenericArticleByManufacturer6) As List(Of A4GenericArticlesByManufacturer6)
            Return (From a In Linked(p.LinkingTargetId, p.AssemblyGroupNodeId, p.GenericArticleId, p.BrandNo)
                    Group By brand = a.@brand, ga = a.@ga Into Group
                    Select r = New A4GenericArticlesByManufacturer6 With {.BrandNo = brand, .BrandName = BrandName(brand), .GenericArticleId = ga, .ArticleNormName = GenericName(ga)}
                    Order By r.ArticleNormName).ToList()
        End Function

        ''' <summary>One row per link of each matching article to the car, by article number.</summary>
        Public Function GetArticleIdsWithState(p As ParamArticleIds3) As List(Of A4ArticlesIds)
            Return (From a In Linked(p.LinkingTargetId, p.AssemblyGroupNodeId, p.GenericArticleId, p.BrandNo)
                    From l In Links(a, p.LinkingTargetId)
                    Order By a.@no
                    Select New A4ArticlesIds With {.ArticleId = a.@id, .ArticleLinkId = l.@id, .ArticleNo = a.@no, .BrandNo = a.@brand, .GenericArticleName = GenericName(a.@ga)}).ToList()
        End Function

        ''' <summary>The articles of the id pairs whose link goes to the car, of that brand.</summary>
        Public Function GetAssignedArticlesByIds6(p As ParamAssignedArticlesByIds2) As List(Of A4AssignedArticlesByIds2)
            Dim res As New List(Of A4AssignedArticlesByIds2)
            For Each pair In p.ArticleIdPair
                For Each a In Articles().Where(Function(x) x.@id = CStr(pair.ArticleId) AndAlso x.@brand = p.BrandNo AndAlso
                                                   Links(x, p.LinkingTargetId).Any(Function(l) l.@id = CStr(pair.ArticleLinkId)))
                    Dim r = Blocks(Of A4AssignedArticlesByIds2)(a, p)
                    r.AssignedArticle = Search(Of A4AssignedArticleSearch)(a)
                    res.Add(r)
                Next
            Next
            Return res
        End Function

        Public Function GetDirectArticlesByIds6(p As ParamThumbnailByArticleId) As List(Of A4ThumbnailByArticleId)
            Return (From id In p.ArticleId, a In Articles() Where a.@id = CStr(id)
                    From d In a.Elements("doc") Where d.@type = "Miniatura"
                    Select New A4ThumbnailByArticleId With {.ArticleId = a.@id, .ThumbDocId = d.@id}).ToList()
        End Function

        Public Function GetDirectArticlesByIds6(p As ParamDirectArticlesByIds2) As List(Of A4DirectArticlesByIds2)
            Dim res As New List(Of A4DirectArticlesByIds2)
            For Each a In From id In p.ArticleId, x In Articles() Where x.@id = CStr(id) Select x
                Dim r = Blocks(Of A4DirectArticlesByIds2)(a, p)
                r.DirectArticle = Search(Of A4DirectArticleSearch)(a)
                res.Add(r)
            Next
            Return res
        End Function

        ''' <summary>The article's links, to that car only when linkingTargetId is above 0.</summary>
        Public Function GetArticleLinkedAllLinkingTarget3(p As ParamArticleLinkedAllLinkingTarget2) As List(Of A4ArticleLinkedAllLinkingTarget)
            Return (From a In Articles() Where a.@id = CStr(p.articleId)
                    From l In a.Elements("link") Where If(p.linkingTargetId, 0) = 0 OrElse l.@car = CStr(p.linkingTargetId)
                    Select New A4ArticleLinkedAllLinkingTarget With {.ArticleLinkId = l.@id, .LinkingTargetId = l.@car, .LinkingTargetType = p.linkingTargetType}).ToList()
        End Function

        ''' <summary>Make, model and type names of the car from the "vehicles" section; Nothing for a car not there.</summary>
        Private Shared Function CarNames(car As String) As String()
            Dim c = VehicleRows("car").FirstOrDefault(Function(r) r.@id = car)
            If c Is Nothing Then Return Nothing
            Dim m = ModelOf(c)
            Return {MakeName(m), m.@name, c.@name}
        End Function

        Public Function GetArticleLinkedAllLinkingTargetsByIds3(p As ParamArticleLinkedAllLinkingTargetsByIds2) As List(Of A4ArticleLinkedAllLinkingTargetsByIds)
            Return (From a In Articles() Where a.@id = CStr(p.articleId)
                    From l In a.Elements("link"), pr In p.linkedArticlePairs
                    Where l.@id = CStr(pr.articleLinkId) AndAlso l.@car = CStr(pr.linkingTargetId)
                    Let n = CarNames(l.@car)
                    Select New A4ArticleLinkedAllLinkingTargetsByIds With {.ArticleId = a.@id, .ArticleLinkId = l.@id, .LinkingTargetId = l.@car,
                        .ManuName = n?(0), .ModelName = n?(1), .TypeName = n?(2)}).ToList()
        End Function

        ''' <summary>Articles with a number of that type containing (SearchExact: equal to) the number, by brand and number.</summary>
        Public Function GetArticleDirectSearchAllNumbersWithState(p As ParamArticleSearchAll) As List(Of A4ArticleDirectSearchAll)
            Dim q = Plain(p.ArticleNumber)
            Return (From a In Articles()
                    Where Numbers(a, p.NumberType).Any(Function(n) If(p.SearchExact, Plain(n) = q, Plain(n).Contains(q)))
                    Select r = SearchAll(a) Order By r.BrandName, r.ArticleNo).ToList()
        End Function

        Public Function GetArticlePartList(p As ParamArticlePartList2) As List(Of A4ArticlePartList)
            Return (From rx In Related(p.articleId, "part") Let x = rx.Article
                    Select New A4ArticlePartList With {.partArticleId = x.@id, .articleName = GenericName(x.@ga), .articleNo = x.@no,
                        .brandName = BrandName(x.@brand), .brandNo = x.@brand, .genericArticleId = x.@ga, .quantity = rx.Row.@qty}).ToList()
        End Function

        Public Function GetArticleAccessoryList4(p As ParamAccessoryList4) As List(Of A4ArticleAccessoryList4)
            Return (From rx In Related(p.articleId, "accessory") Let x = rx.Article
                    Select New A4ArticleAccessoryList4 With {.accessoryDetails = New A4AccessoryDetails With {.accessoryArticleId = x.@id,
                        .articleName = GenericName(x.@ga), .articleNo = x.@no, .brandName = BrandName(x.@brand), .brandNo = x.@brand, .genericArticleId = x.@ga}}).ToList()
        End Function

        ''' <summary>Prices of the articles (directarticle) or original parts (numberoe) with those numbers.</summary>
        Public Shared Function GetComponentsPrices(kind As TypesOfComponentPrice, numbers As String(), priceDate As Date?) As SingleComponentPrice()
            Dim wanted = numbers.Select(AddressOf Plain).ToList()
            If kind = TypesOfComponentPrice.directarticle Then
                Return (From a In Articles() Where wanted.Contains(Plain(a.@no))
                        Select New SingleComponentPrice With {.Number = a.@no, .BrandName = BrandName(a.@brand), .Description = GenericName(a.@ga), .Price = a.@price}).ToArray()
            End If
            Return (From o In Catalogue.Rows("articles") Where o.Name = "oepart" AndAlso wanted.Contains(Plain(o.@no))
                    Select New SingleComponentPrice With {.Number = o.@no, .BrandName = o.@brand, .Description = o.@name, .Price = o.@price}).ToArray()
        End Function
    End Class
End Namespace

Namespace net.belrelix.functions
    Public Class AbsoluteFunctions
        ''' <summary>The user's preferred brands, each with its partner.</summary>
        Public Function GetAbsoluteBrandsWithPartnerSetting(user As String) As AbsoluteBrandInfo()
            Return (From b In A4Library.Catalogue.Rows("brands") Where b.Name = "preferred" AndAlso b.@user = user
                    Select New AbsoluteBrandInfo With {.Id = b.@brand, .Partner = b.@partner}).ToArray()
        End Function
    End Class
End Namespace
