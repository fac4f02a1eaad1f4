' Loads a named print format plugin, fills it with fixed transaction details and shows the report
' it builds in the page's viewer; any failure is written to the page as encoded text.
Imports Fennoren, Fennoren.Shopaid.Interfaces, Fennoren.Web
Imports Microsoft.VisualBasic


Partial Public Class ShowDraveTro
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim p As ITIPrint = Nothing
        Dim errMsg As String = ""
        Try
            p = TIPrintFormatFactory.PlugFormat("DraveTro")
            ViewState("FromStore") = 1
            With p
                .StoreCode = 23
                .TerminalNumber = 1
                .TransactionDate = CDate("2017-03-06 00:00:00.000")
                .TransactionNumber = 25
                .TransactionSeries = "TI"
                .ToStoreCode = 1
                ' If CreatePrint returns something other than an XtraReport, this cast throws and
                ' the catch below shows the message.
                Me.rptViewer.Report = CType(.CreatePrint, DevExpress.XtraReports.UI.XtraReport)
            End With
        Catch ex As Exception
            errMsg = ex.Message
            Response.Write(Server.HtmlEncode(errMsg))
        End Try
    End Sub

End Class
