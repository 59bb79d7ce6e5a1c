/*
 * Exception that Channel throws for a nonzero native return code or a repeated configure call. It
 * stores the DriverErrors value and an Italian description picked from it.
 */
using System;
using System.Runtime.Serialization.Formatters.Binary;
using System.IO.Ports;

namespace LorleLor.IO
{
   public class IOException: ApplicationException
   {
      /// <summary>
      /// Holds the description picked by the constructor; it stays null when the parameterless
      /// constructor is used.
      /// </summary>
      string m_text;
      DriverErrors m_errorCode;

      public IOException()
      {
      }

      /// <summary>
      /// Maps each known code to a fixed text. Any code without a case, including raw native values
      /// cast to DriverErrors, falls to the default text, while ErrorCode still keeps the exact
      /// number.
      /// </summary>
      public IOException(DriverErrors errorCode)
      {
         m_errorCode = errorCode;
         switch (errorCode)
         {
            case DriverErrors.DRIVER_E_PORTBUSY:
               m_text = "Porta di comunicazione seriale già impegnata";
               break;

            case DriverErrors.DRIVER_E_PORTERROR:
               m_text = "La configurazione della porta di comunicazione è errata";
               break;

            case DriverErrors.DRIVER_E_NOCHANNEL:
               m_text = "Non ci sono più canali disponibili per il driver";
               break;

            case DriverErrors.DRIVER_E_TAPIERROR:
               m_text = "Errore nelle TAPI";
               break;

            case DriverErrors.E_INVALIDARG:
               m_text = "Argomenti passati non corretti";
               break;

            case DriverErrors.DRIVER_E_CRCERROR:
               m_text = "Errore nella CRC";
               break;

            case DriverErrors.DRIVER_E_CHANNELID:
               m_text = "ID del  canale sconosciuto";
               break;

            case DriverErrors.DRIVER_E_ILLEGALDATAADDRESS:
               m_text = "Indirizzo non valido";
               break;

            case DriverErrors.DRIVER_E_ILLEGALDATAVALUE:
               m_text = "Dati non validi";
               break;

            case DriverErrors.DRIVER_E_ILLEGALFUNCTION:
               m_text = "Funzione di comunicazione sconosciuta";
               break;

            case DriverErrors.DRIVER_E_NORESPONSE:
               m_text = "Nessuna risposta";
               break;

            case DriverErrors.DRIVER_E_PORTNOTOPEN:
               m_text = "Il canale di comunicazione è chiuso";
               break;

            default:
               m_text = "Errore sconosciuto";
               break;
         }
      }

      /// <summary>
      /// Returns a fixed text, so calling ToString on this exception shows neither the code nor the
      /// description.
      /// </summary>
      public override string ToString()
      {
         return "IO exception";
      }

      public DriverErrors ErrorCode
      {
         get
         {
            return m_errorCode;
         }
      }

      /// <summary>
      /// Declared without override, this hides Exception.Message: only a reference typed as
      /// IOException reads m_text, while code that catches Exception sees the base message.
      /// </summary>
      public string Message
      {
         get
         {
            return m_text;
         }
      }

   }
}
