Public Class FileTests
    <Fact>
    Public Sub SendFileGoesToEveryCheckedPrinter()
        Using bench As New Bench, app As New App
            Dim a As StandInPrinter = bench.Lan(), b As StandInPrinter = bench.Lan()
            app.UseLan(a, b)
            app.Check(a.Address, b.Address)
            Dim file As String = IO.Path.GetTempFileName()
            IO.File.WriteAllText(file, "HELLO LABEL")
            app.Answers.Enqueue(file)
            app.Click("bLANSendFile")
            IO.File.WriteAllText("/tmp/seen.log", String.Join(vbLf, app.Seen) & vbLf & CStr(app.Member("mLastSentFileName")) & vbLf & DirectCast(app.Member("mPrnListBox"), ListView).Items.Count & String.Join(vbLf, a.Log) & vbLf & String.Join(vbLf, b.Log))
            Assert.Contains(a.Log, Function(l) l.Contains("HELLO LABEL"))
            Assert.Contains(b.Log, Function(l) l.Contains("HELLO LABEL"))
        End Using
    End Sub
End Class
