' Talks to a label printer over a raw TCP socket or through a USB query helper, sending command
' strings and collecting any text reply in PrinterMsg. Callers set CommType and either the IP
' address or the USB printer name, call openPorts, issue commands through SendMsg or the helpers
' built on it, then call closePorts. The LAN stream opened by openPorts is shared by every send
' until closePorts. SendMsg clears PrinterMsg, dispatches on CommType to SendLanMsg or SendUsbMsg,
' and the chosen path stores any reply there. The helpers build caret-style label commands,
' tab-separated configuration blocks framed by "~!!" and END or EXIT, and BASIC programs that are
' entered with ~JI, saved or run, and left with bye or ZPL. Other helpers look for printers
' through WMI, the registry and the printer's HTTP status pages.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Runtime.InteropServices
Imports System.Runtime.ConstrainedExecution
Imports System.Security
Imports System.Security.Permissions
Imports Microsoft.Win32.SafeHandles
Imports System.Threading
Imports Microsoft.Win32
Imports System.Text.RegularExpressions
Imports PrinterUtility.GalriVo_FP


Public Class PrinterComm
    ''' <summary>
    ''' These values select the path taken in SendMsg, openPorts and closePorts. COMM_SER has no
    ''' branch in any of them, so with it SendMsg sends nothing and returns False.
    ''' </summary>
    Public Shared COMM_NUL As Integer = 0
    Public Shared COMM_USB As Integer = 1
    Public Shared COMM_LAN As Integer = 2
    Public Shared COMM_SER As Integer = 3
    ''' <summary>
    ''' Starts as COMM_NUL, so SendMsg only shows a message box until CommType is set.
    ''' </summary>
    Private mCommType As Integer = COMM_NUL
    Private mPrinterUSBName As String
    'basic stop cmds
    Public Shared PRN_CMD_STOP_CBI As String = "@@" & vbCrLf
    ''' <summary>
    ''' "ZPL" is the BASIC command that leaves the interpreter. checkCBIInside sends it after "run",
    ''' and the capture program's end block executes it.
    ''' </summary>
    Public Shared PRN_CMD_STOP_BASIC As String = "ZPL" & vbCrLf
    ''' <summary>
    ''' ~JI switches the printer into its BASIC interpreter. Every BASIC sequence in this class
    ''' starts with it, then ends with "bye" or with PRN_CMD_STOP_BASIC.
    ''' </summary>
    Public Shared PRN_CMD_START_BASIC As String = "~JI" & vbCrLf & vbCrLf
    'get printer info
    Public Shared PRN_CMD_HI As String = "~HI"
    'erase code pages
    Public Shared PRN_CMD_HH As String = "^XA^HH^XZ" & vbCrLf
    'get file list
    Public Shared PRN_CMD_HWE As String = "^XA^HWE:*.*^XZ" & vbCrLf
    ''' <summary>
    ''' Uses the same listing pattern as PRN_CMD_HWE with a different drive letter. getFileList
    ''' sends only the HWE form.
    ''' </summary>
    Public Shared PRN_CMD_HWR As String = "^XA^HWR:*.*^XZ" & vbCrLf
    Public Shared PRN_CMD_HWZ As String = "^XA^HWZ:*.*^XZ" & vbCrLf
    'get file
    Public Shared PRN_CMD_HF As String = "^XA^HFE:AUTOEXEC.ZPL^XZ" & vbCrLf

    'config printer
    Private Shared S_CMD_HEADER As String = "~!!" & vbCrLf
    ''' <summary>
    ''' Produces "name&lt;TAB&gt;:&lt;TAB&gt;value&lt;CR&gt;&lt;LF&gt;". For example, ("SEND
    ''' CONFIG", "ALL") gives "SEND CONFIG\t:\tALL\r\n". formatVueCmd and createCommitConfigString
    ''' build their lines the same way.
    ''' </summary>
    Private Shared S_CMD_FORMAT = "{0}" & vbTab & ":" & vbTab & "{1}" & vbCrLf
    ''' <summary>
    ''' EXIT closes the SEND CONFIG query blocks below. END closes every block in this class that
    ''' changes a setting: restartPrinter, setAutoexec, clearAutoexec and the committed config
    ''' string.
    ''' </summary>
    Private Shared S_CMD_FOOTER_TEMP = "EXIT" & vbCrLf
    Private Shared S_CMD_FOOTER_PERM = "END" & vbCrLf
    ''' <summary>
    ''' Shared field initializers run in declaration order, so S_CMD_HEADER, S_CMD_FORMAT and the
    ''' footers must stay above these lines. The STANDARD query becomes "~!!\r\nSEND
    ''' CONFIG\t:\tSTANDARD\r\nEXIT\r\n".
    ''' </summary>
    Public Shared PRN_CMD_CFG_STANDARD As String = S_CMD_HEADER + String.Format(S_CMD_FORMAT, "SEND CONFIG", "STANDARD") + S_CMD_FOOTER_TEMP
    Public Shared PRN_CMD_CFG_ADVANCED As String = S_CMD_HEADER + String.Format(S_CMD_FORMAT, "SEND CONFIG", "ADVANCED") + S_CMD_FOOTER_TEMP
    Public Shared PRN_CMD_CFG_ALL As String = S_CMD_HEADER + String.Format(S_CMD_FORMAT, "SEND CONFIG", "ALL") + S_CMD_FOOTER_TEMP

    ''' <summary>
    ''' Printer BASIC program, joined with LF and uploaded as E:CAPTURE.BAS. It polls the PAR, USB
    ''' and SER streams and moves to the next one after 25 empty checks. Each job is saved as
    ''' E:CAPTn.ZPL between the FP_THE_START and THE_END_FP markers, and a confirmation label is
    ''' printed. Bytes below 32 are written as "CNTRL-n-".
    ''' fileNum starts at 0 each time the script starts, so numbering begins again at CAPT0 after
    ''' every restart.
    ''' </summary>
    Private CBI_CAPTURE_BODY As String = String.Join(vbLf, _
                                              "10 OPEN #1 : NAME " & Chr(34) & "ZPL" & Chr(34), _
                                              "20 OPEN #2 : NAME " & Chr(34) & "PAR" & Chr(34), _
                                              "22 OPEN #3 : NAME " & Chr(34) & "USB" & Chr(34), _
                                              "24 OPEN #4 : NAME " & Chr(34) & "SER" & Chr(34), _
                                              "25 PAR = 2", _
                                              "26 USB = 3", _
                                              "27 SER = 4", _
                                              "29 DIM CONTROL_CODES$(32)", _
                                              "30 CONTROL_CODES$(1) = " & Chr(34) & "00" & Chr(34), _
                                              "40 CONTROL_CODES$(2) = " & Chr(34) & "01" & Chr(34), _
                                              "50 CONTROL_CODES$(3) = " & Chr(34) & "02" & Chr(34), _
                                              "60 CONTROL_CODES$(4) = " & Chr(34) & "03" & Chr(34), _
                                              "70 CONTROL_CODES$(5) = " & Chr(34) & "04" & Chr(34), _
                                              "80 CONTROL_CODES$(6) = " & Chr(34) & "05" & Chr(34), _
                                              "90 CONTROL_CODES$(7) = " & Chr(34) & "06" & Chr(34), _
                                              "100 CONTROL_CODES$(8) = " & Chr(34) & "07" & Chr(34), _
                                              "110 CONTROL_CODES$(9) = " & Chr(34) & "08" & Chr(34), _
                                              "120 CONTROL_CODES$(10) = " & Chr(34) & "09" & Chr(34), _
                                              "130 CONTROL_CODES$(11) = " & Chr(34) & "0A" & Chr(34), _
                                              "140 CONTROL_CODES$(12) = " & Chr(34) & "0B" & Chr(34), _
                                              "150 CONTROL_CODES$(13) = " & Chr(34) & "0C" & Chr(34), _
                                              "160 CONTROL_CODES$(14) = " & Chr(34) & "0D" & Chr(34), _
                                              "170 CONTROL_CODES$(15) = " & Chr(34) & "0E" & Chr(34), _
                                              "180 CONTROL_CODES$(16) = " & Chr(34) & "0F" & Chr(34), _
                                              "190 CONTROL_CODES$(17) = " & Chr(34) & "10" & Chr(34), _
                                              "200 CONTROL_CODES$(18) = " & Chr(34) & "11" & Chr(34), _
                                              "210 CONTROL_CODES$(19) = " & Chr(34) & "12" & Chr(34), _
                                              "220 CONTROL_CODES$(20) = " & Chr(34) & "13" & Chr(34), _
                                              "230 CONTROL_CODES$(21) = " & Chr(34) & "14" & Chr(34), _
                                              "240 CONTROL_CODES$(22) = " & Chr(34) & "15" & Chr(34), _
                                              "250 CONTROL_CODES$(23) = " & Chr(34) & "16" & Chr(34), _
                                              "260 CONTROL_CODES$(24) = " & Chr(34) & "17" & Chr(34), _
                                              "270 CONTROL_CODES$(25) = " & Chr(34) & "18" & Chr(34), _
                                              "280 CONTROL_CODES$(26) = " & Chr(34) & "19" & Chr(34), _
                                              "290 CONTROL_CODES$(27) = " & Chr(34) & "1A" & Chr(34), _
                                              "300 CONTROL_CODES$(28) = " & Chr(34) & "1B" & Chr(34), _
                                              "310 CONTROL_CODES$(29) = " & Chr(34) & "1C" & Chr(34), _
                                              "312 CONTROL_CODES$(30) = " & Chr(34) & "1D" & Chr(34), _
                                              "314 CONTROL_CODES$(31) = " & Chr(34) & "1E" & Chr(34), _
                                              "316 CONTROL_CODES$(32) = " & Chr(34) & "1F" & Chr(34), _
                                              "318 fileNum = 0", _
                                              "320 REM The TipTop where we wait on the streams for input", _
                                              "322 inputWaitCntr = 0", _
                                              "324 streamID = PAR", _
                                              "326 do", _
                                              "328   if dataready(streamID) <> 0 then", _
                                              "330     exit", _
                                              "332   else", _
                                              "334     inputWaitCntr = inputWaitCntr + 1", _
                                              "336   end if", _
                                              "338   if inputWaitCntr > 25 then", _
                                              "340     inputWaitCntr = 0", _
                                              "342     if streamID = PAR then ", _
                                              "344       streamID = USB", _
                                              "346     else if streamID = USB then", _
                                              "348       streamID = SER", _
                                              "350     else", _
                                              "352       streamID = PAR", _
                                              "354     end if", _
                                              "356   end if", _
                                              "358 loop while 1", _
                                              "360 REM The top to get the next input", _
                                              "361 INBYTE #streamID : A", _
                                              "370 startChar1 = A", _
                                              "375 startChar2 = -1", _
                                              "380 IF CHR$(A) = " & Chr(34) & "@" & Chr(34) & " THEN", _
                                              "390   INBYTE #streamID : B", _
                                              "400   IF CHR$(B) = " & Chr(34) & "@" & Chr(34) & " THEN", _
                                              "410     GOTO 630", _
                                              "420   ELSE", _
                                              "430     startChar2 = B", _
                                              "440   END IF", _
                                              "450 END IF", _
                                              "460 PRINT #1 " & Chr(34) & "^XA^DFE:CAPT" & Chr(34) & " ; fileNum ; " & Chr(34) & ".ZPL^FDFP_THE_START" & Chr(34), _
                                              "470 A = startChar1", _
                                              "480 GOSUB 670", _
                                              "485 if startChar2 > -1 then", _
                                              "490   A = startChar2", _
                                              "500   GOSUB 670", _
                                              "505 end if", _
                                              "510 DO", _
                                              "520   INBYTE #streamID : A", _
                                              "530   GOSUB 670", _
                                              "540   IF DATAREADY(streamID) <> 1 THEN EXIT", _
                                              "550 LOOP WHILE 1", _
                                              "560 PRINT #1 " & Chr(34) & "THE_END_FP^XZ" & Chr(34), _
                                              "570 PRINT #1 " & Chr(34) & "^XA" & Chr(34), _
                                              "580 PRINT #1 " & Chr(34) & "^FO5,5^A0N,35,35^FDData captured^FS" & Chr(34), _
                                              "590 PRINT #1 " & Chr(34) & "^FO5,45^A0N,35,35^FDSaved as E:CAPT" & Chr(34) & " ; fileNum ; " & Chr(34) & ".ZPL^FS" & Chr(34), _
                                              "600 PRINT #1 " & Chr(34) & "^XZ" & Chr(34), _
                                              "610 fileNum = fileNum + 1", _
                                              "620 GOTO 320", _
                                              "630 REM Routine end block", _
                                              "640 CLOSE #1", _
                                              "650 CLOSE #2", _
                                              "660 ZPL", _
                                              "670 REM Subroutine print character", _
                                              "680 IF A < 32 THEN", _
                                              "690   PRINT #1 " & Chr(34) & "CNTRL-" & Chr(34) & " ; A ; " & Chr(34) & "-" & Chr(34), _
                                              "700 ELSE", _
                                              "710   PRINT #1 CHR$(A);", _
                                              "720 END IF", _
                                              "730 RETURN")

    Private CBI_CHECK_INSIDE As String = String.Join(vbLf, _
                                              "10 open #1 : name " & Chr(34) & "ZPL" & Chr(34), _
                                              "20 print #1 " & Chr(34) & "^XA" & Chr(34), _
                                              "30 print #1 " & Chr(34) & "^FO5,5^GB400,200,5,B,3^FS" & Chr(34), _
                                              "32 goto 40", _
                                              "34 print #1 " & Chr(34) & "^FO5,5^GD400,200,35,B,R^FS" & Chr(34), _
                                              "35 print #1 " & Chr(34) & "^FO5,5^GD400,200,35,B,L^FS" & Chr(34), _
                                              "40 print #1 " & Chr(34) & "^fo40,75^A0N,75,80^FDCBI Inside^FS" & Chr(34), _
                                              "45 print #1 " & Chr(34) & "^fo150,135^A0N35,35^FDEnabled^FS^XZ" & Chr(34), _
                                              "50 close #1")

    ''' <summary>
    ''' Passed as SendMsg's waitForIt argument. With PRN_HAS_NO_RESPONSE, the LAN path reads and
    ''' discards only what is already waiting, and PrinterMsg ends up as an empty string.
    ''' </summary>
    Public PRN_HAS_RESPONSE = True
    Public PRN_HAS_NO_RESPONSE = False
    Private mPrinterMsg As String
    ''' <summary>
    ''' As a VB Integer, &amp;H80000000 is negative. Only its bit pattern matters once it is passed
    ''' to the native call as a DWORD.
    ''' </summary>
    Public Const GENERIC_READ As Integer = &H80000000
    Public Const GENERIC_WRITE As Integer = &H40000000
    Public Const OPEN_EXISTING As Integer = 3
    Public Const OPEN_ALWAYS As Integer = 4
    Public Const FILE_SHARE_WRITE As Integer = 2
    ''' <summary>
    ''' Returned by SendLanMsg and SendUsbMsg. SendMsg stores the code in a Boolean, so CONNECTED
    ''' (0) becomes False and any other code becomes True.
    ''' </summary>
    Public Enum CommMsg
        CONNECTED = 0
        NO_CONNECTION = 1
        NO_RESPONSE_TO_HI = 2
        READ_FAILED = 3
    End Enum

    Public Delegate Sub ReadUSB(ByRef sr As StreamReader)

    Public Property CommType() As Integer
        Get
            Return Me.mCommType
        End Get
        Set(ByVal value As Integer)
            Me.mCommType = value
        End Set
    End Property
    ''' <summary>
    ''' Holds the text of the last reply. SendMsg sets it to Nothing before each send, so it stays
    ''' Nothing after a LAN read timeout, a failed write or an unset CommType, and becomes "" when a
    ''' send completes with nothing read.
    ''' </summary>
    Public Property PrinterMsg() As String
        Get
            Return Me.mPrinterMsg
        End Get
        Set(ByVal value As String)
            Me.mPrinterMsg = value
        End Set
    End Property
    Public Structure SECURITY_ATTRIBUTES
        Private nLength As Integer
        Private lpSecurityDescriptor As Integer
        Private lInheritHandle As Integer
    End Structure
    ''' <summary>
    ''' SafeHandle subclass for handles where both 0 and -1 mean invalid.
    ''' </summary>
    <SecurityPermissionAttribute(SecurityAction.Demand, UnmanagedCode:=True), SecurityPermissionAttribute(SecurityAction.InheritanceDemand, UnmanagedCode:=True)> _
    Friend Class MySafeFileHandle
        Inherits SafeHandleZeroOrMinusOneIsInvalid
        ''' <summary>
        ''' Passing True marks the handle as owned, so the runtime calls ReleaseHandle when it is
        ''' disposed or finalized.
        ''' </summary>
        Private Sub New()
            MyBase.New(True)
        End Sub
        <ReliabilityContract(Consistency.WillNotCorruptState, Cer.MayFail)> _
        Protected Overrides Function ReleaseHandle() As Boolean
        End Function
    End Class
    ' Used in above class
    <SuppressUnmanagedCodeSecurity()> _
    Friend NotInheritable Class NativeMethods
        Friend Enum ECreationDisposition As Integer
            CREATE_NEW = 1
            CREATE_ALWAYS = 2
            OPEN_EXISTING = 3
            OPEN_ALWAYS = 4
            TRUNCATE_EXISTING = 5
        End Enum
        Friend Enum EFileAccess As Integer
            DELETE = &H10000
            READ_CONTROL = &H20000
            WRITE_DAC = &H40000
            WRITE_OWNER = &H80000
            SYNCHRONIZE = &H100000
            STANDARD_RIGHTS_REQUIRED = &HF0000
            STANDARD_RIGHTS_READ = &H20000
            STANDARD_RIGHTS_WRITE = &H20000
            STANDARD_RIGHTS_EXECUTE = &H20000
            STANDARD_RIGHTS_ALL = &H1F0000
            SPECIFIC_RIGHTS_ALL = &HFFFF
            ACCESS_SYSTEM_SECURITY = &H1000000
            MAXIMUM_ALLOWED = &H2000000
            GENERIC_READ = &H80000000
            GENERIC_WRITE = &H40000000
            GENERIC_EXECUTE = &H20000000
            GENERIC_ALL = &H10000000
        End Enum
        ''' <summary>
        ''' Attribute bits and FILE_FLAG bits share one enum because CreateFile takes them in a
        ''' single argument combined with Or, as createReadPort does.
        ''' </summary>
        Friend Enum EFileAttributes As Integer
            FILE_ATTRIBUTE_READONLY = &H1
            FILE_ATTRIBUTE_HIDDEN = &H2
            FILE_ATTRIBUTE_SYSTEM = &H4
            FILE_ATTRIBUTE_DIRECTORY = &H10
            FILE_ATTRIBUTE_ARCHIVE = &H20
            FILE_ATTRIBUTE_DEVICE = &H40
            FILE_ATTRIBUTE_NORMAL = &H80
            FILE_ATTRIBUTE_TEMPORARY = &H100
            FILE_ATTRIBUTE_SPARSE_FILE = &H200
            FILE_ATTRIBUTE_REPARSE_POINT = &H400
            FILE_ATTRIBUTE_COMPRESSED = &H800
            FILE_ATTRIBUTE_OFFLINE = &H1000
            FILE_ATTRIBUTE_NOT_CONTENT_INDEXED = &H2000
            FILE_ATTRIBUTE_ENCRYPTED = &H4000
            FILE_ATTRIBUTE_VIRTUAL = &H10000
            FILE_FLAG_BACKUP_SEMANTICS = &H2000000
            FILE_FLAG_DELETE_ON_CLOSE = &H4000000
            FILE_FLAG_NO_BUFFERING = &H20000000
            FILE_FLAG_OPEN_NO_RECALL = &H100000
            FILE_FLAG_OPEN_REPARSE_POINT = &H200000
            FILE_FLAG_OVERLAPPED = &H40000000
            FILE_FLAG_POSIX_SEMANTICS = &H1000000
            FILE_FLAG_RANDOM_ACCESS = &H10000000
            FILE_FLAG_SEQUENTIAL_SCAN = &H8000000
            FILE_FLAG_WRITE_THROUGH = &H80000000
        End Enum
        Friend Enum EFileShare As Integer
            FILE_SHARE_NONE = &H0
            FILE_SHARE_READ = &H1
            FILE_SHARE_WRITE = &H2
            FILE_SHARE_DELETE = &H4
        End Enum
        Friend Structure STORAGE_DEVICE_NUMBER
            Friend DeviceType As Integer
            Friend DeviceNumber As Integer
            Friend PartitionNumber As Integer
        End Structure
        ''' <summary>
        ''' The private constructor leaves NativeMethods as a holder for the shared declarations
        ''' only.
        ''' </summary>
        Private Sub New()
        End Sub
