' Part of the catalogue replacement (see README): Eurotax national codes and repair times by
' car, answered from the "eurotax" section of the catalogue data.
Imports net.belrelix.functions

Namespace A4Library
    Partial Public Class A4TecdocService2

        Private Shared Function RepairTime(r As XElement) As A4PartsEurotaxRepairTimes
            Return New A4PartsEurotaxRepairTimes With {
                .GenericArticle = r.@genericArticle, .Grouptext = r.@grouptext, .Mastercode = r.@mastercode,
                .Mastertext = r.@mastertext, .SubGrouptext = r.@subgrouptext, .Partnumber = r.@partnumber,
                .Price = r.@price, .Side = r.@side, .ImportStart = r.@importStart, .ImportEnd = r.@importEnd,
                .RepairTime = r.@repairTime, .TypeCode = r.@typeCode, .TypeDescription = r.@typeDescription,
                .Principal = r.@principal}
        End Function

        ''' <summary>The car's national (IKE) codes and the repair times listed under them.</summary>
        Public Shared Function GetRepairTimesAndNatCodes(carId As String) As EurotaxRepairTimesByNationalCodes
            Dim codes = (From n In Catalogue.Rows("eurotax") Where n.Name = "natcode" AndAlso n.@carId = carId
                         Select New EurotaxNationalCodes With {.NationalCode = n.@code, .Description = n.@description}).ToArray()
            Dim names = codes.Select(Function(c) c.NationalCode).ToList()
            Dim times = (From r In Catalogue.Rows("eurotax") Where r.Name = "repair" AndAlso names.Contains(r.@natcode)
                         Select RepairTime(r)).ToArray()
            Return New EurotaxRepairTimesByNationalCodes With {.NationalCodes = codes, .RepairTimes = times}
        End Function

        ''' <summary>The original parts and repair times of those generic articles under those national codes.</summary>
        Public Shared Function GetPartsEurotaxRepairTimes(p As A4EurotaxRepairTimesParams) As A4PartsEurotaxRepairTimes()
            Dim codes = If(p.IkeCodes, {}).Select(Function(c) c.NationalCode).ToList()
            Dim articles = If(p.GenericArticles, {}).ToList()
            Return (From r In Catalogue.Rows("eurotax")
                    Where r.Name = "repair" AndAlso codes.Contains(r.@natcode) AndAlso articles.Contains(r.@genericArticle)
                    Select RepairTime(r)).ToArray()
        End Function

    End Class
End Namespace
