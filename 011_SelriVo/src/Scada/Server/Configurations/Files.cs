/*
 * Every result is a plain string concatenation; nothing here checks that a file exists, creates a
 * folder or normalises separators. PlantFullPath yields the startup folder itself, so the names
 * built on it (ComunicationTasks.xml, Script.cs, Alarms.xml, AlarmsState.xml, DataLogger.xml)
 * resolve directly there, as do PlantConfigurationFullFileName and NamespaceFullFileName. Only the
 * XAP names nest a Plants/<plantname> subfolder, and ServersFileName points one level above the
 * startup folder.
 */
using System;
using SelriVo;

namespace Scada.Server.Configurations
{
    /// <summary>
    /// Builds the absolute paths of the server's configuration and data files. Unless noted, each
    /// path is Server.StartupPath followed by a slash-prefixed name.
    /// </summary>
    public class Files
    {
        public static string WebClientConfigurationFullFileName
        {
            get
            {
                // Unlike the other names, this one is not prefixed with Server.StartupPath, so it
                // is a bare name with a leading slash that the caller must join to a base
                // folder.
                return "/WebClientConfiguration.xml";
            }
        }
        public static string PlantListFullFileName
        {
            get
            {
                return Server.StartupPath + "/Plants.xml";
            }
        }
        public static string PlantConfigurationFullFileName(string plantname)
        {
            return Server.StartupPath + "/Configuration.xml";
        }
        public static string LicenseListFullFileName
        {
            get
            {
                return Server.StartupPath + "/Licenses.xml";
            }
        }
        public static string ServicesConfigurationFullFileName
        {
            get
            {
                return Server.StartupPath + "/Services.xml";
            }
        }
        /// <summary>
        /// This returns the bare name with its leading slash. ServicesConfigurationFullFileName
        /// is the same name joined to Server.StartupPath.
        /// </summary>
        public static string ServicesConfigurationFileName
        {
            get
            {
                return "/Services.xml";
            }
        }
        public static string UsersFullFileName
        {
            get
            {
                return Server.StartupPath + "/Users.xml";
            }
        }
        public static string ChannelsFullFileName
        {
            get
            {
                return Server.StartupPath + "/Channels.xml";
            }
        }
        public static string ModbusSlaveServiceFullFileName
        {
            get
            {
                return Server.StartupPath + "/ModbusSlave.xml";
            }
        }
        
        internal static string AlarmsAndEventsDataBaseFullFileName()
        {
            return Server.StartupPath + "/silvereyedb.mdb";
        }
        internal static string DataLoggerDataBaseFullFileName()
        {
            return Server.StartupPath + "/datalogger.mdb";
        }
        internal static string ComunicationTaskFileName(string plantname)
        {
            return PlantFullPath(plantname) + "/ComunicationTasks.xml";
        }
        /// <summary>
        /// Returns a folder path with no trailing separator, and the folder name contains a space.
        /// </summary>
        internal static string DeveloperSlotsFullPath()
        {
            return Server.StartupPath + "/Developer Slots";
        }
        /// <summary>
        /// plantname is inserted as given, with no trimming or separator check, so a name that
        /// contains a slash reaches a deeper folder.
        /// </summary>
        internal static string XAPApplicationFullFileName(string plantname)
        {
            return Server.StartupPath + "/Plants/" + plantname + "/Selrivo.zip";
        }
        internal static string XAPApplicationFullPathName(string plantname)
        {
            return Server.StartupPath + "/Plants/" + plantname;
        }
        internal static string XAPScriptFullFileName(string plantname)
        {
            return Server.StartupPath + "/Plants/" + plantname + "/Script.cs";
        }
        internal static string XAPDataLoggerFullFileName(string plantname)
        {
            return Server.StartupPath + "/Plants/" + plantname + "/DataLogger.xml";
        }
        internal static string XAPPlantThumbnailFullFileName(string plantname)
        {
            return Server.StartupPath + "/Plants/" + plantname + "/thumbnail.png";
        }
        internal static string XAPPlantAlarmsFullFileName(string plantname)
        {
            return Server.StartupPath + "/Plants/" + plantname + "/alarms.xml";
        }
        internal static string NamespaceFullFileName(string plantname)
        {
            return Server.StartupPath + "/Namespace.xml";
        }
        internal static string ScriptFileName(string plantname)
        {
            return PlantFullPath(plantname) + "/Script.cs";
        }
        /// <summary>
        /// Differs from XAPPlantAlarmsFullFileName both in folder and in letter case, "Alarms.xml"
        /// against "alarms.xml".
        /// </summary>
        internal static string AlarmsFileName(string plantname)
        {
            return PlantFullPath(plantname) + "/Alarms.xml";
        }
        /// <summary>
        /// Takes the parent of StartupPath by cutting at its last '\\' or '/', so "C:\\App\\Server"
        /// gives "C:\\App/Servers.xml". If StartupPath ends with a separator, as in "C:/App/", the
        /// cut removes only that separator, and the file lands in the startup folder itself as
        /// "C:/App/Servers.xml". With no separator at all, the result is an empty string.
        /// </summary>
        internal static string ServersFileName()
        {
            int i = Server.StartupPath.LastIndexOfAny(new[] { '\\', '/' });
            if (i >= 0)
                return Server.StartupPath.Substring(0,i) + "/Servers.xml";
            else
                return "";
        }
        /// <summary>
        /// AlarmDispatcher.SaveState and LoadState read and write this path, so every dispatcher
        /// uses the same AlarmsState.xml in the startup folder, whatever its PlantName.
        /// </summary>
        internal static string AlarmsStateFileName(string plantname)
        {
            return PlantFullPath(plantname) + "/AlarmsState.xml";
        }
        /// <summary>
        /// Relative to the given folder rather than to StartupPath; userfolder is used exactly as
        /// passed.
        /// </summary>
        internal static string PlantSlotFileName(string userfolder)
        {
            return userfolder + "/Slots.xml";
        }
        internal static string PlantFullPath(string plantname)
        {
            return Server.StartupPath;
        }
        /// <summary>
        /// Yields the same path as DataLoggerLocalConfigurationFullFileName, since PlantFullPath is
        /// the startup folder.
        /// </summary>
        internal static string DataLoggerConfigurationFullFileName(string plantname)
        {
            return PlantFullPath(plantname) + "/DataLogger.xml";
        }
        internal static string DataLoggerLocalConfigurationFullFileName()
        {
            return Server.StartupPath + "/DataLogger.xml";
        }
    }
}
