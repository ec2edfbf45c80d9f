/*
 * Plain data holder for one equipment record, where every value, dates and run-hour counts
 * included, is a string behind a property that stores and returns it unchanged, so nothing here
 * parses, validates or converts anything.
 */
using System.Web;

namespace TalveNor
{
    public class EquipmentDetails
    {
        private string _EqName;
        private string _EqDate;
        private string _EqTime;
        private string _EqDesc;
        private string _ComponentName;
        private string _EqSetRunHours;
        private string _EqRunHours;
        #region Properties
        public string ComponentName
        {
            get { return _ComponentName; }
            set { _ComponentName = value; }
        }
        public string RunHours
        {
            get { return _EqRunHours; }
            set { _EqRunHours = value; }
        }
        /// <summary>
        /// SetRunHours and RunHours are separate strings that nothing here compares or turns into
        /// numbers, so any caller doing arithmetic must parse them itself.
        /// </summary>
        public string SetRunHours
        {
            get { return _EqSetRunHours; }
            set { _EqSetRunHours = value; }
        }
        public string EqDesc
        {
            get { return _EqDesc; }
            set { _EqDesc = value; }
        }
        public string EqDate
        {
            get { return _EqDate; }
            set { _EqDate = value; }
        }
        public string EqTime
        {
            get { return _EqTime; }
            set { _EqTime = value; }
        }
        public string EqName
        {
            get { return _EqName; }
            set { _EqName = value; }
        }
        #endregion
    }
}
