' STAND-IN for XColor.FromName and XColor.FromKnownColor(KnownColor) of the modified PDFsharp that
' the report code was written against: PDFsharp 1.50's FromName gives an empty colour, and its
' FromKnownColor takes only XKnownColor. Declared in the global namespace, so Visual Basic picks it
' before PdfSharp.Drawing.XColor; both look the colour up in System.Drawing and give a
' PdfSharp.Drawing.XColor.

Public Class XColor
    Public Shared Function FromName(ByVal name As String) As PdfSharp.Drawing.XColor
        Return FromColor(System.Drawing.Color.FromName(name))
    End Function

    Public Shared Function FromKnownColor(ByVal color As System.Drawing.KnownColor) As PdfSharp.Drawing.XColor
        Return FromColor(System.Drawing.Color.FromKnownColor(color))
    End Function

    Private Shared Function FromColor(ByVal color As System.Drawing.Color) As PdfSharp.Drawing.XColor
        Return PdfSharp.Drawing.XColor.FromArgb(color.A, color.R, color.G, color.B)
    End Function
End Class
