' Reads a GDX file through the GDXvbNET library and turns one symbol's records into a DataTable.
' The constructor only records the path. OpenGDX creates the library handle and opens the file on
' first use, and later calls reuse it. Parameters caches, by name, the symbols whose type code is
' 1, with their dimension counts and symbol numbers. CreateDataTableFor gets the record count,
' builds the columns and fills one row per record. GDXPointer, isOpen and ErrorString are shared
' by all of these, and Close resets the handle so that the next read opens the file again.
Imports GDXvbNET

Public Class GDX
    Private dllInstance As GDXvbNET
    Private _isOpen As Boolean = False
    Private _GDXFileName As String
    Private _ErrorString As String = ""
    Private _Description As String
    ''' <summary>
    ''' Stays Nothing until Parameters is first read, and Close does not clear it, so later reads
    ''' reuse the same dictionary.
    ''' </summary>
    Private _parameters As Dictionary(Of String, ParameterInfo)
    ''' <summary>
    ''' Library handle set by gdxcreate. IntPtr.Zero means there is no handle, which is what Close
    ''' tests for.
    ''' </summary>
    Private GDXPointer As System.IntPtr


    Public Property isOpen() As Boolean
        Get
            Return _isOpen
        End Get
        Set(ByVal value As Boolean)
            _isOpen = value
        End Set
    End Property

    Public Property GDXFileName() As String
        Get
            Return _GDXFileName
        End Get
        Set(ByVal value As String)
            _GDXFileName = value
        End Set
    End Property
    Public Property ErrorString() As String
        Get
            Return _ErrorString
        End Get
        Set(ByVal value As String)
            _ErrorString = value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            _Description = value
        End Set
    End Property

    Public ReadOnly Property Parameters() As Dictionary(Of String, ParameterInfo)
        Get
            ' Every read of this property opens the file if needed, but the dictionary is built
            ' only once.
            OpenGDX()
            If IsNothing(_parameters) Then
                _parameters = getParametersNames()
            End If
            Return _parameters
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ByVal aFileName As String)
        If System.IO.File.Exists(aFileName) Then
            GDXFileName = aFileName
        Else
            ' GDXFileName stays unset, and because ErrorString is now non-empty, OpenGDX will
            ' leave isOpen False.
            ErrorString = "File " & aFileName & " not found."
        End If
    End Sub

    Public Function GetRecordCountFor(ByVal ParameterName As String) As Integer
        Dim NrOfRecords As Integer = -1
        ' Starting a string read reports the record count through NrOfRecords, and
        ' CreateDataTableFor builds a table only when the count is not negative. A name absent
        ' from the file gives -1 and the error message.
        Dim Found As Integer = 0
        ' Accessing Parameters may itself open the file. NrOfRecords changes only when the name is
        ' present, so a count of zero or more implies the key exists.
        If Parameters.ContainsKey(ParameterName) Then Found = gdxdatareadstrstart(GDXPointer, Parameters(ParameterName).Id, NrOfRecords)
        If Found = 0 Then ErrorString = "error retrieving parameter " & ParameterName
        Return NrOfRecords
    End Function

    Public Sub OpenGDX()
        Dim errnum As Integer
        If Not isOpen Then
            dllInstance = New GDXvbNET
            If dllInstance.gdxcreate(GDXPointer, ErrorString) Then
                ' An errnum of zero means the file opened for reading.
                gdxopenread(GDXPointer, GDXFileName, errnum)
                If errnum <> 0 Then
                    ErrorString = "Error openread GDX file: errnum = " & errnum.ToString()
                    ' The handle of a failed open is released; the next call creates a new one.
                    Close()
                End If
            Else
                ErrorString = "Error Creating GDXfileread "
            End If
            ' The open state follows this open's result, so a message that a later call leaves in
            ' ErrorString does not close the object.
            isOpen = ErrorString.Length() = 0
        End If
    End Sub

    Public Function getParametersNames() As Dictionary(Of String, ParameterInfo)
        Dim parInfo As ParameterInfo
        Dim nSyms, nElements, symType As Integer

        Dim pars As New Dictionary(Of String, ParameterInfo)
        OpenGDX()
        If Not isOpen Then Return pars
        ' Symbols are numbered from 1 to nSyms inclusive, which is why the loop starts at 1.
        gdxsysteminfo(GDXPointer, nSyms, nElements)
        For i As Integer = 1 To nSyms
            parInfo = New ParameterInfo
            dllInstance.gdxsymbolinfo(GDXPointer, i, parInfo.name, parInfo.numberOfDimensions, symType)
            ' Only symbols with type code 1 are kept. Id stores the symbol number that later reads
            ' need, and a repeated name would make Add throw.
            If symType = 1 Then
                parInfo.Id = i
                pars.Add(parInfo.name, parInfo)
            End If
        Next
        Return pars
    End Function

    ''' <summary>
    ''' Returns a table named after the symbol. When the count is negative, the table has no columns
    ''' or rows. For example, a two-dimensional symbol gives dim_1, dim_2 and value columns.
    ''' </summary>
    Public Function CreateDataTableFor(ByVal aParameterName As String) As DataTable
        Dim dataTable As DataTable = New DataTable(aParameterName)
        Dim col As DataColumn
        Dim Found As Integer = GetRecordCountFor(aParameterName)
        If Found >= 0 Then

            For i As Integer = 1 To Parameters(aParameterName).numberOfDimensions
                col = New DataColumn("dim_" + i.ToString())
                col.DataType = System.Type.GetType("System.String")
                dataTable.Columns.Add(col)
            Next


            col = New DataColumn("value")
            col.DataType = System.Type.GetType("System.Double")
            dataTable.Columns.Add(col)

            FillDataTable(dataTable, Parameters(aParameterName), Found)
        End If
        Return dataTable
    End Function

    Private Sub FillDataTable(ByRef aTable As DataTable, ByVal aParameter As ParameterInfo, ByVal aRecordCount As Integer)
        ' Starts the read again, so rows come from the first record regardless of the earlier
        ' start in GetRecordCountFor.
        gdxdatareadstrstart(GDXPointer, aParameter.Id, aRecordCount)
        ' Buffers that the library fills for each record: labels go in uels and numbers in
        ' valuesPerRecord. Only valuesPerRecord(0) is copied into the table.
        Dim uels(19) As String
        Dim valuesPerRecord(6) As Double
        Dim values As Integer
        Dim index As Integer
        Dim newRow As DataRow

        For index = 0 To aRecordCount - 1
            dllInstance.gdxdatareadstr(GDXPointer, uels, valuesPerRecord, values)
            newRow = aTable.NewRow
            ' Labels fill columns 0 to n-1 and the value goes in column n. With two dimensions,
            ' uels(0) and uels(1) go to dim_1 and dim_2, and the value goes to column 2.
            For counter As Integer = 0 To aParameter.numberOfDimensions - 1
                newRow(counter) = uels(counter)
            Next
            newRow(aParameter.numberOfDimensions) = valuesPerRecord(0)
            aTable.Rows.Add(newRow)
        Next
    End Sub
    Public Sub Close()
        ' Without a handle, Close does nothing, so repeated calls after the first have no effect.
        If GDXPointer = IntPtr.Zero Then Return
        gdxclose(GDXPointer)
        dllInstance.gdxfree(GDXPointer)
        ' The next read opens the file again with a new handle.
        GDXPointer = IntPtr.Zero
        isOpen = False
    End Sub
End Class
