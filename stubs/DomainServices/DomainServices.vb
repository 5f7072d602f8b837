' Plain stand-in for WCF RIA Services' server library, which no registry here serves.
' It holds only what the domain service names: the DomainService base class, the Invoke
' attribute and the EnableClientAccess attribute. The host in example/ calls the operations.
Namespace System.ServiceModel.DomainServices.Server
    Public MustInherit Class DomainService
    End Class

    <AttributeUsage(AttributeTargets.Method)>
    Public NotInheritable Class InvokeAttribute
        Inherits Attribute
        Public Property HasSideEffects As Boolean
    End Class
End Namespace

Namespace System.ServiceModel.DomainServices.Hosting
    <AttributeUsage(AttributeTargets.Class)>
    Public NotInheritable Class EnableClientAccessAttribute
        Inherits Attribute
    End Class
End Namespace
