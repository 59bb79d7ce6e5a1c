/*
 * Exception for TAPI wrapper failures; any text given goes to the base message, while ToString
 * returns a fixed string.
 */
using System;
using System.Runtime.Serialization.Formatters.Binary;


namespace LorleLor.Exceptions
{
   public class TAPIException: ApplicationException
   {
      public TAPIException()
      {
      }
      public TAPIException(string str) : base (str)
      {
      }

      public override string ToString()
      {
         return "Errore wrapper TAPI";
      }
   }
}
