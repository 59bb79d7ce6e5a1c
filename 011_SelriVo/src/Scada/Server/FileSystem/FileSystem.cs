/*
 * Keeps a list of file descriptors and stores it as an XML file. Load reads the whole list back
 * with XmlSerializer, and Save overwrites the file with it. FileDescriptor also carries
 * data-contract attributes, so the same objects can be exchanged as data contracts. RawFile
 * travels only in that form, because XmlSerializer skips it.
 */
using System;
using System.IO;
using System.Runtime.Serialization;
using System.Xml.Serialization;
using System.Collections.Generic;

namespace Scada.Server.FileSystem
{
  public class FileSystem
  {
    /// <summary>
    /// XmlSerializer writes this as a repeated element; the constructor makes it empty, so a new
    /// instance saves as an empty list.
    /// </summary>
    public List<FileDescriptor> Files;

    public FileSystem()
    {
      Files = new List<FileDescriptor>();
    }



    public static FileSystem Load(string filename)
    {
      FileStream stream = null;
      try
      {
        stream = new FileStream(filename, FileMode.Open, FileAccess.Read);
        XmlSerializer ser = new XmlSerializer(typeof(FileSystem));


        return ser.Deserialize(stream) as FileSystem;
      }
      catch (Exception e)
      {
        throw e;
      }
      finally
      {
        if (stream != null)
        {
          stream.Close();
        }
      }
    }

    public static void Save(string filename, FileSystem fileSystem)
    {
      FileStream stream = null;
      try
      {
        // FileMode.Create truncates an existing file, so the earlier contents are gone as soon as
        // the stream opens, even if serialization then fails.
        stream = new FileStream(filename, FileMode.Create, FileAccess.Write);
        XmlSerializer ser = new XmlSerializer(fileSystem.GetType());
        ser.Serialize(stream,  fileSystem);
      }
      catch (Exception e)
      {
        throw e;
      }
      finally
      {
        if (stream != null)
        {
          stream.Close();
        }
      }
    }
  }


  [DataContract]
  public class FileDescriptor
  {
    [DataMember]
    public string FileName;

    [DataMember]
    public string Name;

    [DataMember]
    public string Description;

    [DataMember(IsRequired=false,EmitDefaultValue =false)]
    public DateTime CreatedDate;

    [DataMember(IsRequired = false, EmitDefaultValue = false)]
    public DateTime ModifyDate;

    [DataMember]
    public int UserLevelCreated;

    [DataMember]
    public string UsernameCreated;

    [DataMember]
    public string idFilter;

    [DataMember]
    [XmlIgnore]
    public string RawFile;
    

    public FileDescriptor()
    {
      FileName = "";
      Name = "";
      UsernameCreated = "";
      Description = "";
      idFilter = "";
      // XmlSerializer runs this constructor, so dates absent from the file read back as the load
      // time. DataContractSerializer skips constructors, so an omitted date stays
      // DateTime.MinValue.
      CreatedDate = DateTime.Now;
      ModifyDate = DateTime.Now;
    }

    internal static string GetUniqueFileName()
    {
      // A fresh GUID with a .bin extension avoids name collisions without checking which files
      // already exist.
      return string.Format("{0}.bin", Guid.NewGuid());

    }
  }


  [DataContract]
  public class FileSystemFilter
  {
    [DataMember]
    public string idFilter;
    public FileSystemFilter()
    {
     
    }
  }
}
