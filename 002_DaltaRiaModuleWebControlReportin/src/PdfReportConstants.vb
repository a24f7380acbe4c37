' Holds fixed values for building PDF report pages: page sizes, default margins, insets and line
' heights, rectangles for OV, LEG and MAP regions per page size, and string keys and integer codes
' for box, brush and font properties. Nothing here runs; other code reads these values by name, so
' changing a key string changes the key that code reads or writes. The page sizes are in PDF
' points, 72 per inch, and each layout block fits inside its matching page.
Imports System.Data.OleDb
Imports System.Web


Friend Module PdfReportConstants

#Region " PDF Page Properties and Settings "

    'PDF DEFAULT OPTIONS
    Friend Const DEFAULT_OFFSET = 0

    'PDF PAGE DIMENSIONS
    Friend Const LETTER_PORT_WIDTH = 612
    ''' <summary>
    ''' 612 x 792 points is 8.5 x 11 inches at 72 points per inch; the landscape pair swaps width
    ''' and height, so these pair with the 85X11 layout blocks below.
    ''' </summary>
    Friend Const LETTER_PORT_HEIGHT = 792
    Friend Const LETTER_LAND_WIDTH = 792
    Friend Const LETTER_LAND_HEIGHT = 612

    ''' <summary>
    ''' 792 x 1224 points is 11 x 17 inches, the page that the 11X17 layout blocks fit inside.
    ''' </summary>
    Friend Const B_SIZE_PORT_WIDTH = 792
    Friend Const B_SIZE_PORT_HEIGHT = 1224
    Friend Const B_SIZE_LAND_WIDTH = 1224
    Friend Const B_SIZE_LAND_HEIGHT = 792

    ''' <summary>
    ''' 1728 x 2592 points is 24 x 36 inches, the page that the 24X36 layout blocks fit inside.
    ''' </summary>
    Friend Const E_SIZE_PORT_WIDTH = 1728
    Friend Const E_SIZE_PORT_HEIGHT = 2592
    Friend Const E_SIZE_LAND_WIDTH = 2592
    Friend Const E_SIZE_LAND_HEIGHT = 1728
#End Region

#Region " PDF Margin Constants "
    ''' <summary>
    ''' The four strings are names for the margins, while the DEF_ values below are plain integers,
    ''' 10 per side; on a 612-wide letter page that leaves 592 across.
    ''' </summary>
    Friend Const MARGIN_RIGHT As String = "pg_mrg_r"
    Friend Const MARGIN_LEFT As String = "pg_mrg_l"
    Friend Const MARGIN_TOP As String = "pg_mrg_t"
    Friend Const MARGIN_BOTTOM As String = "pg_mrg_b"
    Friend Const DEF_MARGIN_RIGHT As Integer = 10
    Friend Const DEF_MARGIN_LEFT As Integer = 10
    Friend Const DEF_MARGIN_TOP As Integer = 10
    Friend Const DEF_MARGIN_BOTTOM As Integer = 10
#End Region

#Region " PDF Inset Constants "
    ''' <summary>
    ''' Insets step by 10 (10, 20, 30), the same values as the small, medium and large line heights
    ''' below.
    ''' </summary>
    Friend Const DEF_INSET_SMALL As Integer = 10
    Friend Const DEF_INSET_MED As Integer = 20
    Friend Const DEF_INSET_LARGE As Integer = 30
#End Region

#Region " PDF Line Height Constants "
    Friend Const LINE_HEIGHT_1PX As Integer = 1
    Friend Const LINE_HEIGHT_2PX As Integer = 2
    Friend Const LINE_HEIGHT_5PX As Integer = 5
    Friend Const LINE_HEIGHT_XXSMALL As Integer = 10
    Friend Const LINE_HEIGHT_XSMALL As Integer = 15
    Friend Const LINE_HEIGHT_SMALL As Integer = 20
    Friend Const LINE_HEIGHT_MED As Integer = 30
    Friend Const LINE_HEIGHT_LARGE As Integer = 40
#End Region


