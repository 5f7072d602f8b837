' Part of the catalogue replacement (see README): the cross list of generic articles and WDB
' codes, answered from the "wdbcross" section of the catalogue data.
Imports net.belrelix.functions

Namespace A4Library.Originals.Eurotax
    Partial Public Class EurotaxFunctions
        Public Shared Function GetGAListFromWDBCode(code As String) As A4WdbCrossGA()
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
