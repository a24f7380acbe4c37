' Builds a multi-page PDF report with PdfSharp from an XML layout template, several delimited
' setting strings and a DataSet, then saves it in the output directory under a name that starts
' with a new GUID. Activate creates the document and hands control to Report_MapOverview or
' Report_CrimeView. Each report method loads the template into a hash through LoadHash, adds pages
' through SetPage and draws each section through BuildPageBox. BuildPageBox runs a template step
' that writes defaults into the hash, then a drawing step that reads them. Page size, the vertical
' cursor m_cur_pos and the page counter are instance fields shared by every drawing method, so one
' instance builds one report at a time, and Cleanup drops the document after each save.
Imports System.Data
Imports System.IO
Imports System.Web
Imports System.Guid

Imports PdfSharp
Imports PdfSharp.Pdf
Imports PdfSharp.Drawing
Imports PdfSharp.Charting

Imports DaltaRia.Framework.Common
Imports DaltaRia.Framework.Common.Constants

Public Class TemplateConstructor


    ''' <summary>
    ''' Receives every error, warning and debug line written by this class; m_log_source is passed
    ''' as the source on each write.
    ''' </summary>
    Private m_logger As New Framework.Common.Logging.FileLogger

    Private m_template_file As String = ""
    ''' <summary>
    ''' The report methods join this folder and the file name with a backslash, and Activate saves
    ''' to the joined path.
    ''' </summary>
    Private m_pdf_output_dir As String = ""

    'Added 5/10/2006
    Private Const m_pagesize_key As String = "page_size"
    Private Const m_pagelayout_key As String = "page_layout"
    ''' <summary>
    ''' LoadHash joins a tag and an xmlkey attribute with a hyphen. Entries read under pdf-header
    ''' are therefore stored under pdf-header- followed by the key, which is the m_pdf_header_item
    ''' prefix every box method looks up; xmlkey bx_width becomes pdf-header-bx_width.
    ''' </summary>
    Private Const m_pdf_header_tag As String = "pdf-header"
    Private Const m_pdf_header_item As String = "pdf-header-"
    Private Const m_pdf_image_tag As String = "pdf-image"
    Private Const m_pdf_image_item As String = "pdf-image-"
    ''' <summary>
    ''' Entries under pdf-page get keys that begin with pdf-page-; each of the box methods here
    ''' builds its lookups from the pdf-header- prefix.
    ''' </summary>
    Private Const m_pdf_page_tag As String = "pdf-page"
    Private Const m_pdf_page_item As String = "pdf-page-"
    ''' <summary>
    ''' Appended after the GUID and the template type to form the report file name.
    ''' </summary>
    Private Const m_pdf_ext As String = ".pdf"

    Private Const m_pdf_x As Double = 0
    Private Const m_pdf_y As Double = 0
    Private Const m_pdf_width As Double = 0
    Private Const m_pdf_height As Double = 0

    ''' <summary>
    ''' The control whose settings (report type, criteria, fonts and colours) the report draws with.
    ''' </summary>
    Friend WCConfig As WCConfig

    ''' <summary>
    ''' Every field belongs to the instance, so each report has its own document, page, cursor and
    ''' counters. Activate's Cleanup clears the document, dataset, field hash and page after each
    ''' save.
    ''' </summary>
    Private m_doc As PdfDocument
    Private m_page_layout As PageOrientation = 0
    ''' <summary>
    ''' 104 is the value of enpage_pagesize.size_letter_85x11, held here as PdfSharp's PageSize
    ''' type.
    ''' </summary>
    Private m_page_size As PageSize = 104
    ''' <summary>
    ''' Corner radius, in both directions, of the rounded frame Box_Image draws around each picture.
    ''' </summary>
    Private m_edge_rounding As Double = 15
    ''' <summary>
    ''' Box_Dataset replaces this with a new table on every call and fills it from m_DF through
    ''' Parse_Data_Fields.
    ''' </summary>
    Private m_DF_Hash As New Hashtable
    Private m_Dataset As DataSet
    ''' <summary>
    ''' Holds the page SetPage last added, because callers pass this field as SetPage's ByRef page
    ''' argument.
    ''' </summary>
    Private m_Page As New PdfPage
    Private m_XBrushes As XBrushes
    Private m_HdrFont As XFont
    Private m_DF As String = ""
    ''' <summary>
    ''' CalcPageSize sets these sizes in points. The fields are Integer while its parameters are
    ''' Double, so the results are rounded when VB copies them back.
    ''' </summary>
    Private m_page_width As Integer = 0
    Private m_page_height As Integer = 0
    ''' <summary>
    ''' Page height less 10 points. Every break check compares m_cur_pos + m_page_adjust against
    ''' this value less 40, so with a 782-point maximum a break happens once the cursor reaches 742.
    ''' </summary>
    Private m_page_max_height As Integer = 0
    Private m_image_data_list As String = ""
    ''' <summary>
    ''' Vertical drawing position in points, measured from the top of the current page. SetPage
    ''' resets it to 0, the report and box methods advance it, and every break check reads it.
    ''' </summary>
    Private m_cur_pos As Integer = 0
    ''' <summary>
    ''' SetPage adds one for each page it adds. Report_CrimeView also resets it from
    ''' m_doc.PageCount, and the Details page titles print it.
    ''' </summary>
    Private m_page_count As Integer = 0
    ''' <summary>
    ''' Added to m_cur_pos in every break check; Box_Dataset sets it to 0 before drawing rows.
    ''' </summary>
    Private m_page_adjust As Integer = 0
    Private m_XPen As XPen
    ''' <summary>
    ''' Vertical distance in Box_Image from the top of the rounded title frame to the white panel
    ''' that holds the picture.
    ''' </summary>
    Private m_tab_offset As Integer = 30

    ''' <summary>
    ''' Text of the outline bookmark for the page being built.
    ''' </summary>
    Private m_page_name As String = ""

    Private m_client_name As String = ""
    Private m_report_type As Integer = 0
    Private m_debug As Integer = 0
    Private m_log_source As String = ""
    Private m_map_title As String = ""
    ''' <summary>
    ''' Built once per instance with the year at construction time. Add_Copyright draws this field
    ''' at the foot of the pages.
    ''' </summary>
    Private m_copyright As String = "(C) 2002-" & Format(Now, "yyyy") & " Sample Mapping (Sample Software, Inc.) - (555)010-0199"

    ''' <summary>
    ''' g_ErrMsg and g_CRLF are scratch strings that every logging block overwrites; g_Client is
    ''' written at the start of each error message.
    ''' </summary>
    Private g_ErrMsg As String = ""
    Private g_Client As String = ""
    Private g_CRLF As String = ""

    ''' <summary>
    ''' Add_Copyright draws at x 15 and at the page height less 16, so at 766 on a 782-point page.
    ''' </summary>
    Private m_copyright_bottom_offset As Integer = 16
    Private m_copyright_left_offset As Integer = 15

    ''' <summary>
    ''' Size codes that CalcPageSize selects on; any other code falls through to the letter sizes
    ''' there.
    ''' </summary>
    Public Enum enpage_pagesize
        size_letter_85x11 = 104
        size_b_size_11x17 = 106
        size_e_size_24x36 = 115
        'Unless default term others is ever used do not remove, else everytime report is not hooked up or does not pass reorganizes
        'defaults to 104
        size_default = 104
    End Enum

    ''' <summary>
    ''' BuildPageBox selects on these; each case that draws first runs its matching _Template step
    ''' on the box hash.
    ''' </summary>
    Public Enum enbox_type
        header_box
        descriptor_box
        bullet_box
        dataset_box
        image_box
        chart_box
    End Enum

    ''' <summary>
    ''' Direction in which Page_Overflow moves m_cur_pos.
    ''' </summary>
    Public Enum enpage_control
        add_length
        subtract_length
    End Enum

    ''' <summary>
    ''' Format_Font maps the first four values to PdfSharp string formats and leaves the format as
    ''' passed for custom.
    ''' </summary>
    Public Enum enfont_orientation
        top_center
        top_left
        center
        bottom_center
        custom
    End Enum


#Region " Public Properties "

    ''' <summary>
    ''' These Friend properties are typed Object but write typed fields, so every value is
    ''' converted to the field's type on assignment. Image_Data_List and Data_Fields hold the
    ''' delimited strings parsed by Box_Image and Parse_Data_Fields. Debug_On must be 1 for the
    ''' level 5 debug log lines.
    ''' </summary>
    Friend Property Image_Data_List() As Object
        Get
            Return m_image_data_list
        End Get
        Set(ByVal Value As Object)
            m_image_data_list = Value
        End Set
    End Property
    ''' <summary>
    ''' Used as the bookmark of the map overview page, and printed under REPORT TITLE on the crime
    ''' view intro page.
    ''' </summary>
    Friend Property Map_Title() As Object
        Get
            Return m_map_title
        End Get
        Set(ByVal Value As Object)
            m_map_title = Value
        End Set
    End Property
    Friend Property Debug_On() As Object
        Get
            Return m_debug
        End Get
        Set(ByVal Value As Object)
            m_debug = Value
        End Set
    End Property

    ''' <summary>
    ''' Passed as the source on every log write this class makes.
    ''' </summary>
    Friend Property Debug_Log_Source() As Object
        Get
            Return m_log_source
        End Get
        Set(ByVal Value As Object)
            m_log_source = Value
        End Set
    End Property

    ''' <summary>
    ''' Drawn as the first header line by Box_Header, and placed before the crime view's page title.
    ''' </summary>
    Friend Property Client_Name() As Object
        Get
            Return m_client_name
        End Get
        Set(ByVal Value As Object)
            m_client_name = Value
        End Set
    End Property

    Friend Property Report_Type() As Object
        Get
            Return m_report_type
        End Get
        Set(ByVal Value As Object)
            m_report_type = Value
        End Set
    End Property

    ''' <summary>
    ''' Activate and each report method overwrite this with the page height less 10, so a value set
    ''' before a report run does not survive it.
    ''' </summary>
    Friend Property Max_Page_Height() As Object
        Get
            Return m_page_max_height
        End Get
        Set(ByVal Value As Object)
            m_page_max_height = Value
        End Set
    End Property

    ''' <summary>
    ''' Box_Dataset parses this string each time it runs; Parse_Data_Fields describes its layout.
    ''' </summary>
    Friend Property Data_Fields() As Object
        Get
            Return m_DF
        End Get
        Set(ByVal Value As Object)
            m_DF = Value
        End Set
    End Property


    Friend Property Template_File() As Object
        Get
            Return m_template_file
        End Get
        Set(ByVal Value As Object)
            m_template_file = Value
        End Set
    End Property

    ''' <summary>
    ''' The report methods add a backslash between this value and the file name.
    ''' </summary>
    Friend Property Output_Directory() As Object
        Get
            Return m_pdf_output_dir
        End Get
        Set(ByVal Value As Object)
            m_pdf_output_dir = Value
        End Set
    End Property

#End Region

#Region " Public Methods "

#Region "Main Functions"

#Region "Reports"

    ''' <summary>
    ''' Entry point. It creates the report's document, lets the selected report add pages to it, then
    ''' saves it and returns the full output path. On any exception it logs the error and returns
    ''' Nothing.
    ''' </summary>
    Friend Function Activate(ByVal _pdf_template_fpath As String,
                            ByVal _template_type As String,
                            ByVal _page_orient As Integer,
                            ByVal _page_size As Integer,
                            ByVal _dynamic_text As String,
                            ByRef _ds As DataSet) As String

        Dim _pdf_temp_hash As New Hashtable
        Dim _xrect As XRect
        Dim _pdf_x As Double = 20
        Dim _pdf_y As Double = 0
        Dim _gfx As XGraphics
        Dim _page As PdfPage
        Dim _pen As XPen
        Dim _doc_created As Boolean = False
        Dim _guid As String = System.Guid.NewGuid.ToString()
        Dim _report_name As String = ""

        _xrect = New XRect

        ' A Nothing DataSet keeps whatever m_Dataset already holds; after an earlier Activate,
        ' Cleanup has already set it to Nothing.
        If Not _ds Is Nothing Then m_Dataset = _ds

        Try
            ' A new document for every call. m_page_count restarts at 0, so the first SetPage call
            ' counts 1.
            m_doc = New PdfDocument
            m_page_count = 0
            ' Fills m_page_width and m_page_height in points from the size code and the
            ' orientation, where 1 means landscape.
            CalcPageSize(_page_size, _page_orient, m_page_width, m_page_height, _pdf_y)

            ' The usable height is trimmed by 10 points and m_page_height is set to match, so a
            ' 792-point height becomes 782 for both.
            m_page_max_height = m_page_height - 10
            m_page_height = m_page_max_height

            ' A missing template is only logged here. LoadHash then fails to read it and logs an
            ' error, and Activate goes on with an empty template hash.
            If Not File.Exists(_pdf_template_fpath) Then
                g_CRLF = TextConstants.CRLF
                g_ErrMsg = "The template file: " & Path.GetFileName(_pdf_template_fpath) & " does not exist." & vbCrLf & vbCrLf
                m_logger.WriteLog(g_ErrMsg, m_log_source, LoggingConstants.WARNING_LOG)
            End If

            ' These entries go into a local hash. Each report method loads the template again into
            ' a hash of its own.
            LoadHash(_pdf_template_fpath, m_pdf_page_tag, _pdf_temp_hash)
            LoadHash(_pdf_template_fpath, m_pdf_header_tag, _pdf_temp_hash)

            ' WCConfig must be set before this call; if it is Nothing, this line throws and
            ' Activate returns Nothing after logging. Codes other than 0 and 1 leave _report_name
            ' empty.
            Select Case WCConfig._m_report_type
                Case 0 'Map Overview
                    _report_name = Report_MapOverview(_pdf_template_fpath, _template_type, _page_orient, _page_size, _dynamic_text, _ds)

                Case 1 'Crime View
                    _report_name = Report_CrimeView(_pdf_template_fpath, _template_type, _page_orient, _page_size, _dynamic_text, _ds)
            End Select
            If m_debug = 1 Then
                g_CRLF = TextConstants.CRLF
                g_ErrMsg = "OUTPUT FILE: " & _report_name
                m_logger.WriteLog(g_ErrMsg, m_log_source, LoggingConstants.INFO_LOG)
            End If

            ' UseNone opens the saved file with neither the outline panel nor the thumbnail panel
            ' showing, even though SetPage adds a bookmark for each page.
            m_doc.PageMode = PdfSharp.Pdf.PdfPageMode.UseNone

            ' The report methods return the full path, so Save writes straight into the output
            ' directory.
            m_doc.Save(_report_name)
            Return _report_name

        Catch ex As Exception
            g_CRLF = TextConstants.CRLF
            g_ErrMsg = "CLIENT: " & g_Client & g_CRLF & "MESSAGE: " & ex.Message & g_CRLF & "SOURCE: " & ex.Source & g_CRLF & "STACK_TRACE: " & ex.StackTrace
            m_logger.WriteLog(g_ErrMsg, m_log_source, LoggingConstants.ERROR_LOG)
        Finally
            _pen = Nothing
            _page = Nothing
            _pdf_temp_hash = Nothing
            _gfx = Nothing
            _xrect = Nothing
            m_XBrushes = Nothing
            m_HdrFont = Nothing
            m_XPen = Nothing
            ' Cleanup runs after the return value has been taken, so the caller still gets the
            ' path while m_doc and m_Dataset are already cleared.
            Cleanup()
        End Try
    End Function

    ''' <summary>
    ''' Reads every non-empty element named ElementTag, matched case-insensitively, and adds its
    ''' xmlvalue to filehash under ElementTag, a hyphen and the xmlkey. An element written as a
    ''' self-closing tag is not matched, so template entries need an explicit end tag. Elements with
    ''' no xmlkey are skipped. Any failure, such as a missing file, a value that will not convert or
    ''' a repeated key rejected by Hashtable.Add, is logged and ends the read, and the entries added
    ''' before it remain.
    ''' </summary>
    Public Function LoadHash(ByVal FilePath As String,
                                ByVal ElementTag As String,
                                ByRef filehash As Hashtable) As Boolean

        Dim _load_flag As Boolean = False
        Dim _cur_xmlkey As String = ""
        Dim _cur_xmlvals As String = ""
        Dim _cur_xmlfmt As String = ""
        Dim xmlr As System.Xml.XmlTextReader = Nothing

        Try
            xmlr = New System.Xml.XmlTextReader(FilePath)
            ' No external DTDs or entities are fetched while the template is read.
            xmlr.XmlResolver = Nothing
            ' Whitespace nodes are dropped, so the Read steps below land only on elements and end
            ' tags.
            xmlr.WhitespaceHandling = System.Xml.WhitespaceHandling.None

            Do While Not xmlr.EOF
                ' IsEmptyElement is true for a self-closing tag, so only elements that have a
                ' separate end tag are read.
                If Not xmlr.IsEmptyElement And UCase(xmlr.Name) = UCase(ElementTag) Then
                    _load_flag = True
                    ' A missing attribute comes back as Nothing, which Trim turns into an empty
                    ' string.
                    _cur_xmlkey = Trim(xmlr.GetAttribute("xmlkey"))
                    _cur_xmlvals = Trim(xmlr.GetAttribute("xmlvalue"))
                    _cur_xmlfmt = Trim(xmlr.GetAttribute("xmldatatype"))

                    If Len(_cur_xmlkey) > 0 Then
                        If Len(_cur_xmlfmt) > 0 Then
                            ' The typed cases only check and normalise the value, because the
                            ' result goes back into a String and the hash always holds strings.
                            ' With double, 15.50 is stored as 15.5; with integer, 2.5 is stored as
                            ' 2. A value that cannot convert throws and ends the read.
                            Select Case LCase(_cur_xmlfmt)
                                Case "double"
                                    _cur_xmlvals = CDbl(_cur_xmlvals)
                                Case "integer"
                                    _cur_xmlvals = CInt(_cur_xmlvals)
                                Case "string"
                                    _cur_xmlvals = CStr(_cur_xmlvals)
                            End Select
                        End If
                        'Add to hashtable the key and value = ElementTag-_cur_xmlkey, _cur_xmlvals
                        filehash.Add(ElementTag & "-" & _cur_xmlkey, _cur_xmlvals)
                    End If
                ElseIf _load_flag Then
                    ' Once a match has been seen, any other element is skipped together with its
                    ' children, so a matching element nested under a later non-matching one is not
                    ' read.
                    xmlr.Skip()
                End If

                ' After each step, one empty element and then one end tag are stepped over, so the
                ' next pass usually starts on a start tag.
                xmlr.Read()
                If xmlr.IsEmptyElement Then
                    xmlr.Read()
                End If
                If xmlr.NodeType = System.Xml.XmlNodeType.EndElement Then
                    xmlr.Read()
                End If
            Loop

            If m_debug = 1 Then
                g_CRLF = TextConstants.CRLF
                g_ErrMsg = "ELEMENTS COUNT: " & filehash.Count
                m_logger.WriteLog(g_ErrMsg, m_log_source, LoggingConstants.INFO_LOG)
            End If

            xmlr.Close()
            xmlr = Nothing
        Catch ex As Exception
            g_CRLF = TextConstants.CRLF
            g_ErrMsg = "CLIENT: " & g_Client & g_CRLF & "MESSAGE: " & ex.Message & g_CRLF & "SOURCE: " & ex.Source & g_CRLF & "STACK_TRACE: " & ex.StackTrace
            m_logger.WriteLog(g_ErrMsg, m_log_source, LoggingConstants.ERROR_LOG)
        Finally
            ' A template that fails to load is closed too.
            If Not xmlr Is Nothing Then xmlr.Close()
        End Try
    End Function

    '/** 
    '* Method Name: Report_MapOverview
    '* Description: Creates map overview report 
    '* Return Type: String 
    '* Date Created: 5/1/2006 
    '*/
    Friend Function Report_MapOverview(ByVal _pdf_template_fpath As String,
                            ByVal _template_type As String,
                            ByVal _page_orient As Integer,
                            ByVal _page_size As Integer,
                            ByVal _dynamic_text As String,
                            ByRef _ds As DataSet) As String
        Dim _pdf_temp_hash As New Hashtable
        Dim _xrect As XRect
        Dim _page As New PdfPage
        Dim _pdf_x As Double = 20
        Dim _pdf_y As Double = 0
        Dim _gfx As XGraphics
        Dim _pen As XPen
        Dim _doc_created As Boolean = False
        Dim _guid As String = System.Guid.NewGuid.ToString()
        Dim _report_name As String = ""

        _xrect = New XRect

        If Not _ds Is Nothing Then m_Dataset = _ds

        Try
            ' The file name is a new GUID followed by _template_type and .pdf, so each call names
            ' a new file.
            _report_name = _guid & _template_type & m_pdf_ext

            ' CalcPageSize rewrites both dimensions, so trimming 10 points again gives 782 for a
            ' 792-point page rather than 772.
            CalcPageSize(_page_size, _page_orient, m_page_width, m_page_height, _pdf_y)

            m_page_max_height = m_page_height - 10
            m_page_height = m_page_max_height

            ' Page entries are loaded first, then header entries, into one hash. Their keys cannot
            ' clash because each carries its tag prefix.
            LoadHash(_pdf_template_fpath, m_pdf_page_tag, _pdf_temp_hash)
            LoadHash(_pdf_template_fpath, m_pdf_header_tag, _pdf_temp_hash)

            ' If the map title is empty, SetPage falls back to the bookmark Page 0, which it
            ' builds from the new page's zero-based index.
            m_page_name = m_map_title
            m_Page = _page
            SetPage(m_page_height, m_page_width, m_page_count, m_doc, m_Page, _gfx, m_page_name)
            ' The header runs first: its template step sets the shared bx_width, and its drawing
            ' step moves the graphics origin by bx_x and bx_y for everything drawn on this page
            ' after it.
            BuildPageBox(enbox_type.header_box, _gfx, _pdf_temp_hash, m_page_name)
            BuildPageBox(enbox_type.image_box, _gfx, _pdf_temp_hash, m_page_name)
            Add_Copyright(m_copyright, _gfx, m_page_height)
            If m_debug = 1 Then
                g_CRLF = TextConstants.CRLF
                g_ErrMsg = "FUNCTION: Report_MapOverview" & vbCrLf & "RETURNS:" & _report_name
                m_logger.WriteLog(g_ErrMsg, m_log_source, LoggingConstants.INFO_LOG)
            End If

            _report_name = m_pdf_output_dir & "\" & _report_name
            Return _report_name

        Catch ex As Exception
            g_CRLF = TextConstants.CRLF
            g_ErrMsg = "CLIENT: " & g_Client & g_CRLF & "MESSAGE: " & ex.Message & g_CRLF & "SOURCE: " & ex.Source & g_CRLF & "STACK_TRACE: " & ex.StackTrace
            m_logger.WriteLog(g_ErrMsg, m_log_source, LoggingConstants.ERROR_LOG)
        Finally
            _xrect = Nothing
            _pen = Nothing
            _page = Nothing
            _pdf_temp_hash = Nothing
            _gfx = Nothing
        End Try
    End Function

    '/** 
    '* Method Name: Report_CrimeView
    '* Description: Creates a full analysis report 
    '* Return Type: String 
    '* Date Created: 5/1/2006 
    '*/
    Friend Function Report_CrimeView(ByVal _pdf_template_fpath As String,
                            ByVal _template_type As String,
                            ByVal _page_orient As Integer,
                            ByVal _page_size As Integer,
                            ByVal _dynamic_text As String,
                            ByRef _ds As DataSet) As String
        Dim _pdf_temp_hash As New Hashtable
        Dim _xrect As XRect
        Dim _page As PdfPage
        Dim _pdf_x As Double = 20
        Dim _pdf_y As Double = 0
        Dim _rect_x, _rect_y, _rect_width, _rect_height As Double
        Dim _gfx As XGraphics
        Dim _pen As XPen
        Dim _doc_created As Boolean = False
        Dim _guid As String = System.Guid.NewGuid.ToString()
        Dim _report_name As String = ""
        Dim _analysis_type As String = ""
        Dim _analysis_value As String = ""
        Dim _analysis_distance As String = ""
        Dim _analysis_period As String = ""
        Dim _analysis_crimetypes As String = ""
        Dim _display_string As String = ""
        Dim _data As XBrush
        Dim _font As XFont
        Dim _array As Array
        Dim _checkarray As Array
        Dim _temparray As Array
        Dim _ret_val As Boolean = False

        _xrect = New XRect

        Dim arr_index As Integer = 0
        Dim cursor As Integer = 0
        Dim arr_ctr As Integer = 0

        If Not _ds Is Nothing Then m_Dataset = _ds

        Try
            ' Named like the map overview: a new GUID followed by _template_type and .pdf.
            _report_name = _guid & _template_type & m_pdf_ext

            CalcPageSize(_page_size, _page_orient, m_page_width, m_page_height, _pdf_y)

            m_page_max_height = m_page_height - 10
            m_page_height = m_page_max_height

            LoadHash(_pdf_template_fpath, m_pdf_page_tag, _pdf_temp_hash)
            LoadHash(_pdf_template_fpath, m_pdf_header_tag, _pdf_temp_hash)

            '******** CREATE THE INTRO PAGE
            m_Page = _page
            ' The intro page lists the search criteria inside the frame that this report also
            ' draws on its Statistics and Details pages.
            m_page_name = "Introduction"
            SetPage(m_page_height, m_page_width, m_page_count, m_doc, m_Page, _gfx, m_page_name)
            ' m_page_count is matched to the real page total so that the Details titles below
            ' count pages in the document.
            m_page_count = m_doc.PageCount
            _xrect = New XRect(_rect_x, _rect_y, _rect_width, _rect_height)
            _pen = New XPen(XColor.FromName(WCConfig._m_box_mod_bdr_color), 2)
            ' All _rect_ values are still 0. The frame is therefore a rounded box at (10, 25), the
            ' page width less 20 wide and the page height less 60 high, over a white panel
            ' starting at y 55 and 20 points shorter. On a 612 by 782 page these are 592 by 722
            ' and 592 by 702.
            _gfx.DrawRoundedRectangle(_pen, New XSolidBrush(XColor.FromName(WCConfig._m_box_mod_color)), _rect_x + 10, _rect_y + 25, m_page_width - 20, m_page_height - 60, 15, 15)
            _gfx.DrawRectangle(_pen, XBrushes.White, _rect_x + 10, _rect_y + 55, m_page_width - 20, m_page_height - 80)
            _font = New XFont(WCConfig._m_box_mod_font, 12, XFontStyle.Regular)
            _data = New XSolidBrush(XColor.FromName(WCConfig._m_box_mod_font_color))
            ' The page's tab title sits at (30, 45), inside the strip between the rounded box's
            ' top at 25 and the panel's top at 55.
            _gfx.DrawString("Criminal Analysis Report", _font, _data, _rect_x + 30, _rect_y + 45)

            m_cur_pos = m_cur_pos + 50

            ' _m_report_criteria holds five label^value entries separated by |, read by position:
            ' search type, search value, comma-separated crime types, distance and period. Only
            ' the part after ^ is used, as in t^Radius|v^X|c^'A','B'|d^2|p^30. If there are fewer
            ' entries, or an entry has no ^, this throws, and the report returns Nothing after
            ' logging.
            _array = WCConfig._m_report_criteria.Split(CChar("|"))
            _temparray = CStr(_array(arr_ctr)).Split(CChar("^"))
            _analysis_type = _temparray(1)
            arr_ctr += 1

            _array = WCConfig._m_report_criteria.Split(CChar("|"))
            _temparray = CStr(_array(arr_ctr)).Split(CChar("^"))
            _analysis_value = _temparray(1)
            arr_ctr += 1

            _array = WCConfig._m_report_criteria.Split(CChar("|"))
            _temparray = CStr(_array(arr_ctr)).Split(CChar("^"))
            ' The crime types are kept split on commas for the list drawn at the bottom of the
            ' page.
            _checkarray = CStr(_temparray(1)).Split(CChar(","))
            arr_ctr += 1

            _array = WCConfig._m_report_criteria.Split(CChar("|"))
            _temparray = CStr(_array(arr_ctr)).Split(CChar("^"))
            _analysis_distance = _temparray(1)
            arr_ctr += 1

            _array = WCConfig._m_report_criteria.Split(CChar("|"))
            _temparray = CStr(_array(arr_ctr)).Split(CChar("^"))
            _analysis_period = _temparray(1)
            ' A period of 0, or an empty period, shows All Records; otherwise days is appended, so
            ' 30 shows as 30 days.
            If CStr(_analysis_period) = "0" Or _analysis_period.Length < 1 Then
                _analysis_period = "All Records"
            Else
                _analysis_period &= " days"
            End If

            'Display query criteria info
            _data = New XSolidBrush(XColor.FromName(WCConfig._m_rpt_hdr_font_color))

            'Page Title Message
            _display_string = m_client_name & " - Criminal Analysis Report"
            ' The client title is drawn at y 150 in a rectangle 300 wide and underlined at 170
            ' from x 100 to 500 with the frame pen.
            cursor = 150
            _font = New XFont(WCConfig._m_rpt_hdr_font, 18, XFontStyle.Bold)
            _xrect = New XRect(_rect_x + 100, _rect_y + cursor, 300, 0)
            _gfx.DrawString(_display_string, _font, _data, _xrect)
            _gfx.DrawLine(_pen, _rect_x + 100, cursor + 20, _rect_x + 500, cursor + 20)

            'Report Title Message
            _display_string = "REPORT TITLE"
            ' Each label sits at x 100, and its value 15 points below at x 110, with 25 points
            ' before the next label. The pairs fall at 200 and 215, 240 and 255, 280 and 295, 320
            ' and 335, 360 and 375, and 400 and 415, and the crime types label comes at 440.
            cursor = 200
            _font = New XFont("Arial", 12, XFontStyle.Bold)
            _xrect = New XRect(_rect_x + 100, _rect_y + cursor, 300, 0)
            _gfx.DrawString(_display_string, _font, _data, _xrect)

            'Map Title
            _display_string = CStr(Me.Map_Title)
            cursor += 15
            _font = New XFont("Arial", 10, XFontStyle.Italic)
            _xrect = New XRect(_rect_x + 110, _rect_y + cursor, 300, 0)
            _gfx.DrawString(_display_string, _font, _data, _xrect)

            'Report Created Message
            _display_string = "REPORT CREATED:"
            cursor += 25
            _font = New XFont("Arial", 12, XFontStyle.Bold)
            _xrect = New XRect(_rect_x + 100, _rect_y + cursor, 300, 0)
            _gfx.DrawString(_display_string, _font, _data, _xrect)

            'Report Created Date
            _display_string = CStr(Now())
            cursor += 15
            _font = New XFont("Arial", 10, XFontStyle.Italic)
            _xrect = New XRect(_rect_x + 110, _rect_y + cursor, 300, 0)
            _gfx.DrawString(_display_string, _font, _data, _xrect)

            'Report Analysis Type
            _display_string = "REPORT SEARCH TYPE:"
            cursor += 25
            _font = New XFont("Arial", 12, XFontStyle.Bold)
            _xrect = New XRect(_rect_x + 100, _rect_y + cursor, 300, 0)
            _gfx.DrawString(_display_string, _font, _data, _xrect)

            'Report Analysis Type
            _display_string = CStr(_analysis_type)
            cursor += 15
            _font = New XFont("Arial", 10, XFontStyle.Italic)
            _xrect = New XRect(_rect_x + 110, _rect_y + cursor, 300, 0)
            _gfx.DrawString(_display_string, _font, _data, _xrect)

            'Report Analysis Type VALUE
            _display_string = "REPORT SEARCH TYPE (VALUE):"
            cursor += 25
            _font = New XFont("Arial", 12, XFontStyle.Bold)
            _xrect = New XRect(_rect_x + 100, _rect_y + cursor, 300, 0)
            _gfx.DrawString(_display_string, _font, _data, _xrect)

            'Report Analysis Type VALUE
            _display_string = CStr(_analysis_value)
            cursor += 15
            _font = New XFont("Arial", 10, XFontStyle.Italic)
            _xrect = New XRect(_rect_x + 110, _rect_y + cursor, 300, 0)
            _gfx.DrawString(_display_string, _font, _data, _xrect)

            'Report Search distance
            _display_string = "REPORT SEARCH DISTANCE:"
            cursor += 25
            _font = New XFont("Arial", 12, XFontStyle.Bold)
            _xrect = New XRect(_rect_x + 100, _rect_y + cursor, 300, 0)
            _gfx.DrawString(_display_string, _font, _data, _xrect)

            'Report Search distance
            _display_string = CStr(_analysis_distance)
            cursor += 15
            _font = New XFont("Arial", 10, XFontStyle.Italic)
            _xrect = New XRect(_rect_x + 110, _rect_y + cursor, 300, 0)
            _gfx.DrawString(_display_string, _font, _data, _xrect)

            'Report Search period
            _display_string = "REPORT SEARCH PERIOD:"
            cursor += 25
            _font = New XFont("Arial", 12, XFontStyle.Bold)
            _xrect = New XRect(_rect_x + 100, _rect_y + cursor, 300, 0)
            _gfx.DrawString(_display_string, _font, _data, _xrect)

            'Report Search period
            _display_string = CStr(_analysis_period)
            cursor += 15
            _font = New XFont("Arial", 10, XFontStyle.Italic)
            _xrect = New XRect(_rect_x + 110, _rect_y + cursor, 300, 0)
            _gfx.DrawString(_display_string, _font, _data, _xrect)

            'Report Crime Types(s)
            _display_string = "REPORT CRIME TYPES:"
            cursor += 25
            _font = New XFont("Arial", 12, XFontStyle.Bold)
            _xrect = New XRect(_rect_x + 100, _rect_y + cursor, 300, 0)
            _gfx.DrawString(_display_string, _font, _data, _xrect)

            'Report Crime Types(s)
            _display_string = CStr(_analysis_period)
            ' Each crime type goes 15 points lower with its single quotes removed, so 'A','B'
            ' draws A at 455 and B at 470.
            For arr_index = 0 To _checkarray.Length - 1
                cursor += 15
                _font = New XFont("Arial", 10, XFontStyle.Italic)
                _xrect = New XRect(_rect_x + 110, _rect_y + cursor, 300, 0)

                'Display the crime type.
                _analysis_crimetypes = CStr(_checkarray(arr_index)).Replace("'", "")

                _gfx.DrawString(_analysis_crimetypes, _font, _data, _xrect)
            Next

            '******** CREATE THE MAP PAGE
            m_page_name = "Map Display"
            SetPage(m_page_height, m_page_width, m_page_count, m_doc, m_Page, _gfx, m_page_name)
            ' Image boxes are placed at the x and y given in Image_Data_List rather than at
            ' m_cur_pos.
            BuildPageBox(enbox_type.image_box, _gfx, _pdf_temp_hash, m_page_name)
            Add_Copyright(m_copyright, _gfx, m_page_height)

            '******** CREATE THE STATISTICS PAGE
            m_cur_pos = 0
            ' The Statistics page starts with the cursor at 0; once the frame is drawn, the charts
            ' start at y 80.
            m_page_name = "Statistics"
            SetPage(m_page_height, m_page_width, m_page_count, m_doc, m_Page, _gfx, m_page_name)
            m_page_count = m_doc.PageCount

            _xrect = New XRect(_rect_x, _rect_y, _rect_width, _rect_height)
            _pen = New XPen(XColor.FromName(WCConfig._m_box_mod_bdr_color), 2)
            ' The same frame and tab as the intro page, with m_page_name as the tab title.
            _gfx.DrawRoundedRectangle(_pen, New XSolidBrush(XColor.FromName(WCConfig._m_box_mod_color)), _rect_x + 10, _rect_y + 25, m_page_width - 20, m_page_height - 60, 15, 15)
            _gfx.DrawRectangle(_pen, XBrushes.White, _rect_x + 10, _rect_y + 55, m_page_width - 20, m_page_height - 80)
            _font = New XFont(WCConfig._m_box_mod_font, 12, XFontStyle.Regular)
            _data = New XSolidBrush(XColor.FromName(WCConfig._m_box_mod_font_color))
            _gfx.DrawString(m_page_name, _font, _data, _rect_x + 30, _rect_y + 45)

            ' Box_Chart places the column chart from y 80 to 400 and the pie chart from 420 to
            ' 740.
            m_cur_pos = m_cur_pos + 80

            BuildPageBox(enbox_type.chart_box, _gfx, _pdf_temp_hash, m_page_name)
            Add_Copyright(m_copyright, _gfx, m_page_height)

            '******** CREATE THE DETAIL PAGE
            m_cur_pos = 0
            ' The bookmark reads m_page_count before SetPage adds the page, and the drawn title
            ' reads it after, so the fourth page is bookmarked Details (pg 3) and titled Details
            ' (pg 4).
            SetPage(m_page_height, m_page_width, m_page_count, m_doc, m_Page, _gfx, "Details (pg " & m_page_count & ")")
            m_page_count = m_doc.PageCount

            _xrect = New XRect(_rect_x, _rect_y, _rect_width, _rect_height)
            _pen = New XPen(XColor.FromName(WCConfig._m_box_mod_bdr_color), 2)
            _gfx.DrawRoundedRectangle(_pen, New XSolidBrush(XColor.FromName(WCConfig._m_box_mod_color)), _rect_x + 10, _rect_y + 25, m_page_width - 20, m_page_height - 60, 15, 15)
            _gfx.DrawRectangle(_pen, XBrushes.White, _rect_x + 10, _rect_y + 55, m_page_width - 20, m_page_height - 80)
            _font = New XFont(WCConfig._m_box_mod_font, 12, XFontStyle.Regular)
            _data = New XSolidBrush(XColor.FromName(WCConfig._m_box_mod_font_color))
            _gfx.DrawString("Details (pg " & m_page_count & ")", _font, _data, _rect_x + 30, _rect_y + 45)
            ' The details start with the cursor at 50; Box_Dataset adds 30 before the first
            ' heading, which puts that heading at 80.
            m_cur_pos += 50
            ' Box_Dataset adds further Details pages itself whenever rows pass the break line.
            BuildPageBox(enbox_type.dataset_box, _gfx, _pdf_temp_hash, _dynamic_text)

            If m_debug = 1 Then
                g_CRLF = TextConstants.CRLF
                g_ErrMsg = "FUNCTION: Report_Crimeview" & vbCrLf & "RETURNS:" & _report_name
                m_logger.WriteLog(g_ErrMsg, m_log_source, LoggingConstants.INFO_LOG)
            End If

            _report_name = m_pdf_output_dir & "\" & _report_name
            Return _report_name

        Catch ex As Exception
            g_CRLF = TextConstants.CRLF
            g_ErrMsg = "CLIENT: " & g_Client & g_CRLF & "MESSAGE: " & ex.Message & g_CRLF & "SOURCE: " & ex.Source & g_CRLF & "STACK_TRACE: " & ex.StackTrace
            m_logger.WriteLog(g_ErrMsg, m_log_source, LoggingConstants.ERROR_LOG)
        Finally
            _data = Nothing
            _font = Nothing
            _xrect = Nothing
            _pen = Nothing
            _page = Nothing
            _pdf_temp_hash = Nothing
            _gfx = Nothing
            _array = Nothing
            _temparray = Nothing
            _checkarray = Nothing
        End Try
    End Function

