Imports System.Collections.Generic
''' <summary>
''' A parameter. Sets lists its dimensions in declaration order.
''' </summary>
Public Class GREFParameter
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

    ''' <summary>
    ''' Built anew on every get. SetId is the 0-based position in Sets, not the set's Id. With
    ''' sets i (2 elements) and j (3 elements) there are 5 rows, with SetId 0, 0, 1, 1, 1.
    ''' </summary>
    Public ReadOnly Property DimensionTable() As System.Data.DataTable
        Get
            Dim AnID As Integer
            Dim result As New System.Data.DataTable
            result.Columns.Add("SetId", Type.GetType("System.Int32"))
            result.Columns.Add("Value", Type.GetType("System.String"))
            result.Columns.Add("Description", Type.GetType("System.String"))
            For AnID = 0 To Sets.Count - 1
                Dim anElement As GREFElement
                For Each anElement In Sets(AnID).Elements.Values
                    result.Rows.Add(AnID, anElement.Name, anElement.Description)
                Next
            Next
            Return result
        End Get
    End Property
End Class
