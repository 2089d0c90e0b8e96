Namespace Global.Fennoren.Shopaid.Data4Sql

    ''' <summary>
    ''' A store row, loaded by a filter on the Stores table such as "StoreCode=1".
    ''' </summary>
    Public Class Store

        Private m_Precision As Integer

        Public Sub New(ByVal Filter As String, ByVal con As System.Data.Common.DbConnection)
            Dim cmd As System.Data.Common.DbCommand = con.CreateCommand()
            cmd.CommandText = "SELECT Precision FROM Stores WHERE " & Filter
            Using reader As System.Data.Common.DbDataReader = cmd.ExecuteReader()
                If reader.Read() Then m_Precision = reader("Precision")
            End Using
        End Sub

        Public ReadOnly Property Precision() As Integer
            Get
                Return m_Precision
            End Get
        End Property

    End Class

    Public Class Setup

        ''' <summary>
        ''' The client's name from the setup table.
        ''' </summary>
        Public Shared Function GetClientName(ByVal con As System.Data.Common.DbConnection) As String
            Dim cmd As System.Data.Common.DbCommand = con.CreateCommand()
            cmd.CommandText = "SELECT ClientName FROM Setup"
            Return cmd.ExecuteScalar()
        End Function

    End Class

End Namespace
