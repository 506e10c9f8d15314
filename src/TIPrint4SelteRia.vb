Imports DevExpress.XtraReports.UI

''' <summary>
''' The transfer-in copy layout: both stores and the transfer in the header, a table row for
''' each product line, the totals and the signature in the footer. ValvaLia fills it.
''' </summary>
Public Class TIPrint4SelteRia
    Inherits XtraReport

    Public lblTitle, lblStoreBrandName, lblStoreDetails, lblSupplierName, lblSupAddress, lblTotalAmt, lblTotMRP, lblStoreBrandNameFooter As New XRLabel
    Public lblSupTIN As New XRLabel With {.Text = "-"}
    Public lblGRNno As New XRLabel With {.Text = "-"}
    Public lblRemarks As New XRLabel With {.Text = "-"}
    Public cellGRNDate As New XRTableCell With {.Text = "-"}
    Public cellTotalQty As New XRTableCell With {.Text = "-"}
    Public cellSNo, cellCompanyName, cellPName, CellBarCode, cellQty, CellPrice, cellAmount, cellMRP As New XRTableCell

    Public Sub New()
        Dim Header As New ReportHeaderBand()
        Header.Controls.AddRange({lblTitle, lblStoreBrandName, lblStoreDetails, lblSupplierName, lblSupAddress, lblSupTIN, lblGRNno, TableOf(cellGRNDate), lblRemarks})
        Dim Detail As New DetailBand()
        Detail.Controls.Add(TableOf(cellSNo, cellCompanyName, cellPName, CellBarCode, cellQty, CellPrice, cellAmount, cellMRP))
        Dim Footer As New ReportFooterBand()
        Footer.Controls.AddRange({TableOf(cellTotalQty), lblTotalAmt, lblTotMRP, lblStoreBrandNameFooter})
        Bands.AddRange({Header, Detail, Footer})
    End Sub

    Private Shared Function TableOf(ByVal ParamArray Cells() As XRTableCell) As XRTable
        Dim Row As New XRTableRow()
        Row.Controls.AddRange(Cells)
        Dim Table As New XRTable()
        Table.Controls.Add(Row)
        Return Table
    End Function
End Class
