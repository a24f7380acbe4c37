' Turns a set of stored report settings into a finished report. The property setters only place
' values in fields. EX_Report later reads those fields to pick a page code, build a key:value map
' configuration, obtain three map images, lay them out and load a DataSet. It then hands
' everything to TemplateConstructor.Activate and returns the text that call produces. Both public
' methods compute the layout by calling GT_Page_Code and then CLC_Image_Settings, which writes
' sizes, positions and the serialized image list into instance fields, so those values, like the
' three image file names, outlive the call that made them. Properties must therefore be set before
' EX_Report runs, and an exception in either public method is written to the file log, after which
' the method returns Nothing.
#Region "      Imports statements  "

Imports System.ComponentModel
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports DaltaRia.Framework.Common.Logging
Imports DaltaRia.Framework.Common.Constants
Imports DaltaRia.[Module].WebControl
Imports System.Windows.Forms
Imports aims

#End Region

''' <summary>
''' Every setting of this web control is a field of the instance, so each page request keeps its
''' own settings, and the report it builds reads them through TemplateConstructor.WCConfig.
''' </summary>
<DefaultProperty("Text"), ToolboxData("<{0}:GPWC_Reports runat=server></{0}:GPWC_Reports>")> _
Public Class WCConfig
    Inherits System.Web.UI.WebControls.WebControl

