/*
 * Event data holding a single ModemEvents value, carried from Channel's native callback to Message
 * subscribers.
 */
using System;

namespace LorleLor.IO
{
   public class ChannelEventArgs: EventArgs
   {
      ModemEvents m_event;

      public ModemEvents Event
      {
         get
         {
            return m_event;
         }
      }
      
      public ChannelEventArgs(ModemEvents ev)
      {
         m_event = ev;
      }
   }
}
