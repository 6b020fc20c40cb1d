''' <summary>
''' The invoice report that frMain exports for each invoice.
''' </summary>
Public Class crInvoice
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass
End Class
