' Wraps a DriverAutomationLibrary printer, created and initialized by name in the constructor, and
' sends text queries through its port. QueryPrinter starts a query, polls until it gets a
' non-empty reply, and returns that text. Dispose releases the COM object and clears the field, so
' later queries return Nothing.
Imports System.Text


Namespace GalriVo_FP
    Public Class PrinterInterface

        Private _alreadyDisposed As Boolean = False

        Private _currentPrinter As DriverAutomationLibrary.Printer = Nothing


        'QueryPrinter() returns the full response once a non-empty response is received; if the query fails it returns Nothing.
        Public Function QueryPrinter(ByVal queryCommandString As String, ByRef threadId As Integer) As String
            Dim returnResponse As String = Nothing
            ' The calling thread's ID is reported on every path, including when no printer is
            ' held.
            threadId = System.Threading.Thread.CurrentThread.ManagedThreadId

            If Not _currentPrinter Is Nothing Then

                Dim queryCommand As New DriverAutomationLibrary.QueryCommand
                queryCommand.SendTimeout = 1000
                queryCommand.ReceiveStartTimeout = 1000
                queryCommand.ReceiveIntervalTimeout = 1000
                queryCommand.Text = queryCommandString

                Dim returnID As Integer
                returnID = _currentPrinter.Port.StartQuery(queryCommand)

                Dim queryResponse As DriverAutomationLibrary.QueryResponse
                Dim concatQueryStr As New StringBuilder
                Dim readyFlag As Boolean = False

                Do While Not readyFlag
                    ' Polls with no delay until the response is marked either failed or responded.
                    Do
                        queryResponse = _currentPrinter.Port.GetQueryResponse(returnID)
                    Loop While (Not queryResponse.Failed And Not queryResponse.Responded)

                    If (queryResponse.Responded And Not queryResponse.Failed) Then
                        ' A reply with empty text leaves readyFlag False, so the outer loop polls
                        ' the same query ID again.
                        If (queryResponse.Text.Length > 0) Then
                            concatQueryStr.Append(queryResponse.Text)
                            readyFlag = True
                        End If
                    End If

                    ' On failure readyFlag stays False, so the function returns Nothing.
                    If queryResponse.Failed Then
                        Exit Do
                    End If
                Loop

                If readyFlag Then returnResponse = concatQueryStr.ToString
            End If

            Return returnResponse

        End Function

        Public Sub New(ByVal printerName As String)
            _currentPrinter = New DriverAutomationLibrary.Printer
            _currentPrinter.Initialize(printerName)
        End Sub

        Private Sub DisposeUnmanaged()
            ' Passing False skips the COM release and only sets the disposed flag.
            Dispose(False)
        End Sub

        Public Overloads Sub Dispose()
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        Protected Overloads Sub Dispose(ByVal disposing As Boolean)
            If Not Me._alreadyDisposed Then
                If disposing Then
                    ' FinalReleaseComObject drops every runtime reference to the COM object, so
                    ' the field is cleared and QueryPrinter skips its work afterwards.
                    Runtime.InteropServices.Marshal.FinalReleaseComObject(_currentPrinter)
                    _currentPrinter = Nothing
                End If
            End If
            Me._alreadyDisposed = True
        End Sub
    End Class
End Namespace
