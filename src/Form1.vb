' Main window of a printer configuration tool. The user picks USB or LAN, which sets mPrnListBox,
' then checks printers in that list. Each printer is reached through the one shared mCommPortal:
' its target is set from the checked row, ports are opened, a command runs, ports are closed, and
' replies are read back from PrinterMsg. The configuration path runs from showConfig reading the
' model, to the pHasConfigs EnabledChanged handler building editors from mConfigList, to per-row
' handlers validating edits, to bConfigCommit sending them. LAN discovery probes addresses with
' SNMP on thread-pool threads and adds found printers to the list through the UI thread.
Imports System.IO
Imports System.Text.RegularExpressions

Public Class Form1
    ''' <summary>
    ''' Single connection object shared by every handler. Its target (IP address or USB port name)
    ''' is switched before each printer is contacted, and every reply is read from its PrinterMsg.
    ''' WithEvents lets logFoundUSBprinter receive its foundUSBprinter event.
    ''' </summary>
    Private WithEvents mCommPortal As PrinterComm
    ''' <summary>
    ''' Progress form reused by the CBI upload and the capture steps; setPosition places it over
    ''' this form before each Show.
    ''' </summary>
    Private mProgressBar As FormProgress

    Private mPRN_CFG As PRN_CFG
    ''' <summary>
    ''' Settings parsed from the printer reply. A row's position in this list is its key: every
    ''' editor, help icon and select box built by showConfig(list) stores that index in Tag, and the
    ''' handlers write the edited ConfigData back at the same index.
    ''' </summary>
    Private mConfigList As List(Of ConfigData)
    ''' <summary>
    ''' Filled by setPrnModel and read by validation and showConfigSettings, so it must be set
    ''' before the config panel is filled or a config file is loaded.
    ''' </summary>
    Private mPrnModel As Prn_Model
    ''' <summary>
    ''' Holds lbUSBPrinters after bUseUSB_Click and lbLANPrinters after bUseLAN_Click; one of them
    ''' must have run before any handler that reads the checked printers.
    ''' </summary>
    Private mPrnListBox As ListView         'Set this to listview control to use for list of prns
    ''' <summary>
    ''' Set True by any key press in an editable setting box and cleared at the end of
    ''' confTextChanged; bConfigCommit_Click reads it to detect an edit that has not been validated
    ''' yet.
    ''' </summary>
    Private mValidatingAnOption As Boolean = False
    ''' <summary>
    ''' ConfigPanel.ConfigType chosen by the last show-config button; bConfigLoad_Click reuses it.
    ''' </summary>
    Private mShowConfigType As Integer
    ''' <summary>
    ''' True only between showConfig setting it just before it enables pHasConfigs and the
    ''' EnabledChanged handler clearing it.
    ''' </summary>
    Private mConfigPanelChanging As Boolean
    ''' <summary>
    ''' Tag given to each setting's name label in the config panel.
    ''' </summary>
    Private NAME_SHOW_CONFIG_OPTIONS As String = "panelShowConfig"
    ''' <summary>
    ''' Name (without folder) of the last file sent; it prefills the next Send File dialog.
    ''' </summary>
    Private mLastSentFileName As String
    Private mSelectAll As CheckBox
    Private mFirmwareLabel As Label
    Private mFirmwareVersion As Label
    ''' <summary>
    ''' True only while bSendFirmware_Click runs bSendFile_Click; it makes the file be sent as raw
    ''' bytes instead of ASCII text.
    ''' </summary>
    Private mFileIsBinary As Boolean
    ''' <summary>
    ''' Set by listCBIs when the printer's file list holds an AUTOEXEC ZPL file; bDeleteCBI_Click
    ''' looks up the autoexec program name only when this is True.
    ''' </summary>
    Private mPrnHasAutoexecFile As Boolean
    Private mGalriVo As DriverAutomationLibrary.DAL

    ''' <summary>
    ''' Creates the comm object and the progress form before any button can be used; every handler
    ''' assumes both exist.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        mCommPortal = New PrinterComm
        mProgressBar = New FormProgress
    End Sub

    Public Sub SetIPaddress(ByVal ip As String)
        mCommPortal.SetIPaddress(ip)
    End Sub

    ''' <summary>
    ''' Points the shared comm object at a USB printer; callers pass the second column of a USB list
    ''' row.
    ''' </summary>
    Public Sub SetPrnPortName(ByVal name)
        mCommPortal.SetUSBPrinterName(name)
    End Sub

    ''' <summary>
    ''' Parses mCommPortal.PrinterMsg. The first regex skips one leading character, then takes Model
    ''' as the text up to the first comma and Firmware as the text after that comma up to the first
    ''' "(". The second regex finds the first three-digit run in the model: Series is its first
    ''' digit and Type is "Z" when a Z follows it, else empty. So a model containing 507Z gives
    ''' Series 5 and Type Z, and one containing 412 gives 4 and an empty type. If either regex finds
    ''' nothing, Item(0) throws.
    ''' </summary>
    Private Sub setPrnModel(ByVal hiString)
        '^HI0,CLZ-507,V4.32Z,11600,128KB,ALLZ-5N001,1500,4,512KB,8Z
        Dim modelRegX As String = ".([^,]*),([^\(]*)"
        Dim rMC0 As MatchCollection = Regex.Matches(mCommPortal.PrinterMsg, modelRegX)
        ' Removes "(" only from the text used for the series/type match; Model keeps the raw
        ' group.
        Dim modelLessParen As String = Replace(rMC0.Item(0).Groups.Item(1).Value, "(", "")
        'now get series and type from first match - which is modelNo less "("
        Dim typeRegX As String = "([0-9])[0-9]{2}(Z?)"
        Dim rMC As MatchCollection = Regex.Matches(modelLessParen, typeRegX)
        mPrnModel = New Prn_Model()
        mPrnModel.Model = rMC0.Item(0).Groups.Item(1).Value
        mPrnModel.Firmware = rMC0.Item(0).Groups.Item(2).Value
        mPrnModel.Series = rMC.Item(0).Groups.Item(1).Value
        mPrnModel.Type = rMC.Item(0).Groups.Item(2).Value
    End Sub

    ''' <summary>
    ''' Handles both the Use USB and the Refresh buttons. Nothing is listed unless the driver
    ''' automation library initializes. The list is cleared, then filled row by row as
    ''' findUSBprinters raises foundUSBprinter, which logFoundUSBprinter handles.
    ''' </summary>
    Private Sub bUseUSB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bRefreshUSBlist.Click, bUseUSB.Click
        If Not InitializeDAL() Then
            Exit Sub
        End If
        showPanel(Nothing)
        showEvaluationMsg()
        lbUSBPrinters.Items.Clear()
        mCommPortal.CommType = PrinterComm.COMM_USB
        pShowUSB.Visible = True
        pControl.Visible = True
        panelWelcome.Visible = False
        ' Repaints now so the panels appear before findUSBprinters is called on this thread.
        Me.Refresh()
        mPrnListBox = lbUSBPrinters
        mCommPortal.findUSBprinters()
    End Sub

    Private Sub bUseLAN_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bUseLAN.Click
        showEvaluationMsg()
        Try
            Dim strIpAddress As String
            ' Takes the first address of this host. FirstOrDefault gives Nothing on an empty list,
            ' and ToString on it throws into the Catch. An address with fewer than three dots also
            ' ends in the Catch through the ipParts index, and the Catch blanks all five boxes.
            strIpAddress = System.Net.Dns.GetHostEntry(System.Net.Dns.GetHostName).AddressList.FirstOrDefault.ToString()

            Dim ipParts() As String
            ipParts = Split(strIpAddress, ".")
            tbIP_1.Text = ipParts(0)
            tbIP_2.Text = ipParts(1)
            tbIP_3.Text = ipParts(2)
            ' Only the first three octets come from the host; the start of the last octet is
            ' proposed as 14, and the range end is left at 0.
            tbIP_4.Text = "14"
            tbIP_5.Text = "0"
        Catch ex As Exception
            tbIP_1.Text = String.Empty
            tbIP_2.Text = String.Empty
            tbIP_3.Text = String.Empty
            tbIP_4.Text = String.Empty
            tbIP_5.Text = String.Empty
        End Try


        ' From here on, every printer operation uses the LAN list and treats a row's first column
        ' as an IP address.
        mCommPortal.CommType = PrinterComm.COMM_LAN
        mPrnListBox = lbLANPrinters
        pShowLan.Visible = True
        pControl.Visible = True
        panelWelcome.Visible = False
    End Sub

    ''' <summary>
    ''' Standard user settings; the read and the panel build follow in showConfig.
    ''' </summary>
    Private Sub bShowConfig_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bLANShowConfig.Click
        mShowConfigType = ConfigPanel.ConfigType.STANDARD
        showConfig()
    End Sub

    ''' <summary>
    ''' Only the exact expected entry opens the factory settings. Cancel returns an empty string
    ''' and, like any wrong entry, does nothing.
    ''' </summary>
    Private Sub bShowConfigAdv_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bLANShowConfigAdv.Click
        Dim message As String = "These settings are important to the proper" + vbCrLf + _
                                "operation of the printer.  Enter password to continue"
        Dim title As String = "Edit Advanced Settings"
        Dim defaultValue As String = ""
        Dim password As Object
        password = InputBox(message, title, defaultValue)
        If password = "ADVANCED_SETTINGS_PASSWORD" Then
            mShowConfigType = ConfigPanel.ConfigType.FACTORY
            showConfig()
        End If
    End Sub

    ''' <summary>
    ''' Writes whatever reply PrinterMsg last held, unparsed, to a text file and also shows it in
    ''' RichTextBox1; bConfigLoad_Click reads such a file back.
    ''' </summary>
    Private Sub bConfigSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bConfigSave.Click
        RichTextBox1.Text = mCommPortal.PrinterMsg
        Dim saveFile As New SaveFileDialog()
        saveFile.Filter = "TXT Files (*.txt*)|*.txt"
        If (saveFile.ShowDialog = Windows.Forms.DialogResult.OK) Then
            My.Computer.FileSystem.WriteAllText(saveFile.FileName, mCommPortal.PrinterMsg, False)
        End If
    End Sub

    ''' <summary>
    ''' Replaces PrinterMsg with the file text and runs ConfigPanel.Work with True as its last
    ''' argument, instead of False as in the EnabledChanged handler. It reuses mPrnModel and
    ''' mShowConfigType from the last printer read. showConfigSettings reads mPrnModel.Firmware, so
    ''' a configuration must have been shown before a file is loaded.
    ''' </summary>
    Private Sub bConfigLoad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bConfigLoad.Click
        'This must fill out the ConfigList.  It will be used elsewhere.
        MsgBox("There is no discrimination between" + vbCrLf + _
               "User and Advanced settings when loading" + vbCrLf + _
               "a file. Be sure you know what you are loading.", MsgBoxStyle.Information, _
               "Load Config Announcement")
        Dim openFile1 As New OpenFileDialog()
        Dim fileName As String
        openFile1.Title = "Select Printer Configeration File"
        openFile1.RestoreDirectory = True

        If openFile1.ShowDialog <> Windows.Forms.DialogResult.OK Then
            Exit Sub
        Else
            fileName = openFile1.FileName
        End If

        mCommPortal.PrinterMsg = My.Computer.FileSystem.ReadAllText(fileName)

        SetWaitCursor.Show()
        Dim cP As New ConfigPanel()
        cP.Work(mShowConfigType, mCommPortal, mPrnModel, True)
        mConfigList = cP.ConfigList
        showConfigSettings(mConfigList)
        SetWaitCursor.Hide()
    End Sub

    ''' <summary>
    ''' The config panel is filled from here, not from showConfig. showConfig sets Enabled False and
    ''' then True once mPrnModel is read. The False step makes sure the change to True is raised
    ''' even when the panel was already enabled. Any other code that enables pHasConfigs must have
    ''' mPrnModel set first. Under Mono a modal dialog disables and re-enables the whole form, which
    ''' raises this event too, so that is passed over and only showConfig's enabling (mConfigPanelChanging)
    ''' fills the panel.
    ''' </summary>
    Private Sub pHasConfigs_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles pHasConfigs.EnabledChanged
        If Not Me.Enabled Then Exit Sub
        If pHasConfigs.Enabled = True Then
            If Not mConfigPanelChanging Then Exit Sub
            mConfigPanelChanging = False
            'if we are not enabled, then be invisible too.
            'This is needed for USB
            showPanel(pHasConfigs)
            SetWaitCursor.Show()
            Dim cP As New ConfigPanel()
            ' Work builds ConfigList from the reply held in mCommPortal and from mPrnModel; it
            ' replaces mConfigList, so edits made to the previous list are not kept.
            cP.Work(mShowConfigType, mCommPortal, mPrnModel, False)
            mConfigList = cP.ConfigList
            showConfigSettings(mConfigList)
            SetWaitCursor.Hide()
        Else
            pHasConfigs.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Clears pHasConfigSettings before rebuilding, so no editor from an earlier list stays. The
    ''' firmware label is updated even when configList is Nothing; in that case nothing else is
    ''' shown.
    ''' </summary>
    Private Sub showConfigSettings(ByVal configList)
        pHasConfigSettings.Controls.Clear()
        lFirmwareVersion.Text = mPrnModel.Firmware
        If configList IsNot Nothing Then
            SetWaitCursor.Show()
            showConfig(configList)
            SetWaitCursor.Hide()
        End If
    End Sub

    ' Load the user configuration to the Settings form.
    Private Sub showConfig()
        showPanel(Nothing)
        pHasConfigs.Enabled = False
        'First, be sure we have just one prn selected
        If Not onlyOnePrinter() Then
            Exit Sub
        End If

        ' onlyOnePrinter has already pointed mCommPortal at this printer; the row text is used
        ' only in the message.
        Dim prnLocation As String = mPrnListBox.CheckedItems(0).Text

        SetWaitCursor.Show()
        ' Stops any running CBI. The reply stopCBI leaves in PrinterMsg is what the empty check
        ' and setPrnModel read. An empty reply returns with pHasConfigs still disabled.
        mCommPortal.openPorts()
        mCommPortal.stopCBI()
        mCommPortal.closePorts()
        If mCommPortal.PrinterMsg = "" Then
            MsgBox("Printer " + prnLocation + " did not respond." + vbCrLf + _
            "It may still be running a CBI.", , "ShowConfig Message")
            Exit Sub
        End If

        setPrnModel(mCommPortal.PrinterMsg)

        SetWaitCursor.Hide()
        ' The flag must be set before the Enabled assignment, because EnabledChanged runs inside
        ' that assignment and clears the flag.
        mConfigPanelChanging = True
        pHasConfigs.Enabled = True
    End Sub

    ''' <summary>
    ''' Lays out one row per setting in pHasConfigSettings, plus a bold header row whenever section
    ''' changes. Each row has a name label, then either a text box (with a unit label when useTab is
    ''' set) or, for non-editable settings, a fixed-choice combo box, then an optional help icon and
    ''' a select check box. x positions accumulate in totalRowWidth from 5 px, and configCount
    ''' numbers the rows so the controls of one setting share one Tag index.
    ''' </summary>
    Private Sub showConfig(ByVal configOpts As List(Of ConfigData))
        showEvaluationMsg()
        Dim spaceBetweenItems As Integer = 0
        Dim configCount As Integer = 0
        Dim rowHeight As Integer = 20
        Dim totalRowHeight As Integer = 0
        Dim rowLeftSpace As Integer = 5
        Dim totalRowWidth As Integer = 0
        Dim currentRowTop As Integer = 0
        Dim vueCmdIsActive As Boolean = False


        Dim nameLabelWidth As Integer = 140
        Dim horizontalSpacing As Integer = 10
        Dim inputBoxWidth As Integer = 120
        Dim unitLabelWidth As Integer = 45

        Dim verticalPixelDelta As Integer = 3
        Dim spacesWidth As Integer = 50
        Dim lastSection As String = ""

        For Each configItem As ConfigData In configOpts
            Dim nameLabel As New Label
            Dim helpButton As New PictureBox
            ' A header takes a row of its own, so every later row moves down by 20 px.
            If configItem.section <> lastSection Then
                With nameLabel
                    .Text = configItem.section
                    .Location = New Point(rowLeftSpace, spaceBetweenItems * rowHeight + totalRowHeight + verticalPixelDelta)
                    .Name = "configPos" + CStr(spaceBetweenItems)
                    .Size = New Size(nameLabelWidth, 14)
                    .Font = New Font(nameLabel.Font, FontStyle.Bold)
                End With
                pHasConfigSettings.Controls.Add(nameLabel)
                lastSection = configItem.section
                spaceBetweenItems = spaceBetweenItems + 1
                nameLabel = New Label
            End If

            totalRowWidth = 0


            'First put the label
            currentRowTop = spaceBetweenItems * rowHeight + totalRowHeight
            totalRowWidth = totalRowWidth + rowLeftSpace


            With nameLabel
                .Tag = NAME_SHOW_CONFIG_OPTIONS
                .Text = configItem.description
                .Location = New Point(totalRowWidth, currentRowTop + verticalPixelDelta)
                .Name = "configPos" + CStr(spaceBetweenItems)
                .Size = New Size(nameLabelWidth, 14)
            End With
            pHasConfigSettings.Controls.Add(nameLabel)

            ' After the 140 px label and 10 px gap, the next control starts at x = 5 + 140 + 10 =
            ' 155.
            totalRowWidth = totalRowWidth + nameLabelWidth + horizontalSpacing
            If configItem.editable Then
                Dim EditBox As New TextBox
                Dim unitLabel As New Label


                If configItem.useTab Then
                    Dim textBoxLeftStart As Integer = 0
                    Dim unitLabelLeftStart As Integer = 0

                    ' unitPos 1 puts the unit before the box: unit at 155, box at 155 + 45 + 5 =
                    ' 205. Otherwise the box is at 155 and the unit at 155 + 50 + 5 = 210. In both
                    ' cases the row then advances by 45 + 50 + 10 to 260.
                    If configItem.unitPos = 1 Then
                        unitLabelLeftStart = totalRowWidth
                        textBoxLeftStart = totalRowWidth + unitLabelWidth + horizontalSpacing / 2
                    Else
                        textBoxLeftStart = totalRowWidth
                        unitLabelLeftStart = totalRowWidth + spacesWidth + horizontalSpacing / 2
                    End If

                    With unitLabel
                        .Location = New Point(unitLabelLeftStart, currentRowTop + verticalPixelDelta)
                        .Text = configItem.unit
                        .Size = New Size(unitLabelWidth, 14)
                        ' The unit label is named l plus vueCmd with its spaces removed;
                        ' confIndexChanged finds it by that key when units switch.
                        .Name = "l" + Replace(configItem.vueCmd, " ", "")
                    End With

                    With EditBox
                        .Location = New Point(textBoxLeftStart, currentRowTop)
                        .Tag = configCount.ToString
                        .Text = configItem.currentValue
                        .Size = New Size(spacesWidth, 13)
                        ' Named tb plus vueCmd without spaces, so PAPER POSITION becomes
                        ' tbPAPERPOSITION; confIndexChanged finds boxes by this key.
                        .Name = "tb" + Replace(configItem.vueCmd, " ", "")
                    End With

                    pHasConfigSettings.Controls.Add(EditBox)
                    pHasConfigSettings.Controls.Add(unitLabel)


                    totalRowWidth = totalRowWidth + unitLabelWidth + spacesWidth + horizontalSpacing

                Else
                    With EditBox
                        .Location = New Point(totalRowWidth, currentRowTop)
                        .Tag = configCount.ToString
                        .Text = configItem.currentValue
                        .Size = New Size(inputBoxWidth, 13)
                        .Name = "tb" + Replace(configItem.vueCmd, " ", "")
                    End With
                    pHasConfigSettings.Controls.Add(EditBox)
                    ' A plain box is 120 px wide, so the next control starts at 155 + 120 + 10 =
                    ' 285.
                    totalRowWidth = totalRowWidth + inputBoxWidth + horizontalSpacing
                End If
                ' Leave validates the value when focus moves away; KeyPress only marks an edit as
                ' pending.
                AddHandler EditBox.Leave, AddressOf confTextChanged
                AddHandler EditBox.KeyPress, AddressOf valueChanged

                ' The three network address fields get no help icon; every other editable row
                ' does.
                If configItem.vueCmd <> "NETWORK ADDRESS" And configItem.vueCmd <> "SUBNET MASK" And _
                    configItem.vueCmd <> "GATEWAY ADDRESS" Then
                    With helpButton
                        .Image = Image.FromHbitmap(My.Resources.helpMe.GetHbitmap())
                        .Location = New Point(totalRowWidth, currentRowTop)
                        .Size = .Image.Size()
                        .Tag = configCount.ToString
                    End With
                    AddHandler helpButton.Click, AddressOf helpConfigItem
                    pHasConfigSettings.Controls.Add(helpButton)
                    totalRowWidth = totalRowWidth + helpButton.Size.Width + horizontalSpacing
                End If
            Else
                ' Non-editable settings get a combo box limited to configItem.options.
                Dim EditBox As New ComboBox

                With EditBox
                    .Tag = configCount.ToString
                    .Items.AddRange(configItem.options)

                    .Location = New Point(totalRowWidth, currentRowTop)
                    .Name = "tb" + Replace(configItem.vueCmd, " ", "")
                    ' SelectedIndex is set before the SelectedIndexChanged handler is added, so
                    ' the initial selection is not recorded as a change.
                    .SelectedIndex = configItem.defaultId
                End With

                EditBox.DropDownStyle = ComboBoxStyle.DropDownList
                AddHandler EditBox.SelectedIndexChanged, AddressOf confIndexChanged

                pHasConfigSettings.Controls.Add(EditBox)

                totalRowWidth = totalRowWidth + EditBox.Size.Width + horizontalSpacing
            End If

            ' Every row ends with a select box named SelectIt. cbSelectAll finds them all by that
            ' shared name, and each box's Tag ties it to its row for selectForCommit.
            Dim SelectCkBx As New CheckBox
            With SelectCkBx
                .Location = New Point(totalRowWidth, currentRowTop + verticalPixelDelta)
                .Tag = configCount.ToString
                .Name = "SelectIt"
                .Size = New Size(13, 13)
                .Text = Nothing
            End With
            AddHandler SelectCkBx.CheckedChanged, AddressOf selectForCommit
            pHasConfigSettings.Controls.Add(SelectCkBx)
            spaceBetweenItems = spaceBetweenItems + 1
            configCount = configCount + 1

        Next

    End Sub


    ''' <summary>
    ''' Takes the row from the icon's Tag, clears changed, and runs the same path confTextChanged
    ''' uses for a directly passed ConfigData, so validateOption sees the row with no pending value.
    ''' The saved changed is then put back into cData.
    ''' </summary>
    Private Sub helpConfigItem(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'When a help item is clicked.
        Console.WriteLine("We are in the Clicked for help section")
        Dim cData As ConfigData = mConfigList(sender.Tag)
        Dim savedChanged As String = cData.changed
        cData.changed = Nothing
        confTextChanged(cData, e)
        cData.changed = savedChanged
    End Sub

    ''' <summary>
    ''' Stores the chosen text in the row's changed field at the combo's Tag index, then handles the
    ''' two selections that affect other rows.
    ''' </summary>
    Private Sub confIndexChanged(ByVal sender As ComboBox, ByVal e As System.EventArgs)
        Dim cData As ConfigData = mConfigList(sender.Tag)
        cData.changed = sender.Text
        mConfigList(sender.Tag) = cData

        Select Case cData.vueCmd
            Case "FUNCTION SELECT"
                ' A new Function Select value can change the limits of Paper Position, so its
                ' current value is checked again against the updated list.
                Dim papPost As ConfigData = mConfigList.Find(Function(c) c.vueCmd = "PAPER POSITION")
                papPost.changed = papPost.currentValue
                If Not PRN_CFG.validateOption(papPost, mConfigList, mPrnModel) Then
                    MsgBox("The limits on Paper Position are different" + vbCrLf + _
                           "for this setting of Function Select." + vbCrLf + vbCrLf + _
                           "Please update Paper Position")
                    ' Appends a space to the Paper Position box and moves focus there; when the
                    ' user leaves the box, confTextChanged validates whatever it then holds.
                    Dim pIndx As Integer = pHasConfigSettings.Controls.IndexOfKey("tbPAPERPOSITION")
                    pHasConfigSettings.Controls.Item(pIndx).Text = pHasConfigSettings.Controls.Item(pIndx).Text + " "
                    pHasConfigSettings.Controls.Item(pIndx).Focus()
                End If

            Case "METRIC/INCH"
                ' Picks the rows whose unit equals this row's currentValue, the unit the printer
                ' reported, and converts each box: MM multiplies by MM_PER_INCH, any other choice
                ' divides, and both show two decimals (F2). With the printer on INCH, choosing MM
                ' turns 2.00 into 2.00 times MM_PER_INCH, and choosing INCH again divides it back.
                ' Each such row needs both its tb box and its l label and a numeric text, or the
                ' lookup or the parse throws.
                Dim theMetric As List(Of ConfigData) = mConfigList.FindAll(Function(c) c.unit = cData.currentValue)
                For Each c As ConfigData In theMetric

                    Dim tbIndex As Integer = pHasConfigSettings.Controls.IndexOfKey("tb" + Replace(c.vueCmd, " ", ""))
                    Dim aTextBox As TextBox = pHasConfigSettings.Controls.Item(tbIndex)
                    Dim lIndex As Integer = pHasConfigSettings.Controls.IndexOfKey("l" + Replace(c.vueCmd, " ", ""))
                    Dim aLabel As Label = pHasConfigSettings.Controls.Item(lIndex)

                    aLabel.Text = sender.Text
                    If sender.Text = "MM" Then
                        aTextBox.Text = (Single.Parse(aTextBox.Text) * PRN_CFG.MM_PER_INCH).ToString("F2")
                        aLabel.Text = "MM"
                    Else
                        aTextBox.Text = (Single.Parse(aTextBox.Text) / PRN_CFG.MM_PER_INCH).ToString("F2")
                        aLabel.Text = "INCH"
                    End If
                Next

        End Select

    End Sub

    ''' <summary>
    ''' Accepts either an editor TextBox, whose Tag indexes mConfigList and whose text becomes the
    ''' row's changed value, or a ConfigData passed in directly by helpConfigItem. validateOption
    ''' judges the row against the whole list and the printer model. The result is written back only
    ''' for a TextBox, and the pending-edit flag is cleared in both cases.
    ''' </summary>
    Private Sub confTextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim theCData As ConfigData
        If TypeOf sender Is TextBox Then
            theCData = mConfigList(sender.Tag)
            theCData.changed = sender.Text
            mConfigList(sender.Tag) = theCData
        Else
            theCData = CType(sender, ConfigData)
        End If


        Dim isValid As Object = PRN_CFG.validateOption(theCData, mConfigList, mPrnModel)
        If TypeOf sender Is TextBox Then
            If isValid Then
                ' Shows changed as it stands after validateOption.
                sender.Text = theCData.changed
                mConfigList(sender.Tag) = theCData
            Else
                ' A rejected value is replaced in the box, and in the list, by the printer's currentValue.
                sender.Text = theCData.currentValue
                theCData.changed = Nothing
                mConfigList(sender.Tag) = theCData
            End If

        End If
        mValidatingAnOption = False
    End Sub

    ''' <summary>
    ''' Stores the check state in the row's selected field; mConfigList, with this flag, is what
    ''' bConfigCommit_Click passes to createCommitConfigString.
    ''' </summary>
    Private Sub selectForCommit(ByVal sender As CheckBox, ByVal e As System.EventArgs)
        Dim index As Integer = Integer.Parse(sender.Tag)
        Dim rc As ConfigData = mConfigList(index)
        rc.selected = sender.Checked
        mConfigList(index) = rc
    End Sub

    ''' <summary>
    ''' Setting Checked on each SelectIt box raises its CheckedChanged, so selectForCommit updates
    ''' every row whose state actually changes.
    ''' </summary>
    Private Sub cbSelectAll_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbSelectAll.CheckedChanged
        Dim checkBoxes() As Control = pHasConfigSettings.Controls.Find("SelectIt", False)

        For Each c In checkBoxes
            Dim checkB As CheckBox = c
            checkB.Checked = sender.Checked
        Next
    End Sub

    ''' <summary>
    ''' Works in two clicks after an edit. Any key press renames the button to Validate Entries.
    ''' Clicking it takes focus from the edited box, so that box's Leave handler validates the value
    ''' and clears mValidatingAnOption, and this click only restores the caption. The next click
    ''' commits to every checked printer.
    ''' </summary>
    Private Sub bConfigCommit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bConfigCommit.Click
        'Check that the user has not made incorrect selections
        If bConfigCommit.Text = "Validate Entries" Then
            While mValidatingAnOption
                bConfigCommit.Text = "Checking Value"
            End While
            bConfigCommit.Text = "Commit Config"
            Exit Sub
        End If

        SetWaitCursor.Show()
        showPanel(pHasConfigCommitResults)

        'First must determine what list we are sending to.
        If mPrnListBox.CheckedItems.Count = 0 Then
            MsgBox("You must select at least one printer.", MsgBoxStyle.Information, "Select a Printer")
            Exit Sub
        End If
        rtbCommitConfigResults.Text = ""
        ' The command string is built once from mConfigList and then sent unchanged to every
        ' checked printer.
        mCommPortal.createCommitConfigString(mConfigList)

        For i As Integer = 0 To mPrnListBox.CheckedItems.Count - 1
            Dim c As ListViewItem = mPrnListBox.CheckedItems(i)

            Dim location As String

            ' LAN rows carry the IP address in the first column; USB rows carry the port name in
            ' the second.
            If mCommPortal.CommType = PrinterComm.COMM_LAN Then
                'first must get the IP address
                location = c.Text
                SetIPaddress(location)
            Else
                'first must get the printer
                location = c.SubItems(1).Text
                SetPrnPortName(location)
            End If

            rtbCommitConfigResults.Text &= "Trying " + location + " ..."
            mCommPortal.openPorts()
            Dim result As String
            ' A printer that does not answer stopCBI gets no commit and is reported as failed; the
            ' loop then moves on to the next printer.
            If Not mCommPortal.stopCBI Then
                result = "Failed to establish communication."
            Else

                mCommPortal.commitConfig()
                result = "Success"
            End If

            mCommPortal.closePorts()
            rtbCommitConfigResults.Text &= result + vbCrLf
        Next
        ' This restart message appears after the loop whatever the per-printer results were.
        MsgBox("The printer is restarting. " + vbCrLf + _
               "Please allow 10 to 15 seconds " + vbCrLf + _
               "for it to resume operation.", , "Printer Restart")
        SetWaitCursor.Hide()

    End Sub

    ''' <summary>
    ''' Any key press in an editable setting marks the edit as pending and switches the commit
    ''' button to its validate step.
    ''' </summary>
    Private Sub valueChanged(ByVal sender As TextBox, ByVal e As KeyPressEventArgs)
        bConfigCommit.Text = "Validate Entries"
        mValidatingAnOption = True
    End Sub

    ''' <summary>
    ''' Adds one USB row per foundUSBprinter event, with the two values in the order the event
    ''' passes them.
    ''' </summary>
    Public Sub logFoundUSBprinter(ByVal port, ByVal description) Handles mCommPortal.foundUSBprinter
        lbUSBPrinters.Items.Add(New ListViewItem(New String() {port, description}))
        lbUSBPrinters.Invalidate()
    End Sub
#Region "LAN functions"


    ''' <summary>
    ''' Scans one address, or a range of last octets, for printers. The five boxes hold three fixed
    ''' octets, the start of the last octet, and an optional range end.
    ''' </summary>
    Private Sub bFindLANPrn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bFindLANPrn.Click
        lCheckingIP.Visible = True
        Me.Refresh()

        lbLANPrinters.Items.Clear()

        'Validate the IP address is four octets
        Dim ipOctets(5) As Integer
        Dim theResult(5) As Boolean
        ' Non-numeric entries become 0, and the cleaned numbers are written back, so the later
        ' text comparisons and ipSection123 use normalized values.
        If Not Int32.TryParse(tbIP_1.Text, ipOctets(0)) Then ipOctets(0) = 0
        If Not Int32.TryParse(tbIP_2.Text, ipOctets(1)) Then ipOctets(1) = 0
        If Not Int32.TryParse(tbIP_3.Text, ipOctets(2)) Then ipOctets(2) = 0
        If Not Int32.TryParse(tbIP_4.Text, ipOctets(3)) Then ipOctets(3) = 0
        If Not Int32.TryParse(tbIP_5.Text, ipOctets(4)) Then ipOctets(4) = 0

        tbIP_1.Text = ipOctets(0)
        tbIP_2.Text = ipOctets(1)
        tbIP_3.Text = ipOctets(2)
        tbIP_4.Text = ipOctets(3)
        tbIP_5.Text = ipOctets(4)

        ' The first octet and the start octet may not be 0; the end octet is checked only when a
        ' range is used.
        If tbIP_1.Text = 0 Or tbIP_4.Text = 0 Or (tbIP_5.Text = 0 And cbUseRange.Checked) Then
            MsgBox("Your domain range may not begin nor end with '0'.", MsgBoxStyle.Information, _
                   "IP address Error")
            lCheckingIP.Visible = False
            Exit Sub
        End If


        For Each val As Integer In ipOctets
            If val < 0 Or val > 255 Then
                MsgBox("The values in your IP must be between 0 and 255." + vbCrLf + _
                       "Please check your values and try again.", _
                       MsgBoxStyle.Information, "IP address Error")
                lCheckingIP.Visible = False
                Exit Sub
            End If
        Next

        If Not cbUseRange.Checked Then
            ipOctets(4) = 0     'Kill the last octet if we do not use a range.
        Else
            ' The bounds are put in order, so a start of 20 and an end of 14 scan 14 through 20.
            If ipOctets(4) < ipOctets(3) Then
                Dim temp As Integer = ipOctets(4)
                ipOctets(4) = ipOctets(3)
                ipOctets(3) = temp
            End If
        End If

        ' Not a good idea to execute all these asynchronous prn requests on UI thread.
        SetWaitCursor.Show()

        Dim ipSection123 As String = tbIP_1.Text + "." + tbIP_2.Text + "." + tbIP_3.Text + "."
        Dim lastOctet1 As Integer = ipOctets(3)
        Dim lastOctet2 As Integer = ipOctets(4)
        ' Turns off the Expect: 100-continue handshake and raises the per-host connection limit to
        ' 100 for this whole process.
        Net.ServicePointManager.Expect100Continue = False
        Net.ServicePointManager.DefaultConnectionLimit = 100

        ' Without a range the end was set to 0, so the loop covers the start octet alone.
        If lastOctet2 = 0 Then lastOctet2 = lastOctet1

        ' Each address is handed to the thread pool and the loop does not wait. The wait cursor
        ' and label go away while probes and printer checks are still running, and rows appear
        ' later as logFoundPrinter adds them.
        For i As Integer = lastOctet1 To lastOctet2
            Dim scannedIP As String = ipSection123 & i
            lCheckingIP.Text = "Checking " + scannedIP
            Console.WriteLine("Checking " + scannedIP)
            Me.Refresh()
            Console.WriteLine("  -> 1")

            System.Threading.ThreadPool.QueueUserWorkItem(AddressOf checkIPforSNMP, scannedIP)
            Console.WriteLine("  -> 3")

        Next
        SetWaitCursor.Hide()
        lCheckingIP.Visible = False
    End Sub

    ''' <summary>
    ''' Runs on a pool thread. Sends an SNMP v1 request with community public and a 50 ms timeout
    ''' for the three OIDs. The values are read in the order of the reply dictionary, taken to match
    ''' the order of oids. Only when all three begin with their expected strings (InStr returns 1)
    ''' is checkIPforPrinter queued; a Nothing result ends here.
    ''' </summary>
    Private Sub checkIPforSNMP(ByVal theIp As String)
        Dim oids(2) As String
        oids(0) = "1.3.6.1.2.1.1.1.0"           '.1.3.6.1.2.1.1.1.0 = STRING: "HW: PRINTSERVER / FW: FB_RELEASE"
        oids(1) = "1.3.6.1.2.1.25.3.2.1.3.1"    'MR "model" label <description>CLE-9N001
        oids(2) = "1.3.6.1.4.1.1229.2.1.3.0"    'PS "MAC 00 C0 EB"

        Dim community As String = "public"

        Dim snmp As New SnmpSharpNet.SimpleSnmp(theIp, community)
        snmp.Timeout = 50
        Dim result As Dictionary(Of SnmpSharpNet.Oid, SnmpSharpNet.AsnType) = snmp.[Get](SnmpSharpNet.SnmpVersion.Ver1, oids)
        Console.WriteLine("  -> 2")
        If Not result Is Nothing Then
            Console.WriteLine("  -> got result!")
            Dim r() As SnmpSharpNet.AsnType = result.Values.ToArray()
            If InStr(r(0).ToString, "PRINTSERVER") = 1 And InStr(r(1).ToString, "CITIZEN") = 1 And _
                InStr(r(2).ToString, "00 C0 EB") = 1 Then
                Console.WriteLine("Getting page from printserver " + theIp)
                System.Threading.ThreadPool.QueueUserWorkItem(AddressOf checkIPforPrinter, theIp)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Also runs on a pool thread and asks the shared comm object for the model and firmware at
    ''' this address. A model other than Nothing counts as a found printer and is logged with its
    ''' address and firmware.
    ''' </summary>
    Private Sub checkIPforPrinter(ByVal theIp As String)
        Dim prnMdl As String = Nothing
        Dim prnFW As String = Nothing
        Console.WriteLine("Checking " + theIp)
        mCommPortal.checkIPforPrinter(theIp, prnMdl, prnFW)

        If prnMdl IsNot Nothing Then  'We found a printer
            Console.WriteLine("requesting to show " + theIp + " in the list")
            logFoundPrinter(New String() {theIp, prnMdl, prnFW})
        End If
    End Sub

    ''' <summary>
    ''' Called from pool threads. Off the UI thread it re-invokes itself through Invoke, which
    ''' blocks the caller until the row has been added on the UI thread. data holds the address,
    ''' model and firmware, in that order.
    ''' </summary>
    Public Sub logFoundPrinter(ByVal data)
        Dim itemText As String = data(0)
        Dim itemMdl As String = data(1)
        Dim FWversion As String = data(2)

        If lbLANPrinters.InvokeRequired Then
            lbLANPrinters.Invoke(New Action(Of String())(AddressOf logFoundPrinter), data)
        Else
            lbLANPrinters.Items.Add( _
                    New ListViewItem( _
                        New String() {itemText, itemMdl, FWversion}))
            lbLANPrinters.Invalidate()
        End If
    End Sub

    ''' <summary>
    ''' The range end box is usable only while the range is checked; the button caption follows.
    ''' </summary>
    Private Sub cbUseRange_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbUseRange.CheckedChanged
        If cbUseRange.Checked Then
            tbIP_5.Enabled = True
            bFindLANPrn.Text = "Find Printers"
            tbIP_5.Focus()
        Else
            tbIP_5.Enabled = False
            bFindLANPrn.Text = "Find Printer"
        End If
    End Sub

    ''' <summary>
    ''' A double-click on either list points mCommPortal at the clicked row (first column for LAN,
    ''' second for USB), reads its status, and colors the row with Prn_Status.ItemColor.
    ''' </summary>
    Private Sub showPrinterStatus(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbUSBPrinters.DoubleClick, lbLANPrinters.DoubleClick
        Dim row As ListViewItem = sender.SelectedItems(0)
        If mCommPortal.CommType = PrinterComm.COMM_LAN Then
            SetIPaddress(row.Text)
        Else
            SetPrnPortName(row.SubItems(1).Text)
        End If
        SetWaitCursor.Show()
        Dim status As Prn_Status = doPrnStatus()
        SetWaitCursor.Hide()
        row.BackColor = status.ItemColor
        MsgBox(status.ItemText, , "Printer Status")
    End Sub

    ''' <summary>
    ''' Reads the host status (~HS) of the printer mCommPortal points at. No answer gives Unknown.
    ''' </summary>
    Private Function doPrnStatus() As Prn_Status
        ' Cleared first, so a port that fails to open leaves Nothing and Prn_Status sees no reply
        ' instead of an old one.
        mCommPortal.PrinterMsg = Nothing
        If mCommPortal.openPorts() Then
            mCommPortal.SendMsg("~HS")
            mCommPortal.closePorts()
        End If
        Return New Prn_Status(mCommPortal.PrinterMsg)
    End Function

    ''' <summary>
    ''' Lists the printer's stored files: BAS programs go to lbCBIs, FNT and GRF files to lbFonts,
    ''' and an AUTOEXEC ZPL file is read to find which BAS program it starts. That program's row is
    ''' then marked AUTOEXEC in the second column.
    ''' </summary>
    Private Sub listCBIs() Handles bListCBIs.Click

        SetWaitCursor.Show()
        If Not onlyOnePrinter() Then
            SetWaitCursor.Hide()
            Exit Sub
        End If

        If Not mCommPortal.openPorts Then Exit Sub

        If Not mCommPortal.stopCBI() Then
            MsgBox("Printer at " + mPrnListBox.CheckedItems(0).Text + " did not respond." + vbCrLf _
                                + "", _
                                MsgBoxStyle.OkOnly, _
                                "ShowConfig Message")
            mCommPortal.closePorts()
            Exit Sub
        End If

        showPanel(pHasCBIs)
        lbCBIs.Items.Clear()
        lbFonts.Items.Clear()
        mCommPortal.getFileList()
        '^WD manual section 1.6 page 36
        Dim listOfFiles() As String = Split(mCommPortal.PrinterMsg, vbCr)
        Dim autoexecFilename As String = Nothing
        For Each sf As String In listOfFiles
            ' Takes the run of non-space characters ending in one of the four extensions, so a
            ' line holding E:LABEL01.BAS gives the name E:LABEL01.BAS and the extension BAS.
            Dim ext0 As String = "([^\s]*\.(BAS|FNT|ZPL|GRF))"
            Dim rMatches = Regex.Matches(sf, ext0)
            If rMatches.Count = 0 Then Continue For

            Dim aFilename As String = rMatches(0).Groups(1).Captures(0).Value
            Dim aExt As String = rMatches(0).Groups(2).Captures(0).Value
            Select Case aExt
                Case "BAS"
                    lbCBIs.Items.Add(New ListViewItem(New String() {aFilename, ""}))
                Case "FNT", "GRF"
                    lbFonts.Items.Add(aFilename)
                Case "ZPL"
                    Dim isAutoexec As Boolean = aFilename.IndexOf("AUTOEXEC") > -1
                    If isAutoexec Then
                        ' getAutoexec overwrites PrinterMsg, but listOfFiles was split earlier, so
                        ' the loop still walks the original list. The ^JI line names the BAS file
                        ' that runs; an autoexec without such a line makes rMatches(0) throw.
                        mCommPortal.getAutoexec()
                        rMatches = Regex.Matches(mCommPortal.PrinterMsg, "\^JI(.*\.BAS)")
                        autoexecFilename = rMatches(0).Groups(1).Captures(0).Value
                    End If

            End Select

        Next


        mCommPortal.closePorts()

        ' Reset on every listing, so it reflects only the printer listed last.
        mPrnHasAutoexecFile = False
        If autoexecFilename IsNot Nothing Then
            mPrnHasAutoexecFile = True
            For j As Integer = 0 To lbCBIs.Items.Count - 1
                If lbCBIs.Items(j).Text = autoexecFilename Then
                    lbCBIs.Items(j).SubItems(1).Text = "AUTOEXEC"
                End If
            Next
        End If

        SetWaitCursor.Hide()

    End Sub

    ''' <summary>
    ''' Returns True only when exactly one printer is checked. As a side effect it points
    ''' mCommPortal at that printer, and callers rely on this when they open ports without setting
    ''' the address themselves.
    ''' </summary>
    Public Function onlyOnePrinter() As Boolean
        'First, be sure we have just one prn selected
        If mPrnListBox.CheckedItems.Count > 1 Then
            MsgBox("This operation can only be" + vbCrLf + "used on one printer at a time.", , "Only One Printer")
            Return False
        End If

        If mPrnListBox.CheckedItems.Count = 0 Then
            MsgBox("You must select one printer.", , "Only One Printer")
            Return False
        End If

        If mCommPortal.CommType = PrinterComm.COMM_LAN Then
            SetIPaddress(mPrnListBox.CheckedItems(0).Text)
        Else
            SetPrnPortName(mPrnListBox.CheckedItems(0).SubItems(1).Text)
        End If
        Return True
    End Function


    ''' <summary>
    ''' Requires exactly one checked BAS file; the printer restarts into it afterwards.
    ''' </summary>
    Private Sub bSetAutoexec_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bSetAutoexec.Click
        'Turn on Autoexec and set which BAS file it will execute.
        If lbCBIs.CheckedItems.Count <> 1 Then
            MsgBox("You must select only one file.", , "Only One File")
            Exit Sub
        End If

        SetWaitCursor.Show()
        mCommPortal.openPorts()
        mCommPortal.setAutoexec(lbCBIs.CheckedItems(0).Text)
        mCommPortal.closePorts()
        pHasCBIs.Visible = False
        SetWaitCursor.Hide()
        MsgBox("The printer is restarting. " + vbCrLf + "Please allow 10 to 15 seconds " + vbCrLf + _
              "for it to reappear on the network." + vbCrLf + vbCrLf + _
              "Your CBI should be running - send a test print to verify.", _
                MsgBoxStyle.OkOnly, "Printer Restart")
    End Sub

    ''' <summary>
    ''' MsgBox blocks, so the 18 s pause starts only after the user closes the message. listCBIs
    ''' then reconnects to the restarted printer.
    ''' </summary>
    Private Sub bClearAutoexec_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bClearAutoexec.Click

        SetWaitCursor.Show()
        mCommPortal.openPorts()
        mCommPortal.clearAutoexec(True)
        mCommPortal.closePorts()
        MsgBox("The printer is restarting. " + vbCrLf + "Please allow 25 seconds " + vbCrLf + _
                "for it to reappear on the network.", , "Printer Restart")
        System.Threading.Thread.Sleep(18 * 1000)
        SetWaitCursor.Hide()
        listCBIs()

    End Sub

    ''' <summary>
    ''' Reads a CBI file as ASCII text, asks for an upload name, and uploads it to the printer
    ''' mCommPortal already points at, then lists the files again.
    ''' </summary>
    Private Sub bAddCBI_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bAddCBI.Click
        showEvaluationMsg()
        Dim objFbrowser As OpenFileDialog = New OpenFileDialog()
        Dim myStr As Stream = Nothing
        Dim sFileContents As String = ""

        objFbrowser.Title = "Select CBI File"
        objFbrowser.RestoreDirectory = True
        If objFbrowser.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Dim sFile As String = objFbrowser.SafeFileName
            Try
                myStr = objFbrowser.OpenFile()
                If (myStr IsNot Nothing) Then
                    Dim FileLength As Long = myStr.Length
                    ' The VB bound gives FileLength + 1 elements, but only the Read bytes become
                    ' text.
                    Dim Data(CInt(FileLength)) As Byte
                    Dim Read As Integer = myStr.Read(Data, 0, FileLength)
                    sFileContents &= System.Text.ASCIIEncoding.ASCII.GetString(Data, 0, Read)
                End If
            Catch ex As Exception
                MsgBox("Cannot read file from disk. Original error: " & ex.Message, , "Upload CBI")
            Finally
                If (myStr IsNot Nothing) Then
                    myStr.Close()
                End If
            End Try
            ' Check this file is empty or not
            If sFileContents = "" Then
                MsgBox("File was empty.  Try again.", , "Upload CBI")
                Exit Sub
            End If

            ' Keeps only the first one to eight letters or digits of the name. "label01.bas" gives
            ' "LABEL01" and "myprogram.bas" gives "MYPROGRA". A name that does not begin with a
            ' letter or digit proposes nothing; a refused entry is asked again with the same proposal.
            Dim fNameRegX As String = "^([a-zA-Z0-9]{1,8})"
            Dim rMatchCol As MatchCollection = Regex.Matches(sFile, fNameRegX)
            Dim proposedName As String = If(rMatchCol.Count > 0, rMatchCol(0).Value.ToUpper + ".BAS", "")
            Do
                sFile = InputBox("This will be the File name." + vbCrLf + vbCrLf + _
                             "Enter a new filename if you wish." + vbCrLf + vbCrLf + _
                             "Valid characters are A-Z0-1 and the " + vbCrLf + _
                             "name must be 8 characters or less", _
                             "Verify File Name", _
                             proposedName)
                ' Cancel or an empty entry ends without uploading.
                If sFile.Length = 0 Then Exit Sub
                rMatchCol = Regex.Matches(sFile, fNameRegX)
            Loop While rMatchCol.Count = 0

            pHasCBIs.Visible = False
            SetWaitCursor.Show()
            mProgressBar.setPosition(Me)
            mProgressBar.lActionMsg.Text = ""
            mProgressBar.Show()
            mProgressBar.Refresh()

            mCommPortal.openPorts()
            ' Uploads under the matched part upper-cased and without an extension: entering
            ' label01.bas uploads as LABEL01, and abcdefghi as ABCDEFGH.
            mCommPortal.uploadCBI(rMatchCol(0).Value.ToUpper(), sFileContents)
            mCommPortal.closePorts()
            mProgressBar.Hide()
            SetWaitCursor.Hide()
            listCBIs()
        Else
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Deletes the checked BAS files. If one of them is the program the autoexec starts, autoexec
    ''' is cleared and the printer restarts. It then polls until the printer answers and lists the
    ''' files again.
    ''' </summary>
    Private Sub bDeleteCBI_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bDeleteCBI.Click

        If lbCBIs.CheckedItems.Count = 0 Then Exit Sub
        Dim deletingAutoexec As Boolean = False
        Dim autoexecFilename As String = Nothing

        SetWaitCursor.Show()
        mCommPortal.openPorts()
        If mPrnHasAutoexecFile Then
            mCommPortal.getAutoexec()
            If Not mCommPortal.PrinterMsg Is Nothing Then
                Dim rMatches = Regex.Matches(mCommPortal.PrinterMsg, "\^JI(.*\.BAS)")
                ' Same ^JI pattern as listCBIs; a reply without it makes rMatches(0) throw.
                autoexecFilename = rMatches(0).Groups(1).Captures(0).Value
            End If
        End If

        For c As Integer = 0 To lbCBIs.CheckedItems.Count - 1
            mCommPortal.deleteBASFile(lbCBIs.CheckedItems(c).Text)

            If autoexecFilename IsNot Nothing Then
                ' Exact, case-sensitive match against the autoexec program name.
                If 0 = String.Compare(lbCBIs.CheckedItems(c).Text, autoexecFilename) Then deletingAutoexec = True
            End If
        Next
        If deletingAutoexec Then
            ' After clearing autoexec the ports are closed, the code waits 25 s for the restart,
            ' and reopens them for the polling below.
            mCommPortal.clearAutoexec(deletingAutoexec)
            MsgBox("You have deleted the Autoexec file, so" + vbCrLf + _
                   "I must restart the printer to disable Autoexec. " + vbCrLf + _
                   "Please allow 25 seconds " + vbCrLf + _
                   "for it to reappear online.", , "Printer Restart")
            mCommPortal.closePorts()
            System.Threading.Thread.Sleep(25000)
            mCommPortal.openPorts()

        End If

        Dim bCBIstopped As Boolean = False
        ' Polls every 100 ms until the printer answers, or until isPrnResponding reports through
        ' bCBIstopped that the CBI stopped.
        While Not mCommPortal.isPrnResponding(bCBIstopped)
            If bCBIstopped Then
                'network port is gone as if we are being deleted when CBI stops
                Exit While

            End If
            'sleep for a moment to give printer a chance to exit/restart
            System.Threading.Thread.Sleep(100)
        End While

        mCommPortal.closePorts()
        SetWaitCursor.Hide()

        If bCBIstopped Then
            showPanel(Nothing)
        Else
            listCBIs()
        End If
    End Sub


    ''' <summary>
    ''' Deletes each checked font or graphic, waits until the printer answers again, and refreshes
    ''' the lists.
    ''' </summary>
    Private Sub bDeleteFont_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bDeleteFont.Click
        SetWaitCursor.Show()
        mCommPortal.openPorts()
        For c As Integer = 0 To lbFonts.CheckedItems.Count - 1
            mCommPortal.deleteObject(lbFonts.CheckedItems(c).Text)
        Next

        While Not mCommPortal.isPrnResponding()
            'sleep for a moment to give printer a chance to exit/restart
            System.Threading.Thread.Sleep(100)
        End While

        mCommPortal.closePorts()
        SetWaitCursor.Hide()
        listCBIs()
    End Sub
