using System;
using System.Windows;
using System.Windows.Data;

namespace SelriVo.Runtime
{
    /// <summary>
    /// Controles  ou elementos que serão mostrados em determinados valores de campos coletados.
    /// </summary>
    public class SEVisibilityBinding : SEBinding
    {
        private bool inverse;
        /// <summary>
        /// Propriedade que informa se o celemento será escondido caso o campo coletado seja true.
        /// </summary>
        public bool Inverse
        {
            get { return inverse; }
            set { inverse = value; }
        }

        /// <summary>
        /// Construtor padrão
        /// </summary>
        public SEVisibilityBinding()
        {
            // Visibility is forced to OneWay by default, unlike SEBooleanBinding, which keeps the
            // base mode.
            Mode = BindingMode.OneWay;
            RequestedDataType = typeof(System.Boolean).ToString();
        }

        /// <summary>
        /// Cria uma copia de um SEVisibilityBinding.
        /// </summary>
        /// <param name="sourcebinding"></param>
        /// <returns></returns>
        internal static SEVisibilityBinding Clone(SEVisibilityBinding sourcebinding)
        {
            // Mode is copied from the source, so a clone keeps any mode set after construction
            // rather than falling back to OneWay.
            return new SEVisibilityBinding()
            {
                ItemID = sourcebinding.ItemID,
                Server = sourcebinding.Server,
                RequestedDataType = sourcebinding.RequestedDataType,
                Mode = sourcebinding.Mode,
                Path = new PropertyPath("Value"),
                Inverse = sourcebinding.Inverse
            };
        }

        /// <summary>
        /// Obtem um texto com os atributos e seus valores.
        /// </summary>
        /// <returns></returns>
        protected override string GetAttribrutes()
        {
            string s = base.GetAttribrutes();
            // Only a true Inverse is written out; false is the default and is omitted, and no
            // separator is added before the text.
            s += this.Inverse ? "Inverse=\"True\"" : "";
            return s;
        }
    }
}
