' Builds a printable transfer-in copy for one transfer between two stores. CreatePrint opens the
' connection, loads the receiving store and the transfer header XML, and creates the report. It
' then fills the report through GetStoreDetails, GetHeaderInformation and GetDetailsInformation.
' These methods share state only through instance fields: the print parameters set via the
' properties, the connection Con, the Header string and the report RptTI. Each stored-procedure
' result is checked for its expected root element before parsing, and a result without it is
' raised as an ApplicationException.
Imports System
Imports System.Collections
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Xml
Imports System.Text
Imports System.IO
Imports Fennoren.Shopaid
Imports Fennoren.Shopaid.Common
Imports Fennoren.Shopaid.Exceptions
Imports Fennoren.Shopaid.Security
Imports Fennoren.Shopaid.Interfaces
Imports Fennoren.Shopaid.Data4Sql
Imports Fennoren.Web.Help
''' <summary>
''' Callers set StoreCode, FromStoreCode, TransactionDate, TransactionNumber and Type before calling
''' CreatePrint, since those values drive every query and the report title.
''' </summary>
Public Class ValvaLia
    Implements ITIPrint
    ''' <summary>
    ''' Opened in CreatePrint and reused by the detail query in GetDetailsInformation.
    ''' </summary>
    Dim Con As DbConnection
    Dim Print_FilePath As String
    Dim Print_ImagePath As String
    Dim Print_Mode As String
    Dim Print_StoreCode As Integer
    Dim Print_TerminalNumber As Integer
    Dim Print_TransactionDate As Date
    Dim Print_TransactionNumber As Integer
    Dim Print_TransactionSeries As String
    Dim Print_Type As String
    Dim Print_FromStoreCode As Integer
    ''' <summary>
    ''' Keys gDate, gNumber, FSCode and SCode carry the transfer date, number, sending store and
    ''' receiving store; the table is rebuilt before each query that takes it.
    ''' </summary>
    Dim ParamTable As Hashtable
    ''' <summary>
    ''' Transfer header XML; GetHeaderInformation refuses it unless it contains a TransferInCopy
    ''' element.
    ''' </summary>
    Dim Header As String
    Dim Detail As String
    Dim HeaderXML As XmlDocument
    Dim TIHeaderNode As XmlNode
    Dim StoreAddress As StringBuilder
    Dim FromStoreAddress As StringBuilder
    Dim SR As StringReader
    Dim DS As DataSet
    Dim RptTI As TIPrint4SelteRia
    Dim TotAmount As Decimal = 0.0
    Dim TotMRP As Decimal = 0.0
    ''' <summary>
    ''' Receiving store's display name, used both in the report heading and in the footer line.
    ''' </summary>
    Dim CurBrandStoreName As String

    Dim StoreXML As XmlDocument
    Dim StoreNode As XmlNode
    Dim StoreDetails As String

    Dim FromStoreXML As XmlDocument
    Dim FromStoreNode As XmlNode
    Dim FromStoreDetails As String

    Dim Precision As String
    Dim Precision4Qty As String

    Dim S As Store

    Dim Precision4XRpt As String
    Dim Precision4Trans As String

    ''' <summary>
    ''' Returns the filled report typed as Object. The report is created before the three fill calls
    ''' because each of them writes into its labels, cells or data source.
    ''' </summary>
    Public Function CreatePrint() As Object Implements Interfaces.ITIPrint.CreatePrint
        Try

            Con = Helper.GetConnection()
            ' Open is called only when needed, because calling it on a connection that is already
            ' open raises an error.
            If Con.State <> ConnectionState.Open Then
                Con.Open()
            End If

            ' The store is looked up with a filter built from the code, e.g. code 2 gives
            ' "StoreCode = 2".
            S = New Store("StoreCode = " & Print_StoreCode, Con)
            Precision = Helper.GetPrecision4FormatFnc(S.Precision)
            Precision4Qty = Helper.GetPrecision4XtraReportQty(Con, False, Print_StoreCode)

            ParamTable = New Hashtable()
            ParamTable.Add("gDate", Print_TransactionDate)
            ParamTable.Add("gNumber", Print_TransactionNumber)
            ParamTable.Add("FSCode", Print_FromStoreCode)
            ParamTable.Add("SCode", Print_StoreCode)
            ' The header is only fetched here; it is parsed later in GetHeaderInformation.
            Header = Fennoren.Web.Util4TIPrint.TIPrintHelper.GetTransferInCopyHeader4Print(Con, ParamTable)

            RptTI = New TIPrint4SelteRia()
            GetStoreDetails()
            GetHeaderInformation()
            GetDetailsInformation()

        Catch ex As Exception
            Throw ex
        End Try
        Return RptTI
    End Function

    ''' <summary>
    ''' Calls the store-details procedure twice, first for the receiving store and then for the
    ''' sending store. A result without a StoreDetails element becomes an ApplicationException
    ''' carrying the returned text and the procedure name. Apart from StoreBrandName, every
    ''' attribute read here must be present, and blank values come through as empty strings.
    ''' </summary>
    Sub GetStoreDetails()
        Try
            StoreDetails = Helper.GetResult4StoredProcedure("ssp_GetStoreDetails4PrintOut", Print_StoreCode)
            If StoreDetails.Contains("<StoreDetails>") Then
                StoreXML = New XmlDocument()
                StoreXML.LoadXml(StoreDetails)
            Else
                Throw New ApplicationException(StoreDetails & " - ssp_GetStoreDetails4PrintOut")
            End If
            ' The XPath picks the first Store under StoreDetails, so if several come back, only
            ' the first is printed.
            StoreNode = StoreXML.DocumentElement.SelectSingleNode("//StoreDetails/Store")

            ' The brand name is preferred for the receiving store, with the plain store name
            ' as the fallback when the brand name is missing or empty.
            If StoreNode.Attributes("StoreBrandName") IsNot Nothing AndAlso StoreNode.Attributes("StoreBrandName").Value <> "" Then
                CurBrandStoreName = StoreNode.Attributes("StoreBrandName").Value
            Else
                CurBrandStoreName = StoreNode.Attributes("StoreName").Value
            End If

            StoreAddress = New StringBuilder()
            ' Each address line is added only when non-empty and ends in a comma and line break,
            ' while city and pincode are always added. Example: Address1 "A", Address2 "",
            ' Address3 "C", city "X", pincode "1" gives "A," then "C," then "X - 1" on separate
            ' lines.
            If StoreNode.Attributes("Address1").Value <> "" Then
                StoreAddress.Append(StoreNode.Attributes("Address1").Value & "," & vbCrLf)
            End If
            If StoreNode.Attributes("Address2").Value <> "" Then
                StoreAddress.Append(StoreNode.Attributes("Address2").Value & "," & vbCrLf)
            End If
            If StoreNode.Attributes("Address3").Value <> "" Then
                StoreAddress.Append(StoreNode.Attributes("Address3").Value & "," & vbCrLf)
            End If
            StoreAddress.Append(StoreNode.Attributes("CityName").Value & " - " & StoreNode.Attributes("Pincode").Value & vbCrLf)

            ' Contact lines get a label and are added only when a value is present.
            If StoreNode.Attributes("Email").Value <> "" Then
                StoreAddress.Append("E-mail : " & StoreNode.Attributes("Email").Value & vbCrLf)
            End If
            If StoreNode.Attributes("LandLine").Value <> "" Then
                StoreAddress.Append("Phone : " & StoreNode.Attributes("LandLine").Value & vbCrLf)
            End If
            If StoreNode.Attributes("TINNumber").Value <> "" Then
                StoreAddress.Append("VAT TIN : " & StoreNode.Attributes("TINNumber").Value & vbCrLf)
            End If


            ' The report title comes straight from the Type property.
            RptTI.lblTitle.Text = Print_Type
            RptTI.lblStoreBrandName.Text = CurBrandStoreName
            RptTI.lblStoreDetails.Text = StoreAddress.ToString()

            ' Same check and parse as for the receiving store, now for the sending store, which is
            ' shown as the supplier.
            FromStoreDetails = Helper.GetResult4StoredProcedure("ssp_GetStoreDetails4PrintOut", Print_FromStoreCode)
            If FromStoreDetails.Contains("<StoreDetails>") Then
                FromStoreXML = New XmlDocument()
                FromStoreXML.LoadXml(FromStoreDetails)
            Else
                Throw New ApplicationException(FromStoreDetails & " - ssp_GetStoreDetails4PrintOut")
            End If
            FromStoreAddress = New StringBuilder()

            FromStoreNode = FromStoreXML.DocumentElement.SelectSingleNode("//StoreDetails/Store")

            ' Same address-building rules as the receiving store: skip empty lines, then always
            ' add city and pincode.
            If FromStoreNode.Attributes("Address1").Value <> "" Then
                FromStoreAddress.Append(FromStoreNode.Attributes("Address1").Value & "," & vbCrLf)
            End If
            If FromStoreNode.Attributes("Address2").Value <> "" Then
                FromStoreAddress.Append(FromStoreNode.Attributes("Address2").Value & "," & vbCrLf)
            End If
            If FromStoreNode.Attributes("Address3").Value <> "" Then
                FromStoreAddress.Append(FromStoreNode.Attributes("Address3").Value & "," & vbCrLf)
            End If
            FromStoreAddress.Append(FromStoreNode.Attributes("CityName").Value & " - " & FromStoreNode.Attributes("Pincode").Value & vbCrLf)

            ' The sending store shows its brand name with the same fallback, and its e-mail
            ' and phone are not printed.
            If FromStoreNode.Attributes("StoreBrandName") IsNot Nothing AndAlso FromStoreNode.Attributes("StoreBrandName").Value <> "" Then
                RptTI.lblSupplierName.Text = FromStoreNode.Attributes("StoreBrandName").Value
            Else
                RptTI.lblSupplierName.Text = FromStoreNode.Attributes("StoreName").Value
            End If
            RptTI.lblSupAddress.Text = FromStoreAddress.ToString()
            ' When TINNumber is empty, the supplier TIN label keeps the text it already had.
            If FromStoreNode.Attributes("TINNumber").Value <> "" Then
                RptTI.lblSupTIN.Text = FromStoreNode.Attributes("TINNumber").Value
            End If


            RptTI.lblStoreBrandNameFooter.Text = "For " & CurBrandStoreName


        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Parses Header and fails with "No Records" when it lacks TransferInCopy. Each attribute is
    ''' copied only when present, so a missing attribute leaves that label's text unchanged.
    ''' </summary>
    Sub GetHeaderInformation()
        Try
            If Header.Contains("<TransferInCopy>") Then
                HeaderXML = New XmlDocument()
                HeaderXML.LoadXml(Header)
            Else
                Throw New ApplicationException("No Records")
            End If

            ' Only the first TransferIn element under TransferInCopy is read.
            TIHeaderNode = HeaderXML.DocumentElement.SelectSingleNode("//TransferInCopy/TransferIn")

            If Not TIHeaderNode.Attributes("TransferInDate") Is Nothing Then
                RptTI.cellGRNDate.Text = TIHeaderNode.Attributes("TransferInDate").Value
            End If
            If Not TIHeaderNode.Attributes("TransferInNumber") Is Nothing Then
                RptTI.lblGRNno.Text = TIHeaderNode.Attributes("TransferInNumber").Value
            End If
            If Not TIHeaderNode.Attributes("NetQuantity") Is Nothing Then
                RptTI.cellTotalQty.Text = Format(TIHeaderNode.Attributes("NetQuantity").Value, "FIXED")
            End If

            If Not TIHeaderNode.Attributes("Remarks") Is Nothing Then
                RptTI.lblRemarks.Text = TIHeaderNode.Attributes("Remarks").Value
            End If

        Catch ex As Exception
            Throw ex

        End Try
    End Sub

    ''' <summary>
    ''' Loads the item rows for the same transfer keys into DS, adds the computed Amt column, and
    ''' sums the totals. It then binds each detail cell of the report to the ProductDetail table.
    ''' Totals and Amt are computed from the first table of DS, while the bindings name
    ''' ProductDetail.
    ''' </summary>
    Sub GetDetailsInformation()
        Try
            ParamTable = New Hashtable()
            ParamTable.Add("gDate", Print_TransactionDate)
            ParamTable.Add("gNumber", Print_TransactionNumber)
            ParamTable.Add("FSCode", Print_FromStoreCode)
            ParamTable.Add("SCode", Print_StoreCode)
            DS = New DataSet()

            ' Rebuilds the same four parameters as CreatePrint so this query matches the header
            ' for the same transfer.
            Helper.GetResult(Con, ParamTable, "ssp_TransferInCopyDetailXML", True, , DS)
            ' Amt is added after loading so each row can hold its line amount. The column is typed
            ' Double, so the two-decimal text assigned below is converted back to a number.
            Dim AmtColumn As New DataColumn("Amt", System.Type.GetType("System.Double"))
            DS.Tables(0).Columns.Add(AmtColumn)

            ' TotAmount sums ItemCost times Quantity, but TotMRP adds MRP once per row without
            ' Quantity. Example: rows (cost 10, qty 3, MRP 15) and (cost 2.5, qty 4, MRP 4)
            ' give TotAmount 40 and TotMRP 19. A DBNull in any of these columns throws and
            ' aborts the print. Both start from zero on each CreatePrint.
            TotAmount = 0
            TotMRP = 0
            For Each dr As Object In DS.Tables(0).Rows
                TotAmount = TotAmount + (dr("ItemCost") * dr("Quantity"))
                TotMRP = TotMRP + dr("MRP")
            Next
            For Each dr As DataRow In DS.Tables(0).Rows
                ' A second pass over the rows uses CDbl. Example: cost 2.5 and quantity 4 give
                ' "10.00", which is stored as 10 in the Double column.
                dr("Amt") = String.Format("{0:F2}", CDbl(dr("ItemCost")) * CDbl(dr("Quantity")))
            Next

            ' This format string is applied only to the Amt binding; the other bound cells show
            ' their raw values.
            Precision4XRpt = Helper.GetPrecision4Reports()

            ' DataMember selects the table that drives the report's detail rows, and the cell
            ' bindings below use paths into that same table.
            RptTI.DataSource = DS
            RptTI.DataMember = "ProductDetail"
            RptTI.cellSNo.DataBindings.Add("Text", DS, "ProductDetail.SNo")
            RptTI.cellCompanyName.DataBindings.Add("Text", DS, "ProductDetail.CompanyName")
            RptTI.cellPName.DataBindings.Add("Text", DS, "ProductDetail.ProductName")
            RptTI.CellBarCode.DataBindings.Add("Text", DS, "ProductDetail.BatchDescription")
            RptTI.cellQty.DataBindings.Add("Text", DS, "ProductDetail.Quantity")
            RptTI.CellPrice.DataBindings.Add("Text", DS, "ProductDetail.ItemCost")
            RptTI.cellAmount.DataBindings.Add("Text", DS, "ProductDetail.Amt", Precision4XRpt)
            RptTI.cellMRP.DataBindings.Add("Text", DS, "ProductDetail.MRP")
            ' The FIXED format always shows two decimals, so a TotAmount of 40 prints as 40.00.
            RptTI.lblTotalAmt.Text = Format(TotAmount, "FIXED")
            RptTI.lblTotMRP.Text = Format(TotMRP, "FIXED")


        Catch ex As Exception
            Throw ex
        End Try
    End Sub



    Public Property FilePath() As String Implements Interfaces.ITIPrint.FilePath
        Get
            Return Print_FilePath
        End Get
        Set(ByVal Value As String)
            Print_FilePath = Value
        End Set
    End Property
    Public Property ImagePath() As String Implements Fennoren.Shopaid.Interfaces.IPrint.ImagePath
        Get
            Return Print_ImagePath
        End Get
        Set(ByVal Value As String)
            Print_ImagePath = Value
        End Set
    End Property
    Public Property Mode() As String Implements Interfaces.ITIPrint.Mode
        Get
            Return Print_Mode
        End Get
        Set(ByVal Value As String)
            Print_Mode = Value
        End Set
    End Property
    Public Property StoreCode() As Integer Implements Interfaces.ITIPrint.StoreCode
        Get
            Return Print_StoreCode
        End Get
        Set(ByVal Value As Integer)
            Print_StoreCode = Value
        End Set
    End Property
    Public Property TerminalNumber() As Integer Implements Interfaces.ITIPrint.TerminalNumber
        Get
            Return Print_TerminalNumber
        End Get
        Set(ByVal Value As Integer)
            Print_TerminalNumber = Value
        End Set
    End Property
    Public Property TransactionDate() As Date Implements Interfaces.ITIPrint.TransactionDate
        Get
            Return Print_TransactionDate
        End Get
        Set(ByVal Value As Date)
            Print_TransactionDate = Value
        End Set
    End Property
    Public Property TransactionNumber() As Integer Implements Interfaces.ITIPrint.TransactionNumber
        Get
            Return Print_TransactionNumber
        End Get
        Set(ByVal Value As Integer)
            Print_TransactionNumber = Value
        End Set
    End Property

    Public Property TransactionSeries() As String Implements Interfaces.ITIPrint.TransactionSeries
        Get
            Return Print_TransactionSeries
        End Get
        Set(ByVal Value As String)
            Print_TransactionSeries = Value
        End Set
    End Property
    Public Property FromStoreCode() As Integer Implements Interfaces.ITIPrint.FromStoreCode
        Get
            Return Print_FromStoreCode
        End Get
        Set(ByVal Value As Integer)
            Print_FromStoreCode = Value
        End Set
    End Property
    Public Property Type() As String Implements Interfaces.ITIPrint.Type
        Get
            Return Print_Type
        End Get
        Set(ByVal Value As String)
            Print_Type = Value
        End Set
    End Property
End Class
