' Stand-in for GetObject("winmgmts:...") and Windows Management (WMI), which are Windows-only; under
' Mono GetObject fails with "Cannot create ActiveX component.". A module in namespace PrinterUtility is
' found before the Microsoft.VisualBasic import, so the program's unchanged calls reach this GetObject.
' It answers the two queries the program makes with one device for each stand-in USB printer.
Namespace PrinterUtility
    Public Module WmiStandIn
        Public Function GetObject(Optional ByVal PathName As String = Nothing, Optional ByVal [Class] As String = Nothing) As Object
            If PathName IsNot Nothing AndAlso PathName.StartsWith("winmgmts:", StringComparison.OrdinalIgnoreCase) Then Return New WmiServices()
            Return Interaction.GetObject(PathName, [Class])
        End Function
    End Module

    Public Class WmiServices
        Private Function entities() As List(Of Win32_PnPEntity)
            Dim list As New List(Of Win32_PnPEntity)
            For Each p As KeyValuePair(Of String, String) In StandInSetting.UsbPrinters()
                list.Add(New Win32_PnPEntity With {
                    .Description = p.Key,
                    .PnPDeviceID = "USBPRINT\" & p.Key.Replace(" ", "") & "\7&2A4C&0&USB" & (list.Count + 1).ToString("000")})
            Next
            Return list
        End Function

        Public Function ExecQuery(ByVal query As String) As Object
            If query = "Select * From Win32_USBControllerDevice" Then
                Return entities().Select(Function(e) New Win32_USBControllerDevice With {
                    .Dependent = "\\" & Environment.MachineName & "\root\cimv2:Win32_PnPEntity.DeviceID=""" & e.PnPDeviceID.Replace("\", "\\") & """"}).ToList()
            End If
            Dim m As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(query, "^Select \* From Win32_PnPEntity Where DeviceID = '((?:[^'\\]|\\.)*)'$")
            If Not m.Success Then Throw New ArgumentException("Invalid query")
            Dim id As String = Text.RegularExpressions.Regex.Replace(m.Groups(1).Value, "\\(.)", "$1")
            Return entities().Where(Function(e) e.PnPDeviceID = id).ToList()
        End Function
    End Class

    Public Class Win32_USBControllerDevice
        Public Property Dependent As String
    End Class

    Public Class Win32_PnPEntity
        Public Property PnPDeviceID As String
        Public Property Description As String
    End Class
End Namespace
