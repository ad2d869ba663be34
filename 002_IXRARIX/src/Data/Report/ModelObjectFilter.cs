
/*
 * Which objects a report shows: all, selected, or name matches; unnamed types lack matching.
 */
namespace IXRARIX.Data.Report
{
    public enum ModelObjectFilter
    {        
        ShowAll,        
        ShowSelected,        
        ShowNameMatch,        
    }    

    public enum UnnamedObjectFilter
    {
        ShowAll,
        ShowSelected,
    }

}
