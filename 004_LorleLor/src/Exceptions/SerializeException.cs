/*
 * Exception for object serialization failures; whatever text a constructor receives, ToString
 * always returns the same fixed Italian message.
 */
using System;
using System.Runtime.Serialization.Formatters.Binary;


namespace LorleLor.Exceptions
{
   public class SerializeException: ApplicationException
   {
      public SerializeException()
      {
      }
      public SerializeException(string str) : base (str)
      {
      }

      public override string ToString()
      {
         return "Errore nella serializzazione dell'oggetto";
      }
   }
}
