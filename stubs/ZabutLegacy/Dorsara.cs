// Stand-in for ZabutLegacy.Dorsara (outside library): the same worker thread and event invocation
// as ZabutLegacy.Calcara, reachable under this namespace too.
namespace ZabutLegacy.Dorsara
{
    public class ContinuusThread : Calcara.ContinuusThread
    {
        public ContinuusThread(string name) : base(name) { }
    }

    public class InvocationHelper<TDelegate> : Calcara.InvocationHelper<TDelegate> where TDelegate : class { }
}
