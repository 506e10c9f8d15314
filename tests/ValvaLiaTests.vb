Imports Fennoren.Shopaid.Interfaces
Imports Fennoren.Web.Help
Imports Fennoren.Web.Interfaces
Imports Npgsql
Imports Xunit

''' <summary>Runs against the sample database that src/App_Data/schema.sql loads.</summary>
Public Class ValvaLiaTests

    ''' <summary>The page's transfer: number 3 of 2017-02-15 into store 2.</summary>
    Private Shared Function PageTransfer(ByVal FromStoreCode As Integer, ByVal TransactionNumber As Integer) As ITIPrint
        ' PlugFormat loads the type Fennoren.TI.Transaction.ValvaLia from this assembly and throws
        ' if it is missing. The properties set below select the transfer to print.
        Dim TIPrint As ITIPrint = TIPrintFormatFactory.PlugFormat("ValvaLia")
        TIPrint.StoreCode = 2
        TIPrint.TerminalNumber = 1
        TIPrint.TransactionDate = "2017-02-15"
        TIPrint.TransactionNumber = TransactionNumber
        TIPrint.TransactionSeries = "TI"
        TIPrint.Mode = ""
        TIPrint.Type = "Transfer In Copy"
        TIPrint.FromStoreCode = FromStoreCode
        Return TIPrint
    End Function

    <Fact>
    Public Sub PrintsTheSampleTransferIn()
        ' CreatePrint returns Object, so this assignment casts it, and the test fails if the
        ' format builds any other report class.
        Dim Rpt As TIPrint4SelteRia = PageTransfer(1, 3).CreatePrint()

        Assert.Equal("Transfer In Copy", Rpt.lblTitle.Text)
        Assert.Equal("Fennoren Anna Nagar", Rpt.lblStoreBrandName.Text)
        ' Every line of the store details ends in vbCrLf, including the last one.
        Assert.Equal("4 Second Avenue," & vbCrLf & "Block B," & vbCrLf & "Chennai - 600040" & vbCrLf &
                     "E-mail : annanagar@fennoren.example" & vbCrLf & "Phone : 044-2626 1234" & vbCrLf & "VAT TIN : 33087654321" & vbCrLf,
                     Rpt.lblStoreDetails.Text)
        Assert.Equal("Fennoren Central", Rpt.lblSupplierName.Text)
        Assert.Equal("12 Harbour Road," & vbCrLf & "Dock Area," & vbCrLf & "Chennai - 600001" & vbCrLf, Rpt.lblSupAddress.Text)
        Assert.Equal("33012345678", Rpt.lblSupTIN.Text)
        Assert.Equal("For Fennoren Anna Nagar", Rpt.lblStoreBrandNameFooter.Text)
        ' The expected text is the series, store code and number: TI, 2 and 3 from PageTransfer.
        Assert.Equal("TI/2/3", Rpt.lblGRNno.Text)
        Assert.Equal("15/02/2017", Rpt.cellGRNDate.Text)
        Assert.Equal("9.00", Rpt.cellTotalQty.Text)
        ' The three line amounts add up to this total: 30.75 + 10.00 + 199.98 = 240.73.
        Assert.Equal("240.73", Rpt.lblTotalAmt.Text)
        Assert.Equal("139.00", Rpt.lblTotMRP.Text)
        Dim Lines As DataTable = CType(Rpt.DataSource, DataSet).Tables(Rpt.DataMember)
        Assert.Equal({30.75, 10.0, 199.98}, Lines.Rows.Cast(Of DataRow)().Select(Function(Row) CDbl(Row("Amt"))))
    End Sub

    <Fact>
    Public Sub StoresWithoutBrandNamePrintTheirStoreNames()
        ' With empty brand names, the expected texts are the plain store names. Finally restores
        ' the sample names so that later tests still see them.
        SetBrandNames("", "")
        Try
            Dim Rpt As TIPrint4SelteRia = PageTransfer(1, 3).CreatePrint()
            Assert.Equal("Anna Nagar Store", Rpt.lblStoreBrandName.Text)
            Assert.Equal("For Anna Nagar Store", Rpt.lblStoreBrandNameFooter.Text)
            Assert.Equal("Central Warehouse", Rpt.lblSupplierName.Text)
        Finally
            SetBrandNames("Fennoren Central", "Fennoren Anna Nagar")
        End Try
    End Sub

    Private Shared Sub SetBrandNames(ByVal Central As String, ByVal AnnaNagar As String)
        Using Con As NpgsqlConnection = Helper.GetConnection()
            Con.Open()
            ' The CASE gives store 1 the Central name and every other row of Store the AnnaNagar
            ' name.
            Dim Cmd As New NpgsqlCommand("UPDATE Store SET StoreBrandName = CASE StoreCode WHEN 1 THEN @Central ELSE @AnnaNagar END", Con)
            Cmd.Parameters.AddWithValue("Central", Central)
            Cmd.Parameters.AddWithValue("AnnaNagar", AnnaNagar)
            Cmd.ExecuteNonQuery()
        End Using
    End Sub

    <Fact>
    Public Sub UnknownTransferEndsInNoRecords()
        ' Transfer number 99 does not exist in the sample data, so CreatePrint must throw instead
        ' of returning an empty report.
        Dim ex = Assert.Throws(Of ApplicationException)(Function() PageTransfer(1, 99).CreatePrint())
        Assert.Equal("No Records", ex.Message)
    End Sub

    <Fact>
    Public Sub UnknownSendingStoreEndsInTheFunctionsMessage()
        Dim ex = Assert.Throws(Of ApplicationException)(Function() PageTransfer(7, 3).CreatePrint())
        ' The expected message names the missing store and the database function.
        Assert.Equal("Store 7 not found - ssp_GetStoreDetails4PrintOut", ex.Message)
    End Sub
End Class
