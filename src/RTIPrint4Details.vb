Imports DevExpress.XtraReports.UI

''' <summary>
''' Report design of the transfer-in details: the issue details in the report header, an item line
''' in the detail band and the item-cost and MRP totals in the report footer, with the parameter
''' Precision. DraveTroDetails sets and binds every control.
''' </summary>
Public Class RTIPrint4Details
    Inherits XtraReport

    Friend WithEvents ReportHeader As New ReportHeaderBand
    Friend WithEvents CellIssueDetails As New XRTableCell
    Friend WithEvents Detail As New DetailBand
    Friend WithEvents cellSNo As New XRTableCell
    Friend WithEvents cellCompName As New XRTableCell
    Friend WithEvents cellMName As New XRTableCell
    Friend WithEvents CellBarCode As New XRTableCell
    Friend WithEvents cellPRate As New XRTableCell
    Friend WithEvents cellMRP As New XRTableCell
    Friend WithEvents ReportFooter As New ReportFooterBand
    Friend WithEvents cellTotalPRate As New XRTableCell
    Friend WithEvents cellTotalMRP As New XRTableCell

    Public Sub New()
        ReportHeader.Controls.AddRange(New XRControl() {CellIssueDetails})
        Detail.Controls.AddRange(New XRControl() {cellSNo, cellCompName, cellMName, CellBarCode, cellPRate, cellMRP})
        ReportFooter.Controls.AddRange(New XRControl() {cellTotalPRate, cellTotalMRP})
        Bands.AddRange(New Band() {ReportHeader, Detail, ReportFooter})
        Parameters.Add(New Parameter With {.Name = "Precision"})
    End Sub
End Class
