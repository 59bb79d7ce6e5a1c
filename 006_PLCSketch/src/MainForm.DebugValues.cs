/*
 * Decodes raw pin data buffers into display text and starts, pauses and stops a background debug
 * polling thread. GetValue turns one value of a pin type into an object; the hex, structure and
 * array formatters call it, slicing their buffers by the per-type length in Pin.TypeLen or a
 * nested StructType's Len(). The timer methods set flags shared with the polling thread, always
 * under the DebugSemaphore monitor. DebugTimerStop acts only after DebugTimerStart has created the
 * thread.
 */
using System;
using System.Diagnostics;
using SelriVo.Runtime;
using System.Drawing.Drawing2D;
using System.Linq;
using System.Text;
using System.Threading;

using LorleLor;
using RalroVio;
using RalroVio.Controls;

namespace PLCSketch
{
	public partial class MainForm : System.Windows.Forms.Form
	{
		#region Debug

		private string GetHex(Pin.Types type,byte[] buffer)
		{
			// The 8-, 16- and 32-bit types are formatted from their decoded value. The 24-bit and
			// float types print raw bytes from the highest index down, so a kUND24 buffer
			// {0x01,0x02,0x03} gives "0x030201".
			if (type==Pin.Types.kSND8 || type==Pin.Types.kUND8)
				return String.Format("0x{0:x2}",this.GetValue(type,buffer));
			else if (type==Pin.Types.kSND16 || type==Pin.Types.kUND16)
				return String.Format("0x{0:x4}",this.GetValue(type,buffer));
			else if (type==Pin.Types.kSND24 || type==Pin.Types.kUND24)
				return String.Format("0x{0:x2}{1:x2}{2:x2}",buffer[2],buffer[1],buffer[0]);
			else if (type==Pin.Types.kSND32 || type==Pin.Types.kUND32)
				return String.Format("0x{0:x8}",this.GetValue(type,buffer));
			else if (type==Pin.Types.kFloat)
				return String.Format("0x{0:x2}{1:x2}{2:x2}{3:x2}",buffer[3],buffer[2],buffer[1],buffer[0]);
			else
				return "-";
		}

		private string GetStructureValue(StructType str,byte[] buffer)
		{
			string result="";

			int pos=0;
			int len=0;
			foreach (Atom at in str.Atoms)
			{
				len=0;
				// Atoms without the kExtraByte flag are scalars. Flagged atoms are cast to
				// StructType, and their slice is formatted recursively.
				if ((at.Type & Pin.Types.kExtraByte)!=Pin.Types.kExtraByte)
				{
					len=Pin.TypeLen[(int)at.Type];
					byte[] b=new byte[len];
					Array.Copy(buffer,pos,b,0,len);
					
					// The column width is the longer text of the type's max and min values, so
					// values line up. If the min were -128 and the max 127, the width would be 4.
					int n=Math.Max(Pin.MaxValues[(int)at.Type].ToString().Length,Pin.MinValues[(int)at.Type].ToString().Length);
					result+=this.GetValue(at.Type,b).ToString().PadLeft(n,' ')+" ";
				}
				else
				{
					len=((StructType)at).Len();
					byte[] b=new byte[len];
					Array.Copy(buffer,pos,b,0,len);
					
					result+=this.GetStructureValue((StructType)at,b)+" ";
				}
				// Each atom's slice starts where the previous one ended. The buffer must hold the
				// sum of all atom lengths, or Array.Copy throws.
				pos+=len;
			}

			return result;
		}


		private string GetStructureValue2(StructType str,byte[] buffer)
		{
			string result="";

			int pos=0;
			int len=0;
			foreach (Atom at in str.Atoms)
			{
				len=0;
				if ((at.Type & Pin.Types.kExtraByte)!=Pin.Types.kExtraByte)
				{
					len=Pin.TypeLen[(int)at.Type];
					byte[] b=new byte[len];
					Array.Copy(buffer,pos,b,0,len);
					
					// Writes one line per scalar, with the name padded to 10 characters and the
					// value padded to 6.
					result+=at.Name.PadRight(10,' ')+":"+this.GetValue(at.Type,b).ToString().PadLeft(6,' ')+Environment.NewLine;
				}
				else
				{
					len=((StructType)at).Len();
					byte[] b=new byte[len];
					Array.Copy(buffer,pos,b,0,len);
					
					result+=at.Name+":"+this.GetStructureValue2((StructType)at,b)+" ";
				}
				pos+=len;
			}

			return result;
		}

		private string GetArrayStructureValue(StructType str,byte[] buffer,int startIndex)
		{
			string result="";

			int len=str.Len();
			int pos=0;
			byte[] b=new byte[len];
			// Integer division drops trailing bytes that do not fill a whole item. For example, 10
			// bytes with len 4 gives 2 items.
			int countItems=buffer.Length/len;
			int maxIDigits=countItems.ToString().Length;

			for (int i=0;i<countItems;i++)
			{
				// The same scratch array is overwritten for every item.
				Array.Copy(buffer,pos,b,0,len);
				result+=(i+startIndex).ToString().PadLeft(maxIDigits,' ')+": "+this.GetStructureValue(str,b)+"\n";
				pos+=len;
			}

			return result;
		}

