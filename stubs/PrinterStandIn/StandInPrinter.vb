' Stand-in for a label printer, a device this machine lacks. One printer on one loopback address:
' raw commands on TCP 9100, the two HTTP status pages on port 80 and an SNMP v1 agent on UDP 161.
' It logs every command it takes; what it "prints" is only logged.

Public Class StandInPrinter
    Private Shared ReadOnly Latin1 As Encoding = Encoding.GetEncoding(28591)
    Public ReadOnly Name As String
    Public ReadOnly Address As String
    Public ReadOnly Model As String
    Public Paused As Boolean
    ''' <summary>Stored files by device and name, e.g. "E:DEMO.BAS".</summary>
    Public ReadOnly Files As New Dictionary(Of String, String)
    ''' <summary>The settings of PRN_CFG's table; lengths in MM.</summary>
    Public ReadOnly Settings As New Dictionary(Of String, String)
    Public ReadOnly Log As New List(Of String)
    Private ReadOnly mPending As New Dictionary(Of String, String)
    Private ReadOnly mProgram As New List(Of String)
    Private mInBasic As Boolean
    Private mQuietUntil As Date = Date.MinValue
    Private ReadOnly mSockets As New List(Of IDisposable)

    Public Sub New(ByVal name As String, ByVal address As String)
        Me.Name = name
        Me.Address = address
        Model = name.Split(" "c).Last()
        For Each s As PRN_CFG.Setting In PRN_CFG.Table
            Settings(s.VueCmd) = s.FirstValue
        Next
        Settings("NETWORK ADDRESS") = address
    End Sub

    Private Sub note(ByVal text As String)
        SyncLock Log
            Log.Add(text)
        End SyncLock
        Console.WriteLine("[" & Address & "] " & If(text.Length > 200, text.Substring(0, 200) & "...", text).Replace(vbCr, "<CR>").Replace(vbLf, "<LF>"))
    End Sub

    Public Sub Start()
        Dim ip As IPAddress = IPAddress.Parse(Address)
        Dim raw As New TcpListener(ip, 9100)
        Dim http As New TcpListener(ip, 80)
        Dim snmp As New UdpClient(New IPEndPoint(ip, 161))
        raw.Start()
        http.Start()
        mSockets.Add(snmp)
        mSockets.Add(New Disposer(AddressOf raw.Stop))
        mSockets.Add(New Disposer(AddressOf http.Stop))
        background(Sub() acceptLoop(raw, AddressOf serveRaw))
        background(Sub() acceptLoop(http, AddressOf serveHttp))
        background(Sub() serveSnmp(snmp))
    End Sub

    Public Sub [Stop]()
        For Each s As IDisposable In mSockets
            s.Dispose()
        Next
    End Sub

    Private Class Disposer
        Implements IDisposable
        Private ReadOnly mAction As Action
        Public Sub New(ByVal action As Action)
            mAction = action
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            mAction()
        End Sub
    End Class

    Private Shared Sub background(ByVal work As Threading.ThreadStart)
        Dim t As New Threading.Thread(work)
        t.IsBackground = True
        t.Start()
    End Sub

    Private Shared Sub acceptLoop(ByVal listener As TcpListener, ByVal serve As Action(Of TcpClient))
        Try
            Do
                Dim client As TcpClient = listener.AcceptTcpClient()
                background(Sub() serve(client))
            Loop
        Catch ex As Exception
            ' stopped
        End Try
    End Sub

