Imports System.Diagnostics
Imports DaltaRia.Framework.Common.Constants
Imports PdfSharp.Fonts

''' <summary>
''' What the host of the control does at its start, and reading back what a report wrote.
''' </summary>
Friend Module ReportHost

    Friend ReadOnly RepoRoot As String = FindRepoRoot(AppDomain.CurrentDomain.BaseDirectory)
    Friend ReadOnly TemplatePath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Templates", "ReportTemplate.xml")
    Friend ReadOnly SampleCrimes As String = Path.Combine(RepoRoot, "example", "site", "App_Data", "crimes.xml")
    Friend Const CrimeFields As String = "HDR_FIELD#CRIME_TYPE|LST_FIELDS#REPORT_DATE^Date^40$ADDRESS^Address^115$BEAT^Beat^215$STATUS^Status^315"

    Private Function FindRepoRoot(ByVal folder As String) As String
        Do Until File.Exists(Path.Combine(folder, "DaltaRia.slnx"))
            folder = Path.GetDirectoryName(folder.TrimEnd(Path.DirectorySeparatorChar))
        Loop
        Return folder
    End Function

    Friend Function NewFolder() As String
        Return Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
    End Function

    ''' <summary>
    ''' A control set as a page sets it, writing into the given folder.
    ''' </summary>
    Friend Function NewReport(ByVal reportType As Integer, ByVal folder As String) As WCConfig
        If GlobalFontSettings.FontResolver Is Nothing Then GlobalFontSettings.FontResolver = New PdfSharpStandIn.LiberationFontResolver()
        Dim control As New WCConfig()
        control.Template_Path = TemplatePath
        control.Template_Type = "Report"
        control.Output_Directory = folder
        control.Client_Name = "Sample County"
        control.Map_Title = "Downtown Patrol Area"
        control.Report_Title = "Monthly Summary"
        control.Page_Orientation = "0"
        control.Page_Size = "1"
        control.Report_Type = reportType
        control.Debug_Log_Source = "ReportTests"
        control.Image_Config = ""
        control.XML_Path = ""
        control.SQL_Query = ""
        Return control
    End Function

    Friend Function WriteImage(ByVal folder As String, ByVal name As String, Optional ByVal width As Integer = 120) As String
        Dim file As String = Path.Combine(folder, name)
        Using image As New Drawing.Bitmap(width, 80)
            Drawing.Graphics.FromImage(image).Clear(Drawing.Color.SeaGreen)
            image.Save(file, Drawing.Imaging.ImageFormat.Png)
        End Using
        Return file
    End Function

    ''' <summary>
    ''' The text of each page of a PDF, as poppler's pdftotext reads it.
    ''' </summary>
    Friend Function PageTexts(ByVal pdfPath As String) As String()
        Dim pages As String() = Poppler("pdftotext", """" & pdfPath & """ -").Split(ChrW(12))
        Return pages.Take(pages.Length - 1).ToArray()
    End Function

    ''' <summary>
    ''' The width and height in pixels of each image that a PDF draws, as poppler's pdfimages lists them.
    ''' </summary>
    Friend Function ImageSizes(ByVal pdfPath As String) As String()
        Return Poppler("pdfimages", "-list """ & pdfPath & """").Split({ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries).Skip(2).
            Select(Function(row) String.Join("x", row.Split({" "c}, StringSplitOptions.RemoveEmptyEntries).Skip(3).Take(2))).ToArray()
    End Function

    Private Function Poppler(ByVal tool As String, ByVal arguments As String) As String
        ' The report path is joined with "\", which only Mono's own file calls map (MONO_IOMAP).
        Dim info As New ProcessStartInfo(tool, arguments.Replace("\", "/")) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using run As Process = Process.Start(info)
            Dim output As String = run.StandardOutput.ReadToEnd()
            run.WaitForExit()
            Return output
        End Using
    End Function

    Friend Function LoggedEntry(ByVal text As String, ByVal source As String) As EventLogEntry
        Dim entries As EventLogEntryCollection = New EventLog(LoggingConstants.LOGFILE_NAME).Entries
        For i As Integer = entries.Count - 1 To 0 Step -1
            Try
                If entries(i).Source = source AndAlso entries(i).Message.Contains(text) Then Return entries(i)
            Catch ex As ArgumentOutOfRangeException
                ' Mono can't read back an entry whose source holds a line break.
            End Try
        Next
        Return Nothing
    End Function

End Module
