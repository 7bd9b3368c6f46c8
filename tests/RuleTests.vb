''' <summary>
''' Exercises the printer-setting rules through two shared helpers: setting builds a ConfigData and
''' fills its descriptive fields with PRN_CFG.getOptions against a default Prn_Model, and valid
''' passes one setting plus any others to PRN_CFG.validateOption. The later tests cover several
''' other paths: ConfigPanel parsing configuration text, the commit string built by PrinterComm,
''' model detection through App, and upload and response checks against a LAN printer from Bench.
''' Settings are matched by their vueCmd text. Whether one setting is valid can depend on the other
''' settings passed with it.
''' </summary>
Public Class RuleTests
    ''' <summary>
    ''' Leaving changed as Nothing models a setting the user has not edited. getOptions runs before
    ''' the return, so description, section, editable and defaultId are already filled in when the
    ''' tests read them.
    ''' </summary>
    Private Shared Function setting(ByVal vueCmd As String, ByVal current As String, Optional ByVal changed As String = Nothing) As ConfigData
        Dim c As New ConfigData With {.vueCmd = vueCmd, .currentValue = current, .changed = changed}
        PRN_CFG.getOptions(c, New Prn_Model())
        Return c
    End Function

    ''' <summary>
    ''' c is ByRef so the test can read back what validateOption writes into it, such as the
    ''' reformatted changed value and the unit. others is turned into a list and serves as the rest
    ''' of the configuration the rule may consult.
    ''' </summary>
    Private Shared Function valid(ByRef c As ConfigData, ParamArray others() As ConfigData) As Boolean
        Return PRN_CFG.validateOption(c, others.ToList(), New Prn_Model())
    End Function

    <Fact>
    Public Sub GetOptionsDescribesKnownSettingsOnly()
        Dim dropDown As ConfigData = setting("METRIC/INCH", "INCH")
        ' A drop-down setting is expected to be not editable, in section MEDIA, with defaultId 1.
        Assert.Equal({"Metric/Inch", "MEDIA", "False", "1"}, {dropDown.description, dropDown.section, dropDown.editable.ToString(), dropDown.defaultId.ToString()})
        Dim typed As ConfigData = setting("GATEWAY ADDRESS", "0.0.0.0")
        Assert.Equal({"NETWORK", "True"}, {typed.section, typed.editable.ToString()})
        ' An unknown vueCmd leaves description as Nothing rather than failing.
        Assert.Null(setting("NO SUCH SETTING", "1").description)
    End Sub

    <Fact>
    Public Sub ValidateOptionChecksNumbersInTheUnitShown()
        ' A valid number is rewritten to two decimals, so 50.5 comes back as 50.50; text that is
        ' not a number fails.
        Dim length As ConfigData = setting("LABEL LENGTH", "100.00", "50.5")
        Assert.True(valid(length))
        Assert.Equal("50.50", length.changed)
        Assert.False(valid(setting("LABEL LENGTH", "100.00", "long")))

        ' Both copies have currentValue TEAR OFF, but cutter has changed set to CUTTER. The
        ' opposite results below therefore show that validation reads changed when it is set.
        Dim tearOff As ConfigData = setting("FUNCTION SELECT", "TEAR OFF"), cutter As ConfigData = setting("FUNCTION SELECT", "TEAR OFF", "CUTTER")
        ' -8 passes for PAPER POSITION in TEAR OFF mode but fails under CUTTER, so its range
        ' depends on FUNCTION SELECT.
        Assert.True(valid(setting("PAPER POSITION", "0", "-8"), tearOff))
        Assert.False(valid(setting("PAPER POSITION", "0", "-8"), cutter))

        ' With METRIC/INCH changed to INCH, 0.39 passes and 0.40 fails, and the checked setting's
        ' unit becomes INCH. Without that setting, 10.01 fails.
        Dim inch As ConfigData = setting("METRIC/INCH", "MM", "INCH")
        Dim limit As ConfigData = setting("PAPER POSITION", "0", "0.39")
        Assert.True(valid(limit, tearOff, inch))
        Assert.Equal("INCH", limit.unit)
        Assert.False(valid(setting("PAPER POSITION", "0", "0.40"), tearOff, inch))
        Assert.False(valid(setting("PAPER POSITION", "0", "10.01"), tearOff))
    End Sub

    <Fact>
    Public Sub ValidateOptionChecksAddressesAndDropDowns()
        ' An octet of 256 makes a subnet mask invalid. A drop-down value outside its options
        ' fails, and an unknown setting accepts any value.
        Assert.True(valid(setting("NETWORK ADDRESS", "0.0.0.0", "192.168.1.20")))
        Assert.False(valid(setting("SUBNET MASK", "0.0.0.0", "255.255.256.0")))
        Assert.False(valid(setting("AUTO EXEC PRINT", "OFF", "MAYBE")))
        Assert.True(valid(setting("NO SUCH SETTING", "1", "anything")))
    End Sub

    <Fact>
    Public Sub ConfigPanelParsesTheConfigurationLines()
        ' The lines cover a unit after the value, a unit before it, no unit, a line without a
        ' colon, and an unknown setting.
        Dim comm As New PrinterComm With {.PrinterMsg = String.Join(vbCrLf, {
            "LABEL LENGTH" & vbTab & ":" & vbTab & "100.00" & vbTab & "MM",
            "PAPER POSITION" & vbTab & ":" & vbTab & "INCH" & vbTab & "0.10",
            "FUNCTION SELECT" & vbTab & ":" & vbTab & "CUTTER",
            "NO COLON HERE",
            "NO SUCH SETTING" & vbTab & ":" & vbTab & "1"})}
        Dim panel As New ConfigPanel()
        panel.Work(ConfigPanel.ConfigType.STANDARD, comm, New Prn_Model(), True)
        ' Only the three known lines with a colon are kept. unitPos is 2 when the unit follows the
        ' value, 1 when it precedes it, and 0 with an empty unit when there is none.
        Assert.Equal({"LABEL LENGTH 100.00 MM 2", "PAPER POSITION 0.10 INCH 1", "FUNCTION SELECT CUTTER  0"},
                     panel.ConfigList.Select(Function(c) String.Join(" ", c.vueCmd, c.currentValue, c.unit, c.unitPos)))
    End Sub

    <Fact>
    Public Sub CommitStringHoldsTheSelectedRowsChangedFirstWithTheirUnit()
        Dim comm As New PrinterComm()
        ' Only selected rows are written, so AUTO EXEC PRINT is left out even though it has a
        ' change. A changed value replaces currentValue, and each row keeps its unit on the side
        ' its unitPos gives.
        comm.createCommitConfigString(New List(Of ConfigData) From {
            New ConfigData With {.vueCmd = "LABEL LENGTH", .currentValue = "100.00", .changed = "50.00", .unit = "MM", .unitPos = 2, .useTab = True, .selected = True},
            New ConfigData With {.vueCmd = "PAPER POSITION", .currentValue = "0.10", .unit = "INCH", .unitPos = 1, .useTab = True, .selected = True},
            New ConfigData With {.vueCmd = "AUTO EXEC PRINT", .currentValue = "OFF", .changed = "ON"}})
        ' mConfigString is private, so it is read by reflection.
        Dim text As String = GetType(PrinterComm).GetField("mConfigString", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(comm)
        ' The text opens with a fixed first line and closes with END, and every line ends in CRLF.
        Assert.Equal("~!!" & vbCrLf & "LABEL LENGTH" & vbTab & ":" & vbTab & "50.00" & vbTab & "MM" & vbCrLf &
                     "PAPER POSITION" & vbTab & ":" & vbTab & "INCH" & vbTab & "0.10" & vbCrLf & "END" & vbCrLf, text)
    End Sub

    <Fact>
    Public Sub SetPrnModelReadsModelFirmwareSeriesAndType()
        Using app As New App
            Dim portal As PrinterComm = app.Member("mCommPortal")
            ' The reply is framed by STX and ETX. The model, the firmware up to the parenthesis,
            ' Series 5 and an empty Type are expected from it.
            portal.PrinterMsg = ChrW(2) & "CLZ-507,V4.32Z(11600),128KB" & ChrW(3)
            app.Run("setPrnModel", portal.PrinterMsg)
            Dim model As Prn_Model = app.Member("mPrnModel")
            Assert.Equal({"CLZ-507", "V4.32Z", "5", ""}, {model.Model, model.Firmware, model.Series, model.Type})
            ' This second reply is expected to give Type Z; mPrnModel is fetched again before it
            ' is checked.
            portal.PrinterMsg = ChrW(2) & "SIM-631Z,V1.00Z(STANDIN),8MB,0" & ChrW(3)
            app.Run("setPrnModel", portal.PrinterMsg)
            Assert.Equal("Z", DirectCast(app.Member("mPrnModel"), Prn_Model).Type)
        End Using
    End Sub

    <Fact>
    Public Sub UploadRefusesANameThatIsNotOneToEightLettersOrDigits()
        ' The bad name is refused before anything is sent: App shows the message and the printer's
        ' log stays empty even though the ports were opened.
        Using bench As New Bench, app As New App
            Dim p As StandInPrinter = bench.Lan()
            Dim comm As New PrinterComm With {.CommType = PrinterComm.COMM_LAN}
            comm.SetIPaddress(p.Address)
            comm.openPorts()
            comm.uploadCBI("TOOLONGNAME", "10 END")
            comm.closePorts()
            Assert.True(app.Said("Invalid file name: TOOLONGNAME"))
            Assert.Empty(p.Log)
        End Using
    End Sub

    <Fact>
    Public Sub StopCbiAndIsPrnRespondingTellAnAnsweringPrinterFromASilentOne()
        Using bench As New Bench
            Dim comm As New PrinterComm With {.CommType = PrinterComm.COMM_LAN}
            comm.SetIPaddress(bench.Lan().Address)
            comm.openPorts()
            ' And rather than AndAlso, so isPrnResponding runs even when stopCBI returns False.
            Assert.True(comm.stopCBI() And comm.isPrnResponding())
            comm.closePorts()

            ' This listener on port 9100 accepts connections but never replies, so both checks
            ' return False and isPrnResponding sets its ByRef error flag.
            Dim silent As New Net.Sockets.TcpListener(Net.IPAddress.Parse(Bench.NewAddress()), 9100)
            silent.Start()
            ' The IP is taken from the endpoint text by cutting off the port after the colon.
            comm.SetIPaddress(silent.LocalEndpoint.ToString().Split(":"c)(0))
            comm.openPorts()
            Dim err As Boolean = False
            Assert.False(comm.stopCBI())
            Assert.False(comm.isPrnResponding(err))
            Assert.True(err)
            comm.closePorts()
            silent.Stop()
        End Using
    End Sub
End Class
