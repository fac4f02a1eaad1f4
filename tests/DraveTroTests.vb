Imports Fennoren.Web
Imports Xunit

Public Class DraveTroTests

    <Fact>
    Public Sub PlugFormatPrintsTheSeededCreditNote()
        ' PlugFormat finds "DraveTro" by name in Fennoren.TI.Transaction of the factory's
        ' assembly, so this goes through the same path as a caller naming the format.
        Dim report = CType(SetUp(TIPrintFormatFactory.PlugFormat("DraveTro")).CreatePrint(), RTIPrint4Header)
        ' Some expected line breaks are vbCrLf and others Environment.NewLine. The texts are
        ' compared exactly, so each kind must stay in its place.
        Dim nl = Environment.NewLine

        Assert.Equal("Head Office" & vbCrLf & "1 Main Street" & vbCrLf & "Kochi - 682001" & vbCrLf & "TIN Number : TIN0100001" & nl, report.CellToStore.Text)
        Assert.Equal("Fennoren Fresh", report.lblFromStoreName.Text)
        Assert.Equal("12 Market Road" & vbCrLf & "Near Bus Stand" & vbCrLf & "Phone : 0471 2345678" & nl & "Trivandrum - 695001", report.lblFromStore.Text)
        Assert.Equal("TIN Number : TIN2300001", report.lblFromTinNo.Text)
        Assert.Equal("CST Number : CST2300001", report.lblFromCSTNo.Text)
        Assert.Equal("2017-03-06", report.lblIssueDate.Text)
        Assert.Equal("2016-17 / 25", report.lblConNote.Text)

        Dim lines = CType(report.DataSource, DataSet).Tables(report.DataMember)
        Assert.Equal("ProductDetail", lines.TableName)
        ' The rows must hold SiNo values that convert to Integer, in the order 1, 2, 3.
        Assert.Equal({1, 2, 3}, lines.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("SiNo"))))
        Assert.Equal("ProductDetail.SiNo", report.cellSiNo.DataBindings(0).DataMember)
        Assert.Equal("ProductDetail.Amount", report.cellAmount.DataBindings(0).DataMember)
        ' With the pattern "0.00" from Precision 2, totals of 326 and 16.5 print as "326.00" and
        ' "16.50".
        Assert.Equal("326.00", report.cellTotAmt.Text)
        Assert.Equal("16.50", report.cellTotalQty.Text)
        ' The footer's subreport must hold the details report, which ReportViewer draws in its
        ' place.
        Assert.IsType(Of RTIPrint4Details)(report.XrSubreport1.ReportSource)
        Assert.Equal("For Fennoren Fresh", report.lblForStoreBrand.Text)
    End Sub

    <Fact>
    Public Sub AnEmptyBrandNameGivesTheClientName()
        ' A blank brand name makes both labels use the client name. Finally puts the seed back,
        ' and tests run one at a time by Seed's assembly attribute.
        Execute("UPDATE Store SET StoreBrandName = '' WHERE StoreCode = 23")
        Try
            Dim report = CType(SetUp(New DraveTro).CreatePrint(), RTIPrint4Header)
            Assert.Equal("Fennoren Retail", report.lblFromStoreName.Text)
            Assert.Equal("For Fennoren Retail", report.lblForStoreBrand.Text)
        Finally
            Execute("UPDATE Store SET StoreBrandName = 'Fennoren Fresh' WHERE StoreCode = 23")
        End Try
    End Sub

    ''' <summary>
    ''' Each row breaks one thing: number 26 has no transfer, store 99 has no row, and store 99 as
    ''' receiver matches no transfer. Stage 2 carries Store's own "Store not found" text with its
    ''' filter, and stage 4 wraps the details' error and its point.
    ''' </summary>
    <Theory>
    <InlineData(23, 1, 26, "Error At: 4  Error : DetailError At: D22 Error : ")>
    <InlineData(99, 1, 25, "Error At: 2  Error : Store not found: StoreCode=99")>
    <InlineData(23, 99, 25, "Error At: 4  Error : DetailError At: D16 Error : ")>
    Public Sub AMissingTransferOrStoreStopsWithItsStage(ByVal storeCode As Integer, ByVal toStoreCode As Integer, ByVal number As Integer, ByVal message As String)
        Dim ex = Assert.Throws(Of ApplicationException)(Function() SetUp(New DraveTro, storeCode, toStoreCode, number).CreatePrint())
        ' Only the start is compared, because the message goes on after the quoted stage.
        Assert.StartsWith(message, ex.Message)
    End Sub

    <Fact>
    Public Sub EachPrintGivesBackItsConnectionsAlsoWhenItFails()
        ' A failing print and a good one alternate twice. A connection left open by the failure
        ' would show up when a later print runs.
        For i As Integer = 1 To 2
            Assert.Throws(Of ApplicationException)(Function() SetUp(New DraveTro, number:=26).CreatePrint())
            SetUp(New DraveTro).CreatePrint()
        Next
    End Sub

End Class
