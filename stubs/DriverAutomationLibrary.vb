' Stand-in for DriverAutomationLibrary, a printer vendor's COM driver library (USB access) that this
' machine can't have. It carries each query to the stand-in USB printer of that name over TCP.
Namespace DriverAutomationLibrary
    Public Class DAL
        ''' <summary>Stored as it is given; this stand-in checks no key.</summary>
        Public Property License As String
    End Class

    Public Class QueryCommand
        Public Property SendTimeout As Integer
        Public Property ReceiveStartTimeout As Integer
        Public Property ReceiveIntervalTimeout As Integer
        Public Property Text As String
    End Class

    Public Class QueryResponse
        Public Property Responded As Boolean
        Public Property Failed As Boolean
        Public Property Text As String = ""
    End Class

    Public Class Printer
        Public Property Port As Port

        ''' <summary>A name that is no stand-in USB printer fails, as a printer without driver would.</summary>
        Public Sub Initialize(ByVal printerName As String)
            Dim address As String = StandInSetting.AddressOfPrinter(printerName)
            If address Is Nothing Then Throw New InvalidOperationException("No driver is installed for printer " & printerName & ".")
            Port = New Port(address)
        End Sub
    End Class

    Public Class Port
        Private ReadOnly mAddress As String
        Private ReadOnly mResponses As New Dictionary(Of Integer, QueryResponse)

        Public Sub New(ByVal address As String)
            mAddress = address
        End Sub

        ''' <summary>
        ''' Sends the text and collects the reply: Responded with its text, or Failed where none came
        ''' by ReceiveStartTimeout.
        ''' </summary>
        Public Function StartQuery(ByVal command As QueryCommand) As Integer
            Dim response As New QueryResponse
            Try
                Dim data() As Byte = Text.Encoding.GetEncoding(28591).GetBytes(command.Text)
                Dim reply() As Byte = StandInSetting.Exchange(mAddress, data, command.SendTimeout, command.ReceiveStartTimeout, command.ReceiveIntervalTimeout)
                response.Text = Text.Encoding.GetEncoding(28591).GetString(reply)
            Catch ex As Exception
            End Try
            response.Responded = response.Text.Length > 0
            response.Failed = Not response.Responded
            SyncLock mResponses
                mResponses.Add(mResponses.Count + 1, response)
                Return mResponses.Count
            End SyncLock
        End Function

        Public Function GetQueryResponse(ByVal id As Integer) As QueryResponse
            SyncLock mResponses
                Return mResponses(id)
            End SyncLock
        End Function
    End Class
End Namespace
