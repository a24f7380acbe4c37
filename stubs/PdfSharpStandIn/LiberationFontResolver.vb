' STAND-IN for the Windows font service that PDFsharp 1.50's GDI build reads fonts through (under
' Mono its GDI calls fail). Serves every family the report code names (Arial, Arial Black, Tahoma,
' Verdana, Eras Bold ITC) in regular, bold and italic from Debian's fonts-liberation files; Arial
' Black and Eras Bold ITC take the bold face. The host sets it once at its start:
' GlobalFontSettings.FontResolver = New PdfSharpStandIn.LiberationFontResolver()

Namespace PdfSharpStandIn
    Public Class LiberationFontResolver
        Implements IFontResolver

        Private Const FontFolder As String = "/usr/share/fonts/truetype/liberation/"

        Public Function ResolveTypeface(ByVal familyName As String, ByVal isBold As Boolean, ByVal isItalic As Boolean) As FontResolverInfo Implements IFontResolver.ResolveTypeface
            Dim bold As Boolean = isBold OrElse familyName = "Arial Black" OrElse familyName = "Eras Bold ITC"
            Return New FontResolverInfo("LiberationSans-" & If(bold, "Bold", "") & If(isItalic, "Italic", "") & If(bold Or isItalic, "", "Regular"))
        End Function

        Public Function GetFont(ByVal faceName As String) As Byte() Implements IFontResolver.GetFont
            Return IO.File.ReadAllBytes(FontFolder & faceName & ".ttf")
        End Function
    End Class
End Namespace
