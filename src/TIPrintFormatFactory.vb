Imports Fennoren.Shopaid.Interfaces

Namespace Global.Fennoren.Web
    Public Class TIPrintFormatFactory
        ''' <summary>
        ''' Creates this project's print format class of the given name, e.g. "DraveTro".
        ''' </summary>
        Public Shared Function PlugFormat(ByVal name As String) As ITIPrint
            Return CType(Activator.CreateInstance(GetType(TIPrintFormatFactory).Assembly.GetType("Fennoren.TI.Transaction." & name, True)), ITIPrint)
        End Function
    End Class
End Namespace
