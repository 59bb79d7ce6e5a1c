/*
 * Plain data holder with four settable auto-properties and an empty constructor, so a new instance
 * has null strings and a LastVersion of 0 until a caller fills it.
 */
using System;

namespace PLCSketch
{
     public class UpdateConfig
     {
          #region constructor
          public UpdateConfig()
          {

          }
          #endregion

          public String Download 
          {
               get;
               set;
          }

          public int LastVersion
          {
               get;
               set;
          }

          public String Features
          {
               get;
               set;
          }

          public String VersionDescription
          {
               get;
               set;
          }
     }
}
