' Part of the catalogue replacement (see README): assembly-group tree lookups, answered from the catalogue data.
Namespace A4Library
    Partial Public Class A4TecdocService2
        Public Function GetLinkedChildNodesAllLinkingTarget2(p As ParamLinkedChildNodesAllLink) As List(Of A4LinkedChildNodesAllLinkingTarget)
            Throw New NotImplementedException()
        End Function
        Public Function GetChildNodesPattern(p As ParamChildNodesPattern) As List(Of A4ChildNodesPattern)
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
