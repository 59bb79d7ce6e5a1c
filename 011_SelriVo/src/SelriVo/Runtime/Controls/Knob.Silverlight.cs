/*
 * Implements a rotary knob whose dial element turns to the Angle property, with Angle and Value
 * kept in step by a linear map between CounterClockwiseMostAngle and ClockwiseMostAngle. A left
 * press on the dial captures the mouse and subscribes to CompositionTarget.Rendering. Each mouse
 * move turns the pointer position into an angle, rounds it to SnapAngle steps, and moves a tracked
 * snap angle and a target angle; each frame then either runs a damped spring from Angle toward the
 * target or jumps to it. Releasing the button springs the knob back to the tracked snap angle, and
 * the frame handler removes itself once that release spring settles. Changing Angle rotates the
 * dial, recomputes and rounds Value and raises ValueChanged, while setting Value recomputes Angle,
 * with a shared flag keeping the two callbacks from feeding each other.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Ink;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Media.Animation;
using System.Windows.Shapes;
using System.Diagnostics;

namespace SelriVo.Runtime.Controls
{
    public partial class Knob : UserControl
    {
        /// <summary>
        /// Threshold below which a pointer offset from the centre counts as zero in
        /// CalculatePointerThetaInDegrees, where such an offset is replaced so the atan division
        /// never divides by zero.
        /// </summary>
        const double offlimits = 0.001f;
        #region private field variables
        /// <summary>
        /// Element rotated by Angle and the only one wired to start a drag; when PART_Dial is
        /// absent, nothing turns and ThetaChanged computes no Value.
        /// </summary>
        private FrameworkElement _dial = null;
        /// <summary>
        /// Overlay above the dial; Init turns off its hit testing so presses reach the dial
        /// underneath.
        /// </summary>
        private FrameworkElement _foreground = null;
        /// <summary>
        /// Fixed pixel size given to the dial and used as the diameter when laying out ticks and
        /// labels, independent of the control's actual size.
        /// </summary>
        private double m_knobsize = 100;
        /// <summary>
        /// Labels for successive snap positions, the first at CounterClockwiseMostAngle and each
        /// next one SnapAngle further clockwise; read by SnapValueFromSnapAngle.
        /// </summary>
        private List<string> _snapValues = new List<string>();
        /// <summary>
        /// Selects what CompositionTarget_Rendering does each frame: the three Animating states run
        /// the spring, the Snapped states copy _desiredTheta straight into Angle.
        /// </summary>
        private RotationState _rotationState = RotationState.SnappedToSnapAngle;
        /// <summary>
        /// Knob angle driven by pointer motion during a drag; each move updates it through
        /// AddDeltaToTheta so it honours the rotation limits, and mouse-up springs Angle back to
        /// it.
        /// </summary>
        private double _snapTheta = 0;
        /// <summary>
        /// Target that the per-frame handler moves Angle toward.
        /// </summary>
        private double _desiredTheta = 0;
        /// <summary>
        /// Signed angle from _snapTheta to the pointer's snap angle as of the last mouse event;
        /// only the change in this offset between events turns the knob, so a press never makes the
        /// knob jump to the pointer.
        /// </summary>
        private double _prevTheta2PointerDelta = 0;
        /// <summary>
        /// Pointer angle rounded to the nearest SnapAngle multiple, or the raw pointer angle when
        /// snapping is off.
        /// </summary>
        private double _pointerSnapTheta = 0;
        /// <summary>
        /// Times the spring; BeginAnimation creates and starts a new one, and it is set to null
        /// whenever no spring is running.
        /// </summary>
        private Stopwatch stopwatch = new Stopwatch();
        /// <summary>
        /// Tracks whether this control took the capture in dial_MouseLeftButtonDown, so moves and
        /// releases are only acted on during its own drag.
        /// </summary>
        private bool IsMouseCaptured = false;
        /// <summary>
        /// Raised by ValueIsChanged before it sets Angle so ThetaChanged does not write Value back,
        /// and cleared at the end of ThetaChanged.
        /// </summary>
        private bool m_avoidrecursive = false;
        #endregion
        #region public Usercontrol methods
        public Knob()
        {
            // Init looks up named parts with FindName, so it has to run after the markup is
            // loaded.
            InitializeComponent();
            Init();
        }
        #endregion
        #region Variables

        /// <summary>
        /// Stiffness of the spring: the angular acceleration includes minus this times the angle
        /// still to go.
        /// </summary>
        public static readonly DependencyProperty SnapSpringStrengthProperty =
          DependencyProperty.Register(
            "SnapSpringStrength",
            typeof(double),
            typeof(Knob),
            new PropertyMetadata(1000.0));

        /// <summary>
        /// Damping of the spring: the angular acceleration includes minus this times the current
        /// angular velocity.
        /// </summary>
        public static readonly DependencyProperty SnapSpringDampingProperty =
          DependencyProperty.Register(
            "SnapSpringDamping",
            typeof(double),
            typeof(Knob),
            new PropertyMetadata(17.0));

        /// <summary>
        /// Label of the snap position the knob rests on, or empty; set by CoerceTheta.
        /// </summary>
        public static readonly DependencyProperty SnapValueProperty =
          DependencyProperty.Register(
            "SnapValue",
            typeof(string),
            typeof(Knob),
            new PropertyMetadata(string.Empty));

        /// <summary>
        /// Angle in degrees, 0 at the top and increasing clockwise as measured by
        /// CalculatePointerThetaInDegrees; every change goes through ThetaChanged.
        /// </summary>
        public static readonly DependencyProperty AngleProperty =
          DependencyProperty.Register(
            "Angle",
            typeof(double),
            typeof(Knob),
            new PropertyMetadata(0.0, new PropertyChangedCallback(ThetaChanged)));

        /// <summary>
        /// Every change goes through ValueIsChanged, which converts it to an Angle.
        /// </summary>
        public static readonly DependencyProperty ValueProperty =
          DependencyProperty.Register(
            "Value",
            typeof(double),
            typeof(Knob),
            new PropertyMetadata(0.0, new PropertyChangedCallback(ValueIsChanged)));

        /// <summary>
        /// When true, AddDeltaToTheta clamps drag motion to the arc between the two limit angles.
        /// </summary>
        public static readonly DependencyProperty RotationIsConstrainedProperty =
          DependencyProperty.Register(
            "RotationIsConstrained",
            typeof(bool),
            typeof(Knob),
            new PropertyMetadata(false));

        public static readonly DependencyProperty CounterClockwiseMostAngleProperty =
          DependencyProperty.Register(
            "CounterClockwiseMostAngle",
            typeof(double),
            typeof(Knob),
            new PropertyMetadata(0.0));

        public static readonly DependencyProperty ClockwiseMostAngleProperty =
          DependencyProperty.Register(
            "ClockwiseMostAngle",
            typeof(double),
            typeof(Knob),
            new PropertyMetadata(0.0));

        /// <summary>
        /// Spacing of snap positions in degrees; pointer angles are rounded to multiples of it and
        /// snap labels are spaced by it.
        /// </summary>
        public static readonly DependencyProperty SnapAngleProperty =
          DependencyProperty.Register(
            "SnapAngle",
            typeof(double),
            typeof(Knob),
            new PropertyMetadata(30.0));

        /// <summary>
        /// Largest angular distance, in degrees, at which an angle still counts as sitting on a
        /// snap position.
        /// </summary>
        public static readonly DependencyProperty SnapToValueToleranceProperty =
          DependencyProperty.Register(
            "SnapToValueTolerance",
            typeof(double),
            typeof(Knob),
            new PropertyMetadata(2.0));

        /// <summary>
        /// When true, the knob leans slightly toward the pointer near a snap and follows the exact
        /// pointer angle away from one.
        /// </summary>
        public static readonly DependencyProperty CursorAttractsNearestSnapProperty =
          DependencyProperty.Register(
            "CursorAttractsNearestSnap",
            typeof(bool),
            typeof(Knob),
            new PropertyMetadata(false));

        /// <summary>
        /// When false, the pointer angle is used unrounded and the spring never runs, so Angle
        /// follows the target directly.
        /// </summary>
        public static readonly DependencyProperty SnapToSnapAngleProperty =
          DependencyProperty.Register(
            "SnapToSnapAngle",
            typeof(bool),
            typeof(Knob),
            new PropertyMetadata(true));

        /// <summary>
        /// When false, the frame handler skips the spring and sets Angle to the target each frame.
        /// </summary>
        public static readonly DependencyProperty RotationIsAnimatedProperty =
          DependencyProperty.Register(
            "RotationIsAnimated",
            typeof(bool),
            typeof(Knob),
            new PropertyMetadata(true));
        #endregion
        #region Events
        /// <summary>
        /// Raised from ThetaChanged after each Angle change that reaches the dial, whether it came
        /// from dragging, animation or setting Value.
        /// </summary>
        public event EventHandler<RoutedEventArgs> ValueChanged;
        #endregion
        #region  Initialization

        /// <summary>
        /// Sets the default range 0 to 100 over -135 to 135 degrees, finds the dial and foreground
        /// parts, and aligns the dial's rotation and snap label with the starting Angle. Scale
        /// settings such as MinValue are plain properties, so the drawn ticks only reflect later
        /// changes to them at the next size change.
        /// </summary>
        void Init()
        {
            MinValue = 0;
            MaxValue = 100.0;
            Angle = 0;
            ClockwiseMostAngle = 135;
            CounterClockwiseMostAngle = -135;
            SmallStepValue = 10;
            StepValue = 1.0;
            TextBrush = new SolidColorBrush( Colors.White );
            GraduationBrush = new SolidColorBrush( Colors.White );
            LargeStepValue = 20;
            TextPadding = 3;
            Format = "{0:0}";
            // PART_Dial is optional; each use of _dial in this control is guarded by a null check.
            _dial = FindName( "PART_Dial" ) as FrameworkElement;
            SizeChanged += new SizeChangedEventHandler( Knob_SizeChanged );
            if ( null != _dial )
            {
                // Rotate about the dial's centre rather than its top-left corner.
                _dial.RenderTransformOrigin = new Point( 0.5, 0.5 );
                _dial.MouseLeftButtonDown += dial_MouseLeftButtonDown;
                // Width and height both come from m_knobsize, matching the geometry used for the
                // ticks.
                _dial.Height = _dial.Width = m_knobsize;
            }
            _foreground = FindName( "PART_Foreground" ) as FrameworkElement;
            if ( null != _foreground )
                _foreground.IsHitTestVisible = false;

            // Start both the drag angle and the target at the current Angle so the first press or
            // frame does not move the knob.
            _desiredTheta = _snapTheta = Angle;
            // Called for its side effect of setting SnapValue; the returned angle is discarded.
            CoerceTheta( this, Angle );
            // Clear animation from dial
            // http://social.msdn.microsoft.com/Forums/en/silverlightarchieve/thread/2900b14c-4ac5-49dc-847f-e47b5fbccab4
            if ( null != _dial )
            {
                // Apply the starting rotation through a fresh RotateTransform, the same way
                // ThetaChanged does on each change.
                RotateTransform t = new RotateTransform();
                t.Angle = Angle;
                t.CenterX = 0.5;
                t.CenterY = 0.5;
                _dial.RenderTransform = t;
            }
        }

        #region Foreground configuration
        #endregion
        #region Value Configuration
        /// <summary>
        /// Dependency property help the "Speed" of the snap animation
        /// </summary>
        public double SnapSpringStrength
        {
            get { return (double)GetValue( SnapSpringStrengthProperty ); }
            set { SetValue( SnapSpringStrengthProperty, value ); }
        }

        /// <summary>
        /// Dependency property help to define the snap animation "Damp(ing)"
        /// </summary>
        public double SnapSpringDamping
        {
            get { return (double)GetValue( SnapSpringDampingProperty ); }
            set { SetValue( SnapSpringDampingProperty, value ); }
        }

        /// <summary>
        /// Dependency property contain the string name of snapping value
        /// </summary>
        public string SnapValue
        {
            get { return (string)GetValue( SnapValueProperty ); }
            set { SetValue( SnapValueProperty, value ); }
        }

        /// <summary>
        /// Dependency property contain the control angle. Type in degrees
        /// </summary>
        public double Angle
        {
            get { return (double)GetValue( AngleProperty ); }
            set { SetValue( AngleProperty, value ); }
        }

        /// <summary>
        /// Dependency property attributed to value
        /// </summary>
        public double Value
        {
            get { return (double)GetValue( ValueProperty ); }
            set { SetValue( ValueProperty, value ); }
        }
        /// <summary>
        /// Dependency property contain rotation constraint indicator
        /// </summary>
        public bool RotationIsConstrained
        {
            get { return (bool)GetValue( RotationIsConstrainedProperty ); }
            set { SetValue( RotationIsConstrainedProperty, value ); }
        }
        /// <summary>
        /// Dependency property contain rotation constraint C.C.W angle
        /// </summary>
        public double CounterClockwiseMostAngle
        {
            get { return (double)GetValue( CounterClockwiseMostAngleProperty ); }
            set { SetValue( CounterClockwiseMostAngleProperty, value ); }
        }
        /// <summary>
        /// Dependency property contain rotation constraint CW angle
        /// </summary>
        public double ClockwiseMostAngle
        {
            get { return (double)GetValue( ClockwiseMostAngleProperty ); }
            set { SetValue( ClockwiseMostAngleProperty, value ); }
        }
        /// <summary>
        /// Dependency property contain snap angle, x of 360 being snap points.
        /// </summary>
        public double SnapAngle
        {
            get { return (double)GetValue( SnapAngleProperty ); }
            set { SetValue( SnapAngleProperty, value ); }
        }
        /// <summary>
        /// Dependency property contain snap angle tolerance, +- degrees from SnapAngle
        /// </summary>
        public double SnapToValueTolerance
        {
            get { return (double)GetValue( SnapToValueToleranceProperty ); }
            set { SetValue( SnapToValueToleranceProperty, value ); }
        }
        /// <summary>
        /// Dependency property indicating whether or not we should attract the cursor
        /// to the nearest snap angle
        /// </summary>
        public bool CursorAttractsNearestSnap
        {
            get { return (bool)GetValue( CursorAttractsNearestSnapProperty ); }
            set { SetValue( CursorAttractsNearestSnapProperty, value ); }
        }
        /// <summary>
        /// Dependency property indicating whether or not to snap at all
        /// </summary>
        public bool SnapToSnapAngle
        {
            get { return (bool)GetValue( SnapToSnapAngleProperty ); }
            set { SetValue( SnapToSnapAngleProperty, value ); }
        }
        /// <summary>
        /// Dependency property indicating whether or not to animate rotation changes
        /// </summary>
        public bool RotationIsAnimated
        {
            get { return (bool)GetValue( RotationIsAnimatedProperty ); }
            set { SetValue( RotationIsAnimatedProperty, value ); }
        }

        /// <summary>
        /// The snap values list
        /// </summary>
        public List<string> SnapValues
        {
            // The list itself is shared with callers, so their edits are seen by
            // SnapValueFromSnapAngle; its order maps entries to successive snap steps.
            get { return _snapValues; }
            set { _snapValues = value; }
        }
        #endregion


        /// <summary>
        /// rotation state
        /// </summary>
        internal enum RotationState
        {
            /// <summary>
            /// Spring running toward a snap angle while the pointer is near one during a drag.
            /// </summary>
            AnimatingToSnapAngle = 0,
            /// <summary>
            /// Spring running toward a pointer-following target after the pointer left a snap zone.
            /// </summary>
            AnimatingToPointer = 1,
            /// <summary>
            /// At rest; set on each press and whenever a spring settles.
            /// </summary>
            SnappedToSnapAngle = 2,
            SnappedToPointer = 3,
            /// <summary>
            /// Spring after release; the only state whose settling removes the frame handler.
            /// </summary>
            MouseUpAnimatingToSnapAngle = 4
        };
        #endregion
        #region Accesors

        /// <summary>
        /// Update Minimum value on control
        /// </summary>
        public double MinValue { get; set; }
        /// <summary>
        /// Update Maximum value on control
        /// </summary>
        public double MaxValue { get; set; }
        /// <summary>
        /// Update Small step value reper on control (Tick in dial)
        /// </summary>
        public double SmallStepValue { get; set; }
        /// <summary>
        /// Update Large step value reper on control (Thick in dial)
        /// value is showed like string format indicated in Format property
        /// </summary>
        public double LargeStepValue { get; set; }
        /// <summary>
        /// Update text padding distance between text and Dial
        /// </summary>
        public double TextPadding { get; set; }
        /// <summary>
        /// Update Brush used for text color
        /// </summary>
        public Brush TextBrush { get; set; }
        /// <summary>
        /// Update Brush used for Tick and Thick color
        /// </summary>
        public Brush GraduationBrush { get; set; }
        /// <summary>
        /// Update the rounding step applied to the value computed from the angle
        /// </summary>
        public double StepValue { get; set; }
        /// <summary>
        /// Update Text format
        /// </summary>
        public string Format { get; set; }
        #endregion
        #region Event handlers
        #region Private Functions
        // updates SnapValue from the given theta
        static object CoerceTheta( DependencyObject d, object value )
        {
            // Returns null, leaving SnapValue untouched, when d is not a Knob.
            Knob knob = d as Knob;
            if ( null != knob )
            {
                double newTheta = (double)value;
                knob.SnapValue = knob.SnapValueFromSnapAngle( newTheta );
                return newTheta;
            }
            return null;
        }
        /// <summary>
        /// SnapValue from Angle
        /// </summary>
        /// <param name="newTheta"></param>
        /// <returns></returns>
        string SnapValueFromSnapAngle( double newTheta )
        {

            // A label is only looked up when the given angle is within tolerance of _snapTheta;
            // otherwise the knob is between snaps and the result is empty.
            if ( Math.Abs( DeltaBetween( newTheta, _snapTheta ) ) < SnapToValueTolerance )
            {
                // Positions are generated from the counter-clockwise limit onward; unconstrained,
                // with the default -135 limit, SnapAngle 30 and labels Low, Mid, High, they are
                // -135, 255 and 285, so a _snapTheta of 255 yields Mid.
                double t = CounterClockwiseMostAngle;
                foreach ( string s in _snapValues )
                {
                    if ( Math.Abs( DeltaBetween( t, _snapTheta ) ) < SnapToValueTolerance )
                        return s;
                    t = AddDeltaToTheta( t, SnapAngle );
                }
            }

            // Reached with an empty list, or when no generated position lies within tolerance.
            return string.Empty;

        }
        /// <summary>
        /// called by value property changed
        /// </summary>
        /// <param name="d">dependency object</param>
        /// <param name="e">new value</param>
        static void ValueIsChanged( DependencyObject d, DependencyPropertyChangedEventArgs e )
        {
            Knob knob = d as Knob;
            if ( null != knob )
            {
                double value = (double)e.NewValue;
                // Set before Angle changes so the ThetaChanged that follows does not write a
                // rounded Value back into this property.
                knob.m_avoidrecursive = true;
                // Linear map from the value range onto the angle span, anchored so MaxValue lands
                // on ClockwiseMostAngle. With the defaults (0 to 100 over -135 to 135), 50 gives
                // (50-100)/(100/270)+135 = 0, and 0 gives -135.
                double angle = ( ( value - knob.MaxValue ) / ( ( knob.MaxValue - knob.MinValue ) / ( Math.Abs( knob.ClockwiseMostAngle - knob.CounterClockwiseMostAngle ) ) ) ) + knob.ClockwiseMostAngle;
                // Negative angles are moved into 0 to 360, so -135 becomes 225.
                if ( angle < 0 ) angle = 360 + angle;
                // The target is updated too so the per-frame handler, when subscribed, holds the
                // knob at the new angle instead of pulling it back.
                knob._desiredTheta = angle;
                knob.Angle = angle;
            }
        }
        /// <summary>
        /// called when angle(Theta) is updated
        /// via the user using the mouse or via the value
        /// </summary>
        /// <param name="d"></param>
        /// <param name="e"></param>
        static void ThetaChanged( DependencyObject d, DependencyPropertyChangedEventArgs e )
        {
            Knob knob = d as Knob;

            if ( null != knob )
            {
                // Clear animation from dial and set via transform
                // http://social.msdn.microsoft.com/Forums/en/silverlightarchieve/thread/2900b14c-4ac5-49dc-847f-e47b5fbccab4
                if ( null != knob._dial )
                {
                    RotateTransform t = new RotateTransform();
                    t.Angle = (double)e.NewValue;
                    t.CenterX = 0.5;
                    t.CenterY = 0.5;
                    knob._dial.RenderTransform = t;
                    double newValue;
                    double angleRef;
                    // Angles above 180 are read as negative so the computation works on -180 to
                    // 180, the same range the limits use.
                    if ( knob.Angle <= 180 )
                        angleRef = knob.Angle;
                    else
                        angleRef = -( 360 - knob.Angle );
                    // Inverse of the map in ValueIsChanged: with the defaults, an Angle of 225
                    // gives angleRef -135 and 100 + (-270)(100/270) = 0, and an Angle of 0 gives
                    // 50.
                    newValue = knob.MaxValue + ( -knob.ClockwiseMostAngle + angleRef ) * ( knob.MaxValue - knob.MinValue ) / ( Math.Abs( knob.ClockwiseMostAngle - knob.CounterClockwiseMostAngle ) );
                    // Rounding only for these exact step values: 0.1, 0.01 and 0.001 round to that
                    // many decimals, 1 rounds to a whole number, and larger steps truncate toward
                    // zero to a multiple, e.g. step 5 turns 47.3 into 45. Any other step leaves
                    // the value unrounded.
                    if ( knob.StepValue == 0.1 ) newValue = Math.Round( newValue, 1 );
                    else if ( knob.StepValue == 0.01 ) newValue = Math.Round( newValue, 2 );
                    else if ( knob.StepValue == 0.001 ) newValue = Math.Round( newValue, 3 );
                    else if ( knob.StepValue == 1.0 ) newValue = Math.Round( newValue, 0 );
                    else if ( knob.StepValue > 1.0 ) newValue = (int)( newValue / knob.StepValue ) * knob.StepValue;
                    // Skipped when this change came from ValueIsChanged.
                    if ( !knob.m_avoidrecursive )
                    {
                        // Setting Value re-enters ValueIsChanged, which overwrites _desiredTheta
                        // with the rounded value's angle and sets Angle to it; the saved target is
                        // restored afterwards so a running drag or spring keeps its own goal.
                        double desiredTheta = knob._desiredTheta;
                        knob.Value = newValue;
                        knob._desiredTheta = desiredTheta;
                    }

                    if ( null != knob.ValueChanged ) knob.ValueChanged( knob, new RoutedEventArgs() );
                    // Cleared here, so a Value-driven change suppresses write-back only for the
                    // Angle change it caused.
                    knob.m_avoidrecursive = false;
                }
            }
        }
        #endregion Functions
        #region helpers
        // convert the angle from degrees to radians
        private double ThetaAsRadians
        {
            // Example: an Angle of 90 gives π/2.
            get { return Angle * Math.PI / 180.0; }
        }
        #endregion


        #region dial functions
        #region LeftMouseButtonDown
        /// <summary>
        /// called when left mouse button is down. actual animation,constraints etc 
        /// starts in OnMouseMove
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        void dial_MouseLeftButtonDown( object sender, MouseButtonEventArgs e )
        {
            if ( IsEnabled )
            {
                // Ends any spring in progress by jumping to its target.
                Angle = _desiredTheta;
                // Removed before being added again below so repeated presses never leave the
                // handler subscribed twice.
                CompositionTarget.Rendering -= CompositionTarget_Rendering;
                _rotationState = RotationState.SnappedToSnapAngle;
                // No spring runs in the Snapped state, so no stopwatch is needed until
                // BeginAnimation creates one.
                stopwatch = null;
                // The drag starts from where the knob now is.
                _snapTheta = Angle;
                double a = CalculatePointerThetaInDegrees( e.GetPosition( this ) );
                // Round the pointer angle to the nearest SnapAngle multiple: with SnapAngle 30,
                // 100 gives 90, and 350 gives 330 plus 30, which is 360 and wraps to 0.
                double md = a - ( a % SnapAngle );
                if ( a % SnapAngle > SnapAngle / 2.0 )
                {
                    md = md + SnapAngle == 360 ? 0 : md + SnapAngle;
                }
                if ( !SnapToSnapAngle )
                    md = a;
                // Recording the pointer's offset from the knob now means only later pointer motion
                // turns the knob.
                _prevTheta2PointerDelta = DeltaBetween( md, _snapTheta );
                // Capture keeps move and release events coming to this control when the pointer
                // leaves it.
                CaptureMouse();
                IsMouseCaptured = true;
                CompositionTarget.Rendering += CompositionTarget_Rendering;
            }
        }
        #endregion
        #region helper methods
        /// <summary>
        /// Returns the signed shortest rotation from theta2 to theta1 in degrees, positive when
        /// theta1 is clockwise of theta2. Only one 360 is added or subtracted, so inputs should lie
        /// within one turn of 0 to 360. Example: 10 and 350 become 10 and -10, the signs differ,
        /// and the result is 20.
        /// </summary>
        static double DeltaBetween( double theta1, double theta2 )
        {
            // put angles in positive domain
            if ( theta1 < 0 ) theta1 += 360;
            if ( theta2 < 0 ) theta2 += 360;

            // translate them so that they're on [-180, 180) domain and can be compared
            // in those terms.
            double d1 = theta1 < 180 ? theta1 : theta1 - 360;
            double d2 = theta2 < 180 ? theta2 : theta2 - 360;
            double d = 0;
            // Same sign, or both zero: the plain difference is already the shortest.
            if ( Math.Sign( d1 ) == Math.Sign( d2 ) )
            {
                d = d1 - d2;
            }
            else if ( d1 == 0 )
            {
                d = -d2;
            }
            else if ( d2 == 0 )
            {
                d = d1;
            }
            else
            {
                // Opposite sides of the top: the path through 0 is the sum of the magnitudes, and
                // above 180 the path through the bottom is shorter. For 170 and 190, d1 170 and d2
                // -170 sum to 340, which becomes -20.
                d = Math.Abs( d1 ) + Math.Abs( d2 );
                int sign = 1;
                if ( d2 > d1 ) sign = -1;
                if ( d > 180 )
                {
                    d -= 360;
                }
                d *= sign;
            }
            return d;
        }

        /// <summary>
        /// Returns the pointer's angle about the control's centre in degrees, 0 straight up and
        /// increasing clockwise, in 0 to 360. Example: offsets dx 10, dy 10 give atan(1) = 45; dx
        /// -10, dy -10 also give 45, then half a turn is added for the lower half, giving 225.
        /// </summary>
        double CalculatePointerThetaInDegrees( Point pt )
        {
            double dx = pt.X - ActualWidth / 2.0;
            // Screen Y grows downward, so it is flipped to make up positive.
            double dy = ActualHeight / 2.0 - pt.Y;
            // Offsets below offlimits are replaced: by 1 when exactly zero, otherwise by the sign
            // of the offset, so the dx/dy below is always finite.
            if ( Math.Abs( dx ) < offlimits ) dx = offlimits * Math.Sign( dx ) == 0 ? 1 : Math.Sign( dx );
            if ( Math.Abs( dy ) < offlimits ) dy = offlimits * Math.Sign( dy ) == 0 ? 1 : Math.Sign( dy );
            // get the pointer angle
            double angle = Math.Atan( dx / dy );

            // Atan only returns -90 to 90 degrees, so points below the centre get half a turn
            // added.
            if ( dy < 0 )
                angle += Math.PI;

            double ur = angle * 180 / Math.PI;
            // Points up and to the left come out negative and are wrapped into 0 to 360.
            if ( ur < 0 )
                ur += 360;
            return ur;
        }
        #endregion
        #region LeftMouseButtonUp
        /// <summary>
        /// Redefine base method in order to determine when mouseleftbutton is release.
        /// callback CaptureChanged work in 'ReleaseMouseCapture' doesn't work
        /// </summary>
        /// <param name="e">event args</param>
        protected override void OnMouseLeftButtonUp( MouseButtonEventArgs e )
        {
            base.OnMouseLeftButtonUp( e );
            if ( IsEnabled && IsMouseCaptured )
            {
                // Spring back to the drag's snap angle; this state's settling removes the frame
                // handler.
                BeginAnimation( _snapTheta, RotationState.MouseUpAnimatingToSnapAngle );
                ReleaseMouseCapture();
                IsMouseCaptured = false;
            }
        }

        /// <summary>
        /// Starts a spring toward desiredTheta with a fresh stopwatch; prevTime restarts at zero so
        /// the first frame's step is the time since this call.
        /// </summary>
        private void BeginAnimation( double desiredTheta, RotationState rotationState )
        {
            _desiredTheta = desiredTheta;
            _rotationState = rotationState;
            prevTime = TimeSpan.Zero;
            // Initial velocity sits above the 0.01 settle threshold in
            // CompositionTarget_Rendering.
            angularVelocity = 0.1f;
            stopwatch = new Stopwatch();
            stopwatch.Start();
        }

        private void StopAnimation( double desiredTheta, RotationState rotationState )
        {
            _desiredTheta = desiredTheta;
            _rotationState = rotationState;
           
            stopwatch = null;
        }
        #endregion
        #endregion
        #region mouse functions
        #region mouse move
        #endregion
        #region Mouse move
        protected override void OnMouseMove( MouseEventArgs e )
        {
            base.OnMouseMove( e );
            if ( IsEnabled && IsMouseCaptured )
            {
                // Knob angle before this move; it is the base for the new target below.
                double oldSnapTheta = _snapTheta;
                double a = CalculatePointerThetaInDegrees( e.GetPosition( this ) );
                // Split the pointer angle into its nearest snap and a signed offset from it: with
                // SnapAngle 30, 100 gives snap 90 and offset 10, and 110 gives snap 120 and offset
                // -10.
                _pointerSnapTheta = a - ( a % SnapAngle );
                double pointerDistanceFromSnap = a % SnapAngle;
                if ( a % SnapAngle > SnapAngle / 2.0 )
                {
                    _pointerSnapTheta = _pointerSnapTheta + SnapAngle == 360 ? 0 : _pointerSnapTheta + SnapAngle;
                    pointerDistanceFromSnap -= SnapAngle;
                }
                if ( !SnapToSnapAngle )
                    _pointerSnapTheta = a;
                // The change of the pointer-to-knob offset since the last event is how far the
                // pointer turned; e.g. an offset of 0 last time and 30 now turns the knob 30
                // degrees.
                double pointerDelta = DeltaBetween( _pointerSnapTheta, _snapTheta );
                // figure out how much the pointer moved the snap
                // since the last one and apply it to our current 
                // theta
                double delta = pointerDelta - _prevTheta2PointerDelta;
                // AddDeltaToTheta wraps the result and, when constrained, clamps it.
                _snapTheta = AddDeltaToTheta( _snapTheta, delta );
                // Within a third of SnapAngle of a snap (under 10 degrees for 30) the knob is held
                // at the snap; further away it follows the pointer.
                if ( SnapToSnapAngle && Math.Abs( pointerDistanceFromSnap ) < SnapAngle / 3.0 )
                {
                    if ( _rotationState == RotationState.SnappedToPointer ||
                      _rotationState == RotationState.AnimatingToPointer )
                    {
                        // Leaving pointer-follow mode: spring to the knob angle as it was before
                        // this move.
                        BeginAnimation( oldSnapTheta, RotationState.AnimatingToSnapAngle );
                    }
                    else if ( CursorAttractsNearestSnap &&
                      _rotationState != RotationState.AnimatingToSnapAngle )
                    {
                        // Nudge the target toward the pointer by a logarithmically shrunk amount,
                        // e.g. an offset of 9 degrees gives log10(10) = 1 degree.
                        _desiredTheta = oldSnapTheta +
                          Math.Log10( Math.Abs( pointerDistanceFromSnap ) + 1 ) * Math.Sign( pointerDistanceFromSnap );
                    }
                }
                else
                {
                    // Target follows the pointer: the old knob angle plus this move, plus the
                    // offset from the snap when cursor attraction is on, so the knob lines up with
                    // the exact pointer angle rather than its rounded snap.
                    oldSnapTheta = AddDeltaToTheta( oldSnapTheta,
                      delta +
                      ( CursorAttractsNearestSnap && SnapToSnapAngle ? pointerDistanceFromSnap : 0 ) );
                    // Coming from a snap, start a spring toward the pointer; when already
                    // following, just move the target.
                    if ( _rotationState == RotationState.SnappedToSnapAngle ||
                      _rotationState == RotationState.AnimatingToSnapAngle )
                    {
                        BeginAnimation( oldSnapTheta, RotationState.AnimatingToPointer );
                    }
                    else
                    {
                        _desiredTheta = oldSnapTheta;
                    }
                }
                // Recomputed against the updated _snapTheta, so motion absorbed by a clamp at a
                // limit is not carried into the next event.
                _prevTheta2PointerDelta = DeltaBetween( _pointerSnapTheta, _snapTheta );
            }
        }
        #endregion
        #region helper method
        /// <summary>
        /// Adds delta, wraps into 0 to 360 and, when constrained, moves results outside the allowed
        /// arc to the nearer limit.
        /// </summary>
        double AddDeltaToTheta( double theta, double delta )
        {
            double theRes = theta + delta;
            theRes %= 360;
            while ( theRes < 0 ) theRes += 360;
            if ( RotationIsConstrained )
            {

                double LLim = CounterClockwiseMostAngle;
                // Limits are brought into 0 to 360 too, so -135 becomes 225.
                LLim %= 360;
                while ( LLim < 0 ) LLim += 360;
                double ULim = ClockwiseMostAngle;
                ULim %= 360;
                while ( ULim < 0 ) ULim += 360;
                // The allowed arc runs clockwise from the counter-clockwise limit to the clockwise
                // one, and the test differs by whether that arc is the short or the long way
                // round. With the defaults, DeltaBetween(225, 135) is 90, so an angle is outside
                // only when it is counter-clockwise of 225 and clockwise of 135, as 180 is (-45
                // and 45).
                if ( DeltaBetween( LLim, ULim ) < 0 &&
                  ( DeltaBetween( theRes, LLim ) < 0 ||
                    DeltaBetween( theRes, ULim ) > 0 ) ||
                  DeltaBetween( LLim, ULim ) > 0 &&
                  ( DeltaBetween( theRes, LLim ) < 0 &&
                    DeltaBetween( theRes, ULim ) > 0 ) )
                { // now we know it's outside
                    // Clamp to the nearer limit; a tie, such as 180 with the defaults, goes to the
                    // clockwise limit.
                    if ( Math.Abs( DeltaBetween( theRes, LLim ) ) < Math.Abs( DeltaBetween( theRes, ULim ) ) )
                        theRes = LLim;
                    else
                        theRes = ULim;
                }
            }
            return theRes;
        }
        #endregion
        #region Animation
        /// <summary>
        /// Stopwatch reading at the previous frame, reset by BeginAnimation.
        /// </summary>
        TimeSpan prevTime;
        /// <summary>
        /// Current spring velocity in degrees per second.
        /// </summary>
        double angularVelocity;
        /// <summary>
        /// CompositionTarget.Rendering animation event
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        void CompositionTarget_Rendering( object sender, EventArgs e )
        {
            // The spring only runs with animation and snapping both on and in an Animating state;
            // every other case copies the target into Angle.
            if ( RotationIsAnimated && SnapToSnapAngle &&
              ( _rotationState == RotationState.AnimatingToSnapAngle ||
              _rotationState == RotationState.AnimatingToPointer ||
              _rotationState == RotationState.MouseUpAnimatingToSnapAngle ) )
            {
                // difference bt theta and desired theta
                double delta = DeltaBetween( Angle, _desiredTheta );
                // figure out elapsed time since last rendering event
                TimeSpan now = stopwatch.Elapsed;
                double elapsedTime = ( now - prevTime ).TotalSeconds;
                if ( elapsedTime < 0 ) return;
                prevTime = now;
                // run the angular spring equation
                // note that DeltaBetween gives a delta in relation to spinning 
                // around the top of the dial, which we consider the 0.
                double angularAcceleration = -SnapSpringStrength * delta -
                  SnapSpringDamping * angularVelocity;
                // Damped spring step. With the defaults 1000 and 17, 10 degrees still to go,
                // velocity 0.1 and a 16 ms frame, acceleration is about -10002, velocity becomes
                // about -160, and Angle moves about -3.8 degrees.
                angularVelocity += angularAcceleration * elapsedTime;
                // Each assignment to Angle runs ThetaChanged, so the dial and Value update every
                // frame.
                Angle += angularVelocity * elapsedTime + 0.5 * angularAcceleration * elapsedTime * elapsedTime;
                // Once the velocity is nearly zero the knob is set exactly on the target and the
                // spring ends.
                if ( Math.Abs( angularVelocity ) < 0.01f )
                {
                    Angle = _desiredTheta;
                    if ( _rotationState == RotationState.MouseUpAnimatingToSnapAngle )
                    {
                        // Only the release spring unsubscribes; during a drag the handler stays
                        // subscribed for later moves.
                        CompositionTarget.Rendering -= CompositionTarget_Rendering;
                    }
                    _rotationState = RotationState.SnappedToSnapAngle;
                    stopwatch = null;
                }
                // show the new theta
                // if desired theta changed mid animation, we're OK
                // because it sees it as having accelerated. momentum
                // in action.
            }
            else
            {
                // Also reached while a drag follows the pointer with animation or snapping off, so
                // Angle tracks the target every frame.
                Angle = _desiredTheta;
            }
        }

        #endregion
        #endregion

        /// <summary>
        /// render knob, size changed event implies changing size and 
        /// reset controls to same values
        /// </summary>
        void Knob_SizeChanged( object sender, SizeChangedEventArgs e )
        {
            // Every call rebuilds all ticks and labels from scratch.
            canvasBackground.Children.Clear();
            // Equal bounds would divide by zero in the angle formula.
            if ( MinValue == MaxValue ) return;
            double fontsize = 15;
            // One tick per SmallStepValue from MinValue up to MaxValue inclusive; with the
            // defaults that is 11 ticks at 0, 10, … 100.
            for ( double i = MinValue; i <= MaxValue; i += SmallStepValue )
            {
                // Same mapping as ValueIsChanged but without wrapping, so with the defaults 0
                // gives -135 and 100 gives 135.
                double angle = ( ( ( i - MaxValue ) * Math.Abs( ClockwiseMostAngle
                  - CounterClockwiseMostAngle ) / ( MaxValue - MinValue ) ) + ClockwiseMostAngle );

                Line g = new Line();
                g.Stroke = GraduationBrush;
                canvasBackground.Children.Add( g );
                // Each tick starts at the top centre of the knob-size square and is rotated about
                // the knob centre, half the size below.
                g.SetValue( Canvas.LeftProperty, m_knobsize / 2 );
                g.SetValue( Canvas.TopProperty, 0d );
                g.X1 = 0;
                g.Y1 = 0;
                g.X2 = 0;

                // Multiples of LargeStepValue get a longer tick and a label: 0, 20, … 100 with the
                // defaults.
                if ( i % LargeStepValue == 0 )
                {
                    g.Y2 = 8;
                    TextBlock Txt = new TextBlock();
                    Txt.Height = fontsize;
                    canvasBackground.Children.Add( Txt );
                    Txt.Text = string.Format( Format, i );
                    Txt.TextAlignment = TextAlignment.Center;
                    Txt.Foreground = TextBrush;
                    // The label sits p above the top edge, shifted 8 left of centre.
                    double p = TextPadding + Txt.Height;
                    Txt.SetValue( Canvas.LeftProperty, m_knobsize / 2 - 8 );
                    Txt.SetValue( Canvas.TopProperty, -p );

                    RotateTransform iRotate = new RotateTransform();
                    iRotate.Angle = angle;
                    // The rotation centre is the knob centre expressed in the label's own
                    // coordinates: 8 right of its left edge and half the knob plus p below its
                    // top.
                    iRotate.CenterX = 8;
                    iRotate.CenterY = m_knobsize / 2 + p;
                    Txt.RenderTransform = iRotate;

                }
                else
                    g.Y2 = 6;
                RotateTransform gRotate = new RotateTransform();
                gRotate.Angle = angle;
                gRotate.CenterX = 0;
                gRotate.CenterY = m_knobsize / 2;
                g.RenderTransform = gRotate;
            }
        }
        #endregion

    }

}