#End Region

#End Region

#Region "Page"

    '/** 
    '* Method Name: SetPage
    '* Description: Creates a new page to work with 
    '*/
    Friend Function SetPage(ByVal _page_height As Double, ByVal _page_width As Double, ByVal _page_count As Integer, ByRef _doc As PdfDocument, ByRef _page As PdfPage, ByRef _gfx As XGraphics, Optional ByVal _bookmark As String = "") As Boolean


        Dim _page_unit As New XUnit
        Dim c_bookMark As PdfOutline

        Try
            ' Each new page starts drawing at the top, and callers add their own offsets after
            ' this returns.
            m_cur_pos = 0
            'Add copyright wording to page
            If _doc.Pages.Count > 0 Then
                Add_Copyright(m_copyright, _gfx, m_page_height)
            End If

            ' The new page is handed back through the ByRef _page, which callers pass as m_Page.
            _page = _doc.AddPage
            ' _page_count is ByVal, so this zero-based index only names the default bookmark; the
            ' third page gets Page 2.
            _page_count = _doc.Pages.Count - 1

            'Added ability to name pages added to document.
            If Len(_bookmark) < 1 Then
                _bookmark = "Page " & _page_count
            End If
            m_page_count = m_page_count + 1
            ' Each page gets an outline entry that points at the page, starts opened and uses
            ' regular blue text.
            c_bookMark = _doc.Outlines.Add(_bookmark, _page, True, PdfOutlineStyle.Regular, XColors.Blue)

            ' Width and height are set in points from the values CalcPageSize produced, not from
            ' the page's default size, before the page's graphics are made.
            _page_unit.Point() = _page_width
            _doc.Pages(_page_count).Width = _page_unit
            _page_unit.Point() = _page_height
            _doc.Pages(_page_count).Height = _page_unit
            ' _gfx is replaced with the new page's graphics, and callers go on drawing through the
            ' variable they passed.
            _gfx = XGraphics.FromPdfPage(_page)


            If m_debug = 1 Then
                g_CRLF = TextConstants.CRLF
                g_ErrMsg = "FUNCTION: SetPage" & vbCrLf & "RETURNS: " & _bookmark
                m_logger.WriteLog(g_ErrMsg, m_log_source, LoggingConstants.INFO_LOG)
            End If

        Catch ex As Exception
            g_CRLF = TextConstants.CRLF
            g_ErrMsg = "CLIENT: " & g_Client & g_CRLF & "MESSAGE: " & ex.Message & g_CRLF & "SOURCE: " & ex.Source & g_CRLF & "STACK_TRACE: " & ex.StackTrace
            m_logger.WriteLog(g_ErrMsg, m_log_source, LoggingConstants.ERROR_LOG)
        Finally
            _page_unit = Nothing
            c_bookMark = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Sets the width and height in points for a size code and an orientation. Orientation 1 means
    ''' landscape and any other value portrait, and an unknown size code gives the letter sizes. It
    ''' writes only through its ByRef arguments, whose names hide the fields of the same names, and
    ''' returns the height and width joined by |, such as 792|612 for letter portrait.
    ''' </summary>
    Public Function CalcPageSize(ByVal pg_size As Integer, ByVal pg_orientation As Integer, ByRef m_page_width As Double, ByRef m_page_height As Double, ByVal page_offset As Integer) As String
        'Added 11/14/07 to set page size and default margin
        Dim _landscape As Boolean = False

        If pg_orientation = 1 Then
            _landscape = True
        End If

        ' Letter 8.5 x 11 in is 612 x 792 points, B size 11 x 17 in is 792 x 1224 points and
        ' E size 24 x 36 in is 1728 x 2592 points, swapped for landscape.
        Select Case pg_size
            Case enpage_pagesize.size_letter_85x11
                If _landscape Then
                    m_page_width = LETTER_LAND_WIDTH
                    m_page_height = LETTER_LAND_HEIGHT
                Else
                    m_page_width = LETTER_PORT_WIDTH
                    m_page_height = LETTER_PORT_HEIGHT
                End If
            Case enpage_pagesize.size_b_size_11x17
                If _landscape Then
                    m_page_width = B_SIZE_LAND_WIDTH
                    m_page_height = B_SIZE_LAND_HEIGHT
                Else
                    m_page_width = B_SIZE_PORT_WIDTH
                    m_page_height = B_SIZE_PORT_HEIGHT
                End If
            Case enpage_pagesize.size_e_size_24x36
                If _landscape Then
                    m_page_width = E_SIZE_LAND_WIDTH
                    m_page_height = E_SIZE_LAND_HEIGHT
                Else
                    m_page_width = E_SIZE_PORT_WIDTH
                    m_page_height = E_SIZE_PORT_HEIGHT
                End If
            Case Else
                If _landscape Then
                    m_page_width = LETTER_LAND_WIDTH
                    m_page_height = LETTER_LAND_HEIGHT
                Else
                    m_page_width = LETTER_PORT_WIDTH
                    m_page_height = LETTER_PORT_HEIGHT
                End If
        End Select
        Return (m_page_height) & "|" & (m_page_width)
    End Function

