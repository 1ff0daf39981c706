' Stand-in for the host's library (EarthSoft.EDP.Checks and EarthSoft.Common): the result checker
' that a handler makes for itself, and the text utilities that its checks call.
Namespace EarthSoft.EDP.Checks

    Public Class Result
        Public Sub New(ByVal handler As EddCustomHandler)
        End Sub
    End Class
End Namespace

Namespace EarthSoft.Common.Utilities

    Public Class [String]
        ''' <summary>The value's text in upper case.</summary>
        Public Shared Function ToUpper(ByVal value As Object) As System.String
            Return value.ToString.ToUpper
        End Function
    End Class
End Namespace
