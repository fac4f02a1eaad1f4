Imports Fennoren.Web.Help

Namespace Global.Fennoren.Shopaid.Data4Sql
    ''' <summary>
    ''' The store row that the filter picks, e.g. "StoreCode=23", with its Precision and TimeDiff.
    ''' </summary>
    Public Class Store
        Public ReadOnly Property Precision As Integer
        Public ReadOnly Property TimeDiff As String

        Public Sub New(ByVal filter As String, ByVal con As DbConnection)
            Using reader As DbDataReader = Helper.NewCommand(con, "SELECT Precision, TimeDiff FROM Store WHERE " & filter, New Hashtable, Nothing).ExecuteReader()
                If Not reader.Read() Then Throw New ApplicationException("Store not found: " & filter)
                Precision = reader.GetInt32(0)
                TimeDiff = reader.GetString(1)
            End Using
        End Sub
    End Class
End Namespace