#End Region

#Region "Building boxes"

#Region "Catchall (Call this function for building boxes)"

    ''' <summary>
    ''' Runs the box's _Template step, which writes defaults into the box hash, then its drawing
    ''' step, which reads from that hash. The hash belongs to the caller, so a default set for one
    ''' box stays in place for the next box built from the same hash. descriptor_box, bullet_box and
    ''' any other type draw nothing.
    ''' </summary>
    Friend Sub BuildPageBox(ByVal box_type As enbox_type,
                            ByRef gfx As XGraphics,
                            ByRef box As Hashtable,
                            ByVal title As String)
        Select Case box_type
            Case enbox_type.header_box
                Box_Header_Template(box)
                Box_Header(gfx, box, title)
            Case enbox_type.descriptor_box
            Case enbox_type.image_box
                Box_Image_Template(box)
                Box_Image(gfx, box, title)
            Case enbox_type.dataset_box
                Box_Dataset_Template(box)
                Box_Dataset(gfx, box, title)
            Case enbox_type.chart_box
                Box_Chart_Template(box)
                Box_Chart(gfx, box, title)
            Case Else
        End Select
    End Sub

#End Region

#Region "Header"

    ''' <summary>
    ''' Fills pdf-header-bx_width, when it is missing, empty or 0, with the page width less
    ''' pdf-header-pg_mrg_r; for example, 612 less 20 gives 592. A width that is already set is
    ''' kept. A value that is not numeric is logged and leaves the hash unchanged.
    ''' </summary>
    Private Sub Box_Header_Template(ByRef _boxhash As Hashtable)
        Dim _margin_r As Double = 20
        Dim x As Integer = 0
        Dim _page_rot As Double = 0
        Dim _page_trans As Double = 0
        Dim _year As Integer = 0
        Dim ln_ctr As Integer = 0
        Dim txtstr As String
        Dim retstr As String
        Dim _color As XColor
        Dim _data As XBrush
        Dim _tablefont As XFont
        Dim _format As XStringFormat
        Dim _font_style As XFontStyle
        Dim _cur_pos As Integer
        Dim _pen As XPen
        Dim _temp_keyword As String = m_pdf_header_item

        Try
            'Header border offset fields
            _margin_r = _boxhash(_temp_keyword & "pg_mrg_r")
            _margin_r = m_page_width - _margin_r
            If Len(_boxhash(_temp_keyword & "bx_width")) < 1 Or _boxhash(_temp_keyword & "bx_width") = 0 Then
                _boxhash(_temp_keyword & "bx_width") = _margin_r
            End If
        Catch ex As Exception
            g_CRLF = TextConstants.CRLF
            g_ErrMsg = "CLIENT: " & g_Client & g_CRLF & "MESSAGE: " & ex.Message & g_CRLF & "SOURCE: " & ex.Source & g_CRLF & "STACK_TRACE: " & ex.StackTrace
            m_logger.WriteLog(g_ErrMsg, m_log_source, LoggingConstants.ERROR_LOG)
        Finally
            _color = Nothing
            _font_style = 0
            _data = Nothing
            _format = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Draws the client name at (15, 30) and, 15 points below it in blue, the title; then it sets
    ''' the cursor and moves the graphics origin. It reads its pen, rectangle and font from the
    ''' pdf-header- keys without a Try, so a bad template value throws to the calling report method.
    ''' </summary>
    Private Sub Box_Header(ByRef gfx As XGraphics,
                            ByRef _boxhash As Hashtable,
                            ByVal Title As String)
        Dim Font As XFont
        Dim tablefont As XFont
        Dim _lg_style As XLinearGradientMode
        Dim x As Integer = 0
        Dim row As Integer = 0
        Dim txtstr As String
        Dim retstr As String
        Dim _hdrwidth As Integer
        Dim _hdrheight As Integer
        Dim _linbrush As XLinearGradientBrush
        Dim _pen As XPen
        Dim _temp_keyword As String = m_pdf_header_item
        Dim _rect As XRect
        Dim _xvalue As Double
        Dim _yvalue As Double
        Dim _data As XBrush
        Dim _radius As Integer

        _radius = _boxhash(_temp_keyword & "bx_rnd")

        _pen = New XPen(XColor.FromKnownColor(CType(_boxhash(_temp_keyword & "bxbdr_color"), System.Drawing.KnownColor)), _
                        _boxhash(_temp_keyword & "bxbdr_width"))
        _rect = New XRect(_boxhash(_temp_keyword & "bx_x"), _
                          _boxhash(_temp_keyword & "bx_y"), _
                          _boxhash(_temp_keyword & "bx_width"), _
                          _boxhash(_temp_keyword & "bx_height"))

        ' A grad_type of 0 gives vertical; any other value gives horizontal.
        If _boxhash(_temp_keyword & "bxbrsh_grad_type") = 0 Then
            _lg_style = XLinearGradientMode.Vertical
        Else
            _lg_style = XLinearGradientMode.Horizontal
        End If

        'Get the style specified for the header box or 
        'otherwise use the default style set in the web.config file
        _data = New XSolidBrush(XColor.FromName(WCConfig._m_rpt_hdr_font_color))

        'Draw Header
        _xvalue = 15
        _yvalue = 30
        ' The f_size and f_decor entries give the size and the XFontStyle value, while the font
        ' name and colour come from WCConfig.
        Font = New XFont(WCConfig._m_rpt_hdr_font, _boxhash(_temp_keyword & "f_size"), _boxhash(_temp_keyword & "f_decor"))
        gfx.DrawString(m_client_name, Font, _data, _xvalue, _yvalue)

        'Draw Criteria One
        _yvalue += 15
        Font = New XFont("Arial", 10, XFontStyle.Regular)
        _data = New XSolidBrush(XColor.FromName("blue"))
        gfx.DrawString(Title, Font, _data, _xvalue, _yvalue)

        ' Puts the cursor 30 points beyond m_page_height, for example 812 on a 782-point page.
        m_cur_pos = m_page_height + 30

        ' The state is saved and the origin is moved by bx_x and bx_y with no restore in this
        ' method, so later drawing through this graphics is offset as well.
        gfx.Save()
        gfx.TranslateTransform(_rect.X, _rect.Y)

    End Sub