#Region "Raw port"
    Private Sub serveRaw(ByVal client As TcpClient)
        Try
            Using client
                Dim stream As NetworkStream = client.GetStream()
                Dim pending As String = ""
                Dim buff(8191) As Byte
                Dim n As Integer
                Do
                    n = stream.Read(buff, 0, buff.Length)
                    SyncLock Me
                        pending = handle(pending & Latin1.GetString(buff, 0, n), n = 0, stream)
                    End SyncLock
                Loop Until n = 0
            End Using
        Catch ex As Exception
            ' the client went away
        End Try
    End Sub

    Private Shared Sub reply(ByVal stream As NetworkStream, ByVal text As String)
        Dim data() As Byte = Latin1.GetBytes(text)
        stream.Write(data, 0, data.Length)
    End Sub

    ''' <summary>Takes every whole command in text and answers it; returns what is left for later.</summary>
    Private Function handle(ByVal text As String, ByVal atEnd As Boolean, ByVal stream As NetworkStream) As String
        Dim basicLines As Integer = 0
        Do
            If Date.UtcNow < mQuietUntil AndAlso text <> "" Then
                note("RESTARTING, ignored: " & text)
                text = ""
            End If
            If mInBasic Then
                Dim eol As Integer = text.IndexOfAny({ChrW(13), ChrW(10)})
                If eol < 0 And Not (atEnd And text <> "") Then Exit Do
                If eol < 0 Then eol = text.Length
                Dim line As String = text.Substring(0, eol).Trim()
                text = text.Substring(Math.Min(eol + 1, text.Length))
                If line <> "" Then
                    basic(line)
                    basicLines += 1
                End If
                Continue Do
            End If

            text = text.TrimStart(ChrW(13), ChrW(10), " "c)
            If text = "" Then Exit Do
            If text.StartsWith("~") And text.Length < 3 And Not atEnd Then Exit Do
            Dim cmd As String = Left(text, 3)
            If cmd = "~HI" Then
                note("~HI")
                ' The firmware string and the 8MB memory size are fixed here, whereas a real
                ' printer reports its own firmware and installed memory.
                reply(stream, ChrW(2) & Model & ",V1.00Z(STANDIN),8MB,0" & ChrW(3) & vbCrLf)
                text = text.Substring(3)
            ElseIf cmd = "~HS" Then
                note("~HS")
                ' Only the pause flag, the third field of the first line, follows this object's
                ' state. Every other status field is fixed, where a real printer reports
                ' conditions such as paper out, head up and ribbon out as they actually are.
                reply(stream, ChrW(2) & "030,0," & If(Paused, 1, 0) & ",1245,000,0,0,0,000,0,0,0" & ChrW(3) & vbCrLf &
                              ChrW(2) & "001,0,0,0,1,2,6,0,00000000,1,000" & ChrW(3) & vbCrLf &
                              ChrW(2) & "1234,0" & ChrW(3) & vbCrLf)
                text = text.Substring(3)
            ElseIf cmd = "~JI" Then
                note("~JI: BASIC interpreter")
                ' From here on, lines are only collected. Save, delete, new and bye or ZPL act on
                ' that store, run only logs the stored lines, and no BASIC statement is executed
                ' as a real interpreter would execute it.
                mInBasic = True
                mProgram.Clear()
                basicLines += 1
                text = text.Substring(3)
            ElseIf cmd = "~!!" Then
                Dim m As Match = Regex.Match(text, "^(EXIT|END)[ \t]*(\r?\n|\r|$)", RegexOptions.Multiline)
                If Not m.Success And Not atEnd Then Exit Do
                Dim block As String = If(m.Success, text.Substring(0, m.Index + m.Length), text)
                text = text.Substring(block.Length)
                config(block, stream)
            ElseIf text.StartsWith("@@") Then
                note("@@: BASIC program stopped")
                text = text.Substring(2)
            ElseIf text.StartsWith("^XA") Then
                Dim last As Integer = text.IndexOf("^XZ")
                If last < 0 And Not atEnd Then Exit Do
                Dim fmt As String = If(last < 0, text, text.Substring(0, last + 3))
                text = text.Substring(fmt.Length)
                format(fmt, stream)
            Else
                Dim nextCmd As Integer = text.Length
                For Each marker As String In {"^XA", "~"}
                    Dim i As Integer = text.IndexOf(marker, 1)
                    If i > 0 Then nextCmd = Math.Min(nextCmd, i)
                Next
                note("PRINT " & nextCmd & " bytes: " & text.Substring(0, nextCmd))
                text = text.Substring(nextCmd)
            End If
        Loop
        If basicLines > 0 Then reply(stream, "OK" & vbCrLf)
        Return text
    End Function

    Private Sub basic(ByVal line As String)
        Dim m As Match = Regex.Match(line, "^(save|delete)\s+""([^""]+)""", RegexOptions.IgnoreCase)
        If m.Success AndAlso m.Groups(1).Value.ToLower() = "save" Then
            Files(m.Groups(2).Value.ToUpper()) = String.Join(vbLf, mProgram)
            note("BASIC save " & m.Groups(2).Value)
        ElseIf m.Success Then
            Files.Remove(m.Groups(2).Value.ToUpper())
            note("BASIC delete " & m.Groups(2).Value)
        ElseIf line.ToLower() = "run" Then
            note("BASIC run, printed: " & String.Join(vbLf, mProgram))
        ElseIf line.ToLower() = "bye" Or line.ToUpper() = "ZPL" Then
            note("BASIC " & line)
            mInBasic = False
        ElseIf line.ToLower() = "new" Then
            mProgram.Clear()
        ElseIf line <> "@@" Then
            mProgram.Add(line)
        End If
    End Sub

    ''' <summary>Files of one device whose names fit a pattern with * wildcards.</summary>
    Private Function matching(ByVal device As String, ByVal pattern As String) As List(Of String)
        Dim rx As String = "^" & Regex.Escape(device & pattern.ToUpper()).Replace("\*", ".*") & "$"
        Return Files.Keys.Where(Function(f) Regex.IsMatch(f, rx)).OrderBy(Function(f) f).ToList()
    End Function

    Private Sub format(ByVal fmt As String, ByVal stream As NetworkStream)
        Dim m As Match = Regex.Match(fmt, "\^DF([A-Z]:)?([^\^\r\n]+)(\^FS)?(.*)\^XZ", RegexOptions.Singleline)
        If m.Success Then
            Dim fileName As String = If(m.Groups(1).Value = "", "R:", m.Groups(1).Value) & m.Groups(2).Value.ToUpper()
            Files(fileName) = m.Groups(4).Value
            note("^DF stored " & fileName)
            Return
        End If
        m = Regex.Match(fmt, "\^(HW|HF|ID)([A-Z]:)?([^\^\r\n]+)")
        If Not m.Success Then
            note("PRINT " & fmt)
            Return
        End If
        Dim device As String = If(m.Groups(2).Value = "", "R:", m.Groups(2).Value)
        Dim pattern As String = m.Groups(3).Value
        Select Case m.Groups(1).Value
            Case "HW"
                note("^HW " & device & pattern)
                Dim listing As New StringBuilder("- DIR " & device & pattern & vbCrLf)
                For Each f As String In matching(device, pattern)
                    listing.Append("  " & f.PadRight(20) & " " & Files(f).Length & vbCrLf)
                Next
                ' Free memory is always reported as 1048576 bytes, however many files are stored,
                ' while a real printer reports what is actually free.
                reply(stream, listing.Append("- 1048576 bytes free" & vbCrLf).ToString())
            Case "HF"
                note("^HF " & m.Groups(2).Value & pattern)
                For Each d As String In If(m.Groups(2).Value = "", {"R:", "E:"}, {device})
                    If Files.ContainsKey(d & pattern.ToUpper()) Then
                        reply(stream, "^XA^DF" & d & pattern.ToUpper() & "^FS" & Files(d & pattern.ToUpper()) & "^XZ" & vbCrLf)
                        Exit For
                    End If
                Next
            Case "ID"
                For Each f As String In matching(device, pattern)
                    Files.Remove(f)
                    note("^ID deleted " & f)
                Next
        End Select
    End Sub

    Private Function unitOfLengths() As String
        Return Settings("METRIC/INCH")
    End Function

    Private Sub config(ByVal block As String, ByVal stream As NetworkStream)
        For Each raw As String In block.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries)
            Dim line As String = raw.Trim()
            If line = "" Or line = "~!!" Then Continue For
            note("~!! " & line)
            If line = "EXIT" Then
                mPending.Clear()
            ElseIf line = "END" Then
                For Each p As KeyValuePair(Of String, String) In mPending
                    Settings(p.Key) = p.Value
                Next
                mPending.Clear()
                restart()
            ElseIf line.Contains(":") Then
                Dim settingName As String = line.Substring(0, line.IndexOf(":")).Trim()
                Dim pieces() As String = line.Substring(line.IndexOf(":") + 1).Split({vbTab}, StringSplitOptions.RemoveEmptyEntries).Select(Function(p) p.Trim()).ToArray()
                If settingName = "SEND CONFIG" Then
                    reply(stream, configReply(pieces(0)))
                Else
                    Dim unit As String = unitOfLengths()
                    Dim value As String = String.Join(" ", pieces)
                    If pieces.Length = 2 AndAlso (pieces(0) = "MM" Or pieces(0) = "INCH") Then
                        unit = pieces(0)
                        value = pieces(1)
                    ElseIf pieces.Length = 2 AndAlso (pieces(1) = "MM" Or pieces(1) = "INCH") Then
                        unit = pieces(1)
                        value = pieces(0)
                    End If
                    Dim i As Integer = Array.FindIndex(PRN_CFG.Table, Function(s) s.VueCmd = settingName)
                    If i >= 0 AndAlso PRN_CFG.Table(i).HasUnit Then
                        value = (Double.Parse(value, Globalization.CultureInfo.InvariantCulture) * If(unit = "INCH", PRN_CFG.MM_PER_INCH, 1)).ToString("R", Globalization.CultureInfo.InvariantCulture)
                    End If
                    mPending(settingName) = value
                End If
            End If
        Next
    End Sub

    ''' <summary>"NAME&lt;TAB&gt;:&lt;TAB&gt;VALUE[&lt;TAB&gt;UNIT]" lines, lengths in the unit METRIC/INCH holds.</summary>
    Private Function configReply(ByVal which As String) As String
        Dim text As New StringBuilder
        For Each s As PRN_CFG.Setting In PRN_CFG.Table
            If which = "ALL" OrElse s.Advanced = (which = "ADVANCED") Then
                Dim value As String = Settings(s.VueCmd)
                If s.HasUnit Then
                    Dim mm As Double = Double.Parse(value, Globalization.CultureInfo.InvariantCulture)
                    value = (mm / If(unitOfLengths() = "INCH", PRN_CFG.MM_PER_INCH, 1)).ToString("F2", Globalization.CultureInfo.InvariantCulture) & vbTab & unitOfLengths()
                End If
                text.Append(s.VueCmd & vbTab & ":" & vbTab & value & vbCrLf)
            End If
        Next
        Return text.ToString()
    End Function

    ''' <summary>The printer restarts: no answer for a moment, then AUTOEXEC runs where it is on.</summary>
    Private Sub restart()
        mInBasic = False
        ' A restart is imitated by a fixed 1500 ms silence in which handle drops incoming data.
        ' The open connection stays up, unlike a real printer, whose reboot ends its network
        ' connections.
        mQuietUntil = Date.UtcNow.AddMilliseconds(1500)
        note("RESTART")
        If Settings("AUTO EXEC PRINT") = "ON" AndAlso Files.ContainsKey("E:AUTOEXEC.ZPL") Then
            note("AUTOEXEC runs: " & Files("E:AUTOEXEC.ZPL").Trim())
        End If
    End Sub
