''' <summary>
''' Drives the settings panel of the main window: it shows user and advanced settings, edits rows
''' with range checks and help, commits the chosen rows, and saves and loads them as text. rows
''' reads the form's private configuration list by reflection. rowControl finds a row's checkbox or
''' help icon by matching its Tag against that row's index in the list, so both helpers rely on the
''' panel being built from that list in that order. Each test first shows the configuration, read
''' from the checked printer, before touching any row.
''' </summary>
Public Class ConfigTests
    Private Shared Function rows(ByVal app As App) As List(Of ConfigData)
        Return app.Member("mConfigList")
    End Function

    ''' <summary>The control of a settings row: its help icon, its row checkbox.</summary>
    Private Shared Function rowControl(Of T As Control)(ByVal app As App, ByVal vueCmd As String) As T
        ' Tag holds the row index as text, so the index is compared as a string; for a vueCmd not
        ' in the list FindIndex gives -1 and First throws.
        Dim index As String = rows(app).FindIndex(Function(c) c.vueCmd = vueCmd).ToString()
        Return app.Ctl(Of Panel)("pHasConfigSettings").Controls.OfType(Of T).First(Function(c) CStr(c.Tag) = index)
    End Function

    <Fact>
    Public Sub UserConfigurationShowsTheStandardSettingsUnderTheirSections()
        Using bench As New Bench, app As New App
            app.UseLan(bench.Lan())
            app.Click("bLANShowConfig")
            Dim panel As Panel = app.Ctl(Of Panel)("pHasConfigSettings")
            ' Section headings are the bold labels, and this printer's settings fall under MEDIA
            ' and SYSTEM in that order.
            Assert.Equal({"MEDIA", "SYSTEM"}, panel.Controls.OfType(Of Label).Where(Function(l) l.Font.Bold).Select(Function(l) l.Text))
            Assert.Equal("0.00", app.Ctl(Of TextBox)("tbPAPERPOSITION").Text)
            Assert.Equal("OFF", app.Ctl(Of ComboBox)("tbAUTOEXECPRINT").Text)
            Assert.Equal("V1.00Z", app.Ctl(Of Label)("lFirmwareVersion").Text)
        End Using
    End Sub

    <Fact>
    Public Sub AdvancedConfigurationOpensOnlyWithTheCodesOwnPassword()
        Using bench As New Bench, app As New App
            Dim printer As StandInPrinter = bench.Lan()
            app.UseLan(printer)
            ' The first click gets a wrong password and must send nothing whose log line mentions
            ' ADVANCED; the second gets the right one and shows the network rows filled from the
            ' printer.
            app.Answers.Enqueue("guess")
            app.Click("bLANShowConfigAdv")
            Assert.DoesNotContain(printer.Log, Function(l) l.Contains("ADVANCED"))
            app.Answers.Enqueue("ADVANCED_SETTINGS_PASSWORD")
            app.Click("bLANShowConfigAdv")
            Assert.Equal(printer.Address, app.Ctl(Of TextBox)("tbNETWORKADDRESS").Text)
            Dim gateway As TextBox = app.Ctl(Of TextBox)("tbGATEWAYADDRESS"), mask As TextBox = app.Ctl(Of TextBox)("tbSUBNETMASK")
            gateway.Text = "10.0.0.1"
            ' Leave runs the field's check: the gateway is kept, while a mask with an octet over
            ' 255 comes back as 255.255.255.0.
            app.Raise(gateway, "Leave")
            mask.Text = "999.1.2.3"
            app.Raise(mask, "Leave")
            Assert.Equal("255.255.255.0", mask.Text)
            ' Only rows whose checkbox is ticked are committed, so both edited rows are ticked
            ' first.
            rowControl(Of CheckBox)(app, "GATEWAY ADDRESS").Checked = True
            rowControl(Of CheckBox)(app, "SUBNET MASK").Checked = True
            app.Click("bConfigCommit")
            Assert.Equal({"10.0.0.1", "255.255.255.0"}, {printer.Settings("GATEWAY ADDRESS"), printer.Settings("SUBNET MASK")})
        End Using
    End Sub

    <Fact>
    Public Sub EditingChecksHelpsAndConvertsTheSettings()
        Using bench As New Bench, app As New App
            Dim printer As StandInPrinter = bench.Usb()
            ' Starting at -5 rather than 0 shows that a rejected entry returns to the printer's
            ' value.
            printer.Settings("PAPER POSITION") = "-5"
            app.UseUsb(printer)
            app.Click("bLANShowConfig")
            Dim position As TextBox = app.Ctl(Of TextBox)("tbPAPERPOSITION")
            position.Text = "50"
            app.Raise(position, "Leave")
            ' 50 is outside -10.00 to 10.00, so -5 comes back with two decimals; 3 is accepted and
            ' formatted as 3.00.
            Assert.Equal("-5.00", position.Text)
            position.Text = "3"
            app.Raise(position, "Leave")
            Assert.Equal("3.00", position.Text)

            ' The help icon shows the row's range in a message; afterwards the panel must still be
            ' visible, and SEND CONFIG must appear in the log only once.
            app.Raise(rowControl(Of PictureBox)(app, "PAPER POSITION"), "Click")
            Assert.True(app.Said("Values: -10.00 to 10.00 MM"))
            ' The dialog leaves the panel as it was: shown, and read from the printer once.
            Assert.True(app.Ctl(Of Panel)("pHasConfigs").Visible)
            Assert.Single(printer.Log.Where(Function(l) l.Contains("SEND CONFIG")))

            ' Choosing CUTTER brings a warning that the paper position limits differ.
            app.Ctl(Of ComboBox)("tbFUNCTIONSELECT").SelectedItem = "CUTTER"
            app.Pump()
            Assert.True(app.Said("The limits on Paper Position are different"))

            app.Ctl(Of ComboBox)("tbMETRIC/INCH").SelectedItem = "INCH"
            app.Pump()
            ' Switching to INCH converts lengths: 100.00 MM divided by 25.4 gives 3.937, shown as
            ' 3.94, and the unit label changes.
            Assert.Equal({"3.94", "INCH"}, {app.Ctl(Of TextBox)("tbLABELLENGTH").Text, app.Ctl(Of Label)("lLABELLENGTH").Text})

            app.Ctl(Of CheckBox)("cbSelectAll").Checked = True
            ' Select all ticks every entry in the form's list, not only the checkboxes on screen.
            Assert.True(rows(app).All(Function(c) c.selected))
        End Using
    End Sub

    <Fact>
    Public Sub CommitSendsTheSelectedRowsToEveryCheckedPrinter()
        Using bench As New Bench, app As New App
            Dim a As StandInPrinter = bench.Lan(), b As StandInPrinter = bench.Lan()
            app.UseLan(a, b)
            app.Click("bLANShowConfig")
            Dim length As TextBox = app.Ctl(Of TextBox)("tbLABELLENGTH")
            length.Text = "50"
            app.Raise(length, "Leave")
            ' Label length 50 is valid and ticked, while paper position 50 is out of range,
            ' reverts to 0.00 and is still ticked.
            rowControl(Of CheckBox)(app, "LABEL LENGTH").Checked = True
            Dim position As TextBox = app.Ctl(Of TextBox)("tbPAPERPOSITION")
            position.Text = "50"
            app.Raise(position, "Leave")
            rowControl(Of CheckBox)(app, "PAPER POSITION").Checked = True
            app.Check(a.Address, b.Address)
            app.Click("bConfigCommit")
            ' Commit reaches every checked printer; the reverted position arrives as "0".
            Assert.Equal({"50", "50"}, {a.Settings("LABEL LENGTH"), b.Settings("LABEL LENGTH")})
            Assert.Equal("0", a.Settings("PAPER POSITION"))
            ' The results pane logs one "Trying address ...Success" line per printer.
            Assert.Contains("Trying " & b.Address & " ...Success", app.Ctl(Of RichTextBox)("rtbCommitConfigResults").Text)
        End Using
    End Sub

    <Fact>
    Public Sub SaveAndLoadConfig()
        Using bench As New Bench, app As New App
            app.UseLan(bench.Lan())
            app.Click("bLANShowConfig")
            ' A fresh GUID name keeps runs from reading each other's file.
            Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".txt")
            app.Answers.Enqueue(file)
            app.Click("bConfigSave")
            ' Each saved row holds the name, a colon, the value and the unit, separated by tabs.
            Assert.Contains("LABEL LENGTH" & vbTab & ":" & vbTab & "100.00" & vbTab & "MM", IO.File.ReadAllText(file))
            IO.File.WriteAllText(file, IO.File.ReadAllText(file).Replace("100.00", "77.00"))
            app.Answers.Enqueue(file)
            app.Click("bConfigLoad")
            Assert.Equal("77.00", app.Ctl(Of TextBox)("tbLABELLENGTH").Text)
        End Using
    End Sub
End Class
