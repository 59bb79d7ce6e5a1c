namespace LorleLor.Collections
{
    using System.Collections;

    /// <summary>
    /// A Hashtable that keeps every value added under a key, in the order added.
    /// </summary>
    public class MultiHashTable : Hashtable
    {
        public override void Add(object key, object value)
        {
            if (ContainsKey(key))
                this[key].Add(value);
            else
                base.Add(key, new ArrayList { value });
        }

        public new ArrayList this[object key]
        {
            get { return (ArrayList)base[key]; }
        }
    }
}
