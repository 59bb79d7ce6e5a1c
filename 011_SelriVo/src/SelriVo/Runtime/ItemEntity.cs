using System.Collections.Generic;
using System.Reflection;
using System.Windows;
using System.ComponentModel;
using SelriVo.IO.OPCNet;
using System.Globalization;
using System;
using LorleLor.Math;

namespace SelriVo.Runtime
{
    /// <summary>
    /// Questa classe rappresenta l'insieme degli item OPC a cui è connesso un oggetto per la lettura di dati in runtime (come i colori, le etichette, i testi, ecc...) di cui ho bisogno per visualizzare un oggetto (o meglio quel specifico stato&nbsp;dell'oggetto).
    /// 
    /// Ogni volta che il valore di uno degli item viene modificato, viene chiamato il metodo ItemChanged(), che si occupa di consolidare tutti i valori letti in quell'istante e passarli all'oggetto visuale.
    /// 
    /// Timestamp: viene controllato il timestamp di ogni item in esame, e poi viene scelto il più vecchio (siamo sicuri di non visualizzare dati più vecchi di quelli avuti).
    /// Sulla qualità invece: se un item non è good, l'oggetto ne assume la qualità; se la qualità non è né good né uncertain, l'oggetto viene visualizzato in trasparenza.
    /// 
    /// </summary>
    public class ItemEntity:INotifyPropertyChanged
    {
        #region Private fields and properties
        
        private System.DateTime m_Timestamp;
        private string RequestedDataType;
        private Quality m_Quality;
        private object m_Value;
        private bool IsFormula;
        private List<OPCItem> m_items;
        #endregion

        #region INotifyPropertyChanged Members

        public event PropertyChangedEventHandler PropertyChanged;
      
        #endregion

        #region Public fields and properties

        public string ItemID;
        public ItemEntity(SEBinding binding, FrameworkElement visual)
        {
            ItemID = binding.ItemID;
            RequestedDataType = binding.RequestedDataType;
            m_items = new List<OPCItem>();
            OPCItem item;
            if (!ItemIDisFormula(ItemID))
            {
                IsFormula = false;
                item = new OPCItem(ItemID, binding.Server, binding.RequestedDataType, this);
                m_items.Add(item);
            }
            else
            {
                IsFormula = true;
                List<string> variables = DoubleParser.GetVariables(ItemID);
                foreach (string variable in variables)
                {
                    // Formula variables are always requested as Double, whatever data type the
                    // binding asked for.
                    item = new OPCItem(variable, binding.Server, "Double", this);
                    m_items.Add(item);
                }

            }
            m_visual = visual;
            
        }

        private bool ItemIDisFormula(string itemID)
        {
            try
            {
                // A string counts as a formula only if splitting on these operators gives two or
                // more tokens and each token is either a bracketed variable or an
                // invariant-culture number; a plain item ID containing a dash alone fails this
                // test unless every part qualifies.
                char[] sep = { '*', '/', '+', '-', '%', '(', ')', '#','|','!' };
                string[] tokens = itemID.Split(sep);
                // No separator found means a single plain item ID.
                if (tokens.Length <= 1)
                    return false;
                double map;
                for (int i = 0; i < tokens.Length; i++)
                {
                    // A token with both brackets is taken as a variable reference.
                    if (tokens[i].Contains("[") && tokens[i].Contains("]"))
                        continue;
                    else
                        if (Double.TryParse(tokens[i], System.Globalization.NumberStyles.Any, CultureInfo.InvariantCulture, out map))
                        continue;
                    else
                        return false;
                }
                return true;
            }
            catch
            {
                return false;
            }
        }
        public List<OPCItem> Items
        {
            get { return m_items; }
            
        }
        /// <summary>
        /// True only when every underlying item reports ItemCreated; an entity with no items counts
        /// as created.
        /// </summary>
        public bool IsCreated()
        {
            bool result = true;
            foreach (OPCItem item in m_items)
            {
                if (!item.ItemCreated)
                {
                    result = false;
                    break;
                }
            }
            return result;
        }
        public object Value 
        { 
            get 
            {
                return m_Value;
            }
            set
            {
                m_Value = value;
                OnPropertyChanged("Value");   
            }
        }
        public Quality Quality 
        {
            get
            {
                return m_Quality;
            }
            set
            {
                m_Quality = value;
                OnPropertyChanged("Quality"); 
            }
        } 
        public System.DateTime Timestamp 
        {
            get
            {
                return m_Timestamp;
            }
            set
            {
                m_Timestamp = value;
                // Raised as "TimeStamp" while the property is named Timestamp, so bindings by
                // property name must use that spelling.
                OnPropertyChanged("TimeStamp"); 
            }
        }

