Imports CrystalDecisions.CrystalReports.Engine

Namespace Report

    ''' <summary>
    ''' The printable glucose report BGPrintReport fills: table Images holds the chart, table
    ''' MPDataResult the listing, and the parameters the profile, targets and statistics.
    ''' </summary>
    Public Class BGReport
        Inherits ReportDocument
    End Class

End Namespace
