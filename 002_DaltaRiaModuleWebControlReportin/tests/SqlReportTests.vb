' Creates a uniquely named table on SQL Server, fills it with three crimes, and has a crime-view
' report read them through SQL_Query instead of the XML file, which NewReport leaves empty. The
' pages must then show the query's rows.
Imports System.Data.SqlClient

''' <summary>
''' Against the SQL Server stand-in that test.sh starts (port in SQLSERVER_STANDIN_PORT).
''' </summary>
Public Class SqlReportTests

    ''' <summary>
    ''' The port comes from SQLSERVER_STANDIN_PORT, falling back to 14330 when that is unset.
    ''' </summary>
    Private Shared ReadOnly ConnectionString As String = "Data Source=127.0.0.1," &
        If(Environment.GetEnvironmentVariable("SQLSERVER_STANDIN_PORT"), "14330") & ";User ID=sa;Password=standin"

    <Fact>
    Public Sub CrimeViewIsBuiltFromTheRowsOfTheQuery()
        ' A GUID suffix keeps each run's table apart from earlier ones.
        Dim table As String = "crimes" & Guid.NewGuid.ToString("N")
        Using connection As New SqlConnection(ConnectionString)
            connection.Open()
            For Each sql As String In {"CREATE TABLE " & table & " (CRIME_ID int, CRIME_TYPE nvarchar(30), REPORT_DATE nvarchar(10), ADDRESS nvarchar(50), BEAT nvarchar(5), STATUS nvarchar(10))",
                                       "INSERT INTO " & table & " VALUES (1, 'Arson', '2026-04-01', '12 Mill Rd', 'B2', 'Open'), (2, 'Arson', '2026-04-09', '8 Quay St', 'B3', 'Closed'), (3, 'Fraud', '2026-05-11', '77 Bank St', 'B1', 'Pending')"}
                Call New SqlCommand(sql, connection).ExecuteNonQuery()
            Next
        End Using
        Dim folder As String = NewFolder()
        Dim control As WCConfig = NewReport(1, folder)
        control.Image_Config = WriteImage(folder, "main.png") & "|" & WriteImage(folder, "ov.png") & "|" & WriteImage(folder, "legend.png")
        ' With Distance and Period both 0, the introduction reads "All Records".
        control.Report_Criteria = "Search Type^Beat|Search Value^B1-B3|Crime Types^'Arson','Fraud'|Distance^0|Period^0"
        control.DataFields_Config = CrimeFields
        control.SQL_Connection_String = ConnectionString
        ' Ordering by CRIME_TYPE puts both Arson rows before the Fraud row.
        control.SQL_Query = "SELECT * FROM " & table & " ORDER BY CRIME_TYPE, CRIME_ID"

        Dim pages As String() = PageTexts(control.EX_Report(Nothing))

        ' The pages are introduction, map, statistics and one details page, since three rows fit
        ' on a single details page.
        Assert.Equal(4, pages.Length)
        Assert.Contains("All Records", pages(0))
        Assert.Contains("Arson", pages(2))
        For Each text As String In {"Arson", "Fraud", "12 Mill Rd", "8 Quay St", "77 Bank St", "Closed", "Pending"}
            Assert.Contains(text, pages(3))
        Next
    End Sub

End Class
