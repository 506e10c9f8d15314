Imports System.Data.Common
Imports Fennoren.Web.Help

Namespace Global.Fennoren.Web.Util4TIPrint

    Public Class TIPrintHelper
        ''' <summary>
        ''' The header of the transfer that the date, number and the two store codes select, as
        ''' TransferInCopy XML, or an empty text where there is none.
        ''' </summary>
        Public Shared Function GetTransferInCopyHeader4Print(ByVal Con As DbConnection, ByVal ParamTable As Hashtable) As String
            Return Helper.CreateCommand(Con, "ssp_TransferInCopyHeaderXML", ParamTable).ExecuteScalar()
        End Function
    End Class

End Namespace
