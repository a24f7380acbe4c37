' Runs map-overview reports with no configured images, so the map connector draws the overview,
' legend and main map into the folder named by ARCIMS_IMAGE_DIR. It then checks their pixel sizes
' and that a service which fails to start is only logged.
Imports System.Diagnostics

Public Class MapGenerationTests

    Private Shared Function MapReport(ByVal folder As String) As WCConfig
        ' This variable is process-wide, so the connector's images land in this test's own folder.
        Environment.SetEnvironmentVariable("ARCIMS_IMAGE_DIR", folder)
        Dim control As WCConfig = NewReport(0, folder)
        control.Map_Server_Name = "localhost"
        control.Map_Service_Main = "CrimeMain"
        control.Map_Service_OV = "CrimeOverview"
        control.Min_X = 1300 : control.Max_X = 8400 : control.Min_Y = 5200 : control.Max_Y = 9000
        Return control
    End Function

    <Fact>
    Public Sub WithNoImageListTheMapServerDrawsTheOverviewLegendAndMapAtThePageSizes()
        Dim folder As String = NewFolder()

        Dim report As String = MapReport(folder).EX_Report(Nothing)

        Assert.Equal({"155x130", "380x130", "560x480"}, ImageSizes(report))
        ' The three connector images plus the PDF itself.
        Assert.Equal(4, Directory.GetFiles(folder).Length)
    End Sub

    <Fact>
    Public Sub AServiceThatFailsToInitializeIsLoggedAsAWarningAndTheReportGoesOn()
        Dim folder As String = NewFolder()
        Dim source As String = "MapTests" & Guid.NewGuid.ToString("N")
        Dim control As WCConfig = MapReport(folder)
        ' An empty service name makes the overview map fail to initialize.
        control.Map_Service_OV = ""
        control.Debug_Log_Source = source

        Assert.True(File.Exists(control.EX_Report(Nothing)))
        Assert.Equal(EventLogEntryType.Warning, LoggedEntry("Overview Map failed to initialize.", source).EntryType)
    End Sub

End Class