#Region "      Declarations     "

    ''' <summary>
    ''' 1 selects the layout where overview and legend sit in a column left of the main map; every
    ''' other value, 0 included, selects the layout with both placed above it.
    ''' </summary>
    Private _m_page_orientation As Integer
    ''' <summary>
    ''' Page size id translated by GT_Page_Code: 1 gives page code 104, 2 gives 106, 3 gives 115,
    ''' and anything else falls back to 104.
    ''' </summary>
    Private _m_page_size As Integer
    ''' <summary>
    ''' Query text run as-is on SQL_Connection_String, but only when Report_Type is nonzero;
    ''' otherwise XML_Path is the data source.
    ''' </summary>
    Private _m_SQL As String = ""
    ''' <summary>
    ''' Serialized layout of the three images, rebuilt by every CLC_Image_Settings call and handed
    ''' to the template as Image_Data_List.
    ''' </summary>
    Private _m_image_list As String = ""
    Private _m_image_config As String = ""
    Private _m_datafields As String = ""
    Private _m_template_path As String = ""
    Private _m_template_type As String = ""
    ''' <summary>
    ''' Title passed to Activate when Report_Title has not been set.
    ''' </summary>
    Private _m_report_title As String = "[Report Title]"
    Private _m_sql_conn_string As String = ""
    Private _m_client_name As String = ""
    ''' <summary>
    ''' Directory prefixed to each image file name in the image list and passed to the template; a
    ''' trailing backslash here yields a doubled one, because CLC_Image_Settings adds its own.
    ''' </summary>
    Private _m_output_directory As String = ""
    Private _m_map_title As String = ""
    ''' <summary>
    ''' Data file read with ReadXml when the SQL branch is not taken; with both sources empty,
    ''' Activate receives an empty DataSet.
    ''' </summary>
    Private _m_xml_path As String = ""

    ''' <summary>
    ''' Any nonzero value enables the SQL branch of EX_Report; only the value 1 also forces the page
    ''' settings.
    ''' </summary>
    Friend _m_report_type As Integer = 0 '(0 = basic; 1 = comparison)
    Friend _m_report_criteria As String = ""

    ''' <summary>
    ''' Appearance defaults that stay in effect until the matching property is set; they are Friend
    ''' rather than Private, so code in the same assembly can read them.
    ''' </summary>
    Friend _m_rpt_hdr_font As String = "Arial"
    Friend _m_rpt_hdr_font_color As String = "DarkBlue"
    Friend _m_box_mod_bdr_color As String = "DarkSlateBlue"
    Friend _m_box_mod_color As String = "LightSteelBlue"
    Friend _m_box_mod_font As String = "Arial Black"
    Friend _m_box_mod_font_color As String = "DarkSlateBlue"
    Friend _m_rpt_chart_color1 As String = "LightGray"
    Friend _m_rpt_chart_color2 As String = "White"

    ''' <summary>
    ''' Service names written into the MAPSVC_MAIN, MAPSVC_LG and MAPSVC_OV keys of the map
    ''' configuration.
    ''' </summary>
    Private _m_map_service_main As String = ""
    Private _m_map_service_lg As String = ""
    Private _m_map_service_ov As String = ""
    Private _m_map_custom_cfg As String = ""

    Private _m_map_server_name As String = "'"
    ''' <summary>
    ''' Scale and extent bounds written by EX_Map_Configuration; the bounds are Integer, so each one
    ''' enters the string as a whole number, and 0 when never set.
    ''' </summary>
    Private _m_map_scale As String = ""
    Private _m_min_x As Integer = 0
    Private _m_max_x As Integer = 0
    Private _m_min_y As Integer = 0
    Private _m_max_y As Integer = 0

    ''' <summary>
    ''' Only the value 1 turns on the timing and image-list logging in EX_Report; the raw value is
    ''' also passed to the template as Debug_On.
    ''' </summary>
    Private _m_debug As Integer = 0
    Private _m_log_source As String = ""

    ''' <summary>
    ''' Error text built in the Catch blocks from the client name and the exception before it is
    ''' logged.
    ''' </summary>
    Private m_error_desc As String = ""
    Private m_client_name As String = ""
    Private m_linefeed As String = ""
    Private m_log_source As String = ""
    Private m_logger As New FileLogger

    ''' <summary>
    ''' Image layout in the units written to the image list; every branch of CLC_Image_Settings
    ''' overwrites all twelve of these values.
    ''' </summary>
    Private m_legend_height As Double = 0
    Private m_legend_width As Double = 0
    Private m_legend_x As Double = 0
    Private m_legend_y As Double = 0

    Private m_overview_height As Double = 0
    Private m_overview_width As Double = 0
    Private m_overview_x As Double = 0
    Private m_overview_y As Double = 0

    Private m_main_height As Double = 0
    Private m_main_width As Double = 0
    Private m_main_x As Double = 0
    Private m_main_y As Double = 0

    ''' <summary>
    ''' Bare file names of the overview, main and legend images, set by EX_Report from Image_Config
    ''' or from the map step; they keep their values after the call ends.
    ''' </summary>
    Private m_map_ov_fname As String = ""
    Private m_map_main_fname As String = ""
    Private m_map_legend_fname As String = ""

    ''' <summary>
    ''' Legend font settings sent as MAPLEG_FT, MAPLEG_FT_LYR_SIZE and MAPLEG_FT_VAL_SIZE; the sizes
    ''' are strings and go into the configuration unchanged.
    ''' </summary>
    Private _m_map_lg_font As String = "Tahoma"
    Private _m_map_lg_lyr_font_size As String = "8"
    Private _m_map_lg_val_font_size As String = "7"

#End Region

#Region "      EX_Report  "

    ''' <summary>
    ''' The return value is assigned only after Activate succeeds, so any exception along the way
    ''' makes the function return Nothing. The steps depend on their order: the page code must exist
    ''' before the layout is computed, and the image file names must be set before
    ''' CLC_Image_Settings builds the list the template receives. in_map_current is used only when
    ''' Image_Config is empty, as input to GenerateMap.
    ''' </summary>
    Public Function EX_Report(ByVal in_map_current As aims.Map) As String
        Dim w_template As New TemplateConstructor

        Dim w_image_list As Array
        Dim dtsReturn As New DataSet

        Dim cn As New SqlClient.SqlConnection
        Dim cmdCommand As New SqlClient.SqlCommand
        Dim dadReturn As SqlClient.SqlDataAdapter
        ' Name of the DataSet table the SQL results are loaded into.
        Dim src_tbl_name As String = "crimes"

        Dim w_returnVal As String = ""
        Dim w_html_body As String = ""

        Dim w_page_ort As Integer = 0
        Dim w_page_size As Integer = 0
        Dim w_pg_code As Integer = 0

        Dim w_start As Date
        Dim w_end As Date

        Dim w_map_config As String = ""

        Dim w_ov_fname As String = ""
        Dim w_main_fname As String = ""
        Dim w_legend_name As String = ""

        Dim w_mapping As New Mapping


        Try
            ' w_start is assigned only when debugging, which is also the only case in which it is
            ' logged.
            If _m_debug = 1 Then
                w_start = Now()
            End If

            'reset for basic report 
            If _m_report_type = 1 Then
                ' Report type 1 forces orientation 0 and size 1 (page code 104) by overwriting
                ' the control's settings. The change stays in effect for later calls until
                ' Page_Orientation and Page_Size are set again.
                _m_page_orientation = 0
                _m_page_size = 1
            End If

            ' The template gets a reference to this instance rather than copies of its values.
            w_template.WCConfig = Me
            w_template.Client_Name = _m_client_name
            w_template.Map_Title = _m_map_title
            w_template.Data_Fields = _m_datafields

            w_page_ort = _m_page_orientation ' check form
            w_page_size = _m_page_size

            'Translate PAGE SIZE
            w_pg_code = GT_Page_Code(w_page_size, w_template)

            'MAP CONFIGURATION
            w_map_config = EX_Map_Configuration()


            ' A nonempty Image_Config skips map generation. CLC_Image_Settings below writes
            ' the layout into _m_image_list, so a later call reads the configured list again.
            If Len(_m_image_config) > 0 Then
                'split image list array
                'configure images
                'build image list to update template
                w_image_list = _m_image_config.Split(New Char() {"|"c})

                ' Image_Config order is main|overview|legend. A value with fewer than three parts
                ' throws IndexOutOfRangeException, which the Catch logs, and EX_Report then
                ' returns Nothing. Parts after the third are ignored.
                m_map_main_fname = System.IO.Path.GetFileName(w_image_list(0))
                m_map_ov_fname = System.IO.Path.GetFileName(w_image_list(1))
                m_map_legend_fname = System.IO.Path.GetFileName(w_image_list(2))
            Else

                'GENERATE MAP 
                'FETCH IMAGES
                w_mapping.GenerateMap(w_pg_code, w_page_ort, w_map_config, in_map_current, w_ov_fname, w_legend_name, w_main_fname, _m_log_source, m_client_name)

                'GET IMAGES FROM WEBFLOW
                m_map_ov_fname = System.IO.Path.GetFileName(w_ov_fname)
                ' GetFileName drops the directory from each path held in the variables given to
                ' GenerateMap, so the image list later points into Output_Directory whichever
                ' folder the map step used.
                m_map_main_fname = System.IO.Path.GetFileName(w_main_fname)
                m_map_legend_fname = System.IO.Path.GetFileName(w_legend_name)

            End If

            'Configure Images
            CLC_Image_Settings(w_pg_code, w_page_ort)

            ' The list the template receives holds the overview, the legend and then the main map,
            ' in that order.
            w_template.Image_Data_List = _m_image_list

            If _m_debug = 1 Then
                w_end = Now()

                'REPORT LOG
                FileLogger.WriteLog("IMAGE LIST: " & _m_image_list, m_log_source, LoggingConstants.INFO_LOG)
            End If

            ' VB And evaluates both sides, and both must hold. With Report_Type 0 a query is
            ' ignored and XML_Path, if set, is read instead. Example: with SQL_Query set and
            ' Report_Type 2, the query runs without the page override that type 1 applies.
            If _m_SQL <> "" And _m_report_type <> 0 Then
                cn.ConnectionString = _m_sql_conn_string
                cmdCommand.Connection = cn
                cmdCommand.CommandType = CommandType.Text
                dadReturn = New SqlClient.SqlDataAdapter
                dadReturn.SelectCommand = cmdCommand
                cmdCommand.CommandText = _m_SQL
                ' Fill opens the closed connection itself, closes it again afterwards and puts the
                ' rows into the table named above.
                dadReturn.Fill(dtsReturn, src_tbl_name)

            ElseIf _m_xml_path <> "" Then
                ' XmlReadMode.Auto lets ReadXml either read a schema from the file or infer one.
                dtsReturn.ReadXml(_m_xml_path, XmlReadMode.Auto)
            End If

            'CONFIGURE OUTPUT DIRECTORY
            w_template.Output_Directory = _m_output_directory
            w_template.Debug_On = _m_debug
            w_template.Debug_Log_Source = _m_log_source

            ' Activate receives the orientation after any report-type override and the translated
            ' page code, not the raw Page_Size id.
            w_html_body = w_template.Activate(_m_template_path, _m_template_type, w_page_ort, w_pg_code, _m_report_title, dtsReturn)

            ' w_end is assigned again here, so the logged end time falls after Activate.
            If _m_debug = 1 Then
                w_end = Now()


                'REPORT LOG
                FileLogger.WriteLog("MAP CONFIGURATION : " & w_map_config, m_log_source, LoggingConstants.INFO_LOG)
                FileLogger.WriteLog("IMAGE LIST: " & _m_image_list, m_log_source, LoggingConstants.INFO_LOG)
                FileLogger.WriteLog("PDF GENERATION STARTED: " & w_start & vbCrLf & "PDF GENERATION ENDED: " & w_end, m_log_source, LoggingConstants.INFO_LOG)

            End If
            EX_Report = w_html_body

        Catch ex As Exception
            ' m_linefeed is set on each error before the parts are joined; the client part is
            ' empty unless Client_Name was set.
            m_linefeed = TextConstants.CRLF

            m_error_desc = "CLIENT: " & m_client_name & m_linefeed & _
                           "MESSAGE: " & ex.Message & m_linefeed & _
                           "SOURCE: " & ex.Source & m_linefeed & _
                           "STACK_TRACE: " & ex.StackTrace

            ' Errors go to m_log_source whether or not debugging is on.
            FileLogger.WriteLog(m_error_desc, m_log_source, LoggingConstants.ERROR_LOG)

        Finally

            ' Only local references are cleared; the control's fields, including the image list
            ' and file names, keep their values for later calls.
            If Not w_template Is Nothing Then
                w_template = Nothing
            End If

            If Not dtsReturn Is Nothing Then
                dtsReturn = Nothing
            End If

            If Not cn Is Nothing Then
                cn = Nothing
            End If

            If Not cmdCommand Is Nothing Then
                cmdCommand = Nothing
            End If

            ' dadReturn is created only in the SQL branch, so it can still be Nothing here.
            If Not dadReturn Is Nothing Then
                dadReturn = Nothing
            End If

        End Try

    End Function

