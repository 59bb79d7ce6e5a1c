/*
 * Defines the XML-persisted settings of a plant for the OPC server, the users allowed to access
 * it, and the per-item tags that describe where each value lives in a controller. Each root type
 * loads and saves itself through XMLSerializer, and the fields marked XMLSerialize are the ones
 * written to disk. Constructors fill every field with defaults so that a new object can be saved
 * immediately.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;
namespace SelriVo.Serialization {
  [XMLSerializableClass]
  public class OPCConfiguration {
    [XMLSerialize]
    public string PlantName;
    [XMLSerialize]
    public string PlantDescription;
    [XMLSerialize]
    public string TelephoneNumber;
    [XMLSerialize]
    public bool AlarmPolling;
    [XMLSerialize]
    public string SelriVoServerIP;
    [XMLSerialize]
    public string SelriVoServerUsername;
    [XMLSerialize]
    public string SelriVoServerPassword;
    [XMLSerialize]
    public string PlantID;
    [XMLSerialize]
    public bool DownloadWindowsPhone;


    /// <summary>
    /// Tag list; the constructor starts it empty rather than null.
    /// </summary>
    [XMLSerialize]
    [XMLArrayElement(typeof(OPCItemElement))]
    public List<OPCItemElement> Items;
    #region \3: additional constructors, destructors, conversion operators :\
    public OPCConfiguration() {
      Items = new List<OPCItemElement>();
      PlantName = "Impianto";
      PlantDescription = "";
      TelephoneNumber = "";
      AlarmPolling = true;
      SelriVoServerUsername = "";
      SelriVoServerPassword = "";
      SelriVoServerIP = "";
      PlantID = "ABCD";
      DownloadWindowsPhone = true;
    }
    #endregion;
    #region \3: static methods :\
    /// <summary>
    /// Throws on any serializer failure; the instance Save overload wraps this and reports failure
    /// as false.
    /// </summary>
    public static void Save(OPCConfiguration configuration, string filename) {
      XMLSerializer<OPCConfiguration>.Serialize(configuration, filename);
    }
    public static OPCConfiguration Load(string filename) {
      return XMLSerializer<OPCConfiguration>.Deserialize(filename);
    }
    #endregion;
    #region \3: public methods :\
    /// <summary>
    /// Writes to projectpath followed by \Exe\opc.xml, so projectpath should not end with a
    /// backslash. Any exception becomes a false return.
    /// </summary>
    public bool Save(string projectpath) {
      try {
        Save(this, projectpath + "\\Exe\\opc.xml");
      } catch {
        return false;
      }
      return true;
    }
    #endregion;
    #region \3: internal methods :\
    /// <summary>
    /// Copies through the serializer, so only members it persists are carried into the clone.
    /// </summary>
    public OPCConfiguration Clone() {
      return XMLSerializer<OPCConfiguration>.Clone(this);
    }
    #endregion;
  }
  /// <summary>
  /// One OPC tag: the driver, DDC code, address and length or bit locate the raw value, and the
  /// formula, format and limit fields shape how it is shown.
  /// </summary>
  [XMLSerializableClass]
  public class OPCItemElement {
    [XMLSerialize]
    public string ItemID;
    [XMLSerialize]
    public string Description;
    [XMLSerialize]
    public NativeItemType ItemType;
    [XMLSerialize]
    public string CanonicalDataType;
    [XMLSerialize]
    public string NativeDataType;
    [XMLSerialize]
    public Drivers Driver;
    [XMLSerialize]
    public byte DDCCode;
    [XMLSerialize]
    public string Address;
    [XMLSerialize]
    public int Len;
    [XMLSerialize]
    public int Bit;
    [XMLSerialize]
    public int SamplingRate;
    [XMLSerialize]
    public string OneText;
    [XMLSerialize]
    public string ZeroText;
    [XMLSerialize]
    public string Formula;
    [XMLSerialize]
    public string InvFormula;
    [XMLSerialize]
    public string Format;
    [XMLSerialize]
    public string UM;
    [XMLSerialize]
    public double Min;
    [XMLSerialize]
    public double Max;
    [XMLSerialize]
    public double Deadband;
    [XMLSerialize]
    public int Reference;
    [XMLSerialize]
    public int ProtocolFlags;

    /// <summary>
    /// Carries no XMLSerialize attribute, unlike the fields above it.
    /// </summary>
    public bool GroupNode;

    public string ItemIDFormatted {
      get {
        return ItemID;
      }
    }

    public string DriverFormatted {
      get {
        return Driver.ToString();
      }
    }

    public string ReferenceFormatted {
      get {
        return Reference.ToString();
      }
    }
    /// <summary>
    /// For example DDCCode 1, Address "00000" and Len 1 give "01.00000:1"; a Digital item with Bit
    /// 3 gives "01.00000:(3)". Address is a string, so it is printed as stored.
    /// </summary>
    public string AddressFormatted {
      get {
        if (ItemType == NativeItemType.Digital) {
          return string.Format("{0:X2}.{1:X8}:({2})", DDCCode, Address, Bit);
        } else {
          return string.Format("{0:X2}.{1:X8}:{2}", DDCCode, Address, Len);
        }
      }
    }
    #region \3: additional constructors, destructors, conversion operators :\
    /// <summary>
    /// Default tag: a one-byte Binary value at address "00000" with DDC code 1, sampled every 1000
    /// and clamped to 0 through 1000.
    /// </summary>
    public OPCItemElement() {
      ItemID = "";
      Description = "";
      Reference = 0;
      ProtocolFlags = 0;
      Driver = Drivers.DRIVER_EZ80PLUS;
      CanonicalDataType = "System.String";
      NativeDataType = "System.Byte";
      Min = 0;
      GroupNode = false;
      Max = 1000;
      SamplingRate = 1000;
      Format = "";
      Formula = "";
      InvFormula = "";
      Len = 1;
      Address = "00000";
      DDCCode = 1;
      ItemType = NativeItemType.Binary;
      Deadband = 0;
      UM = "";
    }
    #endregion;
    /// <summary>
    /// Maps a .NET composite format to the HMI pattern with the same number of decimals; for
    /// example "{0:#0.00}" and "{0:0.00}" both give "0.00". Any other input, including null, gives
    /// "0".
    /// </summary>
    public static string GetHMIFormat(string csharpformat) {
      switch (csharpformat) {
        case "{0:#0.0}": case "{0:0.0}": return "0.0";
        case "{0:#0.00}": case "{0:0.00}": return "0.00";
        case "{0:#0.000}": case "{0:0.000}": return "0.000";
        case "{0:#0.0000}": case "{0:0.0000}": return "0.0000";
      }
      return "0";
    }
  }
  /// <summary>
  /// Root of the user file; the constructor starts Users empty.
  /// </summary>
  [XMLSerializableClass]
  public class UserConfiguration {
    [XMLArrayElement(typeof(User))]
    [XMLSerialize]
    public List<User> Users;
    #region \3: static methods :\
    public static void Save(UserConfiguration configuration, string filename) {
      XMLSerializer<UserConfiguration>.Serialize(configuration, filename);
    }
    public static UserConfiguration Load(string filename) {
      return XMLSerializer<UserConfiguration>.Deserialize(filename);
    }
    #endregion;
    #region \3: additional constructors, destructors, conversion operators :\
    public UserConfiguration() {
      Users = new List<User>();
    }
    #endregion;
    #region \3: public methods :\
    /// <summary>
    /// Appends a Manager named Admin with the User defaults; it does not check for an existing
    /// entry, so two calls add two entries.
    /// </summary>
    public void CreateDefaultUser() {
      User U = new User();
      U.Category = User.SecurityCategories.Manager;
      U.Name = "Admin";
      U.UserName = "Admin";
      Users.Add(U);
    }
    /// <summary>
    /// Returns false instead of throwing when serialization fails.
    /// </summary>
    public bool Save(string filename) {
      try {
        Save(this, filename);
      } catch {
        return false;
      }
      return true;
    }
    #endregion;
  }
  /// <summary>
  /// One login with its permissions, the plants it may access and its credential expiry rules.
  /// </summary>
  [XMLSerializableClass]
  public class User {
    [XMLSerialize]
    public string Name;
    [XMLSerialize]
    public string UserName;
    [XMLSerialize]
    public string Password;
    [XMLSerialize]
    public SecurityCategories Category;
    [XMLSerialize]
    public string LicenseName;
    [XMLStringList("Plant")]
    [XMLSerialize]
    public List<string> Plants;
    [XMLSerialize]
    public bool CanChangeCredential;
    [XMLSerialize]
    public bool CanCreateUsers;
    /// <summary>
    /// Set to the time of construction, so a deserialized user takes whatever value the file holds.
    /// </summary>
    [XMLSerialize]
    public DateTime CredentialsStartDate;
    [XMLSerialize]
    public int ExpiredDays;
    [XMLSerialize]
    public bool CanExpired;
    [XMLSerialize]
    public bool ForceExpired;
    [XMLSerialize]
    public int ClientTimeout;

    /// <summary>
    /// Not marked XMLSerialize, unlike the persisted fields.
    /// </summary>
    public int ID;

    #region \3: additional constructors, destructors, conversion operators :\
    /// <summary>
    /// Defaults give a Guest whose Plants list holds "*", with credentials that can be changed and
    /// expiry off for 365 days.
    /// </summary>
    public User() {
      Name = "";
      UserName = "";
      Password = "";
      LicenseName = "";
      CanCreateUsers = true;
      Category = SecurityCategories.Guest;
      Plants = new List<string>();
      Plants.Add("*");
      CredentialsStartDate = DateTime.Now;
      ExpiredDays = 365;
      ForceExpired = false;
      ID = 0;
      ClientTimeout = 0;
      CanExpired = false;
      CanChangeCredential = true;
    }
    /// <summary>
    /// Runs the default constructor first, then overrides only name, password and category.
    /// </summary>
    public User(string username, string password, SecurityCategories category):this() {
      UserName = username;
      Password = password;
      Category = category;
    }
    #endregion;
    #region \3: public static enumerations :\
    /// <summary>
    /// Values are ordered by rank, from Guest at 0 to Admin at 255, so categories can be compared
    /// numerically.
    /// </summary>
    public enum SecurityCategories :byte {
      Admin = 255,
      Manager = 200,
      Supervisor = 100,
      Maintainer = 50,
      Guest = 0
    }
    #endregion;
    #region \3: public static properties :\
    /// <summary>
    /// Returns a new descriptor on every get; nothing in the User feeds it.
    /// </summary>
    public Scada.Server.NameSpace.LicenseDescriptor License {
      get {
        return new Scada.Server.NameSpace.LicenseDescriptor();
      }
    }
    #endregion;
    #region \3: public methods :\
    /// <summary>
    /// Deep copy made by serializing and deserializing through XMLSerializer.
    /// </summary>
    public User Clone() {
      return XMLSerializer<User>.Clone(this);
    }
    #endregion;
  }
}
