/*
 * Keeps a user's login and connection preferences and stores them as XML in the application's
 * per-user isolated storage. The private fields back plain public read/write properties, which are
 * what XmlSerializer reads and writes, and the constructor supplies empty-string defaults. Load
 * and Save are static counterparts that take the same file name: Save serializes an instance into
 * the store and Load rebuilds one from it. When the app runs inside the browser and the product
 * name is Safari, both skip the store: Load returns a default instance and Save does nothing.
 * Store and serializer errors reach the caller.
 */
using System;
using System.IO;
using System.Windows;
using System.IO.IsolatedStorage;
using System.Xml.Serialization;
using System.Windows.Browser;

namespace Scada.Server.Configurations
{
    public class LocalSettings
    {        
        /// <summary>
        /// Not set in the constructor, so it starts false like the other flags.
        /// </summary>
        private bool m_autologin;
        private string m_username;
        private string m_password;
        private bool m_rememberusername;
        private bool m_rememberpassword;
        private bool m_reloadresources;
        private string m_webserverSURL;
        private string m_initialusername;
        private string m_initialpassword;

        public bool Autologin
        {
            get { return m_autologin; }
            set { m_autologin = value; }
        }

        public string Username
        {
            get { return m_username; }
            set { m_username = value; }
        }

        public string Password
        {
            get { return m_password; }
            set { m_password = value; }
        }
        
        public bool RememberUsername
        {
            get { return m_rememberusername; }
            set { m_rememberusername = value; }
        }

        public bool RememberPassword
        {
            get { return m_rememberpassword; }
            set { m_rememberpassword = value; }
        }
        
        public bool ReloadResources
        {
            get { return m_reloadresources; }
            set { m_reloadresources = value; }
        }

        public string WebServerURL
        {
            get { return m_webserverSURL; }
            set { m_webserverSURL = value; }
        }

        public string InitialUsername
        {
            get { return m_initialusername; }
            set { m_initialusername = value; }
        }

        public string InitialPassword
        {
            get { return m_initialpassword; }
            set { m_initialpassword = value; }
        }
        
        /// <summary>
        /// XmlSerializer needs this public parameterless constructor and runs it before filling
        /// properties, so any element missing from a stored file leaves the empty-string default
        /// here rather than null.
        /// </summary>
        public LocalSettings()
        {
            Username = "";
            Password = "";
            RememberUsername = false;
            RememberPassword = false;
            ReloadResources = false;
            WebServerURL = "";
            InitialUsername = "";
            InitialPassword = "";
        }

        /// <summary>
        /// Permette di recuperare dallo store isolato locale la configurazione indicata con il file name specificato
        /// </summary>
        /// <param name="filename"></param>
        /// <returns></returns>
        public static LocalSettings Load(string filename)
        {
            LocalSettings result = null;

            // chrome e safari non implementano il salvataggio dello stato nello store
            if (!Application.Current.IsRunningOutOfBrowser
              && HtmlPage.BrowserInformation.ProductName.ToUpper() == "SAFARI")
            {                
                // Returned without touching the store, so callers get defaults (empty strings, all
                // flags false) instead of null.
                return new LocalSettings();
            }

            // recupero lo store isolato
            using (IsolatedStorageFile store = IsolatedStorageFile.GetUserStoreForApplication())
            {
                try
                {
                    // FileMode.Open requires the file to exist, so a Load before any Save raises
                    // an exception that the catch below passes on to the caller.
                    using (IsolatedStorageFileStream stream = new IsolatedStorageFileStream(filename, FileMode.Open, store))
                    {
                        // deserializzo la configurazione
                        XmlSerializer serializer = new XmlSerializer(typeof(LocalSettings));
                        // Deserializes as exactly LocalSettings, so the stored XML must have been
                        // written for this type.
                        result = (LocalSettings)serializer.Deserialize(stream);
                    }
                }
                catch (Exception ex)
                {
                    throw ex;
                }
                // Reached only after Deserialize returned, so a failed read never ends here with
                // null.
                return result;
            }
        }

        /// <summary>
        /// Salva la configurazione indicata con il file name specificato nello store isolato locale
        /// </summary>
        /// <param name="filename"></param>
        /// <param name="configuration"></param>
        public static void Save(string filename, LocalSettings configuration)
        {
            // chrome e safari non implementano il salvataggio dello stato nello store
            if (!Application.Current.IsRunningOutOfBrowser
              && HtmlPage.BrowserInformation.ProductName.ToUpper() == "SAFARI")
              return;

            // recupero lo store isolato
            using (IsolatedStorageFile store = IsolatedStorageFile.GetUserStoreForApplication())
            {
                // FileMode.Create below replaces any existing file of that name, so each Save
                // rewrites the whole settings file.
                try
                {
                    // apro lo stream per la scritttura
                    using (IsolatedStorageFileStream stream = new IsolatedStorageFileStream(filename, FileMode.Create, store))
                    {
                        // serializzo la configurazione in uno stream
                        XmlSerializer serializer = new XmlSerializer(configuration.GetType());
                        // Uses the runtime type of configuration, so configuration must not be
                        // null.
                        serializer.Serialize(stream, configuration);
                    }
                }
                catch (Exception ex)
                {
                    throw ex;
                }
            }
        }

    }
}
