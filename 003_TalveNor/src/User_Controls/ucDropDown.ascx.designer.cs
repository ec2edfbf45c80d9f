namespace TalveNor.User_Controls
{
    public partial class ucDropDown
    {
        protected global::System.Web.UI.WebControls.DropDownList ddl;
    }
}
