// Stand-in for PeldedorLegacy.Dorsara (outside library, not served by any registry): the task
// priorities, with the values of ZabutLegacy.Calcara.TASK_PRIORITY that the core queues by.
namespace PeldedorLegacy.Dorsara
{
    public enum TASK_PRIORITY
    {
        TSP_NORMAL = 50
    }
}
