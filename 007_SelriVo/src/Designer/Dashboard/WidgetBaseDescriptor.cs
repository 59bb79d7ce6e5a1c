/*
 * A dashboard widget's settings for XML serialization and WPF data binding: title, grid span,
 * title visibility, size strings, statistic times and background colour. The background is kept as
 * one brush, written to XML as a hex string through Background and bound as a brush through
 * BackgroundColor. Changes to Title, Colspan, Rowspan, ShowTitle and BackgroundColor raise
 * PropertyChanged. CreateUI turns the settings into a widget control.
 */
using System;
using System.ComponentModel;
using System.Windows.Media;
using System.Windows;
using System.Xml.Serialization;

namespace SelriVo.Designer.Dashboard
{
    public class WidgetBaseDescriptor : INotifyPropertyChanged
    {
        private string m_title;
        [XmlIgnore]
        public string Name; 
        /// <summary>
        /// Setting the title raises a change notification.
        /// </summary>
        [XmlAttribute]
        public string Title { 
            get {
                return m_title;
            }
            set
            {
                m_title=value;
                OnPropertyChanged("Title");
            }
        }
        [XmlAttribute]
        public string DBStatisticTime { get; set; }
        [XmlAttribute]
        public string DBStartTime { get; set; }
        [XmlAttribute]
        public bool DBStatisticSetExt { get; set; }
 
        
        private int m_colspan;
        /// <summary>
        /// Any int is stored as given; the constructor sets 1.
        /// </summary>
        [XmlAttribute]
        public int Colspan { 
            get{
                return m_colspan;
            }
            set{
                m_colspan=value;
                OnPropertyChanged("Colspan");
            }
        }
        private int m_rowspan;
        [XmlAttribute]
        public int Rowspan { 
            get{
                return m_rowspan;
            }
            set{
                m_rowspan=value;
                OnPropertyChanged("Rowspan");
            }
        }
        private bool m_showtitle;
        [XmlAttribute]
        public bool ShowTitle { 
            get{
                return m_showtitle;
            }
            set{
                m_showtitle=value;
                OnPropertyChanged("ShowTitle");
            }
        }
        [XmlAttribute]
        public string Width { get; set; }
        [XmlAttribute]
        public string Height { get; set; }
        /// <summary>
        /// Backing brush shared by Background and BackgroundColor, so changing one changes what the
        /// other reads.
        /// </summary>
        private SolidColorBrush m_background;
        [XmlAttribute]
        public string Background { 
            get{
                // Color.ToString gives "#AARRGGBB", nine characters, which GetColor's
                // nine-character branch reads back when the XML is loaded.
                return m_background.Color.ToString();
            }
            set{
                // Parses the hex string through GetColor.
                m_background=GetColor(value);
            }
        }
        
        [XmlIgnore]
        public SolidColorBrush BackgroundColor
        {
            get
            {
                return m_background;
            }
            set
            {
                m_background = value;
                OnPropertyChanged("BackgroundColor");
            }
        }
        
        
        /// <summary>
        /// Derived from ShowTitle only, so it is not stored in XML.
        /// </summary>
        [XmlIgnore]
        public Visibility ShowTitleVisibility
        {
            get
            {
                if (ShowTitle == false)
                    return Visibility.Collapsed;
                return Visibility.Visible;
            }
            // Assignments are discarded; the value always follows ShowTitle.
            set
            {
            }
     
        }
        
        public event PropertyChangedEventHandler PropertyChanged;
        
        /// <summary>
        /// Update UI
        /// </summary>
        public void OnPropertyChanged(string property)
        {
            // The check skips raising the event while nothing is subscribed, as during
            // construction.
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs(property));
        }
        
        public WidgetBaseDescriptor()
        {
            this.Name="Widget";
            this.Colspan=1;
            this.Rowspan=1;
            this.ShowTitle=true;
            this.Title="ABC";
            this.DBStartTime="";
            this.DBStatisticTime="1D";
            this.DBStatisticSetExt=false;
            // Assigned to the field directly, so Background has a brush to read before any colour
            // is set.
            m_background=new SolidColorBrush(Colors.White);
        }
        
        /// <summary>
        /// The widget control that shows this descriptor on the dashboard canvas.
        /// </summary>
        internal virtual UIWidgetBase CreateUI()
        {
            // The base class returns a placeholder widget; subclasses override this to build their
            // own control.
            return new UIWidgetDummy(this);
        }

        protected SolidColorBrush GetColor(string value)
        {
            // Strings that are neither 7 nor 9 characters long keep these defaults and give opaque
            // black.
            byte alphachannel=255;
            byte redchannel=0;
            byte greenchannel=0;
            byte bluechannel=0;
            // Eight hex digits after one leading character: "#80FF0000" gives alpha 128, red 255,
            // green 0, blue 0. Digits that are not hex make Convert.ToByte throw.
            if (value.Length==9)
            {
                alphachannel=Convert.ToByte(value.Substring(value.Length-8,2),16);
                redchannel=Convert.ToByte(value.Substring(value.Length-6,2),16);
                greenchannel=Convert.ToByte(value.Substring(value.Length-4,2),16);
                bluechannel=Convert.ToByte(value.Substring(value.Length-2,2),16);
            }
            // Six hex digits, alpha forced to 255: "#00FF00" gives 255, 0, 255, 0.
            if (value.Length==7)
            {
                alphachannel=255;
                redchannel=Convert.ToByte(value.Substring(value.Length-6,2),16);
                greenchannel=Convert.ToByte(value.Substring(value.Length-4,2),16);
                bluechannel=Convert.ToByte(value.Substring(value.Length-2,2),16);
            }
            
            return new SolidColorBrush(
                Color.FromArgb(alphachannel,redchannel,greenchannel,bluechannel)
            );
            
        }
    }
}
