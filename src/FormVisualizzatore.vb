Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Xml


Public Class FormVisualizzatore

    ''' <summary>
    ''' The report opened by ConfigureCrystalReports, or by TimerKill_Tick in preload mode; the
    ''' printing, export, XML and login code all work on this one instance.
    ''' </summary>
    Dim CustomerReport As ReportDocument

    ''' <summary>
    ''' Filled by Main, one argument per index 0 to 10: 1 report path or PRELOAD/KILL, 2 XML path, 3
    ''' database path, 4 PDF export path, 5 printer name, 6 copies, and 7 to 10 the top, bottom,
    ''' left and right margins in mm. NULL or empty in 4 and 5 means unused.
    ''' </summary>
    Public Argomenti(10) As String 'Controllo di Inserimento
    Dim NumSetFocus As Integer

    Private Sub SetImage(ByVal NomeFile As String)
        ' The file's bytes go, as a one-row table, to the report's Image table, which feeds the picture.
        Dim Immagine As New DataTable
        Immagine.Columns.Add("Image", GetType(Byte()))
        Immagine.Rows.Add(GetImageData(NomeFile))
        ' SetDataSource replaces the table's data on each call, so when several XML entries are
        ' images, the last one read is the one the report shows.
        Me.CustomerReport.Database.Tables("Image").SetDataSource(Immagine)
    End Sub

    Private Function GetImageData(ByVal fileName As String) As Byte()

        Dim returnValue() As Byte
        Try
            Dim fStream As New IO.FileStream(fileName, IO.FileMode.Open, IO.FileAccess.Read)
            Dim bReader As New IO.BinaryReader(fStream)
            ' Reads the whole file in one call, so its length must fit in an Int32. On any error
            ' the message is shown and returnValue is returned still unset.
            returnValue = bReader.ReadBytes(Convert.ToInt32(bReader.BaseStream.Length))
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("Problema Nel caricamento del Logo. Errore:" & ex.Message, "DUE")
        End Try
        Return returnValue
    End Function

    Private Sub FormVisualizzatore_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim CFG As String

        Dim arrCFG As Object
        Dim PaperSource As String
        Dim PrintOnePageAtTime As String
        Dim i As Integer
        Dim PageNumber As Integer
        Dim xPage As Integer

        Try
            Dim PrintPageMarginSettings As PageMargins
            Me.NumSetFocus = 0

            ' Preload runs stop here; TimerKill_Tick loads the blank report for them instead.
            If Argomenti(1) = "PRELOAD" Then
                Exit Sub
            End If
            PaperSource = ""

            ' The INI section is the last path segment plus the upper-cased printer, e.g.
            ' C:\rep\fattura.rpt with printer hp gives section fattura.rptHP; a path without a
            ' backslash gives PrintOptions:HP.
            If InStr(Argomenti(1), "\") > 0 Then
                arrCFG = Split(Argomenti(1), "\")
                CFG = arrCFG(UBound(arrCFG))
            Else
                CFG = "PrintOptions:"
            End If


            If UCase(Argomenti(5)) <> "NULL" And Argomenti(5) <> "" Then
                CFG = CFG & UCase(Argomenti(5))
            End If


            ' A missing or empty PaperSource key is seeded with 7 and written back, so a report
            ' and printer pair gains its INI section on first use.
            If ReadINI(System.AppDomain.CurrentDomain.BaseDirectory & "\ShowReport90.ini", CFG, "PaperSource") = "" Then
                PaperSource = 7
                WriteINI(System.AppDomain.CurrentDomain.BaseDirectory & "\ShowReport90.ini", CFG, "PaperSource", PaperSource)
            Else
                PaperSource = ReadINI(System.AppDomain.CurrentDomain.BaseDirectory & "\ShowReport90.ini", CFG, "PaperSource")
            End If

            PrintOnePageAtTime = ReadINI(System.AppDomain.CurrentDomain.BaseDirectory & "\ShowReport90.ini", CFG, "PrintOnePageAtTime")

            ' Seeded the same way with 0. Any other number later switches to page-by-page
            ' printing, and a non-numeric value fails the comparison below and is reported by the
            ' outer Catch.
            If PrintOnePageAtTime = "" Then
                PrintOnePageAtTime = 0
                WriteINI(System.AppDomain.CurrentDomain.BaseDirectory & "\ShowReport90.ini", CFG, "PrintOnePageAtTime", PrintOnePageAtTime)
            End If


            ' Showing, printing and exporting follow only a True result; False shows an error and
            ' exits the application.
            If ConfigureCrystalReports(Me.Argomenti(1), Me.Argomenti(2), Me.Argomenti(3)) = True Then

                ' Margins count only when all four arguments are numeric. Each is converted from
                ' mm to twips, e.g. 10 mm gives 1440 * 10 / 25.4 = 566.9, rounded to 567.
                If IsNumeric(Me.Argomenti(7)) And IsNumeric(Me.Argomenti(8)) And IsNumeric(Me.Argomenti(9)) And IsNumeric(Me.Argomenti(10)) Then

                    PrintPageMarginSettings = New PageMargins

                    If CDbl(Me.Argomenti(7)) >= 0 Then
                        PrintPageMarginSettings.topMargin = CInt(1440 * CDbl(Me.Argomenti(7)) / 25.4) 'Convert mm into twips (the unit of PageMargins object)
                    End If
                    If CDbl(Me.Argomenti(8)) >= 0 Then
                        PrintPageMarginSettings.bottomMargin = CInt(1440 * CDbl(Me.Argomenti(8)) / 25.4) 'Convert mm into twips (the unit of PageMargins object)
                    End If
                    If CDbl(Me.Argomenti(9)) >= 0 Then
                        PrintPageMarginSettings.leftMargin = CInt(1440 * CDbl(Me.Argomenti(9)) / 25.4) 'Convert mm into twips (the unit of PageMargins object)
                    End If
                    If CDbl(Me.Argomenti(10)) >= 0 Then
                        PrintPageMarginSettings.rightMargin = CInt(1440 * CDbl(Me.Argomenti(10)) / 25.4) 'Convert mm into twips (the unit of PageMargins object)
                    End If

                    ' The margins are applied only when none is negative, so one negative argument
                    ' leaves the report's own margins in place; Refresh makes the report use the
                    ' new ones.
                    If CDbl(Me.Argomenti(7)) >= 0 And CDbl(Me.Argomenti(8)) >= 0 And CDbl(Me.Argomenti(9)) >= 0 And CDbl(Me.Argomenti(10)) >= 0 Then
                        Me.CustomerReport.PrintOptions.ApplyPageMargins(PrintPageMarginSettings)
                        Me.CustomerReport.Refresh()
                    End If

                End If

                Me.myCrystalReportViewer.RefreshReport()

                Me.myCrystalReportViewer.Visible = True


                'SE IMPOSTATO IL CASSETTO
                If PaperSource <> "" Then
                    ' The INI string is converted implicitly to the report's paper source setting,
                    ' so a non-numeric value throws and ends in the outer Catch.
                    Me.CustomerReport.PrintOptions.PaperSource = PaperSource
                End If

                ' A printer name means printing. With PrintOnePageAtTime 0 the whole report goes
                ' out once with Argomenti(6) copies, or 1 copy if that is not numeric; start and
                ' end page 0 mean all pages.
                If UCase(Argomenti(5)) <> "NULL" And Argomenti(5) <> "" Then
                    With Me.CustomerReport.PrintOptions
                        .PrinterName = Argomenti(5)
                    End With
                    If PrintOnePageAtTime = 0 Then
                        If IsNumeric(Argomenti(6)) Then
                            Me.CustomerReport.PrintToPrinter(Argomenti(6), False, 0, 0)
                        Else
                            Me.CustomerReport.PrintToPrinter(1, False, 0, 0)
                        End If
                    Else
                        ' Otherwise each page is its own job, repeated once per copy, so 2 pages
                        ' and 3 copies print page 1 three times, then page 2 three times.
                        xPage = Me.CustomerReport.FormatEngine.GetLastPageNumber(New CrystalDecisions.Shared.ReportPageRequestContext)

                        For PageNumber = 1 To xPage
                            If IsNumeric(Argomenti(6)) Then
                                For i = 1 To Argomenti(6)
                                    Me.CustomerReport.PrintToPrinter(1, False, PageNumber, PageNumber)
                                Next
                            Else
                                Me.CustomerReport.PrintToPrinter(1, False, PageNumber, PageNumber)
                            End If

                        Next
                    End If

                    Dispose()
                End If
                ' An export path writes the whole report as a PDF file to exactly that path.
                If UCase(Argomenti(4)) <> "NULL" And Argomenti(4) <> "" Then
                    Dim DiskOpts As New CrystalDecisions.Shared.DiskFileDestinationOptions
                    With DiskOpts
                        .DiskFileName = Argomenti(4)
                    End With

                    With Me.CustomerReport.ExportOptions
                        .DestinationOptions = DiskOpts
                        .ExportDestinationType = CrystalDecisions.Shared.ExportDestinationType.DiskFile
                        .ExportFormatType = CrystalDecisions.Shared.ExportFormatType.PortableDocFormat
                    End With
                    Me.CustomerReport.Export()
                    Dispose()
                End If
            Else 'ReportError
                MsgBox("Errore nel caricamento del report. Procedura Interrotta.", MsgBoxStyle.Critical, "Visualizzatore Report")

                Application.Exit()
            End If
        Catch ex As Exception
            ' Every exception in this method, including INI values that fail to convert, ends here
            ' with one message and an exit.
            MessageBox.Show("Problema Nel caricamento delle impostazioni. Controllare i parametri nel menu Impostazioni. Errore:" & ex.Message, "DUE")
            Application.Exit()
        End Try
    End Sub

    ''' <summary>
    ''' Applies each report element of the XML file to CustomerReport, which must already be loaded.
    ''' NomeCampo names the report object or formula field, and NascondiCampo 1 suppresses it.
    ''' Nonzero x and y move it, isImage 1 loads the file named in ValoreCampo into the Image table,
    ''' and otherwise ValoreCampo becomes its text.
    ''' </summary>
    Public Sub SetParameterFromXML(ByVal Path As String)
        Dim objXML As XmlDocument


        Dim EntriesList As XmlNodeList
        Dim Entry As XmlNode
        Dim NomeCampo As String

        Dim ex As Exception

        objXML = New XmlDocument()

        Try

            ' Keeps spaces and line breaks inside ValoreCampo, which the multi-line branch turns
            ' into chr(10).
            objXML.PreserveWhitespace = True
            objXML.Load(Path)

            EntriesList = objXML.GetElementsByTagName("report")

            For Each Entry In EntriesList

                ' Retrieve entry field values.
                Try

                    ' When an entry fails, for example through a missing child element or an empty
                    ' one with no FirstChild, the inner Catch skips the rest of it. Changes it
                    ' made before the failure stay, and the next entry still runs.
                    NomeCampo = Entry.Item("NomeCampo").FirstChild.Value
                    If Entry.Item("NascondiCampo").FirstChild.Value = "1" Then

                        Me.CustomerReport.ReportDefinition.ReportObjects.Item(NomeCampo).ObjectFormat.EnableSuppress = True

                    End If

                    ' The value is converted implicitly to the object's Left; "0" means keep the
                    ' designed position, so x and y cannot move an object to exactly 0.
                    If Not Entry.Item("x").FirstChild.Value = "0" Then
                        Me.CustomerReport.ReportDefinition.ReportObjects.Item(NomeCampo).Left = Entry.Item("x").FirstChild.Value
                    End If

                    If Not Entry.Item("y").FirstChild.Value = "0" Then
                        Me.CustomerReport.ReportDefinition.ReportObjects.Item(NomeCampo).Top = Entry.Item("y").FirstChild.Value
                    End If

                    If Entry.Item("isImage").FirstChild.Value = "1" Then

                        SetImage(Entry.Item("ValoreCampo").FirstChild.Value)


                    Else

                        If Not Entry.Item("isMultiLine").FirstChild.Value = "1" Then

                            ' Single-line values need the object to be a TextObject; for any other
                            ' kind the cast throws and the entry is skipped.
                            CType(Me.CustomerReport.ReportDefinition.ReportObjects.Item(NomeCampo), TextObject).Text = " "
                            CType(Me.CustomerReport.ReportDefinition.ReportObjects.Item(NomeCampo), TextObject).Text = Entry.Item("ValoreCampo").FirstChild.Value

                        Else

                            ' Builds a Crystal string literal: quotes are doubled and CR LF
                            ' becomes a concatenated chr(10), e.g. a'b, line break, c gives 'a''b'
                            ' + chr(10) + 'c'.
                            Me.CustomerReport.DataDefinition.FormulaFields(NomeCampo).Text = "'" + Entry.Item("ValoreCampo").FirstChild.Value.Replace("'", "''").Replace(Chr(13) & Chr(10), "' + chr(10) + '") + "'"

                        End If

                    End If

                Catch ex

                End Try

            Next
        Catch ex
            ' An XML file that can't be read fails the whole report.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Loads the .rpt, logs its tables on, applies the XML and binds the viewer, in that order. The
    ''' result is set to True up front, so it turns False only when one of these steps throws.
    ''' </summary>
    Private Function ConfigureCrystalReports(ByVal reportPath As String, ByVal pathXML As String, ByVal PathDatabase As String) As Boolean
        Try
            ConfigureCrystalReports = True

            ' Login is applied before the XML fields are set. The viewer stays hidden until
            ' FormVisualizzatore_Load has applied margins and shows it.
            Me.CustomerReport = New CrystalDecisions.CrystalReports.Engine.ReportDocument()
            Me.CustomerReport.Load(reportPath)

            If DoCRLogin(Me.CustomerReport, PathDatabase) = False Then
                MsgBox("Operazione di Accesso ai Dati non valida.", MsgBoxStyle.Critical, "Visualizzatore Report")
                ' Dispose ends the process here, before the function can return to
                ' FormVisualizzatore_Load.
                Dispose()
                Exit Function
            End If

            Me.SetParameterFromXML(pathXML)

            Me.myCrystalReportViewer.Visible = False

            Me.myCrystalReportViewer.ReportSource = CustomerReport
            Me.myCrystalReportViewer.RefreshReport() 'lancia crystal report viewer


        Catch ex As Exception
            ConfigureCrystalReports = False
        End Try
    End Function

    ''' <summary>
    ''' DataBasePath serves as both server and database name, with an empty password and no user.
    ''' Returns what ApplyInfo returns; if setting up throws, it asks the application to exit and
    ''' returns False.
    ''' </summary>
    Public Function DoCRLogin(ByRef oRpt As CrystalDecisions.CrystalReports.Engine.ReportDocument, ByVal DataBasePath As String) As Boolean

        Dim rptLogin As New ApplyCRLogin()
        Dim bOK As Boolean

        Try
            rptLogin.dbName = DataBasePath
            rptLogin.passWord = ""
            rptLogin.serverName = DataBasePath
            rptLogin.userID = Nothing

            bOK = rptLogin.ApplyInfo(oRpt)


        Catch ex As Exception
            Application.Exit()
        End Try

        rptLogin = Nothing
        Return bOK
    End Function

    ''' <summary>
    ''' Runs once, since it disables itself first. In preload mode it loads vuoto.rpt from the
    ''' executable's folder into the viewer and hides the form; in other modes it only stops the
    ''' timer, and errors are ignored.
    ''' </summary>
    Private Sub TimerKill_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerKill.Tick
        TimerKill.Enabled = False
        Try
            If Me.Argomenti(1) = "PRELOAD" Then


                Me.CustomerReport = New CrystalDecisions.CrystalReports.Engine.ReportDocument()
                Me.CustomerReport.Load(System.AppDomain.CurrentDomain.BaseDirectory & "vuoto.rpt")

                Me.myCrystalReportViewer.ReportSource = CustomerReport

                Me.Visible = False

            End If
        Catch ex As Exception

        End Try
    End Sub


    Private Sub myCrystalReportViewer_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles myCrystalReportViewer.Load
        Me.myCrystalReportViewer.ShowRefreshButton = False
    End Sub

    ''' <summary>
    ''' One set of connection values that ApplyInfo copies onto every database table of a report.
    ''' </summary>
    Public Class ApplyCRLogin
        Public dbName As String
        Public serverName As String
        Public userID As String
        Public passWord As String

        Public Function ApplyInfo(ByRef _oRpt As CrystalDecisions.CrystalReports.Engine.ReportDocument) As Boolean

            Dim de As Database
            Dim reportTables As Tables
            Dim aTable As Table
            Dim logonInfo As TableLogOnInfo
            Dim connInfo As ConnectionInfo
            Dim bOK As Boolean

            Try
                de = _oRpt.Database
                reportTables = de.Tables

                connInfo = New ConnectionInfo()

                bOK = True

                connInfo.DatabaseName = dbName
                connInfo.ServerName = serverName
                connInfo.UserID = userID
                connInfo.Password = passWord

                ' All tables share one ConnectionInfo instance. An exception partway leaves the
                ' earlier tables logged on and returns False.
                For Each aTable In reportTables
                    logonInfo = aTable.LogOnInfo
                    ' The Image table is left alone because its rows come from SetImage's
                    ' in-memory DataTable, not from the database.
                    If logonInfo.TableName <> "Image" Then
                        logonInfo.ConnectionInfo = connInfo
                        aTable.ApplyLogOnInfo(logonInfo)
                    End If
                Next

            Catch ex As Exception
                bOK = False
            End Try
            Return bOK
        End Function
    End Class


