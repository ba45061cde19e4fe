// Stand-in for ZabutLegacy.Adranon (outside library, not served by any registry): binary
// serialization helpers and an ordered dictionary.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Runtime.Serialization.Formatters.Binary;

namespace ZabutLegacy.Adranon
{
    public static class BinSerializeEx
    {
        public static byte[] ObjectToBytes(object obj)
        {
            if (obj == null) return null;
            using (var ms = new MemoryStream()) { new BinaryFormatter().Serialize(ms, obj); return ms.ToArray(); }
        }

        public static object BytesToObject(this byte[] bytes)
        {
            if (bytes == null) return null;
            using (var ms = new MemoryStream(bytes)) return new BinaryFormatter().Deserialize(ms);
        }

        /// <summary>Deep copy of a serializable object.</summary>
        public static object ObjectCopy(object obj) { return BytesToObject(ObjectToBytes(obj)); }

        public static void ObjectSaveToFile(object obj, string fileName) { File.WriteAllBytes(fileName, ObjectToBytes(obj)); }

        public static void ObjectReadFromFile(ref object obj, string fileName) { obj = BytesToObject(File.ReadAllBytes(fileName)); }
    }

    /// <summary>Dictionary that keeps insertion order; a missing key reads as default.</summary>
    [Serializable]
    public class KeyedList<K, V> : IEnumerable<KeyValuePair<K, V>>
    {
        private readonly List<KeyValuePair<K, V>> _items = new List<KeyValuePair<K, V>>();

        private int IndexOf(K key) { return _items.FindIndex(p => Equals(p.Key, key)); }

        public V this[K key]
        {
            get { int i = IndexOf(key); return i < 0 ? default(V) : _items[i].Value; }
            set { int i = IndexOf(key); if (i < 0) _items.Add(new KeyValuePair<K, V>(key, value)); else _items[i] = new KeyValuePair<K, V>(key, value); }
        }
        public KeyValuePair<K, V> this[int index] { get { return _items[index]; } }

        public int Count { get { return _items.Count; } }
        public IEnumerable<K> Keys { get { foreach (var p in _items) yield return p.Key; } }
        public IEnumerable<V> Values { get { foreach (var p in _items) yield return p.Value; } }
        public void Add(K key, V value) { if (IndexOf(key) >= 0) throw new ArgumentException("Duplicate key"); _items.Add(new KeyValuePair<K, V>(key, value)); }
        public bool ContainsKey(K key) { return IndexOf(key) >= 0; }
        public bool Remove(K key) { int i = IndexOf(key); if (i < 0) return false; _items.RemoveAt(i); return true; }
        public void RemoveAt(int index) { _items.RemoveAt(index); }
        public void Clear() { _items.Clear(); }
        public IEnumerator<KeyValuePair<K, V>> GetEnumerator() { return _items.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }
}
