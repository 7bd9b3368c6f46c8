<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Stand-in printers for one test, each on a loopback address of its own; stopped on Dispose.
''' </summary>
Public Class Bench
    Implements IDisposable
    Private Shared sNext As Integer = 10
    Private ReadOnly mPrinters As New List(Of StandInPrinter)
    Private ReadOnly mUsb As New List(Of String)

    Public Shared Function NewAddress() As String
        sNext += 1
        Return "127.0.1." & sNext
    End Function

    Private Function start(ByVal p As StandInPrinter, ByVal paused As Boolean) As StandInPrinter
        p.Paused = paused
        p.Start()
        mPrinters.Add(p)
        Return p
    End Function

    Public Function Lan(Optional ByVal paused As Boolean = False) As StandInPrinter
        Return start(New StandInPrinter("CITIZEN SIM-421", NewAddress()), paused)
    End Function

    ''' <summary>A stand-in USB printer, named in the setting that the stand-ins read.</summary>
    Public Function Usb(Optional ByVal paused As Boolean = False) As StandInPrinter
        Dim p As StandInPrinter = start(New StandInPrinter("CITIZEN SIM-5" & sNext, NewAddress()), paused)
        mUsb.Add(p.Name & "=" & p.Address)
        Environment.SetEnvironmentVariable(StandInSetting.Variable, String.Join(";", mUsb))
        Return p
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        mPrinters.ForEach(Sub(p) p.Stop())
        Environment.SetEnvironmentVariable(StandInSetting.Variable, "none=127.0.0.0")
    End Sub
End Class

''' <summary>
''' The program's main window, shown, with a user who answers its dialogs: a message box with OK
''' (its caption and text noted in Seen), an input box or file dialog with the next of Answers.
''' </summary>
Public Class App
    Implements IDisposable
    Private Const Hidden As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance
    Public ReadOnly Form As New Form1
    Public ReadOnly Seen As New List(Of String)
    Public ReadOnly Answers As New Queue(Of String)
    Private WithEvents mTimer As New Timer With {.Interval = 50}
    Private ReadOnly mTries As New Dictionary(Of Form, Date)

    Public Sub New()
        Form.Show()
        mTimer.Start()
        Pump(100)
    End Sub

    Public Function Ctl(Of T As Control)(ByVal name As String) As T
        Return CType(Form.Controls.Find(name, True)(0), T)
    End Function

    Public Function Member(ByVal name As String) As Object
        ' A WithEvents member keeps its value in a field named with a leading underscore.
        Return If(GetType(Form1).GetField(name, Hidden), GetType(Form1).GetField("_" & name, Hidden)).GetValue(Form)
    End Function

    Public Function Run(ByVal name As String, ParamArray args() As Object) As Object
        Dim result As Object = GetType(Form1).GetMethod(name, Hidden).Invoke(Form, args)
        Pump()
        Return result
    End Function

    ''' <summary>Raises an event of a control as the user would, e.g. "Click", "Leave", "DoubleClick".</summary>
    Public Sub Raise(ByVal c As Control, ByVal eventName As String)
        c.GetType().GetMethod("On" & eventName, Hidden, Nothing, {GetType(EventArgs)}, Nothing).Invoke(c, {EventArgs.Empty})
        Pump()
    End Sub

    Public Sub Click(ByVal name As String)
        Raise(Ctl(Of Control)(name), "Click")
    End Sub

    Public Sub Pump(Optional ByVal ms As Integer = 0)
        Dim until As Date = Date.UtcNow.AddMilliseconds(ms)
        Do
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop While Date.UtcNow < until
    End Sub

    Public Function WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal seconds As Integer = 10) As Boolean
        Dim until As Date = Date.UtcNow.AddSeconds(seconds)
        Do Until condition() OrElse Date.UtcNow > until
            Pump(20)
        Loop
        Return condition()
    End Function

    Public Function Said(ByVal text As String) As Boolean
        Return Seen.Any(Function(s) s.Contains(text))
    End Function

    ''' <summary>Chooses LAN and searches the range of the given stand-in printers; the first one checked.</summary>
    Public Sub UseLan(ParamArray printers() As StandInPrinter)
        Click("bUseLAN")
        Dim octets() As String = printers(0).Address.Split("."c)
        For i As Integer = 1 To 4
            Ctl(Of TextBox)("tbIP_" & i).Text = octets(i - 1)
        Next
        Ctl(Of CheckBox)("cbUseRange").Checked = printers.Length > 1
        Ctl(Of TextBox)("tbIP_5").Text = printers.Last().Address.Split("."c)(3)
        ' The search waits 50 ms for each answer, so a busy machine may miss one: search again then.
        For attempt As Integer = 1 To 3
            Click("bFindLANPrn")
            If WaitFor(Function() Ctl(Of ListView)("lbLANPrinters").Items.Count = printers.Length, 3) Then Exit For
        Next
        Check(printers(0).Address)
    End Sub

    Public Sub UseUsb(ByVal printer As StandInPrinter)
        Click("bUseUSB")
        Check(printer.Name)
    End Sub

    ''' <summary>Checks the printer rows that show the text, the other rows unchecked.</summary>
    Public Sub Check(ParamArray texts() As String)
        CheckIn(DirectCast(Member("mPrnListBox"), ListView), texts)
    End Sub

    ''' <summary>Checks the rows of a list that show the text, the other rows unchecked.</summary>
    Public Sub CheckIn(ByVal list As ListView, ParamArray texts() As String)
        For Each r As ListViewItem In list.Items
            r.Checked = r.SubItems.Cast(Of ListViewItem.ListViewSubItem).Any(Function(s) texts.Contains(s.Text))
        Next
    End Sub

    Private Shared Function all(ByVal c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control).SelectMany(Function(k) {k}.Concat(all(k)))
    End Function

    Private Sub mTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles mTimer.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
            If f Is Form OrElse Not f.Visible OrElse Not f.Modal Then Continue For
            Dim text As FieldInfo = f.GetType().GetField("msgbox_text", Hidden)
            If text IsNot Nothing Then
                Seen.Add(f.Text & ": " & CStr(text.GetValue(f)))
                f.DialogResult = DialogResult.OK
                Continue For
            End If
            If mTries.ContainsKey(f) Then
                If Date.UtcNow > mTries(f).AddSeconds(3) Then f.DialogResult = DialogResult.Cancel
                Continue For
            End If
            mTries.Add(f, Date.UtcNow)
            Seen.Add(f.Text)
            Dim controls As List(Of Control) = all(f).ToList()
            Dim answer As String = If(Answers.Count > 0, Answers.Dequeue(), "")
            For Each box As Control In controls.Where(Function(c) TypeOf c Is TextBox OrElse (TypeOf c Is ComboBox AndAlso DirectCast(c, ComboBox).DropDownStyle = ComboBoxStyle.DropDown))
                box.Text = answer
            Next
            ' A folder dialog: its first folder, the one it starts in.
            For Each tree As TreeView In controls.OfType(Of TreeView)
                tree.SelectedNode = tree.Nodes(0)
            Next
            controls.OfType(Of Button).First(Function(b) {"OK", "Open", "Save"}.Contains(b.Text)).PerformClick()
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mTimer.Stop()
        Form.Dispose()
    End Sub
End Class
