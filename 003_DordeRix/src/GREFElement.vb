''' <summary>
''' An element. GREF keys it by number, a set keys it by name.
''' </summary>
Public Class GREFElement
    Inherits GREFItem

End Class
