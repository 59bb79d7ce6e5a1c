/*
 * Bundles the data of one asynchronous write: a group handle, item server handles, item values and
 * its WriteCompletedEventArgs.
 */
#region using_directives

using System.Windows;

#endregion

namespace SelriVo.Runtime.ScadaServices
{
    public class AsyncWriteObject
    {
        public int grouphandle;

        public int[] ItemServerHandles;

        public object[] ItemValues;

        public WriteCompletedEventArgs args;
    }
}
