' STAND-IN for the ArcIMS ActiveX connector ("aims"): the ArcIMS map server and renderer can't be
' had here. These classes keep the map objects and their settings as the report code sets them,
' and draw nothing: Map.Refresh and GetImageAsUrl, and Legend.Url, write a blank white PNG of the
' object's Width x Height into the folder named by the environment variable ARCIMS_IMAGE_DIR
' (the working folder when unset) and return a file URL that ends in that file's name.

Public Class ArcIMSConnector
    Public ServerName As String = ""
    Public ServerPort As Integer
End Class

Public Class Envelope
    Public XMin, YMin, XMax, YMax As Double
End Class

Public Class Map
    Public Width As Integer = 400
    Public Height As Integer = 300
    Public ReadOnly Extent As New Envelope
    Public ReadOnly Layers As New Layers
    Public ReadOnly Legend As New Legend

    ''' <summary>
    ''' Binds the map to a service on the connector's server; False when either is missing.
    ''' </summary>
    Public Function InitMap(ByVal connector As ArcIMSConnector, ByVal service As String) As Boolean
        Return connector IsNot Nothing AndAlso connector.ServerName <> "" AndAlso service <> ""
    End Function

    Public Sub DoZoomToExtent(ByVal env As Envelope)
        Extent.XMin = env.XMin
        Extent.YMin = env.YMin
        Extent.XMax = env.XMax
        Extent.YMax = env.YMax
    End Sub

    Public Sub Refresh()
    End Sub

    Public Function GetImageAsUrl() As String
        Return PlaceholderImage.Write(Width, Height)
    End Function
End Class

Public Class Legend
    Public Width As Integer = 200
    Public Height As Integer = 100
    Public Autoextent, CanSplit, Display As Boolean
    Public Columns, Cellspacing, SwatchHeight, SwatchWidth As Integer

    Public ReadOnly Property Url() As String
        Get
            Return PlaceholderImage.Write(Width, Height)
        End Get
    End Property
End Class

''' <summary>
''' The map's layers, 1-based as the connector's collections are.
''' </summary>
Public Class Layers
    Private ReadOnly m_items As New ArrayList

    Public ReadOnly Property Count() As Integer
        Get
            Return m_items.Count
        End Get
    End Property

    Public Function Item(ByVal index As Integer) As Object
        Return m_items(index - 1)
    End Function

    Public Sub Add(ByVal layer As Object)
        m_items.Add(layer)
    End Sub

    Public Sub Remove(ByVal index As Integer)
        m_items.RemoveAt(index - 1)
    End Sub
End Class

Public Class AcetateLayer
    Public Name As String = ""
    Public Visible As Boolean
    Public ReadOnly Objects As New ArrayList

    Public Function Add(ByVal drawing As Object, ByVal units As Integer) As Boolean
        Objects.Add(drawing)
        Return True
    End Function
End Class

Public Class TextMarkerSymbol
    Public Font As String
    Public FontColor, FontSize, FontStyle, Glowing As Integer
    Public Antialiasing, Overlap As Boolean
End Class

Public Class TextObject
    Public Label As String
    Public X, Y As Double
    Public ReadOnly TextMarkerSymbol As New TextMarkerSymbol
End Class

Public Class NorthArrowObject
    Public X, Y, Transparency As Double
    Public Size, ArrowType As Integer
    Public Antialiasing, Overlap As Boolean
End Class

Public Class ScaleBarObject
    Public X, Y, TextTransparency, BarTransparency As Double
    Public BarWidth, FontColor, FontSize, FontStyle, BarColor, MapUnits, ScaleUnits, ScreenLength, Precision As Integer
    Public Font, Id As String
    Public Antialiasing, Overlap As Boolean
End Class

Public Class PointObject
    Public X, Y As Double
End Class

Public Class Points
    Inherits CollectionBase

    Public Sub Add(ByVal point As PointObject)
        List.Add(point)
    End Sub
End Class

Public Class Parts
    Inherits CollectionBase

    Public Sub Add(ByVal points As Points)
        List.Add(points)
    End Sub
End Class

Public Class LineSymbol
    Public Color, Width, Style As Integer
End Class

Public Class LineObject
    Public ReadOnly Parts As New Parts
    Public ReadOnly Symbol As New LineSymbol
End Class

Friend Module PlaceholderImage
    Function Write(ByVal width As Integer, ByVal height As Integer) As String
        Dim folder As String = Environment.GetEnvironmentVariable("ARCIMS_IMAGE_DIR")
        Dim file As String = IO.Path.GetFullPath(IO.Path.Combine(If(folder, ""), Guid.NewGuid.ToString() & ".png"))
        Using image As New Drawing.Bitmap(width, height)
            Drawing.Graphics.FromImage(image).Clear(Drawing.Color.White)
            image.Save(file, Drawing.Imaging.ImageFormat.Png)
        End Using
        Return New Uri(file).AbsoluteUri
    End Function
End Module
