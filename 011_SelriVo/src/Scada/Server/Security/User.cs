using System;
using System.Runtime.Serialization;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Serialization;

namespace Scada.Server.Security
{
    /// <summary>
    /// Security user entity
    /// </summary>
    public class User
    {
        /// <summary>
        /// User ID value
        /// </summary>
        [XmlIgnore()]
        public Int32 ID;

        /// <summary>
        /// Full user name
        /// </summary>
        public String Name { get; set; }

        /// <summary>
        /// Short name for login procedure
        /// </summary>
        public String UserName { get; set; }

        /// <summary>
        /// Password for login procedure
        /// </summary>
        public String Password { get; set; }

        /// <summary>
        /// Associated security categoty for the user
        /// </summary>
        public SecurityCategories Category { get; set; }

        /// <summary>
        /// User licence name ( this is the option configuration name - see server configuration  )
        /// </summary>
        public String LicenseName { get; set; }

        /// <summary>
        /// List of the plants associated with the user security the plants are taken from security database
        /// </summary>
        [XmlArray("Plants")]
        [XmlArrayItem("Plant",typeof(String))]
        public List<String> Plants { get; set; }

        /// <summary>
        /// User password credential can be changed
        /// </summary>
        public Boolean CanChangeCredential
        {
            get;
            set;
        }

       /// <summary>
       /// User can create users or changed user attributes and/or clear user attributes else only app attributes can be changed
       /// </summary>
        public Boolean CanCreateUsers { get; set; }

        /// <summary>
        /// Start date for password using for password expiration
        /// </summary>
        public DateTime CredentialsStartDate { get; set; }

        /// <summary>
        /// Days of the password by default is one year
        /// </summary>
        public int ExpiredDays { get; set; }

        /// <summary>
        /// The user password can be expired
        /// </summary>
        public Boolean CanExpired
        {
            get;
            set;
        }

        /// <summary>
        /// user password is expired next login in the next login force to change password
        /// </summary>
        public Boolean ForceExpired { get; set; }

        /// <summary>
        /// User timeout this is for some session allow to start session for a little time by default session timeout is never connection
        /// </summary>
        public Int32 ClientTimeout { get; set; }

        /// <summary>
        /// Manual email address reference for user 
        /// </summary>
        public String Email { get; set; }

        /// <summary>
        /// Cellular number for user reference tipically it's the same of cellular name
        /// </summary>
        public String PhoneNumber { get; set; }

        /// <summary>
        /// Under 50 administration else manteiner and someone,
        /// </summary>
        [DataContractAttribute]
        public enum SecurityCategories : byte
        {

            
                /// <summary>
                /// The values are stored as a byte, so Admin at 255 is the maximum and Guest at 0
                /// is the minimum.
                /// </summary>
                [EnumMember]
                Admin = 255,
                [EnumMember]
                Manager = 200,
                [EnumMember]
                Supervisor = 100,
                [EnumMember]
                Maintainer = 50,
                [EnumMember]
                Guest = 0,
                // Names of the same levels used by other versions of the callers.
                GlobalView = Manager,
                Operator = Maintainer,
                Undefined = Guest,
                // 006's names (Project, ProjectNode)
                Administrator = Admin, Assistance = Manager, SystemOperator = Manager, MachineOperator = Supervisor,
                Inspector = Maintainer, ReadOnly = Guest, User = Maintainer

        }

        /// <summary>
        /// Allocate an empty instance of the user entity
        /// </summary>
        public User()
        {
            Name = "";
            UserName = "";
            Password = "";
            LicenseName = "";
            Email = "";
            PhoneNumber = "";
            // By default a new user cannot create users but can change credentials, is a Guest, and has
            // password expiry disabled with a 365 day period.
            CanCreateUsers = false;
            Category = SecurityCategories.Guest;          
            Plants = new List<string>();
            CredentialsStartDate = DateTime.Now;
            ExpiredDays = 365;
            ForceExpired = false;
            ID = 0;
            // A ClientTimeout of 0 is the default.
            ClientTimeout = 0;
            CanExpired = false;
            CanChangeCredential = true;
            
        }

        /// <summary>
        /// Allocate and initialize a new user
        /// </summary>
        /// <param name="Name">Full name</param>
        /// <param name="username">Login username</param>
        /// <param name="password">Login password</param>
        /// <param name="category">Associated license category</param>
        public User(String Name,String username,String password,SecurityCategories category)
            : this()
        {
            // Chaining to this() applies every default first. Only these four members are then
            // overwritten.
            this.Name = Name;
            this.UserName = username;
            this.Password = password;
            this.Category = category;
        }
        /// <summary>
        /// Clone ( copy ) the user entity
        /// </summary>
        /// <returns>new object reference for a user's clone</returns>
        public object Clone()
        {
            System.IO.MemoryStream ms = null;
            try
            {
                ms = new System.IO.MemoryStream();
                // The copy is made by an XML round trip. ID is XmlIgnore, so it is copied after it.
                // If any step throws, null is returned.
                System.Xml.Serialization.XmlSerializer x = new System.Xml.Serialization.XmlSerializer(this.GetType());
                x.Serialize(ms, this);
                ms.Flush();
                ms.Position = 0;
                User copy = (User)x.Deserialize(ms);
                copy.ID = ID;
                return copy;
            }
            catch
            {
            }
            finally
            {
                if (ms != null)
                {
                    ms.Close();
                }
            }
            return null;
        }
    }

    

  
}
