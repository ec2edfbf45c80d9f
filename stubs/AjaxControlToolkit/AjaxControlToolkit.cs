// Stand-in for the AjaxControlToolkit library (assembly AjaxControlToolkit) that the TalveNor site
// uses. Written from the site's code only, with the controls it declares and the members it calls:
// CalendarExtender, FilteredTextBoxExtender, ModalPopupExtender (Show), AjaxFileUpload (Enabled,
// SaveAs, UploadComplete with AjaxFileUploadEventArgs.FileName), LineChart, and the
// AjaxControlToolkit.HTMLEditor namespace (only imported). The real controls work through client
// script; these render plain HTML and do their work on the server.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Text;
using System.Web;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;

namespace AjaxControlToolkit
{
    /// <summary>
    /// Base of the extenders: a control that renders nothing of its own and works on the control
    /// named by TargetControlID. Markup attributes that no property takes are kept (IAttributeAccessor),
    /// so client-only settings of the real toolkit parse.
    /// </summary>
    public abstract class ExtenderControlBase : Control, IAttributeAccessor
    {
        private readonly Dictionary<string, string> _attributes = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);

        public string TargetControlID { get; set; }
        public bool Enabled { get; set; } = true;
        public string BehaviorID { get; set; }

        string IAttributeAccessor.GetAttribute(string key) { _attributes.TryGetValue(key, out string v); return v; }
        void IAttributeAccessor.SetAttribute(string key, string value) { _attributes[key] = value; }

        /// <summary>Finds a control by ID from this control's naming container outwards, as the toolkit does.</summary>
        protected Control FindTarget(string id)
        {
            if (string.IsNullOrEmpty(id)) return null;
            for (Control c = NamingContainer; c != null; c = c.NamingContainer)
            {
                Control found = c.FindControl(id);
                if (found != null) return found;
                if (c == Page) break;
            }
            return Page?.FindControl(id);
        }

