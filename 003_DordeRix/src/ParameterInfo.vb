''' <summary>
''' Plain fields for one parameter, as returned by GDX.getParametersNames.
''' </summary>
Public Class ParameterInfo
    Public name As String
    Public numberOfDimensions As Integer
    Public Id As Integer
End Class
