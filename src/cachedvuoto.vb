' Supplies the vuoto report to a report cache through ICachedReport. CreateReport builds a fresh
' vuoto on each call, and the properties return fixed settings whose setters discard any assigned
' value.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared

<ToolboxBitmap(GetType(ExportOptions), "report.bmp")> Public Class Cachedvuoto
Inherits System.ComponentModel.Component
Implements ICachedReport

    Public Function CreateReport() As ReportDocument Implements ICachedReport.CreateReport

        Dim report As New vuoto
        ' The new report gets this component's Site, so it sits in the same container as this
        ' component.
        report.Site = Site
        Return report

    End Function

    Public Function GetCustomizedCacheKey(ByVal request As RequestContext) As String Implements ICachedReport.GetCustomizedCacheKey

        Return Nothing

    End Function

    ''' <summary>
    ''' Always True; because the setter ignores assignment, the report cannot be made uncacheable.
    ''' </summary>
    Public Property IsCacheable() As Boolean Implements ICachedReport.IsCacheable

        Get
            Return True
        End Get
        Set(ByVal Value As Boolean)
            ' do nothing
        End Set

    End Property

    ''' <summary>
    ''' Always False, whatever is assigned to it.
    ''' </summary>
    Public Property ShareDBLogonInfo() As Boolean Implements ICachedReport.ShareDBLogonInfo
        Get
            Return False
        End Get
        Set(ByVal Value As Boolean)
            ' do nothing
        End Set
    End Property

    Public Property CacheTimeOut() As TimeSpan Implements ICachedReport.CacheTimeOut

        Get
            ' The cache timeout is fixed at the library's default constant.
            Return CachedReportConstants.DEFAULT_TIMEOUT
        End Get
        Set(ByVal Value As TimeSpan)
            ' do nothing
        End Set

    End Property

End Class
