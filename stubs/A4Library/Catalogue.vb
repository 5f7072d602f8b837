' Part of the catalogue replacement (see README): loads the catalogue data file that every
' lookup answers from. Its path comes from the appSettings key "A4CatalogueFile"; without it,
' the catalogue.xml shipped beside this assembly.
Imports System.Configuration
Imports System.IO

Namespace A4Library
    Friend Module Catalogue
        Private _data As XElement = Nothing

        Friend ReadOnly Property Data As XElement
            Get
                If _data Is Nothing Then
                    Dim path As String = ConfigurationManager.AppSettings("A4CatalogueFile")
                    If String.IsNullOrEmpty(path) Then
                        Dim dll As String = New Uri(GetType(Catalogue).Assembly.CodeBase).LocalPath
                        path = IO.Path.Combine(IO.Path.GetDirectoryName(dll), "catalogue.xml")
                    End If
                    _data = XElement.Load(path)
                End If
                Return _data
            End Get
        End Property

        ''' <summary>The rows of one section of the catalogue, such as "vehicles".</summary>
        Friend Function Rows(section As String) As IEnumerable(Of XElement)
            Return Data.Elements(section).Elements()
        End Function
    End Module
End Namespace
