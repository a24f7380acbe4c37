<%@ Application Language="C#" %>
<script runat="server">
	// The client the pages serve (DaltaRia_Client, as EnvironmentSettings reads it), and the font
	// resolver that PDFsharp needs under Mono, set once at the application's start.
	void Application_Start(object sender, EventArgs e)
	{
		Application["ClientName"] = Environment.GetEnvironmentVariable("DaltaRia_Client") ?? "Sample County";
		PdfSharp.Fonts.GlobalFontSettings.FontResolver = new PdfSharpStandIn.LiberationFontResolver();
	}
</script>
