''' <summary>
''' The table of the printer settings this program shows, and its two rules: getOptions describes a
''' setting of the printer's configuration reply, validateOption checks a value typed or chosen for it.
''' </summary>
Public Class PRN_CFG
    Public Structure Setting
        Public VueCmd As String
        Public Description As String
        Public Section As String
        Public Help As String
        ''' <summary>Nothing for a setting typed into a text box.</summary>
        Public Options() As String
        ''' <summary>A length, shown in the unit METRIC/INCH holds; its limits are in MM.</summary>
        Public HasUnit As Boolean
        Public Low As Double
        Public High As Double
        ''' <summary>The value a new printer starts with, lengths in MM.</summary>
        Public FirstValue As String
        ''' <summary>Sent with SEND CONFIG ADVANCED rather than STANDARD.</summary>
        Public Advanced As Boolean
    End Structure

    Public Shared ReadOnly MM_PER_INCH As Double = 25.4

    Public Shared ReadOnly Table() As Setting = {
        New Setting With {.VueCmd = "FUNCTION SELECT", .Description = "Function Select", .Section = "MEDIA",
            .Options = {"TEAR OFF", "CUTTER", "PEEL OFF"}, .FirstValue = "TEAR OFF"},
        New Setting With {.VueCmd = "PAPER POSITION", .Description = "Paper Position", .Section = "MEDIA",
            .Help = "Moves the position where the paper stops after printing.", .HasUnit = True, .FirstValue = "0.00"},
        New Setting With {.VueCmd = "LABEL LENGTH", .Description = "Label Length", .Section = "MEDIA",
            .Help = "The length of one label.", .HasUnit = True, .Low = 5, .High = 999, .FirstValue = "100.00"},
        New Setting With {.VueCmd = "METRIC/INCH", .Description = "Metric/Inch", .Section = "MEDIA",
            .Options = {"MM", "INCH"}, .FirstValue = "MM"},
        New Setting With {.VueCmd = "AUTO EXEC PRINT", .Description = "Auto Exec Print", .Section = "SYSTEM",
            .Options = {"ON", "OFF"}, .FirstValue = "OFF"},
        New Setting With {.VueCmd = "NETWORK ADDRESS", .Description = "Network Address", .Section = "NETWORK",
            .FirstValue = "192.168.0.14", .Advanced = True},
        New Setting With {.VueCmd = "SUBNET MASK", .Description = "Subnet Mask", .Section = "NETWORK",
            .FirstValue = "255.255.255.0", .Advanced = True},
        New Setting With {.VueCmd = "GATEWAY ADDRESS", .Description = "Gateway Address", .Section = "NETWORK",
            .FirstValue = "0.0.0.0", .Advanced = True}}

    Private Shared Function findSetting(ByVal vueCmd As String) As Integer
        Return Array.FindIndex(Table, Function(s) s.VueCmd = vueCmd)
    End Function

    ''' <summary>
    ''' Fills description, section, editable, options and defaultId of a setting the table knows;
    ''' an unknown one keeps description Nothing.
    ''' </summary>
    Public Shared Sub getOptions(ByRef config As ConfigData, ByVal prnModel As Prn_Model)
        Dim i As Integer = findSetting(config.vueCmd)
        If i < 0 Then Exit Sub
        config.description = Table(i).Description
        config.section = Table(i).Section
        config.options = Table(i).Options
        config.editable = config.options Is Nothing
        If Not config.editable Then config.defaultId = Array.IndexOf(config.options, config.currentValue)
    End Sub

    ''' <summary>
    ''' The value of a setting in configList: changed if set, else current.
    ''' </summary>
    Private Shared Function valueIn(ByVal configList As List(Of ConfigData), ByVal vueCmd As String, ByVal otherwise As String) As String
        For Each c As ConfigData In configList
            If c.vueCmd = vueCmd Then
                If c.changed IsNot Nothing Then Return c.changed
                Return c.currentValue
            End If
        Next
        Return otherwise
    End Function

    ''' <summary>
    ''' The limits of a length in MM. Those of PAPER POSITION depend on FUNCTION SELECT.
    ''' </summary>
    Private Shared Sub getLimits(ByVal s As Setting, ByVal functionSelect As String, ByRef low As Double, ByRef high As Double)
        low = s.Low
        high = s.High
        If s.VueCmd = "PAPER POSITION" Then
            If functionSelect = "TEAR OFF" Then
                low = -10
                high = 10
            Else
                low = 0
                high = 5
            End If
        End If
    End Sub

    ''' <summary>
    ''' True where config.changed is allowed. A length is checked in the unit METRIC/INCH holds,
    ''' written with two decimals and given that unit. With changed Nothing the setting's help is
    ''' shown instead.
    ''' </summary>
    Public Shared Function validateOption(ByRef config As ConfigData, ByVal configList As List(Of ConfigData), ByVal prnModel As Prn_Model) As Boolean
        Dim i As Integer = findSetting(config.vueCmd)
        If i < 0 Then Return True
        Dim s As Setting = Table(i)
        Dim unit As String = valueIn(configList, "METRIC/INCH", "MM")
        Dim perUnit As Double = If(unit = "INCH", MM_PER_INCH, 1)
        Dim low, high As Double
        getLimits(s, valueIn(configList, "FUNCTION SELECT", ""), low, high)

        If config.changed Is Nothing Then
            Dim values As String = "Values: " & (low / perUnit).ToString("F2") & " to " & (high / perUnit).ToString("F2") & " " & unit
            If s.Options IsNot Nothing Then values = "Values: " & String.Join(", ", s.Options)
            MsgBox(s.Help & vbCrLf & vbCrLf & values, MsgBoxStyle.Information, s.Description)
            Return True
        End If

        If s.Options IsNot Nothing Then Return Array.IndexOf(s.Options, config.changed) >= 0

        If Not s.HasUnit Then
            Dim octets() As String = config.changed.Trim().Split("."c)
            If octets.Length <> 4 Then Return False
            For Each o As String In octets
                Dim n As Integer
                If Not Integer.TryParse(o, n) OrElse n < 0 OrElse n > 255 Then Return False
            Next
            config.changed = config.changed.Trim()
            Return True
        End If

        Dim value As Double
        If Not Double.TryParse(config.changed.Trim(), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, value) Then Return False
        If value * perUnit < low - 0.000001 Or value * perUnit > high + 0.000001 Then Return False
        config.changed = value.ToString("F2", Globalization.CultureInfo.InvariantCulture)
        config.unit = unit
        Return True
    End Function
End Class
