''' <summary>
''' Definition of a model data file, read by LoadFile. It holds sets and elements by number,
''' parameters by name, variables by number, and, once the first parameter or variable is read,
''' sets by name.
''' </summary>
Public Class GREF
    Private _file As String
    Private _sets As Dictionary(Of Integer, GREFSet)
    Private _SetsByName As Dictionary(Of String, GREFSet)

    Private _parameters As Dictionary(Of String, GREFParameter)
    Private _variables As Dictionary(Of Integer, GREFVariable)

    Private _elements As Dictionary(Of Integer, GREFElement)

    Private _errorString As String
    Private _strict As Boolean = True

    Public Property File() As String
        Get
            Return _file
        End Get
        Set(ByVal Value As String)
            _file = Value
        End Set
    End Property

    Public Property Sets() As Dictionary(Of Integer, GREFSet)
        Get
            Return _sets
        End Get
        Set(ByVal Value As Dictionary(Of Integer, GREFSet))
            _sets = Value
        End Set
    End Property

    Public Property SetsByName() As Dictionary(Of String, GREFSet)
        Get
            Return _SetsByName
        End Get
        Set(ByVal Value As Dictionary(Of String, GREFSet))
            _SetsByName = Value
        End Set
    End Property

    Public Property Parameters() As Dictionary(Of String, GREFParameter)
        Get
            Return _parameters
        End Get
        Set(ByVal Value As Dictionary(Of String, GREFParameter))
            _parameters = Value
        End Set
    End Property

    Public Property Variables() As Dictionary(Of Integer, GREFVariable)
        Get
            Return _variables
        End Get
        Set(ByVal Value As Dictionary(Of Integer, GREFVariable))
            _variables = Value
        End Set
    End Property

    Public Property Elements() As Dictionary(Of Integer, GREFElement)
        Get
            Return _elements
        End Get
        Set(ByVal Value As Dictionary(Of Integer, GREFElement))
            _elements = Value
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

    Public Property Strict() As Boolean
        Get
            Return _strict
        End Get
        Set(ByVal Value As Boolean)
            _strict = Value
        End Set
    End Property

    Public Sub New()
        Sets = New Dictionary(Of Integer, GREFSet)
        Parameters = New Dictionary(Of String, GREFParameter)
        Variables = New Dictionary(Of Integer, GREFVariable)
        Elements = New Dictionary(Of Integer, GREFElement)
    End Sub

    Public Sub New(ByVal strict As Boolean)
        Me.New()
        Me.Strict = strict
    End Sub

    ''' <summary>
    ''' Returns False and puts the reason in ErrorString on any failure. ErrorString is
    ''' cleared first, so a message left from an earlier load does not fail this one. An empty
    ''' file returns True with nothing loaded.
    ''' </summary>
    Public Function LoadFile(ByVal aFilename As String) As Boolean
        File = aFilename
        ErrorString = Nothing
        Try
            Dim setsCompleted As Boolean = False
            ' Encoding.Default is the system ANSI code page, not UTF-8.
            Using rdr As New System.IO.StreamReader(aFilename, System.Text.Encoding.Default)
                Dim line As String = ""
                Dim phaseReached As Boolean = False
                Dim phase As Integer = 1
                line = rdr.ReadLine
                While Not IsNothing(line)
                    ProcesLine(line, phaseReached, phase, setsCompleted)
                    ' A line-level error stops reading and is rewrapped by the Catch below.
                    If Not ErrorString Is Nothing Then
                        Throw New Exception(ErrorString)
                    End If
                    line = rdr.ReadLine
                End While
            End Using
            Return True
        Catch ex As Exception
            ErrorString = "File can't be loaded, reason: " & ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Phase 1 reads declarations between "*!START Set" and "*!!END". Phase 2 reads elements
    ''' and phase 3 reads set members, each up to the next "*!!END". Phase 4 and later lines are
    ''' ignored. Empty lines and lines starting with "//" are skipped in every phase.
    ''' </summary>
    Private Sub ProcesLine(ByVal line As String, ByRef phaseReached As Boolean, ByRef phase As Integer, ByRef setsCompleted As Boolean)
        If line.Length > 0 And Not line.StartsWith("//") Then
            Select Case phase
                Case 1 'sets en parameters
                    If line.StartsWith("*!START Set") Then
                        phaseReached = True
                    ElseIf phaseReached Then
                        If line.StartsWith("*!!END") Then
                            phase = 2
                            phaseReached = False
                        Else
                            ProcesDeclaration(line, setsCompleted)
                        End If
                    End If
                ' Unlike phase 1, every line other than the markers is parsed here, whether or
                ' not the START line has been seen.
                Case 2 'elementen
                    If line.StartsWith("*!START Element") Then
                        phaseReached = True
                    ElseIf line.StartsWith("*!!END") Then
                        phase = 3
                        phaseReached = False
                    Else
                        ProcesElement(line)
                    End If
                Case 3 'leden
                    If line.StartsWith("*!START Sets and Elements") Then
                        phaseReached = True
                    ElseIf line.StartsWith("*!!END") Then
                        phase = 4
                        phaseReached = False
                    Else
                        ProcesSetMember(line)
                        If Not ErrorString Is Nothing Then Exit Sub
                    End If
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Fields are number, type (0 set, 1 parameter, 2 variable, 3 alias), used flag, then three
    ''' quoted fields: name, set names and description. All sets must come before the first
    ''' parameter or variable, because SetsByName is built once at that point.
    ''' </summary>
    Private Sub ProcesDeclaration(ByVal line As String, ByRef setsCompleted As Boolean)
        Dim lineItems() As String = SplitDeclarationLine(line)
        Dim anItemNumber As Integer = Convert.ToInt32(lineItems(0))
        Dim anItemType As String = lineItems(1)
        Dim setNameString As String = lineItems(4)
        Select Case anItemType
            Case "0" 'Set
                Dim g As New GREFSet
                g.Fill(anItemNumber, lineItems(3), lineItems(5))
                ' Any value other than 1 marks the item as not used.
                g.NotUsed = Not (Convert.ToInt32(lineItems(2)) = 1)
                If setNameString <> "" Then
                    g.ParentName = GetParentName(setNameString)
                End If
                ' A repeated set number throws and ends the load.
                Sets.Add(anItemNumber, g)
            Case "1" 'par
                If Not setsCompleted Then
                    GetSetsBySetNames()
                    setsCompleted = True
                End If
                Dim p As New GREFParameter
                p.Fill(anItemNumber, lineItems(3), lineItems(5))
                p.NotUsed = Not (Convert.ToInt32(lineItems(2)) = 1)
                If setNameString <> "" Then
                    Dim set_names As String() = setNameString.Split(","c)
                    For Each aSetName As String In set_names
                        ' An unknown set name throws KeyNotFoundException. The order of the
                        ' names gives the order of the dimensions.
                        p.Sets.Add(SetsByName(aSetName))
                    Next
                End If
                ' The key is the quoted name as written, before the trim that Name applies.
                Parameters.Add(lineItems(3), p)
            Case "2" 'var
                If Not setsCompleted Then
                    GetSetsBySetNames()
                    setsCompleted = True
                End If
                Dim v As New GREFVariable
                v.Fill(anItemNumber, lineItems(3), lineItems(5))
                v.NotUsed = Not (Convert.ToInt32(lineItems(2)) = 1)
                If setNameString <> "" Then
                    Dim set_names As String() = setNameString.Split(","c)
                    For Each aSetName As String In set_names
                        v.Sets.Add(SetsByName(aSetName))
                    Next
                End If
                Variables.Add(anItemNumber, v)
            Case "3" 'alias
                'Do nothing, elements already exist
        End Select
    End Sub

    ''' <summary>
    ''' The line is "setNumber,elementNumber". The element must already exist from phase 2,
    ''' otherwise ErrorString is set and the load stops. An unknown set number throws.
    ''' </summary>
    Private Sub ProcesSetMember(ByVal line As String)
        Dim splitLine() As String = line.Split(","c)
        Dim elementNumber As Integer = Convert.ToInt32(splitLine(1))
        Dim setNumber As Integer = CInt(splitLine(0))
        Dim element As GREFElement
        If Elements.ContainsKey(elementNumber) Then
            element = Elements.Item(elementNumber)
        Else
            ErrorString = "ELEMENT NOT FOUND: " & line
            Exit Sub
        End If
        Dim elementkeyName As String = element.Name
        ' Elements are keyed by name, so a second element with the same name in a set is
        ' ignored and the first is kept.
        If Not Sets(setNumber).Elements.ContainsKey(elementkeyName) Then
            Sets(setNumber).Elements.Add(elementkeyName, element)
        End If
    End Sub

    ''' <summary>
    ''' The number comes before the first comma. Name and description are the first and second
    ''' quoted strings. For 12,"abc","Alpha" the quote split gives "12,", "abc", ",", "Alpha",
    ''' "", so the name is abc and the description is Alpha.
    ''' </summary>
    Private Sub ProcesElement(ByVal line As String)
        Dim splitLine() As String = line.Split(","c)
        Dim elementNumber As Integer = Convert.ToInt32(splitLine(0))
        splitLine = line.Split(New Char() {ControlChars.Quote})
        Dim element As New GREFElement
        element.Fill(elementNumber, splitLine(1), splitLine(3))
        Elements.Add(elementNumber, element)
    End Sub

    ''' <summary>
    ''' Two passes are used so that a parent may be declared after its child. A repeated set
    ''' name or an unknown parent name throws.
    ''' </summary>
    Private Sub GetSetsBySetNames()
        SetsByName = New Dictionary(Of String, GREFSet)
        For Each aSet As GREFSet In Sets.Values
            SetsByName.Add(aSet.Name, aSet)
        Next

        For Each aSet As GREFSet In Sets.Values
            If aSet.ParentName <> "" Then
                aSet.ParentSet = SetsByName.Item(aSet.ParentName)
                aSet.ParentSet.AddChild(aSet)
            End If
        Next
    End Sub

    ''' <summary>
    ''' A single set name is taken as the parent. A comma-separated list gives no parent.
    ''' </summary>
    Private Function GetParentName(ByVal setName As String) As String
        If setName.Contains(",") Then
            setName = ""
        End If
        Return setName
    End Function

    ''' <summary>
    ''' The comma split fixes fields 0 to 2. Fields 3 to 5 are replaced by the quoted texts so
    ''' that commas inside quotes don't shift them. For 5,1,1,"p","i,j","Price" the result
    ''' starts 5, 1, 1, p, "i,j", Price.
    ''' </summary>
    Private Function SplitDeclarationLine(ByVal line As String) As String()
        Dim line1() As String = line.Split(","c)
        Dim line2() As String = line.Split(New Char() {ControlChars.Quote})
        line1(3) = line2(1)
        line1(4) = line2(3)
        line1(5) = line2(5)
        Return line1
    End Function
End Class
