// Stand-in for the FusionCharts ASP.NET helper (FusionCharts.dll, class FusionCharts in the
// global namespace) that the TalveNor site uses. Written from the site's calls only
// (ICDAS_3_0/Real_Time/RealTimeDisplay.aspx.cs): it returns the HTML that embeds a FusionCharts
// SWF, fed either by a data URL or by inline chart XML.
using System;
using System.Text;
using System.Web;

public static class FusionCharts
{
    /// <summary>
    /// Chart markup that needs no script: an &lt;object&gt; (IE) with an &lt;embed&gt; inside (other
    /// browsers) for <paramref name="chartSWF"/>; the data goes in as the dataURL or dataXML flash
    /// variable (dataURL wins when both are given).
    /// </summary>
    public static string RenderChartHTML(string chartSWF, string strURL, string strXML, string chartId,
        string chartWidth, string chartHeight, bool debugMode)
    {
        string flashVars = "chartWidth=" + Uri.EscapeDataString(chartWidth ?? "") +
            "&chartHeight=" + Uri.EscapeDataString(chartHeight ?? "") +
            "&debugMode=" + (debugMode ? "1" : "0") +
            "&DOMId=" + Uri.EscapeDataString(chartId ?? "") +
            (string.IsNullOrEmpty(strURL)
                ? "&dataXML=" + Uri.EscapeDataString(strXML ?? "")
                : "&dataURL=" + Uri.EscapeDataString(strURL));
        string swf = HttpUtility.HtmlAttributeEncode(chartSWF ?? "");
        string id = HttpUtility.HtmlAttributeEncode(chartId ?? "");
        string w = HttpUtility.HtmlAttributeEncode(chartWidth ?? "");
        string h = HttpUtility.HtmlAttributeEncode(chartHeight ?? "");
        string vars = HttpUtility.HtmlAttributeEncode(flashVars);

        var sb = new StringBuilder();
        sb.AppendLine("<!-- START Code Block for Chart " + id + " -->");
        sb.AppendLine("<object classid=\"clsid:d27cdb6e-ae6d-11cf-96b8-444553540000\" width=\"" + w + "\" height=\"" + h + "\" id=\"" + id + "\">");
        sb.AppendLine("  <param name=\"allowScriptAccess\" value=\"always\" />");
        sb.AppendLine("  <param name=\"movie\" value=\"" + swf + "\" />");
        sb.AppendLine("  <param name=\"FlashVars\" value=\"" + vars + "\" />");
        sb.AppendLine("  <param name=\"quality\" value=\"high\" />");
        sb.AppendLine("  <param name=\"wmode\" value=\"transparent\" />");
        sb.AppendLine("  <embed src=\"" + swf + "\" FlashVars=\"" + vars + "\" quality=\"high\" wmode=\"transparent\" width=\"" + w +
            "\" height=\"" + h + "\" name=\"" + id + "\" allowScriptAccess=\"always\" type=\"application/x-shockwave-flash\" />");
        sb.AppendLine("</object>");
        sb.AppendLine("<!-- END Code Block for Chart " + id + " -->");
        return sb.ToString();
    }

    /// <summary>
    /// Chart markup that uses the FusionCharts JavaScript class (FusionCharts.js, loaded by the page):
    /// a placeholder &lt;div&gt; and a script that creates the chart, gives it its data and renders it
    /// into the &lt;div&gt;.
    /// </summary>
    public static string RenderChart(string chartSWF, string strURL, string strXML, string chartId,
        string chartWidth, string chartHeight, bool debugMode, bool registerWithJS)
    {
        string id = chartId ?? "";
        string divId = id + "Div";
        string jsVar = "chart_" + System.Text.RegularExpressions.Regex.Replace(id, "[^A-Za-z0-9_]", "_");
        var sb = new StringBuilder();
        sb.AppendLine("<!-- START Script Block for Chart " + HttpUtility.HtmlEncode(id) + " -->");
        sb.AppendLine("<div id=\"" + HttpUtility.HtmlAttributeEncode(divId) + "\" align=\"center\">Chart.</div>");
        sb.AppendLine("<script type=\"text/javascript\">");
        sb.AppendLine("var " + jsVar + " = new FusionCharts(" + Js(chartSWF) + ", " + Js(id) + ", " + Js(chartWidth) + ", " +
            Js(chartHeight) + ", " + Js(debugMode ? "1" : "0") + ", " + Js(registerWithJS ? "1" : "0") + ");");
        if (string.IsNullOrEmpty(strURL))
            sb.AppendLine(jsVar + ".setDataXML(" + Js(strXML) + ");");
        else
            sb.AppendLine(jsVar + ".setDataURL(" + Js(strURL) + ");");
        sb.AppendLine(jsVar + ".render(" + Js(divId) + ");");
        sb.AppendLine("</script>");
        sb.AppendLine("<!-- END Script Block for Chart " + HttpUtility.HtmlEncode(id) + " -->");
        return sb.ToString();
    }

    // A JavaScript string literal, safe inside a <script> block.
    private static string Js(string s)
    {
        return HttpUtility.JavaScriptStringEncode(s ?? "", true).Replace("</", "<\\/");
    }
}
