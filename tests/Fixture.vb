Imports CrystalDecisions.Windows.Forms

' The tests share the program's folder, its ShowReport90.ini and ShowReport90.sem: one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Writes the tests' templates and field values, and runs the program as its callers do.</summary>
Module Fixture

    Public ReadOnly Folder As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), "showReport90.Tests")).FullName
    Public ReadOnly ProgramFolder As String = AppDomain.CurrentDomain.BaseDirectory.TrimEnd(IO.Path.DirectorySeparatorChar) & IO.Path.DirectorySeparatorChar
    Public Const Unlock As String = "UNLOCK-CODE-PLACEHOLDER"

    Public Function Write(ByVal name As String, ByVal text As String) As String
        Dim path = IO.Path.Combine(Folder, name)
        IO.File.WriteAllText(path, text)
        Return path
    End Function

    ''' <summary>A template of the given pages: two tables, three text objects, a formula field and a picture.</summary>
    Public Function Report(Optional ByVal pages As Integer = 1) As String
        Return Write("fattura.rpt", "<report pages=""" & pages & """><table name=""Clienti""/><table name=""Image""/>" &
                     "<text name=""Titolo"" left=""720"" top=""360"">Fattura</text><text name=""Cliente"" left=""720"" top=""1080"">Cliente</text>" &
                     "<text name=""Nota"" left=""720"" top=""1440"">Nota</text><formula name=""Indirizzo"" left=""720"" top=""1800""/>" &
                     "<picture name=""Logo"" table=""Image"" left=""7200"" top=""360""/></report>")
    End Function

    ''' <summary>One entry of the field values; Nothing leaves a child out.</summary>
    Public Function Entry(ByVal nome As String, ByVal nascondi As String, ByVal x As String, ByVal y As String, ByVal isImage As String, ByVal valore As String, ByVal isMultiLine As String) As String
        Dim names = {"NomeCampo", "NascondiCampo", "x", "y", "isImage", "ValoreCampo", "isMultiLine"}
        Dim values = {nome, nascondi, x, y, isImage, valore, isMultiLine}
        Return "<report>" & String.Concat(names.Select(Function(n, i) If(values(i) Is Nothing, "", "<" & n & ">" & values(i) & "</" & n & ">"))) & "</report>"
    End Function

    Public Function Values(ByVal ParamArray entries() As String) As String
        Return Write("valori.xml", "<valori>" & String.Concat(entries) & "</valori>")
    End Function

    Public ReadOnly Standard() As String = {
        Entry("Titolo", "0", "0", "0", "0", "Fattura n. 12", "0"),
        Entry("Nota", "1", "0", "0", "0", "-", "0"),
        Entry("Cliente", "0", "1440", "2000", "0", "Rossi &amp; figli", "0"),
        Entry("Indirizzo", "0", "0", "0", "0", "Via dell'Orto 1&#13;&#10;Milano", "1")}

    ''' <summary>A FormVisualizzatore as Main joins it: arguments set, form shown. It is never closed, as its Dispose ends the process.</summary>
    Public Function Show(ByVal ParamArray args() As String) As FormVisualizzatore
        Dim frm As New FormVisualizzatore
        args.CopyTo(frm.Argomenti, 0)
        frm.Show()
        Return frm
    End Function

    Public Function Viewer(ByVal frm As FormVisualizzatore) As CrystalReportViewer
        Return CType(frm.Controls("myCrystalReportViewer"), CrystalReportViewer)
    End Function

    ''' <summary>What the viewer shows.</summary>
    Public Function Shown(ByVal frm As FormVisualizzatore) As String
        Return Viewer(frm).Controls(0).Text
    End Function

    ''' <summary>Starts showReport90.exe under Mono with the program's folder as its own.</summary>
    Public Function Start(ByVal ParamArray args() As String) As Process
        Dim info As New ProcessStartInfo("mono", """" & ProgramFolder & "showReport90.exe"" """ & String.Join(""" """, args) & """") With {
            .UseShellExecute = False, .RedirectStandardOutput = True}
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        Return Process.Start(info)
    End Function

    ''' <summary>Runs the program, which must end by itself, and gives what it printed.</summary>
    Public Function Run(ByVal ParamArray args() As String) As String
        Using program = Start(args)
            Dim output = program.StandardOutput.ReadToEndAsync()
            Dim ended = program.WaitForExit(30000)
            If Not ended Then program.Kill()
            Assert.True(ended, "the program did not end by itself")
            Return output.Result
        End Using
    End Function

    Public Property Ini As String
        Get
            Return If(IO.File.Exists(ProgramFolder & "ShowReport90.ini"), IO.File.ReadAllText(ProgramFolder & "ShowReport90.ini"), "")
        End Get
        Set(ByVal value As String)
            IO.File.WriteAllText(ProgramFolder & "ShowReport90.ini", value)
        End Set
    End Property

End Module
