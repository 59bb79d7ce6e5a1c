/*
 * Turns a widget kind into the text of a XAML element for the designer's canvas, with a fixed
 * default size and look for each kind. The ObjType enum names every kind and, near its end, adds
 * aliases that share the value of an earlier kind, so both methods treat an alias exactly like its
 * target. GetXaml gives a plain element with literal attributes. GetParametrizedXaml handles a
 * smaller set of kinds: it bakes the given description into the element and leaves numbered
 * placeholders that bind it to data items. Neither method holds state, and any kind without a case
 * yields an empty string.
 */
using System;
using System.Windows;
using System.Windows.Media;
using System.Windows.Controls;
using System.Windows.Markup;
using System.Windows.Shapes;

namespace SelriVo.Designer
{
    /// <summary>
    /// Both methods are static and build each result from string literals, so calls need no setup
    /// and can come in any order.
    /// </summary>
    public class  XamlCreator
    {
        /// <summary>
        /// Only TEXT_BLOCK has an explicit value, 0, and every later named member takes the next
        /// integer in order, so LINE is 1 and LIGHT_GREEN is 12. Inserting a member in the middle
        /// therefore renumbers every member after it. The aliases name their targets, so they move
        /// with them.
        /// </summary>
        public enum ObjType {
              TEXT_BLOCK=0,LINE,POLYLINE,POLYGON,ELLIPSE,RECTANGLE,BORDER,MOVIE,IMAGE,
              ALARMLIGHT,LIGHT_RED,LIGHT_BLINKINGRED,LIGHT_GREEN,
              TEXT_SENSORS,TEXT_VALVES,TEXT_VARIABLES,TEXT_MODIFYVARIABLES,ROTATEIMAGE,SWITCHIMAGE,SELECTOR,PUMPCORE,FANCORE,
              SWITCHIMAGE_MT4,SWITCHIMAGE_MT3,SWITCHIMAGE_MT2,SCHEDULER,SCHEDULER_DAILY,PID,RONOFF,CLOCK,
              COMPENSATOR,PUMP_03,PUMP_04,BLEND_01,T_01,CROSS_01,BOILER_01,TANK_01,
              VALVE3W_01,VALVE2W_01,PIPE,SENSOR_01,SENSOR_02,SENSOR_03,SENSOR_04,JOIN_01,
              /// <summary>
              /// AHU_01 to AHU_15 each have their own GetXaml case. The ones built on SwitchImage
              /// carry two pictures and the rest carry one.
              /// </summary>
              CHILLER_01,EXCHANGER_01,AHU_01,AHU_02,AHU_03,AHU_04,AHU_05,AHU_06,AHU_07,AHU_08,AHU_09,AHU_10,AHU_11,AHU_12,AHU_13,AHU_14,AHU_15
                  ,DUCT_01,DUCT_02,DUCT_03,DUCT_BLEND_01,ARROW_01,COLLECTOR_01,EQUILIB_01,
         /// <summary>
         /// The kinds from FIRE_01 down to STATUSIMAGE continue the numbering after EQUILIB_01, one
         /// per line.
         /// </summary>
         FIRE_01,
         SCHEDULERSA,
         SCHEDULERSA_MULTIOUTPUT,
         RONOFFSA,
         PIDSA,
         COMPENSATORSA,
         /// <summary>
         /// In GetXaml each SYM_ kind maps to exactly one fixed symbol picture.
         /// </summary>
         SYM_HVAC,
         SYM_ELECTRIC,
         SYM_HYDRONIC,
         SYM_JUNCTION,
         CHART_01,
         RADIALGAUGE,
         CHART_DATALOGGER,
         TANK_02,
         SWITCH_01,
         SWITCH_02,
         SWITCH_03,
         LAMP_01,
         COMMAND_OPEN_EVENTSLOG,
         COMMAND_OPEN_ALARMSLOG,
         COMMAND_OPEN_ALARMS,
         COMMAND_OPEN_CHARTS,
         COMMAND_OPEN_SCHEDULERS,
         COMMAND_OPEN_SYNOPTIC,
         SETPOINT_DISPLAY,
         SWITCH,
         LINEAR_GAUGE,
              COMMAND_WRITE_DATA,
         COMMAND_WRITE_MULTIDATA,
              STATUSIMAGE,
         // 006's names of the same pictures (the HMI nodes of its blocks, boards and PLCs).
         Value = TEXT_VARIABLES, Analogica = TEXT_VARIABLES, AnalogicaSetpoint = TEXT_MODIFYVARIABLES, STRING = CLOCK,
         /// <summary>
         /// Aliases carry explicit values equal to an earlier member, so they add no new numbers. A
         /// switch cannot list an alias beside its target, because the two labels would be the same
         /// constant and not compile. An alias therefore always gets its target's snippet:
         /// GetXaml(ObjType.PLC) returns the Clock element. Enum.ToString on a shared value is not
         /// guaranteed to give the target's name, so these names should not be round-tripped
         /// through strings.
         /// </summary>
         floatlabelparameter = TEXT_VARIABLES, floateditparameter = TEXT_MODIFYVARIABLES, TextBoxR = LIGHT_GREEN, TextBoxW = SELECTOR,
         EditTextBoxR = TEXT_VARIABLES, EditTextBoxW = TEXT_MODIFYVARIABLES, OPC_DATATELE = TEXT_VARIABLES, OPC_DATATELE_FLOAT = TEXT_VARIABLES,
         DI = LIGHT_GREEN, Light = LIGHT_GREEN, Digitalica = LIGHT_GREEN, boollabelparameter = LIGHT_GREEN, OPC_DATATELE_BOOL = LIGHT_GREEN,
         /// <summary>
         /// OPC_ALARM_RESET maps to COMMAND_WRITE_DATA, which GetParametrizedXaml has no case for,
         /// so that method returns an empty string for this alias. Every other alias in this list
         /// lands on a kind that method handles.
         /// </summary>
         DigitalSetPoint = SELECTOR, booleantextlabelparameter = SELECTOR, OPC_DATATELE_BOOLMARK = SELECTOR, OPC_ALARM_RESET = COMMAND_WRITE_DATA,
         PONOFF = SCHEDULER, ONOFFYEAR_PARAMETRIZED = SCHEDULER, PONOFFDAILY = SCHEDULER_DAILY, PONOFFDAILYMULTI = SCHEDULER_DAILY,
         ONOFFDAILY_PARAMETRIZED = SCHEDULER_DAILY, PONOFFSA = SCHEDULERSA, PONOFFSA_3BAND_3VAR = SCHEDULERSA, PONOFFMULTIOUT = SCHEDULERSA_MULTIOUTPUT,
         RONOFF_GROUP = RONOFF, ANALOGIC_BLOCK_RONOFF = RONOFF, PID_CLASSIC = PID, PIDBlock = PID, HMI_PID_DATA = PID,
         COMPENSATOR_PLOT = COMPENSATOR, COMPENSATOR_NODE = COMPENSATOR, COMPENSATOR_BLOCK = COMPENSATOR, NODO_COMPENSATOR = COMPENSATOR,
         /// <summary>
         /// DATALOGGER resolves to CHART_DATALOGGER, which only GetParametrizedXaml handles;
         /// GetXaml returns an empty string for both names.
         /// </summary>
         DATALOGGER = CHART_DATALOGGER, PLC = CLOCK
        };