#End Region

#Region "      EX_CalcPageSize "

    ''' <summary>
    ''' The string arguments are converted implicitly to the Integer parameters below.
    ''' Non-numeric text throws InvalidCastException, which is logged, and the function returns
    ''' Nothing. As a side effect it rewrites the layout values and _m_image_list, with
    ''' whatever file names are currently held.
    ''' </summary>
    Public Function EX_CalcPageSize(ByVal in_page_orientation As String, ByVal in_page_size As String) As String
        Dim w_template As New TemplateConstructor
        Dim w_img_config As String = ""
        Dim w_page_code As Integer


        Try

            'Translate PAGE SIZE
            w_page_code = GT_Page_Code(in_page_size, w_template)

            'configure PAGE size
            w_img_config = CLC_Image_Settings(w_page_code, in_page_orientation)

            w_template = Nothing

            Return w_img_config

        Catch ex As Exception
            m_linefeed = TextConstants.CRLF

            m_error_desc = "CLIENT: " & m_client_name & m_linefeed & _
                           "MESSAGE: " & ex.Message & m_linefeed & _
                           "SOURCE: " & ex.Source & m_linefeed & _
                           "STACK_TRACE: " & ex.StackTrace

            FileLogger.WriteLog(m_error_desc, m_log_source, LoggingConstants.ERROR_LOG)

            w_template = Nothing

        End Try


    End Function

