''' <summary>
''' Drives the main window's CBI and file panel against bench printers and checks both the printer's
''' file store and the two list views the window fills. Each test builds its own Bench and App, so
''' printers, the USB setting and the window are torn down per test. printerWithFiles seeds a LAN
''' printer whose autoexec file points at DEMO.BAS. listed flattens a list view into "text|subtext"
''' rows, so an assertion compares what the user sees column by column. Dialog answers are queued in
''' App.Answers and are used in the order the window opens its dialogs.
''' </summary>
Public Class CbiTests
    Private Shared Function listed(ByVal app As App, ByVal list As String) As String()
        ' Each row becomes its sub-item texts joined by "|", so a row with an empty second column
        ' reads "E:OTHER.BAS|".
        Return app.Ctl(Of ListView)(list).Items.Cast(Of ListViewItem).Select(Function(r) String.Join("|", r.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text))).ToArray()
    End Function

    Private Shared Function printerWithFiles(ByVal bench As Bench) As StandInPrinter
        Dim p As StandInPrinter = bench.Lan()
        p.Files("E:DEMO.BAS") = "10 PRINT 1"
        p.Files("E:OTHER.BAS") = "10 PRINT 2"
        ' The ^JIE command naming DEMO.BAS is what gets that file marked AUTOEXEC in the list; no
        ' other seeded file is referred to.
        p.Files("E:AUTOEXEC.ZPL") = vbCrLf & "^JIE:DEMO.BAS,Y,Y,50K^FS"
        p.Files("E:LOGO.GRF") = "GRAPHIC"
        Return p
    End Function

    <Fact>
    Public Sub ListCbisSortsTheFilesAndMarksAutoexec()
        Using bench As New Bench, app As New App
            app.UseLan(printerWithFiles(bench))
            app.Click("bListCBIs")
            ' The .BAS files land in lbCBIs in name order and the .GRF file lands in lbFonts,
            ' while AUTOEXEC.ZPL shows in neither list.
            Assert.Equal({"E:DEMO.BAS|AUTOEXEC", "E:OTHER.BAS|"}, listed(app, "lbCBIs"))
            Assert.Equal({"E:LOGO.GRF"}, listed(app, "lbFonts"))
        End Using
    End Sub

    <Fact>
    Public Sub SetAndClearAutoexec()
        Using bench As New Bench, app As New App
            Dim p As StandInPrinter = printerWithFiles(bench)
            app.UseLan(p)
            app.Click("bListCBIs")
            app.CheckIn(app.Ctl(Of ListView)("lbCBIs"), "E:OTHER.BAS")
            app.Click("bSetAutoexec")
            ' Setting autoexec rewrites AUTOEXEC.ZPL to jump to the checked program and also turns
            ' the AUTO EXEC PRINT setting on.
            Assert.Contains("^JIE:OTHER.BAS", p.Files("E:AUTOEXEC.ZPL"))
            Assert.Equal("ON", p.Settings("AUTO EXEC PRINT"))
            app.Pump(2000)
            app.Click("bClearAutoexec")
            ' Clearing deletes AUTOEXEC.ZPL rather than emptying it and switches the setting off,
            ' and the refreshed list drops the AUTOEXEC mark from every row.
            Assert.False(p.Files.ContainsKey("E:AUTOEXEC.ZPL"))
            Assert.Equal("OFF", p.Settings("AUTO EXEC PRINT"))
            Assert.Equal({"E:DEMO.BAS|", "E:OTHER.BAS|"}, listed(app, "lbCBIs"))
        End Using
    End Sub

    <Fact>
    Public Sub UploadCbiSendsTheWholeFileUnderTheNameGiven()
        Using bench As New Bench, app As New App
            Dim p As StandInPrinter = bench.Usb()
            app.UseUsb(p)
            app.Click("bListCBIs")
            Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "label01.bas")
            IO.File.WriteAllText(file, "10 PRINT 1" & vbCrLf & "20 END")
            ' Three answers feed three dialogs in order: the file dialog takes the path, the first
            ' name prompt takes "_bad", which is refused, and the second takes MYPROG.
            app.Answers.Enqueue(file)
            app.Answers.Enqueue("_bad")
            app.Answers.Enqueue("MYPROG")
            app.Click("bAddCBI")
            Assert.Equal(2, app.Seen.FindAll(Function(s) s.Contains("Verify File Name")).Count)
            ' The stored program has LF line ends in place of CRLF, and its name gains the E:
            ' drive and the .BAS extension.
            Assert.Equal("10 PRINT 1" & vbLf & "20 END", p.Files("E:MYPROG.BAS"))
            Assert.Equal({"E:MYPROG.BAS|"}, listed(app, "lbCBIs"))

            ' Only the path is queued here, and the test expects the empty-file message rather
            ' than a new entry.
            IO.File.WriteAllText(file, "")
            app.Answers.Enqueue(file)
            app.Click("bAddCBI")
            Assert.True(app.Said("File was empty"))
        End Using
    End Sub

    <Fact>
    Public Sub DeleteCbiAndDeleteFile()
        Using bench As New Bench, app As New App
            Dim p As StandInPrinter = printerWithFiles(bench)
            app.UseLan(p)
            app.Click("bListCBIs")
            app.CheckIn(app.Ctl(Of ListView)("lbCBIs"), "E:OTHER.BAS")
            app.Click("bDeleteCBI")
            Assert.Equal({"E:DEMO.BAS|AUTOEXEC"}, listed(app, "lbCBIs"))
            ' CheckIn sets rows only in the list it is given, so checking the graphic in lbFonts
            ' leaves lbCBIs as it was.
            app.CheckIn(app.Ctl(Of ListView)("lbFonts"), "E:LOGO.GRF")
            app.Click("bDeleteFont")
            ' After both deletes only the autoexec file and DEMO.BAS remain; the keys are sorted
            ' so the comparison does not depend on dictionary order.
            Assert.Equal({"E:AUTOEXEC.ZPL", "E:DEMO.BAS"}, p.Files.Keys.OrderBy(Function(k) k))
            Assert.Empty(listed(app, "lbFonts"))
        End Using
    End Sub

    <Fact>
    Public Sub CaptureStreamMakesTheCaptureProgramAutoexec()
        Using bench As New Bench, app As New App
            Dim p As StandInPrinter = bench.Lan()
            p.Files("E:CAPT0.ZPL") = "OLD"
            app.UseLan(p)
            ' Capture removes the earlier CAPT0.ZPL, stores a capture program containing
            ' FP_THE_START, points the autoexec file at it and leaves the progress form reporting
            ' a restart.
            app.Click("bCapture")
            Assert.False(p.Files.ContainsKey("E:CAPT0.ZPL"))
            Assert.Contains("FP_THE_START", p.Files("E:CAPTURE.BAS"))
            Assert.Contains("^JIE:CAPTURE.BAS", p.Files("E:AUTOEXEC.ZPL"))
            Assert.Equal("Restarting the printer.", DirectCast(app.Member("mProgressBar"), FormProgress).Controls.Find("lActionMsg", True)(0).Text)
        End Using
    End Sub

    <Fact>
    Public Sub RetrieveStreamSavesTheCapturesCutAndRestored()
        Using bench As New Bench, app As New App
            Dim p As StandInPrinter = bench.Lan()
            ' CAPT0 holds a capture between start and end markers with CNTRL-n escapes, while
            ' CAPT1 has no markers at all.
            p.Files("E:CAPT0.ZPL") = "^FDFP_THE_START^XACNTRL-27-ACNTRL-13-^XZTHE_END_FP"
            p.Files("E:CAPT1.ZPL") = "NO MARKERS"
            app.UseLan(p)
            ' The folder dialog starts in the user's own folder, and the user takes it.
            Dim folder As String = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
            app.Click("bRetrieve")
            Assert.True(app.Said("Files have been retrieved."))
            ' Text outside FP_THE_START and THE_END_FP is cut, and CNTRL-27- and CNTRL-13- become
            ' ESC and CR, so the file reads ^XA, ESC, A, CR, ^XZ.
            Assert.Equal("^XA" & ChrW(27) & "A" & vbCr & "^XZ", IO.File.ReadAllText(IO.Path.Combine(folder, "CAPT0.ZPL")))
            ' A file without markers is saved wrapped in a ^DF command that recreates E:CAPT1.ZPL,
            ' followed by CRLF.
            Assert.Equal("^XA^DFE:CAPT1.ZPL^FSNO MARKERS^XZ" & vbCrLf, IO.File.ReadAllText(IO.Path.Combine(folder, "CAPT1.ZPL")))
            ' The files go to the user's own Personal folder, so the test removes them itself.
            IO.File.Delete(IO.Path.Combine(folder, "CAPT0.ZPL"))
            IO.File.Delete(IO.Path.Combine(folder, "CAPT1.ZPL"))
        End Using
    End Sub

    <Fact>
    Public Sub CheckCbiInsideRunsTheTestLabelProgram()
        Using bench As New Bench, app As New App
            Dim p As StandInPrinter = bench.Usb()
            app.UseUsb(p)
            app.Click("bCheckCBI")
            ' The check shows in the printer log as a BASIC run whose line mentions "CBI Inside".
            Assert.Contains(p.Log, Function(l) l.StartsWith("BASIC run") And l.Contains("CBI Inside"))
        End Using
    End Sub
End Class
