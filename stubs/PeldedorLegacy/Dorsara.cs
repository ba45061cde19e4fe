// Stand-in for PeldedorLegacy.Dorsara (outside library, not served by any registry): the task
// priorities, with the same values as ZabutLegacy.Calcara.TASK_PRIORITY that the core queues by.
namespace PeldedorLegacy.Dorsara
{
    public enum TASK_PRIORITY
    {
        TSP_NORMAL = ZabutLegacy.Calcara.TASK_PRIORITY.TSP_NORMAL
    }
}