#End Region

#Region "Chart"

    ''' <summary>
    ''' Gives the same default as Box_Header_Template: pdf-header-bx_width becomes the page width
    ''' less pg_mrg_r when it is missing, empty or 0.
    ''' </summary>
    Private Sub Box_Chart_Template(ByRef _boxhash As Hashtable)
        Dim _margin_r As Double = 20
        Dim x As Integer = 0
        Dim _page_rot As Double = 0
        Dim _page_trans As Double = 0
        Dim _year As Integer = 0
        Dim ln_ctr As Integer = 0
        Dim txtstr As String
        Dim retstr As String
        Dim _color As XColor
        Dim _data As XBrush
        Dim _tablefont As XFont
        Dim _format As XStringFormat
        Dim _font_style As XFontStyle
        Dim _cur_pos As Integer
        Dim _pen As XPen
        Dim _temp_keyword As String = m_pdf_header_item

        Try
            'Header border offset fields
            _margin_r = _boxhash(_temp_keyword & "pg_mrg_r")
            _margin_r = m_page_width - _margin_r
            If Len(_boxhash(_temp_keyword & "bx_width")) < 1 Or _boxhash(_temp_keyword & "bx_width") = 0 Then
                _boxhash(_temp_keyword & "bx_width") = _margin_r
            End If
        Catch ex As Exception
            g_CRLF = TextConstants.CRLF
            g_ErrMsg = "CLIENT: " & g_Client & g_CRLF & "MESSAGE: " & ex.Message & g_CRLF & "SOURCE: " & ex.Source & g_CRLF & "STACK_TRACE: " & ex.StackTrace
            m_logger.WriteLog(g_ErrMsg, m_log_source, LoggingConstants.ERROR_LOG)
        Finally
            _color = Nothing
            _font_style = 0
            _data = Nothing
            _format = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Draws a column chart and an exploded pie chart from m_Dataset, stacked at x 30 and starting
    ''' at m_cur_pos. Neither chart reads the box hash. The method has no Try, so an error raised
    ''' here goes up to Report_CrimeView.
    ''' </summary>
    Private Sub Box_Chart(ByRef gfx As XGraphics,
                            ByRef _boxhash As Hashtable,
                            ByVal Title As String)
        Dim Font As XFont
        Dim tablefont As XFont
        Dim _lg_style As XLinearGradientMode
        Dim x As Integer = 0
        Dim row As Integer = 0
        Dim txtstr As String
        Dim retstr As String
        Dim _hdrwidth As Integer
        Dim _hdrheight As Integer
        Dim _linbrush As XLinearGradientBrush
        Dim _pen As XPen
        Dim _temp_keyword As String = m_pdf_header_item
        Dim _rect As XRect
        Dim _xvalue As Double
        Dim _yvalue As Double
        Dim _data As XBrush
        Dim _radius As Integer
        Dim _frame As ChartFrame
        Dim _chart As Chart

        _radius = 0

        ' The column chart
        _frame = New ChartFrame()
        _chart = ColumnChart(m_Dataset)
        _frame.Add(_chart)
        ' Each frame is 320 points high and the page width less 60 wide, so 552 on a 612-point
        ' page. The cursor moves 340, leaving a 20-point gap between the two charts.
        _frame.Location = New XPoint(30, m_cur_pos)
        _frame.Size = New XSize(m_page_width - 60, 320)
        _frame.ChartGradColor1 = WCConfig._m_rpt_chart_color1
        _frame.ChartGradColor2 = WCConfig._m_rpt_chart_color2
        _frame.ChartPenColor = WCConfig._m_box_mod_bdr_color
        _frame.ChartPenBorder = 2
        _frame.Draw(gfx)
        m_cur_pos = m_cur_pos + 340

        ' The pie exploded chart
        _frame = New ChartFrame()
        _chart = PieExplodedChart(m_Dataset)
        _frame.Add(_chart)
        _frame.Location = New XPoint(30, m_cur_pos)
        _frame.Size = New XSize(m_page_width - 60, 320)
        _frame.ChartGradColor1 = WCConfig._m_rpt_chart_color1
        _frame.ChartGradColor2 = WCConfig._m_rpt_chart_color2
        _frame.ChartPenColor = WCConfig._m_box_mod_bdr_color
        _frame.ChartPenBorder = 2
        _frame.Draw(gfx)

        gfx.Save()

    End Sub
#End Region

#Region "Image"

    ''' <summary>
    ''' Fills pdf-header-bx_width with pg_mrg_r itself when the width is missing, empty or 0,
    ''' without subtracting it from the page width. A width already set by an earlier header step is
    ''' kept.
    ''' </summary>
    Private Sub Box_Image_Template(ByRef _boxhash As Hashtable)
        Dim _margin_r As Double = 20
        Dim x As Integer = 0
        Dim _page_rot As Double = 0
        Dim _page_trans As Double = 0
        Dim _year As Integer = 0
        Dim ln_ctr As Integer = 0
        Dim txtstr As String
        Dim retstr As String
        Dim _color As XColor
        Dim _data As XBrush
        Dim _tablefont As XFont
        Dim _format As XStringFormat
        Dim _font_style As XFontStyle
        Dim _cur_pos As Integer
        Dim _pen As XPen
        Dim _temp_keyword As String = m_pdf_header_item

        Try
            'Header border offset fields
            _margin_r = _boxhash(_temp_keyword & "pg_mrg_r")
            If Len(_boxhash(_temp_keyword & "bx_width")) < 1 Or _boxhash(_temp_keyword & "bx_width") = 0 Then
                _boxhash(_temp_keyword & "bx_width") = _margin_r
            End If
        Catch ex As Exception
            g_CRLF = TextConstants.CRLF
            g_ErrMsg = "CLIENT: " & g_Client & g_CRLF & "MESSAGE: " & ex.Message & g_CRLF & "SOURCE: " & ex.Source & g_CRLF & "STACK_TRACE: " & ex.StackTrace
            m_logger.WriteLog(g_ErrMsg, m_log_source, LoggingConstants.ERROR_LOG)
        Finally
            _color = Nothing
            _font_style = 0
            _data = Nothing
            _format = Nothing
        End Try
    End Sub

    '7/18/08 Update to allow multiple images to be shown
    Private Sub Box_Image(ByRef gfx As XGraphics,
                            ByRef _boxhash As Hashtable,
                            ByVal Title As String)
        Dim tablefont As XFont
        Dim _lg_style As XLinearGradientMode
        Dim x As Integer = 0
        Dim row As Integer = 0
        Dim txtstr As String
        Dim retstr As String
        Dim _hdrwidth As Integer
        Dim _hdrheight As Integer
        Dim _linbrush As XLinearGradientBrush
        Dim _pen As XPen
        Dim _temp_keyword As String = m_pdf_header_item
        Dim _rect As XRect
        Dim _xvalue As Double
        Dim _yvalue As Double
        Dim _data As XBrush
        Dim _brushes As XBrushes
        Dim _radius As Integer
        Dim _texth As Integer = 5
        Dim _textw As Integer = 5
        Dim _pic As XImage
        Dim _pic_size As XSize
        Dim _image_cnt As Integer = 0
        Dim _image_name As String
        Dim _format As XStringFormat

        Dim _imglist As Array
        Dim _imgarr As Array
        Dim _imgsize As Array
        Dim _imgcnt As Integer = 0

        Dim _imghgt As Integer = 0
        Dim _imgwdt As Integer = 0

        Dim _img_inset As Integer = 0

        Dim _title_str As String = ""
        Dim _img_str As String = ""
        Dim _img_file As String = ""

        _radius = 0
        _img_inset = 0

        _texth = 5
        _textw = 5

        Try
            ' Image_Data_List holds one entry per image, separated by |, each made of six ^ parts:
            ' title, file path, box width$height, a fourth part, inset, and x$y. For
            ' title^map.png^400$300^^10^20$60, the frame goes at (20, 60), the white panel at (20,
            ' 90), the title at (35, 80) and the picture at (30, 100). A missing part throws and
            ' stops the remaining entries.
            _imglist = m_image_data_list.Split(CChar("|"))
            For _imgcnt = 0 To _imglist.Length - 1
                _imgarr = CStr(_imglist(_imgcnt)).Split(CChar("^"))
                _title_str = _imgarr(0)
                _img_file = _imgarr(1)
                _imgsize = CStr(_imgarr(2)).Split(CChar("$"))
                _imgwdt = CInt(_imgsize(0))
                _imghgt = CInt(_imgsize(1))
                _img_str = CStr(_imgarr(3))
                _img_inset = CInt(_imgarr(4))
                _imgsize = CStr(_imgarr(5)).Split(CChar("$"))
                _xvalue = CInt(_imgsize(0))
                _yvalue = CInt(_imgsize(1))

                _rect = New XRect(_xvalue, _yvalue, _imgwdt, _imghgt)
                _linbrush = New XLinearGradientBrush(_rect, _
                                                     XColors.LightSteelBlue, _
                                                     XColors.White, _
                                                     XLinearGradientMode.Vertical)

                _pen = New XPen(XColor.FromName(WCConfig._m_box_mod_bdr_color), 2)
                _data = New XSolidBrush(XColor.FromName(WCConfig._m_box_mod_color))
                ' The rounded frame and the white panel are both the box width by the box height.
                ' The panel starts m_tab_offset lower, so it reaches 30 points past the bottom of
                ' the frame.
                gfx.DrawRoundedRectangle(_pen, _data, _xvalue, _yvalue, _imgwdt, _imghgt, m_edge_rounding, m_edge_rounding)
                gfx.DrawRectangle(_pen, XBrushes.White, _xvalue, _yvalue + m_tab_offset, _imgwdt, _imghgt)

                'Set the title
                tablefont = New XFont(WCConfig._m_box_mod_font, 12, XFontStyle.Regular)
                _data = New XSolidBrush(XColor.FromName(WCConfig._m_box_mod_font_color))
                gfx.DrawString(_title_str, tablefont, _data, _xvalue + 15, _yvalue + 20)

                ' A missing or unreadable file throws after this image's frame and title have been
                ' drawn. Images before it stay on the page, and those after it are not drawn.
                _pic = XImage.FromFile(_img_file)

                'Take the actual height and width of the image
                'When loading images with height and width property 0, 0 the pdf does not display an image
                _pic_size = _pic.Size
                ' The drawn size comes from the picture itself, less the inset on each side,
                ' rather than from the box size: a 400 by 300 picture with an inset of 10 is drawn
                ' 380 by 280.
                _imgwdt = CType(_pic_size.Width, Integer)
                _imghgt = CType(_pic_size.Height, Integer)

                If _imgwdt = 0 And _imghgt = 0 Then
                    _pic_size = _pic.Size
                    _imgwdt = CType(_pic_size.Width, Integer)
                    _imghgt = CType(_pic_size.Height, Integer)

                    gfx.DrawImage(_pic, _xvalue + _img_inset, _yvalue + m_tab_offset + _img_inset, _imgwdt - _img_inset * 2, _imghgt - _img_inset * 2)
                Else
                    gfx.DrawImage(_pic, _xvalue + _img_inset, _yvalue + m_tab_offset + _img_inset, _imgwdt - _img_inset * 2, _imghgt - _img_inset * 2)
                End If
                ' The page holds its own copy of the picture, so the file is let go here.
                _pic.Dispose()
                _pic = Nothing

            Next

            gfx.Save()

        Catch ex As Exception
            g_CRLF = TextConstants.CRLF
            g_ErrMsg = "CLIENT: " & g_Client & g_CRLF & "MESSAGE: " & ex.Message & g_CRLF & "SOURCE: " & ex.Source & g_CRLF & "STACK_TRACE: " & ex.StackTrace
            m_logger.WriteLog(g_ErrMsg, m_log_source, LoggingConstants.ERROR_LOG)
        Finally
            _imglist = Nothing
            _imgarr = Nothing
            _imgsize = Nothing
            If Not _pic Is Nothing Then _pic.Dispose()
            _pic = Nothing
            _rect = Nothing
            _linbrush = Nothing
            _pen = Nothing
            _brushes = Nothing
            tablefont = Nothing
        End Try
    End Sub
