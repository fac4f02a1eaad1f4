Imports Fennoren.Web.Help

Namespace Global.Fennoren.Shopaid.Data4Sql
    Public Class Setup
        Public Shared Function GetClientName(ByVal con As DbConnection) As String
            ' Takes the ClientName of the first row of Client. With no row, Convert.ToString turns
            ' the Nothing from ExecuteScalar into "".
            Return Convert.ToString(Helper.NewCommand(con, "SELECT ClientName FROM Client", New Hashtable, Nothing).ExecuteScalar())
        End Function
    End Class
End Namespace
