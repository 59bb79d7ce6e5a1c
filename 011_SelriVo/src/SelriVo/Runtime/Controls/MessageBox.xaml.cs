using System;
using System.Windows;
using System.Windows.Controls;

namespace SelriVo.Runtime.Controls
{
    public partial class MessageBox : Window
    {
        /// <summary>
        /// Specifica i pulsanti visibili nella finestra
        /// </summary>
        public enum MessageBoxButtons
        {
            /// <summary>
            /// Solo OK
            /// </summary>
            OK,

            /// <summary>
            /// OK - Cancel
            /// </summary>
            OKCancel,
            
            /// <summary>
            /// Yes - No
            /// </summary>
            YesNo
            
        }
    
        /// <summary>
        /// Specifica l'icona da visualizzare
        /// </summary>
        public enum MessageBoxIcons
        {

            /// <summary>
            /// Icona informativa
            /// </summary>
            Info, 
            /// <summary>
            /// Icona di Errore
            /// </summary>
            Error,
            /// <summary>
            /// Icona di Domanda
            /// </summary>
            Question,
            /// <summary>
            /// Icona di Esclamazione
            /// </summary>
            Exclamation,
            // Names the icon dialogs use for the same icons.
            Information = Info,
            Warning = Exclamation
        }

        private MessageBoxButtons m_messageBoxButton;
        
        /// <summary>
        /// Inizializza la classe
        /// </summary>
        public MessageBox()
        { 
            InitializeComponent();
        }

        /// <summary>
        /// Visualizza una finestra di messaggio
        /// </summary>
        /// <param name="text">Il testo del messaggio</param>
        /// <param name="caption">Il titolo della finestra</param>
        /// <param name="messageBoxButton">Specifica i pulsanti visibili</param>
        /// <param name="messageBoxIcon">Specifica l'icona visibile</param>
        public static void Show(string text, string caption, MessageBoxButtons messageBoxButton, MessageBoxIcons messageBoxIcon)
        {
            // The result is not reachable from the caller, so this overload suits only messages
            // needing no answer.
            MessageBox _messagebox = new MessageBox();
            _messagebox.ShowDialog(text, caption, messageBoxButton, messageBoxIcon);
        }

        /// <summary>
        /// Visualizza una finestra di messaggio
        /// </summary>
        /// <param name="text">Il testo del messaggio</param>
        /// <param name="caption">Il titolo della finestra</param>
        /// <param name="messageBoxButton">Specifica i pulsanti visibili</param>
        /// <param name="messageBoxIcon">Specifica l'icona visibile</param>
        public void ShowDialog(string text, string caption, MessageBoxButtons messageBoxButton, MessageBoxIcons messageBoxIcon)
        {
            this.txtMessage.Text = text;
            this.Title = caption;

            this.m_messageBoxButton = messageBoxButton;
            
            // Any other value leaves both buttons as they were from the previous call.
            switch (m_messageBoxButton)
            {
                case MessageBoxButtons.OK :
                    this.btn1.Text = Strings.STRING_OK;
                    this.btn2.Visibility = Visibility.Collapsed;
                    break;
                case MessageBoxButtons.OKCancel:
                    this.btn1.Text = Strings.STRING_OK;
                    this.btn2.Text = Strings.STRING_CANCEL;
                    this.btn2.Visibility = Visibility.Visible;
                    break;
                case MessageBoxButtons.YesNo :
                    this.btn1.Text = Strings.STRING_YES;
                    this.btn2.Text = Strings.STRING_NO;
                    this.btn2.Visibility = Visibility.Visible;
                    break;
            }


            // An unknown icon value leaves the image empty.
            System.Windows.Media.Imaging.BitmapImage _icon = null;

            switch (messageBoxIcon)
            {

                case MessageBoxIcons.Info: 
                    _icon = new System.Windows.Media.Imaging.BitmapImage(new Uri("/SelriVo.Runtime;Component/Images/Info.png", UriKind.Relative));
                    break;
                case MessageBoxIcons.Question: 
                    _icon = new System.Windows.Media.Imaging.BitmapImage(new Uri("/SelriVo.Runtime;Component/Images/Question.png", UriKind.Relative));
                    break;
                case MessageBoxIcons.Error:
                    _icon = new System.Windows.Media.Imaging.BitmapImage(new Uri("/SelriVo.Runtime;Component/Images/Error.png", UriKind.Relative));
                    break;
                case MessageBoxIcons.Exclamation:
                    _icon = new System.Windows.Media.Imaging.BitmapImage(new Uri("/SelriVo.Runtime;Component/Images/Warning.png", UriKind.Relative));
                    break;
            }
            // A WPF window takes a DialogResult only when shown as a dialog, so this waits for a
            // button; the caller learns the answer through Closed and DialogResult.
            imgIcon.Source = _icon;
            this.ShowDialog();
        }

        /// <summary>
        /// Gestisce il click sul Button numero 1
        /// </summary>
        private void btn1_Click(object sender, RoutedEventArgs e)
        {
            // Button 1 means OK or Yes and gives true; button 2 means Cancel or No and gives
            // false.
            this.DialogResult = true;
        }

        /// <summary>
        /// Gestisce il click sul Button numero 2
        /// </summary>
        private void btn2_Click(object sender, RoutedEventArgs e)
        {
            this.DialogResult = false;
        }
    }
}