        /// <summary>
        /// Returns the unbound default markup for a kind: a single self-closing element with
        /// literal sizes, colors and picture paths. The elements use the sei prefix and the text
        /// declares no xmlns, so whatever parses it must map that prefix first. A kind without a
        /// case falls to the default and returns an empty string. CHART_DATALOGGER is the only
        /// named kind that does, along with any integer cast to ObjType that matches no member.
        /// </summary>
        public static string GetXaml(XamlCreator.ObjType objtype)
        {
            // Cases are grouped by look rather than in enum order. Order does not affect the
            // result, because each label is a distinct constant.
            switch (objtype)
            {
                // Dashed horizontal rule: the path runs from (0,0) to (100,0) inside a 100 by 1
                // box. StrokeDashArray 3 3 makes each dash and each gap three stroke thicknesses
                // long, here 3 × 0.5 = 1.5 units.
                case XamlCreator.ObjType.LINE:
                    return "<Path  Stroke=\"Black\" Width=\"100\" Height=\"1\" StrokeDashArray=\"3 3\" Data=\"M0,0 L100,0\" StrokeThickness=\"0.5\" />";
                // Three segments trace a step (right 100, down 100, right 100), which fills the
                // 200 by 100 box exactly.
                case XamlCreator.ObjType.POLYLINE:
                    return "<Path  Stroke=\"Black\" Width=\"200\" Height=\"100\" StrokeDashArray=\"3 3\" Data=\"M0,0 L100,0 L100,100 L200,100\" StrokeThickness=\"0.5\" />";
                // Closed square: Z joins (0,100) back to (0,0). StrokeDashArray 1 0 means a dash
                // of 1 and a gap of 0, which draws a solid outline.
                case XamlCreator.ObjType.POLYGON:
                    return "<Path  Stroke=\"Black\" Fill=\"Yellow\" Width=\"100\" StrokeDashArray=\"1 0\" Height=\"100\" Data=\"M0,0 L100,0 L100,100 L0,100 Z\" />";
                case XamlCreator.ObjType.RECTANGLE:
                    return "<Rectangle  Width=\"100\" Height=\"100\" Stroke=\"Black\" Fill=\"Blue\" />";
                // Colors are ARGB hex, so FF as the first pair makes both brushes fully opaque.
                case XamlCreator.ObjType.BORDER:
                    return "<Border  Width=\"150\" Height=\"220\" Background=\"#FFF0F0F0\" BorderBrush=\"#FFE0E0E0\" CornerRadius=\"10\" BorderThickness=\"1\" />";
                case XamlCreator.ObjType.ELLIPSE:
                    return "<Ellipse  Width=\"100\" Height=\"100\" Stroke=\"Black\" Fill=\"Orange\" />";
                // A plain ExtendedImage with no picture source; the other ExtendedImage kinds
                // below add a BackgroundImageSource.
                case XamlCreator.ObjType.IMAGE:
                    return "<sei:ExtendedImage  Width=\"100\" Height=\"100\" Selectable=\"false\" />";
                // Picture paths sit between DEFIMG tags in place of a quoted attribute value. The
                // text is not well-formed XML until each DEFIMG pair is rewritten into a quoted
                // value, and that rewrite has to happen before the markup is parsed.
                case XamlCreator.ObjType.PUMP_03:
                    return "<sei:ExtendedImage BackgroundImageSource=<DEFIMG>\\Fans & Pumps\\Pump_03.png</DEFIMG>   Width=\"60\" Height=\"80\" Selectable=\"false\" />";
                case XamlCreator.ObjType.PUMP_04:
                    return "<sei:ExtendedImage BackgroundImageSource=<DEFIMG>\\Fans & Pumps\\Pump_04.png</DEFIMG> Width=\"110\" Height=\"80\" Selectable=\"false\" />";
                case XamlCreator.ObjType.BLEND_01:
                    return "<sei:ExtendedImage BackgroundImageSource=<DEFIMG>\\Pipes\\Blend_01.png</DEFIMG> Width=\"20\" Height=\"20\" Selectable=\"false\" />";
                case XamlCreator.ObjType.T_01:
                    return "<sei:ExtendedImage BackgroundImageSource=<DEFIMG>\\Pipes\\T_01.png</DEFIMG> Width=\"30\" Height=\"20\" Selectable=\"false\" />";
                case XamlCreator.ObjType.CROSS_01:
                    return "<sei:ExtendedImage BackgroundImageSource=<DEFIMG>\\Pipes\\Cross_01.png</DEFIMG> Width=\"30\" Height=\"30\" Selectable=\"false\" />";
                // PIPE is the one piping kind drawn by its own sei:Pipe element instead of a
                // picture.
                case XamlCreator.ObjType.PIPE:
                    return "<sei:Pipe Width=\"170\" Height=\"10\" Selectable=\"false\" />";
                case XamlCreator.ObjType.ARROW_01:
                    return "<sei:ExtendedImage BackgroundImageSource=<DEFIMG>\\Arrows\\Arrow_01.png</DEFIMG> Width=\"20\" Height=\"10\" Selectable=\"false\" />";

                case XamlCreator.ObjType.JOIN_01:
                    return "<sei:ExtendedImage BackgroundImageSource=<DEFIMG>\\Pipes\\Join_01.png</DEFIMG> Width=\"30\" Height=\"30\" Selectable=\"false\" />";
                case XamlCreator.ObjType.CHILLER_01:
                    return "<sei:ExtendedImage BackgroundImageSource=<DEFIMG>\\Chillers\\Chiller_01.png</DEFIMG> Width=\"220\" Height=\"150\" Selectable=\"false\" />";
                // The four sensor kinds share one picture folder and differ only in picture and
                // box size.
                case XamlCreator.ObjType.SENSOR_01:
                    return "<sei:ExtendedImage BackgroundImageSource=<DEFIMG>\\Sensors\\Pipe_T.png</DEFIMG> Width=\"30\" Height=\"30\" Selectable=\"false\" />";
                case XamlCreator.ObjType.SENSOR_02:
                    return "<sei:ExtendedImage BackgroundImageSource=<DEFIMG>\\Sensors\\Duct_T.png</DEFIMG> Width=\"20\" Height=\"40\" Selectable=\"false\" />";
                case XamlCreator.ObjType.SENSOR_03:
                    return "<sei:ExtendedImage BackgroundImageSource=<DEFIMG>\\Sensors\\Duct_UR.png</DEFIMG> Width=\"20\" Height=\"40\" Selectable=\"false\" />";
                case XamlCreator.ObjType.SENSOR_04:
                    return "<sei:ExtendedImage BackgroundImageSource=<DEFIMG>\\Sensors\\Duct_DP.png</DEFIMG> Width=\"50\" Height=\"30\" Selectable=\"false\" />";
                // Both valve kinds use the same 50 by 70 box, so swapping one for the other keeps
                // the layout.
                case XamlCreator.ObjType.VALVE3W_01:
                    return "<sei:ExtendedImage BackgroundImageSource=<DEFIMG>\\Valves\\Valve3W_01.png</DEFIMG> Width=\"50\" Height=\"70\" Selectable=\"false\" />";
                case XamlCreator.ObjType.VALVE2W_01:
                    return "<sei:ExtendedImage BackgroundImageSource=<DEFIMG>\\Valves\\Valve2W_01.png</DEFIMG> Width=\"50\" Height=\"70\" Selectable=\"false\" />";
                case XamlCreator.ObjType.AHU_01:
                    return "<sei:ExtendedImage BackgroundImageSource=<DEFIMG>\\AHU\\Fan_01.png</DEFIMG> Width=\"100\" Height=\"110\" Selectable=\"false\" />";
                case XamlCreator.ObjType.AHU_02:
                    return "<sei:ExtendedImage BackgroundImageSource=<DEFIMG>\\AHU\\Module_01.png</DEFIMG> Width=\"100\" Height=\"110\" Selectable=\"false\" />";
                // AHU_03, AHU_06, AHU_09 and AHU_15 use SwitchImage with Image0Source and
                // Image1Source, one picture per state. The other AHU kinds carry a single fixed
                // background.
                case XamlCreator.ObjType.AHU_03:
                    return "<sei:SwitchImage  Image0Source=<DEFIMG>\\AHU\\Humi_01_OFF.png</DEFIMG> Image1Source=<DEFIMG>\\AHU\\Humi_01_ON.png</DEFIMG> Width=\"60\" Height=\"110\" Selectable=\"false\" />";
                case XamlCreator.ObjType.AHU_04:
                    return "<sei:ExtendedImage BackgroundImageSource=<DEFIMG>\\AHU\\Filter_01.png</DEFIMG> Width=\"60\" Height=\"110\" Selectable=\"false\" />";
                case XamlCreator.ObjType.AHU_05:
                    return "<sei:ExtendedImage BackgroundImageSource=<DEFIMG>\\AHU\\Filter_02.png</DEFIMG> Width=\"60\" Height=\"110\" Selectable=\"false\" />";
                case XamlCreator.ObjType.AHU_06:
                    return "<sei:SwitchImage  Image0Source=<DEFIMG>\\AHU\\AirExchanger_01_OFF.png</DEFIMG> Image1Source=<DEFIMG>\\AHU\\AirExchanger_01_ON.png</DEFIMG> Width=\"190\" Height=\"220\" Selectable=\"false\" />";
                case XamlCreator.ObjType.AHU_07:
                    return "<sei:ExtendedImage BackgroundImageSource=<DEFIMG>\\AHU\\AirExchanger_02.png</DEFIMG> Width=\"80\" Height=\"110\" Selectable=\"false\" />";
                case XamlCreator.ObjType.AHU_08:
                    return "<sei:ExtendedImage BackgroundImageSource=<DEFIMG>\\AHU\\Close_01.png</DEFIMG> Width=\"120\" Height=\"110\" Selectable=\"false\" />";
                case XamlCreator.ObjType.AHU_09:
                    return "<sei:SwitchImage Image0Source=<DEFIMG>\\AHU\\AirExchanger_03_OFF.png</DEFIMG> Image1Source=<DEFIMG>\\AHU\\AirExchanger_03_ON.png</DEFIMG> Width=\"80\" Height=\"110\" Selectable=\"false\" />";
                case XamlCreator.ObjType.AHU_10:
                    return "<sei:ExtendedImage BackgroundImageSource=<DEFIMG>\\AHU\\Module_02.png</DEFIMG> Width=\"100\" Height=\"110\" Selectable=\"false\" />";
                case XamlCreator.ObjType.AHU_11:
                    return "<sei:ExtendedImage BackgroundImageSource=<DEFIMG>\\AHU\\Close_02.png</DEFIMG> Width=\"60\" Height=\"110\" Selectable=\"false\" />";
                case XamlCreator.ObjType.AHU_12:
                    return "<sei:ExtendedImage BackgroundImageSource=<DEFIMG>\\AHU\\AirExchanger_04.png</DEFIMG> Width=\"180\" Height=\"220\" Selectable=\"false\" />";
                case XamlCreator.ObjType.AHU_13:
                    return "<sei:ExtendedImage BackgroundImageSource=<DEFIMG>\\AHU\\Module_03.png</DEFIMG> Width=\"80\" Height=\"110\" Selectable=\"false\" />";
                case XamlCreator.ObjType.AHU_14:
                    return "<sei:ExtendedImage BackgroundImageSource=<DEFIMG>\\AHU\\Module_04.png</DEFIMG> Width=\"80\" Height=\"110\" Selectable=\"false\" />";
                case XamlCreator.ObjType.AHU_15:
                    return "<sei:SwitchImage  Image0Source=<DEFIMG>\\AHU\\AirExchanger_02_C.png</DEFIMG> Image1Source=<DEFIMG>\\AHU\\AirExchanger_02_H.png</DEFIMG> Width=\"80\" Height=\"110\" Selectable=\"false\" />";

                // DUCT_01 to DUCT_03 share a height of 50 and differ in width, while DUCT_BLEND_01
                // is 60 square.
                case XamlCreator.ObjType.DUCT_01:
                    return "<sei:ExtendedImage BackgroundImageSource=<DEFIMG>\\AHU\\Duct_01.png</DEFIMG> Width=\"20\" Height=\"50\" Selectable=\"false\" />";
                case XamlCreator.ObjType.DUCT_02:
                    return "<sei:ExtendedImage BackgroundImageSource=<DEFIMG>\\AHU\\Duct_02.png</DEFIMG> Width=\"60\" Height=\"50\" Selectable=\"false\" />";
                case XamlCreator.ObjType.DUCT_03:
                    return "<sei:ExtendedImage BackgroundImageSource=<DEFIMG>\\AHU\\Duct_03.png</DEFIMG> Width=\"40\" Height=\"50\" Selectable=\"false\" />";
                case XamlCreator.ObjType.DUCT_BLEND_01:
                    return "<sei:ExtendedImage BackgroundImageSource=<DEFIMG>\\AHU\\Duct_Blend_01.png</DEFIMG> Width=\"60\" Height=\"60\" Selectable=\"false\" />";
                case XamlCreator.ObjType.EQUILIB_01:
                    return "<sei:ExtendedImage BackgroundImageSource=<DEFIMG>\\Pipes\\Equilibratore_01.png</DEFIMG> Width=\"250\" Height=\"250\" Selectable=\"false\" />";
                case XamlCreator.ObjType.COLLECTOR_01:
                    return "<sei:ExtendedImage BackgroundImageSource=<DEFIMG>\\Pipes\\Collettore_01.png</DEFIMG> Width=\"450\" Height=\"40\" Selectable=\"false\" />";
                // TANK_01 and TANK_02 differ only in picture; both are 100 by 170.
                case XamlCreator.ObjType.TANK_01:
                    return "<sei:ExtendedImage BackgroundImageSource=<DEFIMG>\\Boilers\\Tank_01.png</DEFIMG> Width=\"100\" Height=\"170\" Selectable=\"false\" />";
                case XamlCreator.ObjType.TANK_02:
                    return "<sei:ExtendedImage BackgroundImageSource=<DEFIMG>\\Boilers\\Tank_02.png</DEFIMG> Width=\"100\" Height=\"170\" Selectable=\"false\" />";
                case XamlCreator.ObjType.BOILER_01:
                    return "<sei:ExtendedImage BackgroundImageSource=<DEFIMG>\\Boilers\\Boiler_01.png</DEFIMG> Width=\"250\" Height=\"150\" Selectable=\"false\" />";
                // A Movie with three frame sources and IsOn already true, unlike the MOVIE kind,
                // which gets neither frames nor IsOn.
                case XamlCreator.ObjType.FIRE_01:
                    return "<sei:Movie F1Source=<DEFIMG>\\Boilers\\Fire_01.png</DEFIMG> F2Source=<DEFIMG>\\Boilers\\Fire_02.png</DEFIMG> F3Source=<DEFIMG>\\Boilers\\Fire_03.png</DEFIMG> Width=\"80\" Height=\"55\" IsOn=\"true\" Selectable=\"false\" />";


                case XamlCreator.ObjType.EXCHANGER_01:
                    return "<sei:ExtendedImage BackgroundImageSource=<DEFIMG>\\Boilers\\Exchanger_01.png</DEFIMG> Width=\"40\" Height=\"90\" Selectable=\"false\" />";


                // TEXT_BLOCK is the only text kind that comes with sample text and a font size;
                // the other TextDisplay kinds start without text.
                case XamlCreator.ObjType.TEXT_BLOCK:
                    return "<sei:TextDisplay Text=\"abcde\" FontSize=\"16\" Selectable=\"false\" Width=\"80\" Height=\"30\"/>";
                // AlarmLight blinks by default. Among the Light kinds only LIGHT_BLINKINGRED sets
                // Blink.
                case XamlCreator.ObjType.ALARMLIGHT:
                    return "<sei:AlarmLight Width=\"30\" Blink=\"True\" Height=\"30\" />";
                case XamlCreator.ObjType.LIGHT_GREEN:
                    return "<sei:Light Width=\"30\" LedColor=\"#FF14FF14\" Height=\"30\" />";
                // LIGHT_RED and LIGHT_BLINKINGRED share LedColor #FFFF0000 and differ only by
                // Blink.
                case XamlCreator.ObjType.LIGHT_RED:
                    return "<sei:Light Width=\"30\" Height=\"30\" LedColor=\"#FFFF0000\" />";
                case XamlCreator.ObjType.LIGHT_BLINKINGRED:
                    return "<sei:Light Width=\"30\" Height=\"30\" LedColor=\"#FFFF0000\" Blink=\"True\"/>";
                // TEXT_SENSORS, TEXT_VALVES and TEXT_VARIABLES give the same 50 by 15 display
                // here, and only TEXT_MODIFYVARIABLES sets IsReadOnly False. The first three
                // differ only in GetParametrizedXaml, where widths and backgrounds change.
                case XamlCreator.ObjType.TEXT_SENSORS:
                    return "<sei:TextDisplay Width=\"50\" Height=\"15\"/>";
                case XamlCreator.ObjType.TEXT_VALVES:
                    return "<sei:TextDisplay Width=\"50\" Height=\"15\"/>";
                case XamlCreator.ObjType.TEXT_VARIABLES:
                    return "<sei:TextDisplay  Width=\"50\" Height=\"15\"/>";
                case XamlCreator.ObjType.TEXT_MODIFYVARIABLES:
                    return "<sei:TextDisplay  Width=\"50\" Height=\"15\" IsReadOnly=\"False\"/>";
                // The display starts at Value 21 with an Increment of 0.1. The up and down button
                // pictures come from the Commands folder.
                case XamlCreator.ObjType.SETPOINT_DISPLAY:
                    return "<sei:SetpointDisplay  Width=\"220\" Height=\"220\" Value=\"21\" ButtonSize=\"70\" Increment=\"0.1\" Selectable=\"false\" ShowTooltip=\"false\" FontSize=\"46\" ImageDwSource=<DEFIMG>\\Commands\\arrow_blu_dw.png</DEFIMG>  ImageUpSource=<DEFIMG>\\Commands\\arrow_red_up.png</DEFIMG>/>";
                // ROTATEIMAGE, MOVIE and SWITCHIMAGE give bare 50 by 50 elements with no pictures.
                // PUMPCORE, FANCORE and the SWITCHIMAGE_MT kinds are preset versions of the same
                // elements.
                case XamlCreator.ObjType.ROTATEIMAGE:
                    return "<sei:RotateImage  Width=\"50\" Height=\"50\"/>";
                case XamlCreator.ObjType.MOVIE:
                    return "<sei:Movie  Width=\"50\" Height=\"50\"/>";
                case XamlCreator.ObjType.SWITCHIMAGE:
                    return "<sei:SwitchImage  Width=\"50\" Height=\"50\"/>";
                // StatusImage takes a default picture and two numbered ones, three sources in all.
                case XamlCreator.ObjType.STATUSIMAGE:
                    return "<sei:StatusImage ImageDefaultSource=<DEFIMG>\\Switchgear\\Button1_OFF.png</DEFIMG> Image1Source=<DEFIMG>\\Switchgear\\Button1_ON.png</DEFIMG> Image2Source=<DEFIMG>\\Switchgear\\Button2_ON.png</DEFIMG>  Width=\"50\" Height=\"50\"/>";
                // PUMPCORE and FANCORE share the same rotating picture, direction and speed. Only
                // the box differs: 40 square versus 60 square.
                case XamlCreator.ObjType.PUMPCORE:
                    return "<sei:RotateImage ImageSource=<DEFIMG>\\Fans & Pumps\\Rot_01.png</DEFIMG> Width=\"40\" Height=\"40\" ClockWise=\"True\" RotationSpeed=\"3\"/>";
                case XamlCreator.ObjType.FANCORE:
                    return "<sei:RotateImage ImageSource=<DEFIMG>\\Fans & Pumps\\Rot_01.png</DEFIMG> Width=\"60\" Height=\"60\" ClockWise=\"True\" RotationSpeed=\"3\"/>";
                // The MT2, MT3 and MT4 widths grow by 25 per step (50, 75 and 100) at a fixed
                // height of 123.
                case XamlCreator.ObjType.SWITCHIMAGE_MT2:
                    return "<sei:SwitchImage Image0Source=<DEFIMG>\\SwitchGear\\MT2_OFF.png</DEFIMG>  Image1Source=<DEFIMG>\\SwitchGear\\MT2_ON.png</DEFIMG>  Width=\"50\" Height=\"123\"/>";
                case XamlCreator.ObjType.SWITCHIMAGE_MT3:
                    return "<sei:SwitchImage Image0Source=<DEFIMG>\\SwitchGear\\MT3_OFF.png</DEFIMG>  Image1Source=<DEFIMG>\\SwitchGear\\MT3_ON.png</DEFIMG>  Width=\"75\" Height=\"123\"/>";
                case XamlCreator.ObjType.SWITCHIMAGE_MT4:
                    return "<sei:SwitchImage Image0Source=<DEFIMG>\\SwitchGear\\MT4_OFF.png</DEFIMG>  Image1Source=<DEFIMG>\\SwitchGear\\MT4_ON.png</DEFIMG>  Width=\"100\" Height=\"123\"/>";
                // SCHEDULER and SCHEDULER_DAILY are the same element, except that the daily one
                // adds IsDaily true.
                case XamlCreator.ObjType.SCHEDULER:
                    return "<sei:Scheduler Image0Source=<DEFIMG>\\Modulo Icons\\Scheduler_OFF.png</DEFIMG>  Image1Source=<DEFIMG>\\Modulo Icons\\Scheduler_ON.png</DEFIMG>  Width=\"70\" Height=\"40\"/>";
                case XamlCreator.ObjType.SCHEDULER_DAILY:
                    return "<sei:Scheduler Image0Source=<DEFIMG>\\Modulo Icons\\Scheduler_OFF.png</DEFIMG>  Image1Source=<DEFIMG>\\Modulo Icons\\Scheduler_ON.png</DEFIMG> IsDaily=\"true\"  Width=\"70\" Height=\"40\"/>";
                // PID and PIDSA differ only by Extended False on PIDSA, and COMPENSATOR and
                // COMPENSATORSA follow the same pattern.
                case XamlCreator.ObjType.PID:
                    return "<sei:PID AutoImageSource=<DEFIMG>\\Modulo Icons\\PID.png</DEFIMG>  ManualImageSource=<DEFIMG>\\Modulo Icons\\PID_MAN.png</DEFIMG>  Width=\"80\" Height=\"40\"/>";
                case XamlCreator.ObjType.PIDSA:
                    return "<sei:PID AutoImageSource=<DEFIMG>\\Modulo Icons\\PID.png</DEFIMG>  ManualImageSource=<DEFIMG>\\Modulo Icons\\PID_MAN.png</DEFIMG> Extended=\"False\"  Width=\"80\" Height=\"40\"/>";
                // RONOFF sets StepsReverse True and RONOFFSA leaves it out; otherwise the two are
                // the same.
                case XamlCreator.ObjType.RONOFF:
                    return "<sei:ROnOff AutoImageSource=<DEFIMG>\\Modulo Icons\\RONOFF.png</DEFIMG>  ManualImageSource=<DEFIMG>\\Modulo Icons\\RONOFF_MAN.png</DEFIMG> StepsReverse=\"True\"  Width=\"80\" Height=\"40\"/>";
                case XamlCreator.ObjType.RONOFFSA:
                    return "<sei:ROnOff AutoImageSource=<DEFIMG>\\Modulo Icons\\RONOFF.png</DEFIMG>  ManualImageSource=<DEFIMG>\\Modulo Icons\\RONOFF_MAN.png</DEFIMG>  Width=\"80\" Height=\"40\"/>";
                case XamlCreator.ObjType.CLOCK:
                    return "<sei:Clock  Width=\"100\" Height=\"45\" FontSize=\"20\" />";
                case XamlCreator.ObjType.SCHEDULERSA:
                    return "<sei:SAScheduler Image0Source=<DEFIMG>\\Modulo Icons\\Scheduler_OFF.png</DEFIMG>  Image1Source=<DEFIMG>\\Modulo Icons\\Scheduler_ON.png</DEFIMG>  Width=\"70\" Height=\"40\"/>";
                // The multi-output scheduler uses the same picture for both states in a 40 by 40
                // box, where SCHEDULERSA uses separate off and on pictures in 70 by 40.
                case XamlCreator.ObjType.SCHEDULERSA_MULTIOUTPUT:
                    return "<sei:SAScheduler Image0Source=<DEFIMG>\\Modulo Icons\\Scheduler.png</DEFIMG>  Image1Source=<DEFIMG>\\Modulo Icons\\Scheduler.png</DEFIMG>  Width=\"40\" Height=\"40\"/>";
                case XamlCreator.ObjType.COMPENSATOR:
                    return "<sei:Compensator  Width=\"80\" Height=\"40\"/>";
                case XamlCreator.ObjType.COMPENSATORSA:
                    return "<sei:Compensator  Extended=\"False\" Width=\"80\" Height=\"40\"/>";
                case XamlCreator.ObjType.SYM_HVAC:
                    return "<sei:ExtendedImage BackgroundImageSource=<DEFIMG>\\HVAC Symbols\\Sym_Exchanger01.png</DEFIMG> Width=\"50\" Height=\"110\" Selectable=\"false\" />";
                case XamlCreator.ObjType.SYM_HYDRONIC:
                    return "<sei:ExtendedImage BackgroundImageSource=<DEFIMG>\\Hydronic Symbols\\Sym_Valve01.png</DEFIMG> Width=\"40\" Height=\"40\" Selectable=\"false\" />";
                case XamlCreator.ObjType.SYM_ELECTRIC:
                    return "<sei:ExtendedImage BackgroundImageSource=<DEFIMG>\\Electrical Symbols\\Sym_SW01.png</DEFIMG> Width=\"40\" Height=\"100\" Selectable=\"false\" />";
                case XamlCreator.ObjType.SYM_JUNCTION:
                    return "<sei:ExtendedImage BackgroundImageSource=<DEFIMG>\\Electrical Symbols\\Junction.png</DEFIMG> Width=\"20\" Height=\"20\" Selectable=\"false\" />";
                case XamlCreator.ObjType.CHART_01:
                    return "<sei:Chart Width=\"300\" Height=\"200\" Selectable=\"false\" />";
                // This is the only snippet in GetXaml that sets Selectable true, and it pairs that
                // with ShowSelectBorder false.
                case XamlCreator.ObjType.RADIALGAUGE:
                    return "<sei:RadialGauge Width=\"200\" Height=\"200\" Selectable=\"true\" ShowSelectBorder=\"false\"/>";
                // SELECTOR and SWITCH_01 to SWITCH_03 set IsReadOnly False. LAMP_01 uses the same
                // element with IsReadOnly True.
                case XamlCreator.ObjType.SELECTOR:
                    return "<sei:SwitchImage Image0Source=<DEFIMG>\\SwitchGear\\Selector_OFF.png</DEFIMG>  Image1Source=<DEFIMG>\\SwitchGear\\Selector_ON.png</DEFIMG> IsReadOnly=\"False\" Width=\"70\" Height=\"70\"/>";
                case XamlCreator.ObjType.SWITCH_01:
                    return "<sei:SwitchImage Image0Source=<DEFIMG>\\SwitchGear\\Switch_OFF.png</DEFIMG>  Image1Source=<DEFIMG>\\SwitchGear\\Switch_ON.png</DEFIMG> IsReadOnly=\"False\" Width=\"60\" Height=\"35\"/>";
                case XamlCreator.ObjType.SWITCH_02:
                    return "<sei:SwitchImage Image0Source=<DEFIMG>\\SwitchGear\\Button3_OFF.png</DEFIMG>  Image1Source=<DEFIMG>\\SwitchGear\\Button3_ON.png</DEFIMG> IsReadOnly=\"False\" Width=\"70\" Height=\"70\"/>";
                case XamlCreator.ObjType.SWITCH_03:
                    return "<sei:SwitchImage Image0Source=<DEFIMG>\\Modulo Icons\\cool_01.png</DEFIMG>  Image1Source=<DEFIMG>\\Modulo Icons\\heat_01.png</DEFIMG> IsReadOnly=\"False\" Width=\"70\" Height=\"70\"/>";
                case XamlCreator.ObjType.LAMP_01:
                    return "<sei:SwitchImage Image0Source=<DEFIMG>\\SwitchGear\\Lamp_OFF.png</DEFIMG>  Image1Source=<DEFIMG>\\SwitchGear\\Lamp_ON.png</DEFIMG> IsReadOnly=\"True\" Width=\"90\" Height=\"50\"/>";
                // Command snippets build their Description by concatenating a
                // DesignerIconResources string at call time, so the result follows whatever that
                // string holds then. The text is inserted without escaping, so it must contain no
                // double quote, or the attribute would end early. Only OPEN_SYNOPTIC also fills
                // Parameters1, with fixed text.
                case XamlCreator.ObjType.COMMAND_OPEN_SYNOPTIC:
                    return "<sei:Command ImageSource=<DEFIMG>\\Commands\\home.png</DEFIMG> ExeCommand=\"OPEN_SYNOPTIC\" Parameters1=\"Nome Sinottico\" Width=\"90\" Height=\"90\" Description=\"" + DesignerIconResources.STRING_COMMAND_OPENSYNOPTIC + "\"/>";
                case XamlCreator.ObjType.COMMAND_OPEN_EVENTSLOG:
                    return "<sei:Command ImageSource=<DEFIMG>\\Commands\\eventslog.png</DEFIMG> ExeCommand=\"OPEN_EVENTSLOG\" Width=\"90\" Height=\"90\" Description=\"" + DesignerIconResources.STRING_COMMAND_OPENEVENTSLOG + "\"/>";
                case XamlCreator.ObjType.COMMAND_OPEN_ALARMSLOG:
                    return "<sei:Command ImageSource=<DEFIMG>\\Commands\\alarmslog.png</DEFIMG> ExeCommand=\"OPEN_ALARMSLOG\" Width=\"90\" Height=\"90\" Description=\"" + DesignerIconResources.STRING_COMMAND_OPENALARMSLOG + "\"/>";
                case XamlCreator.ObjType.COMMAND_OPEN_ALARMS:
                    return "<sei:Command ImageSource=<DEFIMG>\\Commands\\alarm.png</DEFIMG> ExeCommand=\"OPEN_ALARMS\" Width=\"90\" Height=\"90\" Description=\"" + DesignerIconResources.STRING_COMMAND_OPENALARMS + "\"/>";
                case XamlCreator.ObjType.COMMAND_OPEN_CHARTS:
                    return "<sei:Command ImageSource=<DEFIMG>\\Commands\\charts.png</DEFIMG> ExeCommand=\"OPEN_CHARTS\" Width=\"90\" Height=\"90\" Description=\"" + DesignerIconResources.STRING_COMMAND_OPENCHARTS + "\"/>";
                case XamlCreator.ObjType.COMMAND_OPEN_SCHEDULERS:
                    return "<sei:Command ImageSource=<DEFIMG>\\Commands\\schedulers.png</DEFIMG> ExeCommand=\"OPEN_SCHEDULERS\" Width=\"90\" Height=\"90\" Description=\"" + DesignerIconResources.STRING_COMMAND_OPENSCHEDULERS + "\"/>";
                // WRITE_DATA and WRITE_MULTIDATA produce the same element, picture and ExeCommand
                // WRITE_DATA; only the Description resource differs.
                case XamlCreator.ObjType.COMMAND_WRITE_DATA:
                    return "<sei:Command ImageSource=<DEFIMG>\\Switchgear\\Button4_ON.png</DEFIMG> ExeCommand=\"WRITE_DATA\" Width=\"90\" Height=\"90\" Description=\"" + DesignerIconResources.STRING_COMMAND_WRITE_DATA + "\"/>";
                case XamlCreator.ObjType.COMMAND_WRITE_MULTIDATA:
                    return "<sei:Command ImageSource=<DEFIMG>\\Switchgear\\Button4_ON.png</DEFIMG> ExeCommand=\"WRITE_DATA\" Width=\"90\" Height=\"90\" Description=\"" + DesignerIconResources.STRING_COMMAND_WRITE_MULTIDATA + "\"/>";
                // SWITCH takes four pictures: two for the state, and two for the button at rest
                // and pressed.
                case XamlCreator.ObjType.SWITCH:
                    return "<sei:Switch Image0Source=<DEFIMG>\\Switchgear\\Button1_OFF.png</DEFIMG> Image1Source=<DEFIMG>\\Switchgear\\Button1_ON.png</DEFIMG>  ButtonSource=<DEFIMG>\\Switchgear\\Button4_ON.png</DEFIMG> ButtonPressedSource=<DEFIMG>\\Switchgear\\Button3_OFF.png</DEFIMG>   Width=\"220\" Height=\"80\"/>";
                case XamlCreator.ObjType.LINEAR_GAUGE:
                    return "<sei:LinearGauge  Width=\"100\" Height=\"300\"/>";
                // Reached by CHART_DATALOGGER, its DATALOGGER alias and any integer cast to
                // ObjType outside the named values. Callers get an empty string, not an exception.
                default:
                    return "";
            }

        }

