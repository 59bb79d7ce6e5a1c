using System;
using System.Windows;

namespace SelriVo.Runtime
{
    /// <summary>
    /// Coleta de um valor booleano.
    /// </summary>
    public class SEBooleanBinding : SEBinding
    {
        private bool inverse;
        /// <summary>
        /// Propriedade que informa se a leitura do valor do campo será invertida.
        /// </summary>
        public bool Inverse
        {
            get { return inverse; }
            set { inverse = value; }
        }

        /// <summary>
        /// Construtor padrão.
        /// </summary>
        public SEBooleanBinding()
        {
            // The type name requested is the full name "System.Boolean".
            RequestedDataType = typeof(System.Boolean).ToString();
            Inverse = false;
        }

        /// <summary>
        /// Cria uma copia de um SEBooleanBinding.
        /// </summary>
        /// <param name="sourcebinding"></param>
        /// <returns></returns>
        internal static SEBooleanBinding Clone(SEBooleanBinding sourcebinding)
        {
            // Path is always reset to "Value" instead of copied, so the clone binds to the Value
            // property whatever the source's path was.
            return new SEBooleanBinding()
            {
                ItemID = sourcebinding.ItemID,
                Server = sourcebinding.Server,
                Mode = sourcebinding.Mode,
                RequestedDataType = sourcebinding.RequestedDataType,
                Path = new PropertyPath("Value"),
                Inverse = sourcebinding.Inverse
            };
        }

        /// <summary>
        /// Obtem um texto com os atributos e seus valores desse PropertyBinding.
        /// </summary>
        /// <returns></returns>
        protected override string GetAttribrutes()
        {
            string s = base.GetAttribrutes();
            // The attribute is appended with no leading space, so the text from the base call must
            // already end with a separator; when Inverse is false nothing is added.
            s += this.Inverse ? "Inverse=\"True\"" : "";
            return s;
        }
    }
}
