' Stand-in for RawPrinterHelper, which sends raw bytes through the Windows print spooler (winspool,
' a Windows DLL). This one carries the bytes unchanged to the stand-in USB printer of that name.
Public Class RawPrinterHelper
    Public Shared Function SendBytesToPrinter(ByVal szPrinterName As String, ByVal pBytes As IntPtr, ByVal dwCount As Integer) As Boolean
        Dim address As String = StandInSetting.AddressOfPrinter(szPrinterName)
        If address Is Nothing Then Return False
        Dim data(dwCount - 1) As Byte
        Runtime.InteropServices.Marshal.Copy(pBytes, data, 0, dwCount)
        Try
            StandInSetting.Exchange(address, data, 5000, 1000, 1000)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class
