' Builds a DevExpress report for a stock issue from one store to another. CreatePrint reads the
' transfer header and item rows through TIPrintHelper and the details of both stores through
' ssp_GetStoreDetails4PrintOut. It then composes the issue-details text, binds the item rows to
' report cells and fills the MRP and item-cost totals. StoreCode, ToStoreCode and the
' TransactionDate, TransactionNumber and TransactionSeries properties must be set before
' CreatePrint, because they are its only inputs. GetDateTime and GetTimeDiff work out the current
' time shifted by a configured minute offset.
Imports System.Xml
Imports Fennoren.Shopaid.Data4Sql

Imports Fennoren.Web.Help
Imports DevExpress.XtraReports.UI
Imports Fennoren.Web.Util4TIPrint
Imports Fennoren.Web.Help.Helper
Imports System.Text
Imports System.IO

''' <summary>
''' Each property only stores its value in a Print_ field. The work is done in CreatePrint and in
''' the time helpers.
''' </summary>
Public Class DraveTroDetails : Implements Shopaid.Interfaces.ITIPrint
    ''' <summary>
    ''' CreatePrint opens and closes this shared connection. GetTimeDiff declares its own local Con,
    ''' which hides this field.
    ''' </summary>
    Private Con As Common.DbConnection
    Private Cmd As Common.DbCommand

    ''' <summary>
    ''' These fields back the interface properties. CreatePrint reads only the store codes and the
    ''' transaction date, number and series.
    ''' </summary>
    Dim Print_FilePath As String
    Dim Print_ImagePath As String
    Dim Print_Mode As String
    Dim Print_StoreCode As Integer
    Dim Print_TerminalNumber As Integer
    Dim Print_TransactionDate As Date
    Dim Print_TransactionNumber As Integer
    Dim Print_TransactionSeries As String
    Dim Print_Type As String
    Dim Print_ToStoreCode As Integer

    ''' <summary>
    ''' Returns the finished report as Object. Any failure is rethrown as an ApplicationException
    ''' whose message carries the last progress marker reached.
    ''' </summary>
    Function CreatePrint() As Object Implements Shopaid.Interfaces.ITIPrint.CreatePrint

        ' Each step sets a marker from "D1" to "D30". An error then reports where it happened, for
        ' example "Error At: D11 Error : ..." when a store attribute is missing.
        Dim RtnResult As String
        RtnResult = ""
        Dim ClientName As String, strStoreName As String
        Dim StoreName As String, BillNo As String
        Dim DivList As String
        Dim cityname As String
        Dim CSTNo As String, TinNo As String
        Dim Add1 As String, Add2 As String
        Dim Add3 As String, pincode As String
        Dim LandLine As String

        Dim ToStoreName As String, ToStrCode As Integer
        Dim ToAdd1 As String, ToAdd2 As String
        Dim ToAdd3 As String
        Dim ToTinNo As String, CSTNo1 As String
        Dim ToCity As String, ToPincode As String
        Dim ToLandLine As String


        Dim IssueDetails As String
        Dim Str As StringBuilder


        Dim rpt As RTIPrint4Details
        Try
            RtnResult = "D1"

            ' The connection is only opened when it is not already open, and Finally closes it.
            Con = Helper.GetConnection
            If Con.State <> ConnectionState.Open Then Con.Open()

            RtnResult = "D2"
            Dim objStore As Shopaid.Data4Sql.Store

            ' The filter text is built from the store code, so store 12 gives "StoreCode=12".
            objStore = New Shopaid.Data4Sql.Store("StoreCode=" & Print_StoreCode, Con)

            RtnResult = "D3"
            Dim FormatPrecision As String
            ' This value is passed to the report's "Precision" parameter further down.
            FormatPrecision = Helper.GetPrecision4FormatFnc(objStore.Precision)
            Dim QtyPrecision As String
            QtyPrecision = Helper.GetPrecision4XtraReportQty(Con, False, Print_StoreCode, False, Nothing, False, Nothing)

            Dim BillSeries As String = Print_TransactionSeries & Print_TransactionNumber
            Dim stcode As Integer = Print_StoreCode

            RtnResult = "D4"
            ' The header uses the key "FDate" and the detail uses "gDate". Each key set must stay
            ' as the matching helper call receives it.
            Dim HeaderParams As New Hashtable
            Dim DetailParams As New Hashtable
            HeaderParams.Add("FDate", Print_TransactionDate)
            HeaderParams.Add("gNumber", Print_TransactionNumber)
            HeaderParams.Add("gSeries", Print_TransactionSeries)
            HeaderParams.Add("SCode", Print_StoreCode)
            ' FSCode comes from Print_ToStoreCode, which the ToStoreCode property sets.
            HeaderParams.Add("FSCode", Print_ToStoreCode)

            RtnResult = "D5"
            Dim HeaderXml As String
            HeaderXml = TIPrintHelper.GetTransferInCopyHeader4Print(Con, HeaderParams)
            DetailParams.Add("gDate", Print_TransactionDate)
            DetailParams.Add("gNumber", Print_TransactionNumber)
            DetailParams.Add("gSeries", Print_TransactionSeries)
            DetailParams.Add("SCode", Print_StoreCode)
            DetailParams.Add("FSCode", Print_ToStoreCode)
            RtnResult = "D6"
            Dim ItemsXml As String
            ItemsXml = TIPrintHelper.GetTransferInCopyDetail4Print(Con, DetailParams, 0, "0.00")

            RtnResult = "D7"

            RtnResult = "D8"
            Dim DetailsXml As String
            DetailsXml = Helper.GetResult4StoredProcedure("ssp_GetStoreDetails4PrintOut", Print_StoreCode)

            RtnResult = "D9"
            Dim StrDoc As XmlDocument

            ' A reply without the StoreDetails element is treated as an error text. It is thrown
            ' with the procedure name appended, and the Catch below wraps it again with marker D9.
            If DetailsXml.Contains("<StoreDetails>") Then
                StrDoc = New XmlDocument
                StrDoc.LoadXml(DetailsXml)
            Else
                Throw New ApplicationException(DetailsXml & "-ssp_GetStoreDetails4PrintOut")
            End If

            Dim stNode As XmlNode
            RtnResult = "D10"
            ' The "//" path finds the Store element at any depth. If there is none, stNode is
            ' Nothing and the first attribute read fails under marker D11.
            stNode = StrDoc.SelectSingleNode("//StoreDetails/Store")

            RtnResult = "D11"
            ' The XmlAttributeCollection indexer returns Nothing for a missing attribute, so every
            ' attribute read here must be present in the procedure's output.
            Add1 = stNode.Attributes("Address1").Value
            Add2 = stNode.Attributes("Address2").Value
            Add3 = stNode.Attributes("Address3").Value
            LandLine = stNode.Attributes("LandLine").Value
            ClientName = Setup.GetClientName(Con)
            StoreName = stNode.Attributes("StoreBrandName").Value
            strStoreName = stNode.Attributes("StoreName").Value
            TinNo = stNode.Attributes("TINNumber").Value
            CSTNo = stNode.Attributes("CSTNumber").Value
            pincode = stNode.Attributes("Pincode").Value
            cityname = stNode.Attributes("CityName").Value


            RtnResult = "D12"
            ' When the issuing store has an empty brand name, the client name from Setup is
            ' printed instead. The receiving store falls back to its own StoreName.
            If StoreName = "" Then
                StoreName = ClientName
            End If
            RtnResult = "D13"

            Dim DetailsXml1 As String

            ' The same procedure is called again for the store set through ToStoreCode. That
            ' store is printed after "Issue To".
            DetailsXml1 = Helper.GetResult4StoredProcedure("ssp_GetStoreDetails4PrintOut", Print_ToStoreCode)

            RtnResult = "D14"

            Dim StrDoc1 As XmlDocument

            If DetailsXml1.Contains("<StoreDetails>") Then
                StrDoc1 = New XmlDocument
                StrDoc1.LoadXml(DetailsXml1)
            Else
                Throw New ApplicationException(DetailsXml1 & "-ssp_GetStoreDetails4PrintOut")
            End If

            Dim stNode1 As XmlNode
            RtnResult = "D15"
            stNode1 = StrDoc1.SelectSingleNode("//StoreDetails/Store")
            RtnResult = "D16"
            ToAdd1 = stNode1.Attributes("Address1").Value
            ToAdd2 = stNode1.Attributes("Address2").Value
            ToAdd3 = stNode1.Attributes("Address3").Value
            Dim ToStrName As String = stNode1.Attributes("StoreName").Value
            ToTinNo = stNode1.Attributes("TINNumber").Value
            CSTNo1 = stNode1.Attributes("CSTNumber").Value
            ToLandLine = stNode1.Attributes("LandLine").Value
            ToStoreName = stNode1.Attributes("StoreBrandName").Value
            ToCity = stNode1.Attributes("CityName").Value
            ToPincode = stNode1.Attributes("Pincode").Value

            RtnResult = "D17"
            If ToStoreName = "" Then
                ToStoreName = ToStrName
            End If

            RtnResult = "D18"
            Dim HeaderDoc As New XmlDocument
            HeaderDoc.LoadXml(HeaderXml)

            RtnResult = "D19"
            ' The path begins with "//", so it is searched from the document root even though
            ' SelectSingleNode is called on DocumentElement.
            Dim Header As XmlNode = HeaderDoc.DocumentElement.SelectSingleNode("//TransferInCopy/TransferIn")

            RtnResult = "D20"
            rpt = New RTIPrint4Details

            RtnResult = "D21"
            rpt.Parameters("Precision").Value = FormatPrecision

            RtnResult = "D22"
            Str = New StringBuilder
            ' The text has three lines separated by CRLF, for example "Issue Details On <date>",
            ' "Reference Number <FYear> / 45  Remarks : <remarks>" and "Issue From : A.  Issue To
            ' : B".
            Str.Append("Issue Details On " & Header.Attributes("TransferInDate").Value)
            Str.Append(vbCrLf)
            Str.Append("Reference Number " & Header.Attributes("FYear").Value & " / " & Print_TransactionNumber & "  Remarks : " & Header.Attributes("Remarks").Value)
            Str.Append(vbCrLf)
            Str.Append("Issue From : " & StoreName & ".  Issue To : " & ToStoreName)

            rpt.CellIssueDetails.Text = Str.ToString

            RtnResult = "D23"
            ' ReadXml infers the tables from the item XML. DataMember and the binding paths below
            ' assume a table named ProductDetail. The totals loop reads Tables(0), the first
            ' inferred table.
            Dim ds As New DataSet("ProductDetail")

            RtnResult = "D24"
            Dim sr As StringReader = New StringReader(ItemsXml)

            RtnResult = "D25"
            ds.ReadXml(sr)

            RtnResult = "D26"
            rpt.DataSource = ds
            rpt.DataMember = "ProductDetail"


            RtnResult = "D27"
            Dim NumRows As Integer = ds.Tables(0).Rows.Count
            Dim dr As DataRow
            Dim TItemCost As Double
            Dim TMRPCost As Double

            ' The MRP and ItemCost values are converted late to Double as they are added. For
            ' example, rows with MRP 100 and 50.5 give a TMRPCost of 150.5.
            For Each dr In ds.Tables(0).Rows
                TMRPCost += dr("MRP")
                TItemCost += dr("ItemCost")
            Next

            RtnResult = "D28"
            ' Each binding path names the ProductDetail table and a column, so the cells repeat
            ' once per item row.
            rpt.cellSNo.DataBindings.Add("Text", ds, "ProductDetail.SNo")

            rpt.cellCompName.DataBindings.Add("Text", ds, "ProductDetail.CompanyName")

            rpt.cellMName.DataBindings.Add("Text", ds, "ProductDetail.ProductName")

            rpt.CellBarCode.DataBindings.Add("Text", ds, "ProductDetail.BatchDescription")

            rpt.cellPRate.DataBindings.Add("Text", ds, "ProductDetail.ItemCost")

            rpt.cellMRP.DataBindings.Add("Text", ds, "ProductDetail.MRP")

            RtnResult = "D29"
            ' The "FIXED" format always shows two decimals, so 150.5 prints as "150.50".
            rpt.cellTotalMRP.Text = Format(TMRPCost, "FIXED")
            rpt.cellTotalPRate.Text = Format(TItemCost, "FIXED")

            RtnResult = "D30"

            ' The report is returned from inside Try, and the Finally block still closes the
            ' connection.
            Return rpt
        Catch ex As Exception

            Throw New ApplicationException("Error At: " & RtnResult & " Error : " & ex.Message)
        Finally
            ' Con is Nothing only when Helper.GetConnection fails on the first call. Otherwise the
            ' connection is closed on both success and failure.
            If Not Con Is Nothing Then
                Con.Close()
            End If
        End Try
    End Function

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
    ''' The receiving store. It feeds both the FSCode parameter and the second store lookup.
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

    ''' <summary>
    ''' Uses the GetDateTime of a new UtilPage rather than this class's method, and keeps only the
    ''' date part.
    ''' </summary>
    Shared Function GetDateOnly() As Date
        Try

            Return New UtilPage().GetDateTime.Date
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Looks for an offset in this order: the store or option setting from GetTimeDiff, then the
    ''' web.config key "TimeDiff", then it throws. TimeDiff starts as Nothing, which VB treats as
    ''' equal to "", so the first lookup always runs.
    ''' </summary>
    Function GetDateTime() As Date
        Dim TimeDiff As String
        Dim strSign As String
        Dim Dt As DateTime

        Try
            ' If GetTimeDiff throws, the exception leaves this method. The web.config fallback is
            ' reached only when GetTimeDiff returns an empty value.
            If TimeDiff = "" Then
                TimeDiff = GetTimeDiff()
            End If

            If TimeDiff = "" Then
                TimeDiff = Helper.GetWebConfigValue("TimeDiff")
            End If

            If TimeDiff = "" Then
                Throw New ApplicationException("TimeDiff Setting is not available in Session")
            End If


            ' A leading sign sets the direction. "+330" adds 330 minutes, "-90" subtracts 90, and
            ' an unsigned "45" adds 45. Val reads only the leading numeric part of what is left.
            If TimeDiff.IndexOf("+") > -1 Or TimeDiff.IndexOf("-") > -1 Then
                strSign = Left(TimeDiff, 1)

                If strSign = "+" Then
                    TimeDiff = Replace(TimeDiff, "+", "")

                    Dt = DateAdd(DateInterval.Minute, Val(TimeDiff), Date.Now)
                ElseIf strSign = "-" Then
                    TimeDiff = Replace(TimeDiff, "-", "")
                    Dt = DateAdd(DateInterval.Minute, -1 * Val(TimeDiff), Date.Now)
                End If
            Else
                Dt = DateAdd(DateInterval.Minute, Val(TimeDiff), Date.Now)
            End If


            GetDateTime = Dt
        Catch ex As ApplicationException
            Throw ex
        Catch m As Exception
            Throw m
        End Try
    End Function

    ''' <summary>
    ''' Opens a new connection every time without checking its state, and the Finally block closes
    ''' it.
    ''' </summary>
    Function GetTimeDiff() As String
        Dim Con As Common.DbConnection

        Try

            Con = Helper.GetConnection
            Con.Open()

            ' With a store code set, the store's own TimeDiff is returned. With a code of zero,
            ' the "TimeDiff" option value is read instead.
            If Print_StoreCode <> 0 Then
                Dim objStore As New Shopaid.Data4Sql.Store("StoreCode=" & Print_StoreCode, Con)
                GetTimeDiff = objStore.TimeDiff
                Return GetTimeDiff
            End If

            GetTimeDiff = Helper.GetOptionValue4ParamKey("TimeDiff", 0, Con, Nothing)
            Return GetTimeDiff

        Catch ex As Exception
            ' The original message is kept with "; Could not get TimeDiff Setting" appended, and
            ' the exception type becomes ApplicationException.
            Throw New ApplicationException(ex.Message & "; Could not get TimeDiff Setting")
        Finally
            If Not Con Is Nothing Then
                Con.Close()
            End If
        End Try
    End Function

End Class
