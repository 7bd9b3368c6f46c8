' Stand-in setting (not part of the program): names the stand-in USB printers and their loopback
' addresses, read by the driver library, RawPrinterHelper and WMI stand-ins and by the printer stand-in.
Public Class StandInSetting
    Public Const Variable As String = "PRINTER_STANDIN_USB"
    Public Const DefaultValue As String = "CITIZEN SIM-521=127.0.0.31;CITIZEN SIM-703=127.0.0.32"

    ''' <summary>The stand-in USB printers, name and address, in the order the setting gives them.</summary>
    Public Shared Function UsbPrinters() As List(Of KeyValuePair(Of String, String))
        Dim value As String = Environment.GetEnvironmentVariable(Variable)
        If String.IsNullOrEmpty(value) Then value = DefaultValue
        Dim printers As New List(Of KeyValuePair(Of String, String))
        For Each entry As String In value.Split(";"c)
            Dim pieces() As String = entry.Split("="c)
            If pieces.Length = 2 Then printers.Add(New KeyValuePair(Of String, String)(pieces(0).Trim(), pieces(1).Trim()))
        Next
        Return printers
    End Function

    ''' <summary>The address of the stand-in USB printer of that name; Nothing for any other name.</summary>
    Public Shared Function AddressOfPrinter(ByVal name As String) As String
        For Each p As KeyValuePair(Of String, String) In UsbPrinters()
            If p.Key = name Then Return p.Value
        Next
        Return Nothing
    End Function

    ''' <summary>Writes bytes to the raw port of a stand-in printer, half-closes and reads its reply.</summary>
    Public Shared Function Exchange(ByVal address As String, ByVal data() As Byte, ByVal sendTimeout As Integer, ByVal startTimeout As Integer, ByVal intervalTimeout As Integer) As Byte()
        Dim reply As New IO.MemoryStream
        Using client As New Net.Sockets.TcpClient()
            client.SendTimeout = sendTimeout
            client.Connect(address, 9100)
            client.GetStream().Write(data, 0, data.Length)
            client.Client.Shutdown(Net.Sockets.SocketShutdown.Send)
            client.ReceiveTimeout = startTimeout
            Dim buff(4095) As Byte
            Try
                Do
                    Dim n As Integer = client.GetStream().Read(buff, 0, buff.Length)
                    If n = 0 Then Exit Do
                    reply.Write(buff, 0, n)
                    client.ReceiveTimeout = intervalTimeout
                Loop
            Catch ex As IO.IOException
                ' a timeout ends the reply
            End Try
        End Using
        Return reply.ToArray()
    End Function
End Class