        #endregion


       
 
        protected virtual void OnPropertyChanged(string propName)
        {
            
            // Elements deriving from SelriVo.Icons.IconBase are told of each change by a
            // reflected call to BindingUpdated with the property name, before the normal
            // PropertyChanged event.
            if (m_visual != null && IsIconBase(m_visual.GetType()))
            {
                m_visual.GetType().InvokeMember("BindingUpdated", BindingFlags.InvokeMethod, null, m_visual, new object[] { propName });
            }

            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs(propName));
        }


        /// <summary>
        /// Walks base types by full name; any type chain ends at System.Object, which stops the
        /// recursion.
        /// </summary>
        public static bool IsIconBase(System.Type type)
        {
            if (type.FullName == "SelriVo.Icons.IconBase")
                return true;
            else if (type.FullName == "System.Object")
                return false;
            else
                return IsIconBase(type.BaseType);
        }

        internal void ItemChanged(OPCItem item)
        {
            bool ready = true;
            
            item.Updated = true;
            OPCItem l;
            ready = true;
            foreach (OPCItem i in m_items)
            {
                l = i;
                // Nothing is published until every item has left the waiting-for-initial-data
                // quality.
                if (OPCGroup.QualityIsWaitingForInitialData(l.Quality))
                    ready = false;
            }

            if (ready)
            {
                DoubleParser doubleParser = new DoubleParser();
                Quality quality = Quality.Good;
                // Starting from now and keeping the smallest item timestamp gives the oldest
                // sample, so the shown data is never claimed newer than its stalest input.
                DateTime timestamp = DateTime.Now;
                object value = null;
                foreach (OPCItem item1 in m_items)
                {
                    // For a single item this is its value; for a formula it is only used for the
                    // variable below.
                    value = item1.Value;
                    if (item1.Timestamp < timestamp)
                        timestamp = item1.Timestamp;
                    if (item1.Quality != Quality.Good)
                    {
                        // The last non-good item in list order sets the quality, not the worst
                        // one.
                        quality = item1.Quality;
                    }
                    if (IsFormula)
                    {
                        try
                        {
                            doubleParser.AddVariable(item1.ItemID, Convert.ToDouble(value, System.Globalization.NumberFormatInfo.InvariantInfo));
                        }
                        catch
                        {
                            // A value that cannot be read as a number enters the formula as 0,
                            // while its quality still flags the problem.
                            doubleParser.AddVariable(item1.ItemID, 0);
                        }
                    }
                    item1.Updated = false;
                }
                if (IsFormula)
                {
                    value = doubleParser.Evaluate(ItemID);
                    // A formula bound to a Boolean target maps any nonzero result to true, e.g.
                    // 0.5 gives true and 0 gives false.
                    if (RequestedDataType == "System.Boolean" && value is double)
                    {
                        bool b = (double)value != 0;
                        SetValue(b, quality, timestamp);
                    }
                    else
                        SetValue(value, quality, timestamp);
                }
                else
                    SetValue(value, quality, timestamp);
            }
        }

        void SetValue(object value, Quality quality, DateTime timestamp)
        {
            // Fields are written first so each of the three notifications sees all new values
            // together.
            m_Quality = quality;
            m_Timestamp = timestamp;
            m_Value = value;
            OnPropertyChanged("Value");
            OnPropertyChanged("Quality");
            OnPropertyChanged("TimeStamp");
            if (m_visual != null)
            {
                // Good and uncertain data stay fully visible; any other quality dims the element
                // to 0.2 opacity.
                if (RuntimeHelper.QualityIsGood(quality))
                    m_visual.Opacity = 1;
                else
                    if (RuntimeHelper.QualityIsUncertain(quality))
                        m_visual.Opacity = 1;
                    else
                        m_visual.Opacity = 0.2;
            }
        }
        
        private FrameworkElement m_visual;
    }
}