		private string GetArrayValue(Pin.Types type,byte[] buffer,int startIndex)
		{
			StringBuilder sb=new StringBuilder();

			// kMask strips flag bits, leaving the element type.
			Pin.Types baseType=type & Pin.Types.kMask;
			int typeLen=Pin.TypeLen[(int)baseType];
			// Only integer element types produce output; any other type returns an empty string.
			if (Pin.IsIntegerType(baseType))
			{
				byte[] b=new byte[8];
				// The expression is log2 of 256^typeLen, which is 8 × typeLen (16 for a 2-byte
				// type). Signed types add one for the minus sign, and the result is the value
				// column's pad width.
				int mask=(int)(Math.Log10(Math.Pow(256,typeLen))/Math.Log10(2));
				int maxIDigits=(buffer.Length+startIndex).ToString().Length;
				if (Pin.IsSignedType(baseType))
					mask++;
				int i=0;
				for (int pos=0;pos<buffer.Length;pos+=typeLen)
				{
					// Clearing all 8 bytes leaves zeros past typeLen, because the decoders read
					// from index 0.
					Array.Clear(b,0,8);
					Array.Copy(buffer,pos,b,0,typeLen);

					sb.Append((i+startIndex).ToString().PadLeft(maxIDigits,' ')+": ");
					sb.Append(this.GetValue(baseType,b).ToString().PadLeft(mask,' '));
					sb.Append("\n");
					i++;
				}
			}
			return sb.ToString();
		}

		private object GetValue(Pin.Types type,byte[] buffer)
		{
			// Scratch array used to widen 3-byte values to 4 bytes for BitConverter.
			byte[] l=new byte[4];
			if (type==Pin.Types.kUND8)
				return buffer[0];
			else if (type==Pin.Types.kSND8)
				return (sbyte)(buffer[0]);
			else if (type==Pin.Types.kUND16)
				return BitConverter.ToUInt16(buffer,0);
			else if (type==Pin.Types.kSND16)
				return BitConverter.ToInt16(buffer,0);
			else if (type==Pin.Types.kUND24)
			{
				Array.Copy(buffer,0,l,0,3);
				l[3]=0;
				return BitConverter.ToUInt32(l,0);
			}
			else if (type==Pin.Types.kSND24)
			{
				Array.Copy(buffer,0,l,0,3);
				// Sign extension: if bit 7 of the top byte is set, the fourth byte is filled with
				// 0xff. So {0xff,0xff,0xff} decodes as -1.
				if ((l[2] & 0x80)==0)
					l[3]=0x00;
				else
					l[3]=0xff;
				return BitConverter.ToInt32(l,0);
			}
			else if (type==Pin.Types.kUND32)
				return BitConverter.ToUInt32(buffer,0);
			else if (type==Pin.Types.kSND32)
				return BitConverter.ToInt32(buffer,0);
			else if (type==Pin.Types.kFloat)
				return BitConverter.ToSingle(buffer,0);
			else if (type==Pin.Types.kDouble)
				return BitConverter.ToDouble(buffer,0);
			else if (type==Pin.Types.kUNDate)
			{
				string s=String.Format("{3:00}-{4:00}-{5:00} {2:00}.{1:00}.{0:00}",buffer[0],buffer[1],buffer[2],buffer[3],buffer[4],buffer[5]);
				try
				{
					// The DateTime is built only to validate the fields. Invalid parts such as
					// month 13 throw, and the placeholder string is returned instead.
					DateTime d=new DateTime(2000+buffer[5],buffer[4],buffer[3],buffer[2],buffer[1],buffer[0]);
					return s;
				}
				catch {}
					return "##-##-## ##.##.##";
			}
			else if (type==Pin.Types.kUND40)
			{
				Array.Copy(buffer,0,l,0,3);
				l[3]=0;
				return BitConverter.ToUInt32(l,0);
			}
			else if (type==Pin.Types.kTime)
				return BitConverter.ToUInt32(buffer,0);
			// Any unhandled type yields a boxed int 0.
			return 0;
		}

		
		#region TimerProcs
		private void DebugTimerStart()
		{
			// Every channel's Result is cleared before polling begins.
			foreach (ADC a in m_ADCs) a.Result=false;
			foreach (DAC a in m_DACs) a.Result=false;
			foreach (DO a in m_DOs) a.Result=false;
			foreach (DI a in m_DIs) a.Result=false;

			// Start Debug Polling Thread
			Monitor.Enter(this.DebugSemaphore);
			// Updates are enabled and writing is blocked under the lock, so the polling thread
			// reads both flags together.
			this.m_DebugUpdate=true;
			this.m_writingpossible=false;
			Monitor.Exit(this.DebugSemaphore);

			this.m_debugThread=new Thread(new ThreadStart(tmrDebugPolling));
			this.m_debugThread.Name="DEBUG_THREAD";
			this.m_debugThread.Start();
		}

		private void DebugTimerStop()
		{
			if (this.m_debugThread!=null)
			{
				Monitor.Enter(this.DebugSemaphore);
				this.m_endDebugThread=true;
				this.m_DebugUpdate=false;
				Monitor.Exit(this.DebugSemaphore);
				
				// The pause gives the polling thread time to see the end flag before the join.
				Thread.Sleep(500);

				// If the thread does not finish within 5 s, the monitor is released if this thread
				// holds it. The thread gets another 5 s and is then aborted.
				if (!this.m_debugThread.Join(5000))
				{
					if (Monitor.IsEntered(this.DebugSemaphore))
						Monitor.Exit(this.DebugSemaphore);

					if (!this.m_debugThread.Join(5000))
						this.m_debugThread.Abort();
				}
			}
		}

		private void DebugUpdateSuspend()
		{
			Monitor.Enter(this.DebugSemaphore);
			// Only the update flag is cleared; the polling thread keeps running until
			// DebugTimerStop.
			this.m_DebugUpdate=false;
			Monitor.Exit(this.DebugSemaphore);
		}

		private void DebugUpdateResume()
		{
			Monitor.Enter(this.DebugSemaphore);
			this.m_DebugUpdate=true;
			Monitor.Exit(this.DebugSemaphore);
		}
		#endregion

		#endregion
	}
}
