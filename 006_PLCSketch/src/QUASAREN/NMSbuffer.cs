/*
 * Defines a buffer tag whose constructor sets its fixed ID, data type code and name, and whose
 * Source property reads and writes the inherited Code, Address and Len as one hex string.
 */
using System;
using System.ComponentModel;
using System.Collections;


using RalroVio.Controls;

namespace QUASAREN
  {
  [FieldSchema("OPCSketch.Namespace.tag")]
  //============================================================================================
  //============================================================================================

  public class NMSbuffer : NMStag
    {
    public NMSbuffer()                                // constructor
      {
      ID                     = ID_MASK_BUFFER;
      CanonicalDataType      = 8209;
      Name                   = "buffer";
      EUInfo                 = new ArrayList();
      Description            = "";
      }

    [FieldText("Source", ExTextBox.Filters.Normal, 20)]
    public string Source
      {
      get
        {
        // Formats as hex code!address:length, e.g. Code 10, Address 4096, Len 16 gives a!1000:10.
        return string.Format("{0:x}!{1:x}:{2:x}", Code, Address, Len);
        }
      set
        {
        // Accepts '!', ':' or '.' as separators; text with fewer than three parts is ignored.
        string[] split = value.Split(new char[]{'!',':','.'},3);
        if (split.Length == 3)
          {
          Code = Convert.ToUInt16(split[0], 16);
          Address = Convert.ToUInt32(split[1], 16);
          uint len = Convert.ToUInt32(split[2], 16);
          // Lengths outside 1 to 1024 become 1, so a!1000:0 sets Len to 1.
          if (len>=1 && len<=1024)
            Len = Convert.ToUInt16(split[2], 16);
          else
            {
            Len = 1;
            }
          }
        }
      }

    //------------------------------------------------------------------------------------------
    }
  }