#End Region

#Region "      colortest  "

    Private Sub ColorTest()
    End Sub

#End Region

#Region "      GT_Page_Code  "

    ''' <summary>
    ''' The result is an Object holding an Integer, and callers assign it to Integer variables.
    ''' Example: Page_Size "2" is stored as 2, and this returns 106; zero, negative or other ids all
    ''' return 104.
    ''' </summary>
    Private Function GT_Page_Code(ByVal page_size_id As Integer, ByRef _template As TemplateConstructor) As Object
        Dim w_page_code As Integer = 0
        With _template
            Select Case page_size_id
                Case 1
                    w_page_code = 104

                Case 2
                    w_page_code = 106

                Case 3
                    w_page_code = 115

                Case Else
                    w_page_code = 104

            End Select
        End With

        Return w_page_code

    End Function

#End Region

#Region "      CLC_Image_Settings  "

    ''' <summary>
    ''' Sets the sizes and positions for the three images, then serializes them into
    ''' _m_image_list. Orientation 1 puts overview and legend in a column 155 wide at x 15, with
    ''' the main map at x 185 (15 + 155 + 15 gap). Any other orientation puts overview and
    ''' legend side by side at y 65, with the main map below at y 245 (65 + 130 + 50).
    ''' </summary>
    Private Function CLC_Image_Settings(ByVal pg_size As Integer, ByVal pg_orientation As Integer) As String
        ' Only orientation 1 counts as the column layout; 0, 2 or any other value gives the row
        ' layout.
        Dim w_ortvalue As Boolean = False

        If pg_orientation = 1 Then
            w_ortvalue = True
        Else
            w_ortvalue = False
        End If
        Select Case pg_size

            ' Page code 104 with orientation 1: legend y 240 plus height 300 ends at 540, the same
            ' as main y 65 plus height 475. With other orientations: legend x 195 plus width 380
            ' ends at 575, matching main x 15 plus width 560.
            Case 104
                If w_ortvalue = True Then
                    'MAIN
                    m_main_height = 475
                    m_main_width = 580
                    m_main_x = 185
                    m_main_y = 65

                    'OVERVIEW
                    m_overview_height = 130
                    m_overview_width = 155
                    m_overview_x = 15
                    m_overview_y = 65

                    'LEGEND
                    m_legend_height = 300
                    m_legend_width = 155
                    m_legend_x = 15
                    m_legend_y = 240

                Else
                    'MAIN
                    m_main_height = 480
                    m_main_width = 560
                    m_main_x = 15
                    m_main_y = 245

                    'OVERVIEW
                    m_overview_height = 130
                    m_overview_width = 155
                    m_overview_x = 15
                    m_overview_y = 65

                    'LEGEND
                    m_legend_height = 130
                    m_legend_width = 380
                    m_legend_x = 195
                    m_legend_y = 65


                End If
            ' Page code 106 with orientation 1: legend 240 + 480 and main 65 + 655 both end at
            ' 720, and the main map's right edge is 185 + 1000 = 1185. Otherwise legend 190 + 565
            ' and main 15 + 740 both end at 755, and the main map runs from y 245 to 1145.
            Case 106
                If w_ortvalue = True Then
                    'MAIN
                    m_main_height = 655
                    m_main_width = 1000
                    m_main_x = 185
                    m_main_y = 65

                    'OVERVIEW
                    m_overview_height = 130
                    m_overview_width = 155
                    m_overview_x = 15
                    m_overview_y = 65

                    'LEGEND
                    m_legend_height = 480
                    m_legend_width = 155
                    m_legend_x = 15
                    m_legend_y = 240
                Else
                    'MAIN
                    m_main_height = 900
                    m_main_width = 740
                    m_main_x = 15
                    m_main_y = 245

                    'OVERVIEW
                    m_overview_height = 130
                    m_overview_width = 155
                    m_overview_x = 15
                    m_overview_y = 65

                    'LEGEND
                    m_legend_height = 130
                    m_legend_width = 565
                    m_legend_x = 190
                    m_legend_y = 65
                End If

            ' For page code 115 both orientations use the column layout. The landscape map is
            ' 2368 x 1504, ending 39 points inside the 2592-wide sheet, with the legend's bottom
            ' level with it; the portrait map is 1504 x 2455, with a legend 1800 high.
            Case 115
                If w_ortvalue = True Then
                    'MAIN
                    m_main_height = 1504
                    m_main_width = 2368
                    m_main_x = 185
                    m_main_y = 65

                    'OVERVIEW
                    m_overview_height = 130
                    m_overview_width = 155
                    m_overview_x = 15
                    m_overview_y = 65

                    'LEGEND
                    m_legend_height = 1329
                    m_legend_width = 155
                    m_legend_x = 15
                    m_legend_y = 240
                Else
                    'MAIN
                    m_main_height = 2455
                    m_main_width = 1504
                    m_main_x = 185
                    m_main_y = 65

                    'OVERVIEW
                    m_overview_height = 130
                    m_overview_width = 155
                    m_overview_x = 15
                    m_overview_y = 65

                    'LEGEND
                    m_legend_height = 1800
                    m_legend_width = 155
                    m_legend_x = 15
                    m_legend_y = 240
                End If

            ' Same values as page code 104, so an unrecognized code is laid out like the default
            ' page size.
            Case Else
                If w_ortvalue = True Then
                    'MAIN
                    m_main_height = 475
                    m_main_width = 580
                    m_main_x = 185
                    m_main_y = 65

                    'OVERVIEW
                    m_overview_height = 130
                    m_overview_width = 155
                    m_overview_x = 15
                    m_overview_y = 65

                    'LEGEND
                    m_legend_height = 300
                    m_legend_width = 155
                    m_legend_x = 15
                    m_legend_y = 240

                Else
                    'MAIN
                    m_main_height = 480
                    m_main_width = 560
                    m_main_x = 15
                    m_main_y = 245

                    'OVERVIEW
                    m_overview_height = 130
                    m_overview_width = 155
                    m_overview_x = 15
                    m_overview_y = 65

                    'LEGEND
                    m_legend_height = 130
                    m_legend_width = 380
                    m_legend_x = 195
                    m_legend_y = 65

                End If

        End Select

        'Prepend output directory to map names
        Dim w_ov_path As String = _m_output_directory & "\" & m_map_ov_fname
        ' Each name must already be a bare file name, and stays one. An empty
        ' Output_Directory leaves a leading backslash on all three paths.
        Dim w_main_path As String = _m_output_directory & "\" & m_map_main_fname
        Dim w_legend_path As String = _m_output_directory & "\" & m_map_legend_fname

        'Write Image Config String
        _m_image_list = ""
        ' Example for page code 104, orientation 0, Output_Directory D and overview file ov.png:
        ' the first entry is Overview Map^D\ov.png^155$130^LT^5^15$65, which is the path,
        ' width$height, the two fixed fields LT and 5, then x$y.
        _m_image_list = "Overview Map^" & w_ov_path
        ' CType writes whole-valued Doubles without decimals, so 155 becomes "155", not "155.0".
        _m_image_list = _m_image_list & "^" & CType(m_overview_width, String)
        _m_image_list = _m_image_list & "$" & CType(m_overview_height, String)
        _m_image_list = _m_image_list & "^LT^5"
        _m_image_list = _m_image_list & "^" & CType(m_overview_x, String)
        _m_image_list = _m_image_list & "$" & CType(m_overview_y, String)

        ' '|' separates entries, '^' separates fields and '$' joins each pair, so file names and
        ' Output_Directory must not contain these characters if the list is to split back into the
        ' same fields.
        _m_image_list = _m_image_list & "|Legend^" & w_legend_path
        _m_image_list = _m_image_list & "^" & CType(m_legend_width, String)
        _m_image_list = _m_image_list & "$" & CType(m_legend_height, String)
        _m_image_list = _m_image_list & "^LT^5"
        _m_image_list = _m_image_list & "^" & CType(m_legend_x, String)
        _m_image_list = _m_image_list & "$" & CType(m_legend_y, String)

        ' The main map entry comes last here, while Image_Config lists it first.
        _m_image_list = _m_image_list & "|Map Display^" & w_main_path
        _m_image_list = _m_image_list & "^" & CType(m_main_width, String)
        _m_image_list = _m_image_list & "$" & CType(m_main_height, String)
        _m_image_list = _m_image_list & "^LT^5"
        _m_image_list = _m_image_list & "^" & CType(m_main_x, String)
        _m_image_list = _m_image_list & "$" & CType(m_main_y, String)

        Return _m_image_list
    End Function

#End Region

#Region "      EX_Map_Configuration  "

    ''' <summary>
    ''' Builds KEY:value pairs joined by '|', with no '|' after the final MAPLEG_FT_VAL_SIZE pair.
    ''' Example with Min_X 1325, Max_X 8456 and default fonts:
    ''' MAPEX_MINX:1325|MAPEX_MAXX:8456|...|MAPLEG_FT:Tahoma|MAPLEG_FT_LYR_SIZE:8|MAPLEG_FT_VAL_SIZE:7.
    ''' Unset strings leave empty values such as MAPSCALE:|, and values are inserted unescaped, so
    ''' one containing '|' or ':' changes how the string splits.
    ''' </summary>
    Private Function EX_Map_Configuration()
        Dim w_map_config As String = ""

        'MAP AREA
        'Xmin:1325.87116780948|Ymin:5274.91498809524|Xmax:8456.61045238095|Ymax:9065.069342635
        w_map_config = "MAPEX_MINX:" & _m_min_x & "|"

        'MAP AREA
        'Xmin:1325.87116780948|Ymin:5274.91498809524|Xmax:8456.61045238095|Ymax:9065.069342635
        w_map_config = w_map_config & "MAPEX_MAXX:" & _m_max_x & "|"

        'MAP AREA
        'Xmin:1325.87116780948|Ymin:5274.91498809524|Xmax:8456.61045238095|Ymax:9065.069342635
        w_map_config = w_map_config & "MAPEX_MINY:" & _m_min_y & "|"

        'MAP AREA
        'Xmin:1325.87116780948|Ymin:5274.91498809524|Xmax:8456.61045238095|Ymax:9065.069342635
        w_map_config = w_map_config & "MAPEX_MAXY:" & _m_max_y & "|"

        'MAPSCALE
        'MAPSCALE:250000
        w_map_config = w_map_config & "MAPSCALE:" & _m_map_scale & "|"

        'MAPGEN_SERVER_NAME
        w_map_config = w_map_config & "MAPGEN_SERVER_NAME:" & _m_map_server_name & "|"

        'MAP SERVICE
        'mapsvc_main|mapsvc_ov|mapsvc_leg
        w_map_config = w_map_config & "MAPSVC_MAIN:" & _m_map_service_main & "|"
        w_map_config = w_map_config & "MAPSVC_OV:" & _m_map_service_ov & "|"
        w_map_config = w_map_config & "MAPSVC_LEG:" & _m_map_service_lg & "|"
        'MAP LEGEND FONT
        'MAPLEG_FT:Tahoma
        w_map_config = w_map_config & "MAPLEG_FT:" & _m_map_lg_font & "|"

        'MAP LEGEND FONT LAYER SIZE
        'MAPLEG_FT_LYR_SIZE:8
        w_map_config = w_map_config & "MAPLEG_FT_LYR_SIZE:" & _m_map_lg_lyr_font_size & "|"

        'MAP LEGEND FONT VALUE SIZE
        'MAPLEG_FT_VAL_SIZE:7
        w_map_config = w_map_config & "MAPLEG_FT_VAL_SIZE:" & _m_map_lg_val_font_size
        Return w_map_config
    End Function

