/*
 * A metacolumn for an energy counter: column 0 holds the counter, column 1 a price and column 2
 * the quality. ChangePrice swaps the price coordinate among three parsed tariff coordinates; it
 * runs at Init and after every FillColumns, so the price follows the clock at the latest read.
 * CalcColumn repeats the base calculation with one difference. Unless PowerCounter is set, the
 * counter column takes the last good reading instead of the interval average, and that reading
 * survives the reset.
 */
namespace SelriVo.Historian
{
    using System;
    using SelriVo.Historian.Resources;
    using SelriVo.IO.OPCNet;

    public class HistorianMCEnergyCounter : HistorianMC
    {
        /// <summary>
        /// NORMAL always uses the F1 price; ITA_3 picks F1, F2 or F3 by weekday and time of day.
        /// </summary>
        public enum PriceType
        {
            NORMAL,
            ITA_3
        }
        protected DataCoordinate m_PriceCoordinatesF1;
        protected DataCoordinate m_PriceCoordinatesF2;
        protected DataCoordinate m_PriceCoordinatesF3;
        /// <summary>
        /// The three price coordinates parsed from the F1 to F3 strings; ChangePrice copies one of
        /// them into m_coordinates[1].
        /// </summary>
        private DataCoordinate m_cf1;
        private DataCoordinate m_cf2;
        private DataCoordinate m_cf3;
        public PriceType PriceCalc { get; set; }
        public string PriceCoordinatesF1 { get; set; }
        public string PriceCoordinatesF2 { get; set; }
        public string PriceCoordinatesF3 { get; set; }
        public string PriceUM { get; set; }
        public string PriceFormat { get; set; }
        public string PriceFormula { get; set; }
        /// <summary>
        /// When false, the counter column reports the last good reading; when true, it reports the
        /// interval average like any other read column.
        /// </summary>
        public bool PowerCounter { get; set; }

        public HistorianMCEnergyCounter()
        {
            m_classDescription = SelriVo.Historian.Resources.Strings.STRING_NAMEENERGY;
            PriceCalc = PriceType.NORMAL;
            PriceUM = "€";
            PriceFormula = "";
            Format = "0.0";
            PriceFormat = "0.000";
            // Each price defaults to a fixed 0.25, parsed with the invariant culture.
            PriceCoordinatesF1 = "CONSTVAL,0.25";
            PriceCoordinatesF2 = "CONSTVAL,0.25";
            PriceCoordinatesF3 = "CONSTVAL,0.25";
            PowerCounter = false;
        }


        /// <summary>
        /// Inizializzazione con formule predefinite
        /// </summary>
        public override void Init()
        {
            int tot = 3;

            m_coordinates = new DataCoordinate[tot];
            m_scoordinates = new string[tot];

            m_values = new double[tot];
            m_columnsName = new string[tot];
            m_formulas = new string[tot];
            m_columnsUM = new string[tot];
            m_columnsFormat = new string[tot];
            m_columnsDescription = new string[tot];

            m_columnsName[0] = "Counter";
            m_scoordinates[0] = VCoordinates;
            m_formulas[0] = Formula;
            m_columnsUM[0] = UM;
            m_columnsDescription[0] = SelriVo.Historian.Resources.Strings.STRING_DATACOUNTER;
            m_columnsFormat[0] = Format;

            m_columnsName[1] = "Price";
            m_scoordinates[1] = PriceCoordinatesF1;
            m_formulas[1] = PriceFormula;
            m_columnsUM[1] = PriceUM;
            m_columnsDescription[1] = SelriVo.Historian.Resources.Strings.STRING_DATAPRICE;
            m_columnsFormat[1] = PriceFormat;

            m_columnsName[2] = "Q";
            m_scoordinates[2] = QCoordinates;
            m_formulas[2] = null;
            m_columnsUM[2] = "";
            m_columnsDescription[2] = SelriVo.Historian.Resources.Strings.STRING_DATAQUALITY;
            m_columnsFormat[2] = "0";
            
            base.Init();


            // base.Init has already built m_coordinates[1] from PriceCoordinatesF1. The three
            // tariff coordinates are parsed separately here so ChangePrice can swap them in
            // without reparsing. PriceFormula is attached only when a price coordinate is a
            // READTASK.
            m_cf1 = GetCoordinate(PriceCoordinatesF1, PriceFormula);
            m_cf2 = GetCoordinate(PriceCoordinatesF2, PriceFormula);
            m_cf3 = GetCoordinate(PriceCoordinatesF3, PriceFormula);

            ChangePrice();
        }

