Imports DaltaRia.Framework.Common.Constants
Imports DaltaRia.Framework.Common.Logging
Imports aims
Partial Public Class Mapping
    Implements IDisposable


#Region "ENUM"
    ''' <summary>
    ''' Only the numeric values matter here: CLC_Map_Size treats an orientation equal to
    ''' Map_1024x768 (1) as landscape and every other value as portrait, and EX_Map_Legend_Config
    ''' tests the same literal 1.
    ''' </summary>
    Public Enum MapLayout
        Map_600x800 = 0
        Map_1024x768 = 1
        Map_1280x1024 = 2
        Map_1600x1200 = 3
    End Enum

#End Region


#Region "Variables"

    ''' <summary>
    ''' These defaults hold until GenerateMap overwrites them. CLC_Map_Size knows page sizes 104,
    ''' 106 and 115 and gives any other value the 104 layout; the orientation default of 0 means
    ''' portrait.
    ''' </summary>
    Private m_page_size As Integer = 104
    Private m_page_orientation As Int32 = 0
    Private m_map_fname As String
    Private m_ov_fname As String
    Private m_legend_fname As String
    Private m_map_service As String = "'"
    Private m_ov_height As Int32
    ''' <summary>
    ''' Render_Map_Overview compares each axis of the main extent with its own threshold in map
    ''' units, but when it widens a small extent it uses the x value on both axes.
    ''' </summary>
    Private m_ov_threshold_x As Int32 = 5000
    Private m_ov_threshold_y As Int32 = 5000

    'ArcIMS Connection
    Private m_AIMSConnector As ArcIMSConnector
    Private m_main_map, m_overview_map As Map

    'Layer Name
    Private m_acetate_lyr As String = "AcetatLayer"
    ''' <summary>
    ''' Render_ScaleBar names its layer with the literal "ScaleBar" instead of this field, so the
    ''' two must stay equal for GenerateMap's removal after Refresh to find that layer.
    ''' </summary>
    Private m_scalebar_lyr As Object = "ScaleBar"
    Private m_north_arrow_lyr As Object = "NorthArrow"
    Private m_ov_lyr As String = "OVMapBox"
    Private m_highlight_layer_name As String = "HighlightLayer"

    'Log File
    Private lockObj As Object = New Object
    ''' <summary>
    ''' Set from GenerateMap's argument. Render_Copyright, Render_NorthArrow, Render_ScaleBar,
    ''' Reset_Acetate_Layer and Draw_Map_Line log under a fixed LoggingConstants source instead of
    ''' this field.
    ''' </summary>
    Private m_log_source As String = ""

    'Error Description
    Private m_error_desc As String = ""
    ''' <summary>
    ''' Prefixes each error entry. m_error_desc above is a single buffer that each catch block
    ''' overwrites, while GenerateMap's warning may append to it.
    ''' </summary>
    Private m_client_name As String = ""

    'Keep ArcIMS Server URL from config file
    Private m_map_svc_main As String = ""
    Private m_map_svc_ov As String = ""
    Private m_map_server_name As String = ""
    'Initialize map service
    Private InitMainMapSuccess As Boolean = False
    Private InitOverViewMapSuccess As Boolean = False

    'Map Extent from config file
    Private m_min_x, m_max_x, m_min_y, m_max_y As Double
    ''' <summary>
    ''' Kept as text so that empty can mean no configured scale: Ex_Map_Scale derives the scale from
    ''' the current extent when it is empty and converts it to Double otherwise.
    ''' </summary>
    Private m_map_scale As String = ""

    'Map Legend Size from config file
    Private m_legend_height As Double
    Private m_legend_width As Double
    Private m_legend_x As Double
    Private m_legend_y As Double

    'Map Legend Format
    Private m_leg_font As String = ""
    Private m_leg_lyr_font_size As String = ""
    Private m_leg_val_font_size As String = ""

    'Map Overview Size from config file
    Private m_overview_height As Double
    Private m_overview_width As Double
    Private m_overview_x As Double
    Private m_overview_y As Double

    'Map Main Size from config file
    Private m_main_height As Double
    ''' <summary>
    ''' The main, overview and legend size and position fields are filled by CLC_Map_Size from page
    ''' size and orientation, not by EX_Map_Config.
    ''' </summary>
    Private m_main_width As Double
    Private m_main_x As Double
    Private m_main_y As Double

    'Logging
    Private m_logger As New FileLogger
    ''' <summary>
    ''' Empty until a catch block sets it to CRLF just before composing an error entry.
    ''' </summary>
    Private m_linefeed As String = ""
    Private mapBackColor As Int32 = RGB(255, 255, 255) 'White

#End Region

