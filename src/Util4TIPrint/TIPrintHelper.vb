Imports Fennoren.Web.Help

Namespace Global.Fennoren.Web.Util4TIPrint
    ''' <summary>
    ''' Reads a transfer-in as the XML that the print formats parse. Both take FDate or gDate,
    ''' gNumber, gSeries, SCode (the sending store) and FSCode (the receiving store).
    ''' </summary>
    Public Class TIPrintHelper

        ''' <summary>
        ''' &lt;TransferInCopy&gt; holding a TransferIn element with TransferInDate, FYear and
        ''' Remarks, or none when there is no such transfer.
        ''' </summary>
        Public Shared Function GetTransferInCopyHeader4Print(ByVal con As DbConnection, ByVal params As Hashtable) As String
            Return Convert.ToString(Helper.NewCommand(con, "SELECT xmlelement(name ""TransferInCopy"", xmlagg(xmlelement(name ""TransferIn"", " &
                "xmlattributes(TransferInDate AS ""TransferInDate"", FYear AS ""FYear"", Remarks AS ""Remarks""))))::text FROM TransferIn " &
                "WHERE TransferInDate = @FDate AND Number = @gNumber AND Series = @gSeries AND FromStoreCode = @SCode AND ToStoreCode = @FSCode", params, Nothing).ExecuteScalar())
        End Function

        ''' <summary>
        ''' &lt;TransferInCopy&gt; holding a ProductDetail element for each line of the transfer,
        ''' with SNo, CompanyName, ProductName, BatchDescription, ItemCost and MRP. The last two
        ''' arguments are not read.
        ''' </summary>
        Public Shared Function GetTransferInCopyDetail4Print(ByVal con As DbConnection, ByVal params As Hashtable, ByVal arg1 As Integer, ByVal arg2 As String) As String
            Return Convert.ToString(Helper.NewCommand(con, "SELECT xmlelement(name ""TransferInCopy"", xmlagg(xmlelement(name ""ProductDetail"", " &
                "xmlattributes(SNo AS ""SNo"", CompanyName AS ""CompanyName"", ProductName AS ""ProductName"", BatchDescription AS ""BatchDescription"", " &
                "ItemCost AS ""ItemCost"", MRP AS ""MRP"")) ORDER BY SNo))::text FROM TransferInLine " &
                "WHERE TransferInDate = @gDate AND Number = @gNumber AND Series = @gSeries AND FromStoreCode = @SCode AND ToStoreCode = @FSCode", params, Nothing).ExecuteScalar())
        End Function

    End Class
End Namespace
