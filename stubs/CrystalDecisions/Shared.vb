' Stand-in for the report engine's shared types: only what showReport90 uses.

Namespace CrystalDecisions.Shared

    ''' <summary>Page margins in twips.</summary>
    Public Structure PageMargins
        Public topMargin, bottomMargin, leftMargin, rightMargin As Integer
    End Structure

    Public Class ConnectionInfo
        Public Property DatabaseName As String
        Public Property ServerName As String
        Public Property UserID As String
        Public Property Password As String
    End Class

    Public Class TableLogOnInfo
        Public Property TableName As String
        Public Property ConnectionInfo As New ConnectionInfo()
    End Class

    Public Class RequestContext
    End Class

    Public Class ReportPageRequestContext
        Inherits RequestContext
    End Class

    Public Class DiskFileDestinationOptions
        Public Property DiskFileName As String
    End Class

    Public Enum ExportDestinationType
        DiskFile
    End Enum

    Public Enum ExportFormatType
        ''' <summary>
        ''' The real enum lists many export formats; here PDF is the only one.
        ''' </summary>
        PortableDocFormat
    End Enum

    Public Class ExportOptions
        Public Property DestinationOptions As Object
        Public Property ExportDestinationType As ExportDestinationType
        Public Property ExportFormatType As ExportFormatType
    End Class

End Namespace
