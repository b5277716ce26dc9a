Imports System.Collections.Generic
''' <summary>
''' A variable. Same shape as GREFParameter, but keyed by number and without a DimensionTable.
''' </summary>
Public Class GREFVariable
    Inherits GREFItem
    Private _sets As New List(Of GREFSet)
    Private _setnames As String()

    Public Property Sets() As List(Of GREFSet)
        Get
            Return _sets
        End Get
        Set(ByVal Value As List(Of GREFSet))
            _sets = Value
        End Set
    End Property

    Public Property Setnames() As String()
        Get
            Return _setnames
        End Get
        Set(ByVal Value As String())
            _setnames = Value
        End Set
    End Property
End Class
