' Holds one dimension record as plain string properties: an identifier, three feature names, three
' datum names and a type. A list type collects such records.
Imports System.Collections.ObjectModel
Imports System
Imports System.Collections

Namespace Utils
Public Class ClassDimension
    Public Property ID() As String
    Public Property Feat1() As String
    Public Property Feat2() As String
    Public Property Feat3() As String
    Public Property Datum1() As String
    Public Property Datum2() As String
    Public Property Datum3() As String
    Public Property DimensionType() As String

    ''' <summary>
    ''' Builds the text from the properties, as "id - type".
    ''' </summary>
    Public Overrides Function ToString() As String
        ' For example, ID "D1" and DimensionType "LOC" give "D1 - LOC"; a property that is Nothing
        ' formats as empty text.
        Return String.Format("{0} - {1}", ID, DimensionType)
    End Function


End Class

Public Class CollectionDimensions
    Inherits List(Of ClassDimension)

    Public Sub New()
    End Sub

    Public Sub New(ByVal collection As ICollection(Of ClassDimension))
        ' Copies the given items into the new list in their enumeration order.
        MyBase.New(collection)
    End Sub
End Class
End Namespace
