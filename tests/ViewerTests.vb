Imports CrystalDecisions.CrystalReports.Engine

''' <summary>The jobs that run inside the test process, through FormVisualizzatore as Main joins it.</summary>
Public Class ViewerTests

    <Fact>
    Public Sub ViewShowsTheValuesAndLogsOnEveryTableButImage()
        ' NULL export and NULL printer make this a view job.
        Dim frm = Show(Unlock, Report(), Values(Standard), "/dati/archivio.mdb", "NULL", "NULL")
        Dim text = Shown(frm)
        Assert.Contains("Titolo (720,360): Fattura n. 12", text)
        ' NascondiCampo=1 is expected to suppress Nota.
        Assert.DoesNotContain("Nota", text)
        Assert.Contains("Cliente (1440,2000): Rossi & figli", text)
        ' A multi-line value becomes formula text: each part is quoted, with its quotes doubled,
        ' and the CR LF pair becomes one chr(10).
        Assert.Contains("Indirizzo (720,1800): 'Via dell''Orto 1' + chr(10) + 'Milano'", text)
        Dim tables = CType(Viewer(frm).ReportSource, ReportDocument).Database.Tables
        For Each name In {"Clienti", "Image"}
            Dim connection = tables(name).LogOnInfo.ConnectionInfo
            ' Every table except Image is expected to log on with the database path as both server
            ' and database.
            Assert.Equal(name <> "Image", connection.ServerName = "/dati/archivio.mdb" And connection.DatabaseName = "/dati/archivio.mdb")
        Next
    End Sub

    <Fact>
    Public Sub AnEntryLackingAChildIsSkippedFromThereOn()
        ' The first entry lacks y, so x=1000 is applied, but its later children are skipped: top
        ' stays 360 and the text stays Fattura, while the next entry is still applied in full.
        Dim frm = Show(Unlock, Report(), Values(Entry("Titolo", "0", "1000", Nothing, "0", "Fattura n. 12", "0"), Standard(2)), "dati.mdb", "NULL", "NULL")
        Assert.Contains("Titolo (1000,360): Fattura" & vbCrLf, Shown(frm))
        Assert.Contains("Cliente (1440,2000): Rossi & figli", Shown(frm))
    End Sub

    <Fact>
    Public Sub AnImageEntryFeedsThePictureWithTheFilesBytes()
        Dim image = IO.Path.Combine(Folder, "logo.png")
        ' New Byte(1233) has an upper bound of 1233, so it holds 1234 bytes.
        IO.File.WriteAllBytes(image, New Byte(1233) {})
        Dim frm = Show(Unlock, Report(), Values(Entry("Logo", "0", "0", "0", "1", image, "0")), "dati.mdb", "NULL", "NULL")
        Assert.Contains("Logo (7200,360): 1234 bytes", Shown(frm))
    End Sub

    <Fact>
    Public Sub PreloadLoadsTheEmptyReportAndHidesTheForm()
        ' TimerKill loads BaseDirectory & "vuoto.rpt"; the test domain's BaseDirectory lacks the program's final separator.
        IO.File.Copy(ProgramFolder & "vuoto.rpt", AppDomain.CurrentDomain.BaseDirectory & "vuoto.rpt", True)
        ' The loop below pumps messages for 3 s, so that the timers can load the empty report and
        ' hide the form.
        Dim frm = Show(Unlock, "PRELOAD")
        Dim until = Date.Now.AddMilliseconds(3000)
        While Date.Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
        Dim report = CType(Viewer(frm).ReportSource, ReportDocument)
        Assert.Empty(report.ReportDefinition.ReportObjects)
        ' The empty template has no pages attribute, so the stub counts 1 page.
        Assert.Equal(1, report.FormatEngine.GetLastPageNumber(Nothing))
        Assert.False(frm.Visible)
    End Sub

    <Fact>
    Public Sub CachedvuotoMakesANewVuotoWithItsSiteAtEachCall()
        Dim cached As New Cachedvuoto
        ' Adding the component to a container gives it a Site, which each new vuoto should share.
        Call New ComponentModel.Container().Add(cached)
        Dim first = cached.CreateReport(), second = cached.CreateReport()
        Assert.IsType(Of vuoto)(first)
        Assert.NotSame(first, second)
        Assert.Same(cached.Site, first.Site)
        Assert.Same(cached.Site, second.Site)
    End Sub

End Class
