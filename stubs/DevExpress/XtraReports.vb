' A stand-in for DevExpress XtraReports, written for this project from its callers: a report
' holds bands of labels and table cells with their data bindings, and the ReportViewer renders
' it as plain HTML. No paging, export, printing or styling. See the README.
Imports System.Data
Imports System.Web
Imports System.Web.UI
Imports DevExpress.XtraReports.UI

Namespace DevExpress.XtraReports.UI

    Public Class XtraReport
        Public Property DataSource As Object
        Public Property DataMember As String
        Public ReadOnly Property Bands As New List(Of Band)
    End Class

    Public Class XRControl
        Friend ReadOnly HtmlTag As String
        Public Property Text As String
        Public ReadOnly Property Controls As New List(Of XRControl)
        Public ReadOnly Property DataBindings As New XRBindingCollection

        Public Sub New()
            Me.New("div")
        End Sub

        Protected Sub New(HtmlTag As String)
            Me.HtmlTag = HtmlTag
        End Sub
    End Class

    Public Class XRLabel
        Inherits XRControl
    End Class

    Public Class XRTable
        Inherits XRControl

        Public Sub New()
            MyBase.New("table")
        End Sub
    End Class

    Public Class XRTableRow
        Inherits XRControl

        Public Sub New()
            MyBase.New("tr")
        End Sub
    End Class

    Public Class XRTableCell
        Inherits XRControl

        Public Sub New()
            MyBase.New("td")
        End Sub
    End Class

    Public MustInherit Class Band
        Inherits XRControl
    End Class

    Public Class ReportHeaderBand
        Inherits Band
    End Class

    ''' <summary>Printed once for each row of the report's data.</summary>
    Public Class DetailBand
        Inherits Band
    End Class

    Public Class ReportFooterBand
        Inherits Band
    End Class

    Public Class XRBinding
        Public Property PropertyName As String
        Public Property DataMember As String
        Public Property FormatString As String
    End Class

    Public Class XRBindingCollection
        Inherits List(Of XRBinding)

        Public Overloads Sub Add(PropertyName As String, DataSource As Object, DataMember As String, Optional FormatString As String = Nothing)
            Add(New XRBinding With {.PropertyName = PropertyName, .DataMember = DataMember, .FormatString = FormatString})
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraReports.Web

    ''' <summary>
    ''' Renders the report's bands in order, and the detail band once for each row of the table
    ''' that the report's DataMember names in its DataSet.
    ''' </summary>
    Public Class ReportViewer
        Inherits Control

        Public Property Report As XtraReport

        Protected Overrides Sub Render(writer As HtmlTextWriter)
            For Each Band In Report.Bands
                If TypeOf Band Is DetailBand Then
                    For Each Row As DataRow In CType(Report.DataSource, DataSet).Tables(Report.DataMember).Rows
                        RenderXRControl(Band, Row, writer)
                    Next
                Else
                    RenderXRControl(Band, Nothing, writer)
                End If
            Next
        End Sub

        ''' <summary>A bound Text shows the row's column named after the member's last part, as "ProductDetail.Amt" shows Amt.</summary>
        Private Shared Sub RenderXRControl(Control As XRControl, Row As DataRow, writer As HtmlTextWriter)
            Dim Text = Control.Text
            For Each Binding In Control.DataBindings
                If Row IsNot Nothing AndAlso Binding.PropertyName = "Text" Then
                    Dim Value = Row(Binding.DataMember.Substring(Binding.DataMember.LastIndexOf("."c) + 1))
                    Text = If(Binding.FormatString Is Nothing, Value.ToString(), String.Format(Binding.FormatString, Value))
                End If
            Next
            writer.Write("<" & Control.HtmlTag & ">" & HttpUtility.HtmlEncode(Text))
            For Each Child In Control.Controls
                RenderXRControl(Child, Row, writer)
            Next
            writer.Write("</" & Control.HtmlTag & ">")
        End Sub
    End Class

    ''' <summary>Shows nothing of its own.</summary>
    Public Class ReportToolbar
        Inherits Control
    End Class

End Namespace