#End Region

#Region "HTTP and SNMP"
    Private Sub serveHttp(ByVal client As TcpClient)
        Try
            Using client
                Dim stream As NetworkStream = client.GetStream()
                Dim request As String = ""
                Dim buff(4095) As Byte
                Do While Not request.Contains(vbCrLf & vbCrLf)
                    Dim n As Integer = stream.Read(buff, 0, buff.Length)
                    If n = 0 Then Exit Do
                    request &= Latin1.GetString(buff, 0, n)
                Loop
                Dim path As String = request.Split(" "c)(1)
                note("HTTP " & request.Split(" "c)(0) & " " & path)
                Dim body As String = Nothing
                ' Only these two pages are served, whatever the request method. Every other path,
                ' the root included, gets 404 Not Found, where a real printer's web server has
                ' further pages.
                If path = "/status/general_en.html" Then
                    body = "<HTML><BODY><TABLE>" & vbCrLf & "<TR><TD>Description<TD>" & Name & " label printer" & vbCrLf & "</TABLE></BODY></HTML>"
                ElseIf path = "/status/pport_en.html" Then
                    body = "<HTML><BODY><TABLE>" & vbCrLf & "<TR><TD>model<TD>" & Model & "</TD></TR>" & vbCrLf & "</TABLE></BODY></HTML>"
                End If
                Dim status As String = If(body Is Nothing, "404 Not Found", "200 OK")
                If body Is Nothing Then body = "Not Found"
                reply(stream, "HTTP/1.1 " & status & vbCrLf & "Content-Type: text/html" & vbCrLf & "Content-Length: " & body.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf & body)
            End Using
        Catch ex As Exception
        End Try
    End Sub

    Private Sub serveSnmp(ByVal udp As UdpClient)
        Dim octets() As Byte = IPAddress.Parse(Address).GetAddressBytes()
        ' The agent knows just these three OIDs. The last one's value is three fixed bytes
        ' followed by the last three octets of this printer's address, whereas a real agent
        ' answers the whole of its MIB.
        Dim values As New Dictionary(Of String, Byte()) From {
            {"1.3.6.1.2.1.1.1.0", Ber.Tlv(Ber.ASN_OCTET_STRING, Encoding.ASCII.GetBytes("PRINTSERVER / FW: V1.00"))},
            {"1.3.6.1.2.1.25.3.2.1.3.1", Ber.Tlv(Ber.ASN_OCTET_STRING, Encoding.ASCII.GetBytes(Name))},
            {"1.3.6.1.4.1.1229.2.1.3.0", Ber.Tlv(Ber.ASN_OCTET_STRING, {&H0, &HC0, &HEB, octets(1), octets(2), octets(3)})}}
        Try
            Do
                Dim from As IPEndPoint = Nothing
                Dim data() As Byte = udp.Receive(from)
                Dim community As String = Nothing, pdu As Byte, id As Integer
                Dim binds = Ber.ReadMessage(data, community, pdu, id)
                ' Only a GetRequest with community public gets an answer, so GetNext, Set and
                ' requests with any other community receive no reply, unlike a real agent, which
                ' also serves GetNext.
                If binds Is Nothing OrElse community <> "public" OrElse pdu <> Ber.GET_REQUEST Then Continue Do
                note("SNMP GET " & String.Join(" ", binds.Select(Function(b) b.Key)))
                Dim unknown As Integer = binds.FindIndex(Function(b) Not values.ContainsKey(b.Key))
                Dim answer() As Byte = Ber.Message(0, community, Ber.GET_RESPONSE, id,
                    binds.Select(Function(b) New KeyValuePair(Of String, Byte())(b.Key, If(values.ContainsKey(b.Key), values(b.Key), Ber.Tlv(Ber.ASN_NULL, {})))),
                    If(unknown < 0, 0, 2), unknown + 1)
                udp.Send(answer, answer.Length, from)
            Loop
        Catch ex As Exception
            ' stopped
        End Try
    End Sub
#End Region
End Class