#Region "Global Methods"

    ''' <summary>
    ''' Replaces the connector field with a new COM connector for the given server and port.
    ''' GenerateMap passes the name parsed from MAPGEN_SERVER_NAME and port 5300. A failure is
    ''' logged and not rethrown, so the caller continues with whatever m_AIMSConnector holds at that
    ''' point.
    ''' </summary>
    Private Sub InitServerConnection(ByVal ArcIMSServer As String, Optional ByVal ArcIMSPort As Int32 = 5300, Optional ByVal LogSource As String = "")
        Try
            'Release Command Object
            If Not m_AIMSConnector Is Nothing Then
                ' A connector made earlier on this instance is released before it is replaced.
                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_AIMSConnector)
            End If

            m_AIMSConnector = New ArcIMSConnector
            m_AIMSConnector.ServerName = ArcIMSServer
            m_AIMSConnector.ServerPort = ArcIMSPort

        Catch ex As Exception
            m_linefeed = TextConstants.CRLF
            m_error_desc = "CLIENT: " & m_client_name & m_linefeed & "MESSAGE: " & ex.Message & m_linefeed & "SOURCE: " & ex.Source & m_linefeed & "STACK_TRACE: " & ex.StackTrace
            FileLogger.WriteLog(m_error_desc, m_log_source, LoggingConstants.ERROR_LOG)

        End Try

    End Sub

    Private Sub Render_Copyright(ByRef _layers As aims.Layers)

        Dim bln_return_code As Boolean = False
        Dim copyright_text As TextObject
        Dim copyright_text_acetate_layer As New AcetateLayer

        Try
            copyright_text_acetate_layer.Visible = True
            copyright_text = New TextObject
            ' The label ends with the current four-digit year.
            copyright_text.Label = "(C) 2002-" & Format(Now, "yyyy") & " www.mapreports.example"
            _layers.Add(copyright_text_acetate_layer)

            'Determine which position the name of coordinates contained
            copyright_text.X = 19
            copyright_text.Y = 19

            'Set Font Property
            copyright_text.TextMarkerSymbol.Font = "Arial"
            copyright_text.TextMarkerSymbol.FontColor = RGB(0, 0, 0)
            copyright_text.TextMarkerSymbol.FontSize = 8
            copyright_text.TextMarkerSymbol.FontStyle = 1
            copyright_text.TextMarkerSymbol.Glowing = RGB(255, 255, 255)
            copyright_text.TextMarkerSymbol.Antialiasing = True
            copyright_text.TextMarkerSymbol.Overlap = False

            'Draw the text to Acetate Layer
            bln_return_code = copyright_text_acetate_layer.Add(copyright_text, 0)

            'Release any object in the memory
            copyright_text_acetate_layer = Nothing
            copyright_text = Nothing


        Catch ex As Exception
            m_error_desc = "CLIENT: " & m_client_name & vbCrLf & "MESSAGE: " & ex.Message & vbCrLf & "SOURCE: " & ex.Source & vbCrLf & "STACK_TRACE: " & ex.StackTrace
            FileLogger.WriteLog(m_error_desc, LoggingConstants.LOGSOURCE_VIEWER_CRIMES, LoggingConstants.ERROR_LOG)

        End Try

    End Sub

    ''' <summary>
    ''' Replaces any layer named like m_north_arrow_lyr with a fresh acetate layer holding one north
    ''' arrow. Removing the old layer first keeps repeated calls from stacking arrows.
    ''' </summary>
    Private Sub Render_NorthArrow(ByRef _layers As Object, ByVal X As Object, ByVal Y As Object, ByVal Size As Object, ByVal ArrowType As Object)
        Dim _acetate_layer
        Dim _north_arrow_object As NorthArrowObject
        Dim bln_return_code As Boolean = False

        Try
            'Initialize Variable
            _acetate_layer = New AcetateLayer

            'Check Acetate Layer very its existence (Remove acetate layer if already exist)
            Reset_Acetate_Layer(m_north_arrow_lyr, _layers)

            'Create Acetate Layer
            _acetate_layer = New AcetateLayer
            _acetate_layer.Visible = True
            _north_arrow_object = New NorthArrowObject
            'Add Acetate layer into layers
            _layers.Add(_acetate_layer)

            'Place the north arrow to the map
            _north_arrow_object.X = X + 15
            ' Both coordinates are shifted by 15 from the arguments, so GenerateMap's 15, 30
            ' places the arrow at 30, 45. The parameters are late-bound Objects, so a non-numeric
            ' value makes the addition throw, and the catch below logs it.
            _north_arrow_object.Y = Y + 15
            _north_arrow_object.Antialiasing = True
            _north_arrow_object.Size = CInt(Size)
            _north_arrow_object.ArrowType = ArrowType
            _north_arrow_object.Transparency = 0.9
            _north_arrow_object.Overlap = False

            'Put the north arrow to the acetate layer
            _acetate_layer.Name = m_north_arrow_lyr
            ' The layer is named before the arrow is added so that Reset_Acetate_Layer can find it
            ' again by name.
            bln_return_code = _acetate_layer.Add(_north_arrow_object, 0)

            'Release any object in the memory
            _acetate_layer = Nothing
            _north_arrow_object = Nothing

        Catch ex As Exception
            m_error_desc = "CLIENT: " & m_client_name & vbCrLf & "MESSAGE: " & ex.Message & vbCrLf & "SOURCE: " & ex.Source & vbCrLf & "STACK_TRACE: " & ex.StackTrace
            FileLogger.WriteLog(m_error_desc, LoggingConstants.LOGSOURCE_VIEWER_CRIMES, LoggingConstants.ERROR_LOG)

        End Try

    End Sub

    ''' <summary>
    ''' Adds one scale bar acetate layer after removing any layer named ScaleBar. The bar's x is 70
    ''' percent of the given pixel width and its y is fixed at 22. For example, the 580-pixel main
    ''' map of page size 104 in landscape puts the bar at 406.
    ''' </summary>
    Private Sub Render_ScaleBar(ByRef _layers As aims.Layers, ByVal width As Integer, Optional ByVal p_units As String = "FEET")
        Dim _acetate_layer As Object = New AcetateLayer
        Dim _scale_bar As ScaleBarObject
        Dim bln_return_code As Boolean = False
        Dim _units As Integer

        Try
            'Reset Acetate Layer
            Reset_Acetate_Layer("ScaleBar", _layers)

            'Create Acetate Layer
            _acetate_layer.Visible = True

            'Initialize Variable
            _scale_bar = New ScaleBarObject

            'Create Acetate Layer
            _layers.Add(_acetate_layer)

            'Add Scale bar to acetate layer
            _scale_bar.X = width * 0.7
            _scale_bar.Y = 22
            _scale_bar.BarWidth = 7
            _scale_bar.Font = "Arial"
            _scale_bar.FontColor = RGB(0, 0, 0)
            _scale_bar.FontSize = 11
            _scale_bar.FontStyle = 0
            _scale_bar.BarColor = RGB(255, 255, 255)

            'Unit ' cmScaleBarFeet
            '0 ' cmScaleBarDecimalDegrees
            '1 ' cmScaleBarMiles
            '2 ' cmScaleBarFeet
            '3 ' cmScaleBarKilometers
            '4 ' cmScaleBarMeters
            '5 ' cmScaleBarInches
            '6 ' cmScaleBarCentimeters

            'Get units
            Select Case UCase(Trim(p_units))
                ' The unit text is trimmed and upper-cased first, so " miles " selects 1; the
                ' codes follow the list in the comment above.
                Case "DECIMAL DEGREES"
                    _units = 0
                Case "MILES"
                    _units = 1
                Case "FEET"
                    _units = 2
                Case "KILOMETERS"
                    _units = 3
                Case "METERS"
                    _units = 4
                Case "INCHES"
                    _units = 5
                Case "CENTIMETERS"
                    _units = 6
                ' Anything unrecognized, including an empty string, falls back to feet (2), the
                ' same as the default argument.
                Case Else
                    _units = 2
            End Select

            ' Map units and displayed units get the same code, so no conversion is asked of the
            ' scale bar.
            _scale_bar.MapUnits = _units
            _scale_bar.ScaleUnits = _units
            _scale_bar.ScreenLength = 96
            _scale_bar.Antialiasing = True
            _scale_bar.Overlap = False
            _scale_bar.Id = "ScaleBar"
            _scale_bar.Precision = 0
            _scale_bar.TextTransparency = 1
            _scale_bar.BarTransparency = 1

            'Draw the scale bar to Acetate Layer
            _acetate_layer.Name = "ScaleBar"
            bln_return_code = _acetate_layer.Add(_scale_bar, 0)

            'Release any object in the memory
            _acetate_layer = Nothing
            _scale_bar = Nothing

        Catch ex As Exception
            m_error_desc = "CLIENT: " & m_client_name & vbCrLf & "MESSAGE: " & ex.Message & vbCrLf & "SOURCE: " & ex.Source & vbCrLf & "STACK_TRACE: " & ex.StackTrace
            FileLogger.WriteLog(m_error_desc, LoggingConstants.LOGSOURCE_VIEWER_CRIMES, LoggingConstants.ERROR_LOG)

        End Try

    End Sub

    ''' <summary>
    ''' Writes the pixel size and position of the main map, overview and legend into fields for one
    ''' page size and orientation. GenerateMap must call it before sizing the maps, and
    ''' EX_Map_Legend_Config and Render_Map_Overview read its results. Every branch sets the same
    ''' twelve fields, and in all of them the overview is 155 by 130 at 15,65.
    ''' </summary>
    Private Sub CLC_Map_Size(ByVal pg_size As Integer, ByVal pg_orientation As Integer)
        Dim p_landscape As Boolean = False

        ' Only orientation value 1 means landscape; 0 and any other value take the portrait
        ' layout.
        If pg_orientation = MapLayout.Map_1024x768 Then
            p_landscape = True
        End If

        ' For example, size 106 in landscape gives a main map of 1000 by 655 pixels at 185,65 and
        ' a 155 by 480 legend under the overview at 15,240.
        Select Case pg_size
            Case 104
                If p_landscape = True Then 'Landscape Orientation * Horizontal
                    'Main
                    m_main_height = 475
                    m_main_width = 580
                    m_main_x = 185
                    m_main_y = 65
                    'Overview
                    m_overview_height = 130
                    m_overview_width = 155
                    m_overview_x = 15
                    m_overview_y = 65
                    'Legend
                    m_legend_height = 300
                    m_legend_width = 155
                    m_legend_x = 15
                    m_legend_y = 240
                Else 'Portrait Orientation
                    'Main
                    m_main_height = 480
                    m_main_width = 560
                    m_main_x = 15
                    m_main_y = 245
                    'Overview
                    m_overview_height = 130
                    m_overview_width = 155
                    m_overview_x = 15
                    m_overview_y = 65
                    'Legend
                    m_legend_height = 130
                    m_legend_width = 380
                    m_legend_x = 195
                    m_legend_y = 65
                End If

            Case 106
                If p_landscape = True Then 'Landscape Orientation
                    'Main
                    m_main_height = 655
                    m_main_width = 1000
                    m_main_x = 185
                    m_main_y = 65
                    'Overview
                    m_overview_height = 130
                    m_overview_width = 155
                    m_overview_x = 15
                    m_overview_y = 65
                    'Legend
                    m_legend_height = 480
                    m_legend_width = 155
                    m_legend_x = 15
                    m_legend_y = 240
                Else 'Portrait Orientation
                    'Main
                    m_main_height = 900
                    m_main_width = 740
                    m_main_x = 15
                    m_main_y = 245
                    'Overview
                    m_overview_height = 130
                    m_overview_width = 155
                    m_overview_x = 15
                    m_overview_y = 65
                    'Legend
                    m_legend_height = 130
                    m_legend_width = 565
                    m_legend_x = 190
                    m_legend_y = 65
                End If

            Case 115
                'Main
                If p_landscape = True Then 'Landscape Orientation
                    'Main
                    m_main_height = 1504
                    m_main_width = 2368
                    m_main_x = 185
                    m_main_y = 65
                    'Overview
                    m_overview_height = 130
                    m_overview_width = 155
                    m_overview_x = 15
                    m_overview_y = 65
                    'Legend
                    m_legend_height = 1329
                    m_legend_width = 155
                    m_legend_x = 15
                    m_legend_y = 240
                Else 'Portrait Orientation
                    'Main
                    m_main_height = 2455
                    ' Unlike portrait 104 and 106, portrait 115 keeps the main map at x 185 beside
                    ' the overview, with the legend as a narrow column below the overview, the
                    ' same arrangement as landscape.
                    m_main_width = 1504
                    m_main_x = 185
                    m_main_y = 65
                    'Overview
                    m_overview_height = 130
                    m_overview_width = 155
                    m_overview_x = 15
                    m_overview_y = 65
                    'Legend
                    m_legend_height = 1800
                    m_legend_width = 155
                    m_legend_x = 15
                    m_legend_y = 240
                End If

            ' Unknown page sizes reuse the 104 values exactly.
            Case Else 'Default
                If p_landscape = True Then 'Landscape Orientation
                    'Main
                    m_main_height = 475
                    m_main_width = 580
                    m_main_x = 185
                    m_main_y = 65
                    'Overview
                    m_overview_height = 130
                    m_overview_width = 155
                    m_overview_x = 15
                    m_overview_y = 65
                    'Legend
                    m_legend_height = 300
                    m_legend_width = 155
                    m_legend_x = 15
                    m_legend_y = 240
                Else 'Portrait Orientation
                    'Main
                    m_main_height = 480
                    m_main_width = 560
                    m_main_x = 15
                    m_main_y = 245
                    'Overview
                    m_overview_height = 130
                    m_overview_width = 155
                    m_overview_x = 15
                    m_overview_y = 65
                    'Legend
                    m_legend_height = 130
                    m_legend_width = 380
                    m_legend_x = 195
                    m_legend_y = 65
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Removes every layer whose name matches LayerName after trimming and ignoring case, not just
    ''' the first match. Errors are logged and swallowed, so a failed removal leaves the layer in
    ''' place.
    ''' </summary>
    Private Sub Reset_Acetate_Layer(ByVal LayerName As Object, ByRef _layers As Object)
        Dim a

        Try

            ' Walks from the last 1-based index down to 1 so that removing an item does not shift
            ' the indexes still to be visited.
            For a = _layers.Count To 1 Step -1
                If UCase(Trim(CType(_layers.Item(a).name, String))) = UCase(Trim(LayerName)) Then
                    _layers.Remove(a)
                End If
            Next

            'Release Object
            a = Nothing

        Catch ex As Exception
            m_error_desc = "CLIENT: " & m_client_name & vbCrLf & "MESSAGE: " & ex.Message & vbCrLf & "SOURCE: " & ex.Source & vbCrLf & "STACK_TRACE: " & ex.StackTrace
            FileLogger.WriteLog(m_error_desc, LoggingConstants.LOGSOURCE_VIEWER_CRIMES, LoggingConstants.ERROR_LOG)

        End Try

    End Sub

    ''' <summary>
    ''' Adds a line to a layer, built either from two coordinate pairs or from an array of "x y"
    ''' strings, with the given colour, style and width. With midline = 1, a white line of width 1
    ''' is added over the same points after the coloured one. Render_Map_Overview uses the two-point
    ''' form with midline 0.
    ''' </summary>
    Private Sub Draw_Map_Line(ByRef onLayer As Object, ByVal lnColour As Object, ByVal lnStyle As Object, ByVal lnWidth As Object, ByVal midline As Object, ByVal x1 As Object, ByVal y1 As Object, ByVal x2 As Object, ByVal y2 As Object, Optional ByVal pointarray As Object = Nothing)
        Dim pnt1 As PointObject
        Dim pnt2 As PointObject
        Dim mypoints As Points
        Dim myLineObject1 As LineObject
        Dim myLineObject2 As LineObject
        Dim myParts As Parts
        Dim returnCode As Boolean
        Dim myCoordinates1(), myCoordinates2() As String
        Dim i As Integer

        Try
            mypoints = New Points
            pnt1 = New PointObject
            pnt2 = New PointObject

            'Draw a simple line just using line(x1,x2),
            If IsNothing(pointarray) Then
                pnt1.X = x1
                pnt1.Y = y1
                pnt2.X = x2
                pnt2.Y = y2
                mypoints.Add(pnt1)
                mypoints.Add(pnt2)
            Else
                ' Each neighbouring pair of entries adds two points, so an array of n entries adds
                ' n - 1 pairs and a single-entry array adds none; x1 to y2 are ignored in this
                ' branch.
                For i = 0 To pointarray.GetUpperBound(0) - 1
                    ' Split with no delimiter breaks on spaces, so each entry must hold x then y,
                    ' for example "1200 3400". A missing y makes the index 1 access throw, and the
                    ' catch below logs it.
                    myCoordinates1 = Split(pointarray(i))
                    myCoordinates2 = Split(pointarray(i + 1))
                    pnt1.X = myCoordinates1(0)
                    pnt1.Y = myCoordinates1(1)
                    pnt2.X = myCoordinates2(0)
                    pnt2.Y = myCoordinates2(1)
                    mypoints.Add(pnt1)
                    mypoints.Add(pnt2)
                Next
            End If

            'first draw a transparent line and fill have more visible line color.
            myLineObject1 = New LineObject
            ' Both line objects take the same Points collection as their one part.
            myParts = myLineObject1.Parts
            myParts.Add(mypoints)
            myLineObject1.Symbol.color = lnColour
            myLineObject1.Symbol.width = lnWidth
            myLineObject1.Symbol.style = lnStyle
            returnCode = onLayer.Add(myLineObject1, 1)

            If midline = 1 Then
                'Then draw a thick line's color is filled in the fill color
                myLineObject2 = New LineObject
                myParts = myLineObject2.Parts
                myParts.Add(mypoints)
                myLineObject2.Symbol.color = RGB(255, 255, 255)
                myLineObject2.Symbol.width = 1
                myLineObject2.Symbol.style = lnStyle
                returnCode = onLayer.Add(myLineObject2, 1)
            End If

            'release memory
            pnt1 = Nothing
            pnt2 = Nothing
            mypoints = Nothing
            myLineObject1 = Nothing
            myLineObject2 = Nothing
            myParts = Nothing
            myCoordinates1 = Nothing
            myCoordinates2 = Nothing

        Catch ex As Exception
            m_error_desc = "CLIENT: " & m_client_name & vbCrLf & "MESSAGE: " & ex.Message & vbCrLf & "SOURCE: " & ex.Source & vbCrLf & "STACK_TRACE: " & ex.StackTrace
            FileLogger.WriteLog(m_error_desc, LoggingConstants.LOGSOURCE_VIEWER_CRIMES, LoggingConstants.ERROR_LOG)

        End Try

    End Sub

    ''' <summary>
    ''' Releases the COM wrapper of a map if one is held. The reference itself is not cleared here,
    ''' so GenerateMap sets the fields to Nothing afterwards.
    ''' </summary>
    Private Sub DisposeAIMSMap(ByRef mAIMSMap As Map)
        If Not (mAIMSMap) Is Nothing Then
            Runtime.InteropServices.Marshal.ReleaseComObject(mAIMSMap)
        End If

    End Sub

    ''' <summary>
    ''' Sets fill colour 0, fill style 1 and transparency 1 on each feature of the named layer in
    ''' out_map_main. The layer index comes from out_map_main, while the loop's feature count is
    ''' read from m_main_map at that index. An unknown name gives -1 and changes nothing.
    ''' </summary>
    Private Sub EX_Map_Layer_Highlight(ByRef out_map_main As Map, Optional ByVal in_lyr_name As String = "HighlightLayer")

        Dim lyr_index, feat_index As Integer

        Try
            'First Loop - Reset Highlight Layer Symbol to No Fill
            'Access layer based on layer name
            feat_index = 0
            lyr_index = LayerIndex_ByName(in_lyr_name, out_map_main.Layers)

            If lyr_index <> -1 Then
                For feat_index = 1 To m_main_map.Layers.Item(lyr_index).Count
                    out_map_main.Layers.Item(lyr_index).Item(feat_index).Symbol.FillColor = 0
                    out_map_main.Layers.Item(lyr_index).Item(feat_index).Symbol.FillStyle = 1
                    out_map_main.Layers.Item(lyr_index).Item(feat_index).Symbol.Transparency = 1
                Next

            End If

        Catch ex As Exception
            m_linefeed = TextConstants.CRLF
            m_error_desc = "CLIENT: " & m_client_name & m_linefeed & "MESSAGE: " & ex.Message & m_linefeed & "SOURCE: " & ex.Source & m_linefeed & "STACK_TRACE: " & ex.StackTrace
            FileLogger.WriteLog(m_error_desc, m_log_source, LoggingConstants.ERROR_LOG)

        End Try

    End Sub

    ''' <summary>
    ''' Recentres a map's extent on its current midpoint, with a width and height that match the
    ''' pixel size at a chosen scale, counting 96 pixels per inch of screen. The scale is
    ''' m_map_scale when configured, otherwise it is derived from the current extent. The map's
    ''' Width and Height must be set before this runs.
    ''' </summary>
    Private Sub Ex_Map_Scale(ByRef out_map_current As Map)
        Dim map_view_extent
        Dim map_view_x_mid, map_view_y_mid As Double
        Dim map_scale As Double

        Try
            If Len(m_map_scale) = 0 Then
                ' Example: an extent 58000 units wide on a 580-pixel map gives 58000 * 96 / 580 =
                ' 9600, rounded to two decimals by the format string. The lines below then keep
                ' the 58000 width and set the height span to 475 / 96 * 9600 = 47500 for a
                ' 475-pixel map.
                map_scale = CType(Format((out_map_current.Extent.XMax - out_map_current.Extent.XMin) * 96 / out_map_current.Width, "#.##"), Double)
                map_view_extent = out_map_current.Extent
                map_view_x_mid = map_view_extent.xmin + ((map_view_extent.xmax - map_view_extent.xmin) / 2)
                map_view_y_mid = map_view_extent.ymin + ((map_view_extent.ymax - map_view_extent.ymin) / 2)

                'Then re-set the view extents based on current scale
                map_view_extent.XMin = map_view_x_mid - out_map_current.width / 96 * map_scale / 2
                map_view_extent.XMax = map_view_x_mid + out_map_current.width / 96 * map_scale / 2
                map_view_extent.YMin = map_view_y_mid - out_map_current.height / 96 * map_scale / 2
                map_view_extent.YMax = map_view_y_mid + out_map_current.height / 96 * map_scale / 2

                'Release Object
                map_view_extent = Nothing
            Else
                ' A configured scale replaces the derived one: with 12000 and a 580-pixel width,
                ' the extent becomes 580 / 96 * 12000 = 72500 units wide. Text that does not
                ' convert to Double throws here, before any bound is changed.
                map_scale = CType(m_map_scale, Double)
                map_view_extent = out_map_current.Extent
                map_view_x_mid = map_view_extent.xmin + ((map_view_extent.xmax - map_view_extent.xmin) / 2)
                map_view_y_mid = map_view_extent.ymin + ((map_view_extent.ymax - map_view_extent.ymin) / 2)

                'Then re-set the view extents based on current scale
                map_view_extent.XMin = map_view_x_mid - out_map_current.width / 96 * map_scale / 2
                map_view_extent.XMax = map_view_x_mid + out_map_current.width / 96 * map_scale / 2
                map_view_extent.YMin = map_view_y_mid - out_map_current.height / 96 * map_scale / 2
                map_view_extent.YMax = map_view_y_mid + out_map_current.height / 96 * map_scale / 2

                'Release Object
                map_view_extent = Nothing

            End If


        Catch ex As Exception
            m_linefeed = TextConstants.CRLF
            m_error_desc = "CLIENT: " & m_client_name & m_linefeed & "MESSAGE: " & ex.Message & m_linefeed & "SOURCE: " & ex.Source & m_linefeed & "STACK_TRACE: " & ex.StackTrace
            FileLogger.WriteLog(m_error_desc, m_log_source, LoggingConstants.ERROR_LOG)

        End Try

    End Sub

    ''' <summary>
    ''' Every value lands in a field of this instance, so a key left out of one call's configuration
    ''' keeps the value from an earlier call on the same Mapping.
    ''' </summary>
    Private Sub EX_Map_Config(ByVal in_map_config As String)

        Dim main_arr, sub_arr As Array
        Dim i As Integer = 0

        ' The string is a list of KEY:VALUE pairs separated by |, for example
        ' "MAPEX_MINX:1000|MAPSCALE:12000". Keys are matched without regard to case, and unknown
        ' keys are skipped.
        main_arr = in_map_config.Split("|")

        For i = 0 To main_arr.Length - 1
            ' Only the text between the first and second colon is used as the value, so a value
            ' containing a colon is cut short. An entry that names a known key but has no colon
            ' throws on sub_arr(1); there is no catch here, so the exception reaches GenerateMap's
            ' handler.
            sub_arr = CType(main_arr(i), String).Split(":")

            Select Case UCase(sub_arr(0))
                Case "MAPEX_MINX"
                    ' The numeric conversions follow the current culture and throw on text that is
                    ' not a number.
                    m_min_x = CType(sub_arr(1), Double)
                Case "MAPEX_MAXX"
                    m_max_x = CType(sub_arr(1), Double)
                Case "MAPEX_MINY"
                    m_min_y = CType(sub_arr(1), Double)
                Case "MAPEX_MAXY"
                    m_max_y = CType(sub_arr(1), Double)
                Case "MAPSCALE"
                    m_map_scale = CType(sub_arr(1), String)
                Case "MAPGEN_SERVER_NAME"
                    m_map_server_name = CType(sub_arr(1), String)
                Case "MAPSVC_MAIN"
                    m_map_svc_main = CType(sub_arr(1), String)
                Case "MAPSVC_OV"
                    m_map_svc_ov = CType(sub_arr(1), String)
                Case "MAPLEG_FT"
                    m_leg_font = CType(sub_arr(1), String)
                Case "MAPLEG_FT_LYR_SIZE"
                    m_leg_lyr_font_size = CType(sub_arr(1), String)
                Case "MAPLEG_FT_VAL_SIZE"
                    m_leg_val_font_size = CType(sub_arr(1), String)
            End Select
        Next

    End Sub

    ''' <summary>
    ''' Sets the legend's pixel size from the fields CLC_Map_Size wrote, so it must run after it.
    ''' Landscape pages other than 104 get a single column. All other cases get one column per 85
    ''' pixels of width, rounded: 380 / 85 = 4.47 gives 4, 565 / 85 = 6.65 gives 7, and 104
    ''' landscape's 155 / 85 = 1.82 gives 2. GenerateMap ignores the return value.
    ''' </summary>
    Friend Function EX_Map_Legend_Config(ByRef out_map_legend As Legend, ByVal pg_orientation As Integer, ByVal pg_size As Integer)
        Dim in_aims_config As String = ""

        out_map_legend.Height = CType(m_legend_height, Integer)
        out_map_legend.Width = CType(m_legend_width, Integer)
        If (pg_orientation = 1 And pg_size <> 104) Then
            'Landscape Orientation
            out_map_legend.Autoextent = False
            out_map_legend.CanSplit = True
            out_map_legend.Columns = 1
            out_map_legend.Cellspacing = 2
            out_map_legend.SwatchHeight = 9
            out_map_legend.SwatchWidth = 9
        Else
            'Portrait Orientation
            out_map_legend.Autoextent = False
            out_map_legend.CanSplit = True
            out_map_legend.Columns = CType(out_map_legend.Width / 85, Integer)
            out_map_legend.Cellspacing = 2
            out_map_legend.SwatchHeight = 9
            out_map_legend.SwatchWidth = 9
        End If

    End Function

    ''' <summary>
    ''' Releases the two map wrappers and the connector, ignoring any exception, and drops the
    ''' logger. The fields stay set, so GenerateMap clears them right after this call. Because the
    ''' method is Private, other code reaches it only through IDisposable.
    ''' </summary>
    Private Sub Dispose() Implements IDisposable.Dispose
        Try
            'Release Command Object
            DisposeAIMSMap(m_main_map)
            DisposeAIMSMap(m_overview_map)
            If Not m_AIMSConnector Is Nothing Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_AIMSConnector)
            End If

        Catch ex As Exception

        Finally
            m_logger = Nothing
        End Try

        GC.SuppressFinalize(Me)
    End Sub

