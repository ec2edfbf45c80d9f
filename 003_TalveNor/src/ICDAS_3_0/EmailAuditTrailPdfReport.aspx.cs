using System;
using System.Linq;

namespace TalveNor.ICDAS_3_0
{
    /// <summary>
    /// The e-mail audit trail: SmsAuditTrailPdfReport on the e-mail log (EmailLog_Rpt), with the report
    /// builder's EMAT filter handed to the SMSAT keys that page reads (message and status as its own).
    /// </summary>
    public class EmailAuditTrailPdfReport : SmsAuditTrailPdfReport
    {
        protected override string ReportProcedure { get { return "EmailLog_Rpt"; } }

        protected override void OnLoad(EventArgs e)
        {
            foreach (string key in Session.Keys.Cast<string>().Where(k => k.StartsWith("EMAT") && !k.Contains("SMS")).ToList())
                Session["SMSAT" + key.Substring(4).Replace("Email", "SMS")] = Session[key];
            base.OnLoad(e);
        }
    }
}
