' Reads the printer's configuration reply and turns each "name : value" line into a ConfigData
' entry. Work sets the order: readConfig sends the standard or factory config command,
' splitPrinterMsg breaks comm.PrinterMsg at carriage returns into PrnConfigString, and
' makeConfigList parses those lines into ConfigList. When fromFile is set, the send step is
' skipped and comm.PrinterMsg is split as it already stands.
Imports System.Text.RegularExpressions

Public Class ConfigPanel
#Region "Properties"
    ''' <summary>
    ''' readConfig compares its integer type argument against these values; any other number sends
    ''' no command.
    ''' </summary>
    Public Enum ConfigType
        STANDARD = 0
        FACTORY = 1
    End Enum

    'Properties
    Private mPrnConfigString() As String, mPrnConfigCmd As String
    Friend mConfigList As List(Of ConfigData)

    Public Property PrnConfigString() As String()
        Set(ByVal value As String())
            mPrnConfigString = value
        End Set
        Get
            Return mPrnConfigString
        End Get
    End Property

    Public Property PrnConfigCmd() As String
        Set(ByVal value As String)
            mPrnConfigCmd = value
        End Set
        Get
            Return mPrnConfigCmd
        End Get
    End Property

    Public Property ConfigList() As List(Of ConfigData)
        Set(ByVal value As List(Of ConfigData))
            mConfigList = value
        End Set
        Get
            Return mConfigList
        End Get
    End Property
#End Region


#Region "Work"
    Sub Work(ByVal type, ByVal comm, ByVal prnModel, Optional ByVal fromFile = False)
        ' A failed read exits before splitting, so PrnConfigString and ConfigList keep whatever
        ' the previous call left in them.
        If Not fromFile Then If Not readConfig(type, comm) Then Exit Sub 'leave if communications didn't work
        splitPrinterMsg(comm)
        makeConfigList(prnModel)
    End Sub
#End Region

#Region "Reading Configuration"
    Function readConfig(ByVal type As Integer, ByVal comm As PrinterComm) As Boolean
        comm.openPorts()
        Select Case type
            Case ConfigType.FACTORY
                comm.SendMsg(PrinterComm.PRN_CMD_CFG_ADVANCED, True, False)
            Case ConfigType.STANDARD
                comm.SendMsg(PrinterComm.PRN_CMD_CFG_STANDARD, True, False)
        End Select
        comm.closePorts()

        ' Replies shorter than five characters count as a failed exchange, whichever command was
        ' sent.
        If comm.PrinterMsg.Length < 5 Then
            MsgBox("The printer responded with an empty string." & vbCrLf & "There has likely been a communication error." & vbCrLf & "Please power-cycle the printer to reset communications")
            Return False
        Else
            Return True
        End If
    End Function

    'take the printer's response to the config send, split it, and load up the config data's string
    Sub splitPrinterMsg(ByVal comm As PrinterComm)
        ' Only vbCr is used as the separator, so each element is one reply line without its
        ' carriage return.
        mPrnConfigString = Split(comm.PrinterMsg, vbCr)
    End Sub
#End Region

    Private Sub makeConfigList(ByVal prnModel As Prn_Model)
        ' Each call builds a fresh list, so entries from an earlier read are discarded.
        mConfigList = New List(Of ConfigData)
        ' The greedy first group runs up to the last colon, and \b requires a word character right
        ' before the spaces and colon. For example, "Speed : 4\tips" gives "Speed" and "4\tips",
        ' while "Time: 12:30" gives "Time: 12" and "30".
        Dim patPieces As String = "(.*)\b\s*:\s*(.*)"
        Dim currentValue As Integer = 0
        Dim useTab As Boolean = False

        For Each s As String In mPrnConfigString
            If Regex.IsMatch(s, ":") Then
                Dim matches As MatchCollection = Regex.Matches(s, patPieces)

                ' Lines where the pattern does not match, such as a colon at the very start, are
                ' skipped.
                If matches.Count = 1 Then
                    Dim tmpConfig As New ConfigData 'Create the config struct

                    'Parse the current matched string, putting it into the various parts of our data structure
                    Dim cmdName As String = matches(0).Groups(1).Value
                    Dim settingInfo As String = matches(0).Groups(2).Value

                    'check for the tab to split string values and units
                    If InStr(settingInfo, vbTab) Then
                        useTab = True
                        Dim pieces() As String = Split(settingInfo, vbTab)
                        ' If the text before the tab parses as a number, it is the value and the
                        ' unit follows (unitPos 2). Otherwise the order is reversed (unitPos 1).
                        ' For example, "4\tips" stores value "4" and unit "ips".
                        If Single.TryParse(pieces(0), currentValue) Then
                            tmpConfig.currentValue = pieces(0)
                            tmpConfig.unit = pieces(1)
                            tmpConfig.unitPos = 2
                        Else
                            tmpConfig.currentValue = pieces(1)
                            tmpConfig.unit = pieces(0)
                            tmpConfig.unitPos = 1
                        End If
                    Else
                        ' Without a tab, the whole text after the colon is the value, and unitPos
                        ' 0 marks that there is no unit.
                        useTab = False
                        tmpConfig.currentValue = settingInfo
                        tmpConfig.unit = Nothing
                        tmpConfig.unitPos = 0
                    End If

                    tmpConfig.vueCmd = cmdName
                    tmpConfig.useTab = useTab
                    ' Description is not set anywhere in this method, so whether the entry is kept
                    ' depends on what getOptions fills in.
                    PRN_CFG.getOptions(tmpConfig, prnModel)

                    'If a valid config object was returned, we can add it to the Config list
                    If Not tmpConfig.description Is Nothing Then
                        mConfigList.Add(tmpConfig)
                    End If
                End If
            End If
        Next
    End Sub
End Class
