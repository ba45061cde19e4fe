// Stand-in for PeldedorLegacy.ILogonHandler (outside library): the three logon levels a window
// reports to whoever opened it.
namespace PeldedorLegacy
{
    public interface ILogonHandler
    {
        bool IsManufacturerLogon { get; set; }
        bool IsMaintenanceLogon { get; set; }
        bool IsUserLogon { get; set; }
    }
}
