' STAND-IN for the ChartFrame members of the modified PDFsharp that the report code was written
' against (PDFsharp 1.50 lacks them). Declared in the global namespace, so Visual Basic picks it
' before PdfSharp.Charting.ChartFrame. Draw fills the frame's area with a vertical gradient from
' ChartGradColor1 to ChartGradColor2, outlines it with a ChartPenColor pen ChartPenBorder wide,
' then draws its chart.

Public Class ChartFrame
    Inherits PdfSharp.Charting.ChartFrame

    Public ChartGradColor1 As String = "White"
    Public ChartGradColor2 As String = "White"
    Public ChartPenColor As String = "Black"
    Public ChartPenBorder As Double = 1

    Public Shadows Sub Draw(ByVal gfx As XGraphics)
        Dim area As New XRect(Location, Size)
        gfx.DrawRectangle(New XPen(XColor.FromName(ChartPenColor), ChartPenBorder),
                          New XLinearGradientBrush(area, XColor.FromName(ChartGradColor1), XColor.FromName(ChartGradColor2), XLinearGradientMode.Vertical),
                          area)
        MyBase.Draw(gfx)
    End Sub
End Class
