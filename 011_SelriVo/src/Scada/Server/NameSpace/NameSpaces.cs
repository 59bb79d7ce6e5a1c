/*
 * Declares data-contract classes that carry a resource file as bytes, user account settings in two
 * shapes, licence limits and a synoptic page description. Only the [DataMember] members are
 * serialized, and each constructor sets defaults for objects created in code. LicenseDescriptor
 * also has three factory methods that build preset limits from a name.
 */
using System;
using System.ComponentModel;
using Scada.Server.Alarms;
using Scada.Server.Security;
using System.Runtime.Serialization;

namespace Scada.Server.NameSpace
{
  [DataContract]
  public class ResourceFileDescriptor
  {
    /// <summary>
    /// Nothing here sets the buffer, so a new descriptor carries null until a caller fills it.
    /// </summary>
    [DataMember]
    public byte[] Buffer;

    [DataMember]
    public string Name;
    

    public ResourceFileDescriptor()
    {
      
    }
  }

  [DataContract]
  public class UserDescriptor
  {
    [DataMember]
    public string Name { get; set; }

    [DataMember]
    public string Password { get; set; }
    
    [DataMember]
    public string UserName { get; set; }

    [DataMember]
    public User.SecurityCategories Level { get; set; }

    [DataMember]
    public bool CanChangeCredential { get; set; }

    /// <summary>
    /// This date is serialized even when unset, so an object from the constructor sends
    /// DateTime.MinValue.
    /// </summary>
    [DataMember]
    public DateTime CredentialsStartDate { get; set; }

    [DataMember]
    public int ExpiredDays { get; set; }

    [DataMember]
    public bool CanExpired { get; set; }

    [DataMember]
    public bool Expired { get; set; }

    [DataMember]
    public bool ForceExpired { get; set; }

    [DataMember]
    public int ID { get; set; }

    [DataMember]
    public bool CancelRequest { get; set; }

    [DataMember]
    public bool ResetPassword { get; set; }

    [DataMember]
    public int ClientTimeout { get; set; }

    /// <summary>
    /// Null by default rather than empty, so readers must handle a missing list.
    /// </summary>
    [DataMember]
    public string[] Plants { get; set; }


    /// <summary>
    /// DataContractSerializer does not run this constructor, so on the receiving side absent
    /// members keep their type defaults, for example null strings instead of empty ones.
    /// </summary>
    public UserDescriptor()
    {
      Name = "";
      Password = "";
      Level = User.SecurityCategories.Guest;
      UserName = "";
      Plants = null;
      ClientTimeout = 0;
      ResetPassword = false;
      CancelRequest = false;
      ID = 0;
    }
  }

  /// <summary>
  /// Has the same members as UserDescriptor plus Email, PhoneNumber and CanCreateUsers.
  /// CredentialsStartDate is left out of the message when it equals DateTime.MinValue.
  /// </summary>
  [DataContract]
  public class UserDescriptor2
  {
    [DataMember]
    public string Name { get; set; }

    [DataMember]
    public string Password { get; set; }

    [DataMember]
    public string UserName { get; set; }

    [DataMember]
    public User.SecurityCategories Level { get; set; }

    [DataMember]
    public bool CanChangeCredential { get; set; }

    [DataMember(IsRequired =false,EmitDefaultValue =false)]
    public DateTime CredentialsStartDate { get; set; }

    [DataMember]
    public int ExpiredDays { get; set; }

    [DataMember]
    public bool CanExpired { get; set; }

    [DataMember]
    public bool Expired { get; set; }

    [DataMember]
    public bool ForceExpired { get; set; }

    [DataMember]
    public int ID { get; set; }

    [DataMember]
    public bool CancelRequest { get; set; }

    [DataMember]
    public bool ResetPassword { get; set; }

    [DataMember]
    public int ClientTimeout { get; set; }

    [DataMember]
    public string Email { get; set; }

    [DataMember]
    public string PhoneNumber { get; set; }

    [DataMember]
    public bool CanCreateUsers { get; set; }

    [DataMember]
    public string[] Plants { get; set; }


    public UserDescriptor2()
    {
      Name = "";
      Password = "";
      Level = User.SecurityCategories.Guest;
      UserName = "";
      Plants = null;
      Email="";
      PhoneNumber = "";
      ClientTimeout = 0;
      ResetPassword = false;
      CancelRequest = false;
      ID = 0;
    }
  }


  /// <summary>
  /// The parameterless constructor gives the same limits as CreateBasicLicense for one year, except
  /// that SMSperMonth is 10 here and 50 there.
  /// </summary>
  [DataContract]
  public class LicenseDescriptor
  {
    [DataMember]
    public string Name { get; set; }

    [DataMember]
    public bool SMSEnabled { get; set; }

    [DataMember]
    public int MaxClients { get; set; }

    [DataMember]
    public int MaxUsers { get; set; }

    [DataMember]
    public int MaxRecipients { get; set; }

    [DataMember]
    public DateTime LicenseStartDate { get; set; }

    [DataMember]
    public DateTime LicenseEndDate { get; set; }

    [DataMember]
    public int SMSperMonth { get; set; }

    public LicenseDescriptor()
    {
      Name = "";
      MaxClients = 2;
      MaxUsers = 1;
      SMSEnabled = false;
      MaxRecipients = 2;
      LicenseStartDate = DateTime.Now;
      LicenseEndDate = DateTime.Now.Add(TimeSpan.FromDays(365));
      SMSperMonth = 10;
    }

    /// <summary>
    /// Starts now and ends 36500 days later, with clients, users and recipients at 1000 each and
    /// SMS enabled.
    /// </summary>
    internal static LicenseDescriptor CreateAdminLicense(string name)
    {
      
      return new LicenseDescriptor()
    {
      Name = name,
      MaxClients = 1000,
      MaxUsers = 1000,
      MaxRecipients = 1000,
      SMSEnabled =true,
      LicenseStartDate = DateTime.Now,
      LicenseEndDate =DateTime.Now.Add(TimeSpan.FromDays(36500)),
      SMSperMonth = 10,
    };
    }

    /// <summary>
    /// Ten clients, users and recipients, SMS enabled at 100 messages a month, valid for 365 days
    /// from now.
    /// </summary>
    internal static LicenseDescriptor CreateBusinessLicense(string name)
    {
      return new LicenseDescriptor()
      {
        Name = name,
        MaxClients=10,
        MaxUsers=10,
        SMSEnabled =true,
        MaxRecipients=10,
        LicenseStartDate = DateTime.Now,
        LicenseEndDate = DateTime.Now.Add(TimeSpan.FromDays(365)),
        SMSperMonth=100,
      };
    }

    internal static LicenseDescriptor CreateBasicLicense(string name)
    {
      return new LicenseDescriptor()
      {
        Name = name,
        MaxClients = 2,
        MaxUsers = 1,
        SMSEnabled = false,
        MaxRecipients = 2,
        LicenseStartDate = DateTime.Now,
        LicenseEndDate = DateTime.Now.Add(TimeSpan.FromDays(365)),
        SMSperMonth = 50,
      };
    }
  }


  [DataContract]
  public class SynopticDescriptor
  {
    [DataMember]
    public string Name;
    
    [DataMember]
    public string Description;

    [DataMember]
    public string PageName;

    /// <summary>
    /// Null by default, so readers must allow for a descriptor without a thumbnail.
    /// </summary>
    [DataMember]
    public byte[] Thumbnail;


    public SynopticDescriptor()
    {
      Name = "";
      Description = "";
      Thumbnail = null;
      PageName = "";
    }
  }
}
