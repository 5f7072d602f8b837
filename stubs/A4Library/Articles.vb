' Part of the catalogue replacement (see README): article lookups, answered from the catalogue data.
Imports net.belrelix.functions

Namespace A4Library
    Partial Public Class A4TecdocService2
        Public Function GetGenericArticlesByManufacturer6(p As ParamGenericArticleByManufacturer6) As List(Of A4GenericArticlesByManufacturer6)
            Throw New NotImplementedException()
        End Function
        Public Function GetArticleIdsWithState(p As ParamArticleIds3) As List(Of A4ArticlesIds)
            Throw New NotImplementedException()
        End Function
        Public Function GetAssignedArticlesByIds6(p As ParamAssignedArticlesByIds2) As List(Of A4AssignedArticlesByIds2)
            Throw New NotImplementedException()
        End Function
        Public Function GetDirectArticlesByIds6(p As ParamThumbnailByArticleId) As List(Of A4ThumbnailByArticleId)
            Throw New NotImplementedException()
        End Function
        Public Function GetDirectArticlesByIds6(p As ParamDirectArticlesByIds2) As List(Of A4DirectArticlesByIds2)
            Throw New NotImplementedException()
        End Function
        Public Function GetArticleLinkedAllLinkingTarget3(p As ParamArticleLinkedAllLinkingTarget2) As List(Of A4ArticleLinkedAllLinkingTarget)
            Throw New NotImplementedException()
        End Function
        Public Function GetArticleLinkedAllLinkingTargetsByIds3(p As ParamArticleLinkedAllLinkingTargetsByIds2) As List(Of A4ArticleLinkedAllLinkingTargetsByIds)
            Throw New NotImplementedException()
        End Function
        Public Function GetArticleDirectSearchAllNumbersWithState(p As ParamArticleSearchAll) As List(Of A4ArticleDirectSearchAll)
            Throw New NotImplementedException()
        End Function
        Public Function GetArticlePartList(p As ParamArticlePartList2) As List(Of A4ArticlePartList)
            Throw New NotImplementedException()
        End Function
        Public Function GetArticleAccessoryList4(p As ParamAccessoryList4) As List(Of A4ArticleAccessoryList4)
            Throw New NotImplementedException()
        End Function
        Public Shared Function GetComponentsPrices(kind As TypesOfComponentPrice, numbers As String(), priceDate As Date?) As SingleComponentPrice()
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace

Namespace net.belrelix.functions
    Public Class AbsoluteFunctions
        ''' <summary>The user's preferred brands, each with its partner.</summary>
        Public Function GetAbsoluteBrandsWithPartnerSetting(user As String) As AbsoluteBrandInfo()
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