#Region "Methods"
        ''' <summary>
        ''' The marshaler wraps the returned handle in a SafeFileHandle. A failed open gives a
        ''' handle whose IsInvalid is True rather than throwing, so callers must test it.
        ''' </summary>
        Friend Declare Auto Function CreateFile Lib "kernel32.dll" (ByVal lpFileName As String, ByVal dwDesiredAccess As EFileAccess, ByVal dwShareMode As EFileShare, ByVal lpSecurityAttributes As IntPtr, ByVal dwCreationDisposition As ECreationDisposition, ByVal dwFlagsAndAttributes As EFileAttributes, ByVal hTemplateFile As IntPtr) As SafeFileHandle
        ''' <summary>
        ''' ANSI variant with every flag marshalled explicitly as an unsigned 32-bit value.
        ''' </summary>
        Public Declare Function CreateFileA Lib "kernel32.dll" (<MarshalAs(UnmanagedType.LPStr)> ByVal filename As String, <MarshalAs(UnmanagedType.U4)> ByVal access As EFileAccess, <MarshalAs(UnmanagedType.U4)> ByVal share As EFileShare, ByVal securityAttributes As IntPtr, <MarshalAs(UnmanagedType.U4)> ByVal creationDisposition As ECreationDisposition, <MarshalAs(UnmanagedType.U4)> ByVal flagsAndAttributes As EFileAttributes, ByVal templateFile As IntPtr) As SafeFileHandle
        ''' <summary>
        ''' Returns nonzero on success. SetLastError lets Marshal.GetLastWin32Error report why a
        ''' read failed.
        ''' </summary>
        <DllImport("kernel32", SetLastError:=True)> _
        Friend Shared Function ReadFile(ByVal handle As SafeHandle, ByVal bytes As Byte(), ByVal numBytesToRead As Integer, ByRef numBytesRead As Integer, ByVal overlapped_MustBeZero As IntPtr) As Integer
        End Function
        <DllImport("kernel32", SetLastError:=True), ReliabilityContract(Consistency.WillNotCorruptState, Cer.MayFail)> _
        Friend Shared Function CloseHandle(ByVal handle As SafeHandle) As Boolean
        End Function
#End Region
    End Class
    ''' <summary>
    ''' Must hold a literal IP address. createLANclient parses it with IPAddress.Parse, so a host
    ''' name or Nothing makes the connection fail.
    ''' </summary>
    Private mPrinterIP As String = Nothing
    Private WAIT_TIMEOUT = 10
    Private PING_TIMEOUT = 10
    ''' <summary>
    ''' Raw print port.
    ''' </summary>
    Private PRINTER_PORT As Integer = 9100
    ''' <summary>
    ''' Created by createLANclient and reused by every LAN send until closeLANclient sets it back to
    ''' Nothing.
    ''' </summary>
    Private mTCP_Client As TcpClient
    Private mTCP_ClientStream As NetworkStream
    Private mPrinterPortName As String = Nothing
    Private mUSBwritePort As SafeHandle
    Private mUSBreadPort As SafeHandle
    Private mUSBoutFile As FileStream
    Private mUSBinFile As FileStream
    Private mUSBinFileReader As BufferedStream
    Private mUSBinFileBufferSize As Integer = 1023 '1K
    Private mUSBoutFileWriter As StreamWriter
    Private WithEvents bwReadUSB As System.ComponentModel.BackgroundWorker
    Private WithEvents mUSBtRead As System.Timers.Timer
    Public mUSBthReadUSB As System.Threading.Thread = Nothing
    Private mConfigString As String
    ''' <summary>
    ''' Passed as moreCommands in the multi-step BASIC sequences, marking that further messages
    ''' follow.
    ''' </summary>
    Private MSG_MORE_TO_COME As Boolean = True
    Private mSuccessfulHI As Boolean = False
    Public Sub SetIPaddress(ByVal ip As String)
        Me.mPrinterIP = ip
    End Sub
    ''' <summary>
    ''' Connects to the raw print port and keeps the stream for later sends. Returns False when any
    ''' step inside the Try throws, leaving the stream unset.
    ''' </summary>
    Private Function createLANclient() As Boolean

        ' 2000 ms is used both as the socket receive timeout and as the stream read timeout, so a
        ' blocked read gives up after about two seconds.
        Dim timeout As Integer = 2000
        ' The Dns lookups and IPAddress.Parse run inside the Try, so a failed lookup or a malformed
        ' address in mPrinterIP returns False.
        Try
            Dim sHostName As String = Dns.GetHostName()
            Dim sIPAddress As String = Dns.GetHostEntry(sHostName).AddressList(0).ToString()

            Dim localEndPoint As New IPEndPoint(IPAddress.Parse(sIPAddress), Me.PRINTER_PORT)
            Dim ipEndPoint2 As New IPEndPoint(IPAddress.Parse(Me.mPrinterIP), Me.PRINTER_PORT)

            ' The constructor connects synchronously. A refused or unreachable printer throws here
            ' and is reported as False.
            mTCP_Client = New TcpClient(Me.mPrinterIP, Me.PRINTER_PORT)
            Me.mTCP_Client.ReceiveTimeout = timeout

        Catch ex As Exception
            Return False
        End Try
        ' The stream is taken only after the connection has succeeded, because the early Return
        ' skips this line.
        Me.mTCP_ClientStream = Me.mTCP_Client.GetStream
        Me.mTCP_ClientStream.ReadTimeout = timeout

        Return True
    End Function
    ''' <summary>
    ''' Must only be called after createLANclient has succeeded, since the first step reads
    ''' Available on the client. Any unread reply bytes are read and thrown away before the stream
    ''' and client are closed.
    ''' </summary>
    Private Sub closeLANclient()
        'clean up socket
        While Me.mTCP_Client.Available > 0
            ' A VB array declared with an upper bound of Available holds Available + 1 bytes, so
            ' each read fits what is waiting.
            Dim buff(Me.mTCP_Client.Available) As Byte
            Me.mTCP_ClientStream.Read(buff, 0, buff.Length)
        End While
        Me.mTCP_ClientStream.Close()
        If Me.mTCP_Client IsNot Nothing Then
            Me.mTCP_Client.Close()
            Me.mTCP_Client = Nothing
        End If
    End Sub
    ''' <summary>
    ''' cmd may be a String or a Byte array; the chosen path handles either form. waitForIt controls
    ''' whether a reply is awaited. The result is False for CONNECTED and True for any other CommMsg
    ''' code.
    ''' </summary>
    Public Function SendMsg(ByVal cmd, Optional ByVal waitForIt = True, Optional ByVal moreCommands = False)
        Me.PrinterMsg = Nothing
        ' A Boolean remains False when no Case matches, so COMM_NUL and unlisted types return
        ' False.
        Dim result As Boolean
        Select Case Me.mCommType
            Case PrinterComm.COMM_NUL
                MsgBox("No COMM type assigned" & vbCrLf & "Try again.")
            Case PrinterComm.COMM_USB
                result = SendUsbMsg(cmd, waitForIt, moreCommands)
            Case PrinterComm.COMM_LAN
                result = SendLanMsg(cmd, waitForIt, moreCommands)
        End Select
        Return result
    End Function
    ''' <summary>
    ''' Writes one command to the open TCP stream. When waitForIt is set, it waits about a second
    ''' for a reply and then collects it in pieces. Without waitForIt, it drains whatever is already
    ''' waiting and discards it.
    ''' </summary>
    Private Function SendLanMsg(ByVal msg, ByVal waitForIt, ByVal moreCommands)
        Dim response As String = ""
        Dim data
        If TypeOf (msg) Is String Then
            ' Strings get a trailing carriage return and are ASCII-encoded, so characters outside
            ' ASCII are sent as "?". Byte arrays go out unchanged, with no carriage return added.
            data = Text.Encoding.ASCII.GetBytes(msg + vbCr)
            System.Console.WriteLine("Sending {0}", msg)
        Else
            data = msg
        End If

        ' A write failure shows a message box and returns NO_CONNECTION. PrinterMsg stays Nothing
        ' in that case.
        Try
            'send the request
            Me.mTCP_ClientStream.Write(data, 0, data.Length)
        Catch e As Exception
            MsgBox("LAN connection to printer failed. Error #724", MsgBoxStyle.Exclamation, "LAN Error")
            Return CommMsg.NO_CONNECTION
        End Try


        'retrieve the response
        If waitForIt Then
            ' Polls every 25 ms for up to 40 tries, about one second in all. If nothing arrives,
            ' it returns READ_FAILED before PrinterMsg is set.
            Dim loops As Integer = 0
            Console.Write(" --> Waiting for response: ")
            While Not Me.mTCP_ClientStream.DataAvailable
                Thread.Sleep(25)
                loops = loops + 1
                Console.Write(".")
                If loops = 40 Then
                    Console.WriteLine("|")
                    Return CommMsg.READ_FAILED
                End If
            End While
            Console.WriteLine("-")
            ' The buffer is sized from the bytes waiting when data first arrived. Each Read takes
            ' the smaller of that size and what is waiting now, so later bursts are read in
            ' buffer-sized chunks.
            Dim buff(Me.mTCP_Client.Available) As Byte
            Try
                Dim len As Integer
                While Me.mTCP_Client.Available > 0
                    len = Me.mTCP_ClientStream.Read(buff, 0, Math.Min(Me.mTCP_Client.Available, buff.Length))
                    response = response & Text.Encoding.ASCII.GetString(buff, 0, len)
                    ' The 500 ms pause lets the rest of a reply arrive, and the loop stops at the
                    ' first pause after which nothing is waiting. For example, two bursts 300 ms
                    ' apart are joined, but a gap longer than 500 ms cuts the reply short.
                    Thread.Sleep(500)
                End While
            Catch ex As Exception
                'come in occasionally with nothing ready
            End Try
        Else 'just read whatever is availabe
            ' Leftover bytes are cleared so they do not become part of the next command's reply.
            ' response stays "", so PrinterMsg is set to an empty string.
            Dim buff(4096) As Byte
            While Me.mTCP_ClientStream.DataAvailable
                ReDim buff(Me.mTCP_Client.Available)
                Me.mTCP_ClientStream.Read(buff, 0, buff.Length)
            End While
        End If
        Me.PrinterMsg = response

        Return CommMsg.CONNECTED
    End Function
    Public Sub SetPrinterPortName(ByVal name)
        Me.mPrinterPortName = name
    End Sub
    Public Sub SetUSBPrinterName(ByVal name)
        Me.mPrinterUSBName = name
    End Sub
    ''' <summary>
    ''' Sends one message through a new PrinterInterface for the configured USB printer name and
    ''' stores any non-empty reply in PrinterMsg.
    ''' </summary>
    Private Function SendUsbMsg(ByVal msg, Optional ByVal waitForIt = True, Optional ByVal moreCommands = False)
        Dim response As String = String.Empty
        Dim theUSBprinter As String = Me.mPrinterUSBName
        ' A Byte array is carried as Latin-1 text, one character per byte, so its bytes go unchanged.
        Dim TheMessage As String = If(TypeOf msg Is String, msg, Text.Encoding.GetEncoding(28591).GetString(msg))
        Try
            Dim asynchronousPrinter As PrinterInterface = New PrinterInterface(theUSBprinter)
            ' The query runs through a delegate, but EndInvoke is called straight after
            ' BeginInvoke, so this method blocks until QueryPrinter returns.
            Dim asynchronousInvoker As AsyncQueryPrinter_FP = New AsyncQueryPrinter_FP(AddressOf asynchronousPrinter.QueryPrinter)
            Dim IAReturn As IAsyncResult = asynchronousInvoker.BeginInvoke(TheMessage, 0, Nothing, Nothing)
            Dim queryResponse As String = asynchronousInvoker.EndInvoke(0, IAReturn)
            If queryResponse IsNot Nothing Then
                If queryResponse.Length > 0 Then
                    response = queryResponse
                End If
            End If

        Catch ex As Exception
            ' Any exception from the query is shown to the user and swallowed. response stays
            ' empty, and the method still returns CONNECTED.
            Dim processedQuery As String = "Problem encountered during printer query." & vbCrLf & vbCrLf
            processedQuery += "Exception message: "
            processedQuery += ex.Message
            System.Windows.Forms.MessageBox.Show(processedQuery, "Printer Query Failure")
        End Try

        Me.PrinterMsg = response
        Return CommMsg.CONNECTED
    End Function
    ''' <summary>
    ''' Opens the path for reading with read sharing. OPEN_ALWAYS creates the file when the path
    ''' does not exist, and sequential scan hints the access pattern.
    ''' </summary>
    Private Function createReadPort(ByVal thePort) As SafeFileHandle
        Return NativeMethods.CreateFile(thePort, NativeMethods.EFileAccess.GENERIC_READ, NativeMethods.EFileShare.FILE_SHARE_READ, IntPtr.Zero, NativeMethods.ECreationDisposition.OPEN_ALWAYS, NativeMethods.EFileAttributes.FILE_ATTRIBUTE_NORMAL Or NativeMethods.EFileAttributes.FILE_FLAG_SEQUENTIAL_SCAN, IntPtr.Zero)
    End Function
    ''' <summary>
    ''' Same as createReadPort, but opened for writing with write sharing.
    ''' </summary>
    Private Function createWritePort(ByVal thePort) As SafeFileHandle
        Return NativeMethods.CreateFile(thePort, NativeMethods.EFileAccess.GENERIC_WRITE, NativeMethods.EFileShare.FILE_SHARE_WRITE, IntPtr.Zero, NativeMethods.ECreationDisposition.OPEN_ALWAYS, NativeMethods.EFileAttributes.FILE_ATTRIBUTE_NORMAL Or NativeMethods.EFileAttributes.FILE_FLAG_SEQUENTIAL_SCAN, IntPtr.Zero)
    End Function

    ''' <summary>
    ''' Raised once for each matching USB device: usbPort gets the last six characters of its PnP
    ''' device ID, and description gets its description.
    ''' </summary>
    Public Event foundUSBprinter(ByVal usbPort, ByVal description)
    ''' <summary>
    ''' Uses WMI to walk every USB controller-to-device link on the local machine. Devices whose ID
    ''' contains "CITIZEN" are looked up as PnP entities and reported through foundUSBprinter.
    ''' Nothing is returned; results arrive only through the event.
    ''' </summary>
    Public Sub findUSBprinters()
        Dim strComputer As String = "."
        Dim objservice As Object
        objservice = GetObject("winmgmts:\\" & strComputer & "\root\cimv2")
        Dim objdependentCollection As Object = objservice.ExecQuery _
            ("Select * From Win32_USBControllerDevice")
        For Each objdependentCollectionitem As Object In objdependentCollection
            ' Dependent is a WMI object path whose last part is DeviceID="...".
            Dim DeviceID As String = objdependentCollectionitem.Dependent
            Dim myQuote As String = Chr(34)
            ' Removing the quotes and splitting on "=" leaves the device ID in element 1. This
            ' holds only while the ID itself contains no "=".
            DeviceID = Replace(DeviceID, myQuote, "")
            Dim mySplitArray() As String = Split(DeviceID, "=")
            DeviceID = mySplitArray(1)
            ' InStr returns a position, so any nonzero result counts as True and a missing match
            ' as False. The test is case-sensitive.
            If InStr(DeviceID, "CITIZEN") Then
                ' Single quotes in the ID are escaped so they cannot end the WQL string literal
                ' early.
                Dim objpnpCollection As Object = objservice.ExecQuery _
                    ("Select * From Win32_PnPEntity Where DeviceID = '" & Replace(DeviceID, "'", "\'") & "'")
                For Each objpnpentityitem As Object In objpnpCollection
                    RaiseEvent foundUSBprinter(Right(objpnpentityitem.PnPDeviceID, 6), objpnpentityitem.Description)
                Next
            End If
        Next
        Return
    End Sub
    ''' <summary>
    ''' Walks the printer device-interface keys and matches "USB" plus the Port Number padded to
    ''' three digits, e.g. 1 → "USB001". A missing Port Number converts to 0 and gives "USB000".
    ''' A key without Device Parameters is skipped. Returns Nothing when no key matches or the
    ''' device-classes key is missing, because the resulting exception is caught.
    ''' </summary>
    Private Function getUSBport(ByVal usbPortName) As String
        Dim devicePath As String = Nothing
        Dim portDescription As String = Nothing
        Dim thisPortName As String = Nothing
        Dim myMFGclass As String = "{a5dcbf10-6530-11d2-901f-00c04fb951ed}"
        Dim rkUSBstor As RegistryKey = My.Computer.Registry.LocalMachine

        'first, determine deviceID for found usb port
        Try
            ' If this key is missing, OpenSubKey returns Nothing. The next call then throws, and
            ' the Catch leaves devicePath as Nothing.
            rkUSBstor = rkUSBstor.OpenSubKey("SYSTEM\CurrentControlSet\Control\DeviceClasses\{28d78fad-5a12-11d1-ae5b-0000f803a8c2}")
            Dim keyNames() As String = rkUSBstor.GetSubKeyNames()
            Dim i As Integer = 0
            ' keyNames and SubKeyCount come from the same key, so the indexes line up unless the
            ' key changes between the two reads.
            For i = 0 To rkUSBstor.SubKeyCount - 1
                Using deviceParameters As RegistryKey = rkUSBstor.OpenSubKey(keyNames(i) + "\#\Device Parameters")
                    If deviceParameters Is Nothing Then Continue For
                    portDescription = deviceParameters.GetValue("Port Description")
                    thisPortName = "USB" & CType(deviceParameters.GetValue("Port Number"), Integer).ToString.PadLeft(3, "0")
                End Using
                If thisPortName = usbPortName Then
                    devicePath = LCase("\\?\" + Microsoft.VisualBasic.Mid(keyNames(i), 5, InStr(keyNames(i), "{") - 5) + myMFGclass)
                    Console.WriteLine("Printer Found: " & devicePath & vbCr & "Name: " & portDescription & vbCr & "Port: " & thisPortName)
                    Exit For
                End If
            Next
        Catch ex As Exception
            System.Console.WriteLine("exceptional: " & ex.Message)
        End Try
        'return deviceID
        Return devicePath
    End Function
    ''' <summary>
    ''' Probes a host's HTTP status pages. On success, desc is filled from the general page and
    ''' model from the port page. On failure the ByRef arguments keep their incoming values. desc
    ''' can be set while model is not when only the second page fails.
    ''' </summary>
    Public Sub checkIPforPrinter(ByVal checkIP As String, ByRef model As String, ByRef desc As String)
        Dim bFoundPrinter As Boolean = False
        Dim objResponse As HttpWebResponse = Nothing
        Dim objResponse2 As HttpWebResponse = Nothing

        'Step 1, create webRequest object
        Dim request As HttpWebRequest = WebRequest.Create("http://" & checkIP & "/status/general_en.html")

        'set the request properties
        request.ReadWriteTimeout = 50
        ' Both timeouts are 50 ms, so only a very quick local reply to the first page counts.
        request.Timeout = 50
        request.Method = "POST"

        request.Proxy = WebRequest.GetSystemWebProxy
        Try
            ' Any failure here, including matches(0) when the regex finds nothing, falls to the
            ' outer Catch and leaves desc unchanged.
            objResponse = DirectCast(request.GetResponse(), HttpWebResponse)
            Dim sr As StreamReader = New StreamReader(objResponse.GetResponseStream())
            Dim sourceCode As String = sr.ReadToEnd()
            sr.Close()
            objResponse.Close()
            ' Captures the run of printable ASCII characters that follows "Description" and
            ' optional whitespace and "<TD>".
            Dim matchCriteria As String = "Description\s*<TD>([ -~]*)"
            Dim matches As MatchCollection = Regex.Matches(sourceCode, matchCriteria)
            desc = matches(0).Groups(1).Value
            Try
                ' A fresh request is created here, so the 50 ms timeouts, POST method and system
                ' proxy set above apply only to the first page.
                request = WebRequest.Create("http://" & checkIP & "/status/pport_en.html")
                objResponse2 = DirectCast(request.GetResponse(), HttpWebResponse)
                sr = New StreamReader(objResponse2.GetResponseStream())
                sourceCode = sr.ReadToEnd()
                sr.Close()
                objResponse2.Close()

                ' Captures everything after "model <TD>" up to the next "<".
                matchCriteria = "model\s*<TD>([^<]*)"

                matches = Regex.Matches(sourceCode, matchCriteria)


                model = matches(0).Groups(1).Value
                Console.WriteLine("desc: " & desc & " Model: " & model)
                bFoundPrinter = True

            Catch ex As Exception
                If objResponse2 IsNot Nothing Then objResponse2.Close()
            End Try
        Catch ex As Exception
            If objResponse IsNot Nothing Then objResponse.Close()
        End Try
        request.Abort()
    End Sub
    ''' <summary>
    ''' LAN opens the shared TCP client and reports whether it connected. USB only logs, because
    ''' each USB send creates its own PrinterInterface. Other types return True without opening
    ''' anything.
    ''' </summary>
    Public Function openPorts() As Boolean
        Select Case Me.CommType
            Case PrinterComm.COMM_LAN
                If Me.createLANclient = False Then
                    Return False
                End If
            Case PrinterComm.COMM_USB
                Console.WriteLine("open ports: " & Me.mPrinterUSBName)
        End Select

        Return True
    End Function

    ''' <summary>
    ''' Only LAN holds an open connection, so USB and the other types have nothing to close.
    ''' </summary>
    Public Sub closePorts()
        Select Case Me.CommType
            Case PrinterComm.COMM_LAN
                Me.closeLANclient()
            Case PrinterComm.COMM_USB
        End Select
    End Sub
    ''' <summary>
    ''' Asks for the file list from the drive named in PRN_CMD_HWE and waits for the reply, which
    ''' ends up in PrinterMsg.
    ''' </summary>
    Public Sub getFileList()

        Me.SendMsg(PrinterComm.PRN_CMD_HWE)
    End Sub
    ''' <summary>
    ''' fn is inserted directly after ^HF, so it must include the drive prefix, as in
    ''' "E:AUTOEXEC.ZPL" in PRN_CMD_HF.
    ''' </summary>
    Public Sub getAfile(ByVal fn)
        Me.SendMsg("^XA^HF" + fn + "^XZ")
    End Sub
    Public Sub getAutoexec()
        Me.SendMsg(PrinterComm.PRN_CMD_HF)
    End Sub
    Public Enum SaveType
        PERMANENT = 0
        TEMPORARY = 1
    End Enum
    ''' <summary>
    ''' Makes up to four attempts to stop a running BASIC program. Each attempt sends "@@" without
    ''' waiting, pauses 50 ms, then sends ~HI. The first non-empty reply sets n to 4; the following
    ''' n += 1 makes it 5, ending the loop with True. If all four attempts get no reply, it returns
    ''' False.
    ''' </summary>
    Public Function stopCBI() As Boolean
        Dim n As Integer = 0
        Dim response As Boolean = False
        While n < 4
            Me.SendMsg(PrinterComm.PRN_CMD_STOP_CBI, PRN_HAS_NO_RESPONSE)
            Thread.Sleep(50)
            Me.mPrinterMsg = Nothing
            Me.SendMsg(PrinterComm.PRN_CMD_HI)
            ' VB compares a Nothing string as equal to "", so a timed-out read counts as no reply.
            If Me.mPrinterMsg <> "" Then
                response = True
                n = 4
            Else
                response = False
            End If
            n += 1
        End While
        Return response
    End Function
    ''' <summary>
    ''' Sends ~HI and reports True when any reply text came back. With no reply, err is set only
    ''' when the send returned a non-CONNECTED code. Because of the Boolean conversion in SendMsg,
    ''' CONNECTED comes back as False (0), which matches CONNECTED, while a failure comes back as
    ''' True (-1), which does not.
    ''' </summary>
    Public Function isPrnResponding(Optional ByRef err As Boolean = False) As Boolean
        Dim result = Me.SendMsg(PrinterComm.PRN_CMD_HI)
        If Me.PrinterMsg <> "" Then
            Return True
        Else
            If result <> CommMsg.CONNECTED Then
                err = True
            End If
            Return False
        End If
    End Function
    ''' <summary>
    ''' Sends an empty configuration block closed by END, with no settings inside, and does not wait
    ''' for a reply.
    ''' </summary>
    Public Sub restartPrinter()
        Me.SendMsg(S_CMD_HEADER + S_CMD_FOOTER_PERM, PRN_HAS_NO_RESPONSE)
    End Sub
    ''' <summary>
    ''' First stores a format file E:AUTOEXEC.ZPL whose ^JI line names fn. Then it sends a
    ''' configuration block that switches AUTO EXEC PRINT on. Neither send waits for a reply.
    ''' </summary>
    Public Sub setAutoexec(ByVal fn As String)
        Me.SendMsg("^XA" & vbCrLf & "^DFE:AUTOEXEC.ZPL^FS" & vbCrLf & "^JI" & fn & ",Y,Y,50K^FS" & "^XZ", PRN_HAS_NO_RESPONSE)
        Me.SendMsg(S_CMD_HEADER + String.Format(S_CMD_FORMAT, "AUTO EXEC PRINT", "ON") + S_CMD_FOOTER_PERM, PRN_HAS_NO_RESPONSE)
    End Sub
    ''' <summary>
    ''' Deletes the stored autoexec file. The AUTO EXEC PRINT setting is switched off only when
    ''' reboot is True.
    ''' </summary>
    Public Sub clearAutoexec(Optional reboot As Boolean = False)
        Me.deleteObject("E:AUTOEXEC.ZPL")
        If reboot Then
            'reset autoexec flag
            Me.SendMsg(S_CMD_HEADER + String.Format(S_CMD_FORMAT, "AUTO EXEC PRINT", "OFF") + S_CMD_FOOTER_PERM, PRN_HAS_NO_RESPONSE)
        End If
    End Sub
    ''' <summary>
    ''' fn must include the drive prefix, as in "E:AUTOEXEC.ZPL".
    ''' </summary>
    Public Sub deleteObject(ByVal fn As String)
        Me.SendMsg("^XA" & vbCrLf & "^ID" & fn & "^FS" & vbCrLf & "^XZ", PRN_HAS_NO_RESPONSE)
    End Sub
    ''' <summary>
    ''' Enters BASIC, asks it to delete the named file, then leaves with "bye". Over USB an extra
    ''' carriage return is sent after "bye".
    ''' </summary>
    Public Sub deleteBASFile(ByVal fn As String)
        Me.SendMsg(PRN_CMD_START_BASIC, PRN_HAS_RESPONSE, MSG_MORE_TO_COME)
        Me.SendMsg("delete " & Chr(34) & fn & Chr(34) & vbCr, PRN_HAS_RESPONSE, MSG_MORE_TO_COME)
        Me.SendMsg("bye" & vbCr)
        If Me.mCommType = PrinterComm.COMM_USB Then Me.SendMsg(vbCr)
    End Sub
    ''' <summary>
    ''' Saves a BASIC program on the printer as E:&lt;fn&gt;.BAS. The order is fixed: enter BASIC,
    ''' send the program text, send a blank line, send save, then bye. Sending save before the
    ''' content would store nothing from this call.
    ''' </summary>
    Public Sub uploadCBI(ByVal fn As String, ByVal content As String)
        ' Accepts 1 to 8 letters or digits only. "CAPTURE" passes, while "CAPTURE.BAS" or a
        ' nine-character name is rejected with a message box, and nothing is sent.
        Dim chars As String = "^([a-zA-Z0-9]{1,8})$"
        Dim matches As MatchCollection = Regex.Matches(fn, chars)

        If matches.Count = 0 Then
            MsgBox("Invalid file name: " & fn, MsgBoxStyle.Exclamation, "Bad Filename")
            Return
        End If
        Dim name As String = matches(0).Groups(1).Value
        Me.SendMsg(PRN_CMD_START_BASIC, PRN_HAS_RESPONSE, MSG_MORE_TO_COME)
        Me.SendMsg(content, PRN_HAS_RESPONSE, MSG_MORE_TO_COME)
        Me.SendMsg(vbCr, PRN_HAS_RESPONSE, MSG_MORE_TO_COME)
        Me.SendMsg("save " & Chr(34) & "E:" & name & ".BAS" & Chr(34) & vbCr, PRN_HAS_RESPONSE, MSG_MORE_TO_COME)
        Me.SendMsg("bye" & vbCr)
        If Me.mCommType = PrinterComm.COMM_USB Then Me.SendMsg(" ")
    End Sub
    ''' <summary>
    ''' Sends arbitrary contents, string or byte array, without waiting for a reply.
    ''' </summary>
    Public Sub sendContent(ByVal fileContents)
        Me.SendMsg(fileContents, PRN_HAS_NO_RESPONSE)
    End Sub
    ''' <summary>
    ''' Stores the capture program as E:CAPTURE.BAS using the upload sequence in uploadCBI.
    ''' </summary>
    Public Sub sendCaptureCBI()
        Me.uploadCBI("CAPTURE", Me.CBI_CAPTURE_BODY)
    End Sub
    ''' <summary>
    ''' Enters BASIC, loads the check program, runs it so the printer prints the "CBI Inside" label,
    ''' and leaves BASIC with "ZPL". Over USB a trailing space is sent afterwards.
    ''' </summary>
    Public Sub checkCBIInside()

        Me.SendMsg(PRN_CMD_START_BASIC, PRN_HAS_RESPONSE, MSG_MORE_TO_COME)
        Me.SendMsg(Me.CBI_CHECK_INSIDE, PRN_HAS_RESPONSE, MSG_MORE_TO_COME)
        Me.SendMsg(vbCr, PRN_HAS_RESPONSE, MSG_MORE_TO_COME)
        Me.SendMsg("run" & vbCr, PRN_HAS_RESPONSE, MSG_MORE_TO_COME)
        Me.SendMsg(PrinterComm.PRN_CMD_STOP_BASIC)
        If Me.mCommType = PrinterComm.COMM_USB Then Me.SendMsg(" ")
    End Sub
    ''' <summary>
    ''' Returns one configuration line, for example ("SPEED", "5") → "SPEED\t:\t5\r\n", without the
    ''' header or footer.
    ''' </summary>
    Public Function formatVueCmd(ByVal item As String, ByVal value As String)
        Return String.Format(S_CMD_FORMAT, item, value)
    End Function
    ''' <summary>
    ''' Builds the full configuration block into mConfigString: the header, one line for each
    ''' selected item, then END. It only builds the string; commitConfig sends it.
    ''' </summary>
    Public Sub createCommitConfigString(ByVal configList As List(Of ConfigData))
        Me.mConfigString = S_CMD_HEADER
        For Each cfgd As ConfigData In configList
            If cfgd.selected Then
                Dim vueCmd = cfgd.vueCmd
                Dim value As String
                ' An edited value takes priority. When changed is Nothing, the current value is
                ' resent unchanged.
                If cfgd.changed IsNot Nothing Then
                    value = cfgd.changed
                Else
                    value = cfgd.currentValue
                End If
                ' unitPos 1 puts the unit first. With unit "mm" and value "50", that gives
                ' "mm\t50"; any other unitPos gives "50\tmm".
                If cfgd.useTab Then
                    If cfgd.unitPos = 1 Then
                        value = cfgd.unit & vbTab & value
                    Else
                        value = value & vbTab & cfgd.unit
                    End If
                End If
                Me.mConfigString = Me.mConfigString & String.Format(S_CMD_FORMAT, vueCmd, value)
            End If
        Next
        Me.mConfigString = Me.mConfigString & S_CMD_FOOTER_PERM
    End Sub


    ''' <summary>
    ''' Sends the block built by createCommitConfigString without waiting for a reply, so
    ''' createCommitConfigString must run first.
    ''' </summary>
    Public Sub commitConfig()
        Me.SendMsg(Me.mConfigString, PRN_HAS_NO_RESPONSE)
    End Sub
End Class
