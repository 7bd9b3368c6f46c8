''' <summary>
''' Checks how the window finds printers: the USB list built from the configured printers, the LAN
''' address filled from this host, a range search, octet validation and SNMP probing of a print
''' server. snmpAnswers acts as both an SNMP agent and a web port on a fresh loopback address. A
''' thread answers one SNMP request with fixed values and the given MAC, the window's checkIPforSNMP
''' probes the address, and a poll on the listening socket tells whether a connection to port 80
''' followed.
''' </summary>
Public Class ConnectionTests
    <Fact>
    Public Sub UsbListsTheStandInPrinters()
        Using bench As New Bench, app As New App
            Dim printer As StandInPrinter = bench.Usb()
            app.Click("bUseUSB")
            Assert.True(app.Said("Evaluation Version"))
            Dim row As ListViewItem = app.Ctl(Of ListView)("lbUSBPrinters").Items(0)
            ' The first USB row shows the port USB001 next to the name of the first printer in the
            ' setting.
            Assert.Equal({"USB001", printer.Name}, {row.Text, row.SubItems(1).Text})
        End Using
    End Sub

    <Fact>
    Public Sub LanFillsTheAddressFromThisHost()
        Using app As New App
            app.Click("bUseLAN")
            Dim host() As String = Net.Dns.GetHostEntry(Net.Dns.GetHostName).AddressList.First().ToString().Split("."c)
            ' The first host address supplies the first three octets, and the fourth field is
            ' filled with 14.
            Assert.Equal({host(0), host(1), host(2), "14"}, {1, 2, 3, 4}.Select(Function(i) app.Ctl(Of TextBox)("tbIP_" & i).Text))
            Assert.True(app.Ctl(Of Panel)("pShowLan").Visible)
        End Using
    End Sub

    <Fact>
    Public Sub SearchListsThePrintersOfARange()
        Using bench As New Bench, app As New App
            Dim a As StandInPrinter = bench.Lan(), b As StandInPrinter = bench.Lan()
            app.UseLan(a, b)
            Dim rows = app.Ctl(Of ListView)("lbLANPrinters").Items.Cast(Of ListViewItem).OrderBy(Function(r) r.Text)
            ' Rows are sorted by address, so the first is a's row: address, model, then
            ' description.
            Assert.Equal({a.Address, "SIM-421", "CITIZEN SIM-421 label printer"}, rows.First().SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text))
            Assert.Equal(b.Address, rows.Last().Text)
        End Using
    End Sub

    <Fact>
    Public Sub SearchRefusesAnOctetOver255()
        Using app As New App
            app.Click("bUseLAN")
            app.Ctl(Of TextBox)("tbIP_2").Text = "300"
            app.Click("bFindLANPrn")
            Assert.True(app.Said("between 0 and 255"))
        End Using
    End Sub

    ''' <summary>A printer server that answers SNMP with the values given, and notes whether its status page is asked for.</summary>
    Private Shared Function snmpAnswers(ByVal address As String, ByVal mac() As Byte) As Boolean
        Dim ip As Net.IPAddress = Net.IPAddress.Parse(address)
        Using udp As New Net.Sockets.UdpClient(New Net.IPEndPoint(ip, 161))
            Dim http As New Net.Sockets.TcpListener(ip, 80)
            http.Start()
            Dim agent As New Threading.Thread(
                Sub()
                    Dim from As Net.IPEndPoint = Nothing, community As String = Nothing, pdu As Byte, id As Integer
                    Dim binds = SnmpSharpNet.Ber.ReadMessage(udp.Receive(from), community, pdu, id)
                    Dim values = {Text.Encoding.ASCII.GetBytes("PRINTSERVER"), Text.Encoding.ASCII.GetBytes("CITIZEN X"), mac}
                    ' The bindings are answered in request order with name, model and MAC as octet
                    ' strings, echoing the community and request id so the reply matches the
                    ' request.
                    Dim answer() As Byte = SnmpSharpNet.Ber.Message(0, community, SnmpSharpNet.Ber.GET_RESPONSE, id,
                        binds.Select(Function(b, i) New KeyValuePair(Of String, Byte())(b.Key, SnmpSharpNet.Ber.Tlv(SnmpSharpNet.Ber.ASN_OCTET_STRING, values(i)))))
                    udp.Send(answer, answer.Length, from)
                End Sub)
            ' The agent thread answers a single request; any later one goes unanswered.
            agent.Start()
            Using app As New App
                app.Run("checkIPforSNMP", address)
            End Using
            ' Poll waits up to 2,000,000 microseconds, two seconds, for a pending connection, and
            ' one pending connection counts as the page being asked for.
            Dim asked As Boolean = http.Server.Poll(2000000, Net.Sockets.SelectMode.SelectRead)
            http.Stop()
            Return asked
        End Using
    End Function

    <Fact>
    Public Sub OnlyAPrintServerWithTheMakersMacIsAskedForItsPages()
        ' Only the MAC beginning 00-C0-EB leads to the page request; the same server with another
        ' prefix does not.
        Assert.True(snmpAnswers(Bench.NewAddress(), {&H0, &HC0, &HEB, 1, 2, 3}))
        Assert.False(snmpAnswers(Bench.NewAddress(), {&H0, &H11, &H22, 1, 2, 3}))
    End Sub
End Class