#Region " BOX PROPERTIES "
    Friend Const BOX_BORDER_WIDTH As String = "bxbdr_width"
    Friend Const BOX_BORDER_COLOR As String = "bxbdr_color"
    Friend Const BOX_X_COORD As String = "bx_x"
    Friend Const BOX_Y_COORD As String = "bx_y"
    Friend Const BOX_HEIGHT As String = "bx_height"
    Friend Const BOX_WIDTH As String = "bx_width"
    Friend Const BOX_ROUNDING As String = "bx_rnd"

    'BOX BRUSH PROPERTIES
    Friend Const BOX_BRUSH_TYPE As String = "bxbrsh_type"
    Friend Const BOX_BRUSH_GRADIENT_TYPE As String = "bxbrsh_grad_type"
    ''' <summary>
    ''' Brush kind and gradient direction are integer codes carried under the BOX_BRUSH_TYPE and
    ''' BOX_BRUSH_GRADIENT_TYPE keys; solid and vertical share the code 0, so which key a 0 was read
    ''' from decides its meaning.
    ''' </summary>
    Friend Const BOX_BRUSH_SOLID As Integer = 0
    Friend Const BOX_BRUSH_GRADIENT As Integer = 1

    Friend Const BOX_BRUSH_GRADIENT_VERTICAL As Integer = 0
    Friend Const BOX_BRUSH_GRADIENT_HORIZONTAL As Integer = 1

    Friend Const BOX_BRUSH_COLOR_1 As String = "bxbrsh_c1"
    Friend Const BOX_BRUSH_COLOR_2 As String = "bxbrsh_c2"
#End Region

    'DOCUMENT PAGE PDF PAGESETTINGS
    Friend Const PDFPAGE_PORT_85X11_OV_X As Integer = 15
    ''' <summary>
    ''' Each block gives X, Y, width and height for OV, LEG and MAP. In letter portrait OV and LEG
    ''' share a row at Y 65, with a 25-point gap (OV ends at 170, LEG starts at 195), and MAP sits
    ''' below, spanning 15 to 575 across and 245 to 725 down; LEG also ends at 195 + 380 = 575, so
    ''' the right edges line up.
    ''' </summary>
    Friend Const PDFPAGE_PORT_85X11_OV_Y As Integer = 65
    Friend Const PDFPAGE_PORT_85X11_OV_WID As Integer = 155
    Friend Const PDFPAGE_PORT_85X11_OV_HGHT As Integer = 130

    Friend Const PDFPAGE_PORT_85X11_LEG_X As Integer = 195
    Friend Const PDFPAGE_PORT_85X11_LEG_Y As Integer = 65
    Friend Const PDFPAGE_PORT_85X11_LEG_WID As Integer = 380
    Friend Const PDFPAGE_PORT_85X11_LEG_HGHT As Integer = 130

    Friend Const PDFPAGE_PORT_85X11_MAP_X As Integer = 15
    Friend Const PDFPAGE_PORT_85X11_MAP_Y As Integer = 245
    Friend Const PDFPAGE_PORT_85X11_MAP_WID As Integer = 560
    Friend Const PDFPAGE_PORT_85X11_MAP_HGHT As Integer = 480

    ''' <summary>
    ''' Landscape puts OV above LEG in a left column from 15 to 170 and MAP to its right from 185;
    ''' LEG ends at 240 + 300 = 540, the same bottom as MAP at 65 + 475, and MAP ends at 765 within
    ''' the 792 width.
    ''' </summary>
    Friend Const PDFPAGE_LAND_85X11_OV_X As Integer = 15
    Friend Const PDFPAGE_LAND_85X11_OV_Y As Integer = 65
    Friend Const PDFPAGE_LAND_85X11_OV_WID As Integer = 155
    Friend Const PDFPAGE_LAND_85X11_OV_HGHT As Integer = 130

    Friend Const PDFPAGE_LAND_85X11_LEG_X As Integer = 15
    Friend Const PDFPAGE_LAND_85X11_LEG_Y As Integer = 240
    Friend Const PDFPAGE_LAND_85X11_LEG_WID As Integer = 155
    Friend Const PDFPAGE_LAND_85X11_LEG_HGHT As Integer = 300

    Friend Const PDFPAGE_LAND_85X11_MAP_X As Integer = 185
    Friend Const PDFPAGE_LAND_85X11_MAP_Y As Integer = 65
    Friend Const PDFPAGE_LAND_85X11_MAP_WID As Integer = 580
    Friend Const PDFPAGE_LAND_85X11_MAP_HGHT As Integer = 475

    '11x17
    Friend Const PDFPAGE_PORT_11X17_OV_X As Integer = 15
    ''' <summary>
    ''' On 11x17 portrait MAP spans 15 to 755 across and 245 to 1145 down within 792 x 1224, and LEG
    ''' again ends at 190 + 565 = 755.
    ''' </summary>
    Friend Const PDFPAGE_PORT_11X17_OV_Y As Integer = 65
    Friend Const PDFPAGE_PORT_11X17_OV_WID As Integer = 155
    Friend Const PDFPAGE_PORT_11X17_OV_HGHT As Integer = 130

    Friend Const PDFPAGE_PORT_11X17_LEG_X As Integer = 190
    Friend Const PDFPAGE_PORT_11X17_LEG_Y As Integer = 65
    Friend Const PDFPAGE_PORT_11X17_LEG_WID As Integer = 565
    Friend Const PDFPAGE_PORT_11X17_LEG_HGHT As Integer = 130

    Friend Const PDFPAGE_PORT_11X17_MAP_X As Integer = 15
    Friend Const PDFPAGE_PORT_11X17_MAP_Y As Integer = 245
    Friend Const PDFPAGE_PORT_11X17_MAP_WID As Integer = 740
    Friend Const PDFPAGE_PORT_11X17_MAP_HGHT As Integer = 900

    ''' <summary>
    ''' In 11x17 landscape LEG and MAP both end at 720 down (240 + 480 and 65 + 655), and MAP ends
    ''' at 1185 within the 1224 width.
    ''' </summary>
    Friend Const PDFPAGE_LAND_11X17_OV_X As Integer = 15
    Friend Const PDFPAGE_LAND_11X17_OV_Y As Integer = 65
    Friend Const PDFPAGE_LAND_11X17_OV_WID As Integer = 155
    Friend Const PDFPAGE_LAND_11X17_OV_HGHT As Integer = 130

    Friend Const PDFPAGE_LAND_11X17_LEG_X As Integer = 15
    Friend Const PDFPAGE_LAND_11X17_LEG_Y As Integer = 240
    Friend Const PDFPAGE_LAND_11X17_LEG_WID As Integer = 155
    Friend Const PDFPAGE_LAND_11X17_LEG_HGHT As Integer = 480

    Friend Const PDFPAGE_LAND_11X17_MAP_X As Integer = 185
    Friend Const PDFPAGE_LAND_11X17_MAP_Y As Integer = 65
    Friend Const PDFPAGE_LAND_11X17_MAP_WID As Integer = 1000
    Friend Const PDFPAGE_LAND_11X17_MAP_HGHT As Integer = 655

    ''' <summary>
    ''' Unlike the other portrait blocks, 24x36 portrait uses the left-column arrangement: MAP
    ''' starts at X 185 and reaches 1689 across and 2520 down within 1728 x 2592.
    ''' </summary>
    Friend Const PDFPAGE_PORT_24X36_OV_X As Integer = 15
    Friend Const PDFPAGE_PORT_24X36_OV_Y As Integer = 65
    Friend Const PDFPAGE_PORT_24X36_OV_WID As Integer = 155
    Friend Const PDFPAGE_PORT_24X36_OV_HGHT As Integer = 130

    Friend Const PDFPAGE_PORT_24X36_LEG_X As Integer = 15
    Friend Const PDFPAGE_PORT_24X36_LEG_Y As Integer = 240
    Friend Const PDFPAGE_PORT_24X36_LEG_WID As Integer = 155
    Friend Const PDFPAGE_PORT_24X36_LEG_HGHT As Integer = 1800

    Friend Const PDFPAGE_PORT_24X36_MAP_X As Integer = 185
    Friend Const PDFPAGE_PORT_24X36_MAP_Y As Integer = 65
    Friend Const PDFPAGE_PORT_24X36_MAP_WID As Integer = 1504
    Friend Const PDFPAGE_PORT_24X36_MAP_HGHT As Integer = 2455

    ''' <summary>
    ''' In 24x36 landscape LEG and MAP both end at 1569 down (240 + 1329 and 65 + 1504), and MAP
    ''' reaches 2553 of the 2592 width.
    ''' </summary>
    Friend Const PDFPAGE_LAND_24X36_OV_X As Integer = 15
    Friend Const PDFPAGE_LAND_24X36_OV_Y As Integer = 65
    Friend Const PDFPAGE_LAND_24X36_OV_WID As Integer = 155
    Friend Const PDFPAGE_LAND_24X36_OV_HGHT As Integer = 130

    Friend Const PDFPAGE_LAND_24X36_LEG_X As Integer = 15
    Friend Const PDFPAGE_LAND_24X36_LEG_Y As Integer = 240
    Friend Const PDFPAGE_LAND_24X36_LEG_WID As Integer = 155
    Friend Const PDFPAGE_LAND_24X36_LEG_HGHT As Integer = 1329

    Friend Const PDFPAGE_LAND_24X36_MAP_X As Integer = 185
    Friend Const PDFPAGE_LAND_24X36_MAP_Y As Integer = 65
    Friend Const PDFPAGE_LAND_24X36_MAP_WID As Integer = 2368
    Friend Const PDFPAGE_LAND_24X36_MAP_HGHT As Integer = 1504
