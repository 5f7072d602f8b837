' Part of the catalogue replacement (see README): assembly-group tree lookups, answered from the
' "nodes" section of the catalogue data. A node is linked to a car when the car is listed on it or
' on a node under it.
Namespace A4Library
    Partial Public Class A4TecdocService2

        Private Shared Function ChildrenOf(parentId As Long) As IEnumerable(Of XElement)
            Return Catalogue.Rows("nodes").Where(Function(n) CLng(Val(n.@parent)) = parentId)
        End Function

        Private Shared Function IsLinked(n As XElement, carId As String) As Boolean
            Return If(n.@cars, "").Split(" "c).Contains(carId) OrElse ChildrenOf(CLng(n.@id)).Any(Function(c) IsLinked(c, carId))
        End Function

        ''' <summary>The car's id when a car of that linking target type has it, else Nothing.</summary>
        Private Shared Function CarOf(type As String, id As Long) As String
            Return Cars(type, Nothing).Select(Function(c) c.@id).FirstOrDefault(Function(c) c = id.ToString())
        End Function

        ''' <summary>The car's nodes under ParentNodeId (0: the top nodes); with ChildNodes, all the nodes
        ''' below them as well, each with its parent, so the whole subtree comes in one flat list.</summary>
        Public Function GetLinkedChildNodesAllLinkingTarget2(p As ParamLinkedChildNodesAllLink) As List(Of A4LinkedChildNodesAllLinkingTarget)
            Dim found As New List(Of A4LinkedChildNodesAllLinkingTarget)
            Dim car = CarOf(p.LinkingTargetType, p.LinkingTargetId)
            If car IsNot Nothing Then AddLinkedNodes(found, p.ParentNodeId, car, p.ChildNodes)
            Return found
        End Function

        Private Shared Sub AddLinkedNodes(found As List(Of A4LinkedChildNodesAllLinkingTarget), parentId As Long, car As String, childNodes As Boolean)
            For Each n In ChildrenOf(parentId).Where(Function(c) IsLinked(c, car))
                Dim id = CLng(n.@id)
                found.Add(New A4LinkedChildNodesAllLinkingTarget With {.AssemblyGroupNodeId = id, .ParentNodeId = parentId,
                    .AssemblyGroupName = n.@name, .HasChilds = ChildrenOf(id).Any(Function(c) IsLinked(c, car))})
                If childNodes Then AddLinkedNodes(found, id, car, True)
            Next
        End Sub

        ''' <summary>All the car's nodes whose name, spaces left out, contains SearchPattern in any case.</summary>
        Public Function GetChildNodesPattern(p As ParamChildNodesPattern) As List(Of A4ChildNodesPattern)
            Dim car = CarOf(p.LinkingTargetType, p.LinkingTargetId)
            Return (From n In Catalogue.Rows("nodes")
                    Where car IsNot Nothing AndAlso IsLinked(n, car) AndAlso
                        n.@name.Replace(" ", "").IndexOf(If(p.SearchPattern, ""), StringComparison.OrdinalIgnoreCase) >= 0
                    Select New A4ChildNodesPattern With {.AssemblyGroupNodeId = CLng(n.@id), .ParentNodeId = CLng(Val(n.@parent)),
                        .AssemblyGroupName = n.@name}).ToList()
        End Function
    End Class
End Namespace
