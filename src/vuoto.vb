Imports CrystalDecisions.CrystalReports.Engine

''' <summary>
''' The empty report that warms up the engine: vuoto.rpt from the program's folder.
''' </summary>
Public Class vuoto
    Inherits ReportDocument

    Public Sub New()
        MyBase.New()
        Load(System.IO.Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory, "vuoto.rpt"))
    End Sub

End Class
