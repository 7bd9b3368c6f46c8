''' <summary>
''' Holds shared show/hide flag values and numeric printer series/type values.
''' </summary>
Public Class Constants
    Public Shared SHOW As Object = 1
    Public Shared HIDE As Object = 2

    Public Shared PRN_SERIES = 0
    Public Shared PRN_TYPE = 1
End Class
