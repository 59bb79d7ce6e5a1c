/*
 * Holds an OPC item's descriptive attributes: text, write permission, numeric limits,
 * engineering-unit info and formula strings.
 */
namespace SelriVo.Runtime
{
    public class OPCAttributes
    {
        public string Description;
        public bool ReadOnly;
        public double MinValue;
        public double MaxValue;
        public object[] EUInfo;
        public string Formula;
        public string InvFormula;
        public string Source;
       
        /// <summary>
        /// By default the item is writable, both limits are zero and EUInfo is null.
        /// </summary>
        public OPCAttributes()
        {
             ReadOnly=false;
             MaxValue=0;
             MinValue=0;
             Description="";
             Formula="";
             InvFormula="";
             EUInfo=null;
             Source = "";
           
        }
    }
}
