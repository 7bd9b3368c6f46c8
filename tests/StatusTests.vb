''' <summary>
''' Checks how printer status is reached and shown: by double-clicking a row in the LAN list,
''' through doPrnStatus for USB and for an address with no printer, and through Prn_Status parsing
''' raw status text. Bench supplies printers that answer as ready or paused. App reaches the form's
''' private members and raises control events on it.
''' </summary>
Public Class StatusTests
    <Fact>
    Public Sub DoubleClickShowsAndColoursThePrinterStatus()
        Using bench As New Bench, app As New App
            Dim ready As StandInPrinter = bench.Lan(), paused As StandInPrinter = bench.Lan(paused:=True)
            app.UseLan(ready, paused)
            Dim list As ListView = app.Ctl(Of ListView)("lbLANPrinters")
            ' Each row is selected on its own before DoubleClick is raised, so the status reported
            ' belongs to that printer alone.
            For Each p As StandInPrinter In {ready, paused}
                Dim row As ListViewItem = list.Items.Cast(Of ListViewItem).First(Function(r) r.Text = p.Address)
                list.SelectedItems.Clear()
                row.Selected = True
                app.Raise(list, "DoubleClick")
            Next
            Assert.True(app.Said("Printer Status: Ready") And app.Said("Printer Status: Paused"))
            ' The paused printer's row is coloured LightYellow.
            Assert.Equal(Color.LightYellow, list.Items.Cast(Of ListViewItem).First(Function(r) r.Text = paused.Address).BackColor)
        End Using
    End Sub

    <Fact>
    Public Sub UsbStatusAndAPrinterThatDoesNotAnswer()
        Using bench As New Bench, app As New App
            Dim paused As StandInPrinter = bench.Usb(paused:=True)
            Dim portal As PrinterComm = app.Member("mCommPortal")
            portal.CommType = PrinterComm.COMM_USB
            portal.SetUSBPrinterName(paused.Name)
            Assert.Equal("Paused", DirectCast(app.Run("doPrnStatus"), Prn_Status).ItemText)
            portal.CommType = PrinterComm.COMM_LAN
            ' A fresh address with nothing listening gives Unknown rather than an error.
            portal.SetIPaddress(Bench.NewAddress())
            Assert.Equal("Unknown", DirectCast(app.Run("doPrnStatus"), Prn_Status).ItemText)
        End Using
    End Sub

    <Fact>
    Public Sub HostStatusRules()
        ' Each of the three lines is framed by STX and ETX and ends in CRLF. Only the second and
        ' third fields of line one and the third field of line two vary here.
        Dim line1 = Function(paperOut As Integer, pause As Integer) ChrW(2) & "030," & paperOut & "," & pause & ",1245,000,0,0,0,000,0,0,0" & ChrW(3) & vbCrLf
        Dim line2 = Function(headUp As Integer) ChrW(2) & "001,0," & headUp & ",0,1,2,6,0,00000000,1,000" & ChrW(3) & vbCrLf
        Dim line3 As String = ChrW(2) & "1234,0" & ChrW(3) & vbCrLf
        ' All varied fields at zero give Ready, and pause alone gives Paused. The third field of
        ' line two gives Needs Attn, and a set second field in line one gives Needs Attn even when
        ' pause is also set.
        Assert.Equal("Ready", New Prn_Status(line1(0, 0) & line2(0) & line3).ItemText)
        Assert.Equal("Paused", New Prn_Status(line1(0, 1) & line2(0) & line3).ItemText)
        Assert.Equal("Needs Attn", New Prn_Status(line1(0, 0) & line2(1) & line3).ItemText)
        Assert.Equal("Needs Attn", New Prn_Status(line1(1, 1) & line2(0) & line3).ItemText)
        ' USBON and USBOFF are plain words rather than status lines; On Line is coloured
        ' LightSeaGreen.
        Dim usbOn As New Prn_Status("USBON")
        Assert.Equal({"On Line", Color.LightSeaGreen.Name}, {usbOn.ItemText, usbOn.ItemColor.Name})
        Assert.Equal("Off Line", New Prn_Status("USBOFF").ItemText)
    End Sub
End Class
