''' <summary>
''' Turns a printer host-status reply into a status category, a display color and a label. The
''' constructor stores the reply and fills the color and text tables, then calls Parse. Parse either
''' sums flag fields from a three-line reply or recognises the USB on and off markers, then uses the
''' resulting StatusTypes value to pick ItemColor and ItemText.
''' </summary>
Public Structure Prn_Status
    ''' <summary>
    ''' Member order matches the positions in statusColor and statusText.
    ''' </summary>
    Enum StatusTypes
        READY
        PAUSED
        ATTENTION
        ONLINE
        OFFLINE
        UNKNOWN
    End Enum
    Public Status As String
    Public ItemColor As System.Drawing.Color
    Public ItemText As String
    Public statusColor() As System.Drawing.Color
    Public statusText() As String
    Private _hsReply As String
    Private PaperOut As Integer '=1
    Private Paused As Integer   '=2
    Private HeadUp As Integer   '=2
    Private RibbonOut As Integer '=2
    Private LabelWaiting As Integer '=2
    ''' <summary>
    ''' Sum of the parsed flags, or a negative code: -1 for an unrecognised reply, -2 for USB on, -3
    ''' for USB off.
    ''' </summary>
    Private errorState As Integer
    Sub New(ByVal hsReply As String)
        ' Subtyped New() to perform initialization for individual instances of the class.
        ' Use the NEW keyword to instantiate this type.
        _hsReply = hsReply
        Me.statusColor = {Color.LightGreen, Color.LightYellow, Color.Coral, Color.LightSeaGreen, Color.LightSalmon, Color.DarkKhaki}
        Me.statusText = {"Ready", "Paused", "Needs Attn", "On Line", "Off Line", "Unknown"}
        Parse(_hsReply)
    End Sub
    'Parses the response from host.
    Public Sub Parse(ByVal HS_string As Object)
        Dim HS_Commands() As String
        Dim Cmd1() As String
        Dim Cmd2() As String
        Dim Cmd3() As String
        ' Replies longer than six characters are treated as the three-line status reply, so
        ' "USBON" (5 characters) and "USBOFF" (6) both reach the else branch.
        If Len(HS_string) > 6 Then
            HS_Commands = Split(HS_string, vbCrLf)
            ' The first line loses one leading and one trailing character, and the next two lines
            ' lose their first two characters, before each is split on commas.
            HS_Commands(0) = HS_Commands(0).Substring(1, HS_Commands(0).Length - 2)
            HS_Commands(1) = HS_Commands(1).Substring(2, HS_Commands(1).Length - 2)
            HS_Commands(2) = HS_Commands(2).Substring(2, HS_Commands(2).Length - 2)
            Cmd1 = Split(HS_Commands(0), ",")
            Cmd2 = Split(HS_Commands(1), ",")
            Cmd3 = Split(HS_Commands(2), ",")
            PaperOut = Int32.Parse(Cmd1(1))
            Paused = Int32.Parse(Cmd1(2))
            HeadUp = Int32.Parse(Cmd2(2))
            RibbonOut = Int32.Parse(Cmd2(3))
            LabelWaiting = Int32.Parse(Cmd2(7))
            ' Example: paper out alone gives 1+0+0+0+0 = 1, while head up plus ribbon out gives 2.
            errorState = PaperOut + Paused + HeadUp + RibbonOut + LabelWaiting
        Else
            'Should only be recieving a USB ON or USB OFF state.
            If HS_string = "USBON" Then
                errorState = -2
            ElseIf HS_string = "USBOFF" Then
                errorState = -3
            Else
                errorState = -1
            End If
        End If
        'Set status to Unknown
        If errorState = -1 Then
            Status = StatusTypes.UNKNOWN
        ElseIf errorState = -2 Then
            Status = StatusTypes.ONLINE
        ElseIf errorState = -3 Then
            Status = StatusTypes.OFFLINE
        ElseIf errorState = 0 Then
            Status = StatusTypes.READY
            'Set status to Paused
        ElseIf errorState = 1 Then
            ' A sum of 1 means Paused only when the pause flag is the one set; any other single
            ' flag means attention.
            If Paused = 1 Then
                Status = StatusTypes.PAUSED
            Else
                Status = StatusTypes.ATTENTION
            End If
            'Set status to Attention
        ElseIf errorState > 1 Then
            Status = StatusTypes.ATTENTION
        End If

        ItemColor = statusColor(Status)
        ItemText = statusText(Status)
    End Sub

End Structure
