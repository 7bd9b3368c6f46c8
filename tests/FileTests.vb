''' <summary>
''' Checks that sending a file or firmware reaches every printer checked in the list, looking for
''' the content in each printer's log. The firmware test also calls the communication object
''' directly to show that bytes given to the USB path arrive unchanged.
''' </summary>
Public Class FileTests
    <Fact>
    Public Sub SendFileGoesToEveryCheckedPrinter()
        Using bench As New Bench, app As New App
            Dim a As StandInPrinter = bench.Lan(), b As StandInPrinter = bench.Lan()
            app.UseLan(a, b)
            ' Both addresses are checked, so the file has to reach each printer, not only the
            ' first.
            app.Check(a.Address, b.Address)
            Dim file As String = IO.Path.GetTempFileName()
            IO.File.WriteAllText(file, "HELLO LABEL")
            app.Answers.Enqueue(file)
            app.Click("bLANSendFile")
            Assert.Contains(a.Log, Function(l) l.Contains("HELLO LABEL"))
            Assert.Contains(b.Log, Function(l) l.Contains("HELLO LABEL"))
        End Using
    End Sub

    <Fact>
    Public Sub SendFirmwareCarriesTheBytesToEveryCheckedUsbPrinter()
        Using bench As New Bench, app As New App
            Dim a As StandInPrinter = bench.Usb(), b As StandInPrinter = bench.Usb()
            app.UseUsb(a)
            ' Both printers were added to the USB setting before the list was built, so both rows
            ' exist and can be ticked.
            app.Check(a.Name, b.Name)
            Dim file As String = IO.Path.GetTempFileName()
            IO.File.WriteAllBytes(file, Text.Encoding.ASCII.GetBytes("FIRMWARE IMAGE 1.0"))
            app.Answers.Enqueue(file)
            app.Click("bSendFirmware")
            Assert.True(app.Said("Firmware has been sent."))
            ' 18 is the byte count of "FIRMWARE IMAGE 1.0", which arrives unaltered.
            Assert.Contains("PRINT 18 bytes: FIRMWARE IMAGE 1.0", a.Log)
            Assert.Contains("PRINT 18 bytes: FIRMWARE IMAGE 1.0", b.Log)
            ' Bytes handed to the USB path of SendMsg go as they are.
            Dim portal As PrinterComm = app.Member("mCommPortal")
            portal.SetUSBPrinterName(a.Name)
            portal.sendContent(Text.Encoding.ASCII.GetBytes("RAW BYTES"))
            Assert.Contains("PRINT 9 bytes: RAW BYTES", a.Log)
        End Using
    End Sub
End Class
