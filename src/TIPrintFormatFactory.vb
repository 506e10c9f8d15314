Imports Fennoren.Shopaid.Interfaces

Namespace Global.Fennoren.Web.Interfaces

    Public Class TIPrintFormatFactory
        ''' <summary>Creates this project's print format class of that name; an unknown name throws.</summary>
        Public Shared Function PlugFormat(ByVal FormatName As String) As ITIPrint
            Return Activator.CreateInstance(GetType(TIPrintFormatFactory).Assembly.GetType("Fennoren.TI.Transaction." & FormatName, True))
        End Function
    End Class

End Namespace
