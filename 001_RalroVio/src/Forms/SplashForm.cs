/*
 * Shows a splash window on its own background STA thread, with a fade-in, a segmented progress bar
 * under a status label, and a fade-out before closing. The constructor builds the thread, Start
 * launches it, and ShowForm runs the form's message loop there. Other threads report progress
 * through BeginOperation, which changes fields under a lock on the form, and ask for closing
 * through CloseForm, which only writes the fade direction. The timer tick on the splash thread
 * turns those fields into opacity changes, bar width and repaints.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Threading;
using System.Windows.Forms;

namespace RalroVio.Forms
{
    public class SplashForm : System.Windows.Forms.Form
    {
        /// <summary>
        /// Variabile di progettazione necessaria.
        /// </summary>
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.Timer tmrTick;

        /// <summary>
        /// Opacity change per tick; with a 50 ms tick a full fade takes about ten ticks, roughly
        /// half a second.
        /// </summary>
        private const double OPACITY_VELOCITY = 0.1;
        private const int OPACITY_TIME = 50;
		
        /// <summary>
        /// Copy of the description taken under the lock on each tick; Paint draws this copy, not
        /// the field BeginOperation writes.
        /// </summary>
        private string m_operationDescriptionSafe;

        private string m_operationDescription;

        private int m_totalOperations;
		
        private int m_operationCounter;

        /// <summary>
        /// Pixels advanced inside the current operation's segment; grows by one per tick until the
        /// segment end and is reset by BeginOperation.
        /// </summary>
        private int m_microStepCounter;

        /// <summary>
        /// Current filled width of the bar in pixels; Paint draws nothing while it is zero.
        /// </summary>
        private int m_fillX;

        /// <summary>
        /// Width of one operation's segment in pixels, fixed at construction.
        /// </summary>
        private int m_incPerOperation;

        private Point m_statusLocation;

        private Size m_statusSize;

		private Thread m_thread;

        /// <summary>
        /// Fade direction: positive fades in, negative fades out and then closes, zero means the
        /// fade has not started.
        /// </summary>
        private double m_opacityincdec;

        public SplashForm(Image backgroundImage, int operations)
        {
            //
            // Necessario per il supporto di Progettazione Windows Form
            //
            InitializeComponent();
            this.BackgroundImage = backgroundImage;
            this.BackgroundImageLayout = ImageLayout.Stretch;
            this.DoubleBuffered = true;
            // The window is sized to the image, so a null image throws here.
            this.ClientSize = this.BackgroundImage.Size;
            m_statusLocation = new Point(190, 250);
            m_statusSize = new Size(270, 32);
            m_microStepCounter = 0;
            m_operationCounter = 0;
            m_totalOperations = operations;
            // Integer division, e.g. 270 / 4 = 67, so the last segment ends at 268 and a few
            // pixels are never filled; zero operations throws DivideByZeroException.
            m_incPerOperation = m_statusSize.Width / m_totalOperations;
			
            // The form runs on this thread, which is STA as Windows Forms requires; being a
            // background thread, it does not keep the process alive.
            m_thread = new Thread(new ThreadStart(ShowForm));
			m_thread.IsBackground = true;
			m_thread.Name = "Splash Thread";
			m_thread.SetApartmentState(ApartmentState.STA);
		}
        public void Start()
        {
			// Call once after construction to show the splash.
			m_thread.Start();
		}
		
        public void ShowForm()
        {
			Opacity = 0.0;
            // Sets the fade-in speed only while the direction is still zero, so a CloseForm issued
            // before this thread got here is kept and the form closes on the first tick.
            Interlocked.CompareExchange(ref m_opacityincdec, OPACITY_VELOCITY, 0.0);
            this.tmrTick.Interval = OPACITY_TIME;
            this.tmrTick.Start();
			// Blocks this thread in the form's message loop until Close in the tick handler ends
			// it.
			Application.Run(this);
        }

        /// <summary>
        /// Has an EventHandler signature so it can be attached directly to an event; it only flips
        /// the direction, and the actual close happens on a later tick.
        /// </summary>
        public void CloseForm(object o, EventArgs e)
        {
            m_opacityincdec = -OPACITY_VELOCITY;
        }


        /// <summary>
        /// Pulire le risorse in uso.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            base.Dispose( disposing );
        }

        #region Codice generato da Progettazione Windows Form
        /// <summary>
        /// Metodo necessario per il supporto della finestra di progettazione. Non modificare
        /// il contenuto del metodo con l'editor di codice.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.tmrTick = new System.Windows.Forms.Timer(this.components);
            this.SuspendLayout();
            // 
            // tmrTick
            // 
            this.tmrTick.Tick += new System.EventHandler(this.tmrTick_Tick);
            // 
            // SplashForm
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.ClientSize = new System.Drawing.Size(658, 398);
            this.ControlBox = false;
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "SplashForm";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.TopMost = true;
            this.Paint += new System.Windows.Forms.PaintEventHandler(this.SplashForm_Paint);
            this.ResumeLayout(false);

        }
        #endregion

        [Browsable(true), Description("Posizione della barra di stato")]
        public Point StatusLocation
        {
            get
            {
                return m_statusLocation;
            }
            set
            {
                m_statusLocation = value;
            }
        }

        /// <summary>
        /// Changing the size after construction does not recompute the segment width.
        /// </summary>
        [Browsable(true), Description("Dimensione della barra di stato")]
        public Size StatusSize
        {
            get
            {
                return m_statusSize;
            }
            set
            {
                m_statusSize = value;
            }
        }

        private void tmrTick_Tick(object sender, EventArgs e)
        {
            // Fade-in stops once Opacity reaches 1.0.
            if (m_opacityincdec > 0.0 && Opacity < 1.0)
            {
                Opacity += m_opacityincdec;
            }
            if (m_opacityincdec < 0.0 && Opacity > 0.0)
            {
                Opacity += m_opacityincdec;
            }
            // Once faded out, the timer is stopped and the form closed, which ends Application.Run
            // in ShowForm.
            if (m_opacityincdec < 0.0 && Opacity <= 0.0)
            {
                tmrTick.Enabled = false;
                tmrTick.Dispose();
                Close();
            }
            lock (this)
            {
                m_operationDescriptionSafe = m_operationDescription;
				if (m_operationCounter > 0)
				{
					// The bar grows from the start of the current segment: with 67 px segments,
					// operation 2 and 10 micro steps give 67 + 10 = 77.
					m_fillX = ((m_operationCounter - 1) * m_incPerOperation) + m_microStepCounter;
					
                    int level = m_operationCounter * m_incPerOperation;
					
                    // Clamped at the segment end (134 for operation 2); the micro counter stops
                    // growing there until the next BeginOperation.
                    if (m_fillX > level)
						m_fillX = level;
					else
						m_microStepCounter++;
				}
			}
			// Only the status area is repainted on each tick.
			this.Invalidate(new Rectangle(m_statusLocation, m_statusSize));
		}

        private void SplashForm_Paint(object sender, PaintEventArgs e)
        {
            lock (this)
            {
                if (m_fillX > 0)
                {
                    // The frame sits 13 px below the status point, leaving room for the
                    // description text above it.
                    Rectangle border = new Rectangle(
                        x: m_statusLocation.X + 1,
                        y: m_statusLocation.Y + 13,
                        width: m_statusSize.Width - 2,
                        height: 18);
                    Rectangle fill = new Rectangle(
                        x: border.X,
                        y: border.Y,
                        width: m_fillX,
                        height: border.Height);
                    // The brush spans only the filled rectangle, so the blue-to-light-blue
                    // gradient stretches with the current width.
                    LinearGradientBrush gradiant = new LinearGradientBrush(fill, Color.Blue, Color.LightBlue, 0.0f, false);
                    e.Graphics.DrawString(m_operationDescriptionSafe, this.Font, Brushes.Black, m_statusLocation.X, m_statusLocation.Y);
                    e.Graphics.FillRectangle(gradiant, fill);
                    e.Graphics.DrawRectangle(Pens.Black, border);
                    gradiant.Dispose();
                }
            }
        }
        public void BeginOperation(string description)
        {
            lock (this)
            {
                // Calls beyond the total count are ignored, keeping the bar within StatusSize.
                if (m_operationCounter < m_totalOperations)
                {
                    m_operationCounter++;
                    m_operationDescription = description;
                    m_microStepCounter = 0;
                }
            }
        }
    }
}