        internal override void CalcColumn()
        {
            DataCoordinate c;
            bool bqualityvalid = true;
            for (int i = 0; i < m_coordinates.Length - 1; i++)
            {
                c = m_coordinates[i];

                if (c != null)
                {
                    if (c.command == "CONSTVAL" || c.command == "VIRTUALMONTH" || c.command == "RANDOMVAL")
                    {
                        double val;
                        if (GetValue(c, null, out val))
                        {
                            m_values[i] = val;
                            c.LastValueGood = val;
                        }
                        else
                        {
                            m_values[i] = 0;
                        }
                    }
                    else
                    {
                        if (!c.LastReadQualityIsGood)
                        {
                            bqualityvalid = false;
                        }

                        if (c.AverageSamples > 0.0)
                        {
                            m_values[i] = c.AverageTotal / c.AverageSamples;
                        }
                        else
                        {
                            m_values[i] = 0;
                        }
                    }
                }
            }

            // The quality column is resolved exactly as in HistorianMC.CalcColumn; only the
            // counter handling below differs.
            c = m_coordinates[m_coordinates.Length - 1];
            if (c != null && c.command != null && c.command == "CONSTVAL")
            {
                if (bqualityvalid)
                {
                    double val;
                    if (GetValue(c, null, out val))
                    {
                        m_values[m_coordinates.Length - 1] = val;
                        c.LastValueGood = val;
                    }
                }
                else
                {
                    m_values[m_coordinates.Length - 1] = 0;
                    c.LastValueGood = 0;
                }
            }
            else if (c != null && c.command == "")
            {
                if (bqualityvalid)
                {
                    m_values[m_coordinates.Length - 1] = 100;
                    c.LastValueGood = 100;
                }
                else
                {
                    m_values[m_coordinates.Length - 1] = 0;
                    c.LastValueGood = 0;
                }
            }
            else if (c != null && (c.command == "READTASK" || c.command == "READTASKBIT"))
            {
                // CalcQuality already stored the device's quality; a bad read still clears it.
                if (!bqualityvalid)
                {
                    m_values[m_coordinates.Length - 1] = 0;
                }
                m_integritytotal = 0;
            }
            else if (m_integritysamples > 0)
            {
                m_values[m_coordinates.Length - 1] = m_integritytotal / m_integritysamples;
                m_integritytotal = 0;
            }
            else
            {
                m_values[m_coordinates.Length - 1] = 100;
            }

            // For a non-power counter, reads of 1000 and then 1004 store 1004, not the average of
            // 1002. If the next interval has no good read, the column repeats 1004, because the
            // reset below skips index 0.
            if (!PowerCounter)
            {
                m_values[0] = m_coordinates[0].LastValueGood;
            }
            m_integritysamples = 0;
            for (int i = 0; i < m_coordinates.Length - 1; i++)
            {
                c = m_coordinates[i];
                if (c != null)
                {
                    c.AverageSamples = 0.0;
                    c.AverageTotal = 0.0;
                    // Only the non-power counter's index 0 keeps its LastValueGood; every other
                    // read coordinate restarts from 0.
                    if (PowerCounter || i != 0)
                    {
                        c.LastValueGood = 0;
                    }
                }
            }
        }

        private void ChangePrice()
        {
            if (PriceCalc == PriceType.NORMAL)
            {
                m_coordinates[1] = m_cf1;
            }
            else if (PriceCalc == PriceType.ITA_3)
            {
                // The bands use local time in minutes since midnight, with inclusive ends.
                // Weekdays 480 to 1140 (08:00 to 19:00) use F1. Otherwise, Monday to Saturday 420
                // to 1380 (07:00 to 23:00) use F2, and everything else, all of Sunday included,
                // uses F3. Wednesday 19:00 gives F1, Wednesday 19:01 and Saturday 10:30 give F2,
                // and Wednesday 23:30 gives F3.
                DateTime d = DateTime.Now;
                if (d.DayOfWeek != DayOfWeek.Saturday && d.DayOfWeek != DayOfWeek.Sunday && ((d.Hour * 60) + d.Minute) >= 8 * 60 && ((d.Hour * 60) + d.Minute) <= (19 * 60))
                {
                    m_coordinates[1] = m_cf1;
                }
                else if (d.DayOfWeek != DayOfWeek.Sunday && ((d.Hour * 60) + d.Minute) >= 7 * 60 && ((d.Hour * 60) + d.Minute) <= (23 * 60))
                {
                    m_coordinates[1] = m_cf2;
                }
                else
                {
                    m_coordinates[1] = m_cf3;
                }
            }
        }

        internal override void FillColumns(int taskn, bool valid, byte[] buffer)
        {
            base.FillColumns(taskn, valid, buffer);
            // Runs after the base fill so that later reads and CalcColumn use the band of the
            // current time.
            ChangePrice();
        }
    }
}
