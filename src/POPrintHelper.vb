Namespace Global.Fennoren.Web.Util4POPrint

    Public Class POPrintHelper

        ''' <summary>
        ''' Runs a store's stored function on a connection of its own and returns its XML, or the
        ''' error's text when the call fails.
        ''' </summary>
        Public Shared Function GetResult4StoredProcedure(ByVal SPName As String, ByVal StoreCode As Integer) As String
            Try
                Using con As System.Data.Common.DbConnection = Fennoren.Web.Help.Helper.GetConnection()
                    con.Open()
                    Dim oParam As New Hashtable
                    oParam.Add("StoreCode", StoreCode)
                    Return Fennoren.Web.Help.Helper.ExecuteXML(con, oParam, SPName, Nothing)
                End Using
            Catch ex As Exception
                Return ex.Message
            End Try
        End Function

    End Class

End Namespace