#End Region

#Region "      Properties  "
    ''' <summary>
    ''' Replaces the LightGray default held in the Friend chart color field.
    ''' </summary>
    <Bindable(True), DefaultValue(""), Category("Appearance")> _
   Public Property Report_Chart_Color1() As String
        Get
        End Get
        Set(ByVal Value As String)
            _m_rpt_chart_color1 = Value
        End Set
    End Property
    <Bindable(True), DefaultValue(""), Category("Appearance")> _
  Public Property Report_Chart_Color2() As String
        Get
        End Get
        Set(ByVal Value As String)
            _m_rpt_chart_color2 = Value
        End Set
    End Property
    <Bindable(True), DefaultValue(""), Category("Appearance")> _
    Public Property Report_Header_Font() As String
        Get
        End Get
        Set(ByVal Value As String)
            _m_rpt_hdr_font = Value
        End Set
    End Property
    <Bindable(True), DefaultValue(""), Category("Appearance")> _
  Public Property Report_Header_Font_Color() As String
        Get
        End Get
        Set(ByVal Value As String)
            _m_rpt_hdr_font_color = Value
        End Set
    End Property
    <Bindable(True), DefaultValue(""), Category("Appearance")> _
    Public Property Box_Module_Font_Color() As String
        Get
        End Get
        Set(ByVal Value As String)
            _m_box_mod_font_color = Value
        End Set
    End Property
    <Bindable(True), DefaultValue(""), Category("Appearance")> _
    Public Property Box_Module_Border_Color() As String
        Get
        End Get
        Set(ByVal Value As String)
            _m_box_mod_bdr_color = Value
        End Set
    End Property
    <Bindable(True), DefaultValue(""), Category("Appearance")> _
  Public Property Box_Module_Color() As String
        Get
        End Get
        Set(ByVal Value As String)
            _m_box_mod_color = Value
        End Set
    End Property
    <Bindable(True), DefaultValue(""), Category("Appearance")> _
Public Property Box_Module_Font() As String
        Get
        End Get
        Set(ByVal Value As String)
            _m_box_mod_font = Value
        End Set
    End Property
    ''' <summary>
    ''' The value becomes MAPLEG_FT in the map configuration; Tahoma is used until it is set.
    ''' </summary>
    <Bindable(True), DefaultValue(""), Category("Appearance")> _
   Public Property Legend_Font() As String
        Get
        End Get
        Set(ByVal Value As String)
            _m_map_lg_font = Value
        End Set
    End Property

    ''' <summary>
    ''' Kept as text and copied into MAPLEG_FT_LYR_SIZE unchanged, so no numeric check happens here.
    ''' </summary>
    <Bindable(True), DefaultValue(""), Category("Appearance")> _
    Public Property Legend_Layer_Font_Size() As String
        Get
        End Get
        Set(ByVal Value As String)
            _m_map_lg_lyr_font_size = Value
        End Set
    End Property

    <Bindable(True), DefaultValue(""), Category("Appearance")> _
    Public Property Legend_Value_Font_Size() As String
        Get
        End Get
        Set(ByVal Value As String)
            _m_map_lg_val_font_size = Value
        End Set
    End Property


    <Bindable(True), DefaultValue(""), Category("Appearance")> _
    Public Property Map_Custom_Config() As String
        Get
        End Get
        Set(ByVal Value As String)
            _m_map_custom_cfg = Value
        End Set
    End Property

    <Bindable(True), DefaultValue(""), Category("Appearance")> _
    Public Property Map_Title() As String
        Get
        End Get
        Set(ByVal Value As String)
            _m_map_title = Value
        End Set
    End Property

   <Bindable(True), DefaultValue(""), Category("Appearance")> _
   Public Property Map_Server_Name() As String
        Get
        End Get
        Set(ByVal Value As String)
            _m_map_server_name = Value
        End Set
    End Property

    <Bindable(True), DefaultValue(""), Category("Appearance")> _
    Public Property Map_Service_OV() As String
        Get
        End Get
        Set(ByVal Value As String)
            _m_map_service_ov = Value
        End Set
    End Property

    <Bindable(True), DefaultValue(""), Category("Appearance")> _
    Public Property Map_Service_Legend() As String
        Get
        End Get
        Set(ByVal Value As String)
            _m_map_service_lg = Value
        End Set
    End Property

    <Bindable(True), DefaultValue(""), Category("Appearance")> _
    Public Property Map_Service_Main() As String
        Get
        End Get
        Set(ByVal Value As String)
            _m_map_service_main = Value
        End Set
    End Property

   <Bindable(True), DefaultValue(""), Category("Appearance")> _
   Public Property Map_Scale() As String
        Get
        End Get
        Set(ByVal Value As String)
            _m_map_scale = Value
        End Set
    End Property
    ''' <summary>
    ''' Written to the map configuration as MAPEX_MINX; the other three bounds below work the same
    ''' way under their own keys.
    ''' </summary>
    <Bindable(True), DefaultValue(""), Category("Appearance")> _
   Public Property Min_X() As Integer
        Get
        End Get
        Set(ByVal Value As Integer)
            _m_min_x = Value
        End Set
    End Property

    <Bindable(True), DefaultValue(""), Category("Appearance")> _
    Public Property Max_X() As Integer
        Get
        End Get
        Set(ByVal Value As Integer)
            _m_max_x = Value
        End Set
    End Property

    <Bindable(True), DefaultValue(""), Category("Appearance")> _
   Public Property Min_Y() As Integer
        Get
        End Get
        Set(ByVal Value As Integer)
            _m_min_y = Value
        End Set
    End Property

    <Bindable(True), DefaultValue(""), Category("Appearance")> _
     Public Property Max_Y() As Integer
        Get
        End Get
        Set(ByVal Value As Integer)
            _m_max_y = Value
        End Set
    End Property

    <Bindable(True), DefaultValue(""), Category("Appearance")> _
Public Property XML_Path() As String
        Get
        End Get
        Set(ByVal Value As String)
            _m_xml_path = Value
        End Set
    End Property

    <Bindable(True), DefaultValue(""), Category("Appearance")> _
   Public Property SQL_Query() As String
        Get
        End Get
        Set(ByVal Value As String)
            _m_SQL = Value
        End Set
    End Property
    <Bindable(True), DefaultValue(""), Category("Appearance")> _
  Public Property SQL_Connection_String() As String
        Get
        End Get
        Set(ByVal Value As String)
            _m_sql_conn_string = Value
        End Set
    End Property
    <Bindable(True), DefaultValue(""), Category("Appearance")> _
Public Property DataFields_Config() As String
        Get
        End Get
        Set(ByVal Value As String)
            _m_datafields = Value
        End Set
    End Property
    <Bindable(True), DefaultValue(""), Category("Appearance")> _
Public Property Image_Config() As String
        Get
        End Get
        Set(ByVal Value As String)
            ' The image files, main|overview|legend. EX_Report and EX_CalcPageSize leave it as
            ' it is and write the layout list they make into _m_image_list.
            _m_image_config = Value
        End Set
    End Property
    ''' <summary>
    ''' CType converts the text when the property is set, so "1" works, while a non-numeric value
    ''' throws InvalidCastException in the setter, outside the logging in EX_Report.
    ''' </summary>
    <Bindable(True), DefaultValue(""), Category("Appearance")> _
Public Property Page_Orientation() As String
        Get
        End Get
        Set(ByVal Value As String)
            _m_page_orientation = CType(Value, Integer)
        End Set
    End Property
    ''' <summary>
    ''' Same conversion as Page_Orientation; ids other than 1, 2 and 3 are stored and later map to
    ''' page code 104.
    ''' </summary>
    <Bindable(True), DefaultValue(""), Category("Appearance")> _
Public Property Page_Size() As String
        Get
        End Get
        Set(ByVal Value As String)
            _m_page_size = CType(Value, Integer)
        End Set
    End Property
    <Bindable(True), DefaultValue(""), Category("Appearance")> _
 Public Property Template_Path() As String
        Get
        End Get
        Set(ByVal Value As String)
            _m_template_path = Value
        End Set
    End Property
    <Bindable(True), DefaultValue(""), Category("Appearance")> _
Public Property Output_Directory() As String
        Get
        End Get
        Set(ByVal Value As String)
            _m_output_directory = Value
        End Set
    End Property
    <Bindable(True), DefaultValue(""), Category("Appearance")> _
 Public Property Template_Type() As String
        Get
        End Get
        Set(ByVal Value As String)
            _m_template_type = Value
        End Set
    End Property
    <Bindable(True), DefaultValue(""), Category("Appearance")> _
Public Property Report_Title() As String
        Get
        End Get
        Set(ByVal Value As String)
            _m_report_title = Value
        End Set
    End Property
    <Bindable(True), DefaultValue(""), Category("Appearance")> _
Public Property Report_Criteria() As String
        Get
        End Get
        Set(ByVal Value As String)
            _m_report_criteria = Value
        End Set
    End Property
    ''' <summary>
    ''' Fills both client name fields: the template receives _m_client_name, while error messages
    ''' and GenerateMap use m_client_name.
    ''' </summary>
    <Bindable(True), DefaultValue(""), Category("Appearance")> _
Public Property Client_Name() As String
        Get
        End Get
        Set(ByVal Value As String)
            _m_client_name = Value
            m_client_name = Value
        End Set
    End Property
    <Bindable(True), DefaultValue(""), Category("Appearance")> _
Public Property Report_Type() As Integer
        Get
        End Get
        Set(ByVal Value As Integer)
            _m_report_type = Value
        End Set
    End Property
    <Bindable(True), DefaultValue(""), Category("Appearance")> _
Public Property Debug_On() As Integer
        Get
        End Get
        Set(ByVal Value As Integer)
            _m_debug = Value
        End Set
    End Property
    ''' <summary>
    ''' Fills both log source fields: _m_log_source goes to GenerateMap and the template, and
    ''' m_log_source is the source for this class's own error and debug log entries, so it must be
    ''' set before EX_Report for those entries to reach it.
    ''' </summary>
    <Bindable(True), DefaultValue(""), Category("Appearance")> _
  Public Property Debug_Log_Source() As String
        Get
        End Get
        Set(ByVal Value As String)
            _m_log_source = Value
            m_log_source = Value
        End Set
    End Property
#End Region

End Class
