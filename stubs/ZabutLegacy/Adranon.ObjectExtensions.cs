// Stand-in for ZabutLegacy.Adranon (outside library, not served by any registry): ObjectToBytes
// callable as an extension method (x.ObjectToBytes(), as fC308B21 calls it). It lives outside
// BinSerializeEx because an extension of Object among BinSerializeEx's members would bind an
// unqualified ObjectToBytes(x) to Me.ObjectToBytes() in files that import those members
// (DeviceC308B22).
namespace ZabutLegacy.Adranon
{
    public static class ObjectToBytesExtension
    {
        public static byte[] ObjectToBytes(this object obj) { return BinSerializeEx.ObjectToBytes(obj); }
    }
}
