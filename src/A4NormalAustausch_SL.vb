' Carries one price entry in plain auto-implemented properties with no validation, storing each
' value exactly as assigned, including String identifiers beside Integer price and date fields.
Imports System.Web

Public Class A4NormalAustausch_SL
    Public Property Currency As String
    Public Property Discount As String
    Public Property HasLessDiscount As Boolean
    Public Property Price As Integer
    Public Property PriceTypeId As Long
    Public Property PriceTypeName As String
    Public Property PriceUnitId As Long
    Public Property PriceUnitName As String
    Public Property QuantityUnitId As String
    Public Property QuantityUnitName As String
    Public Property ValidDateFrom As Integer
    Public Property ValidDateTo As Integer
End Class
