/*
 * The simplest metacolumn: one Avg column holding the interval mean of VCoordinates scaled by
 * Formula, and one Q column driven by QCoordinates. All filling and calculation is inherited from
 * HistorianMC.
 */
namespace SelriVo.Historian
{
    using SelriVo.Historian.Resources;
    using SelriVo.IO.OPCNet;

    public class HistorianMCSingleValue : HistorianMC
    {
        protected double m_averagetotal;
        protected int m_averagesamples;

        public HistorianMCSingleValue()
        {
            m_classDescription = SelriVo.Historian.Resources.Strings.STRING_NAMESIMPLEMC;
        }

        public override void Init()
        {
            // Two columns; the quality column has to stay last, because the base class treats the
            // final index as quality.
            int tot = 2;

            m_coordinates = new DataCoordinate[tot];
            m_scoordinates = new string[tot];

            m_values = new double[tot];
            m_columnsName = new string[tot];
            m_columnsUM = new string[tot];
            m_formulas = new string[tot];
            m_columnsDescription = new string[tot];
            m_columnsFormat = new string[tot];

            m_columnsName[0] = "Avg";
            m_scoordinates[0] = VCoordinates;
            m_formulas[0] = Formula;
            m_columnsUM[0] = UM;
            m_columnsDescription[0] = "";
            m_columnsFormat[0] = Format;

            m_columnsName[1] = "Q";
            m_scoordinates[1] = QCoordinates;
            m_formulas[1] = null;
            m_columnsUM[1] = "";
            m_columnsDescription[1] = SelriVo.Historian.Resources.Strings.STRING_DATAQUALITY;
            m_columnsFormat[1] = "0";

            base.Init();
        }
    }
}
