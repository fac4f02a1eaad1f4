Imports Npgsql

Namespace Global.Fennoren.Web.Help
    ''' <summary>
    ''' Connection, configuration, option and procedure helpers of the print formats. The database
    ''' is PostgreSQL through Npgsql, and the procedures are PostgreSQL functions.
    ''' </summary>
    Public Class Helper

        ''' <summary>
        ''' A new, closed connection from the connection string "Shopaid".
        ''' </summary>
        Public Shared Function GetConnection() As DbConnection
            Return New NpgsqlConnection(ConfigurationManager.ConnectionStrings("Shopaid").ConnectionString)
        End Function

        Public Shared Function GetWebConfigValue(ByVal key As String) As String
            Return ConfigurationManager.AppSettings(key)
        End Function

        ''' <summary>
        ''' The value of option key for the store, or "" when there is none.
        ''' </summary>
        Public Shared Function GetOptionValue4ParamKey(ByVal key As String, ByVal storeCode As Integer, ByVal con As DbConnection, ByVal transaction As DbTransaction) As String
            Dim params As New Hashtable From {{"ParamKey", key}, {"StoreCode", storeCode}}
            Return Convert.ToString(NewCommand(con, "SELECT OptionValue FROM Options WHERE ParamKey = @ParamKey AND StoreCode = @StoreCode", params, transaction).ExecuteScalar())
        End Function

        ''' <summary>
        ''' The Format() pattern for that many decimals: 2 gives "0.00", 0 gives "0".
        ''' </summary>
        Public Shared Function GetPrecision4FormatFnc(ByVal precision As Integer) As String
            If precision <= 0 Then Return "0"
            Return "0." & New String("0"c, precision)
        End Function

        ''' <summary>
        ''' The Format() pattern for the store's quantities, from its Precision. Only con and
        ''' storeCode are read.
        ''' </summary>
        Public Shared Function GetPrecision4XtraReportQty(ByVal con As DbConnection, ByVal flag1 As Boolean, ByVal storeCode As Integer, ByVal flag2 As Boolean, ByVal arg1 As Object, ByVal flag3 As Boolean, ByVal arg2 As Object) As String
            Dim params As New Hashtable From {{"StoreCode", storeCode}}
            Return GetPrecision4FormatFnc(CInt(NewCommand(con, "SELECT Precision FROM Store WHERE StoreCode = @StoreCode", params, Nothing).ExecuteScalar()))
        End Function

        ''' <summary>
        ''' Calls the procedure for the store on a connection of its own and returns its text, or
        ''' the error's text when the call fails.
        ''' </summary>
        Public Shared Function GetResult4StoredProcedure(ByVal name As String, ByVal storeCode As Integer) As String
            Dim con As DbConnection = GetConnection()
            Try
                con.Open()
                Return Convert.ToString(NewCommand(con, "SELECT " & name & "(@StoreCode)", New Hashtable From {{"StoreCode", storeCode}}, Nothing).ExecuteScalar())
            Catch ex As Exception
                Return ex.Message
            Finally
                con.Close()
            End Try
        End Function

        ''' <summary>
        ''' Fills dataSet with the rows of the procedure, its parameters passed by name. Only con,
        ''' params, name, transaction and dataSet are read.
        ''' </summary>
        Public Shared Sub GetResult(ByVal con As DbConnection, ByVal params As Hashtable, ByVal name As String, ByVal isProcedure As Boolean, ByVal transaction As DbTransaction, ByVal dataSet As DataSet, ByVal arg1 As Object, ByVal arg2 As Object)
            Dim args As New List(Of String)
            For Each key As String In params.Keys
                args.Add(key & " => @" & key)
            Next
            Dim cmd As DbCommand = NewCommand(con, "SELECT * FROM " & name & "(" & String.Join(", ", args) & ")", params, transaction)
            Call New NpgsqlDataAdapter(CType(cmd, NpgsqlCommand)).Fill(dataSet)
        End Sub

        ''' <summary>
        ''' A command with each entry of params as a parameter of that name.
        ''' </summary>
        Friend Shared Function NewCommand(ByVal con As DbConnection, ByVal sql As String, ByVal params As Hashtable, ByVal transaction As DbTransaction) As DbCommand
            Dim cmd As DbCommand = con.CreateCommand()
            cmd.CommandText = sql
            cmd.Transaction = transaction
            For Each key As String In params.Keys
                Dim param As DbParameter = cmd.CreateParameter()
                param.ParameterName = key
                param.Value = params(key)
                cmd.Parameters.Add(param)
            Next
            Return cmd
        End Function

    End Class
End Namespace