#End Region

#Region "PDF Methods"

    ''' <summary>
    ''' Draws the main map's extent as a red box of width 2 on a temporary acetate layer of the
    ''' overview map. It then renders the overview at the size CLC_Map_Size chose, removes the layer
    ''' again and returns the image URL. On any exception it logs the error and returns Nothing.
    ''' </summary>
    Private Function Render_Map_Overview(ByRef main_map As Map, ByRef ov_map As Map) As String
        Dim in_layer_name As String = m_ov_lyr
        Dim out_map_url As String = ""
        Dim _acetate_layer As New AcetateLayer
        Dim env As Object
        Dim layers As Layers
        Dim my_layer_index As Integer
        Dim mid_x As Object
        Dim x_min, y_min, x_max, y_max As Double
        Dim threshold_x As Integer = m_ov_threshold_x
        Dim threshold_y As Integer = m_ov_threshold_y

        Try
            layers = ov_map.Layers

            'Draw View Extends of Main Map to Overview Map
            env = main_map.Extent
            ' GenerateMap calls this after sizing and scaling the main map, so the box uses the
            ' extent as it stands at that point.
            x_min = env.XMin
            x_max = env.XMax
            y_min = env.YMin
            y_max = env.YMax

            'Reset the Acetate Layer for Overview
            Reset_Acetate_Layer(m_ov_lyr, layers)

            'Create Acetate Layer
            _acetate_layer.Visible = True
            _acetate_layer.Name = m_ov_lyr

            'Add the Acetate Layer to AIMS Map Object
            layers.Add(_acetate_layer)

            'Get the current layer's index
            my_layer_index = LayerIndex_ByName(m_ov_lyr, layers)

            ' Only the local reference is cleared; the layer stays in the collection and is
            ' reached from here on through my_layer_index.
            _acetate_layer = Nothing

            'Draw a box around the current map view extent;
            'a small extent is widened by the threshold first.
            If ((x_max - x_min) > threshold_x And (y_max - y_min) > threshold_y) Then

                ' The four segments are the bottom, top, left and right edges.
                Draw_Map_Line(layers.Item(my_layer_index), RGB(255, 0, 0), 0, 2, 0, x_min, y_min, x_max, y_min)
                Draw_Map_Line(layers.Item(my_layer_index), RGB(255, 0, 0), 0, 2, 0, x_min, y_max, x_max, y_max)
                Draw_Map_Line(layers.Item(my_layer_index), RGB(255, 0, 0), 0, 2, 0, x_min, y_min, x_min, y_max)
                Draw_Map_Line(layers.Item(my_layer_index), RGB(255, 0, 0), 0, 2, 0, x_max, y_min, x_max, y_max)
            Else

                ' Example: an extent of 3000 by 2000 becomes 8000 by 7000, widened by 2500 on
                ' every side. Both axes are widened whenever either span fails its threshold,
                ' since the test above needs both spans to be larger.
                x_min = x_min - (threshold_x / 2)
                x_max = x_max + (threshold_x / 2)
                y_min = y_min - (threshold_x / 2)
                y_max = y_max + (threshold_x / 2)

                Draw_Map_Line(layers.Item(my_layer_index), RGB(255, 0, 0), 0, 2, 0, x_min, y_min, x_max, y_min)
                Draw_Map_Line(layers.Item(my_layer_index), RGB(255, 0, 0), 0, 2, 0, x_min, y_max, x_max, y_max)
                Draw_Map_Line(layers.Item(my_layer_index), RGB(255, 0, 0), 0, 2, 0, x_min, y_min, x_min, y_max)
                Draw_Map_Line(layers.Item(my_layer_index), RGB(255, 0, 0), 0, 2, 0, x_max, y_min, x_max, y_max)

            End If

            'Then, render the overview map
            ov_map.Height = CType(m_overview_height, Integer)
            ov_map.Width = CType(m_overview_width, Integer)
            ' Removal comes after Refresh, so the box layer is out of the overview's layer list by
            ' the time the URL is read.
            ov_map.Refresh()
            Reset_Acetate_Layer(m_ov_lyr, layers)
            out_map_url = ov_map.GetImageAsUrl

            'Release Object
            layers = Nothing

            env = Nothing
            mid_x = Nothing
            my_layer_index = Nothing

            Return out_map_url

        Catch ex As Exception
            m_error_desc = "CLIENT: " & m_client_name & vbCrLf & "MESSAGE: " & ex.Message & vbCrLf & "SOURCE: " & ex.Source & vbCrLf & "STACK_TRACE: " & ex.StackTrace
            FileLogger.WriteLog(m_error_desc, m_log_source, LoggingConstants.ERROR_LOG)

        End Try

    End Function

    ''' <summary>
    ''' Returns the 1-based index of the first layer whose trimmed name equals strLayerName without
    ''' regard to case, or -1 when none does. If reading the collection throws, the error is logged
    ''' and the function returns 0, the default Integer value.
    ''' </summary>
    Private Function LayerIndex_ByName(ByVal strLayerName As String, ByVal _layers As Layers) As Integer
        Dim layer_index, my_layer_index As Integer

        Try
            my_layer_index = -1

            For layer_index = 1 To _layers.Count
                If UCase(Trim(CType(_layers.item(layer_index).Name, String))) = UCase(Trim(strLayerName)) Then
                    my_layer_index = layer_index
                    Exit For
                End If
            Next
            LayerIndex_ByName = my_layer_index

        Catch ex As Exception
            m_error_desc = "CLIENT: " & m_client_name & vbCrLf & "MESSAGE: " & ex.Message & vbCrLf & "SOURCE: " & ex.Source & vbCrLf & "STACK_TRACE: " & ex.StackTrace
            FileLogger.WriteLog(m_error_desc, m_log_source, LoggingConstants.ERROR_LOG)

        End Try

    End Function

    ''' <summary>
    ''' Produces the main, overview and legend image URLs for one page and writes them to the three
    ''' ByRef arguments. The steps run in a fixed order because each reads fields set by an earlier
    ''' one: the configuration supplies server, services, extent and scale, and CLC_Map_Size
    ''' supplies the pixel sizes used later. Any exception is logged, and URL arguments not yet
    ''' assigned keep the values the caller passed in.
    ''' </summary>
    Friend Function GenerateMap(ByVal page_size As Integer, ByVal page_orientation As Integer, ByVal map_configuration As String, ByVal in_map_current As aims.Map, ByRef url_map_ov As String, ByRef url_map_legend As String, ByRef url_map_main As String, ByVal map_log_Source As String, Optional ByVal client_name As String = "")
        'Class Properties
        Dim mEnvelope As aims.Envelope
        Dim mMap_Main As aims.Map = New aims.Map
        Dim mMap_Overview As aims.Map = New aims.Map
        Dim mLegend As aims.Legend = New aims.Legend

        ' Initialize variables

        Dim InitOK_Main As Boolean = False
        Dim InitOK_OV As Boolean = False
        Dim a_page_size As Integer = 0
        Dim page_size_default As Integer = 104

        mEnvelope = New Envelope

        Try
            'Initialize a few system variables

            m_log_source = map_log_Source
            m_client_name = client_name

            m_page_size = page_size
            m_page_orientation = page_orientation

            'Parse map configuration
            EX_Map_Config(map_configuration)

            'Initialize Server Connection
            InitServerConnection(m_map_server_name, 5300, m_log_source)

            'Initialize Map Service
            InitMainMap(m_map_svc_main, in_map_current)
            InitOverViewMap(m_map_svc_ov)

            ' The two success fields are read only after both initialization calls.
            InitOK_Main = InitMainMapSuccess
            InitOK_OV = InitOverViewMapSuccess

            ' A failed initialization is only logged, as a warning. The steps below still run, and
            ' any exception they raise is caught and logged as an error.
            If (InitOK_Main = False Or InitOK_OV = False) Then
                If InitOK_Main = False Then
                    m_error_desc = "Main Map failed to initialize."
                End If

                If InitOK_OV = False Then
                    ' When only the overview fails, this line is appended to whatever m_error_desc
                    ' already held.
                    m_error_desc = m_error_desc & vbCrLf & "Overview Map failed to initialize."
                End If
                FileLogger.WriteLog(m_error_desc, m_log_source, LoggingConstants.WARNING_LOG)
            End If

            ' Zooms to the configured extent only when m_min_x and m_max_x are nonzero. Otherwise
            ' the map keeps the extent it already has.
            If m_min_x <> 0 And m_max_x <> 0 And m_max_x <> 0 And m_max_x <> 0 Then
                mEnvelope.XMin = m_min_x
                mEnvelope.XMax = m_max_x
                mEnvelope.YMin = m_min_y
                mEnvelope.YMax = m_max_y

                m_main_map.DoZoomToExtent(mEnvelope)
            End If

            CLC_Map_Size(m_page_size, m_page_orientation)

            'Draw PDF Map
            m_main_map.Height = CType(m_main_height, Integer)
            m_main_map.Width = CType(m_main_width, Integer)

            ' Runs after Width and Height are set because the scale and the new extent are
            ' computed from them.
            Ex_Map_Scale(m_main_map)

            ' The overview box is drawn from the main extent as it stands after Ex_Map_Scale.
            url_map_ov = Render_Map_Overview(m_main_map, m_overview_map)

            ' mLegend now refers to the main map's legend, replacing the Legend created above. Its
            ' Url is read only after the main map's Refresh.
            mLegend = m_main_map.Legend

            'Legend Configuration
            EX_Map_Legend_Config(mLegend, page_orientation, page_size)
            m_main_map.Legend.Display = True

            'Add Layout Elements
            Render_ScaleBar(m_main_map.Layers, m_main_map.Width, "FEET")
            ' Places a type 7 arrow of size 15 at 30,45, after Render_NorthArrow's offset of 15.
            Render_NorthArrow(m_main_map.Layers, 15, 30, 15, 7)
            Render_Copyright(m_main_map.Layers)

            ' All three layout layers are in place before this single Refresh of the main map.
            m_main_map.Refresh()

            Reset_Acetate_Layer(m_scalebar_lyr, m_main_map.Layers)
            Reset_Acetate_Layer(m_north_arrow_lyr, m_main_map.Layers)



            url_map_main = m_main_map.GetImageAsUrl
            url_map_legend = mLegend.Url

        Catch ex As Exception
            m_linefeed = TextConstants.CRLF
            m_error_desc = "CLIENT: " & m_client_name & m_linefeed & "MESSAGE: " & ex.Message & m_linefeed & "SOURCE: " & ex.Source & m_linefeed & "STACK_TRACE: " & ex.StackTrace
            FileLogger.WriteLog(m_error_desc, m_log_source, LoggingConstants.ERROR_LOG)

        Finally
            'Release Member Objects
            mEnvelope = Nothing
            mLegend = Nothing
            mMap_Main = Nothing
            mMap_Overview = Nothing
            ' The map and connector fields are released and set to Nothing after every call,
            ' whether or not it succeeded.
            Dispose()
            m_main_map = Nothing
            m_overview_map = Nothing
            m_AIMSConnector = Nothing
        End Try

    End Function

#End Region

End Class