#End Region
#Region "LAN functions, send files"


    ''' <summary>
    ''' Sends one chosen file to every checked printer. In firmware mode (mFileIsBinary) the bytes
    ''' are sent as they are; otherwise they are decoded as ASCII text. LAN printers get it through
    ''' sendContent; USB printers get raw bytes through RawPrinterHelper or text through
    ''' sendContent.
    ''' </summary>
    Private Sub bSendFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bLANSendFile.Click
        showPanel(Nothing)
        Dim msgResult As MsgBoxResult
        msgResult = MsgBox("This will send the file to " + vbCrLf + "all selected printers", MsgBoxStyle.OkCancel, "Send File")
        If msgResult = MsgBoxResult.Cancel Then
            Exit Sub
        End If

        ' Displays an OpenFileDialog so the user can select a file.  
        Dim objFbrowser As OpenFileDialog = New OpenFileDialog()
        Dim myStr As Stream = Nothing
        Dim sFileContentStr As Object
        Dim Read As Integer = 0
        objFbrowser.Title = "Select File"
        objFbrowser.RestoreDirectory = False
        ' Prefills the dialog with the name of the last file sent.
        objFbrowser.FileName = mLastSentFileName
        If objFbrowser.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Dim sFile As String = objFbrowser.SafeFileName
            mLastSentFileName = objFbrowser.SafeFileName
            Try
                myStr = objFbrowser.OpenFile()
                If (myStr IsNot Nothing) Then
                    Dim FileLength As Long = myStr.Length
                    ' Data holds exactly the file's bytes. Read counts the bytes actually read.
                    ' A read error leaves Read at 0, so the empty-file message follows the error
                    ' message.
                    Dim Data(CInt(FileLength) - 1) As Byte
                    Read = myStr.Read(Data, 0, FileLength)

                    ' sFileContentStr is an Object, so it holds either the byte array or the
                    ' string and is used late-bound below.
                    If mFileIsBinary Then
                        sFileContentStr = Data
                    Else
                        sFileContentStr = System.Text.ASCIIEncoding.ASCII.GetString(Data, 0, Read)
                    End If

                End If
            Catch ex As Exception
                MsgBox("Cannot read file from disk. Original error: " & ex.Message, , "Send File")
            Finally
                If (myStr IsNot Nothing) Then
                    myStr.Close()
                End If
            End Try
            ' Check this file is empty or not
            If Read = 0 Then
                MsgBox("File was empty.  Try again.", , "Send File")
                Exit Sub
            End If
        Else
            Exit Sub
        End If
        objFbrowser.Dispose()

        ' We have a file to send.  Send it

        SetWaitCursor.Show()
        Dim theLength As Integer
        Dim mgPtrs As IntPtr
        For i As Integer = 0 To mPrnListBox.CheckedItems.Count - 1
            If mCommPortal.CommType = PrinterComm.COMM_LAN Then
                'first must get the IP address
                SetIPaddress(mPrnListBox.CheckedItems(i).Text)
                mCommPortal.openPorts()
                ' Each LAN printer gets its own open, send and close.
                mCommPortal.sendContent(sFileContentStr)
                mCommPortal.closePorts()
            Else
                Dim port As String = mPrnListBox.CheckedItems(i).SubItems(1).Text
                If mFileIsBinary Then
                    theLength = sFileContentStr.Length
                    ' Copies the bytes into unmanaged memory because SendBytesToPrinter takes a
                    ' pointer and a length; the block is freed right after the call returns.
                    mgPtrs = System.Runtime.InteropServices.Marshal.AllocCoTaskMem(theLength)
                    System.Runtime.InteropServices.Marshal.Copy(sFileContentStr, 0, mgPtrs, theLength)
                    RawPrinterHelper.SendBytesToPrinter(port, mgPtrs, theLength)
                    System.Runtime.InteropServices.Marshal.FreeCoTaskMem(mgPtrs)
                Else
                    ' Text for USB goes through sendContent after only the port name is set, with
                    ' no openPorts or closePorts.
                    SetPrnPortName(port)
                    mCommPortal.sendContent(sFileContentStr)
                End If
            End If
        Next
        SetWaitCursor.Hide()

        ' Only firmware sends end with a message.
        If mFileIsBinary Then
            MsgBox("Firmware has been sent.  Please allow 2 to 3 minutes" + vbCrLf + _
                   "for the printer to process the file and restart.", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "Frimware Sent")
        End If
    End Sub

    Private Sub bSendFirmware_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles bSendFirmware.Click
        ' The flag brackets the shared send routine so that only this path sends binary.
        mFileIsBinary = True
        bSendFile_Click(sender, e)
        mFileIsBinary = False
    End Sub