#End Region

#Region "Dataset"

    ''' <summary>
    ''' Gives the same bx_width default as Box_Header_Template, in the hash from which Box_Dataset
    ''' then reads its pen.
    ''' </summary>
    Private Sub Box_Dataset_Template(ByRef _boxhash As Hashtable)
        Dim _margin_r As Double = 20
        Dim x As Integer = 0
        Dim _page_rot As Double = 0
        Dim _page_trans As Double = 0
        Dim _year As Integer = 0
        Dim ln_ctr As Integer = 0
        Dim txtstr As String
        Dim retstr As String
        Dim _color As XColor
        Dim _data As XBrush
        Dim _tablefont As XFont
        Dim _format As XStringFormat
        Dim _font_style As XFontStyle
        Dim _cur_pos As Integer
        Dim _pen As XPen
        Dim _temp_keyword As String = m_pdf_header_item

        Try
            'Header border offset fields
            _margin_r = _boxhash(_temp_keyword & "pg_mrg_r")
            _margin_r = m_page_width - _margin_r
            If Len(_boxhash(_temp_keyword & "bx_width")) < 1 Or _boxhash(_temp_keyword & "bx_width") = 0 Then
                _boxhash(_temp_keyword & "bx_width") = _margin_r
            End If
        Catch ex As Exception
            g_CRLF = TextConstants.CRLF
            g_ErrMsg = "CLIENT: " & g_Client & g_CRLF & "MESSAGE: " & ex.Message & g_CRLF & "SOURCE: " & ex.Source & g_CRLF & "STACK_TRACE: " & ex.StackTrace
            m_logger.WriteLog(g_ErrMsg, m_log_source, LoggingConstants.ERROR_LOG)
        Finally
            _color = Nothing
            _font_style = 0
            _data = Nothing
            _format = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Draws table 0 of m_Dataset as grouped rows on Details pages. Each time the value in the
    ''' HDR_FIELD column changes, compared case-insensitively, it draws a heading, an underline and
    ''' a label bar before the row. Rows are not sorted here, so they must arrive grouped by that
    ''' column, or a value that recurs gets a second heading. Every cursor step is followed by a
    ''' break check that adds a framed Details page.
    ''' </summary>
    Private Sub Box_Dataset(ByRef gfx As XGraphics,
                            ByRef _boxhash As Hashtable,
                            ByVal Title As String)
        Dim Font As XFont
        Dim tablefont As XFont
        Dim _lg_style As XLinearGradientMode
        Dim x As Integer = 0
        Dim row As Integer = 0
        Dim txtstr As String
        Dim retstr As String
        Dim _hdrwidth As Integer
        Dim _hdrheight As Integer
        Dim _linbrush As XLinearGradientBrush
        Dim _pen As XPen
        Dim _temp_keyword As String = m_pdf_header_item
        Dim _rect As XRect
        Dim _xvalue As Double = 0.0
        Dim _yvalue As Double = 0.0
        Dim _rect_x, _rect_y, _rect_width, _rect_height As Double
        Dim _data As XSolidBrush
        Dim _radius As Integer

        Dim _Data_pair As String
        Dim _Data_row As DataRow
        Dim _data_val As String
        Dim _str_format As String
        Dim _data_inset As Integer = 0
        Dim _dpair As System.Drawing.PointF
        Dim _id_key As String
        Dim _f_val() As String
        Dim field_name As String = ""
        Dim field_fmt As String = ""
        Dim field_idx As Integer = 0
        Dim _label_box As String = ""
        Dim _page_adjust As Integer
        Dim _fields_format As String = ""

        Dim _mtitle_font As XFont
        Dim _ftitle_font As XFont
        Dim _msolid_brush As XSolidBrush
        Dim _mblack_brush As XBrush
        Dim _title_brush As XBrush
        Dim _Dpen As XPen

        Dim _font As XFont
        Dim _lin_ctr As Integer = 0

        Dim _str_format_list As ArrayList
        Dim _cols_list As ArrayList
        Dim _idx As Integer = 0
        Dim _radius_val As Integer = 0
        Dim _data_idx As Integer = 0

        Dim _cur_field As String = ""
        Dim _hdr_field As String = ""
        Dim _col_field As String = ""

        Dim _row_ctr As Integer = 0
        Dim _row_yv As Integer = 0

        _radius = _boxhash(_temp_keyword & "bx_rnd")

        ' _Dpen, built from the pdf-header- border keys, draws the heading underlines. It is built
        ' outside the Try, so a bad colour or width throws to the caller.
        _Dpen = New XPen(XColor.FromKnownColor(CType(_boxhash(_temp_keyword & "bxbdr_color"), System.Drawing.KnownColor)), _
                        _boxhash(_temp_keyword & "bxbdr_width"))
        _cols_list = New ArrayList
        _str_format_list = New ArrayList
        _idx = 0

        Dim _row_cnt As Integer = 0
        Dim _rec_format As String = ""
        Dim _col_format As String = ""

        _page_adjust = 0
        _rect = New XRect
        m_page_adjust = _page_adjust

        ' A new hash on each call, so fields from an earlier call do not linger.
        m_DF_Hash = New Hashtable

        Try
            ' _fields_format receives the ordered name^label^x list that labels each boxed row.
            Parse_Data_Fields(m_DF, m_DF_Hash, _fields_format)

            ' Keys come back in Hashtable order, not in the order they were written, so
            ' _str_format_list is unordered; the drawn labels come from _fields_format instead.
            _cols_list = Build_Keys_List(m_DF_Hash)

            For _idx = 0 To _cols_list.Count - 1
                _cur_field = UCase(CStr(_cols_list(_idx)).ToString())
                _col_field = CStr(m_DF_Hash(CStr(_cols_list(_idx)).ToString()))
                'This is a hack
                If InStr(_cur_field, "LST_FIELDS") > 0 Then
                    ' Keys LST_FIELDS_0, LST_FIELDS_1 and so on all fall into the LST_FIELDS case.
                    _cur_field = "LST_FIELDS"
                End If

                Select Case UCase(_cur_field)
                    Case "HDR_FIELD"
                        _hdr_field = CStr(m_DF_Hash(CStr(_cols_list(_idx)).ToString()))
                    Case "QRY_CRITERIA"
                        _rec_format = CStr(m_DF_Hash(CStr(_cols_list(_idx)).ToString()))
                    Case "LST_FIELDS"
                        _str_format_list.Add(_col_field)
                    Case Else
                End Select
            Next

            'Header
            _title_brush = New XSolidBrush(XColor.FromName(WCConfig._m_box_mod_font_color))
            _mblack_brush = XBrushes.Black

            _mtitle_font = New XFont("Arial", 12, XFontStyle.Bold)
            _ftitle_font = New XFont("Arial", 10, XFontStyle.Bold)
            _font = New XFont("Arial", 10, XFontStyle.Regular)

            _idx = 0
            _row_cnt = 0

            ' An empty table draws nothing. A Nothing dataset or a missing table throws and is
            ' logged.
            If m_Dataset.Tables(0).Rows.Count > 0 Then

                With m_Dataset.Tables(0)
                    While _idx < .Rows.Count
                        _Data_row = .Rows(_idx)
                        ' The first row always opens a group; each later row is compared with the
                        ' last heading value.
                        If _idx = 0 Then
                            '***Display the crime type in a header fashion.
                            _data_val = CStr(_Data_row(_hdr_field))
                            ' Starting from 50 on the first Details page, this puts the heading at
                            ' 80, its underline at 85, the label bar at 90, the labels inside the
                            ' bar at 100 and the first row at 125; each further row of the group
                            ' adds 20.
                            m_cur_pos += 30
                            _yvalue = m_cur_pos
                            _xvalue = 40
                            m_cur_pos += 5
                            If m_cur_pos + _page_adjust >= m_page_max_height - 40 Then
                                SetPage(m_page_height, m_page_width, m_page_count, m_doc, m_Page, gfx, "Details (pg " & m_page_count & ")")
                                _rect = New XRect(_rect_x, _rect_y, _rect_width, _rect_height)
                                _pen = New XPen(XColor.FromName(WCConfig._m_rpt_hdr_font_color), 2)
                                gfx.DrawRoundedRectangle(_pen, New XSolidBrush(XColor.FromName(WCConfig._m_box_mod_color)), _rect_x + 10, _rect_y + 25, m_page_width - 20, m_page_height - 60, 15, 15)
                                gfx.DrawRectangle(_pen, XBrushes.White, _rect_x + 10, _rect_y + 55, m_page_width - 20, m_page_height - 80)
                                tablefont = New XFont(WCConfig._m_box_mod_font, 12, XFontStyle.Regular)
                                _data = New XSolidBrush(XColor.FromName(WCConfig._m_box_mod_font_color))
                                gfx.DrawString("Details (pg " & m_page_count & ")", tablefont, _data, _rect_x + 30, _rect_y + 45)
                                m_cur_pos += 50
                            End If

                            ' 80 keeps text below the frame's title strip, which ends at y 55.
                            If m_cur_pos < 80 Then
                                m_cur_pos = 80
                            End If

                            ' The heading sits 5 points above its underline, on the page the
                            ' underline is drawn on.
                            gfx.DrawString(_data_val, _mtitle_font, _title_brush, _xvalue, m_cur_pos - 5)
                            ' m_cur_pos itself is passed by reference as Page_Pos, so if
                            ' Build_Line breaks the page, the underline follows the moved cursor.
                            Build_Line(_Dpen, _boxhash, gfx, m_cur_pos, m_page_width, 40, 100, 0)

                            m_cur_pos += 5
                            If m_cur_pos + _page_adjust >= m_page_max_height - 40 Then
                                SetPage(m_page_height, m_page_width, m_page_count, m_doc, m_Page, gfx, "Details (pg " & m_page_count & ")")
                                _rect = New XRect(_rect_x, _rect_y, _rect_width, _rect_height)
                                _pen = New XPen(XColor.FromName(WCConfig._m_box_mod_bdr_color), 2.0)
                                gfx.DrawRoundedRectangle(_pen, New XSolidBrush(XColor.FromName(WCConfig._m_box_mod_color)), _rect_x + 10, _rect_y + 25, m_page_width - 20, m_page_height - 60, 15, 15)
                                gfx.DrawRectangle(_pen, XBrushes.White, _rect_x + 10, _rect_y + 55, m_page_width - 20, m_page_height - 80)
                                tablefont = New XFont(WCConfig._m_box_mod_font, 12, XFontStyle.Regular)
                                _data = New XSolidBrush(XColor.FromName(WCConfig._m_box_mod_font_color))
                                gfx.DrawString("Details (pg " & m_page_count & ")", tablefont, _data, _rect_x + 30, _rect_y + 45)
                                m_cur_pos += 50
                            End If

                            ' The label bar for the first group is given as x|y|w|h: x 40, the
                            ' cursor, 512 wide and 20 high.
                            _label_box = 40 & "|" & m_cur_pos & "|512|" & 20

                            If m_cur_pos < 80 Then
                                m_cur_pos = 80
                            End If

                            ' Display_Boxed_Row draws the bar and the field labels and moves the
                            ' cursor 10 down.
                            Display_Boxed_Row(gfx, _boxhash, _ftitle_font, _title_brush, _label_box, _fields_format)

                            ' There are 25 points from the label line to the row line.
                            m_cur_pos += (5 + 20)

                            If m_cur_pos + _page_adjust >= m_page_max_height - 40 Then
                                SetPage(m_page_height, m_page_width, m_page_count, m_doc, m_Page, gfx, "Details (pg " & m_page_count & ")")

                                _rect = New XRect(_rect_x, _rect_y, _rect_width, _rect_height)
                                _pen = New XPen(XColor.FromName(WCConfig._m_box_mod_bdr_color), 2)
                                gfx.DrawRoundedRectangle(_pen, New XSolidBrush(XColor.FromName(WCConfig._m_box_mod_color)), _rect_x + 10, _rect_y + 25, m_page_width - 20, m_page_height - 60, 15, 15)
                                gfx.DrawRectangle(_pen, XBrushes.White, _rect_x + 10, _rect_y + 55, m_page_width - 20, m_page_height - 80)
                                tablefont = New XFont(WCConfig._m_box_mod_font, 12, XFontStyle.Regular)
                                _data = New XSolidBrush(XColor.FromName(WCConfig._m_box_mod_font_color))
                                gfx.DrawString("Details (pg " & m_page_count & ")", tablefont, _data, _rect_x + 30, _rect_y + 45)
                                m_cur_pos += 50
                            End If
                            If m_cur_pos < 80 Then
                                m_cur_pos = 80
                            End If
                            ' Cells are taken by column position 2, 3, 4 and 5, not by name, and
                            ' drawn at x 40, 115, 215 and 315. The table's column order must
                            ' match.
                            gfx.DrawString(CStr(.Rows(_idx)(2)), _font, _mblack_brush, _xvalue, m_cur_pos)
                            gfx.DrawString(CStr(.Rows(_idx)(3)), _font, _mblack_brush, _xvalue + 75, m_cur_pos)
                            gfx.DrawString(CStr(.Rows(_idx)(4)), _font, _mblack_brush, _xvalue + 175, m_cur_pos)
                            gfx.DrawString(CStr(.Rows(_idx)(5)), _font, _mblack_brush, _xvalue + 275, m_cur_pos)
                            _row_ctr += 1
                        Else
                            ' The comparison ignores case, so THEFT and Theft stay in one group.
                            If UCase(_data_val) <> UCase(_Data_row(_hdr_field)) Then
                                '***Display the crime type in a header fashion.
                                _data_val = CStr(_Data_row(_hdr_field))
                                m_cur_pos += 30
                                _yvalue = m_cur_pos
                                _xvalue = 40
                                m_cur_pos += 5
                                If m_cur_pos + _page_adjust >= m_page_max_height - 40 Then
                                    SetPage(m_page_height, m_page_width, m_page_count, m_doc, m_Page, gfx, "Details (pg " & m_page_count & ")")
                                    _rect = New XRect(_rect_x, _rect_y, _rect_width, _rect_height)
                                    _pen = New XPen(XColor.FromName(WCConfig._m_box_mod_bdr_color), 2)
                                    gfx.DrawRoundedRectangle(_pen, New XSolidBrush(XColor.FromName(WCConfig._m_box_mod_color)), _rect_x + 10, _rect_y + 25, m_page_width - 20, m_page_height - 60, 15, 15)
                                    gfx.DrawRectangle(_pen, XBrushes.White, _rect_x + 10, _rect_y + 55, m_page_width - 20, m_page_height - 80)
                                    tablefont = New XFont(WCConfig._m_box_mod_font, 12, XFontStyle.Regular)
                                    _data = New XSolidBrush(XColor.FromName(WCConfig._m_box_mod_font_color))
                                    gfx.DrawString("Details (pg " & m_page_count & ")", tablefont, _data, _rect_x + 30, _rect_y + 45)
                                    m_cur_pos += 50
                                End If

                                If m_cur_pos < 80 Then
                                    m_cur_pos = 80
                                End If

                                gfx.DrawString(_data_val, _mtitle_font, _title_brush, _xvalue, m_cur_pos - 5)
                                Build_Line(_Dpen, _boxhash, gfx, m_cur_pos, m_page_width, 40, 100, 0)

                                m_cur_pos += 5
                                If m_cur_pos + _page_adjust >= m_page_max_height - 40 Then
                                    SetPage(m_page_height, m_page_width, m_page_count, m_doc, m_Page, gfx, "Details (pg " & m_page_count & ")")
                                    _rect = New XRect(_rect_x, _rect_y, _rect_width, _rect_height)
                                    _pen = New XPen(XColor.FromName(WCConfig._m_box_mod_bdr_color), 2)
                                    gfx.DrawRoundedRectangle(_pen, New XSolidBrush(XColor.FromName(WCConfig._m_box_mod_color)), _rect_x + 10, _rect_y + 25, m_page_width - 20, m_page_height - 60, 15, 15)
                                    gfx.DrawRectangle(_pen, XBrushes.White, _rect_x + 10, _rect_y + 55, m_page_width - 20, m_page_height - 80)
                                    tablefont = New XFont(WCConfig._m_box_mod_font, 12, XFontStyle.Regular)
                                    _data = New XSolidBrush(XColor.FromName(WCConfig._m_box_mod_font_color))
                                    gfx.DrawString("Details (pg " & m_page_count & ")", tablefont, _data, _rect_x + 30, _rect_y + 45)
                                    m_cur_pos += 50
                                End If

                                ' Later groups get a bar 15 high instead of the first group's 20.
                                _label_box = 40 & "|" & m_cur_pos & "|512|" & 15

                                If m_cur_pos < 80 Then
                                    m_cur_pos = 80
                                End If

                                Display_Boxed_Row(gfx, _boxhash, _ftitle_font, _title_brush, _label_box, _fields_format)

                                m_cur_pos += (5 + 20)

                                If m_cur_pos + _page_adjust >= m_page_max_height - 40 Then
                                    SetPage(m_page_height, m_page_width, m_page_count, m_doc, m_Page, gfx, "Details (pg " & m_page_count & ")")
                                    _rect = New XRect(_rect_x, _rect_y, _rect_width, _rect_height)
                                    _pen = New XPen(XColor.FromName(WCConfig._m_box_mod_bdr_color), 2)
                                    gfx.DrawRoundedRectangle(_pen, New XSolidBrush(XColor.FromName(WCConfig._m_box_mod_color)), _rect_x + 10, _rect_y + 25, m_page_width - 20, m_page_height - 60, 15, 15)
                                    gfx.DrawRectangle(_pen, XBrushes.White, _rect_x + 10, _rect_y + 55, m_page_width - 20, m_page_height - 80)
                                    tablefont = New XFont(WCConfig._m_box_mod_font, 12, XFontStyle.Regular)
                                    _data = New XSolidBrush(XColor.FromName(WCConfig._m_box_mod_font_color))
                                    gfx.DrawString("Details (pg " & m_page_count & ")", tablefont, _data, _rect_x + 30, _rect_y + 45)
                                    m_cur_pos += 50
                                End If
                                If m_cur_pos < 80 Then
                                    m_cur_pos = 80
                                End If
                                gfx.DrawString(CStr(.Rows(_idx)(2)), _font, _mblack_brush, _xvalue, m_cur_pos)
                                gfx.DrawString(CStr(.Rows(_idx)(3)), _font, _mblack_brush, _xvalue + 75, m_cur_pos)
                                gfx.DrawString(CStr(.Rows(_idx)(4)), _font, _mblack_brush, _xvalue + 175, m_cur_pos)
                                gfx.DrawString(CStr(.Rows(_idx)(5)), _font, _mblack_brush, _xvalue + 275, m_cur_pos)
                                _row_ctr += 1
                            Else
                                _data_val = CStr(_Data_row(_hdr_field))
                                ' Within the same group only the row is drawn, 20 points below the
                                ' one before it.
                                m_cur_pos += 20
                                If m_cur_pos + _page_adjust >= m_page_max_height - 40 Then
                                    SetPage(m_page_height, m_page_width, m_page_count, m_doc, m_Page, gfx, "Details (pg " & m_page_count & ")")
                                    _rect = New XRect(_rect_x, _rect_y, _rect_width, _rect_height)
                                    _pen = New XPen(XColor.FromName(WCConfig._m_box_mod_bdr_color), 2)
                                    gfx.DrawRoundedRectangle(_pen, New XSolidBrush(XColor.FromName(WCConfig._m_box_mod_color)), _rect_x + 10, _rect_y + 25, m_page_width - 20, m_page_height - 60, 15, 15)
                                    gfx.DrawRectangle(_pen, XBrushes.White, _rect_x + 10, _rect_y + 55, m_page_width - 20, m_page_height - 80)
                                    tablefont = New XFont(WCConfig._m_box_mod_font, 12, XFontStyle.Regular)
                                    _data = New XSolidBrush(XColor.FromName(WCConfig._m_box_mod_font_color))
                                    gfx.DrawString("Details (pg " & m_page_count & ")", tablefont, _data, _rect_x + 30, _rect_y + 45)
                                    m_cur_pos += 50

                                End If

                                If m_cur_pos < 80 Then
                                    m_cur_pos = 80
                                End If

                                gfx.DrawString(CStr(.Rows(_idx)(2)), _font, _mblack_brush, _xvalue, m_cur_pos)
                                gfx.DrawString(CStr(.Rows(_idx)(3)), _font, _mblack_brush, _xvalue + 75, m_cur_pos)
                                gfx.DrawString(CStr(.Rows(_idx)(4)), _font, _mblack_brush, _xvalue + 175, m_cur_pos)
                                gfx.DrawString(CStr(.Rows(_idx)(5)), _font, _mblack_brush, _xvalue + 275, m_cur_pos)
                            End If
                        End If
                        _idx += 1
                    End While
                End With
            End If

            gfx.Save()
        Catch ex As Exception
            g_CRLF = TextConstants.CRLF
            g_ErrMsg = "CLIENT: " & g_Client & g_CRLF & "MESSAGE: " & ex.Message & g_CRLF & "SOURCE: " & ex.Source & g_CRLF & "STACK_TRACE: " & ex.StackTrace
            m_logger.WriteLog(g_ErrMsg, m_log_source, LoggingConstants.ERROR_LOG)
        Finally
            _dpair = Nothing
            _mtitle_font = Nothing
            _ftitle_font = Nothing
            _font = Nothing
            _mblack_brush = Nothing
            _msolid_brush = Nothing
            _linbrush = Nothing
            _lg_style = 0
            _title_brush = Nothing
            _Dpen = Nothing
            tablefont = Nothing
            _data = Nothing
            _Data_row = Nothing
            _cols_list = Nothing
            _str_format_list = Nothing
        End Try
    End Sub

    '/** 
    '* Method Name: Parse_Data_Fields
    '* Description: Takes the template data fields information pulled from Template and converted to a string 
    '* Date Created:  5/4/2006
    '*/
    Private Sub Parse_Data_Fields(ByVal Data_Fields As String,
                                    ByRef Fields_Hash As Hashtable,
                                    Optional ByRef Fields_Format As String = "")
        Dim _tmpary_a As Array
        Dim _tmpary_b As Array
        Dim _tmpary_c As Array
        Dim _tmpary_d As Array
        Dim _ctr As Integer = 0
        Dim _ctra As Integer = 0
        Dim _ctrb As Integer = 0
        Dim _key As String = ""
        Dim _val As String = ""
        Dim _fmt_key As String = ""
        Dim _fmt_spl_val As String = ""
        Dim _fmt_x As String = ""

        Try
            ' Data_Fields holds key#value entries separated by |. HDR_FIELD and QRY_CRITERIA are
            ' stored as given. LST_FIELDS holds name^label^x items separated by $; each item is
            ' stored as LST_FIELDS_n with its name and appended to Fields_Format, with an empty x
            ' written as 0. HDR_FIELD#CRIME_TYPE|LST_FIELDS#DATE^Date^40$ADDR^Address^ gives
            ' LST_FIELDS_0 DATE, LST_FIELDS_1 ADDR and the format DATE^Date^40$ADDR^Address^0.
            _tmpary_a = Data_Fields.Split(CChar("|"))

            For _ctr = 0 To _tmpary_a.Length - 1
                _tmpary_b = _tmpary_a(_ctr).split("#")
                _key = _tmpary_b(0)
                ' An entry with no # throws here and ends parsing, keeping what was read before
                ' it.
                _val = _tmpary_b(1)

                ' Keys match case-insensitively but are stored as written; any other key is passed
                ' over.
                Select Case UCase(_key)
                    Case "HDR_FIELD"
                        Fields_Hash(_key) = _val
                    Case "QRY_CRITERIA"
                        Fields_Hash(_key) = _val
                    Case "LST_FIELDS"
                        _tmpary_c = _val.Split(CChar("$"))

                        For _ctrb = 0 To _tmpary_c.Length - 1
                            _tmpary_d = CStr(_tmpary_c(_ctrb)).Split(CChar("^"))
                            ' Fields_Format is appended to, so the caller passes it in empty.
                            If Len(Fields_Format) > 0 Then Fields_Format = Fields_Format & "$"
                            _fmt_key = _tmpary_d(0)
                            Fields_Format = Fields_Format & _fmt_key
                            If _tmpary_d.Length > 1 Then
                                _fmt_spl_val = _tmpary_d(1)
                                Fields_Format = Fields_Format & "^" & _fmt_spl_val
                            End If
                            If _tmpary_d.Length > 2 Then
                                _fmt_x = _tmpary_d(2)
                                If Len(_fmt_x) < 1 Then _fmt_x = 0
                                Fields_Format = Fields_Format & "^" & _fmt_x
                            End If
                            ' n is the item's position within the LST_FIELDS value, counting from
                            ' 0.
                            Fields_Hash(_key & "_" & _ctrb) = _fmt_key
                        Next
                End Select
            Next
        Catch ex As Exception
            g_CRLF = TextConstants.CRLF
            g_ErrMsg = "CLIENT: " & g_Client & g_CRLF & "MESSAGE: " & ex.Message & g_CRLF & "SOURCE: " & ex.Source & g_CRLF & "STACK_TRACE: " & ex.StackTrace
            m_logger.WriteLog(g_ErrMsg, m_log_source, LoggingConstants.ERROR_LOG)
        Finally
            _tmpary_b = Nothing
            _tmpary_a = Nothing
            _tmpary_c = Nothing
            _tmpary_d = Nothing
        End Try
    End Sub

    '/** 
    '* Method Name: Build_Keys_List
    '* Description: Builds an array list with template data fields based on key index 
    '* Return Type: ArrayList 
    '* Date Created: 5/4/2006
    '*/
    Friend Function Build_Keys_List(ByRef _Hash_Vals As Hashtable) As ArrayList
        Dim myenum As IDictionaryEnumerator = _Hash_Vals.GetEnumerator
        Dim idx As Integer = 0
        Dim _array_list As New ArrayList
        Dim _varpair As String
        Dim retary As ArrayList
        Dim _key As String
        Dim _appval As String

        Try
            ' Collects every key in the table's enumeration order, which does not follow the order
            ' of insertion.
            myenum.Reset()
            While myenum.MoveNext
                _key = CStr(myenum.Key)
                _array_list.Add(_key)
                idx = idx + 1
            End While
            Return _array_list
        Catch ex As Exception
            g_CRLF = TextConstants.CRLF
            g_ErrMsg = "CLIENT: " & g_Client & g_CRLF & "MESSAGE: " & ex.Message & g_CRLF & "SOURCE: " & ex.Source & g_CRLF & "STACK_TRACE: " & ex.StackTrace
            m_logger.WriteLog(g_ErrMsg, m_log_source, LoggingConstants.ERROR_LOG)
        Finally
            ' Setting the local to Nothing here does not affect the list already being returned.
            _array_list = Nothing
            myenum = Nothing
        End Try
    End Function

    '/** 
    '* Method Name: Build_Line
    '* Description:  Draws a linear line on a page
    '* Date Created: 5/4/2006
    '*/
    Friend Sub Build_Line(ByRef _pen As XPen, _
                    ByRef _boxhash As Hashtable, _
                    ByRef gfx As XGraphics, _
                    ByRef Page_Pos As Integer, _
                    ByVal Page_Width As Integer, _
                    ByVal X_Inset As Integer, _
                    ByVal X_Offset As Integer, _
                    ByVal Y_Offset As Integer)

        Dim _x1, _x2, _y1, _y2 As Integer

        Try
            ' If the cursor is at or past the break line, a page titled Report: Crimes List is
            ' added with a header box, and the cursor then moves 40 down from where Box_Header
            ' left it.
            If m_cur_pos + m_page_adjust >= m_page_max_height - 40 Then
                SetPage(m_page_height, m_page_width, m_page_count, m_doc, m_Page, gfx, "Report: Crimes List")
                BuildPageBox(enbox_type.header_box, gfx, _boxhash, "Report: Crimes Data")
                m_cur_pos += 40
            End If

            ' The line runs from X_Inset to X_Inset plus Page_Width less X_Offset, at Page_Pos
            ' less Y_Offset. Box_Dataset passes 40, 100 and 0, giving x 40 to 552 on a 612-point
            ' page.
            _x1 = X_Inset
            _x2 = X_Inset + (Page_Width - X_Offset)
            _y1 = Page_Pos - Y_Offset
            _y2 = Page_Pos - Y_Offset

            gfx.DrawLine(_pen, _x1, _y1, _x2, _y2)

        Catch ex As Exception
            g_CRLF = TextConstants.CRLF
            g_ErrMsg = "CLIENT: " & g_Client & g_CRLF & "MESSAGE: " & ex.Message & g_CRLF & "SOURCE: " & ex.Source & g_CRLF & "STACK_TRACE: " & ex.StackTrace
            m_logger.WriteLog(g_ErrMsg, m_log_source, LoggingConstants.ERROR_LOG)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Same steps as Display_Boxed_Row: a possible page break, a WhiteSmoke bar placed by the
    ''' x|y|w|h record string, then each field label at its own x, 10 points below the cursor.
    ''' </summary>
    Friend Sub Display_Boxed_Image(ByRef gfx As XGraphics, _
                    ByRef _boxhash As Hashtable, _
                    ByRef _font As XFont, _
                    ByRef _brush As XBrush, _
                    ByVal _rec_format As String, _
                    ByVal _col_format As String)

        Dim _col_vals() As String
        Dim _rect As XRect
        Dim _col_val, _str_format As String
        Dim retval As String
        Dim myString As String = ""
        Dim i As Integer = 0
        Dim _col_width As Integer
        Dim _ary_a, _ary_b, _ary_c, _ary_d As Array
        Dim x As Integer = 0
        Dim y As Integer
        Dim w As Integer
        Dim h As Integer

        Dim _col_ary_x As Integer = 0
        Dim _col_ary_y As Integer = 0
        Dim _col_ary_w As Integer = 0
        Dim _col_ary_h As Integer = 0
        Dim _col_ary_idx As Integer = 0

        Dim _col_val_cx As Integer = 0
        Dim _col_val_str As String = ""

        Dim _col_show As Boolean = False

        Dim _col_data As String = ""
        Dim _col_txt As String = "'"

        _col_val = _col_txt
        _str_format = _col_txt
        _col_width = 0
        _col_show = False

        Try
            If m_cur_pos + m_page_adjust >= m_page_max_height - 40 Then
                SetPage(m_page_height, m_page_width, m_page_count, m_doc, m_Page, gfx, "Report: Crimes List")
                BuildPageBox(enbox_type.header_box, gfx, _boxhash, "Report: Crimes Data")
                m_cur_pos += 40
            End If

            _ary_a = CStr(_rec_format).Split(CChar("|"))
            x = _ary_a(0)
            y = _ary_a(1)
            w = _ary_a(2)
            h = _ary_a(3)

            _rect = New XRect(x, y, w, h)
            gfx.DrawRectangle(New XSolidBrush(XBrushes.WhiteSmoke), _rect)
            m_cur_pos += 10

            _ary_a = CStr(_col_format).Split(CChar("$"))

            For _col_ary_idx = 0 To _ary_a.Length - 1
                _ary_d = _ary_a(_col_ary_idx).Split("^")

                _col_val = CStr(_ary_d(0))
                If _ary_d.Length > 1 Then
                    _str_format = CStr(_ary_d(1))
                End If

                If _ary_d.Length > 2 Then
                    If Len(CInt(_ary_d(2))) < 1 Then
                        _col_show = True
                    Else
                        _col_show = False
                        _col_val_cx = _ary_d(2)
                    End If
                End If

                If Not _col_show Then gfx.DrawString(_str_format, _font, _brush, _col_val_cx, m_cur_pos)
            Next

        Catch ex As Exception
            g_CRLF = TextConstants.CRLF
            g_ErrMsg = "CLIENT: " & g_Client & g_CRLF & "MESSAGE: " & ex.Message & g_CRLF & "SOURCE: " & ex.Source & g_CRLF & "STACK_TRACE: " & ex.StackTrace
            m_logger.WriteLog(g_ErrMsg, m_log_source, LoggingConstants.ERROR_LOG)
        Finally
            _ary_a = Nothing
            _rect = Nothing
            _ary_d = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Draws a WhiteSmoke bar placed by _rec_format, given as x|y|w|h, then one label for each
    ''' $-separated name^label^x item of _col_format, at that item's x and 10 points below the
    ''' cursor. DATE^Date^40$ADDR^Address^0 draws Date at x 40 and Address at x 0. An item lacking a
    ''' label or an x reuses the previous item's, starting from a single quote at x 0; a non-numeric
    ''' x throws and stops the labels.
    ''' </summary>
    Friend Sub Display_Boxed_Row(ByRef gfx As XGraphics, _
                    ByRef _boxhash As Hashtable, _
                    ByRef _font As XFont, _
                    ByRef _brush As XBrush, _
                    ByVal _rec_format As String, _
                    ByVal _col_format As String)

        Dim _col_vals() As String
        Dim _rect As XRect
        Dim _col_val, _str_format As String
        Dim retval As String
        Dim myString As String = ""
        Dim i As Integer = 0
        Dim _col_width As Integer
        Dim _ary_a, _ary_b, _ary_c, _ary_d As Array
        Dim x As Integer = 0
        Dim y As Integer
        Dim w As Integer
        Dim h As Integer

        Dim _col_ary_x As Integer = 0
        Dim _col_ary_y As Integer = 0
        Dim _col_ary_w As Integer = 0
        Dim _col_ary_h As Integer = 0
        Dim _col_ary_idx As Integer = 0

        Dim _col_val_cx As Integer = 0
        Dim _col_val_str As String = ""

        Dim _col_show As Boolean = False

        Dim _col_data As String = ""
        Dim _col_txt As String = "'"

        _col_val = _col_txt
        _str_format = _col_txt
        _col_width = 0
        _col_show = False

        Try
            If m_cur_pos + m_page_adjust >= m_page_max_height - 40 Then
                SetPage(m_page_height, m_page_width, m_page_count, m_doc, m_Page, gfx, "Report: Crimes List")
                BuildPageBox(enbox_type.header_box, gfx, _boxhash, "Report: Crimes Data")
                m_cur_pos += 40
            End If

            _ary_a = CStr(_rec_format).Split(CChar("|"))
            x = _ary_a(0)
            y = _ary_a(1)
            w = _ary_a(2)
            h = _ary_a(3)

            _rect = New XRect(x, y, w, h)
            ' The bar has only a WhiteSmoke fill and no border, and its y comes from the record
            ' string, not from the cursor.
            gfx.DrawRectangle(New XSolidBrush(XBrushes.WhiteSmoke), _rect)
            m_cur_pos += 10

            _ary_a = CStr(_col_format).Split(CChar("$"))

            For _col_ary_idx = 0 To _ary_a.Length - 1
                _ary_d = _ary_a(_col_ary_idx).Split("^")

                _col_val = CStr(_ary_d(0))
                If _ary_d.Length > 1 Then
                    _str_format = CStr(_ary_d(1))
                End If

                If _ary_d.Length > 2 Then
                    If Len(CInt(_ary_d(2))) < 1 Then
                        _col_show = True
                    Else
                        _col_show = False
                        _col_val_cx = _ary_d(2)
                    End If
                End If

                If Not _col_show Then gfx.DrawString(_str_format, _font, _brush, _col_val_cx, m_cur_pos)
            Next

        Catch ex As Exception
            g_CRLF = TextConstants.CRLF
            g_ErrMsg = "CLIENT: " & g_Client & g_CRLF & "MESSAGE: " & ex.Message & g_CRLF & "SOURCE: " & ex.Source & g_CRLF & "STACK_TRACE: " & ex.StackTrace
            m_logger.WriteLog(g_ErrMsg, m_log_source, LoggingConstants.ERROR_LOG)
        Finally
            _ary_a = Nothing
            _rect = Nothing
            _ary_d = Nothing
        End Try
    End Sub
