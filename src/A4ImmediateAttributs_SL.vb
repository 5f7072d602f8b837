' Holds one attribute record in eleven auto-implemented properties with no logic, so Long fields
' start at 0, Boolean flags at False and strings at Nothing until assigned.
Imports System.Web

Public Class A4ImmediateAttributs_SL
    Public Property AttrBlockNo As Long
    Public Property AttrId As Long
    Public Property AttrIsConditional As Boolean
    Public Property AttrIsInterval As Boolean
    Public Property AttrName As String
    Public Property AttrShortName As String
    Public Property AttrSuccessorId As Long
    Public Property AttrType As String
    Public Property AttrUnit As String
    Public Property AttrValue As String
    Public Property AttrValueId As Long
End Class
