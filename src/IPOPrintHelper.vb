Namespace Global.Fennoren.Web.Util4IPOPrint

    ''' <summary>
    ''' Reads an internal purchase order for its print. Each lookup returns the XML of its stored
    ''' function, or the error's text when the call fails.
    ''' </summary>
    Public Class IPOPrintHelper

        Public Shared Function GetInternalPOCopyHeader4Print(ByVal con As System.Data.Common.DbConnection, ByVal ParamTable As Hashtable, ByVal IsPending As Boolean) As String
            Return GetResult(con, ParamTable, IsPending, "ssp_IndentCopyHeaderXML")
        End Function

        ''' <summary>
        ''' The order's item lines. iOption is not used here.
        ''' </summary>
        Public Shared Function GetInternalPOCopyDetail4Print(ByVal con As System.Data.Common.DbConnection, ByVal ParamTable As Hashtable, ByVal IsPending As Boolean, ByVal iOption As Integer) As String
            Return GetResult(con, ParamTable, IsPending, "ssp_IndentCopyDetailXML")
        End Function

        Private Shared Function GetResult(ByVal con As System.Data.Common.DbConnection, ByVal ParamTable As Hashtable, ByVal IsPending As Boolean, ByVal SPName As String) As String
            Try
                Dim oParam As Hashtable = ParamTable.Clone()
                oParam.Add("IsPending", IsPending)
                Return Fennoren.Web.Help.Helper.ExecuteXML(con, oParam, SPName, Nothing)
            Catch ex As Exception
                Return ex.Message
            End Try
        End Function

    End Class

End Namespace
