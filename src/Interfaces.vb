Namespace Global.Fennoren.Shopaid.Interfaces

    Public Interface IPrint
        Property ImagePath() As String
    End Interface

    ''' <summary>
    ''' A print format for a transfer in: the caller sets the transfer's keys, then CreatePrint
    ''' returns the filled report.
    ''' </summary>
    Public Interface ITIPrint
        Inherits IPrint
        Function CreatePrint() As Object
        Property FilePath() As String
        Property Mode() As String
        Property StoreCode() As Integer
        Property TerminalNumber() As Integer
        Property TransactionDate() As Date
        Property TransactionNumber() As Integer
        Property TransactionSeries() As String
        Property Type() As String
        Property FromStoreCode() As Integer
    End Interface

End Namespace
