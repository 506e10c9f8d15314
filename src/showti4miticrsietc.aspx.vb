' Page that builds the ValvaLia transfer-in print through the format factory with fixed parameters
' and shows it in the report viewer. If anything fails, it hides the viewer and toolbar and shows
' the formatted error message instead.
Imports System.Web.UI.WebControls
Imports DevExpress.XtraReports
Imports DevExpress.XtraReports.Web
Imports Fennoren.Web.Interfaces
Imports Fennoren.Web.Help

Imports System.Web.UI

Imports Fennoren.Shopaid
Imports Fennoren.Shopaid.Common
Imports Fennoren.Shopaid.Interfaces

Imports Interfaces = Fennoren.Shopaid.Interfaces

Partial Public Class ShowTI4ValvaLia
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            Dim TIPrint As Interfaces.ITIPrint = TIPrintFormatFactory.PlugFormat("ValvaLia")

            TIPrint.StoreCode = 2
            TIPrint.TerminalNumber = 1
            ' The string is converted to a Date by Visual Basic's implicit conversion.
            TIPrint.TransactionDate = "2017-02-15"
            TIPrint.TransactionNumber = 3
            TIPrint.TransactionSeries = "TI"
            TIPrint.FilePath = "E:\Projects\Web\Shared\eshopaid\shopaid\transferoutpages\transferouts\Wonder\1"
            TIPrint.Mode = ""
            TIPrint.Type = "Transfer In Copy"
            TIPrint.FromStoreCode = 1
            ' CreatePrint returns Object, so the assignment to Report depends on it being a report
            ' instance.
            Dim xrpt = TIPrint.CreatePrint()
            rptViewer.Report = xrpt
        Catch ex As Exception
            rptViewer.Visible = False
            ReportToolbar1.Visible = False
            lblResult.Visible = True
            lblResult.Text = Helper.FormatErrorMessage(ex)
        End Try
    End Sub
End Class
