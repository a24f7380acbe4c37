<%@ Page Language="C#" %>
<%@ Register TagPrefix="daltaria" Namespace="DaltaRia.Module.WebControl.Reporting.PDF" Assembly="DaltaRia.Module.WebControl.Reporting.PDF" %>
<%@ Import Namespace="System.IO" %>
<script runat="server">
	// type=0: the map overview; type=1: the crime view of App_Data/crimes.xml. The map images come
	// from the map server (ARCIMS_IMAGE_DIR must be the reports folder).
	void Page_Load(object sender, EventArgs e)
	{
		string reports = Directory.CreateDirectory(Server.MapPath("reports")).FullName;
		Reports.Template_Path = Server.MapPath("bin/Templates/ReportTemplate.xml");
		Reports.Template_Type = "Report";
		Reports.Output_Directory = reports;
		Reports.Client_Name = (string)Application["ClientName"];
		Reports.Map_Title = "Downtown Patrol Area";
		Reports.Report_Title = "Monthly Summary";
		Reports.Page_Orientation = "0";
		Reports.Page_Size = "1";
		Reports.Report_Type = Request["type"] == "1" ? 1 : 0;
		Reports.Report_Criteria = "Search Type^Address|Search Value^100 Main St|Crime Types^'Assault','Theft'|Distance^500 feet|Period^30";
		Reports.DataFields_Config = "HDR_FIELD#CRIME_TYPE|LST_FIELDS#REPORT_DATE^Date^40$ADDRESS^Address^115$BEAT^Beat^215$STATUS^Status^315";
		Reports.XML_Path = Server.MapPath("App_Data/crimes.xml");
		Reports.Image_Config = "";
		Reports.Map_Server_Name = "localhost";
		Reports.Map_Service_Main = "CrimeMain";
		Reports.Map_Service_OV = "CrimeOverview";
		Reports.Min_X = 1300; Reports.Max_X = 8400; Reports.Min_Y = 5200; Reports.Max_Y = 9000;
		Reports.Debug_Log_Source = "EXAMPLE_SITE";
		Response.Write(Reports.EX_Report(null));
	}
</script>
<daltaria:WCConfig ID="Reports" runat="server" />
