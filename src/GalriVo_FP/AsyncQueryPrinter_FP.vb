Namespace GalriVo_FP
    ''' <summary>
    ''' Calls PrinterInterface.QueryPrinter through BeginInvoke and EndInvoke.
    ''' </summary>
    Public Delegate Function AsyncQueryPrinter_FP(ByVal queryCommandString As String, ByRef threadId As Integer) As String
End Namespace
