Imports Fennoren.Shopaid.Interfaces
Imports Fennoren.Web.Help

<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The seed's transfer as the page sets it, and changes to the seeded rows that a test undoes.
''' </summary>
Module Seed
    Public ReadOnly TransferDate As Date = #3/6/2017#

    Function SetUp(Of T As ITIPrint)(ByVal p As T, Optional ByVal storeCode As Integer = 23, Optional ByVal toStoreCode As Integer = 1, Optional ByVal number As Integer = 25) As T
        p.StoreCode = storeCode
        p.ToStoreCode = toStoreCode
        p.TransactionDate = TransferDate
        p.TransactionNumber = number
        p.TransactionSeries = "TI"
        Return p
    End Function

    ''' <summary>
    ''' Runs sql with values as parameters @p0, @p1, …
    ''' </summary>
    Sub Execute(ByVal sql As String, ByVal ParamArray values() As Object)
        Using con As DbConnection = Helper.GetConnection()
            con.Open()
            Dim params As New Hashtable
            For i As Integer = 0 To values.Length - 1
                params.Add("p" & i, values(i))
            Next
            Helper.NewCommand(con, sql, params, Nothing).ExecuteNonQuery()
        End Using
    End Sub
End Module
