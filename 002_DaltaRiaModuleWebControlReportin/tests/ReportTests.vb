' Drives EX_Report end to end with three configured PNGs and reads the PDF back through poppler. A
' map overview is one titled page, while a crime view built from the sample crimes XML has
' introduction, map, statistics and detail pages. Further tests cover reusing a control, landscape
' E size, two controls reporting at once and the logged error paths.
Imports System.Diagnostics

Public Class ReportTests

    ''' <summary>
    ''' Five "name^value" pairs joined by "|"; ErrorPathsAreLogged shows that fewer than five make
    ''' EX_Report return Nothing. Period^30 shows in the introduction as "30 days".
    ''' </summary>
    Private Const Criteria As String = "Search Type^Address|Search Value^100 Main St|Crime Types^'Assault','Theft'|Distance^500 feet|Period^30"

    Private Shared Function ThreeImages(ByVal folder As String) As String
        ' The order is main, overview, legend: the later layout check finds ov.png, the second
        ' entry, in the overview's entry.
        Return WriteImage(folder, "main.png", 160) & "|" & WriteImage(folder, "ov.png") & "|" & WriteImage(folder, "legend.png", 140)
    End Function

    <Fact>
    Public Sub MapOverviewIsOnePageWithTheClientTitleAndTheThreeFramedImages()
        Dim folder As String = NewFolder()
        Dim control As WCConfig = NewReport(0, folder)
        control.Image_Config = ThreeImages(folder)

        Dim report As String = control.EX_Report(Nothing)

        ' The report path is joined with "\", so it is turned to "/" before Path splits it; the
        ' file name is 36 hex digits and dashes followed by Report.pdf.
        Assert.Matches("^[0-9a-f-]{36}Report\.pdf$", Path.GetFileName(report.Replace("\", "/")))
        Assert.Equal(folder, Path.GetDirectoryName(report.Replace("\", "/")))
        Dim page As String = Assert.Single(PageTexts(report))
        For Each text As String In {"Sample County", "Downtown Patrol Area", "Overview Map", "Legend", "Map Display"}
            Assert.Contains(text, page)
        Next
        ' One drawn image for each configured PNG.
        Assert.Equal(3, ImageSizes(report).Length)
    End Sub

    <Fact>
    Public Sub CrimeViewHasIntroductionMapStatisticsAndDetailPages()
        Dim folder As String = NewFolder()
        Dim control As WCConfig = NewReport(1, folder)
        control.Image_Config = ThreeImages(folder)
        control.Report_Criteria = Criteria
        control.XML_Path = SampleCrimes
        control.DataFields_Config = CrimeFields

        Dim pages As String() = PageTexts(control.EX_Report(Nothing))

        For Each text As String In {"Sample County - Criminal Analysis Report", "Downtown Patrol Area", "Address", "100 Main St", "500 feet", "30 days", "Assault", "Theft"}
            Assert.Contains(text, pages(0))
        Next
        Assert.Contains("Map Display", pages(1))
        ' "14" and "35%" agree with 40 rows in all: 14 / 40 = 0.35.
        For Each text As String In {"Statistics", "Number of Crimes Committed by Crime Type", "Burglary", "Vandalism", "14", "35%"}
            Assert.Contains(text, pages(2))
        Next
        ' 40 rows in four groups run onto a second detail page; every row shows columns 2 to 5.
        Assert.Equal(5, pages.Length)
        ' Detail page labels count pages from 1 across the whole report, so index 3 reads "pg 4".
        Assert.Contains("Details (pg 4)", pages(3))
        Assert.Contains("Details (pg 5)", pages(4))
        For Each text As String In {"Date", "Address", "Beat", "Status", "2026-06-05", "405 Main St", "B1", "Pending"}
            Assert.Contains(text, pages(3))
        Next
        ' Vandalism rows reach the second detail page.
        Assert.Contains("Vandalism", pages(4))
    End Sub

    <Fact>
    Public Sub ALaterReportOrLayoutOfTheSameControlUsesTheConfiguredImages()
        Dim folder As String = NewFolder()
        Dim control As WCConfig = NewReport(0, folder)
        control.Image_Config = ThreeImages(folder)
        Dim first As String() = ImageSizes(control.EX_Report(Nothing))

        Assert.Equal(3, first.Length)
        ' A second EX_Report on the same control draws the same image sizes, so the configured
        ' images outlast the first report, and a later layout still names ov.png for the overview.
        Assert.Equal(first, ImageSizes(control.EX_Report(Nothing)))
        Assert.Equal(folder & "\ov.png", control.EX_CalcPageSize("0", "1").Split("^"c)(1))
    End Sub

    <Fact>
    Public Sub ALandscapeESizePageIsWiderThanTall()
        Dim folder As String = NewFolder()
        Dim control As WCConfig = NewReport(0, folder)
        control.Page_Orientation = "1"
        control.Page_Size = "3"
        control.Image_Config = ThreeImages(folder)

        Dim page As PdfSharp.Pdf.PdfPage = PdfSharp.Pdf.IO.PdfReader.Open(control.EX_Report(Nothing).Replace("\", "/"), PdfSharp.Pdf.IO.PdfDocumentOpenMode.Import).Pages(0)

        ' Landscape E size gives 2592 by 1718 points; the PDF is opened in Import mode only to
        ' read the first page's size.
        Assert.Equal({2592.0, 1718.0}, {page.Width.Point, page.Height.Point})
    End Sub

    <Fact>
    Public Sub EachControlKeepsItsOwnSettingsAndReportsCanBeMadeAtOnce()
        Dim folders As String() = {NewFolder(), NewFolder()}
        Dim controls As WCConfig() = {NewReport(1, folders(0)), NewReport(0, folders(1))}
        controls(0).Image_Config = ThreeImages(folders(0))
        controls(0).Report_Criteria = Criteria
        controls(0).XML_Path = SampleCrimes
        controls(0).DataFields_Config = CrimeFields
        controls(1).Image_Config = ThreeImages(folders(1))
        controls(1).Client_Name = "Other County"

        Dim reports As String() = New String(1) {}
        ' Both reports run at once on separate threads; each must come out in its own folder with
        ' its own report type and client name.
        Threading.Tasks.Parallel.For(0, 2, Sub(i) reports(i) = controls(i).EX_Report(Nothing))

        Assert.Equal(folders, reports.Select(Function(report) Path.GetDirectoryName(report.Replace("\", "/"))))
        ' Report type 1 gives the five crime-view pages, and type 0 gives a single page.
        Assert.Equal(5, PageTexts(reports(0)).Length)
        Assert.Contains("Sample County", PageTexts(reports(0))(0))
        Assert.Contains("Other County", Assert.Single(PageTexts(reports(1))))
    End Sub

    <Fact>
    Public Sub ErrorPathsAreLogged()
        Dim folder As String = NewFolder()
        Dim source As String = "ReportTests" & Guid.NewGuid.ToString("N")

        ' A missing template is logged as a warning and the report is still built.
        Dim control As WCConfig = NewReport(0, folder)
        ' A per-run source keeps LoggedEntry from matching entries of earlier runs; each later
        ' case adds its own suffix.
        control.Debug_Log_Source = source
        control.Template_Path = Path.Combine(folder, "missing.xml")
        control.Image_Config = ThreeImages(folder)
        Assert.True(File.Exists(control.EX_Report(Nothing)))
        Assert.Equal(EventLogEntryType.Warning, LoggedEntry("The template file: missing.xml does not exist.", source).EntryType)

        ' Fewer than three images, or fewer than five criteria: nothing comes back, and the error is logged.
        control = NewReport(0, folder)
        control.Debug_Log_Source = source & "images"
        control.Image_Config = WriteImage(folder, "main.png") & "|" & WriteImage(folder, "ov.png")
        Assert.Null(control.EX_Report(Nothing))
        ' The message starts with the CLIENT line built from Client_Name, in the same form as the
        ' map set-up errors.
        Assert.Equal(EventLogEntryType.Error, LoggedEntry("CLIENT: Sample County", source & "images").EntryType)

        control = NewReport(1, folder)
        control.Debug_Log_Source = source & "criteria"
        control.Image_Config = ThreeImages(folder)
        control.XML_Path = SampleCrimes
        control.Report_Criteria = "Search Type^Address|Search Value^100 Main St"
        Assert.Null(control.EX_Report(Nothing))
        ' Too few criteria also return Nothing and log an Error that carries the exception's stack
        ' trace.
        Assert.Equal(EventLogEntryType.Error, LoggedEntry("STACK_TRACE", source & "criteria").EntryType)
    End Sub

End Class
