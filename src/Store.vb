Imports System.Data.Common

Namespace Global.Fennoren.Shopaid.Common

    ''' <summary>The store that a filter such as "StoreCode = 2" selects.</summary>
    Public Class Store
        ''' <summary>
        ''' The value is read once from the database in the constructor.
        ''' </summary>
        Public ReadOnly Property Precision As Integer

        Public Sub New(ByVal Filter As String, ByVal Con As DbConnection)
            Dim Cmd As DbCommand = Con.CreateCommand()
            ' Filter is appended to the SQL text as written, and ExecuteScalar reads Precision
            ' from the first matching row, so Con must already be open.
            Cmd.CommandText = "SELECT Precision FROM Store WHERE " & Filter
            Precision = Cmd.ExecuteScalar()
        End Sub
    End Class

End Namespace
