Imports DevExpress.XtraReports.UI

''' <summary>
''' Report design of the transfer-in credit note: the stores and the note's date and number in the
''' report header, a commodity line in the detail band, and the totals, the detail subreport and
''' the signature in the report footer. DraveTro sets and binds every control.
''' </summary>
Public Class RTIPrint4Header
    Inherits XtraReport

    Friend WithEvents ReportHeader As New ReportHeaderBand
    Friend WithEvents CellToStore As New XRTableCell
    Friend WithEvents lblFromStoreName As New XRLabel
    Friend WithEvents lblFromStore As New XRLabel
    Friend WithEvents lblFromTinNo As New XRLabel
    Friend WithEvents lblFromCSTNo As New XRLabel
    Friend WithEvents lblIssueDate As New XRLabel
    Friend WithEvents lblConNote As New XRLabel
    Friend WithEvents Detail As New DetailBand
    Friend WithEvents cellSiNo As New XRTableCell
    Friend WithEvents cellCompanyName As New XRTableCell
    Friend WithEvents cellQuantity As New XRTableCell
    Friend WithEvents cellAmount As New XRTableCell
    Friend WithEvents ReportFooter As New ReportFooterBand
    Friend WithEvents cellTotalQty As New XRTableCell
    Friend WithEvents cellTotAmt As New XRTableCell
    Friend WithEvents XrSubreport1 As New XRSubreport
    Friend WithEvents lblForStoreBrand As New XRLabel

    Public Sub New()
        ReportHeader.Controls.AddRange(New XRControl() {CellToStore, lblFromStoreName, lblFromStore, lblFromTinNo, lblFromCSTNo, lblIssueDate, lblConNote})
        Detail.Controls.AddRange(New XRControl() {cellSiNo, cellCompanyName, cellQuantity, cellAmount})
        ReportFooter.Controls.AddRange(New XRControl() {cellTotalQty, cellTotAmt, XrSubreport1, lblForStoreBrand})
        Bands.AddRange(New Band() {ReportHeader, Detail, ReportFooter})
    End Sub
End Class
