''' <summary>
''' Checks start-up: the application class, created by reflection, must pick Form1 as its main form.
''' A fresh App must then ask how the printer is connected, show both the LAN and USB buttons, and
''' keep the configuration panel hidden.
''' </summary>
Public Class StartTests
    <Fact>
    Public Sub TheWindowOpensOnTheConnectionChoice()
        Dim start As Object = Activator.CreateInstance(GetType(Form1).Assembly.GetType("PrinterUtility.My.MyApplication"), True)
        start.GetType().GetMethod("OnCreateMainForm", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(start, Nothing)
        Assert.IsType(Of Form1)(start.GetType().GetProperty("MainForm", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(start))
        Using app As New App
            Assert.Equal("How is your printer connected?", app.Ctl(Of Label)("lChooseConnType").Text)
            Assert.True(app.Ctl(Of Button)("bUseLAN").Visible And app.Ctl(Of Button)("bUseUSB").Visible)
            Assert.False(app.Ctl(Of Panel)("pHasConfigs").Visible)
        End Using
    End Sub
End Class
