' The printer stand-in program (not part of the utility): serves the LAN printers at 127.0.0.14 and
' 127.0.0.15 and the stand-in USB printers that the PRINTER_STANDIN_USB setting names, until stopped.
' Usage: PrinterStandIn.exe [--paused ADDRESS]...   (a paused printer reports Paused in its host status)
Module Program
    Sub Main(ByVal args() As String)
        Dim printers As New List(Of StandInPrinter) From {
            New StandInPrinter("CITIZEN SIM-421", "127.0.0.14"),
            New StandInPrinter("CITIZEN SIM-631Z", "127.0.0.15")}
        For Each p As KeyValuePair(Of String, String) In StandInSetting.UsbPrinters()
            printers.Add(New StandInPrinter(p.Key, p.Value))
        Next
        For i As Integer = 0 To args.Length - 2
            Dim address As String = args(i + 1)
            If args(i) = "--paused" Then printers.Find(Function(p) p.Address = address).Paused = True
        Next
        For Each p As StandInPrinter In printers
            p.Start()
            Console.WriteLine("{0} at {1}{2}", p.Name, p.Address, If(p.Paused, " (paused)", ""))
        Next
        Console.WriteLine("Printer stand-in running; stop it with Ctrl+C.")
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub
End Module