End Class

''' <summary>
''' Entry point. Copies the arguments into a new FormVisualizzatore and acts only when argument 0
''' matches the unlock code, then picks the mode from argument 1. Sleep2 paces the start with waits
''' that keep the message loop running.
''' </summary>
Module StartupModule

    Public Declare Function SetForegroundWindow Lib "user32" (ByVal hWnd As Long) As Long
    Public Declare Function OpenIcon Lib "user32" (ByVal hWnd As Long) As Long
    Private frm As FormVisualizzatore
    Private SemaforoRosso As Boolean ' necessario visto che nel caso in cui la finestra sia invisibile, nn lanciare consecutivamente crystalreportviewer (-> refreshreport per qualsiasi modifica)

    ''' <summary>
    ''' Milliseconds since system start; Sleep2 polls it.
    ''' </summary>
    Public Declare Function GetTickCount Lib "kernel32" () As Int32

    Public Function Main(ByVal CmdArgs() As String) As Integer
        Dim Contatore As Integer
        Dim Rit1 As Boolean

        Dim ms_sem As Long
        Dim ms_msg As Long


        frm = New FormVisualizzatore

        ' Each argument keeps its index; Argomenti has slots 0 to 10.
        For Contatore = 0 To UBound(CmdArgs)
            frm.Argomenti(Contatore) = CmdArgs(Contatore)
        Next

        Try
            ' Every other branch sits inside this check, so a non-matching first argument does
            ' nothing and Main returns 0.
            If CmdArgs(0) = "UNLOCK-CODE-PLACEHOLDER" Then 'Password Sblocco Programma

                Rit1 = False


                If CmdArgs(1) <> "PRELOAD" And CmdArgs(1) <> "KILL" Then

                    ' Viewer mode is when neither a printer (argument 5) nor an export path
                    ' (argument 4) is given.
                    If (CmdArgs(5) = "" Or CmdArgs(5) = "NULL") And (CmdArgs(4) = "" Or CmdArgs(4) = "NULL") Then

                        ' With the semaphore file present, the wait before showing comes from the
                        ' INI, is seeded with 1400 ms, and is never shorter than that.
                        If System.IO.File.Exists(System.AppDomain.CurrentDomain.BaseDirectory & "\ShowReport90.sem") Then

                            If ReadINI(System.AppDomain.CurrentDomain.BaseDirectory & "\ShowReport90.ini", "Delay Semaforo ms Before", "Value") = "" Then
                                ms_sem = 1400
                                WriteINI(System.AppDomain.CurrentDomain.BaseDirectory & "\ShowReport90.ini", "Delay Semaforo ms Before", "Value", CStr(ms_sem))
                            Else
                                ms_sem = ReadINI(System.AppDomain.CurrentDomain.BaseDirectory & "\ShowReport90.ini", "Delay Semaforo ms Before", "Value")
                                ' A stored value below the minimum is raised and written back,
                                ' e.g. 500 becomes 1400 in the INI too.
                                If ms_sem < 1400 Then
                                    ms_sem = 1400
                                    WriteINI(System.AppDomain.CurrentDomain.BaseDirectory & "\ShowReport90.ini", "Delay Semaforo ms Before", "Value", CStr(ms_sem))
                                End If
                            End If

                            Rit1 = Sleep2(ms_sem)

                        Else
                            Rit1 = Sleep2(1400)
                        End If 'Semaforo?

                        frm.Show()

                        ' After Show, the Later delay passes (seeded with 2000 ms, no minimum) and
                        ' the file is deleted, so the next start waits only the fixed 1400 ms
                        ' unless the file is created again.
                        If System.IO.File.Exists(System.AppDomain.CurrentDomain.BaseDirectory & "\ShowReport90.sem") Then
                            If ReadINI(System.AppDomain.CurrentDomain.BaseDirectory & "\ShowReport90.ini", "Delay Semaforo ms Later", "Value") = "" Then
                                ms_msg = 2000
                                WriteINI(System.AppDomain.CurrentDomain.BaseDirectory & "\ShowReport90.ini", "Delay Semaforo ms Later", "Value", ms_msg)
                            Else
                                ms_msg = ReadINI(System.AppDomain.CurrentDomain.BaseDirectory & "\ShowReport90.ini", "Delay Semaforo ms Later", "Value")
                            End If
                            Rit1 = Sleep2(ms_msg)
                            Kill(System.AppDomain.CurrentDomain.BaseDirectory & "\ShowReport90.sem")
                        End If ' Semaforo?
                    Else
                        ' Print and export runs stay minimized and off the taskbar. Show runs
                        ' FormVisualizzatore_Load at once, and FormVisualizzatore_Load ends the
                        ' process through Dispose.
                        frm.WindowState = FormWindowState.Minimized
                        frm.ShowInTaskbar = False
                        frm.Show()
                    End If 'Se Si vuole la finestra di Visualizzazione

                ElseIf CmdArgs(1) = "KILL" Then

                    End

                Else
                    frm.WindowState = FormWindowState.Minimized
                    frm.ShowInTaskbar = False
                    ' Show keeps the hidden preload window alive until the process ends: a ShowDialog
                    ' returns once TimerKill hides the window, and the process ends with it under Mono.
                    frm.Show()
                End If
            End If



        Catch

        End Try
        frm = Nothing

        Return 0
    End Function

    ''' <summary>
    ''' Waits millisecondi by polling GetTickCount. Sleep(0) yields the thread and DoEvents lets the
    ''' shown form keep handling events. Returns True once the time has passed, False if anything
    ''' throws.
    ''' </summary>
    Public Function Sleep2(ByVal millisecondi As Long) As Boolean
        Try
            Dim t As Long
            t = GetTickCount()
            While GetTickCount() < t + millisecondi
                System.Threading.Thread.Sleep(0)
                Application.DoEvents()
            End While
            Sleep2 = True
        Catch
        End Try
    End Function
End Module


''' <summary>
''' Wrappers over the Win32 ANSI INI-file functions used for ShowReport90.ini.
''' </summary>
Module Modulo

    Private Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal AppName As String, ByVal KeyName As String, ByVal keydefault As String, ByVal Filename As String) As Integer
    Private Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal AppName As String, ByVal KeyName As String, ByVal keydefault As String, ByVal ReturnedString As String, ByVal RSSize As Integer, ByVal Filename As String) As Integer

    Public Sub WriteINI(ByRef IniFile As String, ByRef iniSection As String, _
                        ByRef iniKey As String, ByRef iniValue As String)

        ' Creates the file, section or key as needed and overwrites an existing value; the result
        ' of the call is ignored.
        WritePrivateProfileString(iniSection, iniKey, iniValue, IniFile)

    End Sub


    Public Function ReadINI(ByRef IniFile As String, ByRef iniSection As String, ByRef iniKey As String) As String
        Dim retVal As Integer
        Dim tempStr As String

        ' GetPrivateProfileString copies the value into this padded buffer and returns how many
        ' characters it copied, and Left$ cuts the buffer to that count.
        tempStr = Space$(65535)
        retVal = Len(tempStr)
        retVal = GetPrivateProfileString(iniSection, iniKey, "", tempStr, retVal, IniFile)

        ' A missing key yields the default and a count of 0, so a missing key and an empty value
        ' read the same; callers treat both as unset and seed a default.
        If retVal > 0 Then
            ReadINI = Left$(tempStr, retVal)
        Else
            ReadINI = ""
        End If

    End Function

End Module
