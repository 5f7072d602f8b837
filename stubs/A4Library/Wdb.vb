' Part of the catalogue replacement (see README): the cross list of generic articles and WDB
' codes, answered from the "wdbcross" section of the catalogue data.
Imports net.belrelix.functions

Namespace A4Library.Originals.Eurotax
    Partial Public Class EurotaxFunctions
        ''' <summary>The generic articles crossed with that WDB code; with "", the whole list.</summary>
        Public Shared Function GetGAListFromWDBCode(code As String) As A4WdbCrossGA()
            Return (From c In Catalogue.Rows("wdbcross") Where code = "" OrElse c.@wdbCode = code
                    Select New A4WdbCrossGA With {.GA = c.@ga, .WDBCode = c.@wdbCode, .WDB_CROSS_DESCR = c.@descr}).ToArray()
        End Function
    End Class
End Namespace
