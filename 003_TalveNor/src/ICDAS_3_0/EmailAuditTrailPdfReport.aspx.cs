using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;

namespace TalveNor.ICDAS_3_0
{
    /// <summary>
    /// The e-mail audit trail: SmsAuditTrailPdfReport on the e-mail log (EmailLog_Rpt), with the report
    /// builder's EMAT filter handed to the SMSAT keys that page reads (message and status as its own),
    /// and the subject and To address as the procedure's own parameters.
    /// </summary>
    public class EmailAuditTrailPdfReport : SmsAuditTrailPdfReport
    {
        protected override string ReportProcedure { get { return "EmailLog_Rpt"; } }

        protected override IEnumerable<SqlParameter> ReportParameters
        {
            get
            {
                GeneralFunction objGeneralFunction = new GeneralFunction();
                yield return objGeneralFunction.GetSqlParameter("@EmailSubject", Convert.ToString(Session["EMATEmailSubject"]), SqlDbType.VarChar, 4000, ParameterDirection.Input);
                yield return objGeneralFunction.GetSqlParameter("@EmailToAddress", Convert.ToString(Session["EMATEmailToAddress"]), SqlDbType.VarChar, 4000, ParameterDirection.Input);
            }
        }

        protected override void OnLoad(EventArgs e)
        {
            foreach (string key in Session.Keys.Cast<string>().Where(k => k.StartsWith("EMAT") && !k.Contains("SMS")).ToList())
                Session["SMSAT" + key.Substring(4).Replace("Email", "SMS")] = Session[key];
            base.OnLoad(e);
        }
    }
}
