// The strings the icons and their dialogs read
// (Strings.resx beside it), in the form of the runtime's Strings class.
namespace SelriVo.Icons {
    
    
    internal class Strings {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    resourceMan = new global::System.Resources.ResourceManager("SelriVo.Icons.Strings", typeof(Strings).Assembly);
                }
                return resourceMan;
            }
        }
        
        internal static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }
        
        internal static string BAND {
            get {
                return ResourceManager.GetString("BAND", resourceCulture);
            }
        }
        
        internal static string CAPTION_WRITING {
            get {
                return ResourceManager.GetString("CAPTION_WRITING", resourceCulture);
            }
        }
        
        internal static string ERROR_COMPENSATOR_XPFORMATERROR {
            get {
                return ResourceManager.GetString("ERROR_COMPENSATOR_XPFORMATERROR", resourceCulture);
            }
        }
        
        internal static string ERROR_COMPENSATOR_XPLIMITSERROR {
            get {
                return ResourceManager.GetString("ERROR_COMPENSATOR_XPLIMITSERROR", resourceCulture);
            }
        }
        
        internal static string ERROR_COMPENSATOR_XPNOTCRESCENTERROR {
            get {
                return ResourceManager.GetString("ERROR_COMPENSATOR_XPNOTCRESCENTERROR", resourceCulture);
            }
        }
        
        internal static string ERROR_COMPENSATOR_YPFORMATERROR {
            get {
                return ResourceManager.GetString("ERROR_COMPENSATOR_YPFORMATERROR", resourceCulture);
            }
        }
        
        internal static string ERROR_COMPENSATOR_YPLIMITSERROR {
            get {
                return ResourceManager.GetString("ERROR_COMPENSATOR_YPLIMITSERROR", resourceCulture);
            }
        }
        
        internal static string ERROR_DATEINTERBAND {
            get {
                return ResourceManager.GetString("ERROR_DATEINTERBAND", resourceCulture);
            }
        }
        
        internal static string ERROR_NUMERICERROR {
            get {
                return ResourceManager.GetString("ERROR_NUMERICERROR", resourceCulture);
            }
        }
        
        internal static string ERROR_PID_BPERROR {
            get {
                return ResourceManager.GetString("ERROR_PID_BPERROR", resourceCulture);
            }
        }
        
        internal static string ERROR_PID_BPLIMITSERROR {
            get {
                return ResourceManager.GetString("ERROR_PID_BPLIMITSERROR", resourceCulture);
            }
        }
        
        internal static string ERROR_PID_TIERROR {
            get {
                return ResourceManager.GetString("ERROR_PID_TIERROR", resourceCulture);
            }
        }
        
        internal static string ERROR_PID_TILIMITSERROR {
            get {
                return ResourceManager.GetString("ERROR_PID_TILIMITSERROR", resourceCulture);
            }
        }
        
        internal static string ERROR_PID_XPERROR {
            get {
                return ResourceManager.GetString("ERROR_PID_XPERROR", resourceCulture);
            }
        }
        
        internal static string ERROR_PID_XPLIMITSERROR {
            get {
                return ResourceManager.GetString("ERROR_PID_XPLIMITSERROR", resourceCulture);
            }
        }
        
        internal static string ERROR_PID_YLIMITSERROR {
            get {
                return ResourceManager.GetString("ERROR_PID_YLIMITSERROR", resourceCulture);
            }
        }
        
        internal static string ERROR_PID_YMINMAXLIMITSERROR {
            get {
                return ResourceManager.GetString("ERROR_PID_YMINMAXLIMITSERROR", resourceCulture);
            }
        }
        
        internal static string ERROR_TIMEOUTOFLIMITS {
            get {
                return ResourceManager.GetString("ERROR_TIMEOUTOFLIMITS", resourceCulture);
            }
        }
        
        internal static string MESSAGE_COMERROR {
            get {
                return ResourceManager.GetString("MESSAGE_COMERROR", resourceCulture);
            }
        }
        
        internal static string MESSAGE_NOMODIFYDATA {
            get {
                return ResourceManager.GetString("MESSAGE_NOMODIFYDATA", resourceCulture);
            }
        }
        
        internal static string MESSAGE_PREPARINGREADINGDATA {
            get {
                return ResourceManager.GetString("MESSAGE_PREPARINGREADINGDATA", resourceCulture);
            }
        }
        
        internal static string MESSAGE_READINGDATA {
            get {
                return ResourceManager.GetString("MESSAGE_READINGDATA", resourceCulture);
            }
        }
        
        internal static string MESSAGE_WRITEFAILED {
            get {
                return ResourceManager.GetString("MESSAGE_WRITEFAILED", resourceCulture);
            }
        }
        
        internal static string MESSAGE_WRITESUCCESS {
            get {
                return ResourceManager.GetString("MESSAGE_WRITESUCCESS", resourceCulture);
            }
        }
        
        internal static string MESSAGE_WRITINGDATA {
            get {
                return ResourceManager.GetString("MESSAGE_WRITINGDATA", resourceCulture);
            }
        }
        
        internal static string STRING_ADVANCED {
            get {
                return ResourceManager.GetString("STRING_ADVANCED", resourceCulture);
            }
        }
        
        internal static string STRING_ALARMLIGHTDIALOG {
            get {
                return ResourceManager.GetString("STRING_ALARMLIGHTDIALOG", resourceCulture);
            }
        }
        
        internal static string STRING_BADCURVE {
            get {
                return ResourceManager.GetString("STRING_BADCURVE", resourceCulture);
            }
        }
        
        internal static string STRING_BANDS {
            get {
                return ResourceManager.GetString("STRING_BANDS", resourceCulture);
            }
        }
        
        internal static string STRING_CANCEL {
            get {
                return ResourceManager.GetString("STRING_CANCEL", resourceCulture);
            }
        }
        
        internal static string STRING_CLOCK {
            get {
                return ResourceManager.GetString("STRING_CLOCK", resourceCulture);
            }
        }
        
        internal static string STRING_COMPENSATOR {
            get {
                return ResourceManager.GetString("STRING_COMPENSATOR", resourceCulture);
            }
        }
        
        internal static string STRING_COMPENSATOR_X {
            get {
                return ResourceManager.GetString("STRING_COMPENSATOR_X", resourceCulture);
            }
        }
        
        internal static string STRING_COMPENSATOR_Y {
            get {
                return ResourceManager.GetString("STRING_COMPENSATOR_Y", resourceCulture);
            }
        }
        
        internal static string STRING_CONFIRM {
            get {
                return ResourceManager.GetString("STRING_CONFIRM", resourceCulture);
            }
        }
        
        internal static string STRING_DIGITALINDICATOR {
            get {
                return ResourceManager.GetString("STRING_DIGITALINDICATOR", resourceCulture);
            }
        }
        
        internal static string STRING_EXIT {
            get {
                return ResourceManager.GetString("STRING_EXIT", resourceCulture);
            }
        }
        
        internal static string STRING_FILLERRORS {
            get {
                return ResourceManager.GetString("STRING_FILLERRORS", resourceCulture);
            }
        }
        
        internal static string STRING_GENERAL {
            get {
                return ResourceManager.GetString("STRING_GENERAL", resourceCulture);
            }
        }
        
        internal static string STRING_MANUAL {
            get {
                return ResourceManager.GetString("STRING_MANUAL", resourceCulture);
            }
        }
        
        internal static string STRING_MODIFY {
            get {
                return ResourceManager.GetString("STRING_MODIFY", resourceCulture);
            }
        }
        
        internal static string STRING_NUMERICINDICATOR {
            get {
                return ResourceManager.GetString("STRING_NUMERICINDICATOR", resourceCulture);
            }
        }
        
        internal static string STRING_PID {
            get {
                return ResourceManager.GetString("STRING_PID", resourceCulture);
            }
        }
        
        internal static string STRING_PID_BP {
            get {
                return ResourceManager.GetString("STRING_PID_BP", resourceCulture);
            }
        }
        
        internal static string STRING_PID_MANUALMOVE {
            get {
                return ResourceManager.GetString("STRING_PID_MANUALMOVE", resourceCulture);
            }
        }
        
        internal static string STRING_PID_SP {
            get {
                return ResourceManager.GetString("STRING_PID_SP", resourceCulture);
            }
        }
        
        internal static string STRING_PID_TI {
            get {
                return ResourceManager.GetString("STRING_PID_TI", resourceCulture);
            }
        }
        
        internal static string STRING_PID_WINDUP {
            get {
                return ResourceManager.GetString("STRING_PID_WINDUP", resourceCulture);
            }
        }
        
        internal static string STRING_PID_YMAX {
            get {
                return ResourceManager.GetString("STRING_PID_YMAX", resourceCulture);
            }
        }
        
        internal static string STRING_PID_YMIN {
            get {
                return ResourceManager.GetString("STRING_PID_YMIN", resourceCulture);
            }
        }
        
        internal static string STRING_REGULATEDVARIABLE {
            get {
                return ResourceManager.GetString("STRING_REGULATEDVARIABLE", resourceCulture);
            }
        }
        
        internal static string STRING_RONOFF {
            get {
                return ResourceManager.GetString("STRING_RONOFF", resourceCulture);
            }
        }
        
        internal static string STRING_SCHEDULER {
            get {
                return ResourceManager.GetString("STRING_SCHEDULER", resourceCulture);
            }
        }
        
        internal static string STRING_SCHEDULERDAILY {
            get {
                return ResourceManager.GetString("STRING_SCHEDULERDAILY", resourceCulture);
            }
        }
        
        internal static string STRING_STATE {
            get {
                return ResourceManager.GetString("STRING_STATE", resourceCulture);
            }
        }
    }
}
