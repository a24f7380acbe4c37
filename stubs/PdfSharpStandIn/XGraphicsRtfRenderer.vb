' STAND-IN for PdfSharp.Drawing.Rtf.XGraphicsRtfRenderer of the modified PDFsharp that the report
' code was written against. The report code only constructs it, so it holds nothing.

Namespace PdfSharp.Drawing.Rtf
    Public Class XGraphicsRtfRenderer
    End Class
End Namespace
