using System.Windows;
using System.Windows.Controls;
using System.Windows.Ink;
using System.Windows.Media.Animation;


namespace SelriVo.Runtime.Controls
{
    public partial class Light : UserControl
    {
        /// <summary>
        /// The default is false, so a new Light reads as off; the lamp images follow only once the
        /// callback runs.
        /// </summary>
        public static readonly DependencyProperty IsOnProperty =
        DependencyProperty.Register("IsOn", typeof(bool), typeof(Light), new PropertyMetadata(false, OnIsOnChanged));

        void Init()
        {
           
        }

        /// <summary>
        /// Restituisce o imposta il testo da visualizzare nel caso la lampadina sia accesa.
        /// </summary>
        public string ONText
        {
            // The text is stored straight in the label and is not a dependency property, so it
            // cannot be a binding target.
            get
            {
                return lblON.Text;
            }
            set
            {
                lblON.Text = value;
            }
        }

        /// <summary>
        /// Restituisce o imposta il testo da visualizzare nel caso la lampadina sia spenta.
        /// </summary>
        public string OFFText
        {
            get
            {
                return lblOFF.Text;
            }
            set
            {
                lblOFF.Text = value;
            }
        }

        /// <summary>
        /// Restituisce o imposta se la lampadina è accesa. Questa proprietà può essere utilizzato in binding.
        /// </summary>
        public bool IsOn
        {
            get { return (bool)GetValue(IsOnProperty); }
            set { SetValue(IsOnProperty, value); }
        }


        /// <summary>
        /// Gestisce l'evento cambiamentoStato della lampadina
        /// </summary>
        public static void OnIsOnChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            // This callback runs only when the value actually changes, so setting false on a new
            // control does not call it and the lamps keep the visibility they were given in XAML.
            Light v = (Light)d;

            if (v.IsOn)
            {
                v.lampON.Visibility = Visibility.Visible;
                v.lampOFF.Visibility = Visibility.Collapsed;
            }
            else
            {
                v.lampON.Visibility = Visibility.Collapsed;
                v.lampOFF.Visibility = Visibility.Visible;
            }
        }

        /// <summary>
        /// Inizializza la classe
        /// </summary>
        public Light()
        {
            InitializeComponent();
            Init();
        }
    }
}
