' Stand-in for SnmpSharpNet, an SNMP client library that no registry here serves. Real SNMP v1: a
' BER-encoded GetRequest over UDP to the host's port 161, and the GetResponse with the same request id.
Namespace SnmpSharpNet
    Public Enum SnmpVersion
        ''' <summary>
        ''' Ver1 is the only version in this stub, whereas SnmpSharpNet's SnmpVersion also has Ver2
        ''' and Ver3.
        ''' </summary>
        Ver1 = 0
    End Enum

    Public Class Oid
        Public ReadOnly Value As String

        Public Sub New(ByVal value As String)
            Me.Value = value
        End Sub

        Public Overrides Function ToString() As String
            Return Value
        End Function
    End Class

    ''' <summary>
    ''' A single concrete class holds the raw tag and content bytes here, where SnmpSharpNet returns
    ''' typed subclasses of AsnType such as OctetString and Integer32.
    ''' </summary>
    Public Class AsnType
        Public ReadOnly Tag As Byte
        Public ReadOnly Data() As Byte

        Public Sub New(ByVal tag As Byte, ByVal data() As Byte)
            Me.Tag = tag
            Me.Data = data
        End Sub

        ''' <summary>
        ''' An OCTET STRING's text, or its bytes as upper-case hex pairs where they are not printable.
        ''' </summary>
        Public Overrides Function ToString() As String
            Select Case Tag
                Case Ber.ASN_INTEGER
                    Return Ber.ToInteger(Data).ToString()
                Case Ber.ASN_OBJECT_ID
                    Return Ber.ToOid(Data)
                Case Ber.ASN_OCTET_STRING
                    If Data.All(Function(b) b >= 32 And b < 127) Then Return Text.Encoding.ASCII.GetString(Data)
            End Select
            Return String.Join(" ", Data.Select(Function(b) b.ToString("X2")))
        End Function
    End Class

    Public Class SimpleSnmp
        Private Shared sRequestId As Integer = Environment.TickCount And &HFFFF
        Private ReadOnly mHost As String
        Private ReadOnly mCommunity As String

        ''' <summary>Milliseconds to wait for the answer.</summary>
        Public Property Timeout As Integer = 2000

        Public Sub New(ByVal host As String, ByVal community As String)
            mHost = host
            mCommunity = community
        End Sub

        ''' <summary>The values in the order of the OIDs, or Nothing where no answer comes within Timeout.</summary>
        Public Function [Get](ByVal version As SnmpVersion, ByVal oids() As String) As Dictionary(Of Oid, AsnType)
            Dim id As Integer = Threading.Interlocked.Increment(sRequestId)
            Dim request() As Byte = Ber.Message(version, mCommunity, Ber.GET_REQUEST, id, oids.Select(Function(o) New KeyValuePair(Of String, Byte())(o, Ber.Tlv(Ber.ASN_NULL, {}))))
            Using udp As New Net.Sockets.UdpClient()
                Try
                    ' The request always goes to port 161 and is sent once with no retry, whereas
                    ' SnmpSharpNet's SimpleSnmp takes its port and retry count from properties.
                    udp.Connect(mHost, 161)
                    udp.Send(request, request.Length)
                    Dim deadline As Date = Date.UtcNow.AddMilliseconds(Timeout)
                    Do
                        Dim left As Integer = CInt((deadline - Date.UtcNow).TotalMilliseconds)
                        If left <= 0 Then Return Nothing
                        udp.Client.ReceiveTimeout = left
                        Dim from As Net.IPEndPoint = Nothing
                        Dim community As String = Nothing, pdu As Byte, replyId As Integer
                        Dim binds = Ber.ReadMessage(udp.Receive(from), community, pdu, replyId)
                        If binds IsNot Nothing AndAlso pdu = Ber.GET_RESPONSE AndAlso replyId = id Then
                            Dim result As New Dictionary(Of Oid, AsnType)
                            For Each b As KeyValuePair(Of String, AsnType) In binds
                                result.Add(New Oid(b.Key), b.Value)
                            Next
                            Return result
                        End If
                    Loop
                Catch ex As Net.Sockets.SocketException
                    Return Nothing
                End Try
            End Using
        End Function
    End Class

    ''' <summary>The BER encoding of SNMP v1 messages; the printer stand-in's agent uses it too.</summary>
    Public Class Ber
        Public Const ASN_INTEGER As Byte = &H2
        Public Const ASN_OCTET_STRING As Byte = &H4
        Public Const ASN_NULL As Byte = &H5
        Public Const ASN_OBJECT_ID As Byte = &H6
        Public Const ASN_SEQUENCE As Byte = &H30
        Public Const GET_REQUEST As Byte = &HA0
        Public Const GET_RESPONSE As Byte = &HA2

        Public Shared Function Tlv(ByVal tag As Byte, ByVal content As IEnumerable(Of Byte)) As Byte()
            Dim c() As Byte = content.ToArray()
            Dim length As New List(Of Byte)
            If c.Length < 128 Then
                length.Add(CByte(c.Length))
            Else
                Dim n As Integer = c.Length
                Do While n > 0
                    length.Insert(0, CByte(n And &HFF))
                    n >>= 8
                Loop
                length.Insert(0, CByte(&H80 Or length.Count))
            End If
            Return New Byte() {tag}.Concat(length).Concat(c).ToArray()
        End Function

        Public Shared Function FromInteger(ByVal value As Integer) As Byte()
            Dim bytes As New List(Of Byte)(BitConverter.GetBytes(value).Reverse())
            Do While bytes.Count > 1 AndAlso ((bytes(0) = 0 And bytes(1) < 128) Or (bytes(0) = 255 And bytes(1) >= 128))
                bytes.RemoveAt(0)
            Loop
            Return Tlv(ASN_INTEGER, bytes)
        End Function

        Public Shared Function ToInteger(ByVal data() As Byte) As Integer
            Dim value As Integer = If(data.Length > 0 AndAlso data(0) >= 128, -1, 0)
            For Each b As Byte In data
                value = (value << 8) Or b
            Next
            Return value
        End Function

        Public Shared Function FromOid(ByVal dotted As String) As Byte()
            Dim parts() As Integer = dotted.Split("."c).Select(Function(p) Integer.Parse(p)).ToArray()
            Dim bytes As New List(Of Byte) From {CByte(parts(0) * 40 + parts(1))}
            For Each p As Integer In parts.Skip(2)
                Dim sub7 As New List(Of Byte) From {CByte(p And &H7F)}
                p >>= 7
                Do While p > 0
                    sub7.Insert(0, CByte(&H80 Or (p And &H7F)))
                    p >>= 7
                Loop
                bytes.AddRange(sub7)
            Next
            Return Tlv(ASN_OBJECT_ID, bytes)
        End Function

        Public Shared Function ToOid(ByVal data() As Byte) As String
            Dim parts As New List(Of Integer) From {data(0) \ 40, data(0) Mod 40}
            Dim value As Integer = 0
            For Each b As Byte In data.Skip(1)
                value = (value << 7) Or (b And &H7F)
                If b < 128 Then
                    parts.Add(value)
                    value = 0
                End If
            Next
            Return String.Join(".", parts)
        End Function

        ''' <summary>The TLVs that follow each other in data.</summary>
        Public Shared Function Read(ByVal data() As Byte) As List(Of AsnType)
            Dim items As New List(Of AsnType)
            Dim pos As Integer = 0
            Do While pos + 1 < data.Length
                Dim tag As Byte = data(pos)
                Dim length As Integer = data(pos + 1)
                pos += 2
                If length >= 128 Then
                    Dim count As Integer = length And &H7F
                    length = 0
                    For k As Integer = 1 To count
                        length = (length << 8) Or data(pos)
                        pos += 1
                    Next
                End If
                items.Add(New AsnType(tag, data.Skip(pos).Take(length).ToArray()))
                pos += length
            Loop
            Return items
        End Function

        Public Shared Function Message(ByVal version As Integer, ByVal community As String, ByVal pdu As Byte, ByVal requestId As Integer, ByVal binds As IEnumerable(Of KeyValuePair(Of String, Byte())), Optional ByVal errorStatus As Integer = 0, Optional ByVal errorIndex As Integer = 0) As Byte()
            Dim list As IEnumerable(Of Byte) = {}
            For Each b As KeyValuePair(Of String, Byte()) In binds
                list = list.Concat(Tlv(ASN_SEQUENCE, FromOid(b.Key).Concat(b.Value)))
            Next
            Return Tlv(ASN_SEQUENCE, FromInteger(version).Concat(Tlv(ASN_OCTET_STRING, Text.Encoding.ASCII.GetBytes(community))).Concat(
                Tlv(pdu, FromInteger(requestId).Concat(FromInteger(errorStatus)).Concat(FromInteger(errorIndex)).Concat(Tlv(ASN_SEQUENCE, list)))))
        End Function

        ''' <summary>The variable bindings of a message, with its community, PDU type and request id; Nothing where it can't be read.</summary>
        Public Shared Function ReadMessage(ByVal data() As Byte, ByRef community As String, ByRef pdu As Byte, ByRef requestId As Integer) As List(Of KeyValuePair(Of String, AsnType))
            Try
                Dim top As List(Of AsnType) = Read(Read(data)(0).Data)
                community = Text.Encoding.ASCII.GetString(top(1).Data)
                pdu = top(2).Tag
                Dim fields As List(Of AsnType) = Read(top(2).Data)
                requestId = ToInteger(fields(0).Data)
                Dim binds As New List(Of KeyValuePair(Of String, AsnType))
                For Each b As AsnType In Read(fields(3).Data)
                    Dim pair As List(Of AsnType) = Read(b.Data)
                    binds.Add(New KeyValuePair(Of String, AsnType)(ToOid(pair(0).Data), pair(1)))
                Next
                Return binds
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
    End Class
End Namespace
