using System;
using System.Collections.Generic;
using System.IO;
using System.Xml;
using System.Xml.Serialization;

namespace Scada.Server.Security
{
    /// <summary>
    /// The users of the server (Users.xml). User.ID is not saved: Load numbers the users from 1.
    /// </summary>
    public class AccessPolicy
    {
        [XmlArray("Users")]
        [XmlArrayItem("User", typeof(User))]
        public List<User> Users { get; set; }

        public AccessPolicy()
        {
            Users = new List<User>();
        }

        /// <summary>
        /// Adds the administrator of a new project, who may open every plant and administer users.
        /// </summary>
        public void CreateDefaultUser()
        {
            User admin = new User("Administrator", "admin", "admin", User.SecurityCategories.Admin);
            admin.ID = 1;
            admin.CanCreateUsers = true;
            admin.Plants.Add("*");
            Users.Add(admin);
        }

        public static AccessPolicy Load(string filename)
        {
            using (FileStream stream = new FileStream(filename, FileMode.Open, FileAccess.Read))
            {
                XmlSerializer ser = new XmlSerializer(typeof(AccessPolicy));
                AccessPolicy policy = ser.Deserialize(XmlReader.Create(stream, new XmlReaderSettings { DtdProcessing = DtdProcessing.Prohibit, XmlResolver = null })) as AccessPolicy;
                for (int i = 0; i < policy.Users.Count; i++)
                    policy.Users[i].ID = i + 1;
                return policy;
            }
        }

        public static void Save(string filename, AccessPolicy policy)
        {
            using (FileStream stream = new FileStream(filename, FileMode.Create, FileAccess.Write))
                Save(policy, stream);
        }

        public static void Save(AccessPolicy policy, Stream stream)
        {
            new XmlSerializer(typeof(AccessPolicy)).Serialize(stream, policy);
        }
    }
}
