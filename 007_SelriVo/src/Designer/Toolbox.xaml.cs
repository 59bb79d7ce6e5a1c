/*
 * Builds the designer's toolbox: a stack of expanders, one per category name, each holding a list
 * box of ToolBoxItem entries that can be dragged onto the open synoptic. LoadLibrary fills it with
 * a fixed set of built-in entries. The public AddLibraryComponent overload adds icon classes whose
 * category and display name come from attributes on their type. Both paths share m_categories, so
 * an entry whose category already exists joins that expander instead of creating a new one. The
 * list boxes' preview mouse handlers share m_isdragging, which turns the first move with the left
 * button held into one copy drag that carries the selected item.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Collections.Generic;
using System.Windows.Media;
using SelriVo.Icons;
using SelriVo.Icons.Attributes;
using SelriVo.Runtime;
using System.Reflection;

namespace SelriVo.Designer {
    /// <summary>
    /// Interaction logic for Toolbox.xaml
    /// </summary>
    public partial class Toolbox : UserControl {

        /// <summary>
        /// Categories created so far, in creation order. Both AddLibraryComponent overloads search
        /// it by name so that each category name gets one expander, and LoadLibrary empties it
        /// before refilling.
        /// </summary>
        private List<CategoryItem> m_categories = new List<CategoryItem>();
 
        /// <summary>
        /// Position of the last left-button press on a category list, taken relative to the root of
        /// the visual tree because GetPosition is given null.
        /// </summary>
        private Point m_startDragPoint;
        /// <summary>
        /// True from the start of a drag until the drag ends or the left button is released over a category list.
        /// </summary>
        public bool m_isdragging;

        /// <summary>
        /// InitializeComponent builds the XAML-declared content, including the stkControls panel
        /// that every new category expander is appended to, so neither AddLibraryComponent overload
        /// may run before the constructor finishes.
        /// </summary>
        public Toolbox() {

            InitializeComponent();
        }

        /// <summary>
        /// Registers the built-in toolbox entries in a fixed order. Each call supplies a component
        /// instance, a resource string for the label, a resource string for the category, a pack
        /// image path and markup from XamlCreator.GetXaml. Expanders appear in the order their
        /// category is first named, and items within a category keep call order.
        /// </summary>
        public void LoadLibrary() {
            // Emptying the list makes every category lookup below start from nothing, so the first
            // entry of each category creates its expander again.
            m_categories.Clear();

            // The first entry names the common category, so that expander is created first and
            // sits at the top of the panel.
            AddLibraryComponent(new TextDisplay(), 
                                DesignerIconResources.STRING_TEXTBLOCK, 
                                DesignerIconResources.STRING_CATEGORY_COMMON,
                                "/SelriVo.Designer;component/Images/TextBlock.png",
                                XamlCreator.GetXaml(XamlCreator.ObjType.TEXT_BLOCK));

            // The line, polyline and polygon entries all pass a Line instance. They differ only in
            // label, image and XamlCreator markup, so the ObjType argument is what tells them
            // apart.
            AddLibraryComponent(new System.Windows.Shapes.Line(),
                                DesignerIconResources.STRING_LINE,
                                DesignerIconResources.STRING_CATEGORY_COMMON,
                                "/SelriVo.Designer;component/Images/Line.png",
                                XamlCreator.GetXaml(XamlCreator.ObjType.LINE));

            AddLibraryComponent(new System.Windows.Shapes.Line(),
                                DesignerIconResources.STRING_POLYLINE,
                                DesignerIconResources.STRING_CATEGORY_COMMON,
                                "/SelriVo.Designer;component/Images/Polyline.png",
                                XamlCreator.GetXaml(XamlCreator.ObjType.POLYLINE));

            AddLibraryComponent(new System.Windows.Shapes.Line(),
                                DesignerIconResources.STRING_POLYGON,
                                DesignerIconResources.STRING_CATEGORY_COMMON,
                                "/SelriVo.Designer;component/Images/Polygon.png", XamlCreator.GetXaml(XamlCreator.ObjType.POLYGON));

            AddLibraryComponent(new System.Windows.Shapes.Ellipse(),
                                DesignerIconResources.STRING_ELLIPSE,
                                DesignerIconResources.STRING_CATEGORY_COMMON,
                                "/SelriVo.Designer;component/Images/Ellipse.png", XamlCreator.GetXaml(XamlCreator.ObjType.ELLIPSE));

            AddLibraryComponent(new System.Windows.Shapes.Rectangle(),
                                DesignerIconResources.STRING_RECTANGLE,
                                DesignerIconResources.STRING_CATEGORY_COMMON,
                                "/SelriVo.Designer;component/Images/Rectangle.png", XamlCreator.GetXaml(XamlCreator.ObjType.RECTANGLE));

            AddLibraryComponent(new System.Windows.Controls.Border(),
                                DesignerIconResources.STRING_BORDER,
                                DesignerIconResources.STRING_CATEGORY_COMMON,
                                "/SelriVo.Designer;component/Images/Border.png",
                                XamlCreator.GetXaml(XamlCreator.ObjType.BORDER));

			// Image and arrow both use ExtendedImage; as with the shapes above, the XamlCreator
			// markup is the per-entry difference.
			AddLibraryComponent(new ExtendedImage(), 
			                    DesignerIconResources.STRING_IMAGE,
			                    DesignerIconResources.STRING_CATEGORY_COMMON,
			                    "/SelriVo.Designer;component/Images/Image.png", XamlCreator.GetXaml(XamlCreator.ObjType.IMAGE));

            AddLibraryComponent(new ExtendedImage(),
                                DesignerIconResources.STRING_ARROW,
                                DesignerIconResources.STRING_CATEGORY_COMMON,
                                "/SelriVo.Designer;component/Images/Arrow.png", 
                                XamlCreator.GetXaml(XamlCreator.ObjType.ARROW_01));

            AddLibraryComponent(new Chart(),
                                DesignerIconResources.STRING_CHART,
                                DesignerIconResources.STRING_CATEGORY_COMMON,
                                "/SelriVo.Designer;component/Images/Chart.png", 
                                XamlCreator.GetXaml(XamlCreator.ObjType.CHART_01));

            // First entry naming the DIGITALINDICATORS category, so its expander is created here,
            // directly below the common one.
            AddLibraryComponent(new Light(),
                                DesignerIconResources.STRING_LIGHTICON,
                                DesignerIconResources.STRING_CATEGORY_DIGITALINDICATORS,
                                "/SelriVo.Designer;component/Images/Light.png", XamlCreator.GetXaml(XamlCreator.ObjType.LIGHT_GREEN));


            AddLibraryComponent(new RotateImage(),
                                DesignerIconResources.STRING_ROTATEIMAGEICON,
                                DesignerIconResources.STRING_CATEGORY_DIGITALINDICATORS,
                                "/SelriVo.Designer;component/Images/RotateImage.png", XamlCreator.GetXaml(XamlCreator.ObjType.ROTATEIMAGE));

            AddLibraryComponent(new Movie(),
                                DesignerIconResources.STRING_MOVIE,
                                DesignerIconResources.STRING_CATEGORY_DIGITALINDICATORS,
                                "/SelriVo.Designer;component/Images/Movie.png", XamlCreator.GetXaml(XamlCreator.ObjType.MOVIE));

            AddLibraryComponent(new SwitchImage(),
                                DesignerIconResources.STRING_SWITCHIMAGEICON,
                                DesignerIconResources.STRING_CATEGORY_DIGITALINDICATORS,
                                "/SelriVo.Designer;component/Images/SwitchImage.png", XamlCreator.GetXaml(XamlCreator.ObjType.SWITCHIMAGE));

            AddLibraryComponent(new Switch(), DesignerIconResources.STRING_SWITCH, DesignerIconResources.STRING_CATEGORY_DIGITALINDICATORS, "/SelriVo.Designer;component/Images/Switch.png", XamlCreator.GetXaml(XamlCreator.ObjType.SWITCH));

            // The NUMERICNDICATOR category starts here and gets the third expander, after
            // DIGITALINDICATORS.
            AddLibraryComponent(new TextDisplay(),
                                DesignerIconResources.STRING_TEXTDISPLAY,
                                DesignerIconResources.STRING_CATEGORY_NUMERICNDICATOR,
                                "/SelriVo.Designer;component/Images/TextDisplay.png", XamlCreator.GetXaml(XamlCreator.ObjType.TEXT_SENSORS));

            AddLibraryComponent(new RadialGauge(),
                                DesignerIconResources.STRING_RADIALGAUGE,
                                DesignerIconResources.STRING_CATEGORY_NUMERICNDICATOR,
                                "/SelriVo.Designer;component/Images/RadialGauge.png", XamlCreator.GetXaml(XamlCreator.ObjType.RADIALGAUGE));

            // This entry names DIGITALINDICATORS again. The lookup finds that category, so the
            // status image is appended to the existing digital list after Switch rather than
            // placed among the NUMERICNDICATOR entries, and the NUMERICNDICATOR expander stays
            // below it.
            AddLibraryComponent(new StatusImage(),
                                DesignerIconResources.STRING_STATUSIMAGEICON,
                                DesignerIconResources.STRING_CATEGORY_DIGITALINDICATORS,
                                "/SelriVo.Designer;component/Images/StatusImage.png", XamlCreator.GetXaml(XamlCreator.ObjType.STATUSIMAGE));

            AddLibraryComponent(new LinearGauge(),
                                DesignerIconResources.STRING_LINEARGAUGE,
                                DesignerIconResources.STRING_CATEGORY_NUMERICNDICATOR, 
                                "/SelriVo.Designer;component/Images/LinearGauge.png", XamlCreator.GetXaml(XamlCreator.ObjType.LINEAR_GAUGE));

            // TextDisplay is used by three entries (text block, text display, setpoint display),
            // each with its own category, image and markup.
            AddLibraryComponent(new TextDisplay(),
                                DesignerIconResources.STRING_SETPOINTDISPLAY,
                                DesignerIconResources.STRING_CATEGORY_NUMERICNDICATOR,
                                "/SelriVo.Designer;component/Images/SetpointDisplay.png", XamlCreator.GetXaml(XamlCreator.ObjType.SETPOINT_DISPLAY));

            // The switches category begins here; the selector, the three switches and the lamp all
            // use SwitchImage.
            AddLibraryComponent(new SwitchImage(),
                                DesignerIconResources.STRING_SELECTORICON,
                                DesignerIconResources.STRING_CATEGORY_SWITCHES,
                                "/SelriVo.Designer;component/Images/Selector.png", XamlCreator.GetXaml(XamlCreator.ObjType.SELECTOR));

            AddLibraryComponent(new SwitchImage(),
                                DesignerIconResources.STRING_SWITCH_01,
                                DesignerIconResources.STRING_CATEGORY_SWITCHES,
                                "/SelriVo.Designer;component/Images/Switch_01.png", XamlCreator.GetXaml(XamlCreator.ObjType.SWITCH_01));

            AddLibraryComponent(new SwitchImage(),
                                DesignerIconResources.STRING_SWITCH_02,
                                DesignerIconResources.STRING_CATEGORY_SWITCHES,
                                "/SelriVo.Designer;component/Images/Switch_02.png", XamlCreator.GetXaml(XamlCreator.ObjType.SWITCH_02));

            AddLibraryComponent(new SwitchImage(),
                                DesignerIconResources.STRING_SWITCH_03,
                                DesignerIconResources.STRING_CATEGORY_SWITCHES,
                                "/SelriVo.Designer;component/Images/heatcool.png", XamlCreator.GetXaml(XamlCreator.ObjType.SWITCH_03));

            AddLibraryComponent(new SwitchImage(),
                                DesignerIconResources.STRING_LAMP_01,
                                DesignerIconResources.STRING_CATEGORY_SWITCHES,
                                "/SelriVo.Designer;component/Images/Lamp_01.png", XamlCreator.GetXaml(XamlCreator.ObjType.LAMP_01));

            // Pump core here and fan core in the AHU category both point at Fan.png. Sharing an
            // image path only shares the picture; each entry keeps its own label and markup.
            AddLibraryComponent(new RotateImage(),
                                DesignerIconResources.STRING_PUMPCOREICON,
                                DesignerIconResources.STRING_CATEGORY_FANSPUMPS,
                                "/SelriVo.Designer;component/Images/Fan.png", XamlCreator.GetXaml(XamlCreator.ObjType.PUMPCORE));

            AddLibraryComponent(new ExtendedImage(),
                                DesignerIconResources.STRING_PUMP_03,
                                DesignerIconResources.STRING_CATEGORY_FANSPUMPS,
                                "/SelriVo.Designer;component/Images/Pump_03.png", XamlCreator.GetXaml(XamlCreator.ObjType.PUMP_03));

            AddLibraryComponent(new ExtendedImage(),
                                DesignerIconResources.STRING_PUMP_04,
                                DesignerIconResources.STRING_CATEGORY_FANSPUMPS,
                                "/SelriVo.Designer;component/Images/Pump_04.png", XamlCreator.GetXaml(XamlCreator.ObjType.PUMP_04));

            AddLibraryComponent(new Pipe(),
                    DesignerIconResources.STRING_PIPE,
                    DesignerIconResources.STRING_CATEGORY_PIPES,
                    "/SelriVo.Designer;component/Images/Pipe.png", XamlCreator.GetXaml(XamlCreator.ObjType.PIPE));

            AddLibraryComponent(new ExtendedImage(),
                                DesignerIconResources.STRING_BLEND_01,
                                DesignerIconResources.STRING_CATEGORY_PIPES,
                                "/SelriVo.Designer;component/Images/Blend.png", XamlCreator.GetXaml(XamlCreator.ObjType.BLEND_01));

            AddLibraryComponent(new ExtendedImage(),
                                DesignerIconResources.STRING_T_01,
                                DesignerIconResources.STRING_CATEGORY_PIPES,
                                "/SelriVo.Designer;component/Images/T.png", XamlCreator.GetXaml(XamlCreator.ObjType.T_01));

            AddLibraryComponent(new ExtendedImage(),
                                DesignerIconResources.STRING_CROSS_01,
                                DesignerIconResources.STRING_CATEGORY_PIPES,
                                "/SelriVo.Designer;component/Images/Cross.png", XamlCreator.GetXaml(XamlCreator.ObjType.CROSS_01));

            AddLibraryComponent(new ExtendedImage(),
                                DesignerIconResources.STRING_VALVE3W_01,
                                DesignerIconResources.STRING_CATEGORY_PIPES,
                                "/SelriVo.Designer;component/Images/Valve3W.png", XamlCreator.GetXaml(XamlCreator.ObjType.VALVE3W_01));

            AddLibraryComponent(new ExtendedImage(),
                                DesignerIconResources.STRING_VALVE2W_01,
                                DesignerIconResources.STRING_CATEGORY_PIPES,
                                "/SelriVo.Designer;component/Images/Valve2W.png", XamlCreator.GetXaml(XamlCreator.ObjType.VALVE2W_01));

            AddLibraryComponent(new ExtendedImage(),
                                DesignerIconResources.STRING_JOIN_01,
                                DesignerIconResources.STRING_CATEGORY_PIPES,
                                "/SelriVo.Designer;component/Images/Join.png", XamlCreator.GetXaml(XamlCreator.ObjType.JOIN_01));

            AddLibraryComponent(new ExtendedImage(),
                                DesignerIconResources.STRING_COLLECTOR_01,
                                DesignerIconResources.STRING_CATEGORY_PIPES,
                                "/SelriVo.Designer;component/Images/Collettore.png", XamlCreator.GetXaml(XamlCreator.ObjType.COLLECTOR_01));

            AddLibraryComponent(new ExtendedImage(),
                                DesignerIconResources.STRING_EQUIL_01,
                                DesignerIconResources.STRING_CATEGORY_PIPES,
                                "/SelriVo.Designer;component/Images/Equilibratore.png", XamlCreator.GetXaml(XamlCreator.ObjType.EQUILIB_01));

            // The boilers category begins here; its fire entry further down uses Movie instead of
            // ExtendedImage.
            AddLibraryComponent(new ExtendedImage(), DesignerIconResources.STRING_BOILER_01, DesignerIconResources.STRING_CATEGORY_BOILERS, "/SelriVo.Designer;component/Images/Boiler.png", XamlCreator.GetXaml(XamlCreator.ObjType.BOILER_01));

            AddLibraryComponent(new ExtendedImage(),
                                DesignerIconResources.STRING_TANK_01,
                                DesignerIconResources.STRING_CATEGORY_BOILERS,
                                "/SelriVo.Designer;component/Images/Tank.png", XamlCreator.GetXaml(XamlCreator.ObjType.TANK_01));

            AddLibraryComponent(new ExtendedImage(),
                                DesignerIconResources.STRING_TANK_02,
                                DesignerIconResources.STRING_CATEGORY_BOILERS,
                                "/SelriVo.Designer;component/Images/Tank_02.png", XamlCreator.GetXaml(XamlCreator.ObjType.TANK_02));

            AddLibraryComponent(new ExtendedImage(),
                                DesignerIconResources.STRING_EXCHANGER_01,
                                DesignerIconResources.STRING_CATEGORY_BOILERS,
                                "/SelriVo.Designer;component/Images/Exchanger_01.png", XamlCreator.GetXaml(XamlCreator.ObjType.EXCHANGER_01));

            AddLibraryComponent(new Movie(),
                                DesignerIconResources.STRING_FIRE_01,
                                DesignerIconResources.STRING_CATEGORY_BOILERS,
                                "/SelriVo.Designer;component/Images/Burner.png", XamlCreator.GetXaml(XamlCreator.ObjType.FIRE_01));

            AddLibraryComponent(new ExtendedImage(),
                                DesignerIconResources.STRING_CHILLER_01,
                                DesignerIconResources.STRING_CATEGORY_CHILLERS,
                                "/SelriVo.Designer;component/Images/Chiller_01.png", XamlCreator.GetXaml(XamlCreator.ObjType.CHILLER_01));

            AddLibraryComponent(new ExtendedImage(),
                                DesignerIconResources.STRING_AHU_01,
                                DesignerIconResources.STRING_CATEGORY_AHU,
                                "/SelriVo.Designer;component/Images/Fan_01.png", XamlCreator.GetXaml(XamlCreator.ObjType.AHU_01));

            AddLibraryComponent(new RotateImage(),
                                DesignerIconResources.STRING_FANCOREICON,
                                DesignerIconResources.STRING_CATEGORY_AHU,
                                "/SelriVo.Designer;component/Images/Fan.png", XamlCreator.GetXaml(XamlCreator.ObjType.FANCORE));

            AddLibraryComponent(new ExtendedImage(),
                                DesignerIconResources.STRING_AHU_02,
                                DesignerIconResources.STRING_CATEGORY_AHU,
                                "/SelriVo.Designer;component/Images/Module_01.png", XamlCreator.GetXaml(XamlCreator.ObjType.AHU_02));

            AddLibraryComponent(new ExtendedImage(),
                                DesignerIconResources.STRING_AHU_10,
                                DesignerIconResources.STRING_CATEGORY_AHU,
                                "/SelriVo.Designer;component/Images/Module_02.png", XamlCreator.GetXaml(XamlCreator.ObjType.AHU_10));

            AddLibraryComponent(new ExtendedImage(),
                                DesignerIconResources.STRING_AHU_13,
                                DesignerIconResources.STRING_CATEGORY_AHU,
                                "/SelriVo.Designer;component/Images/Module_03.png", XamlCreator.GetXaml(XamlCreator.ObjType.AHU_13));

            AddLibraryComponent(new ExtendedImage(),
                                DesignerIconResources.STRING_AHU_14,
                                DesignerIconResources.STRING_CATEGORY_AHU,
                                "/SelriVo.Designer;component/Images/Module_04.png", XamlCreator.GetXaml(XamlCreator.ObjType.AHU_14));

            AddLibraryComponent(new SwitchImage(),
                                DesignerIconResources.STRING_AHU_03,
                                DesignerIconResources.STRING_CATEGORY_AHU,
                                "/SelriVo.Designer;component/Images/Humi.png", XamlCreator.GetXaml(XamlCreator.ObjType.AHU_03));

            // The two filter entries share Filters.png and differ only in label and markup.
            AddLibraryComponent(new ExtendedImage(),
                                DesignerIconResources.STRING_AHU_04,
                                DesignerIconResources.STRING_CATEGORY_AHU,
                                "/SelriVo.Designer;component/Images/Filters.png", XamlCreator.GetXaml(XamlCreator.ObjType.AHU_04));

            AddLibraryComponent(new ExtendedImage(),
                                DesignerIconResources.STRING_AHU_05,
                                DesignerIconResources.STRING_CATEGORY_AHU,
                                "/SelriVo.Designer;component/Images/Filters.png", XamlCreator.GetXaml(XamlCreator.ObjType.AHU_05));

            AddLibraryComponent(new ExtendedImage(),
                                DesignerIconResources.STRING_AHU_06,
                                DesignerIconResources.STRING_CATEGORY_AHU,
                                "/SelriVo.Designer;component/Images/AirExchanger_01.png", XamlCreator.GetXaml(XamlCreator.ObjType.AHU_06));

            AddLibraryComponent(new ExtendedImage(),
                                DesignerIconResources.STRING_AHU_12,
                                DesignerIconResources.STRING_CATEGORY_AHU,
                                "/SelriVo.Designer;component/Images/AirExchanger_04.png", XamlCreator.GetXaml(XamlCreator.ObjType.AHU_12));

            AddLibraryComponent(new ExtendedImage(),
                                DesignerIconResources.STRING_AHU_07,
                                DesignerIconResources.STRING_CATEGORY_AHU,
                                "/SelriVo.Designer;component/Images/AirExchanger_02.png", XamlCreator.GetXaml(XamlCreator.ObjType.AHU_07));

            AddLibraryComponent(new SwitchImage(),
                                DesignerIconResources.STRING_AHU_15,
                                DesignerIconResources.STRING_CATEGORY_AHU,
                                "/SelriVo.Designer;component/Images/AirExchanger_02_F.png", XamlCreator.GetXaml(XamlCreator.ObjType.AHU_15));

            AddLibraryComponent(new SwitchImage(),
                                DesignerIconResources.STRING_AHU_09,
                                DesignerIconResources.STRING_CATEGORY_AHU,
                                "/SelriVo.Designer;component/Images/AirExchanger_03.png", XamlCreator.GetXaml(XamlCreator.ObjType.AHU_09));

            AddLibraryComponent(new ExtendedImage(),
                                DesignerIconResources.STRING_AHU_08,
                                DesignerIconResources.STRING_CATEGORY_AHU,
                                "/SelriVo.Designer;component/Images/Close_01.png", XamlCreator.GetXaml(XamlCreator.ObjType.AHU_08));

            AddLibraryComponent(new ExtendedImage(),
                                DesignerIconResources.STRING_AHU_11,
                                DesignerIconResources.STRING_CATEGORY_AHU,
                                "/SelriVo.Designer;component/Images/Close_02.png", XamlCreator.GetXaml(XamlCreator.ObjType.AHU_11));

            AddLibraryComponent(new ExtendedImage(),
                                DesignerIconResources.STRING_DUCT_01,
                                DesignerIconResources.STRING_CATEGORY_AHU,
                                "/SelriVo.Designer;component/Images/Duct_01.png", XamlCreator.GetXaml(XamlCreator.ObjType.DUCT_01));

            AddLibraryComponent(new ExtendedImage(),
                                DesignerIconResources.STRING_DUCT_02,
                                DesignerIconResources.STRING_CATEGORY_AHU,
                                "/SelriVo.Designer;component/Images/Duct_02.png", XamlCreator.GetXaml(XamlCreator.ObjType.DUCT_02));

            AddLibraryComponent(new ExtendedImage(),
                                DesignerIconResources.STRING_DUCT_03,
                                DesignerIconResources.STRING_CATEGORY_AHU,
                                "/SelriVo.Designer;component/Images/Duct_03.png", XamlCreator.GetXaml(XamlCreator.ObjType.DUCT_03));

            AddLibraryComponent(new ExtendedImage(),
                                DesignerIconResources.STRING_DUCT_BLEND_01,
                                DesignerIconResources.STRING_CATEGORY_AHU,
                                "/SelriVo.Designer;component/Images/Duct_Blend_01.png", XamlCreator.GetXaml(XamlCreator.ObjType.DUCT_BLEND_01));

            AddLibraryComponent(new ExtendedImage(),
                                DesignerIconResources.STRING_SENSOR_01,
                                DesignerIconResources.STRING_CATEGORY_SENSORS,
                                "/SelriVo.Designer;component/Images/Pipe_T.png", XamlCreator.GetXaml(XamlCreator.ObjType.SENSOR_01));

            AddLibraryComponent(new ExtendedImage(),
                                DesignerIconResources.STRING_SENSOR_02,
                                DesignerIconResources.STRING_CATEGORY_SENSORS,
                                "/SelriVo.Designer;component/Images/Duct_T.png", XamlCreator.GetXaml(XamlCreator.ObjType.SENSOR_02));

            AddLibraryComponent(new ExtendedImage(),
                                DesignerIconResources.STRING_SENSOR_03,
                                DesignerIconResources.STRING_CATEGORY_SENSORS,
                                "/SelriVo.Designer;component/Images/Duct_UR.png", XamlCreator.GetXaml(XamlCreator.ObjType.SENSOR_03));

            AddLibraryComponent(new ExtendedImage(),
                                DesignerIconResources.STRING_SENSOR_04,
                                DesignerIconResources.STRING_CATEGORY_SENSORS,
                                "/SelriVo.Designer;component/Images/Duct_DP.png", XamlCreator.GetXaml(XamlCreator.ObjType.SENSOR_04));

            // The three switchgear selectors share MT.png, so in the list only their labels tell
            // them apart.
            AddLibraryComponent(new SwitchImage(),
                                DesignerIconResources.STRING_SELECTOR_MT4,
                                DesignerIconResources.STRING_CATEGORY_SWITCHGEAR,
                                "/SelriVo.Designer;component/Images/MT.png", XamlCreator.GetXaml(XamlCreator.ObjType.SWITCHIMAGE_MT4));

            AddLibraryComponent(new SwitchImage(),
                                DesignerIconResources.STRING_SELECTOR_MT3,
                                DesignerIconResources.STRING_CATEGORY_SWITCHGEAR,
                                "/SelriVo.Designer;component/Images/MT.png", XamlCreator.GetXaml(XamlCreator.ObjType.SWITCHIMAGE_MT3));

            AddLibraryComponent(new SwitchImage(),
                                DesignerIconResources.STRING_SELECTOR_MT2,
                                DesignerIconResources.STRING_CATEGORY_SWITCHGEAR,
                                "/SelriVo.Designer;component/Images/MT.png", XamlCreator.GetXaml(XamlCreator.ObjType.SWITCHIMAGE_MT2));

            AddLibraryComponent(new ExtendedImage(),
			                    DesignerIconResources.STRING_HVACSYMBOL,
			                    DesignerIconResources.STRING_CATEGORY_CAD,
                                "/SelriVo.Designer;component/Images/HVAC_Symbol.png", XamlCreator.GetXaml(XamlCreator.ObjType.SYM_HVAC));

			AddLibraryComponent(new ExtendedImage(),
			                    DesignerIconResources.STRING_PIPESYMBOL,
			                    DesignerIconResources.STRING_CATEGORY_CAD,
                                "/SelriVo.Designer;component/Images/Hydronic_Symbol.png", XamlCreator.GetXaml(XamlCreator.ObjType.SYM_HYDRONIC));

            AddLibraryComponent(new ExtendedImage(),
			                    DesignerIconResources.STRING_ELECTRICSYMBOL,
			                    DesignerIconResources.STRING_CATEGORY_CAD,
                                "/SelriVo.Designer;component/Images/Electrical_Symbol.png", XamlCreator.GetXaml(XamlCreator.ObjType.SYM_ELECTRIC));

            AddLibraryComponent(new ExtendedImage(),
			                    DesignerIconResources.STRING_JUNCTION,
			                    DesignerIconResources.STRING_CATEGORY_CAD,
                                "/SelriVo.Designer;component/Images/Junction.png", XamlCreator.GetXaml(XamlCreator.ObjType.SYM_JUNCTION));

			// Command entries form the last built-in category, and each one is an ExtendedImage
			// with its own command markup.
			AddLibraryComponent(new ExtendedImage(),
			                    DesignerIconResources.STRING_COMMAND_OPENSYNOPTIC,
			                    DesignerIconResources.STRING_CATEGORY_COMMAND,
                                "/SelriVo.Designer;component/Images/home.png", XamlCreator.GetXaml(XamlCreator.ObjType.COMMAND_OPEN_SYNOPTIC));

			AddLibraryComponent(new ExtendedImage(),
			                    DesignerIconResources.STRING_COMMAND_OPENEVENTSLOG,
			                    DesignerIconResources.STRING_CATEGORY_COMMAND,
                                "/SelriVo.Designer;component/Images/eventslog.png", XamlCreator.GetXaml(XamlCreator.ObjType.COMMAND_OPEN_EVENTSLOG));

			AddLibraryComponent(new ExtendedImage(),
			                    DesignerIconResources.STRING_COMMAND_OPENALARMSLOG,
			                    DesignerIconResources.STRING_CATEGORY_COMMAND,
                                "/SelriVo.Designer;component/Images/alarmslog.png", XamlCreator.GetXaml(XamlCreator.ObjType.COMMAND_OPEN_ALARMSLOG));

            AddLibraryComponent(new ExtendedImage(),
                                DesignerIconResources.STRING_COMMAND_OPENALARMS,
                                DesignerIconResources.STRING_CATEGORY_COMMAND,
                                "/SelriVo.Designer;component/Images/alarm.png", XamlCreator.GetXaml(XamlCreator.ObjType.COMMAND_OPEN_ALARMS));

			AddLibraryComponent(new ExtendedImage(),
			                    DesignerIconResources.STRING_COMMAND_OPENSCHEDULERS,
			                    DesignerIconResources.STRING_CATEGORY_COMMAND,
                                "/SelriVo.Designer;component/Images/schedulers.png", XamlCreator.GetXaml(XamlCreator.ObjType.COMMAND_OPEN_SCHEDULERS));

			AddLibraryComponent(new ExtendedImage(),
			                    DesignerIconResources.STRING_COMMAND_OPENCHARTS,
			                    DesignerIconResources.STRING_CATEGORY_COMMAND,
                                "/SelriVo.Designer;component/Images/charts.png", XamlCreator.GetXaml(XamlCreator.ObjType.COMMAND_OPEN_CHARTS));

            AddLibraryComponent(new ExtendedImage(),
                                DesignerIconResources.STRING_COMMAND_WRITE_DATA,
                                DesignerIconResources.STRING_CATEGORY_COMMAND,
                                "/SelriVo.Designer;component/Images/buttonon.png", XamlCreator.GetXaml(XamlCreator.ObjType.COMMAND_WRITE_DATA));

            SEBinding bind = new SEBinding();
            
        }

        /// <summary>
        /// Adds one entry for the built-in library. It finds or creates the category's expander and
        /// list box, builds the item's bitmap from the image path, then adds a ToolBoxItem and sets
        /// its Xaml. Category names are matched as given, so two calls with the same name share one
        /// list.
        /// </summary>
        private void AddLibraryComponent( FrameworkElement component,
                                          string displayname,
                                          string categoryname,
                                          string image,
                                          string xaml) {

            CategoryItem category = new CategoryItem();
            category.DisplayName = categoryname;

            // A null result is treated as no category of this name yet and sends control into the
            // creation block below.
            CategoryItem categoryFound = CategoryItem.Find(m_categories, categoryname);

            // Creates the category UI once: a list box styled for toolbox items inside an expander
            // whose header is the category name. The new category is recorded in m_categories and
            // its expander is appended to stkControls.
            if (categoryFound == null) {
                categoryFound = new CategoryItem();
                Expander expander = new Expander();

                ListBox lb = new ListBox();
                // A null brush paints no list background, and it also leaves the empty area of the
                // list out of hit testing, so presses there fall through to whatever lies beneath.
                lb.Background = null;
                // Single selection limits SelectedItem to the one item the user pressed, and that
                // item is what the move handler puts into the drag data.
                lb.SelectionMode = System.Windows.Controls.SelectionMode.Single;
                // FindResource throws when the key is found neither in this control's resources
                // nor higher up, so the style must be declared under exactly this key.
                lb.Style = (Style)this.FindResource("toolboxitemsstyle");
                lb.Foreground = new SolidColorBrush(Colors.Black);
                lb.Margin = new Thickness(2);
                // Preview (tunnelling) events reach the toolbox before the list box items handle
                // them. All three handlers are shared by every built-in list and work through the
                // same m_isdragging flag.
                lb.PreviewMouseLeftButtonDown += new MouseButtonEventHandler(listbox_PreviewMouseLeftButtonDown);
                lb.PreviewMouseLeftButtonUp += new MouseButtonEventHandler(listbox_PreviewMouseLeftButtonUp);
                lb.PreviewMouseMove += new MouseEventHandler(listbox_PreviewMouseMove);

                expander.Content = lb;

                // The expander is stored on the category so that later calls with the same name
                // reach the same list box through Expander.Content.
                categoryFound.Expander = expander;
                categoryFound.DisplayName = categoryname;
                expander.Header = categoryname;
                m_categories.Add(categoryFound);
                // Appending to the stack panel fixes the on-screen order of the expanders: the
                // first category created is the topmost.
                stkControls.Children.Add(expander);
            }            

            System.Windows.Media.Imaging.BitmapImage bmp = null;
            // A null or empty path leaves bmp null, and the item is then shown without a picture.
            if (image != null && image != "") {
                // The path is a relative pack-style URI ("/assembly;component/...") that WPF
                // resolves against the application. The image must be built as a Resource into
                // SelriVo.Designer, or the bitmap fails when it is first rendered.
                bmp = new System.Windows.Media.Imaging.BitmapImage(new Uri(image, UriKind.Relative));
            }

            // The item is created with an empty second argument. The XamlCreator markup is
            // assigned to Xaml after the item is already in the list.
            ToolBoxItem item = new ToolBoxItem(displayname, "", bmp, component);
            (categoryFound.Expander.Content as ListBox).Items.Add(item);
            item.Xaml = xaml;            
        }

        /// <summary>
        /// Records where the left button went down. As a preview handler it runs before the list
        /// box changes its selection.
        /// </summary>
        private void listbox_PreviewMouseLeftButtonDown(object sender, System.Windows.Input.MouseButtonEventArgs e) {
            m_startDragPoint = e.GetPosition(null);
        }

        /// <summary>
        /// Releasing the button over a built-in list clears the drag flag, which readies the list
        /// for the next press.
        /// </summary>
        private void listbox_PreviewMouseLeftButtonUp(object sender, System.Windows.Input.MouseButtonEventArgs e) {
            m_isdragging = false;
        }

        /// <summary>
        /// Starts a drag of the selected toolbox item on the first mouse move with the left button
        /// held. DragDrop.DoDragDrop does not return until the drop completes or is cancelled, so
        /// the flag is cleared on the line right after it.
        /// </summary>
        private void listbox_PreviewMouseMove(object sender, System.Windows.Input.MouseEventArgs e) {
            // Any exception thrown while starting or running the drag is caught and discarded
            // here, so it ends the mouse move without propagating further.
            try {
                // A drag starts only once per press: the flag stays set until the drag ends or the
                // left button is released over the list, so further mouse moves during the same
                // press don't start a second DoDragDrop.
                if (!m_isdragging &&
                    e.LeftButton == System.Windows.Input.MouseButtonState.Pressed) {
                    // The sender is the list box whose handler fired. The DependencyObject check
                    // guards the cast that supplies the drag source.
                    if (sender is DependencyObject) {

                        // When a synoptic is open, its path markers and selection are cleared
                        // before the drag. With none open, the drag still goes ahead.
                        if (EditorHelper.CurrentSynoptic != null) {
                            EditorHelper.CurrentSynoptic.ClearPathMarkers();
                            EditorHelper.CurrentSynoptic.ClearSelection();
                        }

                        m_isdragging = true;

                        // The payload is the selected ToolBoxItem under the custom format name
                        // "iconFormat", and a drop target must ask for this same name to get it
                        // back. Copy is the only effect offered.
                        DataObject data = new DataObject("iconFormat", ((sender as ListBox).SelectedItem));
                        DragDrop.DoDragDrop(sender as DependencyObject, data, DragDropEffects.Copy);
                        // Cleared once the drag returns. For lists added by the public overload
                        // this is the only reset, because those lists have no button-up handler.
                        m_isdragging = false;
                    }
                }
            } catch {
            }
        }


        /// <summary>
        /// Adds an entry for an icon class. Its category comes from ToolBoxCategoryAttribute and
        /// its label from ToolBoxDisplayNameAttribute, both searched on the type and its base
        /// classes. The category name is used as given, while the display name is a key looked up
        /// in DesignerIconResources.
        /// </summary>
        public void AddLibraryComponent(SelriVo.Icons.IconBase component) {
            string categoryname = "";
            object[] attrs = component.GetType().GetCustomAttributes(typeof(ToolBoxCategoryAttribute), true);
            // When several matching attributes are found, only the first is read.
            if (attrs.Length > 0) {
                categoryname = ((ToolBoxCategoryAttribute)attrs[0]).CategoryName;
            } else {
                // Fallback for types with no category attribute: all such types share one common
                // controls expander.
                categoryname = DesignerIconResources.STRING_COMMON_CONTROLS;
            }

            CategoryItem category = new CategoryItem();
            category.DisplayName = categoryname;

            // Same find-or-create step as in the private overload and the same m_categories list,
            // so an attribute naming a built-in category adds the entry to that built-in list.
            CategoryItem categoryFound = CategoryItem.Find(m_categories, categoryname);

            // Lists created here get only the button-down and move handlers, and they keep the
            // default list box style and background.
            if (categoryFound == null) {
                categoryFound = new CategoryItem();
                Expander expander = new Expander();

                ListBox lb = new ListBox();
                lb.PreviewMouseLeftButtonDown += new MouseButtonEventHandler(listbox_PreviewMouseLeftButtonDown);
                lb.PreviewMouseMove += new MouseEventHandler(listbox_PreviewMouseMove);

                expander.Content = lb;
                categoryFound.Expander = expander;

                categoryFound.DisplayName = categoryname;
                expander.Header = categoryname;
                m_categories.Add(categoryFound);
                stkControls.Children.Add(expander);
            }

            // The item stores the component and a Xaml element of its type, which declares the
            // type's own namespace; no image is stored, and the display name is set below when the
            // attribute is present.
            Type type = component.GetType();
            // Example: a type Foo in namespace A.B from assembly A gives the markup <ext:Foo
            // xmlns:ext="clr-namespace:A.B;assembly=A" />. The assembly part is the simple name,
            // without version or key, and the item starts with an empty display name and no image.
            ToolBoxItem item = new ToolBoxItem("", "<ext:" + type.Name + " xmlns:ext=\"clr-namespace:" + type.Namespace + ";assembly=" + type.Assembly.GetName().Name + "\" />", null, component);            
            (categoryFound.Expander.Content as ListBox).Items.Add(item);

            // The display name attribute is read after the item is added, so the label is set on
            // an item that is already in the list.
            attrs = component.GetType().GetCustomAttributes(typeof(ToolBoxDisplayNameAttribute), true);
            if (attrs.Length > 0) {
                // ResourceManager.GetString returns null when the key has no entry, so an
                // attribute naming a missing resource leaves a null display name. Without the
                // attribute the name stays empty.
                item.DisplayName = DesignerIconResources.ResourceManager.GetString(((ToolBoxDisplayNameAttribute)attrs[0]).DisplayName);
            }
        }

        /// <summary>
        /// A mouse press on the panel asks the open synoptic to import a library, passing null for
        /// both event arguments. With no open synoptic it does nothing.
        /// </summary>
        private void StackPanel_MouseDown(object sender, System.Windows.Input.MouseButtonEventArgs e) {
            if (EditorHelper.CurrentSynoptic != null) {
                EditorHelper.CurrentSynoptic.CommandImportLibrary(null, null);
            }
        }
    }
}
