Imports System.Collections.Generic
''' <summary>
''' Grid table, its view and the last error. ErrorString is "" when there is no error.
''' </summary>
Public Class StarDataSet
    Private _GridDataTable As System.Data.DataTable
    Private _GridDataView As System.Data.DataView
    Private _errorString As String = ""

    Public Property GridDataTable As System.Data.DataTable
        Get
            Return _GridDataTable
        End Get
        Set(ByVal Value As System.Data.DataTable)
            _GridDataTable = Value
        End Set
    End Property

    Public Property GridDataview() As System.Data.DataView
        Get
            Return _GridDataView
        End Get
        Set(ByVal Value As System.Data.DataView)
            _GridDataView = Value
        End Set
    End Property

    Public Property ErrorString() As String
        Get
            Return _errorString
        End Get
        Set(ByVal Value As String)
            _errorString = Value
        End Set
    End Property
End Class

''' <summary>
''' GDX data with an optional GREF definition. Without it, columns keep their GDX names and
''' values stay as codes.
''' </summary>
Public Class GDXDataSet
    Inherits DordeRix.StarDataSet

    Private _grefDefinition As GREF
    Private _GDXData As GDX
    Private _AvailableParameters As Dictionary(Of String, ParameterInfo)

    Public Property GrefDefinition As GREF
        Get
            Return _grefDefinition
        End Get
        Set(ByVal Value As GREF)
            _grefDefinition = Value
        End Set
    End Property

    Public Property GDXData As GDX
        Get
            Return _GDXData
        End Get
        Set(ByVal Value As GDX)
            _GDXData = Value
        End Set
    End Property

    ''' <summary>
    ''' Loaded from the GDX data on first use.
    ''' </summary>
    Public ReadOnly Property AvailableParameters As Dictionary(Of String, ParameterInfo)
        Get
            If _AvailableParameters Is Nothing Then
                _AvailableParameters = GDXData.getParametersNames
            End If
            Return _AvailableParameters
        End Get
    End Property

    ''' <summary>
    ''' Check ErrorString afterwards. On a GDX error the definition is not loaded and
    ''' GrefDefinition stays Nothing.
    ''' </summary>
    Public Sub New(ByVal GDXFile As String, ByVal GrefFile As String)
        GDXData = New GDX(GDXFile)
        If GDXData.ErrorString.Length <> 0 Then
            ErrorString = GDXData.ErrorString
            Exit Sub
        End If
        GrefDefinition = New GREF
        ' GrefDefinition stays assigned even when the load fails, so later code takes the
        ' definition path.
        If Not GrefDefinition.LoadFile(GrefFile) Then
            ErrorString = GrefDefinition.ErrorString
        End If
    End Sub

    Public Sub New(ByVal GDXFile As String)
        GDXData = New GDX(GDXFile)
        If GDXData.ErrorString.Length <> 0 Then
            ErrorString = GDXData.ErrorString
        End If
    End Sub

    Public Function GetRecordCountFor(ByVal aParameterName As String) As Integer
        Return GDXData.GetRecordCountFor(aParameterName)
    End Function

    ''' <summary>
    ''' Renames the first Sets.Count columns to the dimension names in order. This relies on the
    ''' GDX columns having the same order as the parameter's sets. Later columns keep their
    ''' names.
    ''' </summary>
    Private Sub SetColumnNames(ByVal aParameterName As String)
        Dim param As GREFParameter = GrefDefinition.Parameters(aParameterName)
        Dim AnID As Integer
        For AnID = 0 To param.Sets.Count - 1
            GridDataTable.Columns(AnID).ColumnName = param.Sets(AnID).Name
        Next
    End Sub

    ''' <summary>
    ''' The table is rebuilt only when its TableName differs from the requested name. A repeat
    ''' call with another strict value returns the cached table unchanged.
    ''' </summary>
    Public Sub GetDatableForParameter(ByVal aParameterName As String, Optional ByVal strict As Boolean = False)
        If GridDataTable Is Nothing Then
            getdataTableForParameterinternal(aParameterName, strict)
        Else
            If GridDataTable.TableName <> aParameterName Then
                getdataTableForParameterinternal(aParameterName, strict)
            End If
        End If
    End Sub

    Private Sub getdataTableForParameterinternal(ByVal aParameterName As String, ByVal strict As Boolean)
        GridDataTable = GDXData.CreateDataTableFor(aParameterName)
        If GrefDefinition Is Nothing Then
            GridDataview = New System.Data.DataView()
            GridDataview.Table = GridDataTable
        Else
            SetColumnNames(aParameterName)
            UpdateRowsWithElementDescriptions(aParameterName, strict)
            GridDataview = New DataView
            GridDataview.Table = GridDataTable
        End If
    End Sub

    ''' <summary>
    ''' Filter keys are dimension positions and the values are the allowed cell values. These
    ''' are descriptions where a definition replaced the codes. {0: [a, b'c], 1: [x]} over sets
    ''' i and j gives "i IN ('a','b''c') AND j IN ('x') ". Without a definition the keys are
    ''' the positions of the dim_ columns. An empty filter dictionary makes the Substring below
    ''' throw.
    ''' </summary>
    Public Sub GetViewForParameter(ByVal aParameterName As String, ByVal AFilter As Dictionary(Of Integer, System.Collections.ArrayList))
        GetDatableForParameter(aParameterName)
        GridDataview = New DataView
        GridDataview.Table = GridDataTable

        If Not AFilter Is Nothing Then
            Dim Filterstring As String = ""
            For Each aSet As KeyValuePair(Of Integer, ArrayList) In AFilter
                Dim keyName = GridDataTable.Columns(aSet.Key).ColumnName
                Filterstring &= keyName & " IN ("
                For Each selectedDimension As String In aSet.Value
                    ' A single quote is doubled for the RowFilter string literal.
                    Filterstring &= "'" & selectedDimension.Replace("'", "''") & "',"
                Next
                Filterstring = Filterstring.Trim(","c)
                Filterstring &= ") AND "
            Next
            ' Cuts the final "AND ". The remaining trailing space is accepted by RowFilter.
            Filterstring = Filterstring.Substring(0, Filterstring.Length - 4)
            GridDataview.RowFilter = Filterstring
        End If
    End Sub

    ''' <summary>
    ''' Replaces each dimension code with its description in place. Sets marked "*" keep their
    ''' codes. With strict, an unknown code throws.
    ''' </summary>
    Private Sub UpdateRowsWithElementDescriptions(ByVal aParameterName As String, ByVal strict As Boolean)
        Dim param As GREFParameter = GrefDefinition.Parameters(aParameterName)
        Dim set_id As Integer
        For set_id = 0 To param.Sets.Count - 1
            If Not param.Sets(set_id).NoElementsList Then
                For Each drow As DataRow In GridDataTable.Rows
                    drow(set_id) = param.Sets(set_id).GetElementDescriptionForID(CStr(drow(set_id)), strict)
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Without a definition, GridDataTable must already be loaded. Every column except the last
    ''' (the values) becomes a dimension. With a definition, only sets without a parent are
    ''' written here.
    ''' </summary>
    Public Function GetDimensionsXMLFileFor(ByVal aParameterName As String) As String
        Dim result As New Text.StringBuilder
        result.AppendLine("<?xml version=""1.0"" encoding=""utf-8"" ?>")
        result.AppendLine("<Dimensions>")
        If GrefDefinition Is Nothing Then
            Dim dcCount As Integer
            For dcCount = 0 To GridDataTable.Columns.Count - 2
                WriteDimensionNodeNaked(GridDataTable.Columns(dcCount), result)
            Next
        Else
            Dim ds As GREFSet
            For Each ds In GrefDefinition.Parameters(aParameterName).Sets
                ' Sets with a parent are written inside their parent's node, so writing them
                ' here too would repeat them.
                If ds.ParentSet Is Nothing Then
                    WriteDimensionNode(ds, result)
                End If
            Next
        End If
        result.AppendLine("</Dimensions>")
        Return result.ToString
    End Function

    Private Sub WriteDimensionNodeNaked(ByRef aDatacolumn As System.Data.DataColumn, ByRef aFile As Text.StringBuilder)
        aFile.AppendLine("<Dimension>")
        aFile.AppendLine("<DimensionName>" & ForXML(aDatacolumn.ColumnName) & "</DimensionName>")
        aFile.AppendLine("<DimensionDescription>" & ForXML(aDatacolumn.ColumnName) & "</DimensionDescription>")
        writeElementsNaked(aDatacolumn.ColumnName, aFile)
        aFile.AppendLine("</Dimension>")
    End Sub

    Private Function ForXML(ByRef aString As String) As String
        'Te gebruiken bij Node-tekst voor Browse XSD
        Return aString.Replace("&", "&amp;").Replace("'", "&apos;").TrimStart(" "c).Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;")
    End Function

    Private Sub WriteDimensionNode(ByRef cset As GREFSet, ByRef afile As Text.StringBuilder)
        ' A set marked not used is left out together with all its child sets.
        If cset.NotUsed Then
            Exit Sub
        End If
        afile.AppendLine("<Dimension>")
        afile.AppendLine("<DimensionName>" & cset.NameForXML & "</DimensionName>")
        afile.AppendLine("<DimensionDescription>" & cset.DescriptionForXML & "</DimensionDescription>")
        If cset.NoElementsList Then
            writeElementsNaked(cset.Name, afile)
        Else
            WriteElements(cset, afile)
        End If
        Dim subSet As GREFSet
        If cset.ChildSets.Count > 0 Then
            afile.AppendLine("<Dimensions>")
            For Each subSet In cset.ChildSets
                WriteDimensionNode(subSet, afile)
            Next
            afile.AppendLine("</Dimensions>")
        End If
        afile.AppendLine("</Dimension>")
    End Sub

    ''' <summary>
    ''' Writes distinct column values in first-seen row order, with IDs counted from 1. Rows a,
    ''' b, a give a=1 and b=2.
    ''' </summary>
    Private Sub writeElementsNaked(ByVal adatacolumnName As String, ByRef afile As Text.StringBuilder)
        afile.AppendLine("<Elements>")
        Dim foundElement As Integer = 1
        Dim foundValues As New SortedList
        Dim value As String
        For Each drow As DataRow In GridDataTable.Rows
            value = drow(adatacolumnName).ToString
            If Not foundValues.ContainsKey(value) Then
                afile.AppendLine("<Element>")
                afile.AppendLine("<ElementName>" & ForXML(value) & "</ElementName>")
                afile.AppendLine("<ElementDescription>" & ForXML(value) & "</ElementDescription>")
                afile.AppendLine("<ElementID>" & foundElement.ToString & "</ElementID>")
                afile.AppendLine("</Element>")
                foundElement += 1
                foundValues.Add(value, foundElement)
            End If
        Next
        afile.AppendLine("</Elements>")
    End Sub

    ''' <summary>
    ''' IDs are the element numbers from the definition file, not positions.
    ''' </summary>
    Private Sub WriteElements(ByRef cset As GREFSet, ByRef afile As Text.StringBuilder)
        afile.AppendLine("<Elements>")
        Dim anElement As GREFElement
        For Each anElement In cset.Elements.Values
            afile.AppendLine("<Element>")
            afile.AppendLine("<ElementName>" & anElement.NameForXML & "</ElementName>")
            afile.AppendLine("<ElementDescription>" & anElement.DescriptionForXML & "</ElementDescription>")
            afile.AppendLine("<ElementID>" & anElement.Id.ToString & "</ElementID>")
            afile.AppendLine("</Element>")
        Next
        afile.AppendLine("</Elements>")
    End Sub

    ''' <summary>
    ''' The data table here keeps codes, which match the Value column of the dimension table.
    ''' This needs a loaded GrefDefinition.
    ''' </summary>
    Public Function StarSet(ByVal aParameter As String) As System.Data.DataSet
        Dim result As New System.Data.DataSet
        result.Tables.Add(GDXData.CreateDataTableFor(aParameter))
        result.Tables.Add(GrefDefinition.Parameters(aParameter).DimensionTable)
        Return result
    End Function


End Class

Public Class SQLServerDataSet
    Inherits DordeRix.StarDataSet

End Class
