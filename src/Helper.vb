Namespace Global.Fennoren.Web.Help

    ''' <summary>
    ''' Shared database and formatting helpers of the print plug-ins.
    ''' </summary>
    Public Class Helper

        ''' <summary>
        ''' A new, unopened connection from the "Fennoren" connection string of the host's config file.
        ''' </summary>
        Public Shared Function GetConnection() As System.Data.Common.DbConnection
            Return New Npgsql.NpgsqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("Fennoren").ConnectionString)
        End Function

        ''' <summary>
        ''' The format string for amounts of a store's precision: "0.00" for 2, "0" for 0.
        ''' </summary>
        Public Shared Function GetPrecision4FormatFnc(ByVal Precision As Integer) As String
            If Precision <= 0 Then Return "0"
            Return "0." & New String("0"c, Precision)
        End Function

        ''' <summary>
        ''' A store's option value for a key, 0 when the store has none.
        ''' </summary>
        Public Shared Function GetOptionValue4ParamKey(ByVal ParamKey As String, ByVal StoreCode As Integer, ByVal con As System.Data.Common.DbConnection, ByVal trans As System.Data.Common.DbTransaction) As Integer
            Dim cmd As System.Data.Common.DbCommand = con.CreateCommand()
            cmd.Transaction = trans
            cmd.CommandText = "SELECT OptionValue FROM Options WHERE ParamKey = @ParamKey AND StoreCode = @StoreCode"
            AddParameter(cmd, "ParamKey", ParamKey)
            AddParameter(cmd, "StoreCode", StoreCode)
            Return CInt(cmd.ExecuteScalar())
        End Function

        ''' <summary>
        ''' Runs a tax breakup stored function with the table's entries as its named parameters and
        ''' fills ds from the XML that it returns. The last two arguments are not used here.
        ''' </summary>
        Public Shared Sub GetTaxBreakUpResult(ByVal con As System.Data.Common.DbConnection, ByVal ParamTable As Hashtable, ByVal SPName As String, ByVal IsXMLResult As Boolean, ByVal trans As System.Data.Common.DbTransaction, ByVal ds As DataSet, ByVal dt As DataTable, ByVal sTableName As String)
            ds.ReadXml(New System.IO.StringReader(ExecuteXML(con, ParamTable, SPName, trans)))
        End Sub

        ''' <summary>
        ''' Runs a stored function that returns XML, with the table's entries as its named parameters.
        ''' </summary>
        Friend Shared Function ExecuteXML(ByVal con As System.Data.Common.DbConnection, ByVal ParamTable As Hashtable, ByVal SPName As String, ByVal trans As System.Data.Common.DbTransaction) As String
            Dim cmd As System.Data.Common.DbCommand = con.CreateCommand()
            cmd.Transaction = trans
            Dim sArgs As New List(Of String)
            For Each oEntry As DictionaryEntry In ParamTable
                sArgs.Add(oEntry.Key & " => @" & oEntry.Key)
                AddParameter(cmd, oEntry.Key, oEntry.Value)
            Next
            cmd.CommandText = "SELECT " & SPName & "(" & String.Join(", ", sArgs) & ")"
            Return cmd.ExecuteScalar()
        End Function

        Private Shared Sub AddParameter(ByVal cmd As System.Data.Common.DbCommand, ByVal sName As String, ByVal oValue As Object)
            Dim oParam As System.Data.Common.DbParameter = cmd.CreateParameter()
            oParam.ParameterName = sName
            oParam.Value = oValue
            cmd.Parameters.Add(oParam)
        End Sub

        ''' <summary>
        ''' The amount in words, in rupees and paise, grouped the Indian way: thousand, lakh, crore.
        ''' For example, 125000.5 gives "Rupees One Lakh Twenty Five Thousand and Fifty Paise Only".
        ''' </summary>
        Public Shared Function AmountInWords(ByVal Amount As Double) As String
            Dim lPaise As Long = Math.Round(Amount * 100)
            Dim sWords As String = "Rupees " & NumberInWords(lPaise \ 100)
            If lPaise Mod 100 <> 0 Then sWords &= " and " & NumberInWords(lPaise Mod 100) & " Paise"
            Return sWords & " Only"
        End Function

        Private Shared ReadOnly Units() As String = {"Zero", "One", "Two", "Three", "Four", "Five", "Six", "Seven", "Eight", "Nine", "Ten", "Eleven", "Twelve", "Thirteen", "Fourteen", "Fifteen", "Sixteen", "Seventeen", "Eighteen", "Nineteen"}
        Private Shared ReadOnly Tens() As String = {"", "", "Twenty", "Thirty", "Forty", "Fifty", "Sixty", "Seventy", "Eighty", "Ninety"}

        Private Shared Function NumberInWords(ByVal Number As Long) As String
            If Number >= 10000000 Then Return JoinWords(NumberInWords(Number \ 10000000) & " Crore", Number Mod 10000000)
            If Number >= 100000 Then Return JoinWords(NumberInWords(Number \ 100000) & " Lakh", Number Mod 100000)
            If Number >= 1000 Then Return JoinWords(NumberInWords(Number \ 1000) & " Thousand", Number Mod 1000)
            If Number >= 100 Then Return JoinWords(Units(Number \ 100) & " Hundred", Number Mod 100)
            If Number >= 20 Then Return Tens(Number \ 10) & If(Number Mod 10 <> 0, " " & Units(Number Mod 10), "")
            Return Units(Number)
        End Function

        Private Shared Function JoinWords(ByVal sHead As String, ByVal Rest As Long) As String
            If Rest = 0 Then Return sHead
            Return sHead & " " & NumberInWords(Rest)
        End Function

    End Class

End Namespace