#Region "PDF FONT PROPERTIES"

    'DATA HEADER AND RECORDS
    Friend Const DATA_HEADER_COL As String = "HDR_FIELD"
    Friend Const DATA_FIELDS_LIST As String = "LST_FIELDS"
    Friend Const DATA_SEARCH_QRY As String = "QRY_CRITERIA"

    'FONT PROPERTIES
    Friend Const FONT_FAMILY As String = "f_fam"
    Friend Const FONT_SIZE As String = "f_size"
    Friend Const FONT_DECORATION As String = "f_decor"

    'FONT FAMILY PROPERTIES DEFINITION
    Friend Const FONT_SIZE_SMALL As String = "7"
    ''' <summary>
    ''' Sizes are held as strings from "7" to "18", so code that needs them as numbers must parse
    ''' them first.
    ''' </summary>
    Friend Const FONT_SIZE_XSMALL As String = "8"
    Friend Const FONT_SIZE_MEDIUM As String = "10"
    Friend Const FONT_SIZE_XMEDIUM As String = "12"
    Friend Const FONT_SIZE_LARGE As String = "14"
    Friend Const FONT_SIZE_XLARGE As String = "18"
    Friend Const FONT_FAMILY_ARIAL As String = "Arial"
    Friend Const FONT_FAMILY_ARIAL_BLACK As String = "Arial Black"
    Friend Const FONT_FAMILY_VERDANA As String = "Verdana"
    Friend Const FONT_FAMILY_TAHOMA As String = "Tahoma"
    Friend Const FONT_FAMILY_ERAS_BOLD_ITC As String = "Eras Bold ITC"

    Friend Const FONT_COLOR As String = "bx_fnt_clr"
    Friend Const FONT_ALIGNMENT As String = "bx_fontalign"
    Friend Const FONT_X As String = "bx_fnt_x"
    Friend Const FONT_Y As String = "bx_fnt_y"

    ''' <summary>
    ''' The codes are sequential, not bit flags: bold (1) Or italic (2) gives 3, which is the
    ''' underline code, so one value holds only one decoration.
    ''' </summary>
    Friend Const FONT_DECORATION_NORMAL As Integer = 0
    Friend Const FONT_DECORATION_BOLD As Integer = 1
    Friend Const FONT_DECORATION_ITALIC As Integer = 2
    Friend Const FONT_DECORATION_UNDERLINE As Integer = 3
#End Region

    'XPOS
    Friend STRING_ALIGN As Object = "bx_align"
End Module
