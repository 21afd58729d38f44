Partial Class FormVisualizzatore
    Inherits System.Windows.Forms.Form

#Region " Codice generato da Progettazione Windows Form "

    Public Sub New()
        MyBase.New()

        InitializeComponent()

    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
        If disposing Then End
    End Sub

    Private components As System.ComponentModel.IContainer
    Friend WithEvents TimerKill As System.Windows.Forms.Timer
    Friend WithEvents myCrystalReportViewer As CrystalDecisions.Windows.Forms.CrystalReportViewer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormVisualizzatore))
        Me.myCrystalReportViewer = New CrystalDecisions.Windows.Forms.CrystalReportViewer()
        Me.TimerKill = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'myCrystalReportViewer
        '
        Me.myCrystalReportViewer.ActiveViewIndex = -1
        Me.myCrystalReportViewer.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.myCrystalReportViewer, "myCrystalReportViewer")
        Me.myCrystalReportViewer.Name = "myCrystalReportViewer"
        Me.myCrystalReportViewer.SelectionFormula = ""
        Me.myCrystalReportViewer.ViewTimeSelectionFormula = ""
        '
        'TimerKill
        '
        Me.TimerKill.Enabled = True
        Me.TimerKill.Interval = 2000
        '
        'FormVisualizzatore
        '
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.myCrystalReportViewer)
        Me.Name = "FormVisualizzatore"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
