/*
 * Carries per-track labels, formula, format, units and pin type, which UIDataLoggerGraph uses in
 * place of the structure's atom data when given. New instances default to formula Me/100 and type
 * Int.
 */
using System;
using RalroVio.Controls;

namespace PLCSketch.UI
{
    public class TrackDescriptor
    {
        #region variabili

        public string Name;
        public string Remark;
        public string Formula;
        public string Format;
        public string EU;
        public Pin.Types Type;

        #endregion

        #region costruttore

        public TrackDescriptor()
        {
            this.Name = "";
            this.Remark = "";
            this.Formula = "Me/100";
            this.Format = "";
            this.EU = "";
            this.Type = Pin.Types.Int;
        }

        #endregion
    }
}
