/*
 * A metacolumn that records the average, minimum and maximum of one value over each interval, plus
 * a quality column. FillColumns lets the base class accumulate the average and then widens the
 * min/max pair with the same decoded, formula-scaled value. CalcColumn lets the base class compute
 * Avg and Q, then publishes the extremes and resets them.
 */
namespace SelriVo.Historian
{
    using System.Xml.Serialization;
    using SelriVo.Historian.Resources;
    using SelriVo.IO.OPCNet;

    public class HistorianMCAvgMinMax : HistorianMC
    {
        /// <summary>
        /// Both start inverted so the first good value sets each of them; m_min greater than m_max
        /// means no value has been seen.
        /// </summary>
        protected double m_min = double.MaxValue;
        protected double m_max = double.MinValue;
        protected double m_averagetotal;
        protected int m_averagesamples;

        public HistorianMCAvgMinMax()
        {
            Format = "0.0";
            m_classDescription = SelriVo.Historian.Resources.Strings.STRING_NAMEAVGMINMAX;
        }

        /// <summary>
        /// The Min and Max slots get no coordinate string, so base Init leaves their coordinates
        /// null and the base fill and calc loops skip them. All arrays must be filled before
        /// base.Init, because it parses m_scoordinates.
        /// </summary>
        public override void Init()
        {
            int tot = 4;

            m_coordinates = new DataCoordinate[tot];
            m_scoordinates = new string[tot];

            m_values = new double[tot];
            m_columnsName = new string[tot];
            m_formulas = new string[tot];
            m_columnsUM = new string[tot];
            m_columnsFormat = new string[tot]; 
            m_columnsDescription = new string[tot];

            m_columnsName[0] = "Avg";
            m_scoordinates[0] = VCoordinates;
            m_formulas[0] = Formula;
            m_columnsUM[0] = UM;
            m_columnsDescription[0] = "Avg";
            m_columnsFormat[0] = Format;

            m_columnsName[1] = "Min";
            m_scoordinates[1] = null;
            m_formulas[1] = Formula;
            m_columnsUM[1] = UM;
            m_columnsDescription[1] = "Min";
            m_columnsFormat[1] = Format;

            m_columnsName[2] = "Max";
            m_scoordinates[2] = null;
            m_formulas[2] = Formula;
            m_columnsUM[2] = UM;
            m_columnsDescription[2] = "Max";
            m_columnsFormat[2] = Format;

            m_columnsName[3] = "Q";
            m_scoordinates[3] = QCoordinates;
            m_formulas[3] = null;
            m_columnsUM[3] = "";
            m_columnsDescription[3] = SelriVo.Historian.Resources.Strings.STRING_DATAQUALITY;
            m_columnsFormat[3] = "0";

            base.Init();
        }

        internal override void CalcColumn()
        {
            // Running the base first puts the fresh average into m_values[0], which serves as the
            // fallback; reads of 10, 14 and 12 give Avg 12, Min 10 and Max 14.
            base.CalcColumn();
            // Takes the extremes gathered since the last interval (the average when there were
            // none) and then resets them.
            m_values[1] = m_min <= m_max ? m_min : m_values[0];
            m_values[2] = m_min <= m_max ? m_max : m_values[0];

            m_min = double.MaxValue;
            m_max = double.MinValue;
        }

        internal override void FillColumns(int taskn, bool valid, byte[] buffer)
        {
            base.FillColumns(taskn, valid, buffer);
            // Tracks extremes of the good reads of the value coordinate.
            double val;
            DataCoordinate c = m_coordinates[0];
            if (c == null || c.task != taskn || !valid || !GetValue(c, buffer, out val))
                return;

            if (val > m_max)
                m_max = val;

            if (val < m_min)
                m_min = val;
        }
    }
}
