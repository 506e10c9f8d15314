Imports System.Configuration
Imports System.Data.Common
Imports System.IO
Imports System.Web
Imports Npgsql

Namespace Global.Fennoren.Web.Help

    ''' <summary>
    ''' Database and format helpers of the print formats. Each stored procedure is a database
    ''' function, called by name with its values as parameters.
    ''' </summary>
    Public Class Helper

        Public Shared Function GetConnection() As DbConnection
            Return New NpgsqlConnection(ConfigurationManager.ConnectionStrings("Shopaid").ConnectionString)
        End Function

        ''' <summary>"SELECT * FROM Name(Key => @Key, ...)" with each entry of Params as a named argument.</summary>
        Friend Shared Function CreateCommand(ByVal Con As DbConnection, ByVal Name As String, ByVal Params As Hashtable) As DbCommand
            Dim Cmd As DbCommand = Con.CreateCommand()
            Dim Args As New List(Of String)
            For Each Entry As DictionaryEntry In Params
                Args.Add(Entry.Key & " => @" & Entry.Key)
                Cmd.Parameters.Add(New NpgsqlParameter(CStr(Entry.Key), Entry.Value))
            Next
            Cmd.CommandText = "SELECT * FROM " & Name & "(" & String.Join(", ", Args) & ")"
            Return Cmd
        End Function

        Public Shared Function GetResult4StoredProcedure(ByVal Name As String, ByVal Value As Object) As String
            Using Con As DbConnection = GetConnection()
                Con.Open()
                Dim Cmd As DbCommand = Con.CreateCommand()
                Cmd.CommandText = "SELECT * FROM " & Name & "(@Value)"
                Cmd.Parameters.Add(New NpgsqlParameter("Value", Value))
                Return Cmd.ExecuteScalar()
            End Using
        End Function

        ''' <summary>
        ''' With IsXML the function's XML text is read into DS; without it the rows it returns
        ''' are loaded into DS as the table TableName.
        ''' </summary>
        Public Shared Sub GetResult(ByVal Con As DbConnection, ByVal Params As Hashtable, ByVal Name As String, ByVal IsXML As Boolean, Optional ByVal TableName As String = "Table", Optional ByRef DS As DataSet = Nothing)
            Dim Cmd As DbCommand = CreateCommand(Con, Name, Params)
            If IsXML Then
                DS.ReadXml(New StringReader(Cmd.ExecuteScalar()))
            Else
                Using Reader As DbDataReader = Cmd.ExecuteReader()
                    DS.Load(Reader, LoadOption.OverwriteChanges, TableName)
                End Using
            End If
        End Sub

        ''' <summary>A Format pattern with that many decimals: "0.00" for 2, "0" for none.</summary>
        Public Shared Function GetPrecision4FormatFnc(ByVal Precision As Integer) As String
            Return If(Precision > 0, "0." & New String("0"c, Precision), "0")
        End Function

        ''' <summary>
        ''' The report format of quantities at the store's quantity precision: "{0:f3}" for 3,
        ''' or "{0:n3}" with group separators.
        ''' </summary>
        Public Shared Function GetPrecision4XtraReportQty(ByVal Con As DbConnection, ByVal WithGroupSeparator As Boolean, ByVal StoreCode As Integer) As String
            Dim Cmd As DbCommand = Con.CreateCommand()
            Cmd.CommandText = "SELECT QtyPrecision FROM Store WHERE StoreCode = @StoreCode"
            Cmd.Parameters.Add(New NpgsqlParameter("StoreCode", StoreCode))
            Return "{0:" & If(WithGroupSeparator, "n", "f") & Cmd.ExecuteScalar() & "}"
        End Function

        Public Shared Function GetPrecision4Reports() As String
            Return ConfigurationManager.AppSettings("Precision4Reports")
        End Function

        Public Shared Function FormatErrorMessage(ByVal ex As Exception) As String
            Return HttpUtility.HtmlEncode(ex.Message)
        End Function
    End Class

End Namespace