#End Region

#Region "Charts"

    ''' <summary>
    ''' Builds one series with a slice for each run of equal CRIME_TYPE values in consecutive rows
    ''' of table 0, labelled with that type and showing percentages. Rows THEFT, THEFT, ASSAULT give
    ''' slices of 2 and 1, while unsorted rows A, B, A give three slices. A run's label is the
    ''' spelling in its last row. It counts from m_Dataset, and any error, such as a missing
    ''' CRIME_TYPE column, is logged and returns Nothing.
    ''' </summary>
    Public Function PieExplodedChart(ByRef _ds As DataSet) As Chart
        'I. Create a new chart
        Dim _chart As New Chart(ChartType.PieExploded2D)

        'II. Add data series
        Dim _series As Series
        Dim _data_row As DataRow
        Dim _row_ctr As Integer = 0
        Dim _prev_crime_type As String = ""
        Dim _crime_type_field As String = ""
        Dim _cur_crime_type_counter As Integer = 0
        Dim _xseries As XSeries
        Dim thick As XUnit

        Dim _point_labels As String

        Try
            _crime_type_field = "CRIME_TYPE"
            _series = _chart.SeriesCollection.AddSeries()
            _xseries = _chart.XValues.AddXSeries

            ' An empty table adds no points.
            If m_Dataset.Tables(0).Rows.Count > 0 Then
                With m_Dataset.Tables(0)
                    While _row_ctr < .Rows.Count
                        _data_row = .Rows(_row_ctr)
                        If _row_ctr = 0 Then
                            _prev_crime_type = CStr(_data_row(_crime_type_field))
                            _cur_crime_type_counter += 1
                        Else
                            If UCase(_prev_crime_type) <> UCase(_data_row(_crime_type_field)) Then
                                '***NEW CRIME TYPE***
                                _series.Add(_cur_crime_type_counter)
                                _xseries.Add(_prev_crime_type)

                                _cur_crime_type_counter = 0
                                _prev_crime_type = CStr(_data_row(_crime_type_field))
                                _cur_crime_type_counter += 1
                            Else
                                _prev_crime_type = CStr(_data_row(_crime_type_field))
                                _cur_crime_type_counter += 1
                            End If
                        End If
                        _row_ctr += 1
                    End While
                End With

                'Add the last crime type
                _series.Add(_cur_crime_type_counter)
                _xseries.Add(_prev_crime_type)
            End If

            ' IV. Format plot area
            thick.Point = 1
            _chart.ZAxis.Title.Caption = "Percentage of Crimes Committed by Crime Type"
            _chart.XAxis.TickLabels.Format = ""
            _chart.XAxis.MajorTickMark = TickMarkType.Outside
            _chart.XAxis.Title.Caption = "Percentage of Crimes Committed by Crime Type"
            _chart.YAxis.MajorTickMark = TickMarkType.Outside
            _chart.YAxis.HasMajorGridlines = True
            _chart.PlotArea.LineFormat.Color = XColors.DarkGray
            _chart.PlotArea.LineFormat.Width = thick
            _chart.PlotArea.LineFormat.Visible = True

            ' V. Format data labels
            _chart.Legend.Docking = DockingType.Left
            _chart.DataLabel.Type = DataLabelType.Percent
            _chart.DataLabel.Position = DataLabelPosition.OutsideEnd

            Return _chart
        Catch ex As Exception
            g_CRLF = TextConstants.CRLF
            g_ErrMsg = "CLIENT: " & g_Client & g_CRLF & "MESSAGE: " & ex.Message & g_CRLF & "SOURCE: " & ex.Source & g_CRLF & "STACK_TRACE: " & ex.StackTrace
            m_logger.WriteLog(g_ErrMsg, m_log_source, LoggingConstants.ERROR_LOG)
        Finally
            _xseries = Nothing
            _chart = Nothing
            _series = Nothing
            _data_row = Nothing
            thick = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Counts runs of equal CRIME_TYPE values the same way, but adds each run as its own named
    ''' series holding one value, so the legend lists the types and each bar shows its count. THEFT,
    ''' THEFT, ASSAULT give a series THEFT with 2 and a series ASSAULT with 1. Errors are logged and
    ''' return Nothing.
    ''' </summary>
    Public Function ColumnChart(ByRef _ds As DataSet) As Chart
        'I. Create a new chart
        Dim _chart As New Chart(ChartType.Column2D)

        'II. Add data series
        Dim _series As Series
        Dim _data_row As DataRow
        Dim _row_ctr As Integer = 0
        Dim _prev_crime_type As String = ""
        Dim _crime_type_field As String = ""
        Dim _cur_crime_type_counter As Integer = 0
        Dim thick As XUnit

        Dim _point_labels As String

        Try
            _crime_type_field = "CRIME_TYPE"

            If m_Dataset.Tables(0).Rows.Count > 0 Then
                With m_Dataset.Tables(0)
                    While _row_ctr < .Rows.Count
                        _data_row = .Rows(_row_ctr)
                        If _row_ctr = 0 Then
                            _prev_crime_type = CStr(_data_row(_crime_type_field))
                            _cur_crime_type_counter += 1
                        Else

                            If UCase(_prev_crime_type) <> UCase(_data_row(_crime_type_field)) Then
                                '***NEW CRIME TYPE***
                                _series = _chart.SeriesCollection.AddSeries()
                                _series.Name = _prev_crime_type
                                _series.Add(_cur_crime_type_counter)

                                _cur_crime_type_counter = 0
                                _prev_crime_type = CStr(_data_row(_crime_type_field))
                                _cur_crime_type_counter += 1
                            Else
                                _prev_crime_type = CStr(_data_row(_crime_type_field))
                                _cur_crime_type_counter += 1
                            End If
                        End If
                        _row_ctr += 1
                    End While
                End With

                'Add the last crime type
                _series = _chart.SeriesCollection.AddSeries()
                _series.Name = _prev_crime_type
                _series.Add(_cur_crime_type_counter)
            End If

            ' IV. Format plot area
            thick.Point = 1
            _chart.XAxis.TickLabels.Format = ""
            _chart.XAxis.MajorTickMark = TickMarkType.Outside
            _chart.XAxis.Title.Caption = "Number of Crimes Committed by Crime Type"
            _chart.YAxis.MajorTickMark = TickMarkType.Outside
            _chart.YAxis.HasMajorGridlines = True
            _chart.PlotArea.LineFormat.Color = XColors.DarkGray
            _chart.PlotArea.LineFormat.Width = thick
            _chart.PlotArea.LineFormat.Visible = True

            ' V. Format data labels
            _chart.Legend.Docking = DockingType.Left
            _chart.DataLabel.Type = DataLabelType.Value
            _chart.DataLabel.Position = DataLabelPosition.OutsideEnd

            Return _chart
        Catch ex As Exception
            g_CRLF = TextConstants.CRLF
            g_ErrMsg = "CLIENT: " & g_Client & g_CRLF & "MESSAGE: " & ex.Message & g_CRLF & "SOURCE: " & ex.Source & g_CRLF & "STACK_TRACE: " & ex.StackTrace
            m_logger.WriteLog(g_ErrMsg, m_log_source, LoggingConstants.ERROR_LOG)
        Finally
            _chart = Nothing
            _series = Nothing
            _data_row = Nothing
            thick = Nothing
        End Try
    End Function

#End Region

    Private Function test()

    End Function

#Region " Build - Displays A Blurp Of Text With Copyright Info "
    ''' <summary>
    ''' Draws the m_copyright field in black 7-point bold Arial near the foot of the page through
    ''' the given graphics. A drawing error is logged, and the page is left without the line.
    ''' </summary>
    Private Function Add_Copyright(ByVal Copyright_Text As String, _
                                   ByRef _gfx As XGraphics, _
                                   ByVal Page_Height As Integer) As Boolean

        Dim _clr As XBrush
        Dim _txt_font As XFont

        Try
            _clr = XBrushes.Black
            _txt_font = New XFont("Arial", 7, XFontStyle.Bold)
            _gfx.DrawString(m_copyright, _txt_font, _clr, m_copyright_left_offset, Page_Height - m_copyright_bottom_offset)
        Catch ex As Exception
            g_CRLF = TextConstants.CRLF
            g_ErrMsg = "CLIENT: " & g_Client & g_CRLF & "MESSAGE: " & ex.Message & g_CRLF & "SOURCE: " & ex.Source & g_CRLF & "STACK_TRACE: " & ex.StackTrace
            m_logger.WriteLog(g_ErrMsg, m_log_source, LoggingConstants.ERROR_LOG)
        Finally
            _clr = Nothing
            _txt_font = Nothing
        End Try

    End Function

#End Region

#End Region

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Moves m_cur_pos by _val in the chosen direction. At or past m_page_max_height it counts one
    ''' more page, resets the cursor to 0 and returns True. No page is added to m_doc, so a caller
    ''' must call SetPage itself. With a maximum of 782, a cursor at 770 plus 20 reaches 790 and
    ''' overflows.
    ''' </summary>
    Private Function Page_Overflow(ByVal _enpc As enpage_control, _
                            ByVal _val As Double) As Boolean
        Dim _pgof As Boolean

        If Len(_val) > 0 Then
            Select Case _enpc
                Case enpage_control.add_length
                    m_cur_pos = m_cur_pos + _val
                Case enpage_control.subtract_length
                    m_cur_pos = m_cur_pos - _val
            End Select

            If m_cur_pos >= m_page_max_height Then
                m_page_count = m_page_count + 1
                m_cur_pos = 0
                _pgof = True
            Else
                _pgof = False
            End If
        End If
        Return _pgof
    End Function

    ''' <summary>
    ''' Sets _format for the first four positions; custom leaves it as passed in.
    ''' </summary>
    Private Sub Format_Font(ByRef _format As XStringFormat, _
                            ByVal Position As enfont_orientation)
        Select Case Position
            Case enfont_orientation.bottom_center
                _format = XStringFormat.BottomCenter
            Case enfont_orientation.center
                _format = XStringFormat.Center
            Case enfont_orientation.top_center
                _format = XStringFormat.TopCenter
            Case enfont_orientation.top_left
                _format = XStringFormat.TopLeft
            Case enfont_orientation.custom
        End Select
    End Sub

    ''' <summary>
    ''' Drops the report's document, dataset, field hash and page so no state carries into the next
    ''' Activate.
    ''' </summary>
    Private Sub Cleanup()
        ' Only the references are dropped here; nothing in this method disposes the document or
        ' the dataset.
        If Not m_doc Is Nothing Then
            m_doc = Nothing
        End If
        If Not m_Dataset Is Nothing Then
            m_Dataset = Nothing
        End If
        If Not m_DF_Hash Is Nothing Then
            m_DF_Hash = Nothing
        End If
        If Not m_Page Is Nothing Then
            m_Page = Nothing
        End If
    End Sub

#End Region

End Class
