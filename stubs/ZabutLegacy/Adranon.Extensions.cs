// Stand-in for ZabutLegacy.Adranon (outside library, not served by any registry): the binary
// serialization helpers of BinSerializeEx, callable as extension methods.
namespace ZabutLegacy.Adranon
{
    public static class BinSerializeExtensions
    {
        public static byte[] ObjectToBytes(this object obj) { return BinSerializeEx.ObjectToBytes(obj); }

        public static object BytesToObject(this byte[] bytes) { return BinSerializeEx.BytesToObject(bytes); }
    }
}
