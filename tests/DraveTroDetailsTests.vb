Imports Xunit

Public Class DraveTroDetailsTests

    <Fact>
    Public Sub CreatePrintGivesTheIssueDetailsLinesAndFixedTotals()
        ' SetUp sets the seed's transfer: store 23 to store 1, number 25, series TI. The cast
        ' fails unless CreatePrint returns an RTIPrint4Details.
        Dim report = CType(SetUp(New DraveTroDetails).CreatePrint(), RTIPrint4Details)

        Assert.Equal("Issue Details On 2017-03-06" & vbCrLf & "Reference Number 2016-17 / 25  Remarks : Returned stock" & vbCrLf &
                     "Issue From : Fennoren Fresh.  Issue To : Head Office", report.CellIssueDetails.Text)
        ' "0.00" is what GetPrecision4FormatFnc returns for 2, so the store's Precision is 2.
        Assert.Equal("0.00", report.Parameters("Precision").Value)
        Dim lines = CType(report.DataSource, DataSet).Tables(report.DataMember)
        Assert.Equal({"1", "2", "3"}, lines.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("SNo"))))
        ' The binding keeps the "Table.Column" form. ReportViewer splits it at the first dot to
        ' pick the row's column.
        Assert.Equal("ProductDetail.BatchDescription", report.CellBarCode.DataBindings(0).DataMember)
        Assert.Equal("85.00", report.cellTotalMRP.Text)
        Assert.Equal("65.75", report.cellTotalPRate.Text)
    End Sub

End Class
