namespace BrasaRen.Administration
{
    public partial class Currency
    {
        protected global::System.Web.UI.ScriptManager ScriptManager1;

        protected global::System.Web.UI.UpdatePanel upnlwzMain;

        protected global::System.Web.UI.WebControls.HiddenField hdnRecordId;

        protected global::System.Web.UI.WebControls.HiddenField hdnRecordIds;

        protected global::System.Web.UI.WebControls.HiddenField hdnRowIndex;

        protected global::System.Web.UI.WebControls.Label lblFormTitle;

        protected global::System.Web.UI.HtmlControls.HtmlAnchor aStep1;

        protected global::System.Web.UI.HtmlControls.HtmlAnchor aStep2;

        protected global::TalveNor.User_Controls.ucToolBar ucToolBar;

        protected global::System.Web.UI.WebControls.Wizard wzMain;

        protected global::System.Web.UI.WebControls.WizardStep Step0;

        protected global::TalveNor.User_Controls.ucSearchGrid ucSearchGrid;

        protected global::System.Web.UI.WebControls.WizardStep Step1;

        protected global::System.Web.UI.WebControls.TextBox txtCurrencyName;

        protected global::System.Web.UI.WebControls.TextBox txtCurrencyCode;

        protected global::System.Web.UI.WebControls.TextBox txtCurrencySub;

        protected global::System.Web.UI.WebControls.RadioButtonList optBaseCurrency;

        protected global::System.Web.UI.WebControls.TextBox txtCurrencyValue;

        protected global::System.Web.UI.WebControls.DropDownList cmbConversionFactor;

        protected global::System.Web.UI.WebControls.RadioButtonList optRecordStatus;

        protected global::System.Web.UI.WebControls.Label lblLastModication;
    }
}
