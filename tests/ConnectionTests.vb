Public Class ConnectionTests
    <Fact>
    Public Sub UsbListsTheStandInPrinters()
        Using bench As New Bench, app As New App
            Dim printer As StandInPrinter = bench.Usb()
            app.Click("bUseUSB")
            Assert.True(app.Said("Evaluation Version"))
            Dim row As ListViewItem = app.Ctl(Of ListView)("lbUSBPrinters").Items(0)
            Assert.Equal({"USB001", printer.Name}, {row.Text, row.SubItems(1).Text})
        End Using
    End Sub

    <Fact>
    Public Sub LanFillsTheAddressFromThisHost()
        Using app As New App
            app.Click("bUseLAN")
            Dim host() As String = Net.Dns.GetHostEntry(Net.Dns.GetHostName).AddressList.First().ToString().Split("."c)
            Assert.Equal({host(0), host(1), host(2), "14"}, {1, 2, 3, 4}.Select(Function(i) app.Ctl(Of TextBox)("tbIP_" & i).Text))
            Assert.True(app.Ctl(Of Panel)("pShowLan").Visible)
        End Using
    End Sub
End Class
