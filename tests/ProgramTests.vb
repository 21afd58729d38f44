''' <summary>The jobs that end the process, run as users run them: showReport90.exe under Mono.</summary>
Public Class ProgramTests

    ''' <summary>
    ''' Each print job starts with a PRINT header line from the stub printer, so keeping only those
    ''' lines gives the jobs and their settings in the order they were sent.
    ''' </summary>
    Private Shared Function Jobs(ByVal output As String) As String()
        Return output.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Where(Function(line) line.StartsWith("PRINT")).ToArray()
    End Function

    <Fact>
    Public Sub PrintSendsTheReportToThePrinterAndEnds()
        ' With no settings file, the first assertion below expects a new section for the printer,
        ' written as HP1, holding PaperSource=7 and PrintOnePageAtTime=0, and that paper source on
        ' the job.
        IO.File.Delete(ProgramFolder & "ShowReport90.ini")
        Dim output = Run(Unlock, Report(), Values(Standard), "dati.mdb", "NULL", "hp1", "2")
        ' When pages are not sent one at a time, the test expects a single job carrying both
        ' copies, with pages 0-0.
        Assert.Equal({"PRINT printer=hp1 papersource=7 margins=0,0,0,0 copies=2 pages=0-0"}, Jobs(output))
        Assert.Contains("Titolo (720,360): Fattura n. 12", output)
        Assert.Contains("[PrintOptions:HP1]" & vbLf & "PaperSource=7" & vbLf & "PrintOnePageAtTime=0", Ini)
        ' Field values that can't be read print nothing: the report error waits for a click.
        Using program = Start(Unlock, Report(), IO.Path.Combine(Folder, "assente.xml"), "dati.mdb", "NULL", "hp1", "2")
            ' The program is expected to stay open here, so it is killed after 5 s, and empty
            ' output shows that nothing reached the printer.
            If Not program.WaitForExit(5000) Then program.Kill()
            Assert.Equal("", program.StandardOutput.ReadToEnd())
        End Using
    End Sub

    <Fact>
    Public Sub PrintOnePageAtTimeSendsEachPageTheCopiesCountBeforeTheNext()
        ' With PrintOnePageAtTime=1, a two-page template and 2 copies, four one-copy jobs are
        ' expected: page 1 twice, then page 2 twice.
        Ini = "[PrintOptions:HP1]" & vbLf & "PaperSource=2" & vbLf & "PrintOnePageAtTime=1" & vbLf
        Dim output = Run(Unlock, Report(2), Values(Standard), "dati.mdb", "NULL", "hp1", "2")
        Dim page1 = "PRINT printer=hp1 papersource=2 margins=0,0,0,0 copies=1 pages=1-1"
        Dim page2 = page1.Replace("1-1", "2-2")
        Assert.Equal({page1, page1, page2, page2}, Jobs(output))
    End Sub

    <Fact>
    Public Sub MarginsInMillimetresReachThePrinterAsTwipsUnlessOneIsNegative()
        ' The last four arguments are the top, bottom, left and right margins in millimetres,
        ' rounded to twips at 1440/25.4 per mm: 10 gives 567, 20 gives 1134, 5 gives 283 and 0
        ' gives 0.
        Dim output = Run(Unlock, Report(), Values(Standard), "dati.mdb", "NULL", "hp1", "1", "10", "20", "5", "0")
        Assert.Contains("margins=567,1134,283,0 ", output)
        ' A single negative margin is expected to zero all four.
        output = Run(Unlock, Report(), Values(Standard), "dati.mdb", "NULL", "hp1", "1", "10", "-1", "5", "0")
        Assert.Contains("margins=0,0,0,0 ", output)
    End Sub

    <Fact>
    Public Sub ExportWritesAPdfOfTheReportAndEnds()
        Dim pdf = IO.Path.Combine(Folder, "fattura.pdf")
        IO.File.Delete(pdf)
        Run(Unlock, Report(), Values(Standard), "dati.mdb", pdf, "NULL")
        ' Reading the file as Latin-1, the encoding the stub writes, makes string positions equal
        ' byte offsets, which the xref check below needs.
        Dim text = IO.File.ReadAllText(pdf, System.Text.Encoding.GetEncoding(28591))
        Assert.StartsWith("%PDF-", text)
        ' The parentheses of the rendered line come back escaped with backslashes, as a PDF string
        ' requires.
        Assert.Contains("(Titolo \(720,360\): Fattura n. 12) Tj", text)
        ' The number after startxref must be the offset of the xref table, so the text there must
        ' start with xref.
        Dim xref = CInt(text.Split({"startxref" & vbLf}, StringSplitOptions.None)(1).Split(CChar(vbLf))(0))
        Assert.Equal("xref", text.Substring(xref, 4))
        Assert.EndsWith("%%EOF" & vbLf, text)
    End Sub

    <Fact>
    Public Sub TheSemaphoreRaisesTheWaitsAndIsDeletedAfterTheLaterOne()
        ' Starting from Before=100, the program is expected to raise it to 1400 and write
        ' Later=2000, and to keep the semaphore for at least their sum, 3400 ms.
        Ini = "[Delay Semaforo ms Before]" & vbLf & "Value=100" & vbLf
        Dim semaphore = ProgramFolder & "ShowReport90.sem"
        IO.File.WriteAllText(semaphore, "")
        Dim waited = Stopwatch.StartNew()
        Using program = Start(Unlock, Report(), Values(Standard), "dati.mdb", "NULL", "NULL")
            ' Polls until the program deletes the semaphore, or gives up after 30 s.
            While IO.File.Exists(semaphore) And waited.ElapsedMilliseconds < 30000
                Threading.Thread.Sleep(100)
            End While
            ' With NULL export and NULL printer the report is only viewed, so the program must
            ' still be running once the semaphore is gone.
            Dim running = Not program.HasExited
            program.Kill()
            Assert.True(running)
        End Using
        Assert.InRange(waited.ElapsedMilliseconds, 3400, 30000)
        Assert.False(IO.File.Exists(semaphore))
        Assert.Contains("[Delay Semaforo ms Before]" & vbLf & "Value=1400", Ini)
        Assert.Contains("[Delay Semaforo ms Later]" & vbLf & "Value=2000", Ini)
    End Sub

    <Fact>
    Public Sub KillEndsAtOnceWithNothingShownOrPrinted()
        ' KILL alone is expected to end the program with no output.
        Assert.Equal("", Run(Unlock, "KILL"))
    End Sub

    <Fact>
    Public Sub AWrongUnlockStringPrintsNothing()
        Assert.Equal("", Run("UNLOCK", Report(), Values(Standard), "dati.mdb", "NULL", "hp1", "1"))
    End Sub

    <Fact>
    Public Sub TheSettingsSectionIsTheReportFileNamePlusThePrinter()
        ' Only the name after the last backslash, followed by the upper-cased printer, is expected
        ' to name the section; Start sets MONO_IOMAP so that Mono accepts the backslash path.
        Run(Unlock, Folder & "\fattura.rpt", Values(Standard), "dati.mdb", "NULL", "hp1", "1")
        Assert.Contains("[fattura.rptHP1]" & vbLf & "PaperSource=7", Ini)
    End Sub

End Class