        internal static CssStyleCollection StyleOf(Control c)
        {
            return (c as WebControl)?.Style ?? (c as HtmlControl)?.Style;
        }
    }

    /// <summary>Pops a calendar up for a TextBox; here the TextBox is left as it is and takes typed dates.</summary>
    public class CalendarExtender : ExtenderControlBase
    {
        public string Format { get; set; } = "d";
        public string PopupButtonID { get; set; }
        public string CssClass { get; set; }
    }

    [Flags]
    public enum FilterTypes
    {
        Custom = 1,
        Numbers = 2,
        UppercaseLetters = 4,
        LowercaseLetters = 8
    }

    /// <summary>Keeps a TextBox to the allowed characters; enforced in the browser by the real toolkit, not rendered here.</summary>
    public class FilteredTextBoxExtender : ExtenderControlBase
    {
        public FilterTypes FilterType { get; set; } = FilterTypes.Custom;
        public string ValidChars { get; set; }
        public string InvalidChars { get; set; }
    }

    /// <summary>
    /// Shows the panel named by PopupControlID as a modal box: hidden unless Show() was called in this
    /// request; the TargetControlID control shows it in the browser and CancelControlID/OkControlID hide it.
    /// </summary>
    public class ModalPopupExtender : ExtenderControlBase
    {
        private bool _show;

        public string PopupControlID { get; set; }
        public string CancelControlID { get; set; }
        public string OkControlID { get; set; }
        public string BackgroundCssClass { get; set; }
        public bool DropShadow { get; set; }

        public void Show() { _show = true; }

        private string BackgroundId => ClientID + "_background";

        protected override void OnPreRender(EventArgs e)
        {
            base.OnPreRender(e);
            Control popup = FindTarget(PopupControlID);
            CssStyleCollection style = StyleOf(popup);
            if (popup == null || style == null) return;
            bool show = _show && Enabled;
            if (show) popup.Visible = true;
            // The style is rebuilt whole: Mono joins new entries to a markup style with no final ';'.
            var entries = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
            foreach (string key in style.Keys) entries[key] = style[key];
            entries["display"] = show ? "block" : "none";
            entries["position"] = "fixed";
            entries["left"] = "50%";
            entries["top"] = "50%";
            entries["transform"] = "translate(-50%, -50%)";
            entries["z-index"] = "10001";
            if (DropShadow) entries["box-shadow"] = "5px 5px 8px #666";
            style.Clear();
            foreach (var kv in entries) style[kv.Key] = kv.Value;
            if (!Enabled) return;

            string p = "document.getElementById('" + popup.ClientID + "').style.display";
            string b = "document.getElementById('" + BackgroundId + "').style.display";
            SetClick(FindTarget(TargetControlID), p + "='block';" + b + "='block';return false;");
            SetClick(FindTarget(CancelControlID), p + "='none';" + b + "='none';return false;");
            SetClick(FindTarget(OkControlID), p + "='none';" + b + "='none';");
        }

        private static void SetClick(Control c, string script)
        {
            if (c is IAttributeAccessor a) a.SetAttribute("onclick", script);
        }

        protected override void Render(HtmlTextWriter writer)
        {
            if (!Enabled) return;
            writer.AddAttribute(HtmlTextWriterAttribute.Id, BackgroundId);
            if (!string.IsNullOrEmpty(BackgroundCssClass)) writer.AddAttribute(HtmlTextWriterAttribute.Class, BackgroundCssClass);
            writer.AddAttribute(HtmlTextWriterAttribute.Style, "display:" + (_show ? "block" : "none") +
                ";position:fixed;left:0;top:0;width:100%;height:100%;z-index:10000" +
                (string.IsNullOrEmpty(BackgroundCssClass) ? ";background-color:rgba(0,0,0,0.5)" : ""));
            writer.RenderBeginTag(HtmlTextWriterTag.Div);
            writer.RenderEndTag();
        }
    }

    public class AjaxFileUploadEventArgs : EventArgs
    {
        public AjaxFileUploadEventArgs(string fileName) { FileName = fileName; }

        /// <summary>The uploaded file's name as the browser sent it, without its folder.</summary>
        public string FileName { get; private set; }
    }

    /// <summary>
    /// File upload: renders a file input and an Upload button; on a postback that carries files for it,
    /// raises UploadComplete once per file, and SaveAs in the handler writes the file being reported.
    /// </summary>
    public class AjaxFileUpload : WebControl, IPostBackDataHandler
    {
        private readonly List<HttpPostedFile> _received = new List<HttpPostedFile>();
        private HttpPostedFile _current;

        public AjaxFileUpload() : base(HtmlTextWriterTag.Div) { }

        public event EventHandler<AjaxFileUploadEventArgs> UploadComplete;

        /// <summary>Comma-separated extensions (without dots) that are accepted; empty accepts any.</summary>
        public string AllowedFileTypes { get; set; }
        public int MaximumNumberOfFiles { get; set; } = 10;
        public string ThrobberID { get; set; }

        /// <summary>Writes the file UploadComplete is reporting (or, outside the handler, the last one received).</summary>
        public void SaveAs(string fileName)
        {
            HttpPostedFile file = _current ?? (_received.Count > 0 ? _received[_received.Count - 1] : null);
            if (file == null) throw new InvalidOperationException("No file has been uploaded.");
            string dir = Path.GetDirectoryName(fileName);
            if (!string.IsNullOrEmpty(dir)) Directory.CreateDirectory(dir);
            file.SaveAs(fileName);
        }

        protected override void OnPreRender(EventArgs e)
        {
            base.OnPreRender(e);
            if (Page == null) return;
            Page.RegisterRequiresPostBack(this);
            if (Page.Form != null) Page.Form.Enctype = "multipart/form-data";
            // A file only travels with a full postback, never an UpdatePanel's partial one.
            ScriptManager.GetCurrent(Page)?.RegisterPostBackControl(this);
        }

        protected override void RenderContents(HtmlTextWriter writer)
        {
            writer.AddAttribute(HtmlTextWriterAttribute.Type, "file");
            writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID);
            writer.AddAttribute(HtmlTextWriterAttribute.Id, ClientID + "_Html5InputFile");
            if (MaximumNumberOfFiles != 1) writer.AddAttribute("multiple", "multiple");
            if (!string.IsNullOrEmpty(AllowedFileTypes))
                writer.AddAttribute("accept", "." + string.Join(",.", AllowedFileTypes.Split(new[] { ',', ';', ' ' }, StringSplitOptions.RemoveEmptyEntries)));
            if (!IsEnabled) writer.AddAttribute(HtmlTextWriterAttribute.Disabled, "disabled");
            writer.RenderBeginTag(HtmlTextWriterTag.Input);
            writer.RenderEndTag();
            writer.AddAttribute(HtmlTextWriterAttribute.Type, "submit");
            writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID + "$UploadButton");
            writer.AddAttribute(HtmlTextWriterAttribute.Value, "Upload");
            if (!IsEnabled) writer.AddAttribute(HtmlTextWriterAttribute.Disabled, "disabled");
            writer.RenderBeginTag(HtmlTextWriterTag.Input);
            writer.RenderEndTag();
        }

        bool IPostBackDataHandler.LoadPostData(string postDataKey, System.Collections.Specialized.NameValueCollection postCollection)
        {
            _received.Clear();
            if (!IsEnabled || Page?.Request == null) return false;
            HttpFileCollection files = Page.Request.Files;
            int taken = 0;
            for (int i = 0; i < files.Count; i++)
            {
                HttpPostedFile f = files[i];
                if (files.GetKey(i) != UniqueID || f == null || string.IsNullOrEmpty(f.FileName)) continue;
                if (!IsAllowed(f.FileName) || (MaximumNumberOfFiles > 0 && taken >= MaximumNumberOfFiles)) continue;
                _received.Add(f);
                taken++;
            }
            return _received.Count > 0;
        }

        void IPostBackDataHandler.RaisePostDataChangedEvent()
        {
            foreach (HttpPostedFile f in _received)
            {
                _current = f;
                try { UploadComplete?.Invoke(this, new AjaxFileUploadEventArgs(Path.GetFileName(f.FileName.Replace('\\', '/')))); }
                finally { _current = null; }
            }
        }

        private bool IsAllowed(string fileName)
        {
            if (string.IsNullOrWhiteSpace(AllowedFileTypes)) return true;
            string ext = Path.GetExtension(fileName).TrimStart('.');
            foreach (string t in AllowedFileTypes.Split(new[] { ',', ';', ' ' }, StringSplitOptions.RemoveEmptyEntries))
                if (string.Equals(t.Trim().TrimStart('.'), ext, StringComparison.OrdinalIgnoreCase)) return true;
            return false;
        }
    }

    public class LineChartSeries
    {
        public string Name { get; set; }
        public decimal[] Data { get; set; }
        public string LineColor { get; set; }
    }

    /// <summary>A line chart over categories, drawn as inline SVG.</summary>
    [ParseChildren(true), PersistChildren(false)]
    public class LineChart : WebControl
    {
        private readonly List<LineChartSeries> _series = new List<LineChartSeries>();

        public LineChart() : base(HtmlTextWriterTag.Div) { }

        public string ChartTitle { get; set; }
        public string ChartWidth { get; set; } = "300";
        public string ChartHeight { get; set; } = "300";
        /// <summary>Comma-separated category names for the X axis.</summary>
        public string CategoriesAxis { get; set; }

        [PersistenceMode(PersistenceMode.InnerProperty)]
        public List<LineChartSeries> Series => _series;

        protected override void RenderContents(HtmlTextWriter writer)
        {
            var inv = CultureInfo.InvariantCulture;
            double w = ParseSize(ChartWidth, 300), h = ParseSize(ChartHeight, 300);
            string[] cats = (CategoriesAxis ?? "").Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
            int n = cats.Length;
            decimal min = 0, max = 0;
            foreach (var s in _series)
                if (s.Data != null)
                    foreach (decimal d in s.Data) { min = Math.Min(min, d); max = Math.Max(max, d); n = Math.Max(n, s.Data.Length); }
            if (max == min) max = min + 1;
            double left = 40, top = string.IsNullOrEmpty(ChartTitle) ? 10 : 30, right = w - 10, bottom = h - 30;
            Func<int, double> X = i => n <= 1 ? (left + right) / 2 : left + (right - left) * i / (n - 1);
            Func<decimal, double> Y = v => bottom - (bottom - top) * (double)((v - min) / (max - min));
            var sb = new StringBuilder();
            sb.AppendFormat(inv, "<svg xmlns=\"http://www.w3.org/2000/svg\" width=\"{0}\" height=\"{1}\" font-family=\"sans-serif\" font-size=\"11\">", w, h);
            if (!string.IsNullOrEmpty(ChartTitle))
                sb.AppendFormat(inv, "<text x=\"{0}\" y=\"18\" text-anchor=\"middle\" font-size=\"13\">{1}</text>", w / 2, HttpUtility.HtmlEncode(ChartTitle));
            sb.AppendFormat(inv, "<path d=\"M{0} {1}V{2}H{3}\" stroke=\"#000\" fill=\"none\"/>", left, top, bottom, right);
            sb.AppendFormat(inv, "<text x=\"{0}\" y=\"{1}\" text-anchor=\"end\">{2}</text>", left - 4, top + 4, max);
            sb.AppendFormat(inv, "<text x=\"{0}\" y=\"{1}\" text-anchor=\"end\">{2}</text>", left - 4, bottom, min);
            for (int i = 0; i < cats.Length; i++)
                sb.AppendFormat(inv, "<text x=\"{0}\" y=\"{1}\" text-anchor=\"middle\">{2}</text>", X(i), bottom + 15, HttpUtility.HtmlEncode(cats[i].Trim()));
            foreach (var s in _series)
            {
                if (s.Data == null || s.Data.Length == 0) continue;
                var pts = new StringBuilder();
                for (int i = 0; i < s.Data.Length; i++) pts.AppendFormat(inv, "{0:0.#},{1:0.#} ", X(i), Y(s.Data[i]));
                sb.AppendFormat("<polyline points=\"{0}\" fill=\"none\" stroke=\"{1}\" stroke-width=\"2\"><title>{2}</title></polyline>",
                    pts.ToString().TrimEnd(), HttpUtility.HtmlAttributeEncode(string.IsNullOrEmpty(s.LineColor) ? "#4472c4" : s.LineColor),
                    HttpUtility.HtmlEncode(s.Name ?? ""));
            }
            sb.Append("</svg>");
            writer.Write(sb.ToString());
        }

        private static double ParseSize(string s, double fallback)
        {
            return double.TryParse((s ?? "").Replace("px", "").Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, out double v) && v > 0 ? v : fallback;
        }
    }
}

namespace AjaxControlToolkit.HTMLEditor
{
    // The site only imports this namespace (ICDAS_3_0/Data_Log_Analysis/AlarmLog.aspx.cs); a
    // namespace exists in an assembly only through a type declared in it.
    internal static class NamespaceAnchor { }
}
