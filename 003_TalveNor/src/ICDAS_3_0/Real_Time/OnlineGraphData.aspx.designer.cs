namespace TalveNor.ICDAS_3_0.Real_Time
{
    public partial class OnlineGraphData
    {
    }
}
