' Stands in for the VB6 compatibility library's Format, which is not to be had here.
Namespace Microsoft.VisualBasic.Compatibility.VB6
    Public Module Formatting
        Public Function Format(ByVal Expression As Object, Optional ByVal Style As String = "") As String
            Return Strings.Format(Expression, Style)
        End Function
    End Module
End Namespace
