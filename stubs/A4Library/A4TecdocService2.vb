' Part of the catalogue replacement (see README): the catalogue service. Each lookup answers
' from the catalogue data file (Catalogue.vb), filtered by the parameters that the caller sets.
' The sign-in members are a plain stand-in of the sign-in service.
Imports net.belrelix.AbsoluteSecurity
Imports net.belrelix.functions

Namespace A4Library
    Partial Public Class A4TecdocService2

        Private Shared ReadOnly _addresses As New List(Of String)

        ''' <summary>The client addresses recorded by AddDynamicAddressWithIp.</summary>
        Public Shared ReadOnly Property DynamicAddresses As List(Of String)
            Get
                Return _addresses
            End Get
        End Property

        ''' <summary>Sign-in stand-in: a user with a name and a password is signed in.</summary>
        Public Shared Function AddAbsoluteUser(user As String, password As String, version As String, ByRef authenticated As AbsoluteUserAuthenticated) As Boolean
            If String.IsNullOrEmpty(user) OrElse String.IsNullOrEmpty(password) Then Return False
            authenticated = New AbsoluteUserAuthenticated With {.UserName = user, .Version = version}
            Return True
        End Function

        ''' <summary>Sign-in stand-in for a service user acting for another user.</summary>
        Public Shared Function AddAbsoluteUserAddictional(user As String, password As String, version As String, ByRef authenticated As AbsoluteUserAuthenticated, userAdditional As String) As Boolean
            If Not AddAbsoluteUser(user, password, version, authenticated) Then Return False
            authenticated.UserAdditional = userAdditional
            Return True
        End Function

        Public Shared Sub AddDynamicAddressWithIp(ip As String)
            SyncLock _addresses
                If Not _addresses.Contains(ip) Then _addresses.Add(ip)
            End SyncLock
        End Sub

    End Class
End Namespace