#End Region

    Private Sub showEvaluationMsg()
        MsgBox("This is an evaluation version of this program" + vbCrLf + _
        "Please report any errors or malfunctions", , "Evaluation Version")
    End Sub

    ''' <summary>
    ''' Lists, on the console, the PnP entities behind USB controller devices whose device ID
    ''' contains a fixed name string, using WMI on the local machine (".").
    ''' </summary>
    Private Sub bRestart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bRestart.Click
        '1. Get the serial number of the deice that could be CITIZEN
        Dim compName As String = "."
        Dim objWmi As Object = GetObject("winmgmts:\\" + compName + "\root\cimv2")
        Dim prnList As Object = objWmi.ExecQuery("Select * From Win32_USBControllerDevice")

        For Each d As Object In prnList
            ' Dependent holds a WMI object path. Quotes are removed and the text after the first
            ' "=" is taken as the device ID, so a path ending DeviceID="ABC" gives ABC.
            Dim devIDstr As String = d.Dependent
            devIDstr = Replace(devIDstr, """", "")
            Dim dIDlist() As String = Split(devIDstr, "=")
            devIDstr = dIDlist(1)
            If InStr(devIDstr, "CITIZEN") <> 0 Then
                ' Single quotes are escaped with a backslash so the ID can sit inside the quoted
                ' WQL string.
                Dim pnpEntities As Object = objWmi.ExecQuery("Select * From Win32_PnPEntity" + " Where " + "DeviceID = '" + Replace(devIDstr, "'", "\'") + "'")
                For Each x As Object In pnpEntities
                    Console.WriteLine("---------------------------")
                    Console.WriteLine(x.Description)
                    Console.WriteLine(x.PnPDeviceID)
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Installs the capture program on one printer in a fixed order: stop any running CBI, delete
    ''' the old E:CAPT*.ZPL files, and wait until the printer answers. It then sends the capture
    ''' CBI, waits 3 s, sets E:CAPTURE.BAS as autoexec, which restarts the printer, and waits 3 s
    ''' more before closing.
    ''' </summary>
    Private Sub bCapture_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bCapture.Click
        ' Send CAPTURE.BAS file to printer.  Set it as Autoexec
        showPanel(Nothing)
        If Not onlyOnePrinter() Then
            Exit Sub
        End If

        SetWaitCursor.Show()
        mCommPortal.openPorts()

        If Not mCommPortal.stopCBI() Then
            MsgBox("Printer " + mPrnListBox.CheckedItems(0).Text + " did not respond." + vbCrLf _
                                + "", _
                                MsgBoxStyle.OkOnly, _
                                "ShowConfig Message")
            mCommPortal.closePorts()
            SetWaitCursor.Hide()
            Exit Sub
        End If

        mProgressBar.setPosition(Me)
        mProgressBar.lActionMsg.Text = "Deleting old capture files"
        mProgressBar.Show()
        mProgressBar.Refresh()

        mCommPortal.deleteObject("E:CAPT*.ZPL")
        While Not mCommPortal.isPrnResponding()
            'sleep for a moment to give printer a chance to exit/restart
            System.Threading.Thread.Sleep(100)
        End While

        mProgressBar.lActionMsg.Text = "Sending file to printer..."
        mProgressBar.Refresh()

        mCommPortal.sendCaptureCBI()

        mProgressBar.lActionMsg.Text = "Setting Capture file as Autoexec."
        mProgressBar.Refresh()
        System.Threading.Thread.Sleep(3000)
        mCommPortal.setAutoexec("E:CAPTURE.BAS")

        mProgressBar.lActionMsg.Text = "Restarting the printer."
        mProgressBar.Refresh()
        System.Threading.Thread.Sleep(3000)
        mCommPortal.closePorts()
        mProgressBar.Hide()
        SetWaitCursor.Hide()

    End Sub

    ''' <summary>
    ''' Copies every CAPTn.ZPL file from the printer into a chosen folder, keeping only the text
    ''' between the capture markers and turning CNTRL-n- tokens back into characters.
    ''' </summary>
    Private Sub bRetrieve_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bRetrieve.Click
        'Retrieve all the files from E: that begin with CAPT.
        showPanel(Nothing)
        If Not onlyOnePrinter() Then
            Exit Sub
        End If

        Dim portsOpen As Boolean = mCommPortal.openPorts()
        ' Runs even when openPorts failed; the ports are closed only if they opened. Stopping the
        ' CBI comes before reading the file list.
        If Not mCommPortal.stopCBI() Then
            MsgBox("Printer " + mPrnListBox.CheckedItems(0).Text + " did not respond." + vbCrLf _
                                + "", _
                                MsgBoxStyle.OkOnly, _
                                "ShowConfig Message")

            If portsOpen Then mCommPortal.closePorts()
            Exit Sub
        End If

        Dim browseSaveDir As New FolderBrowserDialog()
        browseSaveDir.Description = "Select the folder into which" + vbCrLf + "I will save the files."
        browseSaveDir.RootFolder = Environment.SpecialFolder.Personal
        If browseSaveDir.ShowDialog <> System.Windows.Forms.DialogResult.OK Then
            browseSaveDir.Dispose()
            mCommPortal.closePorts()
            Exit Sub
        End If
        Dim selectedSaveDiretory As String = browseSaveDir.SelectedPath
        Console.WriteLine("we chose folder: " + selectedSaveDiretory)
        browseSaveDir.Dispose()
        SetWaitCursor.Show()

        mCommPortal.getFileList()
        Dim listOfFiles() As String = Split(mCommPortal.PrinterMsg, vbCr)
        For Each aFile As String In listOfFiles
            ' Matches CAPT, optional digits and .ZPL, so a line holding E:CAPT12.ZPL yields
            ' CAPT12.ZPL, which is also the name saved in the folder.
            Dim ext0 As String = "(CAPT[0-9]*\.ZPL)"
            Dim rMatches = Regex.Matches(aFile, ext0)
            If rMatches.Count = 0 Then Continue For

            Dim aFilename As String = rMatches(0).Groups(1).Captures(0).Value

            ' The reply is then trimmed. Singleline lets the dot span line breaks, and with greedy
            ' .* on both sides the kept text lies between the last FP_THE_START and the last
            ' THE_END_FP after it. A reply without both markers is kept whole.
            mCommPortal.getAfile(aFilename)
            'We have a capture file, so clean it up
            Dim contentStr As String = Regex.Replace(mCommPortal.PrinterMsg, ".*FP_THE_START(.*)THE_END_FP.*", "$1", RegexOptions.Singleline)
            ' This is where we must handle the cntrl characters like CNRL-4-
            contentStr = Regex.Replace(contentStr, "CNTRL-(\d+)-", AddressOf captureMassage)

            ' Overwrites any file of the same name in the chosen folder.
            My.Computer.FileSystem.WriteAllText(selectedSaveDiretory + "\" + aFilename, contentStr, False)
        Next

        mCommPortal.closePorts()
        SetWaitCursor.Hide()
        MsgBox("Files have been retrieved.")
    End Sub


    ''' <summary>
    ''' Turns one CNTRL-n- token into the character with code n: CNTRL-13- becomes a carriage return
    ''' and CNTRL-4- becomes character 4.
    ''' </summary>
    Private Function captureMassage(ByVal match As Match) As String
        Return Chr(Int32.Parse(match.Groups(1).Captures(0).Value))
    End Function

    ''' <summary>
    ''' Runs the comm object's CBI check on the one checked printer; this handler shows no result
    ''' itself.
    ''' </summary>
    Private Sub bCheckCBI_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bCheckCBI.Click
        showPanel(Nothing)
        If Not onlyOnePrinter() Then
            Exit Sub
        End If

        SetWaitCursor.Show()
        mCommPortal.openPorts()
        mCommPortal.checkCBIInside()
        mCommPortal.closePorts()
        SetWaitCursor.Hide()
    End Sub

    ''' <summary>
    ''' The three panels share one area: all are hidden and then only thePanel is shown; Nothing
    ''' leaves all three hidden.
    ''' </summary>
    Private Sub showPanel(ByRef thePanel As Panel)
        pHasCBIs.Visible = False
        pHasConfigs.Visible = False
        pHasConfigCommitResults.Visible = False

        If thePanel Is Nothing Then
            Exit Sub
        End If

        thePanel.Visible = True
    End Sub


    ''' <summary>
    ''' Sends the same three-OID SNMP request as checkIPforSNMP, on the UI thread, to one fixed host
    ''' and writes the first value to the console.
    ''' </summary>
    Private Sub bTestButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bTestButton.Click
        Dim ip As String = "192.168.0.14"
        Dim community As String = "public"
        Dim snmp As New SnmpSharpNet.SimpleSnmp(ip, community)
        Dim oids(2) As String
        oids(0) = "1.3.6.1.2.1.1.1.0"           '.1.3.6.1.2.1.1.1.0 = STRING: "HW: PRINTSERVER / FW: FB_RELEASE"
        oids(1) = "1.3.6.1.2.1.25.3.2.1.3.1"    'MR "model" label <description>CLE-9N001
        oids(2) = "1.3.6.1.4.1.1229.2.1.3.0"    'PS "MAC 00 C0 EB"
        Dim result As Dictionary(Of SnmpSharpNet.Oid, SnmpSharpNet.AsnType) = snmp.[Get](SnmpSharpNet.SnmpVersion.Ver1, oids)

        If Not result Is Nothing Then
            Console.WriteLine("we got result")
            Dim r() As SnmpSharpNet.AsnType = result.Values.ToArray()
            Console.WriteLine("r1: " + r(0).ToString)
            Dim printServerPos As Integer = InStr(r(0).ToString, "PRINTSERVER")
            Dim citizenPos As Integer = InStr(r(1).ToString, "CITIZEN")
            Dim macPos As Integer = InStr(r(2).ToString, "00 C0 EB")
            Dim marker As String = "sample"

        End If

    End Sub

    Private Sub lbLANPrinters_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbLANPrinters.SelectedIndexChanged
        MsgBox("You clicked a printer in the list!")
    End Sub

    ''' <summary>
    ''' Initialize the Seagull COM DAL and set its license.
    ''' </summary>
    ''' <returns>True on success, False on error</returns>
    ''' <remarks></remarks>
    Private Function InitializeDAL() As Boolean
        ' The return value starts as False; only a completed construction and license assignment
        ' returns True. Any exception shows a message containing its text, and the function then
        ' ends with that False.
        InitializeDAL = False

        Try
            ' Stored in mGalriVo. bUseUSB_Click calls this on every click, so each click creates a
            ' new instance.
            Me.mGalriVo = New DriverAutomationLibrary.DAL()
            mGalriVo.License = "{YOUR-LICENSE-KEY}"
            Return True
        Catch ex As System.Exception
            Dim errstr As String = "Seagull DriverAutomationLibrary Initialization failure." + vbCrLf
            errstr += "Did you install Seagull driver version 7.3.8.0 or newer?" + vbCrLf + vbCrLf
            errstr += "Execption message: "
            errstr += ex.Message
            MessageBox.Show(errstr, "DriverAutomationLibrary Access Failure")
        End Try
    End Function

End Class
