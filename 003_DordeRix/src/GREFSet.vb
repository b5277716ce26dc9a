Imports System.Collections.Generic

''' <summary>
''' A set (dimension), with its elements keyed by name, an optional parent and its child sets.
''' </summary>
Public Class GREFSet
    Inherits GREFItem

    Private _ChildSets As New List(Of GREFSet)
    Private _noElementsList As Boolean = False
    Private _elements As New Dictionary(Of String, GREFElement)
    Private _parentSet As GREFSet
    Private _parentName As String = ""

    Public Property ChildSets() As List(Of GREFSet)
        Get
            Return _ChildSets
        End Get
        Set(ByVal Value As List(Of GREFSet))
            _ChildSets = Value
        End Set
    End Property

    Public Property NoElementsList() As Boolean
        Get
            Return _noElementsList
        End Get
        Set(ByVal Value As Boolean)
            _noElementsList = Value
        End Set
    End Property

    Public Property Elements() As Dictionary(Of String, GREFElement)
        Get
            Return _elements
        End Get
        Set(ByVal Value As Dictionary(Of String, GREFElement))
            _elements = Value
        End Set
    End Property

    Public Property ParentSet() As GREFSet
        Get
            Return _parentSet
        End Get
        Set(ByVal Value As GREFSet)
            _parentSet = Value
        End Set
    End Property

    Public Property ParentName() As String
        Get
            Return _parentName
        End Get

        Set(ByVal Value As String)
            ' "*" means the set has no element list. Its data values are then kept as they are
            ' and listed straight from the data table.
            If Value = "*" Then
                NoElementsList = True
                _parentName = ""
            Else
                _parentName = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' When strict, an unknown code throws KeyNotFoundException. Otherwise the code itself is
    ''' returned.
    ''' </summary>
    Public Function GetElementDescriptionForID(ByVal aCode As String, ByVal strict As Boolean) As String
        If strict Then
            Return Elements(aCode).Description
        Else
            If Elements.ContainsKey(aCode) Then
                Return Elements(aCode).Description
            Else
                Return aCode
            End If
        End If

    End Function


    Public Sub AddChild(ByRef aGREFSet As GREFSet)
        ChildSets.Add(aGREFSet)
    End Sub
End Class