        /// <summary>
        /// Returns markup that binds a kind to live data. The description is inserted now, while
        /// numbered placeholders such as {0} are left for the caller to fill in composite-format
        /// style. Placeholder counts differ per kind, so the argument list must follow the case;
        /// PID, for example, uses {0} to {9}, ten values. The description goes in as is, so it must
        /// not hold a double quote. If the caller fills the placeholders with String.Format, any
        /// brace in the description would also be read as a format item. Unlisted kinds return an
        /// empty string.
        /// </summary>
        public static string GetParametrizedXaml(XamlCreator.ObjType objtype,string description)
        {
            // Unlike GetXaml, most results here span several lines: the element opens, a property
            // element such as sei:Light.IsOn holds a ser binding, and the element closes. Lines
            // are joined with CRLF and indented with spaces.
            switch (objtype)
            {
                // Each light kind binds IsOn through SEBooleanBinding with the item id in {0}.
                // That is the only placeholder, so one argument is enough.
                case XamlCreator.ObjType.LIGHT_GREEN:
                    return "<sei:Light Width=\"30\" Height=\"30\" LedColor=\"#FF14FF14\" Description=\"" + description + "\">\r\n  <sei:Light.IsOn>\r\n     <ser:SEBooleanBinding ItemID=\"{0}\" />\r\n  </sei:Light.IsOn>\r\n</sei:Light>";
                case XamlCreator.ObjType.LIGHT_RED:
                    return "<sei:Light Width=\"30\" Height=\"30\" LedColor=\"#FFFF0000\" Description=\"" + description + "\">\r\n  <sei:Light.IsOn>\r\n     <ser:SEBooleanBinding ItemID=\"{0}\" />\r\n  </sei:Light.IsOn>\r\n</sei:Light>";
                case XamlCreator.ObjType.ALARMLIGHT:
                    return "<sei:AlarmLight Width=\"30\" Height=\"30\" Blink=\"True\" Description=\"" + description + "\">\r\n  <sei:AlarmLight.IsOn>\r\n     <ser:SEBooleanBinding ItemID=\"{0}\" />\r\n  </sei:AlarmLight.IsOn>\r\n</sei:AlarmLight>";
                case XamlCreator.ObjType.LIGHT_BLINKINGRED:
                    return "<sei:Light Width=\"30\" Height=\"30\" LedColor=\"#FFFF0000\" Blink=\"True\" Description=\"" + description + "\">\r\n  <sei:Light.IsOn>\r\n     <ser:SEBooleanBinding ItemID=\"{0}\" />\r\n  </sei:Light.IsOn>\r\n</sei:Light>";
                // Numeric display placeholders: {0} is the item id, {1} the unit in UM, {2} the
                // Format, and {3} and {4} the MinValue and MaxValue, five arguments in all.
                // TextBackground #A5FAFAFA has alpha A5, that is 165 of 255, about 65 percent
                // opaque.
                case XamlCreator.ObjType.TEXT_SENSORS:
                    return "<sei:TextDisplay Width=\"50\" Height=\"20\" TextBorderRadius=\"3\" TextBorderBrush=\"#FFCCCCCC\" TextBorderThickness=\"1\" TextBackground=\"#A5FAFAFA\" Description=\"" + description + "\">\r\n  <sei:TextDisplay.Text>\r\n     <ser:SENumericBinding ItemID=\"{0}\" UM=\"{1}\" Format=\"{2}\" MinValue=\"{3}\" MaxValue=\"{4}\" RequestedDataType=\"System.Double\"/>\r\n  </sei:TextDisplay.Text>\r\n</sei:TextDisplay>";
                // Same placeholders as TEXT_SENSORS, but 60 wide instead of 50 and with a
                // different background tint.
                case XamlCreator.ObjType.TEXT_VALVES:
                    return "<sei:TextDisplay Width=\"60\" Height=\"20\" TextBorderRadius=\"3\" TextBorderBrush=\"#FFCCCCCC\" TextBorderThickness=\"1\" TextBackground=\"#A5FCFCBC\" Description=\"" + description + "\">\r\n  <sei:TextDisplay.Text>\r\n     <ser:SENumericBinding ItemID=\"{0}\" UM=\"{1}\" Format=\"{2}\" MinValue=\"{3}\" MaxValue=\"{4}\" RequestedDataType=\"System.Double\"/>\r\n  </sei:TextDisplay.Text>\r\n</sei:TextDisplay>";
                case XamlCreator.ObjType.TEXT_MODIFYVARIABLES:
                    // This is editable, like the plain GetXaml snippet for the same type, which
                    // also sets IsReadOnly="False". The two methods give the same editability
                    // for this type.
                    return "<sei:TextDisplay Width=\"50\" Height=\"20\" IsReadOnly=\"False\"  TextBorderRadius=\"3\" TextBorderBrush=\"#FFCCCCCC\" TextBorderThickness=\"1\" TextBackground=\"#A5E4EBF9\" Description=\"" + description + "\">\r\n  <sei:TextDisplay.Text>\r\n     <ser:SENumericBinding ItemID=\"{0}\"  UM=\"{1}\" Format=\"{2}\" MinValue=\"{3}\" MaxValue=\"{4}\"  RequestedDataType=\"System.Double\"/>\r\n  </sei:TextDisplay.Text>\r\n</sei:TextDisplay>";
                // Same placeholders as TEXT_SENSORS. The box is 50 by 20, five units taller than
                // the GetXaml version of this kind.
                case XamlCreator.ObjType.TEXT_VARIABLES:
                    return "<sei:TextDisplay Width=\"50\" Height=\"20\" TextBorderRadius=\"3\" TextBorderBrush=\"#FFCCCCCC\" TextBorderThickness=\"1\" TextBackground=\"#A5E4EBF9\" Description=\"" + description + "\">\r\n  <sei:TextDisplay.Text>\r\n     <ser:SENumericBinding ItemID=\"{0}\" UM=\"{1}\" Format=\"{2}\" MinValue=\"{3}\" MaxValue=\"{4}\" RequestedDataType=\"System.Double\"/>\r\n  </sei:TextDisplay.Text>\r\n</sei:TextDisplay>";
                // {0} binds IsOn, while {1} and {2} fill OnString and OffString, so the caller's
                // second and third arguments set those two texts.
                case XamlCreator.ObjType.SELECTOR:
                    return "<sei:SwitchImage Image0Source=<DEFIMG>\\SwitchGear\\Selector_OFF.png</DEFIMG>  Image1Source=<DEFIMG>\\SwitchGear\\Selector_ON.png</DEFIMG> IsReadOnly=\"False\" Width=\"70\" Height=\"70\" OnString=\"{1}\" OffString=\"{2}\"  Description=\"" + description + "\">\r\n <sei:SwitchImage.IsOn>\r\n     <ser:SEBooleanBinding ItemID=\"{0}\" />\r\n  </sei:SwitchImage.IsOn>\r\n</sei:SwitchImage>";
                // Both Scheduler kinds use only {0}, bound to IsOn.
                case XamlCreator.ObjType.SCHEDULER:
                    return "<sei:Scheduler Image0Source=<DEFIMG>\\Modulo Icons\\Scheduler_OFF.png</DEFIMG>  Image1Source=<DEFIMG>\\Modulo Icons\\Scheduler_ON.png</DEFIMG>  Width=\"70\" Height=\"40\" Description=\"" + description + "\">\r\n <sei:Scheduler.IsOn>\r\n     <ser:SEBooleanBinding ItemID=\"{0}\" />\r\n  </sei:Scheduler.IsOn>\r\n</sei:Scheduler>";
                case XamlCreator.ObjType.SCHEDULER_DAILY:
                    return "<sei:Scheduler Image0Source=<DEFIMG>\\Modulo Icons\\Scheduler_OFF.png</DEFIMG>  Image1Source=<DEFIMG>\\Modulo Icons\\Scheduler_ON.png</DEFIMG>  IsDaily=\"true\" Width=\"70\" Height=\"40\" Description=\"" + description + "\">\r\n <sei:Scheduler.IsOn>\r\n     <ser:SEBooleanBinding ItemID=\"{0}\" />\r\n  </sei:Scheduler.IsOn>\r\n</sei:Scheduler>";
                // Two bindings and ten placeholders: {0} is the boolean item for IsAutomatic and
                // {1} the numeric item for Text. {2} and {3} each appear twice, as XUM and XFormat
                // and as the binding's UM and Format, so one argument sets both. {4} and {5} bound
                // the value, {6} is XpCenter, {7} and {8} bound the setpoint, and {9} is
                // UseSetpoint.
                case XamlCreator.ObjType.PID:
                    return "<sei:PID AutoImageSource=<DEFIMG>\\Modulo Icons\\PID.png</DEFIMG>  ManualImageSource=<DEFIMG>\\Modulo Icons\\PID_MAN.png</DEFIMG>  Width=\"80\" Height=\"40\" XUM=\"{2}\"  XFormat=\"{3}\" MinSetpoint=\"{7}\" MaxSetpoint=\"{8}\" UseSetpoint=\"{9}\" XpCenter=\"{6}\" Description=\"" + description + "\">\r\n <sei:PID.IsAutomatic>\r\n     <ser:SEBooleanBinding ItemID=\"{0}\" />\r\n  </sei:PID.IsAutomatic>\r\n  <sei:PID.Text>\r\n       <ser:SENumericBinding ItemID=\"{1}\"  UM=\"{2}\" Format=\"{3}\" MinValue=\"{4}\" MaxValue=\"{5}\"  RequestedDataType=\"System.Double\"/>\r\n  </sei:PID.Text>\r\n</sei:PID>";
                // Same placeholders as PID, with Extended False added.
                case XamlCreator.ObjType.PIDSA:
                    return "<sei:PID AutoImageSource=<DEFIMG>\\Modulo Icons\\PID.png</DEFIMG>  ManualImageSource=<DEFIMG>\\Modulo Icons\\PID_MAN.png</DEFIMG> Extended=\"False\"  Width=\"80\" Height=\"40\" XUM=\"{2}\"  XFormat=\"{3}\" MinSetpoint=\"{7}\" MaxSetpoint=\"{8}\" UseSetpoint=\"{9}\" XpCenter=\"{6}\" Description=\"" + description + "\">\r\n <sei:PID.IsAutomatic>\r\n     <ser:SEBooleanBinding ItemID=\"{0}\" />\r\n  </sei:PID.IsAutomatic>\r\n  <sei:PID.Text>\r\n       <ser:SENumericBinding ItemID=\"{1}\"  UM=\"{2}\" Format=\"{3}\" MinValue=\"{4}\" MaxValue=\"{5}\"  RequestedDataType=\"System.Double\"/>\r\n  </sei:PID.Text>\r\n</sei:PID>";
                // Like PID, but Steps takes {9} and UseSetpoint moves to {10}, so eleven arguments
                // are needed. With PID's ten, {10} would have no value, and String.Format would
                // throw a FormatException.
                case XamlCreator.ObjType.RONOFFSA:
                    return "<sei:ROnOff AutoImageSource=<DEFIMG>\\Modulo Icons\\RONOFF.png</DEFIMG>  ManualImageSource=<DEFIMG>\\Modulo Icons\\RONOFF_MAN.png</DEFIMG>  Width=\"80\" Height=\"40\" XUM=\"{2}\" XFormat=\"{3}\" MinSetpoint=\"{7}\" MaxSetpoint=\"{8}\" Steps=\"{9}\" UseSetpoint=\"{10}\"  XpCenter=\"{6}\" Description=\"" + description + "\">\r\n <sei:ROnOff.IsAutomatic>\r\n     <ser:SEBooleanBinding ItemID=\"{0}\" />\r\n  </sei:ROnOff.IsAutomatic>\r\n   <sei:ROnOff.Text>\r\n       <ser:SENumericBinding ItemID=\"{1}\"  UM=\"{2}\" Format=\"{3}\" MinValue=\"{4}\" MaxValue=\"{5}\"  RequestedDataType=\"System.Double\"/>\r\n  </sei:ROnOff.Text>\r\n</sei:ROnOff>";
                case XamlCreator.ObjType.RONOFF:
                    return "<sei:ROnOff AutoImageSource=<DEFIMG>\\Modulo Icons\\RONOFF.png</DEFIMG>  ManualImageSource=<DEFIMG>\\Modulo Icons\\RONOFF_MAN.png</DEFIMG> StepsReverse=\"True\"  Width=\"80\" Height=\"40\" XUM=\"{2}\" XFormat=\"{3}\" MinSetpoint=\"{7}\" MaxSetpoint=\"{8}\" Steps=\"{9}\" UseSetpoint=\"{10}\"  XpCenter=\"{6}\" Description=\"" + description + "\">\r\n <sei:ROnOff.IsAutomatic>\r\n     <ser:SEBooleanBinding ItemID=\"{0}\" />\r\n  </sei:ROnOff.IsAutomatic>\r\n   <sei:ROnOff.Text>\r\n       <ser:SENumericBinding ItemID=\"{1}\"  UM=\"{2}\" Format=\"{3}\" MinValue=\"{4}\" MaxValue=\"{5}\"  RequestedDataType=\"System.Double\"/>\r\n  </sei:ROnOff.Text>\r\n</sei:ROnOff>";

                // Only {0}, bound through SEDateTimeBinding with System.DateTime requested. The
                // box is 110 wide with font size 18, against 100 and 20 in GetXaml.
                case XamlCreator.ObjType.CLOCK:
                    return "<sei:Clock Width=\"110\" Height=\"45\" FontSize=\"18\" Description=\"" + description + "\">\r\n  <sei:Clock.Text>\r\n     <ser:SEDateTimeBinding ItemID=\"{0}\" RequestedDataType=\"System.DateTime\"/>\r\n  </sei:Clock.Text>\r\n</sei:Clock>";

                // Placeholder map: {0} is the item, {1} XUM, {2} XFormat, {5} and {6} MinX and
                // MaxX, {7} YUM, {8} YFormat, and {9} and {10} MinY and MaxY. {3} and {4} appear
                // nowhere, yet the caller must still pass eleven values so that {10} exists. The
                // Text binding reuses {7} to {10}, the Y settings, for its unit, format and range.
                case XamlCreator.ObjType.COMPENSATOR:
                    return "<sei:Compensator BackgroundImageSource=<DEFIMG>\\Modulo Icons\\Compensator.png</DEFIMG> Width=\"80\" Height=\"40\" XUM=\"{1}\"  XFormat=\"{2}\" MinX=\"{5}\" MaxX=\"{6}\" YUM=\"{7}\"  YFormat=\"{8}\" MinY=\"{9}\" MaxY=\"{10}\" Description=\"" + description + "\">\r\n  <sei:Compensator.Text>\r\n       <ser:SENumericBinding ItemID=\"{0}\"  UM=\"{7}\" Format=\"{8}\" MinValue=\"{9}\" MaxValue=\"{10}\"  RequestedDataType=\"System.Double\"/>\r\n  </sei:Compensator.Text>\r\n</sei:Compensator>";
                case XamlCreator.ObjType.COMPENSATORSA:
                    return "<sei:Compensator BackgroundImageSource=<DEFIMG>\\Modulo Icons\\Compensator.png</DEFIMG> Extended=\"False\" Width=\"80\" Height=\"40\" XUM=\"{1}\"  XFormat=\"{2}\" MinX=\"{5}\" MaxX=\"{6}\" YUM=\"{7}\"  YFormat=\"{8}\" MinY=\"{9}\" MaxY=\"{10}\" Description=\"" + description + "\">\r\n  <sei:Compensator.Text>\r\n       <ser:SENumericBinding ItemID=\"{0}\"  UM=\"{7}\" Format=\"{8}\" MinValue=\"{9}\" MaxValue=\"{10}\"  RequestedDataType=\"System.Double\"/>\r\n  </sei:Compensator.Text>\r\n</sei:Compensator>";

                // {0} is the item id, {1} to {6} are IsDaily, Bands, Festivities, Holidays,
                // IsMultioutput and BandNames, and {8} is Inverse on the binding. {7} goes unused
                // here but is used by the multi-output case, so both take nine values and can
                // share one argument list.
                case XamlCreator.ObjType.SCHEDULERSA:
                    return "<sei:SAScheduler Image0Source=<DEFIMG>\\Modulo Icons\\Scheduler_OFF.png</DEFIMG>  Image1Source=<DEFIMG>\\Modulo Icons\\Scheduler_ON.png</DEFIMG> IsDaily=\"{1}\" Bands=\"{2}\" Festivities=\"{3}\" Holidays=\"{4}\" IsMultioutput=\"{5}\" BandNames=\"{6}\"  Width=\"70\" Height=\"40\" Description=\"" + description + "\">\r\n <sei:SAScheduler.IsOn>\r\n     <ser:SEBooleanBinding Inverse=\"{8}\" ItemID=\"{0}\" />\r\n  </sei:SAScheduler.IsOn>\r\n</sei:SAScheduler>";
                // Adds CheckBandOverlapping at {7}; otherwise the placeholders are the same as
                // SCHEDULERSA.
                case XamlCreator.ObjType.SCHEDULERSA_MULTIOUTPUT:
                    return "<sei:SAScheduler Image0Source=<DEFIMG>\\Modulo Icons\\Scheduler.png</DEFIMG>  Image1Source=<DEFIMG>\\Modulo Icons\\Scheduler.png</DEFIMG> IsDaily=\"{1}\" Bands=\"{2}\" Festivities=\"{3}\" Holidays=\"{4}\" IsMultioutput=\"{5}\" BandNames=\"{6}\" CheckBandOverlapping=\"{7}\"  Width=\"40\" Height=\"40\" Description=\"" + description + "\">\r\n <sei:SAScheduler.IsOn>\r\n     <ser:SEBooleanBinding Inverse=\"{8}\" ItemID=\"{0}\" />\r\n  </sei:SAScheduler.IsOn>\r\n</sei:SAScheduler>";

                 // No placeholders and no description: the description argument is ignored, and
                 // the result matches the GetXaml snippet for this kind apart from spacing.
                 case XamlCreator.ObjType.CHART_01:
                    return "<sei:Chart Width=\"300\" Height=\"200\" Selectable=\"false\"/>";
                   
                  // {0} fills Trend, and the description goes into Title rather than Description.
                  // This is the only markup for this kind, since GetXaml has no case for it.
                  case XamlCreator.ObjType.CHART_DATALOGGER:
                      return "<sei:Chart Width=\"700\" Height=\"400\" Selectable=\"false\" Trend=\"{0}\"  Title=\"" + description + "\"/>";
                      
                  // Also ignores the description and takes no placeholders. Compared with GetXaml
                  // it adds ShowScrollBars and ShowChartCommands, both false.
                  case XamlCreator.ObjType.RADIALGAUGE:
                    return "<sei:RadialGauge Width=\"200\" Height=\"200\" Selectable=\"true\" ShowScrollBars=\"false\" ShowChartCommands=\"false\" ShowSelectBorder=\"false\"/>";
                // Reached by COMMAND_WRITE_DATA, and so by the OPC_ALARM_RESET alias, as well as
                // by every shape and picture kind.
                default:
                    return "";
            }

        }

    }
}
