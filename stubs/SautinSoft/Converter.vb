' Stand-in for SautinSoft.RtfToHtml.Converter (not served by any registry): the conversion is done by RtfPipe.
Namespace SautinSoft.RtfToHtml
  Public Class Converter
    Public Function ConvertString(ByVal rtf As String) As String
      Return RtfPipe.Rtf.ToHtml(rtf)
    End Function
  End Class
End Namespace
