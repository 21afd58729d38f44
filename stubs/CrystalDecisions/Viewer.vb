' Stand-in for the report engine's Windows Forms viewer: it shows the report's plain-text rendering.
Imports System.Windows.Forms
Imports CrystalDecisions.CrystalReports.Engine

Namespace CrystalDecisions.Windows.Forms

    Public Class CrystalReportViewer
        Inherits UserControl

        Private ReadOnly Page As New Label With {.Dock = DockStyle.Fill}

        Public Property ReportSource As Object
        Public Property ActiveViewIndex As Integer
        Public Property SelectionFormula As String
        Public Property ViewTimeSelectionFormula As String
        Public Property ShowRefreshButton As Boolean = True

        Public Sub New()
            Controls.Add(Page)
        End Sub

        Public Sub RefreshReport()
            ' The real viewer also takes other report sources, such as a file path; this stub
            ' accepts only a ReportDocument.
            Page.Text = String.Join(vbCrLf, CType(ReportSource, ReportDocument).Render())
        End Sub

    End Class

End Namespace
