' Stand-in for the DevExpress web report controls, which no registry here serves. ReportViewer
' writes the report that it was handed as plain HTML: its bands in order, each control's text, one
' line for each row of the report's table in the detail band, and a subreport in its place.
' ReportToolbar is a plain control that draws nothing. No styling, paging, export or print.
Imports System.Web
Imports System.Web.UI
Imports DevExpress.XtraReports.UI

Namespace Web

    Public Class ReportToolbar
        Inherits Control
    End Class

    Public Class ReportViewer
        Inherits Control

        Public Property Report As XtraReport

        Protected Overrides Sub Render(writer As HtmlTextWriter)
            If Report IsNot Nothing Then Draw(Report, writer)
        End Sub

        Private Shared Sub Draw(report As XtraReport, writer As HtmlTextWriter)
            For Each band In report.Bands
                If TypeOf band Is DetailBand Then
                    For Each row As DataRow In CType(report.DataSource, DataSet).Tables(report.DataMember).Rows
                        DrawLine(band, row, writer)
                    Next
                Else
                    DrawLine(band, Nothing, writer)
                End If
            Next
        End Sub

        Private Shared Sub DrawLine(band As Band, row As DataRow, writer As HtmlTextWriter)
            writer.Write("<div>")
            For Each control In band.Controls
                If TypeOf control Is XRSubreport Then
                    Dim source = CType(control, XRSubreport).ReportSource
                    If source IsNot Nothing Then Draw(source, writer)
                    Continue For
                End If
                Dim text = control.Text
                For Each binding In control.DataBindings
                    If row IsNot Nothing AndAlso binding.PropertyName = "Text" Then
                        text = Convert.ToString(row(binding.DataMember.Substring(binding.DataMember.IndexOf("."c) + 1)))
                    End If
                Next
                writer.Write("<span>" & HttpUtility.HtmlEncode(text).Replace(vbCrLf, vbLf).Replace(vbLf, "<br>") & "</span> ")
            Next
            writer.Write("</div>")
        End Sub
    End Class

End Namespace
