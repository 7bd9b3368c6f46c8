<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.bUseLAN = New System.Windows.Forms.Button()
        Me.bUseUSB = New System.Windows.Forms.Button()
        Me.panelWelcome = New System.Windows.Forms.Panel()
        Me.lWelcomeMsg = New System.Windows.Forms.Label()
        Me.bTestButton = New System.Windows.Forms.Button()
        Me.bRestart = New System.Windows.Forms.Button()
        Me.lChooseConnType = New System.Windows.Forms.Label()
        Me.lWelcome = New System.Windows.Forms.Label()
        Me.pControl = New System.Windows.Forms.Panel()
        Me.bSendFirmware = New System.Windows.Forms.Button()
        Me.bCheckCBI = New System.Windows.Forms.Button()
        Me.bRetrieve = New System.Windows.Forms.Button()
        Me.bCapture = New System.Windows.Forms.Button()
        Me.bLANShowConfigAdv = New System.Windows.Forms.Button()
        Me.bLANSendFile = New System.Windows.Forms.Button()
        Me.bListCBIs = New System.Windows.Forms.Button()
        Me.bLANShowConfig = New System.Windows.Forms.Button()
        Me.lCheckingIP = New System.Windows.Forms.Label()
        Me.lIPinstructions = New System.Windows.Forms.Label()
        Me.lbLANPrinters = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.cbUseRange = New System.Windows.Forms.CheckBox()
        Me.pHasIPrange = New System.Windows.Forms.Panel()
        Me.lIPrangeTo = New System.Windows.Forms.Label()
        Me.tbIP_5 = New System.Windows.Forms.TextBox()
        Me.tbIP_4 = New System.Windows.Forms.TextBox()
        Me.tbIP_3 = New System.Windows.Forms.TextBox()
        Me.tbIP_2 = New System.Windows.Forms.TextBox()
        Me.tbIP_1 = New System.Windows.Forms.TextBox()
        Me.bFindLANPrn = New System.Windows.Forms.Button()
        Me.RichTextBox1 = New System.Windows.Forms.RichTextBox()
        Me.pHasConfigs = New System.Windows.Forms.Panel()
        Me.cbSelectAll = New System.Windows.Forms.CheckBox()
        Me.lFirmwareLabel = New System.Windows.Forms.Label()
        Me.lFirmwareVersion = New System.Windows.Forms.Label()
        Me.bConfigLoad = New System.Windows.Forms.Button()
        Me.bConfigSave = New System.Windows.Forms.Button()
        Me.bConfigCommit = New System.Windows.Forms.Button()
        Me.pHasConfigSettings = New System.Windows.Forms.Panel()
        Me.pHasCBIs = New System.Windows.Forms.Panel()
        Me.lbFonts = New System.Windows.Forms.ListView()
        Me.ColumnHeader4 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.lbCBIs = New System.Windows.Forms.ListView()
        Me.ColumnHeader7 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader5 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.bAddCBI = New System.Windows.Forms.Button()
        Me.bDeleteFont = New System.Windows.Forms.Button()
        Me.bDeleteCBI = New System.Windows.Forms.Button()
        Me.bClearAutoexec = New System.Windows.Forms.Button()
        Me.bSetAutoexec = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.pShowLan = New System.Windows.Forms.Panel()
        Me.pShowUSB = New System.Windows.Forms.Panel()
        Me.bRefreshUSBlist = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lbUSBPrinters = New System.Windows.Forms.ListView()
        Me.ColumnHeader6 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader8 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.pHasConfigCommitResults = New System.Windows.Forms.Panel()
        Me.rtbCommitConfigResults = New System.Windows.Forms.RichTextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.panelWelcome.SuspendLayout()
        Me.pControl.SuspendLayout()
        Me.pHasIPrange.SuspendLayout()
        Me.pHasConfigs.SuspendLayout()
        Me.pHasCBIs.SuspendLayout()
        Me.pShowLan.SuspendLayout()
        Me.pShowUSB.SuspendLayout()
        Me.pHasConfigCommitResults.SuspendLayout()
        Me.SuspendLayout()
        '
        'bUseLAN
        '
        Me.bUseLAN.Font = New System.Drawing.Font("Microsoft Sans Serif", 35.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.bUseLAN.Location = New System.Drawing.Point(373, 127)
        Me.bUseLAN.Name = "bUseLAN"
        Me.bUseLAN.Size = New System.Drawing.Size(209, 172)
        Me.bUseLAN.TabIndex = 3
        Me.bUseLAN.Text = "LAN"
        Me.bUseLAN.UseVisualStyleBackColor = True
        '
        'bUseUSB
        '
        Me.bUseUSB.Font = New System.Drawing.Font("Microsoft Sans Serif", 35.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.bUseUSB.Location = New System.Drawing.Point(8, 127)
        Me.bUseUSB.Name = "bUseUSB"
        Me.bUseUSB.Size = New System.Drawing.Size(209, 172)
        Me.bUseUSB.TabIndex = 2
        Me.bUseUSB.Text = "USB"
        Me.bUseUSB.UseVisualStyleBackColor = True
        '
        'panelWelcome
        '
        Me.panelWelcome.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.panelWelcome.Controls.Add(Me.lWelcomeMsg)
        Me.panelWelcome.Controls.Add(Me.bTestButton)
        Me.panelWelcome.Controls.Add(Me.bRestart)
        Me.panelWelcome.Controls.Add(Me.bUseLAN)
        Me.panelWelcome.Controls.Add(Me.bUseUSB)
        Me.panelWelcome.Controls.Add(Me.lChooseConnType)
        Me.panelWelcome.Controls.Add(Me.lWelcome)
        Me.panelWelcome.Location = New System.Drawing.Point(85, 152)
        Me.panelWelcome.Name = "panelWelcome"
        Me.panelWelcome.Size = New System.Drawing.Size(591, 402)
        Me.panelWelcome.TabIndex = 10
        '
        'lWelcomeMsg
        '
        Me.lWelcomeMsg.AutoSize = True
        Me.lWelcomeMsg.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.lWelcomeMsg.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lWelcomeMsg.Font = New System.Drawing.Font("Microsoft Sans Serif", 13.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lWelcomeMsg.Location = New System.Drawing.Point(8, 316)
        Me.lWelcomeMsg.Name = "lWelcomeMsg"
        Me.lWelcomeMsg.Size = New System.Drawing.Size(576, 68)
        Me.lWelcomeMsg.TabIndex = 4
        Me.lWelcomeMsg.Text = "Communicating with the printer requires that a running CBI be stopped." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "This program will attempt to stop it for yo" & _
            "u.  If communications" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "continue to fail, you will need to stop the CBI manually.  "
        '
        'bTestButton
        '
        Me.bTestButton.Location = New System.Drawing.Point(257, 214)
        Me.bTestButton.Name = "bTestButton"
        Me.bTestButton.Size = New System.Drawing.Size(75, 23)
        Me.bTestButton.TabIndex = 29
        Me.bTestButton.Text = "Test Button"
        Me.bTestButton.UseVisualStyleBackColor = True
        Me.bTestButton.Visible = False
        '
        'bRestart
        '
        Me.bRestart.Location = New System.Drawing.Point(237, 186)
        Me.bRestart.Name = "bRestart"
        Me.bRestart.Size = New System.Drawing.Size(120, 22)
        Me.bRestart.TabIndex = 25
        Me.bRestart.Text = "Raw printer Helper"
        Me.bRestart.UseVisualStyleBackColor = True
        Me.bRestart.Visible = False
        '
        'lChooseConnType
        '
        Me.lChooseConnType.AutoSize = True
        Me.lChooseConnType.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lChooseConnType.Location = New System.Drawing.Point(102, 74)
        Me.lChooseConnType.Name = "lChooseConnType"
        Me.lChooseConnType.Size = New System.Drawing.Size(388, 31)
        Me.lChooseConnType.TabIndex = 1
        Me.lChooseConnType.Text = "How is your printer connected?"
        '
        'lWelcome
        '
        Me.lWelcome.AutoSize = True
        Me.lWelcome.Font = New System.Drawing.Font("Microsoft Sans Serif", 25.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lWelcome.Location = New System.Drawing.Point(216, 8)
        Me.lWelcome.Name = "lWelcome"
        Me.lWelcome.Size = New System.Drawing.Size(159, 39)
        Me.lWelcome.TabIndex = 0
        Me.lWelcome.Text = "Welcome"
        '
        'pControl
        '
        Me.pControl.Controls.Add(Me.bSendFirmware)
        Me.pControl.Controls.Add(Me.bCheckCBI)
        Me.pControl.Controls.Add(Me.bRetrieve)
        Me.pControl.Controls.Add(Me.bCapture)
        Me.pControl.Controls.Add(Me.bLANShowConfigAdv)
        Me.pControl.Controls.Add(Me.bLANSendFile)
        Me.pControl.Controls.Add(Me.bListCBIs)
        Me.pControl.Controls.Add(Me.bLANShowConfig)
        Me.pControl.Location = New System.Drawing.Point(7, 504)
        Me.pControl.Name = "pControl"
        Me.pControl.Size = New System.Drawing.Size(384, 125)
        Me.pControl.TabIndex = 12
        Me.pControl.Visible = False
        '
        'bSendFirmware
        '
        Me.bSendFirmware.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.bSendFirmware.Location = New System.Drawing.Point(6, 93)
        Me.bSendFirmware.Name = "bSendFirmware"
        Me.bSendFirmware.Size = New System.Drawing.Size(120, 22)
        Me.bSendFirmware.TabIndex = 28
        Me.bSendFirmware.Text = "Send Firmware"
        Me.bSendFirmware.UseVisualStyleBackColor = False
        '
        'bCheckCBI
        '
        Me.bCheckCBI.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.bCheckCBI.Location = New System.Drawing.Point(257, 93)
        Me.bCheckCBI.Name = "bCheckCBI"
        Me.bCheckCBI.Size = New System.Drawing.Size(120, 22)
        Me.bCheckCBI.TabIndex = 27
        Me.bCheckCBI.Text = "Check CBI Inside"
        Me.bCheckCBI.UseVisualStyleBackColor = False
        '
        'bRetrieve
        '
        Me.bRetrieve.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.bRetrieve.Location = New System.Drawing.Point(132, 65)
        Me.bRetrieve.Name = "bRetrieve"
        Me.bRetrieve.Size = New System.Drawing.Size(120, 22)
        Me.bRetrieve.TabIndex = 26
        Me.bRetrieve.Text = "Retrieve Stream"
        Me.bRetrieve.UseVisualStyleBackColor = False
        '
        'bCapture
        '
        Me.bCapture.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.bCapture.Location = New System.Drawing.Point(132, 37)
        Me.bCapture.Name = "bCapture"
        Me.bCapture.Size = New System.Drawing.Size(120, 22)
        Me.bCapture.TabIndex = 25
        Me.bCapture.Text = "Capture Stream"
        Me.bCapture.UseVisualStyleBackColor = False
        '
        'bLANShowConfigAdv
        '
        Me.bLANShowConfigAdv.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.bLANShowConfigAdv.Location = New System.Drawing.Point(6, 65)
        Me.bLANShowConfigAdv.Name = "bLANShowConfigAdv"
        Me.bLANShowConfigAdv.Size = New System.Drawing.Size(120, 22)
        Me.bLANShowConfigAdv.TabIndex = 21
        Me.bLANShowConfigAdv.Text = "Adv. Configuration"
        Me.bLANShowConfigAdv.UseVisualStyleBackColor = False
        '
        'bLANSendFile
        '
        Me.bLANSendFile.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.bLANSendFile.Location = New System.Drawing.Point(258, 65)
        Me.bLANSendFile.Name = "bLANSendFile"
        Me.bLANSendFile.Size = New System.Drawing.Size(120, 22)
        Me.bLANSendFile.TabIndex = 20
        Me.bLANSendFile.Text = "Send File"
        Me.bLANSendFile.UseVisualStyleBackColor = False
        '
        'bListCBIs
        '
        Me.bListCBIs.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.bListCBIs.Location = New System.Drawing.Point(258, 37)
        Me.bListCBIs.Name = "bListCBIs"
        Me.bListCBIs.Size = New System.Drawing.Size(120, 22)
        Me.bListCBIs.TabIndex = 19
        Me.bListCBIs.Text = "List CBIs"
        Me.bListCBIs.UseVisualStyleBackColor = False
        '
        'bLANShowConfig
        '
        Me.bLANShowConfig.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.bLANShowConfig.Location = New System.Drawing.Point(6, 37)
        Me.bLANShowConfig.Name = "bLANShowConfig"
        Me.bLANShowConfig.Size = New System.Drawing.Size(120, 22)
        Me.bLANShowConfig.TabIndex = 18
        Me.bLANShowConfig.Text = "User Configuration"
        Me.bLANShowConfig.UseVisualStyleBackColor = False
        '
        'lCheckingIP
        '
        Me.lCheckingIP.AutoSize = True
        Me.lCheckingIP.Location = New System.Drawing.Point(84, 98)
        Me.lCheckingIP.Name = "lCheckingIP"
        Me.lCheckingIP.Size = New System.Drawing.Size(104, 13)
        Me.lCheckingIP.TabIndex = 28
        Me.lCheckingIP.Text = "Checking for printers"
        Me.lCheckingIP.Visible = False
        '
        'lIPinstructions
        '
        Me.lIPinstructions.AutoSize = True
        Me.lIPinstructions.Location = New System.Drawing.Point(3, 2)
        Me.lIPinstructions.Name = "lIPinstructions"
        Me.lIPinstructions.Size = New System.Drawing.Size(185, 26)
        Me.lIPinstructions.TabIndex = 24
        Me.lIPinstructions.Text = "Enter the IP address of a printer, " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "or th" & _
            "e IP range where the printers are."
        '
        'lbLANPrinters
        '
        Me.lbLANPrinters.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbLANPrinters.CheckBoxes = True
        Me.lbLANPrinters.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3})
        Me.lbLANPrinters.FullRowSelect = True
        Me.lbLANPrinters.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lbLANPrinters.Location = New System.Drawing.Point(0, 114)
        Me.lbLANPrinters.Name = "lbLANPrinters"
        Me.lbLANPrinters.Size = New System.Drawing.Size(375, 363)
        Me.lbLANPrinters.TabIndex = 22
        Me.lbLANPrinters.UseCompatibleStateImageBehavior = False
        Me.lbLANPrinters.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "IP Address"
        Me.ColumnHeader1.Width = 94
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Model"
        Me.ColumnHeader2.Width = 114
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "Description"
        Me.ColumnHeader3.Width = 163
        '
        'cbUseRange
        '
        Me.cbUseRange.AutoSize = True
        Me.cbUseRange.Location = New System.Drawing.Point(211, 37)
        Me.cbUseRange.Name = "cbUseRange"
        Me.cbUseRange.Size = New System.Drawing.Size(80, 17)
        Me.cbUseRange.TabIndex = 17
        Me.cbUseRange.Text = "Use Range"
        Me.cbUseRange.UseVisualStyleBackColor = True
        '
        'pHasIPrange
        '
        Me.pHasIPrange.Controls.Add(Me.lIPrangeTo)
        Me.pHasIPrange.Controls.Add(Me.tbIP_5)
        Me.pHasIPrange.Location = New System.Drawing.Point(152, 27)
        Me.pHasIPrange.Name = "pHasIPrange"
        Me.pHasIPrange.Size = New System.Drawing.Size(53, 33)
        Me.pHasIPrange.TabIndex = 16
        '
        'lIPrangeTo
        '
        Me.lIPrangeTo.AutoSize = True
        Me.lIPrangeTo.Location = New System.Drawing.Point(0, 11)
        Me.lIPrangeTo.Name = "lIPrangeTo"
        Me.lIPrangeTo.Size = New System.Drawing.Size(16, 13)
        Me.lIPrangeTo.TabIndex = 8
        Me.lIPrangeTo.Text = "to"
        '
        'tbIP_5
        '
        Me.tbIP_5.Enabled = False
        Me.tbIP_5.Location = New System.Drawing.Point(18, 8)
        Me.tbIP_5.Name = "tbIP_5"
        Me.tbIP_5.Size = New System.Drawing.Size(31, 20)
        Me.tbIP_5.TabIndex = 7
        Me.tbIP_5.Text = "192"
        '
        'tbIP_4
        '
        Me.tbIP_4.Location = New System.Drawing.Point(115, 35)
        Me.tbIP_4.Name = "tbIP_4"
        Me.tbIP_4.Size = New System.Drawing.Size(31, 20)
        Me.tbIP_4.TabIndex = 15
        Me.tbIP_4.Text = "192"
        '
        'tbIP_3
        '
        Me.tbIP_3.Location = New System.Drawing.Point(78, 35)
        Me.tbIP_3.Name = "tbIP_3"
        Me.tbIP_3.Size = New System.Drawing.Size(31, 20)
        Me.tbIP_3.TabIndex = 14
        Me.tbIP_3.Text = "192"
        '
        'tbIP_2
        '
        Me.tbIP_2.Location = New System.Drawing.Point(41, 35)
        Me.tbIP_2.Name = "tbIP_2"
        Me.tbIP_2.Size = New System.Drawing.Size(31, 20)
        Me.tbIP_2.TabIndex = 13
        Me.tbIP_2.Text = "192"
        '
        'tbIP_1
        '
        Me.tbIP_1.Location = New System.Drawing.Point(4, 35)
        Me.tbIP_1.Name = "tbIP_1"
        Me.tbIP_1.Size = New System.Drawing.Size(31, 20)
        Me.tbIP_1.TabIndex = 12
        Me.tbIP_1.Text = "192"
        '
        'bFindLANPrn
        '
        Me.bFindLANPrn.BackColor = System.Drawing.Color.Gainsboro
        Me.bFindLANPrn.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.bFindLANPrn.Location = New System.Drawing.Point(29, 61)
        Me.bFindLANPrn.Name = "bFindLANPrn"
        Me.bFindLANPrn.Size = New System.Drawing.Size(224, 34)
        Me.bFindLANPrn.TabIndex = 10
        Me.bFindLANPrn.Text = "Search for Network Printers"
        Me.bFindLANPrn.UseVisualStyleBackColor = False
        '
        'RichTextBox1
        '
        Me.RichTextBox1.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RichTextBox1.Location = New System.Drawing.Point(753, 330)
        Me.RichTextBox1.Name = "RichTextBox1"
        Me.RichTextBox1.Size = New System.Drawing.Size(284, 299)
        Me.RichTextBox1.TabIndex = 9
        Me.RichTextBox1.Text = ""
        Me.RichTextBox1.Visible = False
        '
        'pHasConfigs
        '
        Me.pHasConfigs.BackColor = System.Drawing.SystemColors.Control
        Me.pHasConfigs.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pHasConfigs.Controls.Add(Me.cbSelectAll)
        Me.pHasConfigs.Controls.Add(Me.lFirmwareLabel)
        Me.pHasConfigs.Controls.Add(Me.lFirmwareVersion)
        Me.pHasConfigs.Controls.Add(Me.bConfigLoad)
        Me.pHasConfigs.Controls.Add(Me.bConfigSave)
        Me.pHasConfigs.Controls.Add(Me.bConfigCommit)
        Me.pHasConfigs.Controls.Add(Me.pHasConfigSettings)
        Me.pHasConfigs.Enabled = False
        Me.pHasConfigs.Location = New System.Drawing.Point(393, 3)
        Me.pHasConfigs.Name = "pHasConfigs"
        Me.pHasConfigs.Size = New System.Drawing.Size(354, 626)
        Me.pHasConfigs.TabIndex = 13
        '
        'cbSelectAll
        '
        Me.cbSelectAll.AutoSize = True
        Me.cbSelectAll.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cbSelectAll.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cbSelectAll.Location = New System.Drawing.Point(235, 9)
        Me.cbSelectAll.Name = "cbSelectAll"
        Me.cbSelectAll.Size = New System.Drawing.Size(70, 17)
        Me.cbSelectAll.TabIndex = 0
        Me.cbSelectAll.Text = "Select All"
        Me.cbSelectAll.UseVisualStyleBackColor = False
        '
        'lFirmwareLabel
        '
        Me.lFirmwareLabel.AutoSize = True
        Me.lFirmwareLabel.BackColor = System.Drawing.SystemColors.Control
        Me.lFirmwareLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lFirmwareLabel.Location = New System.Drawing.Point(5, 5)
        Me.lFirmwareLabel.Name = "lFirmwareLabel"
        Me.lFirmwareLabel.Size = New System.Drawing.Size(133, 17)
        Me.lFirmwareLabel.TabIndex = 1
        Me.lFirmwareLabel.Text = "Firmware Version"
        '
        'lFirmwareVersion
        '
        Me.lFirmwareVersion.AutoSize = True
        Me.lFirmwareVersion.BackColor = System.Drawing.SystemColors.Control
        Me.lFirmwareVersion.Location = New System.Drawing.Point(141, 8)
        Me.lFirmwareVersion.Name = "lFirmwareVersion"
        Me.lFirmwareVersion.Size = New System.Drawing.Size(39, 13)
        Me.lFirmwareVersion.TabIndex = 2
        Me.lFirmwareVersion.Text = "Label6"
        '
        'bConfigLoad
        '
        Me.bConfigLoad.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.bConfigLoad.Location = New System.Drawing.Point(31, 595)
        Me.bConfigLoad.Name = "bConfigLoad"
        Me.bConfigLoad.Size = New System.Drawing.Size(78, 25)
        Me.bConfigLoad.TabIndex = 3
        Me.bConfigLoad.Text = "Load Config"
        Me.bConfigLoad.UseVisualStyleBackColor = True
        '
        'bConfigSave
        '
        Me.bConfigSave.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.bConfigSave.Location = New System.Drawing.Point(115, 595)
        Me.bConfigSave.Name = "bConfigSave"
        Me.bConfigSave.Size = New System.Drawing.Size(78, 25)
        Me.bConfigSave.TabIndex = 2
        Me.bConfigSave.Text = "Save Config"
        Me.bConfigSave.UseVisualStyleBackColor = True
        '
        'bConfigCommit
        '
        Me.bConfigCommit.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.bConfigCommit.Location = New System.Drawing.Point(236, 595)
        Me.bConfigCommit.Name = "bConfigCommit"
        Me.bConfigCommit.Size = New System.Drawing.Size(94, 25)
        Me.bConfigCommit.TabIndex = 0
        Me.bConfigCommit.Text = "Commit to Printer"
        Me.bConfigCommit.UseVisualStyleBackColor = True
        '
        'pHasConfigSettings
        '
        Me.pHasConfigSettings.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pHasConfigSettings.AutoScroll = True
        Me.pHasConfigSettings.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.pHasConfigSettings.Location = New System.Drawing.Point(5, 26)
        Me.pHasConfigSettings.Name = "pHasConfigSettings"
        Me.pHasConfigSettings.Size = New System.Drawing.Size(343, 563)
        Me.pHasConfigSettings.TabIndex = 1
        '
        'pHasCBIs
        '
        Me.pHasCBIs.BackColor = System.Drawing.SystemColors.Control
        Me.pHasCBIs.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pHasCBIs.Controls.Add(Me.lbFonts)
        Me.pHasCBIs.Controls.Add(Me.lbCBIs)
        Me.pHasCBIs.Controls.Add(Me.bAddCBI)
        Me.pHasCBIs.Controls.Add(Me.bDeleteFont)
        Me.pHasCBIs.Controls.Add(Me.bDeleteCBI)
        Me.pHasCBIs.Controls.Add(Me.bClearAutoexec)
        Me.pHasCBIs.Controls.Add(Me.bSetAutoexec)
        Me.pHasCBIs.Controls.Add(Me.Label2)
        Me.pHasCBIs.Controls.Add(Me.Label1)
        Me.pHasCBIs.Location = New System.Drawing.Point(393, 3)
        Me.pHasCBIs.Name = "pHasCBIs"
        Me.pHasCBIs.Size = New System.Drawing.Size(354, 626)
        Me.pHasCBIs.TabIndex = 14
        Me.pHasCBIs.Visible = False
        '
        'lbFonts
        '
        Me.lbFonts.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbFonts.CheckBoxes = True
        Me.lbFonts.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader4})
        Me.lbFonts.FullRowSelect = True
        Me.lbFonts.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lbFonts.Location = New System.Drawing.Point(4, 370)
        Me.lbFonts.Name = "lbFonts"
        Me.lbFonts.Size = New System.Drawing.Size(345, 184)
        Me.lbFonts.TabIndex = 26
        Me.lbFonts.UseCompatibleStateImageBehavior = False
        Me.lbFonts.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader4
        '
        Me.ColumnHeader4.Text = "File Name"
        Me.ColumnHeader4.Width = 178
        '
        'lbCBIs
        '
        Me.lbCBIs.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbCBIs.CheckBoxes = True
        Me.lbCBIs.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader7, Me.ColumnHeader5})
        Me.lbCBIs.FullRowSelect = True
        Me.lbCBIs.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lbCBIs.Location = New System.Drawing.Point(4, 35)
        Me.lbCBIs.Name = "lbCBIs"
        Me.lbCBIs.Size = New System.Drawing.Size(345, 184)
        Me.lbCBIs.TabIndex = 25
        Me.lbCBIs.UseCompatibleStateImageBehavior = False
        Me.lbCBIs.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader7
        '
        Me.ColumnHeader7.Text = "File Name"
        Me.ColumnHeader7.Width = 177
        '
        'ColumnHeader5
        '
        Me.ColumnHeader5.Text = "."
        Me.ColumnHeader5.Width = 126
        '
        'bAddCBI
        '
        Me.bAddCBI.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bAddCBI.Location = New System.Drawing.Point(127, 225)
        Me.bAddCBI.Name = "bAddCBI"
        Me.bAddCBI.Size = New System.Drawing.Size(101, 23)
        Me.bAddCBI.TabIndex = 11
        Me.bAddCBI.Text = "Upload CBI"
        Me.bAddCBI.UseVisualStyleBackColor = True
        '
        'bDeleteFont
        '
        Me.bDeleteFont.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bDeleteFont.Location = New System.Drawing.Point(247, 560)
        Me.bDeleteFont.Name = "bDeleteFont"
        Me.bDeleteFont.Size = New System.Drawing.Size(101, 23)
        Me.bDeleteFont.TabIndex = 8
        Me.bDeleteFont.Text = "Delete File"
        Me.bDeleteFont.UseVisualStyleBackColor = True
        '
        'bDeleteCBI
        '
        Me.bDeleteCBI.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bDeleteCBI.Location = New System.Drawing.Point(248, 225)
        Me.bDeleteCBI.Name = "bDeleteCBI"
        Me.bDeleteCBI.Size = New System.Drawing.Size(101, 23)
        Me.bDeleteCBI.TabIndex = 7
        Me.bDeleteCBI.Text = "Delete CBI"
        Me.bDeleteCBI.UseVisualStyleBackColor = True
        '
        'bClearAutoexec
        '
        Me.bClearAutoexec.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bClearAutoexec.Location = New System.Drawing.Point(5, 253)
        Me.bClearAutoexec.Name = "bClearAutoexec"
        Me.bClearAutoexec.Size = New System.Drawing.Size(101, 23)
        Me.bClearAutoexec.TabIndex = 6
        Me.bClearAutoexec.Text = "Clear Autoexec"
        Me.bClearAutoexec.UseVisualStyleBackColor = True
        '
        'bSetAutoexec
        '
        Me.bSetAutoexec.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bSetAutoexec.Location = New System.Drawing.Point(5, 225)
        Me.bSetAutoexec.Name = "bSetAutoexec"
        Me.bSetAutoexec.Size = New System.Drawing.Size(101, 23)
        Me.bSetAutoexec.TabIndex = 5
        Me.bSetAutoexec.Text = "Set as Autoexec"
        Me.bSetAutoexec.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(5, 350)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(167, 20)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Fonts and Graphics"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(5, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(48, 20)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "CBIs"
        '
        'pShowLan
        '
        Me.pShowLan.Controls.Add(Me.lIPinstructions)
        Me.pShowLan.Controls.Add(Me.lCheckingIP)
        Me.pShowLan.Controls.Add(Me.bFindLANPrn)
        Me.pShowLan.Controls.Add(Me.lbLANPrinters)
        Me.pShowLan.Controls.Add(Me.tbIP_1)
        Me.pShowLan.Controls.Add(Me.tbIP_2)
        Me.pShowLan.Controls.Add(Me.tbIP_3)
        Me.pShowLan.Controls.Add(Me.tbIP_4)
        Me.pShowLan.Controls.Add(Me.pHasIPrange)
        Me.pShowLan.Controls.Add(Me.cbUseRange)
        Me.pShowLan.Location = New System.Drawing.Point(9, 3)
        Me.pShowLan.Name = "pShowLan"
        Me.pShowLan.Size = New System.Drawing.Size(378, 483)
        Me.pShowLan.TabIndex = 15
        Me.pShowLan.Visible = False
        '
        'pShowUSB
        '
        Me.pShowUSB.Controls.Add(Me.bRefreshUSBlist)
        Me.pShowUSB.Controls.Add(Me.Label3)
        Me.pShowUSB.Controls.Add(Me.lbUSBPrinters)
        Me.pShowUSB.Location = New System.Drawing.Point(9, 3)
        Me.pShowUSB.Name = "pShowUSB"
        Me.pShowUSB.Size = New System.Drawing.Size(378, 483)
        Me.pShowUSB.TabIndex = 29
        Me.pShowUSB.Visible = False
        '
        'bRefreshUSBlist
        '
        Me.bRefreshUSBlist.Location = New System.Drawing.Point(3, 454)
        Me.bRefreshUSBlist.Name = "bRefreshUSBlist"
        Me.bRefreshUSBlist.Size = New System.Drawing.Size(75, 23)
        Me.bRefreshUSBlist.TabIndex = 30
        Me.bRefreshUSBlist.Text = "Refresh"
        Me.bRefreshUSBlist.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(4, 4)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(115, 24)
        Me.Label3.TabIndex = 24
        Me.Label3.Text = "USB Printers"
        '
        'lbUSBPrinters
        '
        Me.lbUSBPrinters.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbUSBPrinters.CheckBoxes = True
        Me.lbUSBPrinters.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader6, Me.ColumnHeader8})
        Me.lbUSBPrinters.FullRowSelect = True
        Me.lbUSBPrinters.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lbUSBPrinters.Location = New System.Drawing.Point(0, 34)
        Me.lbUSBPrinters.Name = "lbUSBPrinters"
        Me.lbUSBPrinters.Size = New System.Drawing.Size(375, 414)
        Me.lbUSBPrinters.TabIndex = 22
        Me.lbUSBPrinters.UseCompatibleStateImageBehavior = False
        Me.lbUSBPrinters.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader6
        '
        Me.ColumnHeader6.Text = "Printer Port"
        Me.ColumnHeader6.Width = 97
        '
        'ColumnHeader8
        '
        Me.ColumnHeader8.Text = "Name"
        Me.ColumnHeader8.Width = 298
        '
        'pHasConfigCommitResults
        '
        Me.pHasConfigCommitResults.BackColor = System.Drawing.SystemColors.Control
        Me.pHasConfigCommitResults.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pHasConfigCommitResults.Controls.Add(Me.rtbCommitConfigResults)
        Me.pHasConfigCommitResults.Controls.Add(Me.Label4)
        Me.pHasConfigCommitResults.Location = New System.Drawing.Point(393, 3)
        Me.pHasConfigCommitResults.Name = "pHasConfigCommitResults"
        Me.pHasConfigCommitResults.Size = New System.Drawing.Size(354, 626)
        Me.pHasConfigCommitResults.TabIndex = 30
        Me.pHasConfigCommitResults.Visible = False
        '
        'rtbCommitConfigResults
        '
        Me.rtbCommitConfigResults.Location = New System.Drawing.Point(5, 29)
        Me.rtbCommitConfigResults.Name = "rtbCommitConfigResults"
        Me.rtbCommitConfigResults.ReadOnly = True
        Me.rtbCommitConfigResults.Size = New System.Drawing.Size(342, 591)
        Me.rtbCommitConfigResults.TabIndex = 5
        Me.rtbCommitConfigResults.Text = ""
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(3, 5)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(136, 17)
        Me.Label4.TabIndex = 4
        Me.Label4.Text = "Send Config Results"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(761, 637)
        Me.Controls.Add(Me.RichTextBox1)
        Me.Controls.Add(Me.pControl)
        Me.Controls.Add(Me.pShowLan)
        Me.Controls.Add(Me.pShowUSB)
        Me.Controls.Add(Me.pHasCBIs)
        Me.Controls.Add(Me.pHasConfigs)
        Me.Controls.Add(Me.pHasConfigCommitResults)
        Me.Controls.Add(Me.panelWelcome)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Citizen Printer Utility"
        Me.panelWelcome.ResumeLayout(False)
        Me.panelWelcome.PerformLayout()
        Me.pControl.ResumeLayout(False)
        Me.pHasIPrange.ResumeLayout(False)
        Me.pHasIPrange.PerformLayout()
        Me.pHasConfigs.ResumeLayout(False)
        Me.pHasConfigs.PerformLayout()
        Me.pHasCBIs.ResumeLayout(False)
        Me.pHasCBIs.PerformLayout()
        Me.pShowLan.ResumeLayout(False)
        Me.pShowLan.PerformLayout()
        Me.pShowUSB.ResumeLayout(False)
        Me.pShowUSB.PerformLayout()
        Me.pHasConfigCommitResults.ResumeLayout(False)
        Me.pHasConfigCommitResults.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents bUseLAN As System.Windows.Forms.Button
    Friend WithEvents bUseUSB As System.Windows.Forms.Button
    Friend WithEvents panelWelcome As System.Windows.Forms.Panel
    Friend WithEvents lChooseConnType As System.Windows.Forms.Label
    Friend WithEvents lWelcome As System.Windows.Forms.Label
    Friend WithEvents pControl As System.Windows.Forms.Panel
    Friend WithEvents RichTextBox1 As System.Windows.Forms.RichTextBox
    Friend WithEvents bLANSendFile As System.Windows.Forms.Button
    Friend WithEvents bListCBIs As System.Windows.Forms.Button
    Friend WithEvents bLANShowConfig As System.Windows.Forms.Button
    Friend WithEvents cbUseRange As System.Windows.Forms.CheckBox
    Friend WithEvents pHasIPrange As System.Windows.Forms.Panel
    Friend WithEvents lIPrangeTo As System.Windows.Forms.Label
    Friend WithEvents tbIP_5 As System.Windows.Forms.TextBox
    Friend WithEvents tbIP_4 As System.Windows.Forms.TextBox
    Friend WithEvents tbIP_3 As System.Windows.Forms.TextBox
    Friend WithEvents tbIP_2 As System.Windows.Forms.TextBox
    Friend WithEvents tbIP_1 As System.Windows.Forms.TextBox
    Friend WithEvents bFindLANPrn As System.Windows.Forms.Button
    Friend WithEvents pHasConfigs As System.Windows.Forms.Panel
    Friend WithEvents pHasConfigSettings As System.Windows.Forms.Panel
    Friend WithEvents bConfigCommit As System.Windows.Forms.Button
    Friend WithEvents bConfigLoad As System.Windows.Forms.Button
    Friend WithEvents bConfigSave As System.Windows.Forms.Button
    Friend WithEvents bLANShowConfigAdv As System.Windows.Forms.Button
    Friend WithEvents lWelcomeMsg As System.Windows.Forms.Label
    Friend WithEvents lbLANPrinters As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents lIPinstructions As System.Windows.Forms.Label
    Friend WithEvents pHasCBIs As System.Windows.Forms.Panel
    Friend WithEvents bDeleteFont As System.Windows.Forms.Button
    Friend WithEvents bDeleteCBI As System.Windows.Forms.Button
    Friend WithEvents bClearAutoexec As System.Windows.Forms.Button
    Friend WithEvents bSetAutoexec As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents bAddCBI As System.Windows.Forms.Button
    Friend WithEvents lbFonts As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents lbCBIs As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader7 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader5 As System.Windows.Forms.ColumnHeader
    Friend WithEvents bRestart As System.Windows.Forms.Button
    Friend WithEvents bRetrieve As System.Windows.Forms.Button
    Friend WithEvents bCapture As System.Windows.Forms.Button
    Friend WithEvents bCheckCBI As System.Windows.Forms.Button
    Friend WithEvents lCheckingIP As System.Windows.Forms.Label
    Friend WithEvents bTestButton As System.Windows.Forms.Button
    Friend WithEvents pShowLan As System.Windows.Forms.Panel
    Friend WithEvents pShowUSB As System.Windows.Forms.Panel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lbUSBPrinters As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader6 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader8 As System.Windows.Forms.ColumnHeader
    Friend WithEvents bRefreshUSBlist As System.Windows.Forms.Button
    Friend WithEvents pHasConfigCommitResults As System.Windows.Forms.Panel
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents cbSelectAll As System.Windows.Forms.CheckBox
    Friend WithEvents rtbCommitConfigResults As System.Windows.Forms.RichTextBox
    Friend WithEvents lFirmwareVersion As System.Windows.Forms.Label
    Friend WithEvents lFirmwareLabel As System.Windows.Forms.Label
    Friend WithEvents bSendFirmware As System.Windows.Forms.Button
End Class
