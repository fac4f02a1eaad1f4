' Builds a DevExpress transfer-in print. CreatePrint fills an RTIPrint4Header report with the
' issuing store's and receiving store's addresses, the transfer header's date and number, and
' product rows with serial numbers and totals, then attaches a report from DraveTroDetails as a
' subreport. The caller sets the ITIPrint properties first, because CreatePrint builds every
' stored-procedure call from the store codes, date, number and series. One connection held in a
' field is opened at the start and closed in Finally, while GetTimeDiff opens its own. GetDateTime
' shifts the current time by a minute offset taken from the store, an option value or web config.
Imports System.IO
Imports System.Collections
Imports System.Configuration
Imports System.Data
Imports System.Data.Common
Imports System.Text
Imports System.Web.UI
Imports System.Xml
Imports Fennoren.Shopaid.Data4Sql
Imports System.Web.UI.WebControls
Imports System.Web.HttpServerUtility
Imports Fennoren.Shopaid.Interfaces
Imports Fennoren.Web.Help
Public Class DraveTro

    Implements ITIPrint
    ''' <summary>
    ''' CreatePrint opens this only if it is not already open and closes it in its Finally block, so
    ''' it is open only while one CreatePrint call runs; GetTimeDiff does not use it.
    ''' </summary>
    Dim Con As DbConnection
    Dim Cmd As DbCommand
    ''' <summary>
    ''' Backing fields for the ITIPrint properties. CreatePrint reads StoreCode, ToStoreCode,
    ''' TransactionDate, TransactionNumber and TransactionSeries, and GetTimeDiff reads StoreCode,
    ''' so these must be set before either runs.
    ''' </summary>
    Private Print_FilePath As String
    Private Print_ImagePath As String
    Private Print_Mode As String
    Private Print_StoreCode As Integer
    Private Print_TerminalNumber As Integer
    Private Print_TransactionDate As DateTime
    Private Print_TransactionNumber As Integer
    Private Print_TransactionSeries As String
    Private Print_Type As String
    Private Print_ToStoreCode As Integer
#Region "TransferIn"
    ''' <summary>
    ''' Returns the filled RTIPrint4Header typed as Object. The steps run in a fixed order: header
    ''' XML, detail subreport, both store records, address blocks, then product rows and totals. Any
    ''' failure surfaces as an ApplicationException whose message is "Error At: ", the last str4Err
    ''' marker and the inner message; only that message is kept.
    ''' </summary>
    Function CreatePrint() As Object Implements Shopaid.Interfaces.ITIPrint.CreatePrint

        Dim rp As DraveTroDetails = New DraveTroDetails
        ' Progress marker read only by the outer Catch. The same value can be set at more than one
        ' step; for example "11" is set before the header call and again after the issuing store's
        ' node is selected, so a marker narrows a failure to a few candidate steps.
        Dim str4Err As String = ""


        Dim cNTINCrnPHdr As RTIPrint4Header
        Dim cityname As String, cstno As String, tinno As String, pincode As String, landline As String
        Dim storename As String, brandname As String, clientname As String
        Dim hashCollectionTo As Hashtable
        Dim reportBase4TI As DevExpress.XtraReports.UI.XtraReport
        Dim addr1 As String, addr2 As String, addr3 As String


        Dim pDocumentStr As String
        Dim pDocument As System.Xml.XmlDocument
        Dim pCopyDetailNode, pStoreDetailNode As System.Xml.XmlNode
        Dim toAddr1 As String, toAddr2 As String, toAddr3 As String, tostorename As String
        Dim toStoreCityName As String, toStorePincode As String
        Dim toStoreLndLine As String, toStoreTINNumber As String, toStoreCSTNumber As String, toStoreBrandname As String
        Dim precision4qty As String, precision4amt As String
        Dim Count As Integer
        Dim dc As DataColumn
        Dim Totquantity As Double, rowCount As Integer
        Dim toAddress As System.Text.StringBuilder
        Dim FromAddress As System.Text.StringBuilder
        Dim totAmt As Double
        Try
            str4Err = "1"
            Con = Helper.GetConnection()
            If Con.State <> ConnectionState.Open Then
                Con.Open()
            End If

            str4Err = "2"
            Dim objStore As Shopaid.Data4Sql.Store = New Shopaid.Data4Sql.Store("StoreCode=" & Print_StoreCode, Con)

            str4Err = "3"
            ' Amount precision comes from the issuing store's record and quantity precision from
            ' the helper. Both are format strings that are later passed to Format for the two
            ' totals.
            precision4amt = Fennoren.Web.Help.Helper.GetPrecision4FormatFnc(objStore.Precision)
            precision4qty = Fennoren.Web.Help.Helper.GetPrecision4XtraReportQty(Con, False, Print_StoreCode, False, Nothing, False, Nothing)

            str4Err = "8"
            ' Series followed by number with no separator, e.g. series "TI" and number 45 give
            ' "TI45". It is used only in the not-found message below.
            Dim stPrintNo As String = Print_TransactionSeries + CStr(Print_TransactionNumber)
            Dim fromstorecode As Integer = Print_StoreCode

            str4Err = "9"
            ' The same Hashtable is reused. These keys feed the header procedure, then it is
            ' cleared and refilled with different keys for the product rows.
            hashCollectionTo = New Hashtable()
            str4Err = "10"

            hashCollectionTo.Add("FDate", Print_TransactionDate)
            hashCollectionTo.Add("gNumber", Print_TransactionNumber)
            hashCollectionTo.Add("gSeries", Print_TransactionSeries)
            hashCollectionTo.Add("SCode", Print_StoreCode)
            hashCollectionTo.Add("FSCode", Print_ToStoreCode)

            str4Err = "11"
            ' Returns the transfer-in header as an XML string. It is parsed only after both store
            ' lookups, so an unparsable header fails at marker "19".
            pDocumentStr = Fennoren.Web.Util4TIPrint.TIPrintHelper.GetTransferInCopyHeader4Print(Con, hashCollectionTo)


            str4Err = "4"
            ' Errors from the detail report, including a failed cast of its result, are prefixed
            ' with "Detail" here. The outer Catch then wraps them again with marker "4", giving a
            ' message of the form "Error At: 4  Error : Detail...".
            Try

                rp.StoreCode = Print_StoreCode
                rp.TransactionDate = Print_TransactionDate
                rp.TransactionNumber = Print_TransactionNumber
                rp.TransactionSeries = Print_TransactionSeries
                ' The detail report's ToStoreCode gets the receiving store code, the same value
                ' sent as FSCode to the header procedure.
                rp.ToStoreCode = Print_ToStoreCode

                reportBase4TI = CType(rp.CreatePrint(), DevExpress.XtraReports.UI.XtraReport)
            Catch ex2 As Exception
                Throw New ApplicationException("Detail" + ex2.Message)
            End Try

            str4Err = "7"
            str4Err = "8"

            ' The procedure returns its result as text. Any result lacking "<StoreDetails>" is
            ' treated as an error, and the returned text itself becomes the exception message,
            ' followed by the procedure name.
            Dim xmlDocument As String = Fennoren.Web.Help.Helper.GetResult4StoredProcedure("ssp_GetStoreDetails4PrintOut", Print_StoreCode)
            str4Err = "9"
            Dim xmlDoc As System.Xml.XmlDocument
            If xmlDocument.Contains("<StoreDetails>") Then
                xmlDoc = New System.Xml.XmlDocument
                xmlDoc.LoadXml(xmlDocument)
            Else
                Throw New ApplicationException(xmlDocument & "-ssp_GetStoreDetails4PrintOut")
            End If
            str4Err = "10"
            ' Every attribute read below must exist on the Store element. A missing node or
            ' attribute raises an exception that the outer handler reports with marker "11".
            pStoreDetailNode = xmlDoc.SelectSingleNode("//StoreDetails/Store")
            str4Err = "11"

            addr1 = pStoreDetailNode.Attributes("Address1").Value
            addr2 = pStoreDetailNode.Attributes("Address2").Value
            addr3 = pStoreDetailNode.Attributes("Address3").Value
            landline = pStoreDetailNode.Attributes("LandLine").Value

            ' The client name comes from setup rather than the store record. It replaces the brand
            ' name on the from-name and signature labels when the brand is empty.
            clientname = Shopaid.Data4Sql.Setup.GetClientName(Con)
            brandname = pStoreDetailNode.Attributes("StoreBrandName").Value

            storename = pStoreDetailNode.Attributes("StoreName").Value
            tinno = pStoreDetailNode.Attributes("TINNumber").Value
            cstno = pStoreDetailNode.Attributes("CSTNumber").Value
            pincode = pStoreDetailNode.Attributes("Pincode").Value
            cityname = pStoreDetailNode.Attributes("CityName").Value
            str4Err = "12"
            ' Same lookup and checks as for the issuing store, run for the receiving store code. A
            ' failure here is reported with marker "12" or "13".
            Dim xmlDocumenttoStore As String = Fennoren.Web.Help.Helper.GetResult4StoredProcedure("ssp_GetStoreDetails4PrintOut", Print_ToStoreCode)
            str4Err = "13"
            Dim xmlDoctoStore As System.Xml.XmlDocument
            If xmlDocumenttoStore.Contains("<StoreDetails>") Then
                xmlDoctoStore = New System.Xml.XmlDocument
                xmlDoctoStore.LoadXml(xmlDocumenttoStore)
            Else
                Throw New ApplicationException(xmlDocumenttoStore & "-ssp_GetStoreDetails4PrintOut")
            End If
            str4Err = "14"


            Dim pStoreDetailtoStoreNode As XmlNode = xmlDoctoStore.SelectSingleNode("//StoreDetails/Store")
            str4Err = "15"

            toAddr1 = pStoreDetailtoStoreNode.Attributes("Address1").Value
            toAddr2 = pStoreDetailtoStoreNode.Attributes("Address2").Value
            toAddr3 = pStoreDetailtoStoreNode.Attributes("Address3").Value
            tostorename = pStoreDetailtoStoreNode.Attributes("StoreName").Value
            toStoreTINNumber = pStoreDetailtoStoreNode.Attributes("TINNumber").Value
            toStoreCSTNumber = pStoreDetailtoStoreNode.Attributes("CSTNumber").Value
            toStoreLndLine = pStoreDetailtoStoreNode.Attributes("LandLine").Value
            toStoreBrandname = pStoreDetailtoStoreNode.Attributes("StoreBrandName").Value
            toStoreCityName = pStoreDetailtoStoreNode.Attributes("CityName").Value
            toStorePincode = pStoreDetailtoStoreNode.Attributes("Pincode").Value

            str4Err = "19"
            pDocument = New System.Xml.XmlDocument
            pDocument.LoadXml(pDocumentStr)

            str4Err = "20"
            ' The path starts with "//", so it searches the whole document even though it is
            ' called on DocumentElement. A header with no TransferIn element under TransferInCopy
            ' raises the not-found error with the print number.
            pCopyDetailNode = pDocument.DocumentElement.SelectSingleNode("//TransferInCopy/TransferIn")

            If pCopyDetailNode Is Nothing Then
                Throw New ApplicationException("File Not Found For fTransFileHdr:" + stPrintNo)

            End If
            str4Err = "22"

            str4Err = "23"
            cNTINCrnPHdr = New RTIPrint4Header()
            str4Err = "24"

            str4Err = "26"
            ' The receiving store block is built line by line, skipping empty values. Each line
            ' ends with a newline except the final CST line.
            toAddress = New System.Text.StringBuilder()
            str4Err = "27"

            ' The first line is the brand name when present, otherwise the store name.
            If toStoreBrandname <> "" Then
                toAddress.Append(toStoreBrandname)
                toAddress.Append(vbNewLine)
            Else
                toAddress.Append(tostorename)
                toAddress.Append(vbNewLine)
            End If
            str4Err = "28"

            If toAddr1 <> "" Then
                toAddress.Append(toAddr1)
                toAddress.Append(vbNewLine)

            End If


            str4Err = "29"

            If toAddr2 <> "" Then
                toAddress.Append(toAddr2)
                toAddress.Append(vbNewLine)

            End If
            str4Err = "30"

            If toAddr3 <> "" Then
                toAddress.Append(toAddr3)
                toAddress.Append(vbNewLine)

            End If

            If toStoreLndLine <> "" Then
                ' Trim applies to the joined text, so it removes only whitespace at the outer
                ' ends, such as trailing spaces in the phone value.
                toAddress.Append(Trim("Phone : " & toStoreLndLine))
                toAddress.AppendLine()

            End If
            str4Err = "31"

            ' Pincode is shown only with a city. City "CityA" and pincode "123456" give "CityA -
            ' 123456", an empty pincode gives just the city, and an empty city drops both.
            If toStoreCityName <> "" Then
                If toStorePincode <> "" Then
                    ' Reads the attributes again instead of the locals; they hold the same values
                    ' read above.
                    toAddress.Append(pStoreDetailtoStoreNode.Attributes("CityName").Value & " - " & pStoreDetailtoStoreNode.Attributes("Pincode").Value)
                    toAddress.Append(vbNewLine)
                Else
                    toAddress.Append(pStoreDetailtoStoreNode.Attributes("CityName").Value)
                    toAddress.Append(vbNewLine)
                End If
            End If

            If toStoreTINNumber <> "" Then
                toAddress.Append(Trim("TIN Number : " & toStoreTINNumber))
                toAddress.AppendLine()

            End If


            str4Err = "32"

            If toStoreCSTNumber <> "" Then
                toAddress.Append(Trim("CST Number  : " & toStoreCSTNumber))

            End If
            str4Err = "33"

            cNTINCrnPHdr.CellToStore.Text = toAddress.ToString


            str4Err = "34"

            ' Unlike the receiving block, the issuing store's name goes to its own label and the
            ' TIN and CST numbers go to separate labels. This builder therefore holds only address
            ' lines, phone and city, with no newline after the city line.
            FromAddress = New System.Text.StringBuilder()
            str4Err = "35"

            If brandname <> "" Then
                cNTINCrnPHdr.lblFromStoreName.Text = brandname
            Else
                cNTINCrnPHdr.lblFromStoreName.Text = clientname
            End If
            If addr1 <> "" Then
                FromAddress.Append(addr1)
                FromAddress.Append(vbNewLine)
            End If
            str4Err = "36"
            If addr2 <> "" Then
                FromAddress.Append(addr2)
                FromAddress.Append(vbNewLine)
            End If
            str4Err = "37"
            If addr3 <> "" Then
                FromAddress.Append(addr3)
                FromAddress.Append(vbNewLine)
            End If
            str4Err = "38"


            If landline <> "" Then
                FromAddress.Append(Trim("Phone : " & landline))
                FromAddress.AppendLine()
            End If
            str4Err = "39"
            If cityname <> "" Then
                If pincode <> "" Then
                    FromAddress.Append(cityname + " - " + pincode)
                Else
                    FromAddress.Append(cityname)
                End If
            End If
            str4Err = "40"


            ' When the TIN or CST value is empty, the label is not assigned and keeps its existing
            ' text.
            If tinno <> "" Then
                cNTINCrnPHdr.lblFromTinNo.Text = Trim("TIN Number : " & tinno)

            End If
            str4Err = "41"

            If cstno <> "" Then
                cNTINCrnPHdr.lblFromCSTNo.Text = Trim("CST Number : " & cstno)

            End If

            str4Err = "42"
            cNTINCrnPHdr.lblFromStore.Text = FromAddress.ToString
            str4Err = "43"

            ' The issue date is printed exactly as the header XML's TransferInDate attribute holds
            ' it, with no date formatting here.
            cNTINCrnPHdr.lblIssueDate.Text = pCopyDetailNode.Attributes("TransferInDate").Value
            ' lblConNote text is the FYear attribute, " / ", then the number; FYear "F1" and
            ' number 45 give "F1 / 45".
            cNTINCrnPHdr.lblConNote.Text = pCopyDetailNode.Attributes("FYear").Value + " / " + CStr(Print_TransactionNumber)
            str4Err = "44"

            Dim dsT As DataSet = New DataSet()
            str4Err = "45"
            ' Clearing removes the header keys, so the hashtable passed below holds only the six
            ' keys added next.
            hashCollectionTo.Clear()

            str4Err = "48"

            hashCollectionTo.Add("ToDate", Print_TransactionDate)
            hashCollectionTo.Add("ToNumber", Print_TransactionNumber)
            hashCollectionTo.Add("ToStore", Print_ToStoreCode)
            hashCollectionTo.Add("FromStore", Print_StoreCode)
            hashCollectionTo.Add("ToSeries", Print_TransactionSeries)
            hashCollectionTo.Add("Mode", 1)
            ' The rows are numbered through Tables(0), and the bindings below look up table
            ' ProductDetail in dsT, so the filled table is named ProductDetail.
            Fennoren.Web.Help.Helper.GetResult(Con, hashCollectionTo, "ssp_TransferCopyDetail4CNPrint", True, Nothing, dsT, Nothing, Nothing)
            dsT.Tables(0).TableName = "ProductDetail"

            str4Err = "50"

            rowCount = 0
            ' SiNo is added to the filled table as an Int32 column and numbered in the loop, so
            ' the bound cell shows 1, 2, 3 in the table's row order.
            dc = New DataColumn("SiNo", System.Type.GetType("System.Int32"))
            dsT.Tables(0).Columns.Add(dc)
            Count = dsT.Tables(0).Rows.Count

            ' One pass numbers the rows and sums Quantity and Amount. With two rows of quantity 2
            ' and 3 and amounts 10.5 and 4.5, SiNo becomes 1 and 2, the quantity total 5 and the
            ' amount total 15. An empty result leaves both totals at 0.
            For Each dr4Cur As DataRow In dsT.Tables(0).Rows
                rowCount += 1
                dr4Cur("SiNo") = rowCount
                Totquantity += dr4Cur("Quantity")
                totAmt += dr4Cur("Amount")
            Next
            str4Err = "51"
            str4Err = "52"


            str4Err = "56"
            str4Err = "57"
            ' The report's DataMember and each binding path name the ProductDetail table, so the
            ' detail band repeats once per row.
            cNTINCrnPHdr.DataSource = dsT
            cNTINCrnPHdr.DataMember = "ProductDetail"

            cNTINCrnPHdr.cellSiNo.DataBindings.Add("Text", dsT, "ProductDetail.SiNo")

            cNTINCrnPHdr.cellCompanyName.DataBindings.Add("Text", dsT, "ProductDetail.Commodity")


            cNTINCrnPHdr.cellQuantity.DataBindings.Add("Text", dsT, "ProductDetail.Quantity")

            cNTINCrnPHdr.cellAmount.DataBindings.Add("Text", dsT, "ProductDetail.Amount")
            ' Totals are computed in code rather than bound, and are formatted with the precision
            ' strings read at the start.
            cNTINCrnPHdr.cellTotAmt.Text = Format(totAmt, precision4amt)
            cNTINCrnPHdr.cellTotalQty.Text = Format(Totquantity, precision4qty)
            str4Err = "58"

            ' The report built earlier from DraveTroDetails is shown as a subreport of this
            ' header.
            cNTINCrnPHdr.XrSubreport1.ReportSource = reportBase4TI

            str4Err = "59"

            str4Err = "60"
            ' The signature line reads "For " plus the brand name, falling back to the client name
            ' as the from-name label does.
            If brandname <> "" Then
                cNTINCrnPHdr.lblForStoreBrand.Text = "For " & brandname
            Else
                cNTINCrnPHdr.lblForStoreBrand.Text = "For " & clientname
            End If
            Return cNTINCrnPHdr
        Catch ex As Exception
            Throw New ApplicationException("Error At: " + str4Err + "  Error : " + ex.Message)
        Finally
            ' Runs on success and failure alike, closing the field connection opened at the start.
            ' A later CreatePrint on the same instance assigns a new connection from
            ' Helper.GetConnection.
            If Not Con Is Nothing Then
                Con.Close()
            End If
        End Try

    End Function
#End Region

#Region "Common Properties"

    ''' <summary>
    ''' Each ITIPrint property passes straight through to its Print_ field, with no validation or
    ''' conversion.
    ''' </summary>
    Property FilePath() As String Implements Shopaid.Interfaces.ITIPrint.FilePath
        Get
            Return Print_FilePath
        End Get
        Set(ByVal Value As String)
            Print_FilePath = Value
        End Set
    End Property

    Property ImagePath() As String Implements Shopaid.Interfaces.ITIPrint.ImagePath
        Get
            Return Print_ImagePath
        End Get
        Set(ByVal Value As String)
            Print_ImagePath = Value
        End Set
    End Property

    Property Mode() As String Implements Shopaid.Interfaces.ITIPrint.Mode
        Get
            Return Print_Mode
        End Get
        Set(ByVal Value As String)
            Print_Mode = Value
        End Set
    End Property

    ''' <summary>
    ''' StoreCode also decides whether GetTimeDiff reads the store's setting (nonzero) or the global
    ''' option (zero).
    ''' </summary>
    Property StoreCode() As Integer Implements Shopaid.Interfaces.ITIPrint.StoreCode
        Get
            Return Print_StoreCode
        End Get
        Set(ByVal Value As Integer)
            Print_StoreCode = Value
        End Set
    End Property

    Property TerminalNumber() As Integer Implements Shopaid.Interfaces.ITIPrint.TerminalNumber
        Get
            Return Print_TerminalNumber
        End Get
        Set(ByVal Value As Integer)
            Print_TerminalNumber = Value
        End Set
    End Property

    Property TransactionDate() As Date Implements Shopaid.Interfaces.ITIPrint.TransactionDate
        Get
            Return Print_TransactionDate
        End Get
        Set(ByVal Value As Date)
            Print_TransactionDate = Value
        End Set
    End Property

    ''' <summary>
    ''' TransactionNumber feeds the header keys, the detail report, the product-row keys and the
    ''' printed lblConNote text.
    ''' </summary>
    Property TransactionNumber() As Integer Implements Shopaid.Interfaces.ITIPrint.TransactionNumber
        Get
            Return Print_TransactionNumber
        End Get
        Set(ByVal Value As Integer)
            Print_TransactionNumber = Value
        End Set
    End Property

    Property TransactionSeries() As String Implements Shopaid.Interfaces.ITIPrint.TransactionSeries
        Get
            Return Print_TransactionSeries
        End Get
        Set(ByVal Value As String)
            Print_TransactionSeries = Value
        End Set
    End Property
    ''' <summary>
    ''' The receiving store.
    ''' </summary>
    Property ToStoreCode() As Integer Implements Shopaid.Interfaces.ITIPrint.ToStoreCode
        Get
            Return Print_ToStoreCode
        End Get
        Set(ByVal Value As Integer)
            Print_ToStoreCode = Value
        End Set
    End Property
    Property Type() As String Implements Shopaid.Interfaces.ITIPrint.Type
        Get
            Return Print_Type
        End Get
        Set(ByVal Value As String)
            Print_Type = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Shared, so it cannot use this instance's StoreCode or GetDateTime. It returns the Date part,
    ''' with the time cleared to midnight, of what a new UtilPage's GetDateTime returns.
    ''' </summary>
    Public Shared Function GetDateOnly() As Date
        Try
            Return New UtilPage().GetDateTime.Date
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Returns the local machine time shifted by a minute offset. The offset comes from
    ''' GetTimeDiff, then from the TimeDiff web config value if that is empty; if both are empty, an
    ''' exception is raised.
    ''' </summary>
    Function GetDateTime() As DateTime
        Dim tmeDiff As String
        Dim tmeDiffMins As Double
        Dim tmePrefix As String
        Dim tmeDiffDateTime As Date

        Try
            ' tmeDiff is a fresh local with no value, which VB compares equal to "", so
            ' GetTimeDiff is called on every call.
            If tmeDiff = "" Then
                tmeDiff = GetTimeDiff()
            End If
            If tmeDiff = "" Then
                tmeDiff = Fennoren.Web.Help.Helper.GetWebConfigValue("TimeDiff")
            End If
            If tmeDiff = "" Then
                Throw New ApplicationException("TimeDiff Setting is not available in Session")
            End If
            ' A leading sign picks the direction: "+30" adds 30 minutes, "-330" subtracts 330
            ' minutes, and an unsigned "90" adds 90. Val reads only the leading number, so any
            ' text after it is ignored.
            If (tmeDiff.IndexOf("+") > -1) Or (tmeDiff.IndexOf("-") > -1) Then
                tmePrefix = Left(tmeDiff, 1)
                If tmePrefix = "+" Then
                    tmeDiff = Replace(tmeDiff, "+", "")
                    tmeDiffDateTime = DateAdd(DateInterval.Minute, (Val(tmeDiff)), System.DateTime.Now)
                ElseIf tmePrefix = "-" Then
                    tmeDiff = Replace(tmeDiff, "-", "")
                    tmeDiffDateTime = DateAdd(DateInterval.Minute, -1 * (Val(tmeDiff)), System.DateTime.Now)
                End If
            Else
                tmeDiffDateTime = DateAdd(DateInterval.Minute, (Val(tmeDiff)), System.DateTime.Now)
            End If
            Return tmeDiffDateTime

        Catch peex As ApplicationException
            Throw peex
        Catch ex As Exception
            Throw (ex)
        End Try
    End Function
    ''' <summary>
    ''' Opens its own connection rather than Con, so it can run outside CreatePrint, and closes it
    ''' in Finally. A nonzero StoreCode reads the store's TimeDiff, while zero falls back to the
    ''' TimeDiff option value. Any error is rewrapped with "; Could not get TimeDiff Setting"
    ''' appended to its message.
    ''' </summary>
    Function GetTimeDiff() As String
        Dim con1 As DbConnection, val4TimeDiff As String
        Try
            con1 = Fennoren.Web.Help.Helper.GetConnection()
            con1.Open()
            If Print_StoreCode <> 0 Then
                Dim objStore As Shopaid.Data4Sql.Store = New Shopaid.Data4Sql.Store("StoreCode=" & Print_StoreCode, con1)
                val4TimeDiff = objStore.TimeDiff()
            Else
                val4TimeDiff = Fennoren.Web.Help.Helper.GetOptionValue4ParamKey("TimeDiff", 0, con1, Nothing)
            End If

            Return val4TimeDiff
        Catch ex As Exception
            Throw New ApplicationException(ex.Message & "; Could not get TimeDiff Setting")
        Finally
            If Not con1 Is Nothing Then
                con1.Close()
            End If
        End Try

    End Function
End Class
