''' <summary>
''' Base for sets, parameters, variables and elements. It holds a numeric id and a trimmed name
''' and description.
''' </summary>
Public Class GREFItem
    Private _notUsed As Boolean = False
    Private _id As Integer
    Private _name As String
    Private _description As String

    Public Property NotUsed() As Boolean
        Get
            Return _notUsed
        End Get
        Set(ByVal Value As Boolean)
            _notUsed = Value
        End Set
    End Property

    Public Property Id() As Integer
        Get
            Return _id
        End Get
        Set(ByVal Value As Integer)
            _id = Value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal Value As String)
            ' Setting Nothing throws, because of the Trim.
            _name = Value.Trim
        End Set
    End Property

    Public ReadOnly Property NameForXML() As String
        Get
            Return Service.StringForXML(_name)
        End Get
    End Property

    Public Property Description() As String
        Get
            Return _description
        End Get
        Set(ByVal Value As String)
            _description = Value.Trim
        End Set
    End Property

    Public ReadOnly Property DescriptionForXML() As String
        Get
            Return Service.StringForXML(_description)
        End Get
    End Property

    ''' <summary>
    ''' An empty description falls back to the name. A Nothing description throws.
    ''' </summary>
    Public Sub Fill(ByVal anId As Integer, ByVal aName As String, ByVal aDescription As String)
        Id = anId
        Name = aName
        ' Checked before trimming, so a description of only spaces ends up empty instead of
        ' using the name.
        If aDescription.Length > 0 Then
            Description = aDescription
        Else
            Description = aName
        End If
    End Sub


End Class
