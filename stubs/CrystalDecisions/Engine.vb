' Stand-in for the report engine, not the real one. A report file is a small XML template (see
' README.md); one plain-text rendering of it serves the viewer, the printer and the PDF export.
Imports System.ComponentModel
Imports System.IO
Imports System.Text
Imports System.Xml
Imports CrystalDecisions.Shared

Namespace CrystalDecisions.CrystalReports.Engine

    Public Class ReportDocument
        Inherits Component

        Public ReadOnly Property Database As New Database()
        Public ReadOnly Property ReportDefinition As New ReportDefinition()
        Public ReadOnly Property DataDefinition As New DataDefinition()
        Public ReadOnly Property PrintOptions As New PrintOptions()
        Public ReadOnly Property FormatEngine As New FormatEngine()
        Public ReadOnly Property ExportOptions As New ExportOptions()

        ''' <summary>Reads the template; a missing or malformed file throws.</summary>
        Public Sub Load(ByVal filename As String)
            ' Unlike the real engine, which opens .rpt report files, this stub parses an XML
            ' template, and its tables, text objects, formula fields and pictures come only from
            ' the child elements.
            Dim template As New XmlDocument()
            template.Load(filename)
            If template.DocumentElement.Name <> "report" Then Throw New XmlException("Not a report template: " & filename)
            FormatEngine.Pages = If(template.DocumentElement.HasAttribute("pages"), CInt(template.DocumentElement.GetAttribute("pages")), 1)
            For Each part As XmlElement In template.DocumentElement.SelectNodes("*")
                Dim name = part.GetAttribute("name")
                Select Case part.Name
                    Case "table"
                        Database.Tables.Add(New Table(name))
                    Case "text"
                        Dim text As New TextObject With {.Text = part.InnerText}
                        Place(part, text, Function() text.Text)
                    Case "formula"
                        Dim formula As New FormulaFieldDefinition With {.Name = name}
                        DataDefinition.FormulaFields.Add(formula)
                        Place(part, New ReportObject(), Function() formula.Text)
                    Case "picture"
                        Dim table = part.GetAttribute("table")
                        Place(part, New ReportObject(), Function() Database.Tables(table).ByteCount() & " bytes")
                End Select
            Next
        End Sub

        Private Sub Place(ByVal part As XmlElement, ByVal item As ReportObject, ByVal content As Func(Of String))
            item.Name = part.GetAttribute("name")
            item.Left = CInt("0" & part.GetAttribute("left"))
            item.Top = CInt("0" & part.GetAttribute("top"))
            item.Content = content
            ReportDefinition.ReportObjects.Add(item)
        End Sub

        ''' <summary>The stand-in renders anew at each use, so there is nothing to refresh.</summary>
        Public Sub Refresh()
        End Sub

        ''' <summary>A line for each object that is not suppressed, in template order.</summary>
        Friend Function Render() As List(Of String)
            Dim lines As New List(Of String)
            For Each item In ReportDefinition.ReportObjects
                If Not item.ObjectFormat.EnableSuppress Then lines.Add(String.Format("{0} ({1},{2}): {3}", item.Name, item.Left, item.Top, item.Content()))
            Next
            Return lines
        End Function

        ''' <summary>The stand-in printer writes each job to standard output.</summary>
        Public Sub PrintToPrinter(ByVal nCopies As Integer, ByVal collated As Boolean, ByVal startPageN As Integer, ByVal endPageN As Integer)
            ' Unlike the real method, which sends the job to a printer, this stub writes only a
            ' header line and the text rendering to standard output.
            Dim m = PrintOptions.Margins
            Console.WriteLine("PRINT printer={0} papersource={1} margins={2},{3},{4},{5} copies={6} pages={7}-{8}",
                              PrintOptions.PrinterName, PrintOptions.PaperSource, m.topMargin, m.bottomMargin, m.leftMargin, m.rightMargin, nCopies, startPageN, endPageN)
            Render().ForEach(AddressOf Console.WriteLine)
        End Sub

        ''' <summary>Writes a PDF with one A4 page for each report page, each holding the rendering.</summary>
        Public Sub Export()
            ' The real Export follows ExportFormatType and ExportDestinationType; this stub
            ' ignores both and always writes a text-only PDF to the DiskFileName of the
            ' destination options.
            Dim m = PrintOptions.Margins
            Dim text As New StringBuilder(String.Format("BT /F1 10 Tf 12 TL {0} {1} Td", m.leftMargin \ 20, 830 - m.topMargin \ 20))
            For Each line In Render()
                text.Append(" (" & line.Replace("\", "\\").Replace("(", "\(").Replace(")", "\)") & ") Tj T*")
            Next
            text.Append(" ET")
            Dim pdf As New StringBuilder("%PDF-1.4" & vbLf)
            Dim offsets As New List(Of Integer)
            Dim add = Sub(body As String)
                          offsets.Add(pdf.Length)
                          pdf.Append(offsets.Count & " 0 obj" & vbLf & body & vbLf & "endobj" & vbLf)
                      End Sub
            Dim kids = Enumerable.Range(0, FormatEngine.Pages).Select(Function(i) (4 + 2 * i) & " 0 R")
            add("<< /Type /Catalog /Pages 2 0 R >>")
            add("<< /Type /Pages /Kids [" & String.Join(" ", kids) & "] /Count " & FormatEngine.Pages & " >>")
            add("<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica >>")
            For i = 1 To FormatEngine.Pages
                add("<< /Type /Page /Parent 2 0 R /MediaBox [0 0 595 842] /Contents " & offsets.Count + 2 & " 0 R /Resources << /Font << /F1 3 0 R >> >> >>")
                add("<< /Length " & text.Length & " >>" & vbLf & "stream" & vbLf & text.ToString() & vbLf & "endstream")
            Next
            Dim xref = pdf.Length
            pdf.Append("xref" & vbLf & "0 " & offsets.Count + 1 & vbLf & "0000000000 65535 f " & vbLf)
            offsets.ForEach(Sub(o) pdf.Append(o.ToString("D10") & " 00000 n " & vbLf))
            pdf.Append("trailer" & vbLf & "<< /Size " & offsets.Count + 1 & " /Root 1 0 R >>" & vbLf & "startxref" & vbLf & xref & vbLf & "%%EOF" & vbLf)
            File.WriteAllText(CType(ExportOptions.DestinationOptions, DiskFileDestinationOptions).DiskFileName, pdf.ToString(), Encoding.GetEncoding(28591))
        End Sub

    End Class

    ''' <summary>A part of the report found by its name.</summary>
    Public MustInherit Class ReportPart
        Friend Name As String
    End Class

    ''' <summary>Parts found by name; an unknown name throws.</summary>
    Public Class NamedList(Of T As ReportPart)
        Inherits List(Of T)

        Default Public Overloads ReadOnly Property Item(ByVal name As String) As T
            Get
                Return Me.First(Function(part) part.Name = name)
            End Get
        End Property
    End Class

    Public Class Database
        Public ReadOnly Property Tables As New Tables()
    End Class

    Public Class Tables
        Inherits NamedList(Of Table)
    End Class

    Public Class Table
        Inherits ReportPart

        Public ReadOnly Property LogOnInfo As New TableLogOnInfo()

        Friend Sub New(ByVal name As String)
            Me.Name = name
            LogOnInfo.TableName = name
        End Sub

        Public Sub ApplyLogOnInfo(ByVal logOnInfo As TableLogOnInfo)
            _LogOnInfo = logOnInfo
        End Sub

        Private Data As Object

        Public Sub SetDataSource(ByVal dataSet As Object)
            Data = dataSet
        End Sub

        ''' <summary>The size of the picture that the table feeds: the bytes in its data's first row and column.</summary>
        Friend Function ByteCount() As Integer
            Dim rows = TryCast(Data, System.Data.DataTable)
            Return If(rows Is Nothing OrElse rows.Rows.Count = 0, 0, CType(rows.Rows(0)(0), Byte()).Length)
        End Function
    End Class

    Public Class ReportDefinition
        Public ReadOnly Property ReportObjects As New NamedList(Of ReportObject)()
    End Class

    Public Class ReportObject
        Inherits ReportPart

        Public Property Left As Integer
        Public Property Top As Integer
        Public ReadOnly Property ObjectFormat As New ObjectFormat()
        Friend Content As Func(Of String)
    End Class

    Public Class TextObject
        Inherits ReportObject

        Public Property Text As String
    End Class

    Public Class ObjectFormat
        Public Property EnableSuppress As Boolean
    End Class

    Public Class DataDefinition
        Public ReadOnly Property FormulaFields As New NamedList(Of FormulaFieldDefinition)()
    End Class

    Public Class FormulaFieldDefinition
        Inherits ReportPart

        Public Property Text As String
    End Class

    Public Class PrintOptions
        Public Property PaperSource As Integer
        Public Property PrinterName As String
        Friend Margins As PageMargins

        Public Sub ApplyPageMargins(ByVal margins As PageMargins)
            Me.Margins = margins
        End Sub
    End Class

    Public Class FormatEngine
        Friend Pages As Integer

        Public Function GetLastPageNumber(ByVal reqContext As ReportPageRequestContext) As Integer
            ' The real method formats the report to find its last page; this stub ignores the
            ' request context and returns the template's pages attribute, or 1 when it is absent.
            Return Pages
        End Function
    End Class

End Namespace
