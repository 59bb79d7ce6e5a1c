namespace SelriVo.Runtime {
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    internal class Strings {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal Strings() {}
        
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("SelriVo.Runtime.Strings", typeof(Strings).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }

        internal static string ALARMOPERATION_ACQUIRE {
            get {
                return ResourceManager.GetString("ALARMOPERATION_ACQUIRE", resourceCulture);
            }
        }
        
        internal static string ALARMOPERATION_OTHER {
            get {
                return ResourceManager.GetString("ALARMOPERATION_OTHER", resourceCulture);
            }
        }
        
        internal static string ALARMOPERATION_RESET {
            get {
                return ResourceManager.GetString("ALARMOPERATION_RESET", resourceCulture);
            }
        }
        
        internal static string ALARMOPERATION_RESETBYCOMMAND {
            get {
                return ResourceManager.GetString("ALARMOPERATION_RESETBYCOMMAND", resourceCulture);
            }
        }
        
        internal static string ALARMOPERATION_RESETBYCOMMANDFAILED {
            get {
                return ResourceManager.GetString("ALARMOPERATION_RESETBYCOMMANDFAILED", resourceCulture);
            }
        }
        
        internal static string ALARMOPERATION_RESETTING {
            get {
                return ResourceManager.GetString("ALARMOPERATION_RESETTING", resourceCulture);
            }
        }
        
        internal static string ALARMOPERATION_SET {
            get {
                return ResourceManager.GetString("ALARMOPERATION_SET", resourceCulture);
            }
        }
        
        internal static string MESSAGE_DEMO {
            get {
                return ResourceManager.GetString("MESSAGE_DEMO", resourceCulture);
            }
        }
        
        internal static string CAPTION_ALARM {
            get {
                return ResourceManager.GetString("CAPTION_ALARM", resourceCulture);
            }
        }
        
        internal static string CAPTION_ALARMCONFIGURATION {
            get {
                return ResourceManager.GetString("CAPTION_ALARMCONFIGURATION", resourceCulture);
            }
        }
        
        internal static string CAPTION_ALARMSLOG {
            get {
                return ResourceManager.GetString("CAPTION_ALARMSLOG", resourceCulture);
            }
        }
        
        internal static string CAPTION_ALARMSREPORT {
            get {
                return ResourceManager.GetString("CAPTION_ALARMSREPORT", resourceCulture);
            }
        }
        
        internal static string CAPTION_CANCEL {
            get {
                return ResourceManager.GetString("CAPTION_CANCEL", resourceCulture);
            }
        }
        
        internal static string CAPTION_CHANNELSTATISTICS {
            get {
                return ResourceManager.GetString("CAPTION_CHANNELSTATISTICS", resourceCulture);
            }
        }
        
        internal static string CAPTION_CONTROLPANEL {
            get {
                return ResourceManager.GetString("CAPTION_CONTROLPANEL", resourceCulture);
            }
        }
        
        internal static string CAPTION_EVENTFILTER {
            get {
                return ResourceManager.GetString("CAPTION_EVENTFILTER", resourceCulture);
            }
        }
        
        internal static string CAPTION_EVENTSLOG {
            get {
                return ResourceManager.GetString("CAPTION_EVENTSLOG", resourceCulture);
            }
        }
        
        internal static string CAPTION_EXIT {
            get {
                return ResourceManager.GetString("CAPTION_EXIT", resourceCulture);
            }
        }
        
        internal static string CAPTION_LICENSE {
            get {
                return ResourceManager.GetString("CAPTION_LICENSE", resourceCulture);
            }
        }
        
        internal static string CAPTION_MAINTENANCE {
            get {
                return ResourceManager.GetString("CAPTION_MAINTENANCE", resourceCulture);
            }
        }
        
        internal static string CAPTION_MINLOGINLEVEL {
            get {
                return ResourceManager.GetString("CAPTION_MINLOGINLEVEL", resourceCulture);
            }
        }
        
        internal static string CAPTION_MODIFY {
            get {
                return ResourceManager.GetString("CAPTION_MODIFY", resourceCulture);
            }
        }
        
        internal static string CAPTION_MODIFYCREDENTIALS {
            get {
                return ResourceManager.GetString("CAPTION_MODIFYCREDENTIALS", resourceCulture);
            }
        }
        
        internal static string CAPTION_RECIPIENTS {
            get {
                return ResourceManager.GetString("CAPTION_RECIPIENTS", resourceCulture);
            }
        }
        
        internal static string CAPTION_SCHEDULERS {
            get {
                return ResourceManager.GetString("CAPTION_SCHEDULERS", resourceCulture);
            }
        }
        
        internal static string CAPTION_SCHEDULERSCOL {
            get {
                return ResourceManager.GetString("CAPTION_SCHEDULERSCOL", resourceCulture);
            }
        }
        
        internal static string CAPTION_SHOWALLEVENTS {
            get {
                return ResourceManager.GetString("CAPTION_SHOWALLEVENTS", resourceCulture);
            }
        }
        
        internal static string CAPTION_TREND {
            get {
                return ResourceManager.GetString("CAPTION_TREND", resourceCulture);
            }
        }
        
        internal static string CAPTION_TRENDS {
            get {
                return ResourceManager.GetString("CAPTION_TRENDS", resourceCulture);
            }
        }
        
        internal static string CAPTION_USERSCONFIGURATION {
            get {
                return ResourceManager.GetString("CAPTION_USERSCONFIGURATION", resourceCulture);
            }
        }
        
        internal static string CAPTION_WRITE {
            get {
                return ResourceManager.GetString("CAPTION_WRITE", resourceCulture);
            }
        }
        
        internal static string CAPTION_WRITESCHEDULER {
            get {
                return ResourceManager.GetString("CAPTION_WRITESCHEDULER", resourceCulture);
            }
        }
        
        internal static string CAPTION_WRITING {
            get {
                return ResourceManager.GetString("CAPTION_WRITING", resourceCulture);
            }
        }
        
        internal static string ERROR_BADCREDENTIALS {
            get {
                return ResourceManager.GetString("ERROR_BADCREDENTIALS", resourceCulture);
            }
        }
        
        internal static string ERROR_BADTRENDNAME {
            get {
                return ResourceManager.GetString("ERROR_BADTRENDNAME", resourceCulture);
            }
        }
        
        internal static string ERROR_CANNOTDRAWCHART {
            get {
                return ResourceManager.GetString("ERROR_CANNOTDRAWCHART", resourceCulture);
            }
        }
        
        internal static string ERROR_CANNOTDRAWCHARTNODATA {
            get {
                return ResourceManager.GetString("ERROR_CANNOTDRAWCHARTNODATA", resourceCulture);
            }
        }
        
        internal static string ERROR_CANNOTSAVEALARMCONFIGURATION {
            get {
                return ResourceManager.GetString("ERROR_CANNOTSAVEALARMCONFIGURATION", resourceCulture);
            }
        }
        
        internal static string ERROR_CANNOTSAVEUSERSCONFIGURATION {
            get {
                return ResourceManager.GetString("ERROR_CANNOTSAVEUSERSCONFIGURATION", resourceCulture);
            }
        }
        
        internal static string ERROR_CANNOTSETMAINTENANCE {
            get {
                return ResourceManager.GetString("ERROR_CANNOTSETMAINTENANCE", resourceCulture);
            }
        }
        
        internal static string ERROR_CREDENTIALSBADPASSWORD {
            get {
                return ResourceManager.GetString("ERROR_CREDENTIALSBADPASSWORD", resourceCulture);
            }
        }
        
        internal static string ERROR_CREDENTIALSBADUSERNAME {
            get {
                return ResourceManager.GetString("ERROR_CREDENTIALSBADUSERNAME", resourceCulture);
            }
        }
        
        internal static string ERROR_CREDENTIALSDUPLICATED {
            get {
                return ResourceManager.GetString("ERROR_CREDENTIALSDUPLICATED", resourceCulture);
            }
        }
        
        internal static string ERROR_CREDENTIALSOTHERS {
            get {
                return ResourceManager.GetString("ERROR_CREDENTIALSOTHERS", resourceCulture);
            }
        }
        
        internal static string ERROR_INVALIDLICENSE {
            get {
                return ResourceManager.GetString("ERROR_INVALIDLICENSE", resourceCulture);
            }
        }
        
        internal static string ERROR_LICENSELIMIT_LICENSEEXPIRED {
            get {
                return ResourceManager.GetString("ERROR_LICENSELIMIT_LICENSEEXPIRED", resourceCulture);
            }
        }
        
        internal static string ERROR_LICENSELIMIT_MAXCLIENTSREACHED {
            get {
                return ResourceManager.GetString("ERROR_LICENSELIMIT_MAXCLIENTSREACHED", resourceCulture);
            }
        }
        
        internal static string ERROR_LOADCLIENTCONFIGURATIONFAILED {
            get {
                return ResourceManager.GetString("ERROR_LOADCLIENTCONFIGURATIONFAILED", resourceCulture);
            }
        }
        
        internal static string ERROR_MISSINGCREDENTIALSFIELDS {
            get {
                return ResourceManager.GetString("ERROR_MISSINGCREDENTIALSFIELDS", resourceCulture);
            }
        }
        
        internal static string ERROR_PASSWORDMUSTBEDIFFERENT {
            get {
                return ResourceManager.GetString("ERROR_PASSWORDMUSTBEDIFFERENT", resourceCulture);
            }
        }
        
        internal static string ERROR_PLANTSUNVAILABLE {
            get {
                return ResourceManager.GetString("ERROR_PLANTSUNVAILABLE", resourceCulture);
            }
        }
        
        internal static string ERROR_PLANTUNVAILABLE {
            get {
                return ResourceManager.GetString("ERROR_PLANTUNVAILABLE", resourceCulture);
            }
        }
        
        internal static string ERROR_RECIPIENTALREADYEXISTS {
            get {
                return ResourceManager.GetString("ERROR_RECIPIENTALREADYEXISTS", resourceCulture);
            }
        }
        
        internal static string ERROR_RECIPIENTBADEMAIL {
            get {
                return ResourceManager.GetString("ERROR_RECIPIENTBADEMAIL", resourceCulture);
            }
        }
        
        internal static string ERROR_RECIPIENTBADTELEPHONE {
            get {
                return ResourceManager.GetString("ERROR_RECIPIENTBADTELEPHONE", resourceCulture);
            }
        }
        
        internal static string ERROR_REPEATPASSWORD {
            get {
                return ResourceManager.GetString("ERROR_REPEATPASSWORD", resourceCulture);
            }
        }
        
        internal static string ERROR_SERVICECONNECTEDFAILED {
            get {
                return ResourceManager.GetString("ERROR_SERVICECONNECTEDFAILED", resourceCulture);
            }
        }
        
        internal static string ERROR_SERVICEDISCONNECTED {
            get {
                return ResourceManager.GetString("ERROR_SERVICEDISCONNECTED", resourceCulture);
            }
        }
        
        internal static string ERROR_TRACKCGF {
            get {
                return ResourceManager.GetString("ERROR_TRACKCGF", resourceCulture);
            }
        }
        
        internal static string ERROR_TRENDMODIFIED {
            get {
                return ResourceManager.GetString("ERROR_TRENDMODIFIED", resourceCulture);
            }
        }
        
        internal static string ERROR_UNKNOWUSER {
            get {
                return ResourceManager.GetString("ERROR_UNKNOWUSER", resourceCulture);
            }
        }
        
        internal static string ERROR_USERSCONFIGURATION_BADUSRNAME {
            get {
                return ResourceManager.GetString("ERROR_USERSCONFIGURATION_BADUSRNAME", resourceCulture);
            }
        }
        
        internal static string ERROR_USERSCONFIGURATION_DUPLICATEDNAMES {
            get {
                return ResourceManager.GetString("ERROR_USERSCONFIGURATION_DUPLICATEDNAMES", resourceCulture);
            }
        }
        
        internal static string ERROR_USERSCONFIGURATION_DUPLICATEDUSRNAME {
            get {
                return ResourceManager.GetString("ERROR_USERSCONFIGURATION_DUPLICATEDUSRNAME", resourceCulture);
            }
        }
        
        internal static string ERROR_USERSCONFIGURATION_EMPTYNAMES {
            get {
                return ResourceManager.GetString("ERROR_USERSCONFIGURATION_EMPTYNAMES", resourceCulture);
            }
        }
        
        internal static string ERROR_USERSCONFIGURATION_FAILED {
            get {
                return ResourceManager.GetString("ERROR_USERSCONFIGURATION_FAILED", resourceCulture);
            }
        }
        
        internal static string ERROR_USERSCONFIGURATION_MAXUSERS {
            get {
                return ResourceManager.GetString("ERROR_USERSCONFIGURATION_MAXUSERS", resourceCulture);
            }
        }
        
        internal static string ERROR_USERSCONFIGURATION_RESETPASSWORDEMPTY {
            get {
                return ResourceManager.GetString("ERROR_USERSCONFIGURATION_RESETPASSWORDEMPTY", resourceCulture);
            }
        }
        
        internal static string ERROR_USERSCONFIGURATION_USERFAILED {
            get {
                return ResourceManager.GetString("ERROR_USERSCONFIGURATION_USERFAILED", resourceCulture);
            }
        }
        
        internal static string EVENTCATEGORY_ALARMS {
            get {
                return ResourceManager.GetString("EVENTCATEGORY_ALARMS", resourceCulture);
            }
        }
        
        internal static string EVENTCATEGORY_CLIENT {
            get {
                return ResourceManager.GetString("EVENTCATEGORY_CLIENT", resourceCulture);
            }
        }
        
        internal static string EVENTCATEGORY_LOGIN {
            get {
                return ResourceManager.GetString("EVENTCATEGORY_LOGIN", resourceCulture);
            }
        }
        
        internal static string EVENTCATEGORY_OTHER {
            get {
                return ResourceManager.GetString("EVENTCATEGORY_OTHER", resourceCulture);
            }
        }
        
        internal static string EVENTCATEGORY_SYSTEM {
            get {
                return ResourceManager.GetString("EVENTCATEGORY_SYSTEM", resourceCulture);
            }
        }
        
        internal static string EVENTCATEGORY_SYSTEMCRITICAL {
            get {
                return ResourceManager.GetString("EVENTCATEGORY_SYSTEMCRITICAL", resourceCulture);
            }
        }
        
        internal static string EVENTCATEGORY_WRITE {
            get {
                return ResourceManager.GetString("EVENTCATEGORY_WRITE", resourceCulture);
            }
        }
        
        internal static string FRIDAY {
            get {
                return ResourceManager.GetString("FRIDAY", resourceCulture);
            }
        }
        
        internal static string MESSAGE_ACQUIREALARM_FAILED {
            get {
                return ResourceManager.GetString("MESSAGE_ACQUIREALARM_FAILED", resourceCulture);
            }
        }
        
        internal static string MESSAGE_ACQUIREALARM_SUCCEDED {
            get {
                return ResourceManager.GetString("MESSAGE_ACQUIREALARM_SUCCEDED", resourceCulture);
            }
        }
        
        internal static string MESSAGE_ALARMCONFIGURATIONMODIFIED {
            get {
                return ResourceManager.GetString("MESSAGE_ALARMCONFIGURATIONMODIFIED", resourceCulture);
            }
        }
        
        internal static string MESSAGE_ATLEASTONETRACK {
            get {
                return ResourceManager.GetString("MESSAGE_ATLEASTONETRACK", resourceCulture);
            }
        }
        
        internal static string MESSAGE_BADUSERSCONFIGURATION {
            get {
                return ResourceManager.GetString("MESSAGE_BADUSERSCONFIGURATION", resourceCulture);
            }
        }
        
        internal static string MESSAGE_BROWSEPLANTS {
            get {
                return ResourceManager.GetString("MESSAGE_BROWSEPLANTS", resourceCulture);
            }
        }
        
        internal static string MESSAGE_CHOICEPLANT {
            get {
                return ResourceManager.GetString("MESSAGE_CHOICEPLANT", resourceCulture);
            }
        }
        
        internal static string MESSAGE_CREDENTIALSMODIFIED {
            get {
                return ResourceManager.GetString("MESSAGE_CREDENTIALSMODIFIED", resourceCulture);
            }
        }
        
        internal static string MESSAGE_DELETETREND_FAILED {
            get {
                return ResourceManager.GetString("MESSAGE_DELETETREND_FAILED", resourceCulture);
            }
        }
        
        internal static string MESSAGE_DELETETREND_SUCCEDED {
            get {
                return ResourceManager.GetString("MESSAGE_DELETETREND_SUCCEDED", resourceCulture);
            }
        }
        
        internal static string MESSAGE_DUPLICATEDUSER {
            get {
                return ResourceManager.GetString("MESSAGE_DUPLICATEDUSER", resourceCulture);
            }
        }
        
        internal static string MESSAGE_DUPLICATETREND {
            get {
                return ResourceManager.GetString("MESSAGE_DUPLICATETREND", resourceCulture);
            }
        }
        
        internal static string MESSAGE_FORCEMODIFYCREDENTIALS {
            get {
                return ResourceManager.GetString("MESSAGE_FORCEMODIFYCREDENTIALS", resourceCulture);
            }
        }
        
        internal static string MESSAGE_INVALIDTREND {
            get {
                return ResourceManager.GetString("MESSAGE_INVALIDTREND", resourceCulture);
            }
        }
        
        internal static string MESSAGE_LOADINGALARMCONFIGURATION {
            get {
                return ResourceManager.GetString("MESSAGE_LOADINGALARMCONFIGURATION", resourceCulture);
            }
        }
        
        internal static string MESSAGE_LOADINGUSERSCONFIGURATION {
            get {
                return ResourceManager.GetString("MESSAGE_LOADINGUSERSCONFIGURATION", resourceCulture);
            }
        }
        
        internal static string MESSAGE_LOADPLANT {
            get {
                return ResourceManager.GetString("MESSAGE_LOADPLANT", resourceCulture);
            }
        }
        
        internal static string MESSAGE_LOADPLANTWITHOUTRESOURCES {
            get {
                return ResourceManager.GetString("MESSAGE_LOADPLANTWITHOUTRESOURCES", resourceCulture);
            }
        }
        
        internal static string MESSAGE_LOGGING {
            get {
                return ResourceManager.GetString("MESSAGE_LOGGING", resourceCulture);
            }
        }
        
        internal static string MESSAGE_MAXTRACKS {
            get {
                return ResourceManager.GetString("MESSAGE_MAXTRACKS", resourceCulture);
            }
        }
        
        internal static string MESSAGE_MODIFYCREDENTIALS {
            get {
                return ResourceManager.GetString("MESSAGE_MODIFYCREDENTIALS", resourceCulture);
            }
        }
        
        internal static string MESSAGE_NOPROGRAMCHANGED {
            get {
                return ResourceManager.GetString("MESSAGE_NOPROGRAMCHANGED", resourceCulture);
            }
        }
        
        internal static string MESSAGE_PLANTCONNECTED {
            get {
                return ResourceManager.GetString("MESSAGE_PLANTCONNECTED", resourceCulture);
            }
        }
        
        internal static string MESSAGE_PLANTCONNECTING {
            get {
                return ResourceManager.GetString("MESSAGE_PLANTCONNECTING", resourceCulture);
            }
        }
        
        internal static string MESSAGE_PLANTPARTIALCONNECTED {
            get {
                return ResourceManager.GetString("MESSAGE_PLANTPARTIALCONNECTED", resourceCulture);
            }
        }
        
        internal static string MESSAGE_PROGRESS_CONNECTINGTOSERVICE {
            get {
                return ResourceManager.GetString("MESSAGE_PROGRESS_CONNECTINGTOSERVICE", resourceCulture);
            }
        }
        
        internal static string MESSAGE_PROGRESS_LOADINGCLIENTCONFIGURATION {
            get {
                return ResourceManager.GetString("MESSAGE_PROGRESS_LOADINGCLIENTCONFIGURATION", resourceCulture);
            }
        }
        
        internal static string MESSAGE_READINGSCHEDULERS {
            get {
                return ResourceManager.GetString("MESSAGE_READINGSCHEDULERS", resourceCulture);
            }
        }
        
        internal static string MESSAGE_READINGTRENDS {
            get {
                return ResourceManager.GetString("MESSAGE_READINGTRENDS", resourceCulture);
            }
        }
        
        internal static string MESSAGE_RESETALARM_FAILED {
            get {
                return ResourceManager.GetString("MESSAGE_RESETALARM_FAILED", resourceCulture);
            }
        }
        
        internal static string MESSAGE_RESETALARM_SUCCEDED {
            get {
                return ResourceManager.GetString("MESSAGE_RESETALARM_SUCCEDED", resourceCulture);
            }
        }
        
        internal static string MESSAGE_RESETCHANNELSTATISTICS_FAILED {
            get {
                return ResourceManager.GetString("MESSAGE_RESETCHANNELSTATISTICS_FAILED", resourceCulture);
            }
        }
        
        internal static string MESSAGE_RESETCHANNELSTATISTICS_SUCCEDED {
            get {
                return ResourceManager.GetString("MESSAGE_RESETCHANNELSTATISTICS_SUCCEDED", resourceCulture);
            }
        }
        
        internal static string MESSAGE_RESTARTAPPLICATION {
            get {
                return ResourceManager.GetString("MESSAGE_RESTARTAPPLICATION", resourceCulture);
            }
        }
        
        internal static string MESSAGE_SAVINGALARMCONFIGURATION {
            get {
                return ResourceManager.GetString("MESSAGE_SAVINGALARMCONFIGURATION", resourceCulture);
            }
        }
        
        internal static string MESSAGE_SAVINGMAINTENANCE {
            get {
                return ResourceManager.GetString("MESSAGE_SAVINGMAINTENANCE", resourceCulture);
            }
        }
        
        internal static string MESSAGE_SETMAINTENANCESUCCESS {
            get {
                return ResourceManager.GetString("MESSAGE_SETMAINTENANCESUCCESS", resourceCulture);
            }
        }
        
        internal static string MESSAGE_TOOSAMPLE_TOSHOWMARK {
            get {
                return ResourceManager.GetString("MESSAGE_TOOSAMPLE_TOSHOWMARK", resourceCulture);
            }
        }
        
        internal static string MESSAGE_TREND_TOOMANYHOURS {
            get {
                return ResourceManager.GetString("MESSAGE_TREND_TOOMANYHOURS", resourceCulture);
            }
        }
        
        internal static string MESSAGE_TRENDMODIFIED {
            get {
                return ResourceManager.GetString("MESSAGE_TRENDMODIFIED", resourceCulture);
            }
        }
        
        internal static string MESSAGE_UNHAUTORIZEDUSER {
            get {
                return ResourceManager.GetString("MESSAGE_UNHAUTORIZEDUSER", resourceCulture);
            }
        }
        
        internal static string MESSAGE_USERSCONFIGURATION_NEWUSERPASSWORD {
            get {
                return ResourceManager.GetString("MESSAGE_USERSCONFIGURATION_NEWUSERPASSWORD", resourceCulture);
            }
        }
        
        internal static string MESSAGE_USERSCONFIGURATION_RESETPASSWORD {
            get {
                return ResourceManager.GetString("MESSAGE_USERSCONFIGURATION_RESETPASSWORD", resourceCulture);
            }
        }
        
        internal static string MESSAGE_USERSCONFIGURATION_SETRESET {
            get {
                return ResourceManager.GetString("MESSAGE_USERSCONFIGURATION_SETRESET", resourceCulture);
            }
        }
        
        internal static string MESSAGE_USERSCONFIGURATIONMODIFIED {
            get {
                return ResourceManager.GetString("MESSAGE_USERSCONFIGURATIONMODIFIED", resourceCulture);
            }
        }
        
        internal static string MESSAGE_WRITEDENIED {
            get {
                return ResourceManager.GetString("MESSAGE_WRITEDENIED", resourceCulture);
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
        
        internal static string MESSAGE_WRITINGSCHEDULERS {
            get {
                return ResourceManager.GetString("MESSAGE_WRITINGSCHEDULERS", resourceCulture);
            }
        }
        
        internal static string MONDAY {
            get {
                return ResourceManager.GetString("MONDAY", resourceCulture);
            }
        }
        
        internal static string QUESTION_DELETERECIPIENT {
            get {
                return ResourceManager.GetString("QUESTION_DELETERECIPIENT", resourceCulture);
            }
        }
        
        internal static string QUESTION_DELETETREND {
            get {
                return ResourceManager.GetString("QUESTION_DELETETREND", resourceCulture);
            }
        }
        
        internal static string QUESTION_DELETEUSER {
            get {
                return ResourceManager.GetString("QUESTION_DELETEUSER", resourceCulture);
            }
        }
        
        internal static string QUESTION_MODIFYTREND {
            get {
                return ResourceManager.GetString("QUESTION_MODIFYTREND", resourceCulture);
            }
        }
        
        internal static string QUESTION_MODIFYTRENDDELETE {
            get {
                return ResourceManager.GetString("QUESTION_MODIFYTRENDDELETE", resourceCulture);
            }
        }
        
        internal static string QUESTION_SETMAINTENANCE {
            get {
                return ResourceManager.GetString("QUESTION_SETMAINTENANCE", resourceCulture);
            }
        }
        
        internal static string QUESTION_SETNOMAINTENANCE {
            get {
                return ResourceManager.GetString("QUESTION_SETNOMAINTENANCE", resourceCulture);
            }
        }
        
        internal static string RESTART_CAPTION {
            get {
                return ResourceManager.GetString("RESTART_CAPTION", resourceCulture);
            }
        }
        
        internal static string RESTART_TOUPDATE {
            get {
                return ResourceManager.GetString("RESTART_TOUPDATE", resourceCulture);
            }
        }
        
        internal static string SATURDAY {
            get {
                return ResourceManager.GetString("SATURDAY", resourceCulture);
            }
        }
        
        internal static string STRING_ACQUIREALARM {
            get {
                return ResourceManager.GetString("STRING_ACQUIREALARM", resourceCulture);
            }
        }
        
        internal static string STRING_AGGREGATIONTYPE {
            get {
                return ResourceManager.GetString("STRING_AGGREGATIONTYPE", resourceCulture);
            }
        }
        
        internal static string STRING_ALARMACQUIREDTIME {
            get {
                return ResourceManager.GetString("STRING_ALARMACQUIREDTIME", resourceCulture);
            }
        }
        
        internal static string STRING_ALARMDATETIME {
            get {
                return ResourceManager.GetString("STRING_ALARMDATETIME", resourceCulture);
            }
        }
        
        internal static string STRING_ALARMDESCRIPTION {
            get {
                return ResourceManager.GetString("STRING_ALARMDESCRIPTION", resourceCulture);
            }
        }
        
        internal static string STRING_ALARMDEVICEDATETIME {
            get {
                return ResourceManager.GetString("STRING_ALARMDEVICEDATETIME", resourceCulture);
            }
        }
        
        internal static string STRING_ALARMDURATION {
            get {
                return ResourceManager.GetString("STRING_ALARMDURATION", resourceCulture);
            }
        }
        
        internal static string STRING_ALARMSOURCE {
            get {
                return ResourceManager.GetString("STRING_ALARMSOURCE", resourceCulture);
            }
        }
        
        internal static string STRING_ALARMSTATE {
            get {
                return ResourceManager.GetString("STRING_ALARMSTATE", resourceCulture);
            }
        }
        
        internal static string STRING_ALARMTIME {
            get {
                return ResourceManager.GetString("STRING_ALARMTIME", resourceCulture);
            }
        }
        
        internal static string STRING_ALARMUSER {
            get {
                return ResourceManager.GetString("STRING_ALARMUSER", resourceCulture);
            }
        }
        
        internal static string STRING_ALLRECIPIENTS {
            get {
                return ResourceManager.GetString("STRING_ALLRECIPIENTS", resourceCulture);
            }
        }
        
        internal static string STRING_CACHEMODEAVERAGE {
            get {
                return ResourceManager.GetString("STRING_CACHEMODEAVERAGE", resourceCulture);
            }
        }
        
        internal static string STRING_CACHEMODEAVERAGEN {
            get {
                return ResourceManager.GetString("STRING_CACHEMODEAVERAGEN", resourceCulture);
            }
        }
        
        internal static string STRING_CACHEMODENONE {
            get {
                return ResourceManager.GetString("STRING_CACHEMODENONE", resourceCulture);
            }
        }
        
        internal static string STRING_CACHESIZELABEL0 {
            get {
                return ResourceManager.GetString("STRING_CACHESIZELABEL0", resourceCulture);
            }
        }
        
        internal static string STRING_CACHESIZELABEL1 {
            get {
                return ResourceManager.GetString("STRING_CACHESIZELABEL1", resourceCulture);
            }
        }
        
        internal static string STRING_CANCEL {
            get {
                return ResourceManager.GetString("STRING_CANCEL", resourceCulture);
            }
        }
        
        internal static string STRING_CHANGEPASSWORD {
            get {
                return ResourceManager.GetString("STRING_CHANGEPASSWORD", resourceCulture);
            }
        }
        
        internal static string STRING_CHANGEPASSWORDDETAILS {
            get {
                return ResourceManager.GetString("STRING_CHANGEPASSWORDDETAILS", resourceCulture);
            }
        }
        
        internal static string STRING_CHANNELSTATE {
            get {
                return ResourceManager.GetString("STRING_CHANNELSTATE", resourceCulture);
            }
        }
        
        internal static string STRING_CHANNELSTATEDETAILS {
            get {
                return ResourceManager.GetString("STRING_CHANNELSTATEDETAILS", resourceCulture);
            }
        }
        
        internal static string STRING_CHART_AGGRAVERAGEDAY {
            get {
                return ResourceManager.GetString("STRING_CHART_AGGRAVERAGEDAY", resourceCulture);
            }
        }
        
        internal static string STRING_CHART_AGGRAVERAGEHOUR {
            get {
                return ResourceManager.GetString("STRING_CHART_AGGRAVERAGEHOUR", resourceCulture);
            }
        }
        
        internal static string STRING_CHART_AGGRAVERAGEMONTH {
            get {
                return ResourceManager.GetString("STRING_CHART_AGGRAVERAGEMONTH", resourceCulture);
            }
        }
        
        internal static string STRING_CHART_ALLDATAS {
            get {
                return ResourceManager.GetString("STRING_CHART_ALLDATAS", resourceCulture);
            }
        }
        
        internal static string STRING_CHART_CUSTOMINTERVAL {
            get {
                return ResourceManager.GetString("STRING_CHART_CUSTOMINTERVAL", resourceCulture);
            }
        }
        
        internal static string STRING_CHART_DATETIME {
            get {
                return ResourceManager.GetString("STRING_CHART_DATETIME", resourceCulture);
            }
        }
        
        internal static string STRING_CHART_DAYS {
            get {
                return ResourceManager.GetString("STRING_CHART_DAYS", resourceCulture);
            }
        }
        
        internal static string STRING_CHART_LAST10M {
            get {
                return ResourceManager.GetString("STRING_CHART_LAST10M", resourceCulture);
            }
        }
        
        internal static string STRING_CHART_LAST12H {
            get {
                return ResourceManager.GetString("STRING_CHART_LAST12H", resourceCulture);
            }
        }
        
        internal static string STRING_CHART_LAST1D {
            get {
                return ResourceManager.GetString("STRING_CHART_LAST1D", resourceCulture);
            }
        }
        
        internal static string STRING_CHART_LAST1H {
            get {
                return ResourceManager.GetString("STRING_CHART_LAST1H", resourceCulture);
            }
        }
        
        internal static string STRING_CHART_LAST1M {
            get {
                return ResourceManager.GetString("STRING_CHART_LAST1M", resourceCulture);
            }
        }
        
        internal static string STRING_CHART_LAST1W {
            get {
                return ResourceManager.GetString("STRING_CHART_LAST1W", resourceCulture);
            }
        }
        
        internal static string STRING_CHART_LAST1Y {
            get {
                return ResourceManager.GetString("STRING_CHART_LAST1Y", resourceCulture);
            }
        }
        
        internal static string STRING_CHART_LAST20M {
            get {
                return ResourceManager.GetString("STRING_CHART_LAST20M", resourceCulture);
            }
        }
        
        internal static string STRING_CHART_LAST2H {
            get {
                return ResourceManager.GetString("STRING_CHART_LAST2H", resourceCulture);
            }
        }
        
        internal static string STRING_CHART_LAST2M {
            get {
                return ResourceManager.GetString("STRING_CHART_LAST2M", resourceCulture);
            }
        }
        
        internal static string STRING_CHART_LAST30M {
            get {
                return ResourceManager.GetString("STRING_CHART_LAST30M", resourceCulture);
            }
        }
        
        internal static string STRING_CHART_LAST3D {
            get {
                return ResourceManager.GetString("STRING_CHART_LAST3D", resourceCulture);
            }
        }
        
        internal static string STRING_CHART_LAST6H {
            get {
                return ResourceManager.GetString("STRING_CHART_LAST6H", resourceCulture);
            }
        }
        
        internal static string STRING_CHART_LAST6M {
            get {
                return ResourceManager.GetString("STRING_CHART_LAST6M", resourceCulture);
            }
        }
        
        internal static string STRING_CHART_MONTHS {
            get {
                return ResourceManager.GetString("STRING_CHART_MONTHS", resourceCulture);
            }
        }
        
        internal static string STRING_CHART_NOAGGREGATION {
            get {
                return ResourceManager.GetString("STRING_CHART_NOAGGREGATION", resourceCulture);
            }
        }
        
        internal static string STRING_CHART_TIME {
            get {
                return ResourceManager.GetString("STRING_CHART_TIME", resourceCulture);
            }
        }
        
        internal static string STRING_COMPARECHARTS {
            get {
                return ResourceManager.GetString("STRING_COMPARECHARTS", resourceCulture);
            }
        }
        
        internal static string STRING_CONFIGUREUSERS {
            get {
                return ResourceManager.GetString("STRING_CONFIGUREUSERS", resourceCulture);
            }
        }
        
        internal static string STRING_CONFIGUREUSERSDETAILS {
            get {
                return ResourceManager.GetString("STRING_CONFIGUREUSERSDETAILS", resourceCulture);
            }
        }
        
        internal static string STRING_COPYALLPROGRAM {
            get {
                return ResourceManager.GetString("STRING_COPYALLPROGRAM", resourceCulture);
            }
        }
        
        internal static string STRING_DELETETRENDTOOLTIP {
            get {
                return ResourceManager.GetString("STRING_DELETETRENDTOOLTIP", resourceCulture);
            }
        }
        
        internal static string STRING_DRAGTRENDTOOLTIP {
            get {
                return ResourceManager.GetString("STRING_DRAGTRENDTOOLTIP", resourceCulture);
            }
        }
        
        internal static string STRING_EVENTCATEGORY {
            get {
                return ResourceManager.GetString("STRING_EVENTCATEGORY", resourceCulture);
            }
        }
        
        internal static string STRING_EVENTDATETIME {
            get {
                return ResourceManager.GetString("STRING_EVENTDATETIME", resourceCulture);
            }
        }
        
        internal static string STRING_EVENTDESCRIPTION {
            get {
                return ResourceManager.GetString("STRING_EVENTDESCRIPTION", resourceCulture);
            }
        }
        
        internal static string STRING_EVENTUSER {
            get {
                return ResourceManager.GetString("STRING_EVENTUSER", resourceCulture);
            }
        }
        
        internal static string STRING_FILTERCATEGORY_ALARMS {
            get {
                return ResourceManager.GetString("STRING_FILTERCATEGORY_ALARMS", resourceCulture);
            }
        }
        
        internal static string STRING_FILTERCATEGORY_CLIENT {
            get {
                return ResourceManager.GetString("STRING_FILTERCATEGORY_CLIENT", resourceCulture);
            }
        }
        
        internal static string STRING_FILTERCATEGORY_LOGIN {
            get {
                return ResourceManager.GetString("STRING_FILTERCATEGORY_LOGIN", resourceCulture);
            }
        }
        
        internal static string STRING_FILTERCATEGORY_NONE {
            get {
                return ResourceManager.GetString("STRING_FILTERCATEGORY_NONE", resourceCulture);
            }
        }
        
        internal static string STRING_FILTERCATEGORY_SYSTEM {
            get {
                return ResourceManager.GetString("STRING_FILTERCATEGORY_SYSTEM", resourceCulture);
            }
        }
        
        internal static string STRING_FILTERCATEGORY_SYSTEMCRITICAL {
            get {
                return ResourceManager.GetString("STRING_FILTERCATEGORY_SYSTEMCRITICAL", resourceCulture);
            }
        }
        
        internal static string STRING_FILTERCATEGORY_WRITE {
            get {
                return ResourceManager.GetString("STRING_FILTERCATEGORY_WRITE", resourceCulture);
            }
        }
        
        internal static string STRING_FILTERTRENDTOOLTIP {
            get {
                return ResourceManager.GetString("STRING_FILTERTRENDTOOLTIP", resourceCulture);
            }
        }
        
        internal static string STRING_FROM {
            get {
                return ResourceManager.GetString("STRING_FROM", resourceCulture);
            }
        }
        
        internal static string STRING_INSTALL {
            get {
                return ResourceManager.GetString("STRING_INSTALL", resourceCulture);
            }
        }
        
        internal static string STRING_INTERVAL {
            get {
                return ResourceManager.GetString("STRING_INTERVAL", resourceCulture);
            }
        }
        
        internal static string STRING_INTFROM {
            get {
                return ResourceManager.GetString("STRING_INTFROM", resourceCulture);
            }
        }
        
        internal static string STRING_INTTO {
            get {
                return ResourceManager.GetString("STRING_INTTO", resourceCulture);
            }
        }
        
        internal static string STRING_MAINTENANCEDISABLE {
            get {
                return ResourceManager.GetString("STRING_MAINTENANCEDISABLE", resourceCulture);
            }
        }
        
        internal static string STRING_MAINTENANCEENABLE {
            get {
                return ResourceManager.GetString("STRING_MAINTENANCEENABLE", resourceCulture);
            }
        }
        
        internal static string STRING_MODIFYACCOUNT {
            get {
                return ResourceManager.GetString("STRING_MODIFYACCOUNT", resourceCulture);
            }
        }
        
        internal static string STRING_NEWPASSWORD {
            get {
                return ResourceManager.GetString("STRING_NEWPASSWORD", resourceCulture);
            }
        }
        
        internal static string STRING_NEWUSERNAME {
            get {
                return ResourceManager.GetString("STRING_NEWUSERNAME", resourceCulture);
            }
        }
        
        internal static string STRING_NO {
            get {
                return ResourceManager.GetString("STRING_NO", resourceCulture);
            }
        }
        
        internal static string STRING_NOUSERS {
            get {
                return ResourceManager.GetString("STRING_NOUSERS", resourceCulture);
            }
        }
        
        internal static string STRING_OK {
            get {
                return ResourceManager.GetString("STRING_OK", resourceCulture);
            }
        }
        
        internal static string STRING_OLDUSERNAME {
            get {
                return ResourceManager.GetString("STRING_OLDUSERNAME", resourceCulture);
            }
        }
        
        internal static string STRING_PASSWORD {
            get {
                return ResourceManager.GetString("STRING_PASSWORD", resourceCulture);
            }
        }
        
        internal static string STRING_QUALITY_BAD {
            get {
                return ResourceManager.GetString("STRING_QUALITY_BAD", resourceCulture);
            }
        }
        
        internal static string STRING_QUALITY_CONFIGERROR {
            get {
                return ResourceManager.GetString("STRING_QUALITY_CONFIGERROR", resourceCulture);
            }
        }
        
        internal static string STRING_QUALITY_DEVICEFAILURE {
            get {
                return ResourceManager.GetString("STRING_QUALITY_DEVICEFAILURE", resourceCulture);
            }
        }
        
        internal static string STRING_QUALITY_EGUEXCEEDED {
            get {
                return ResourceManager.GetString("STRING_QUALITY_EGUEXCEEDED", resourceCulture);
            }
        }
        
        internal static string STRING_QUALITY_FSHIGH {
            get {
                return ResourceManager.GetString("STRING_QUALITY_FSHIGH", resourceCulture);
            }
        }
        
        internal static string STRING_QUALITY_FSLOW {
            get {
                return ResourceManager.GetString("STRING_QUALITY_FSLOW", resourceCulture);
            }
        }
        
        internal static string STRING_QUALITY_GOOD {
            get {
                return ResourceManager.GetString("STRING_QUALITY_GOOD", resourceCulture);
            }
        }
        
        internal static string STRING_QUALITY_NOTCONNECTED {
            get {
                return ResourceManager.GetString("STRING_QUALITY_NOTCONNECTED", resourceCulture);
            }
        }
        
        internal static string STRING_QUALITY_OUTOFSERVICE {
            get {
                return ResourceManager.GetString("STRING_QUALITY_OUTOFSERVICE", resourceCulture);
            }
        }
        
        internal static string STRING_QUALITY_WAITINGFORINITIALDATA {
            get {
                return ResourceManager.GetString("STRING_QUALITY_WAITINGFORINITIALDATA", resourceCulture);
            }
        }
        
        internal static string STRING_REPEATNEWPASSWORD {
            get {
                return ResourceManager.GetString("STRING_REPEATNEWPASSWORD", resourceCulture);
            }
        }
        
        internal static string STRING_RESETALARM {
            get {
                return ResourceManager.GetString("STRING_RESETALARM", resourceCulture);
            }
        }
        
        internal static string STRING_RESTARTAPP {
            get {
                return ResourceManager.GetString("STRING_RESTARTAPP", resourceCulture);
            }
        }
        
        internal static string STRING_SECURITYLEVEL_ADMIN {
            get {
                return ResourceManager.GetString("STRING_SECURITYLEVEL_ADMIN", resourceCulture);
            }
        }
        
        internal static string STRING_SECURITYLEVEL_GUEST {
            get {
                return ResourceManager.GetString("STRING_SECURITYLEVEL_GUEST", resourceCulture);
            }
        }
        
        internal static string STRING_SECURITYLEVEL_MAINTAINER {
            get {
                return ResourceManager.GetString("STRING_SECURITYLEVEL_MAINTAINER", resourceCulture);
            }
        }
        
        internal static string STRING_SECURITYLEVEL_MANAGER {
            get {
                return ResourceManager.GetString("STRING_SECURITYLEVEL_MANAGER", resourceCulture);
            }
        }
        
        internal static string STRING_SECURITYLEVEL_SUPERVISOR {
            get {
                return ResourceManager.GetString("STRING_SECURITYLEVEL_SUPERVISOR", resourceCulture);
            }
        }
        
        internal static string STRING_SHOWTRACKSTOOLTIP {
            get {
                return ResourceManager.GetString("STRING_SHOWTRACKSTOOLTIP", resourceCulture);
            }
        }
        
        internal static string STRING_SOFTWAREDESCRIPTION {
            get {
                return ResourceManager.GetString("STRING_SOFTWAREDESCRIPTION", resourceCulture);
            }
        }
        
        internal static string STRING_STATISTICS {
            get {
                return ResourceManager.GetString("STRING_STATISTICS", resourceCulture);
            }
        }
        
        internal static string STRING_TITLESETTINGS {
            get {
                return ResourceManager.GetString("STRING_TITLESETTINGS", resourceCulture);
            }
        }
        
        internal static string STRING_TO {
            get {
                return ResourceManager.GetString("STRING_TO", resourceCulture);
            }
        }
        
        internal static string STRING_TRACKSSHOWN {
            get {
                return ResourceManager.GetString("STRING_TRACKSSHOWN", resourceCulture);
            }
        }
        
        internal static string STRING_USERCATEGORY {
            get {
                return ResourceManager.GetString("STRING_USERCATEGORY", resourceCulture);
            }
        }
        
        internal static string STRING_USERNAME {
            get {
                return ResourceManager.GetString("STRING_USERNAME", resourceCulture);
            }
        }
        
        internal static string STRING_YES {
            get {
                return ResourceManager.GetString("STRING_YES", resourceCulture);
            }
        }
        
        internal static string SUNDAY {
            get {
                return ResourceManager.GetString("SUNDAY", resourceCulture);
            }
        }
        
        internal static string THURSDAY {
            get {
                return ResourceManager.GetString("THURSDAY", resourceCulture);
            }
        }
        
        internal static string TITLE_SCHEDULERS {
            get {
                return ResourceManager.GetString("TITLE_SCHEDULERS", resourceCulture);
            }
        }
        
        internal static string TOOLTIP_ALARMS {
            get {
                return ResourceManager.GetString("TOOLTIP_ALARMS", resourceCulture);
            }
        }
        
        internal static string TOOLTIP_ALARMSLOG {
            get {
                return ResourceManager.GetString("TOOLTIP_ALARMSLOG", resourceCulture);
            }
        }
        
        internal static string TOOLTIP_BROWSERSCREEN {
            get {
                return ResourceManager.GetString("TOOLTIP_BROWSERSCREEN", resourceCulture);
            }
        }
        
        internal static string TOOLTIP_CHART_CHANGETOCHART {
            get {
                return ResourceManager.GetString("TOOLTIP_CHART_CHANGETOCHART", resourceCulture);
            }
        }
        
        internal static string TOOLTIP_CHART_CHANGETOTABLE {
            get {
                return ResourceManager.GetString("TOOLTIP_CHART_CHANGETOTABLE", resourceCulture);
            }
        }
        
        internal static string TOOLTIP_CHART_CLEAR {
            get {
                return ResourceManager.GetString("TOOLTIP_CHART_CLEAR", resourceCulture);
            }
        }
        
        internal static string TOOLTIP_CHART_CURSOR1 {
            get {
                return ResourceManager.GetString("TOOLTIP_CHART_CURSOR1", resourceCulture);
            }
        }
        
        internal static string TOOLTIP_CHART_CURSOR2 {
            get {
                return ResourceManager.GetString("TOOLTIP_CHART_CURSOR2", resourceCulture);
            }
        }
        
        internal static string TOOLTIP_CHART_DELETE {
            get {
                return ResourceManager.GetString("TOOLTIP_CHART_DELETE", resourceCulture);
            }
        }
        
        internal static string TOOLTIP_CHART_EXPORT {
            get {
                return ResourceManager.GetString("TOOLTIP_CHART_EXPORT", resourceCulture);
            }
        }
        
        internal static string TOOLTIP_CHART_HIDESHOWTRACK {
            get {
                return ResourceManager.GetString("TOOLTIP_CHART_HIDESHOWTRACK", resourceCulture);
            }
        }
        
        internal static string TOOLTIP_CHART_MARKER {
            get {
                return ResourceManager.GetString("TOOLTIP_CHART_MARKER", resourceCulture);
            }
        }
        
        internal static string TOOLTIP_CHART_PAN {
            get {
                return ResourceManager.GetString("TOOLTIP_CHART_PAN", resourceCulture);
            }
        }
        
        internal static string TOOLTIP_CHART_PLAY {
            get {
                return ResourceManager.GetString("TOOLTIP_CHART_PLAY", resourceCulture);
            }
        }
        
        internal static string TOOLTIP_CHART_PRINT {
            get {
                return ResourceManager.GetString("TOOLTIP_CHART_PRINT", resourceCulture);
            }
        }
        
        internal static string TOOLTIP_CHART_REFRESH {
            get {
                return ResourceManager.GetString("TOOLTIP_CHART_REFRESH", resourceCulture);
            }
        }
        
        internal static string TOOLTIP_CHART_STOP {
            get {
                return ResourceManager.GetString("TOOLTIP_CHART_STOP", resourceCulture);
            }
        }
        
        internal static string TOOLTIP_CONFIGURATION {
            get {
                return ResourceManager.GetString("TOOLTIP_CONFIGURATION", resourceCulture);
            }
        }
        
        internal static string TOOLTIP_DISPOSEWINDOWS {
            get {
                return ResourceManager.GetString("TOOLTIP_DISPOSEWINDOWS", resourceCulture);
            }
        }
        
        internal static string TOOLTIP_EVENTSLOG {
            get {
                return ResourceManager.GetString("TOOLTIP_EVENTSLOG", resourceCulture);
            }
        }
        
        internal static string TOOLTIP_FULLSCREEN {
            get {
                return ResourceManager.GetString("TOOLTIP_FULLSCREEN", resourceCulture);
            }
        }
        
        internal static string TOOLTIP_SCHEDULERS {
            get {
                return ResourceManager.GetString("TOOLTIP_SCHEDULERS", resourceCulture);
            }
        }
        
        internal static string TOOLTIP_SHUTDOWN {
            get {
                return ResourceManager.GetString("TOOLTIP_SHUTDOWN", resourceCulture);
            }
        }
        
        internal static string TOOLTIP_TILEWINDOWS {
            get {
                return ResourceManager.GetString("TOOLTIP_TILEWINDOWS", resourceCulture);
            }
        }
        
        internal static string TOOLTIP_TRENDS {
            get {
                return ResourceManager.GetString("TOOLTIP_TRENDS", resourceCulture);
            }
        }
        
        internal static string TUESDAY {
            get {
                return ResourceManager.GetString("TUESDAY", resourceCulture);
            }
        }
        
        internal static string WEDNESDAY {
            get {
                return ResourceManager.GetString("WEDNESDAY", resourceCulture);
            }
        }
    }
}
