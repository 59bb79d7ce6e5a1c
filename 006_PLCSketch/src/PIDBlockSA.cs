/*
 * Models a PID block for a PLC sketch and keeps its hardware image in two byte arrays on
 * PrimitiveModule: a 23-byte configuration buffer and a 13-byte default setpoint buffer. The
 * constructor allocates both buffers, so it must run before any property that reads or writes
 * them. Properties pack flags and 16-bit values at fixed offsets, in host byte order (low byte
 * first on little-endian machines). AnalyzePinAndFillCfgBuffer copies pin addresses and bit masks
 * into the configuration buffer. GetProperties and GenerateHMINode describe the same setpoint and
 * working-buffer offsets to the property editor and to the HMI export.
 */
using System.Resources;
using System.Collections;
using System.Windows.Forms;
using RalroVio.Controls;
using LorleLor.Serialization;
using System;

namespace PLCSketch 
{   
[FileVersion("CFG_V01")]
public class PIDBlockSA : CodeBlock
{
   /// <summary>
   /// Serialized under id 300; the constructor sets it to TEMPERATURE_A.
   /// </summary>
   [BinSerializable(300)]
   public EU.Ranges EURange;
   /// <summary>
   /// Stored in configuration bytes 18 and 19.
   /// </summary>
   public override int SetpointAddress
   {
      get
      {
         // The getter pads the two stored bytes with two zero bytes, so the result is always in
         // 0..65535.
         int addr = 18;
         return BitConverter.ToInt32(new byte[] { PrimitiveModule.ConfigurationBuffer[addr], PrimitiveModule.ConfigurationBuffer[addr + 1], 0, 0 }, 0);
      }
      set
      {
         int addr = 18;
         // Only the low two bytes of the int are kept. For example, 70000 (0x11170) stores 0x70
         // and 0x11 and reads back as 4464.
         byte[] buf = BitConverter.GetBytes(value);
         PrimitiveModule.ConfigurationBuffer[addr] = buf[0];
         PrimitiveModule.ConfigurationBuffer[addr + 1] = buf[1];
      }
   }
   
   public Pin.Types YType
   {
      // The getter reports the Y pin's current type.
      get
      {
         return GetPin("Y").Type;
      }
      // The setter ignores the assigned value and always turns Y into an ANALOGIO pin.
      set
      {
         Pin py = GetPin("Y");
         py.Type = Pin.Types.ANALOGIO;
         // The formula scales the raw range 0..65535 to 0..100, because 65535 / 655.35 = 100.
         py.Formula = "Me/655.35";
         py.MinValue = 0;
         py.MaxValue = 65535;
         py.Digits = 1;
      }
   }
   /// <summary>
   /// Covers configuration offsets 0..22. MaskAction at offset 22 is the last byte written.
   /// </summary>
   private const int CONFIG_BUFFER = 23;
   /// <summary>
   /// Covers setpoint offsets 0..12 (six 16-bit values plus the Auto byte). It also sizes the field
   /// setpoint buffer and is stored as ISC.
   /// </summary>
   private const int SP_BUFFER = 13;
   /// <summary>
   /// Used twice: as the lower bound on the PLC cycle in PIDLoopMilliseconds, and as the factor
   /// that turns loop time into HMI sampling time.
   /// </summary>
   internal const int PID_AI_LOOPMULTIPLIER = 2;
   public bool EY   //Indica se non ci sono contatti a valle del PID
   {
      // Bit 3 of configuration byte 8. The clear mask 247 is ~8, so the other bits of byte 8 are
      // kept.
      get { return (PrimitiveModule.ConfigurationBuffer[8] & 8) == 8; }
      set { if(value) PrimitiveModule.ConfigurationBuffer[8] |= 8; else PrimitiveModule.ConfigurationBuffer[8] &= 247; }
   }

   public bool CentralXp
   {
      // Bit 2 of byte 8, cleared with 251 (~4). The constructor sets it, and GenerateHMINode turns
      // it into the first character of the group Info.
      get { return (PrimitiveModule.ConfigurationBuffer[8] & 4) == 4; }
      set { if(value) PrimitiveModule.ConfigurationBuffer[8] |= 4; else PrimitiveModule.ConfigurationBuffer[8] &= 251; }
   }
   
   public bool XpChangeNotResetI
   {
      // Inverted flag: bit 4 (value 16) of byte 8 set means false. Assigning true clears the bit
      // with 239 (~16).
      get { return (PrimitiveModule.ConfigurationBuffer[8] & 16) != 16; }
      set { if(!value) PrimitiveModule.ConfigurationBuffer[8] |= 16; else PrimitiveModule.ConfigurationBuffer[8] &= 239; }
   }
   
   /// <summary>
   /// Write-only. It stores the low 16 bits of the E pin address at configuration bytes 9 and 10.
   /// </summary>
   public int E
   {
      set 
      {
         int addr = 9;
         byte[] buf = BitConverter.GetBytes(value);
         PrimitiveModule.ConfigurationBuffer[addr] = buf[0];
         PrimitiveModule.ConfigurationBuffer[addr + 1] = buf[1];
      }
   }
   public byte MaskE
   {
      // Stores a one-bit mask at byte 11, for example bit 3 gives 8. Only bit numbers 0..7 give a
      // nonzero mask, because the shifted int is truncated to a byte.
      set { PrimitiveModule.ConfigurationBuffer[11] = (byte)(1 << value); }
   }
   /// <summary>
   /// Low 16 bits of the X pin address, stored at bytes 12 and 13.
   /// </summary>
   public int X
   {
      set 
      {
         int addr = 12;
         byte[] buf = BitConverter.GetBytes(value);
         PrimitiveModule.ConfigurationBuffer[addr] = buf[0];
         PrimitiveModule.ConfigurationBuffer[addr + 1] = buf[1];
      }
   }
   /// <summary>
   /// Low 16 bits of the Y pin address, stored at bytes 14 and 15.
   /// </summary>
   public int Y
   {
      set 
      {
         int addr = 14;
         byte[] buf = BitConverter.GetBytes(value);
         PrimitiveModule.ConfigurationBuffer[addr] = buf[0];
         PrimitiveModule.ConfigurationBuffer[addr + 1] = buf[1];
      }
   }
   /// <summary>
   /// Low 16 bits of the Xp pin address, stored at bytes 16 and 17. When Xp is hidden this is the
   /// dummy zero address.
   /// </summary>
   public int Xp
   {
     set 
      {
         int addr = 16;
         byte[] buf = BitConverter.GetBytes(value);
         PrimitiveModule.ConfigurationBuffer[addr] = buf[0];
         PrimitiveModule.ConfigurationBuffer[addr + 1] = buf[1];
      }
   }
   /// <summary>
   /// Low 16 bits of the Inv pin address, stored at bytes 20 and 21. Its bit mask goes to byte 22
   /// through MaskAction.
   /// </summary>
   public int Action
   {
     set 
      {
         int addr = 20;
         byte[] buf = BitConverter.GetBytes(value);
         PrimitiveModule.ConfigurationBuffer[addr] = buf[0];
         PrimitiveModule.ConfigurationBuffer[addr + 1] = buf[1];
      }
   }
   public byte MaskAction
   {
      set { PrimitiveModule.ConfigurationBuffer[22] = (byte)(1 << value); }
   }
   /// <summary>
   /// Returns true because GetProperties supplies an editable list for this block.
   /// </summary>
   public override bool HasProperties()
   {
      return true;
   }
   
   /// <summary>
   /// Numbering starts at 1, so CODE_Y is 2, CODE_XP is 3 and so on up to CODE_PROPERTIES at 19.
   /// Sub code 0 is left for the node group in GenerateHMINode.
   /// </summary>
   public enum PID_SUBIDS
   {
        CODE_X = 0x01, CODE_Y, CODE_XP, CODE_E, CODE_INV, CODE_EC, CODE_BP, CODE_TI,
        CODE_TD, CODE_YMIN, CODE_YMAX, CODE_YMAN, CODE_ERR, CODE_WU, CODE_XWP, CODE_I,
        CODE_AM, CODE_SETPOINTS, CODE_PROPERTIES
   }
   
   /// <summary>
   /// Setpoint offsets 0 and 1 as a signed value. GetProperties and the Xp HMI node expose these
   /// same two bytes under the name Xp.
   /// </summary>
   public short Sp
   {
      get
      {
         int addr = 0;
         return BitConverter.ToInt16(new byte[] {PrimitiveModule.DefaultSetpointBuffer[addr], PrimitiveModule.DefaultSetpointBuffer[addr + 1] }, 0);
      }
      set
      {
         int addr = 0;
         byte[] buf = BitConverter.GetBytes(value);
         PrimitiveModule.DefaultSetpointBuffer[addr] = buf[0];
         PrimitiveModule.DefaultSetpointBuffer[addr + 1] = buf[1];
      }
   }
   /// <summary>
   /// Setpoint offsets 2 and 3. This matches the Bp property address and SetpointsBufferAddress + 2
   /// in the HMI export.
   /// </summary>
   public short Bp
   {
      get
      {
         int addr = 2;
         return BitConverter.ToInt16(new byte[] { PrimitiveModule.DefaultSetpointBuffer[addr], PrimitiveModule.DefaultSetpointBuffer[addr + 1] }, 0);
      }
      set
      {
         int addr = 2;
         byte[] buf = BitConverter.GetBytes(value);
         PrimitiveModule.DefaultSetpointBuffer[addr] = buf[0];
         PrimitiveModule.DefaultSetpointBuffer[addr + 1] = buf[1];
      }
   }
   /// <summary>
   /// Setpoint offsets 4 and 5, in raw units. The Ti property formula converts them to seconds by
   /// multiplying by the loop time in seconds.
   /// </summary>
   public short Ti
   {
      get
      {
         int addr = 4;
         return BitConverter.ToInt16(new byte[] { PrimitiveModule.DefaultSetpointBuffer[addr], PrimitiveModule.DefaultSetpointBuffer[addr + 1] }, 0);
      }
      set
      {
         int addr = 4;
         byte[] buf = BitConverter.GetBytes(value);
         PrimitiveModule.DefaultSetpointBuffer[addr] = buf[0];
         PrimitiveModule.DefaultSetpointBuffer[addr + 1] = buf[1];
      }
   }
   /// <summary>
   /// Ymin, Ymax and Yman are unsigned words at offsets 6, 8 and 10, so the full 0..65535 range
   /// (0..100 %) fits.
   /// </summary>
   public ushort Ymin
   {
      get
      {
         int addr = 6;
         return BitConverter.ToUInt16(new byte[] { PrimitiveModule.DefaultSetpointBuffer[addr], PrimitiveModule.DefaultSetpointBuffer[addr + 1] }, 0);
      }
      set
      {
         int addr = 6;
         byte[] buf = BitConverter.GetBytes(value);
         PrimitiveModule.DefaultSetpointBuffer[addr] = buf[0];
         PrimitiveModule.DefaultSetpointBuffer[addr + 1] = buf[1];
      }
   }
   public ushort Ymax
   {
      get
      {
         int addr = 8;
         return BitConverter.ToUInt16(new byte[] { PrimitiveModule.DefaultSetpointBuffer[addr], PrimitiveModule.DefaultSetpointBuffer[addr + 1] }, 0);
      }
      set
      {
         int addr = 8;
         byte[] buf = BitConverter.GetBytes(value);
         PrimitiveModule.DefaultSetpointBuffer[addr] = buf[0];
         PrimitiveModule.DefaultSetpointBuffer[addr + 1] = buf[1];
      }
   }
   public ushort Yman
   {
      get
      {
         int addr = 10;
         return BitConverter.ToUInt16(new byte[] { PrimitiveModule.DefaultSetpointBuffer[addr], PrimitiveModule.DefaultSetpointBuffer[addr + 1] }, 0);
      }
      set
      {
         int addr = 10;
         byte[] buf = BitConverter.GetBytes(value);
         PrimitiveModule.DefaultSetpointBuffer[addr] = buf[0];
         PrimitiveModule.DefaultSetpointBuffer[addr + 1] = buf[1];
      }
   }
   public bool Auto
   {
      // Bit 0 of setpoint byte 12. The clear mask 254 keeps the other bits; the AutoMan HMI node
      // addresses the same bit.
      get{ return (PrimitiveModule.DefaultSetpointBuffer[12] & 1) == 1; }
      set{ if(value) PrimitiveModule.DefaultSetpointBuffer[12] |= 1; else PrimitiveModule.DefaultSetpointBuffer[12] &= 254;}
   }  
   /// <summary>
   /// Loop time is the PLC cycle, raised to at least PID_AI_LOOPMULTIPLIER, multiplied by Cycles +
   /// 1. With the default Cycles = 49 and a cycle of 10 this gives 10 × 50 = 500 ms. A cycle of 1
   /// still counts as 2, giving 100 ms.
   /// </summary>
   public int PIDLoopMilliseconds()
     {
         return Math.Max((int)PLCCycle(), PID_AI_LOOPMULTIPLIER) * (Cycles + 1);
     }
   
public PIDBlockSA()
{
   // The buffers are allocated here, before any property setter below writes into them. Calling
   // those setters earlier would index a missing array.
   PrimitiveModule.ISC = SP_BUFFER;
   PrimitiveModule.ConfigurationBuffer = new Byte[CONFIG_BUFFER];
   PrimitiveModule.DefaultSetpointBuffer = new Byte[SP_BUFFER];
   PrimitiveModule.FieldSetpointBuffer = new Byte[SP_BUFFER];

   EURange = EU.Ranges.TEMPERATURE_A;
   Mask = 0;
   MaskAddress = 0;
   // Sets bit 2 of configuration byte 8. Every other configuration byte stays zero until
   // AnalyzePinAndFillCfgBuffer runs.
   CentralXp = true; 
   
   Cycles = 49;
   QuantumTime = 0;
   StackSegment = 0;
   TimeToRun = 2800;

   Help1 = "intro_pidsa.htm";
   Help2 = "configuration_pidsa.htm";
   Help3 = "setpoints_pidsa.htm";
   
   // Default setpoint values are written through the properties, so they land at offsets 0..12 of
   // the default setpoint buffer.
   Sp = 2100;
   Bp = 800;
   // With a 500 ms loop, Ti = 100 displays as 100 × 0.5 = 50 sec through the Ti property formula.
   Ti = 100;
   Ymin = 0;
   // Ymax 65535 is 100 % and Yman 32767 is about 50.0 % under the Me/655.35 scaling.
   Ymax = 65535;
   Yman = 32767;
   Auto = true;
   
   }
/// <summary>
/// Builds the library instance: a fresh pin list with X, Xp, E, Inv and Y, plus display settings
/// for Y and Inv.
/// </summary>
public static PIDBlockSA CreateForLibrary()
{
   PIDBlockSA block = new PIDBlockSA();
   // A new list replaces any existing one; the Clear call on the empty list has no further effect.
   block.Pins = new ArrayList();
   block.Pins.Clear();
   block.Pins.Add(new Pin("X", Pin.Types.ANALOG_INPUT, false, 1, 0));
   block.Pins.Add(new Pin("Xp", Pin.Types.ANALOG_INPUT, false, 0, 0));
   block.Pins.Add(new Pin("E", Pin.Types.DIGITAL_INPUT, false, 3, 0));
   block.Pins.Add(new Pin("Inv", Pin.Types.DIGITAL_INPUT, false, 0, 5));
   block.Pins.Add(new Pin("Y", Pin.Types.ANALOGIO, true, 2, 6));
   Pin py = block.GetPin("Y");
   py.EU = "%";
   // Formula and InvFormula are inverses, so raw 32767 shows as 50.0 % and entering 50 writes back
   // about 32767.
   py.Formula = "Me/655.35";
   py.InvFormula = "Me*655.35";
   py.MinValue = 0;
   py.MaxValue = 65535;
   py.Digits = 1;
   Pin pinv = block.GetPin("Inv");   
   pinv.EU = "";
   pinv.ZeroText = "DIR";
   pinv.OneText = "INV";
   block.BlockShape = Drawable.BlockShapes.PID_BLOCK;
   block.Name = "PID?";
   block.ImageResource = "IMG_PID";
   // A hidden Xp pin changes later behaviour. AnalyzePinAndFillCfgBuffer points it at the dummy
   // zero address and clears bit 1 of byte 8, and GenerateHMINode adds a writable Xp node on
   // setpoint offset 0.
   block.GetPin("Xp").Hide = true; //Hide the Xp pin by default   
   return block;
}

   /// <summary>
   /// Each entry's Address repeats an offset used by the properties above: setpoint 0, 2, 4, 6, 8,
   /// 10 and 12 bit 0, plus working-buffer offsets 3 and 5 for read-only values.
   /// </summary>
   public override ArrayList GetProperties()
   {
   
       ArrayList proplist = new ArrayList();   
       Property p;
       Pin px = GetPin("X"), py = GetPin("Y");
       p = new Property();
       p.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
       p.Name = "Xp";
       p.Address = 0;
       p.Type = Pin.Types.ANALOG_INPUT;
       p.Remark = App.Resources.GetString("STRING_BLOCK_PID_XP");
       // Xp and Bp take their units from the X pin, so they are edited in the same engineering
       // units as the measured input.
       p.FillEU(px); 
       proplist.Add(p);
       p = new Property();
       p.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
       p.Name = "Bp";
       p.Address = 2;
       p.Type = Pin.Types.ANALOG_INPUT;
       p.Remark = App.Resources.GetString("STRING_BLOCK_PID_BP");
       p.FillEU(px); 
       proplist.Add(p);
       p = new Property();
       p.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
       p.Name = "Ti";
       p.Address = 4;
       p.Type = Pin.Types.ANALOGIO;
       p.Remark = App.Resources.GetString("STRING_BLOCK_PID_TI");
       p.EU = "sec";
       p.MinValue = 20;
       p.MaxValue = 32767;
       // The loop time in seconds is put into the formula text, so the Ti entry must be rebuilt
       // whenever PLCCycle or Cycles change.
       p.InvFormula = "Me/" + (PIDLoopMilliseconds() / 1000f).ToString();
       // The float is formatted with the current culture, which may use a comma as decimal
       // separator. The formula text needs a period, so "Me/0,5" becomes "Me/0.5".
       p.InvFormula = p.InvFormula.Replace(",", ".");
       p.Formula = "Me*" + (PIDLoopMilliseconds() / 1000f).ToString();
       p.Formula = p.Formula.Replace(",", ".");
       p.Digits = 1;
       p.Deadband = 0;
       proplist.Add(p);
       p = new Property();
       p.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
       p.Name = "Ymin";
       p.Address = 6;
       p.Type = Pin.Types.ANALOGIO;
       p.Remark = App.Resources.GetString("STRING_BLOCK_PID_YMIN");
       p.FillEU(py);
       proplist.Add(p);
       p = new Property();
       p.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
       p.Name = "Ymax";
       p.Address = 8;
       p.Type = Pin.Types.ANALOGIO;
       p.Remark = App.Resources.GetString("STRING_BLOCK_PID_YMAX");
       p.FillEU(py);
       proplist.Add(p);
       p = new Property();
       p.MemoryArea = Property.MemoryAreas.WORKBUFFER_AREA;
       p.Name = "Xwp";
       p.Address = 3;
       p.Type = Pin.Types.ANALOG_INPUT;
       p.ReadOnly = true;
       p.Remark = App.Resources.GetString("STRING_BLOCK_PID_XWP");
       p.FillEU(px);
       proplist.Add(p);
       p = new Property();
       p.MemoryArea = Property.MemoryAreas.WORKBUFFER_AREA;
       p.Name = "I";
       p.Address = 5;
       // The integral is a 32-bit value in the working buffer at offset 5, shown without
       // engineering scaling here.
       p.Type = Pin.Types.INTEGER32;
       p.ReadOnly = true;
       p.Remark = App.Resources.GetString("STRING_BLOCK_PID_INTEGRAL");
       proplist.Add(p);
	   p = new Property();
       p.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
       p.Name = "Yman";
       p.Address = 10;
       p.Type = Pin.Types.ANALOGIO;
       p.Remark = App.Resources.GetString("STRING_BLOCK_PID_YMAN");
       p.FillEU(py);
       proplist.Add(p);
       p = new Property();
       p.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
       p.Name = "Auto";
       p.Address = 12;
       p.Type = Pin.Types.DIGITAL_INPUT;
       // Read-only in the property list, although the AutoMan HMI node exposes the same bit as
       // writable.
       p.ReadOnly = true;
       p.Bit = 0;
       p.Remark = App.Resources.GetString("STRING_BLOCK_PID_AUTO");
       p.ZeroText = "MAN";
       p.OneText = "AUTO";
       proplist.Add(p);
      
       return proplist;
   }
   
   /// <summary>
   /// Expects the pins to already carry their absolute addresses and bits, and copies them into the
   /// configuration buffer.
   /// </summary>
   public override void AnalyzePinAndFillCfgBuffer()
   {
         Pin py = GetPin("Y");
         // Bit 0 of byte 8 follows the Y type: cleared for DIGITALIO and set for ANALOGIO. Any
         // other type leaves the bit unchanged.
         switch(py.Type)
         {
            case Pin.Types.DIGITALIO:
                 PrimitiveModule.ConfigurationBuffer[8] &= 254;
               break;
            case Pin.Types.ANALOGIO:
                 PrimitiveModule.ConfigurationBuffer[8] |= 1;
               break;
         }
         
         // Each address setter keeps only the low 16 bits of the pin address.
         X = GetPin("X").AbsoluteAddress;
         Y = GetPin("Y").AbsoluteAddress;
         Action = GetPin("Inv").AbsoluteAddress;
         this.MaskAction = GetPin("Inv").Bit;
        
//PID_XPZ  
         py = GetPin("Xp");
         
         // A hidden Xp clears bit 1 of byte 8 and rewrites the pin's own AbsoluteAddress to the
         // dummy zero word. The later HMI export therefore sees the dummy address on the pin.
         if(py.Hide)
         {
            PrimitiveModule.ConfigurationBuffer[8] &= 253;
            py.AbsoluteAddress = CodeBlock.DummyShortZeroAddress;
            Xp = py.AbsoluteAddress;
         }
         else
         {
            // A visible Xp sets bit 1 and writes the wired pin's address.
            PrimitiveModule.ConfigurationBuffer[8] |= 2;
            Xp = py.AbsoluteAddress;
		 }		 
         
//PID_E
         py = GetPin("E");
         // A hidden E pin is redirected to the dummy true address and bit. This makes the State
         // node in GenerateHMINode read from the dummy address.
         if(py.Hide)
         {
            py.AbsoluteAddress = CodeBlock.DummyTrueAddress;
            py.Bit = CodeBlock.DummyTrueBit;
         }
         // E and MaskE are written after the possible redirection, so they use either the wired
         // address or the dummy one.
         E = py.AbsoluteAddress;
         MaskE = py.Bit;
   }
   /// <summary>
   /// Builds one node group whose nodes share the PLC code and block code in their HMIID and differ
   /// by PID_SUBIDS sub code. Addresses come from the pins or from offsets into the setpoint and
   /// working buffers.
   /// </summary>
   public override HMINodeGroup GenerateHMINode(PLC plc, bool page, HMI.ExportTypes type)
   {

      HMINodeGroup group = new HMINodeGroup(Name);
      HMINode.HMIID_SetPLCCode(ref (group.HMIID), plc.UniqueID);
      HMINode.HMIID_SetBlockCode(ref (group.HMIID), UniqueID);
      HMINode.HMIID_SetSubCode(ref (group.HMIID), 0);
      group.Category = HMI.Categories.PID_NODE;
      group.Syncronize = true;
      // Sampling time is twice the loop time, with a floor of 1000 ms. A 500 ms loop gives 1000
      // and an 800 ms loop gives 1600. Xp and Xwp use double this value and AutoMan uses four
      // times it.
      int samplingTime = PIDLoopMilliseconds() * PID_AI_LOOPMULTIPLIER;
      samplingTime = Math.Max(1000, samplingTime);
      
 //CentralXp, YDIG
      group.Info = "0";
      // Info becomes a two-character code: the first character is 0 when CentralXp is set, and the
      // second is 0 for a digital Y. For example, CentralXp with an analog Y gives "01".
      if(CentralXp)group.Info = "0"; else group.Info = "1";//Sostituisce YType == true
      if(YType == Pin.Types.DIGITALIO)group.Info += "0"; else group.Info += "1";//Se YDig e non YType allora su 3-finestre al egeneratore di hmi
      group.Xaml = SelriVo.Designer.XamlCreator.GetParametrizedXaml(SelriVo.Designer.XamlCreator.ObjType.PID_CLASSIC, Remark);

     HMIAnalogNode node;
     HMIDigitalNode digiOut;
     
     Pin px = GetPin("X");
       node = new HMIAnalogNode();
       HMINode.HMIID_SetPLCCode(ref (node.HMIID), plc.UniqueID);
       HMINode.HMIID_SetBlockCode(ref (node.HMIID), UniqueID);
       HMINode.HMIID_SetSubCode(ref (node.HMIID), (byte)PID_SUBIDS.CODE_X);
       node.Export = true;
       node.Name = "X";
       node.AccessRights = HMI.AccessRights.READABLE;
       node.Remark = App.Resources.GetString("STRING_BLOCK_PID_X");
       node.SamplingTime = samplingTime;
       node.Code = plc.Code;
       // The X node takes its type, units and scaling from the X pin.
       FillAnalogNode(ref node, ref px);
      CodeBlock.FillBlockAnalogNodeXaml(node, type, this);
       group.AddNode(node);
       

       Pin py = GetPin("Y");
       node = new HMIAnalogNode();
       HMINode.HMIID_SetPLCCode(ref (node.HMIID), plc.UniqueID);
       HMINode.HMIID_SetBlockCode(ref (node.HMIID), UniqueID);
       HMINode.HMIID_SetSubCode(ref (node.HMIID), (byte)PID_SUBIDS.CODE_Y);
       node.Export = true;
       node.Name = "Y";
       node.AccessRights = HMI.AccessRights.READABLE;
       node.Remark = App.Resources.GetString("STRING_BLOCK_PID_Y");
       node.Code = plc.Code;
       node.SamplingTime = samplingTime;
       FillAnalogNode(ref node, ref py);
       CodeBlock.FillBlockAnalogNodeXaml(node, type, this);
       group.AddNode(node);
       
       Pin p = GetPin("Xp");
       // This node exists only when the Xp pin is hidden. The setpoint at offset 0 then stands in
       // for it, so it is writable.
       if(p.Hide)
       {
          node = new HMIAnalogNode();
          HMINode.HMIID_SetPLCCode(ref (node.HMIID), plc.UniqueID);
          HMINode.HMIID_SetBlockCode(ref (node.HMIID), UniqueID);
          HMINode.HMIID_SetSubCode(ref (node.HMIID), (byte)PID_SUBIDS.CODE_XP);
          node.Export = true;
          node.Name = "Xp";
          node.Remark = App.Resources.GetString("STRING_BLOCK_PID_XP");
          node.Code = plc.Code;
          node.AccessRights = (HMI.AccessRights)((int)HMI.AccessRights.READABLE|(int)HMI.AccessRights.WRITABLE);
          FillAnalogNode(ref node, ref p);
          // Assigned after FillAnalogNode so the setpoint address replaces whatever the pin filled
          // in.
          node.Address = PrimitiveModule.SetpointsBufferAddress;//PID_XPZ
          node.SamplingTime = samplingTime*2;
          CodeBlock.FillBlockAnalogNodeXaml(node, type, this);
          group.AddNode(node);
       }
       
       px = GetPin("X");

       node = new HMIAnalogNode();
       HMINode.HMIID_SetPLCCode(ref (node.HMIID), plc.UniqueID);
       HMINode.HMIID_SetBlockCode(ref (node.HMIID), UniqueID);
       HMINode.HMIID_SetSubCode(ref (node.HMIID), (byte)PID_SUBIDS.CODE_XWP);
       node.Export = true;
       node.Name = "Xwp";
       node.Remark = App.Resources.GetString("STRING_BLOCK_PID_XWP");
       node.Code = plc.Code;
       node.AccessRights = HMI.AccessRights.READABLE;
       FillAnalogNode(ref node, ref px);
       // Working-buffer offset 3, matching the read-only Xwp property. It uses X's units and
       // scaling.
       node.Address = PrimitiveModule.WorkingBufferAddress + 3;//PID_PV
       node.SamplingTime = samplingTime*2;
       CodeBlock.FillBlockAnalogNodeXaml(node, type, this);
       group.AddNode(node);
       
       node = new HMIAnalogNode();
       HMINode.HMIID_SetPLCCode(ref (node.HMIID), plc.UniqueID);
       HMINode.HMIID_SetBlockCode(ref (node.HMIID), UniqueID);
       HMINode.HMIID_SetSubCode(ref (node.HMIID), (byte)PID_SUBIDS.CODE_BP);
       node.Export = true;
       node.Name = "Bp";
       node.Remark = App.Resources.GetString("STRING_BLOCK_PID_BP");
       node.Code = plc.Code;
       node.AccessRights = (HMI.AccessRights)((int)HMI.AccessRights.READABLE| (int)HMI.AccessRights.WRITABLE);
       // Bp reuses X's units and formulas, then replaces the address and limits with setpoint
       // offset 2 and a raw range of 20..32767.
       FillAnalogNode(ref node, ref px);
       node.Address = PrimitiveModule.SetpointsBufferAddress + 2;//PID_BP
       node.MinValue = 20;
       node.MaxValue = 32767;
       node.SamplingTime = samplingTime;
       CodeBlock.FillBlockAnalogNodeXaml(node, type, this);
       group.AddNode(node);
       
       node = new HMIAnalogNode();
       HMINode.HMIID_SetPLCCode(ref (node.HMIID), plc.UniqueID);
       HMINode.HMIID_SetBlockCode(ref (node.HMIID), UniqueID);
       HMINode.HMIID_SetSubCode(ref (node.HMIID), (byte)PID_SUBIDS.CODE_TI);
       node.Export = true;
       // Filled from the Ti property description rather than from a pin, unlike the other analog
       // nodes.
       node.FillFromProperty(GetProperties("Ti"));
       node.Code = plc.Code;
       node.AccessRights = (HMI.AccessRights)((int)HMI.AccessRights.READABLE| (int)HMI.AccessRights.WRITABLE);
       node.CanonicalType = Pin.Types.FLOAT;
       node.Address = PrimitiveModule.SetpointsBufferAddress + 4;//PID_TI
       node.SamplingTime = samplingTime;
       CodeBlock.FillBlockAnalogNodeXaml(node, type, this);
       group.AddNode(node);
     
       px = GetPin("X");

       node = new HMIAnalogNode();
       HMINode.HMIID_SetPLCCode(ref (node.HMIID), plc.UniqueID);
       HMINode.HMIID_SetBlockCode(ref (node.HMIID), UniqueID);
       HMINode.HMIID_SetSubCode(ref (node.HMIID), (byte)PID_SUBIDS.CODE_I);
       // The integral node is built but not exported, and it gets no Xaml, unlike the other analog
       // nodes.
       node.Export = false;
       node.Name = "I";
       node.Remark = App.Resources.GetString("STRING_BLOCK_PID_INTEGRAL");
       node.Code = plc.Code;
       node.AccessRights = (HMI.AccessRights)((int)HMI.AccessRights.READABLE| (int)HMI.AccessRights.WRITABLE);
       node.Type = Pin.Types.INTEGER32;
       node.CanonicalType = Pin.Types.FLOAT;
       node.EU = px.EU;
       // Shown in X's units and formulas over a raw range of ±600000.
       node.MinValue = -600000;
       node.MaxValue = 600000;
       node.Formula = px.Formula;
       node.InvFormula = px.InvFormula;
       node.Digits = 1;
       node.Deadband = 0;
       node.Address = PrimitiveModule.WorkingBufferAddress + 5;//PID_I
       node.SamplingTime = samplingTime;
       group.AddNode(node);
       
       py = GetPin("Y");
       node = new HMIAnalogNode();
       HMINode.HMIID_SetPLCCode(ref (node.HMIID), plc.UniqueID);
       HMINode.HMIID_SetBlockCode(ref (node.HMIID), UniqueID);
       HMINode.HMIID_SetSubCode(ref (node.HMIID), (byte)PID_SUBIDS.CODE_YMIN);
       node.Export = true;
       node.Name = "Ymin";
       node.Remark = App.Resources.GetString("STRING_BLOCK_PID_YMIN");
       node.Code = plc.Code;
       node.AccessRights = (HMI.AccessRights)((int)HMI.AccessRights.READABLE| (int)HMI.AccessRights.WRITABLE);
       // Ymin, Ymax and Yman use the fixed percent scaling from the Y pin setup instead of reading
       // the Y pin.
       node.Type = Pin.Types.ANALOGIO;
       node.CanonicalType = Pin.Types.FLOAT;
       node.EU = "%";
       node.MinValue = 0;
       node.MaxValue = 65535;
       node.Formula = "Me/655.35";
       node.InvFormula = "Me*655.35";
       node.Digits = 1;
       node.Deadband = 0;
       node.Address = PrimitiveModule.SetpointsBufferAddress + 6;//Ymin
       node.SamplingTime = samplingTime;
       CodeBlock.FillBlockAnalogNodeXaml(node, type, this);
       group.AddNode(node);
       
       node = new HMIAnalogNode();
       HMINode.HMIID_SetPLCCode(ref (node.HMIID), plc.UniqueID);
       HMINode.HMIID_SetBlockCode(ref (node.HMIID), UniqueID);
       HMINode.HMIID_SetSubCode(ref (node.HMIID), (byte)PID_SUBIDS.CODE_YMAX);
       node.Export = true;
       node.Name = "Ymax";
       node.Remark = App.Resources.GetString("STRING_BLOCK_PID_YMAX");
       node.Code = plc.Code;
       node.AccessRights = (HMI.AccessRights)((int)HMI.AccessRights.READABLE| (int)HMI.AccessRights.WRITABLE);
       node.Type = Pin.Types.ANALOGIO;
       node.CanonicalType = Pin.Types.FLOAT;
       node.EU = "%";
       node.MinValue = 0;
       node.MaxValue = 65535;
       node.Formula = "Me/655.35";
       node.InvFormula = "Me*655.35";
       node.Digits = 1;
       node.Deadband = 0;
       node.Address = PrimitiveModule.SetpointsBufferAddress + 8;//Ymax
       node.SamplingTime = samplingTime;
       CodeBlock.FillBlockAnalogNodeXaml(node, type, this);
       group.AddNode(node);
      
       node = new HMIAnalogNode();
       HMINode.HMIID_SetPLCCode(ref (node.HMIID), plc.UniqueID);
       HMINode.HMIID_SetBlockCode(ref (node.HMIID), UniqueID);
       HMINode.HMIID_SetSubCode(ref (node.HMIID), (byte)PID_SUBIDS.CODE_YMAN);
       node.Export = true;
       node.Name = "Yman";
       node.Remark = App.Resources.GetString("STRING_BLOCK_PID_YMAN");
       node.Code = plc.Code;
       node.AccessRights = (HMI.AccessRights)((int)HMI.AccessRights.READABLE| (int)HMI.AccessRights.WRITABLE);
       node.Type = Pin.Types.ANALOGIO;
       node.CanonicalType = Pin.Types.FLOAT;
       node.EU = "%";
       node.MinValue = 0;
       node.MaxValue = 65535;
       node.Formula = "Me/655.35";
       node.InvFormula = "Me*655.35";
       node.Digits = 1;
       node.Deadband = 0;
       node.Address = PrimitiveModule.SetpointsBufferAddress + 10;//Yman
       node.SamplingTime = samplingTime;;
       CodeBlock.FillBlockAnalogNodeXaml(node, type, this);
       group.AddNode(node);
       
       digiOut = new HMIDigitalNode();
       HMINode.HMIID_SetPLCCode(ref (digiOut.HMIID), plc.UniqueID);
       HMINode.HMIID_SetBlockCode(ref (digiOut.HMIID), UniqueID);
       HMINode.HMIID_SetSubCode(ref (digiOut.HMIID), (byte)PID_SUBIDS.CODE_AM);
       digiOut.Export = true;
       digiOut.Name = "AutoMan";
       digiOut.Remark = App.Resources.GetString("STRING_BLOCK_PID_AUTOSTATE");
       digiOut.Code = plc.Code;
       digiOut.AccessRights = (HMI.AccessRights)((int)HMI.AccessRights.READABLE| (int)HMI.AccessRights.WRITABLE);
       digiOut.Type = Pin.Types.DIGITAL_INPUT;
       digiOut.CanonicalType = Pin.Types.DIGITAL_OUTPUT;
       digiOut.ZeroText = "MAN";
       digiOut.OneText = "AUTO";
       // Setpoint byte 12 bit 0 is the same bit as the Auto property, but here it is writable.
       digiOut.Address = PrimitiveModule.SetpointsBufferAddress + 12;       //AM
       digiOut.Bit = 0;
       digiOut.SamplingTime = samplingTime * 4;
       CodeBlock.FillBlockDigitalNodeXaml(digiOut, type, this);
       group.AddNode(digiOut);
                   
       Pin pe = GetPin("E");

       digiOut = new HMIDigitalNode();
       HMINode.HMIID_SetPLCCode(ref (digiOut.HMIID), plc.UniqueID);
       HMINode.HMIID_SetBlockCode(ref (digiOut.HMIID), UniqueID);
       HMINode.HMIID_SetSubCode(ref (digiOut.HMIID), (byte)PID_SUBIDS.CODE_E);
       digiOut.Export = true;
       digiOut.Name = "State";
       digiOut.Remark = App.Resources.GetString("STRING_BLOCK_PID_STATE");
       digiOut.Code = plc.Code;
       digiOut.AccessRights = HMI.AccessRights.READABLE;
       digiOut.Type = Pin.Types.DIGITAL_INPUT;
       digiOut.CanonicalType = Pin.Types.DIGITAL_OUTPUT;
       digiOut.ZeroText = "Disable";
       digiOut.OneText = "Enable";
       // Reads the E pin's current address and bit. After AnalyzePinAndFillCfgBuffer, a hidden E
       // points at the dummy true location.
       digiOut.Address = pe.AbsoluteAddress;
       digiOut.Bit = pe.Bit;
       digiOut.SamplingTime = samplingTime;
       CodeBlock.FillBlockDigitalNodeXaml(digiOut, type, this);
       group.AddNode(digiOut);
       
       Pin pinv = GetPin("Inv");

       digiOut = new HMIDigitalNode();
       HMINode.HMIID_SetPLCCode(ref (digiOut.HMIID), plc.UniqueID);
       HMINode.HMIID_SetBlockCode(ref (digiOut.HMIID), UniqueID);
       HMINode.HMIID_SetSubCode(ref (digiOut.HMIID), (byte)PID_SUBIDS.CODE_INV);
       digiOut.Export = true;
       digiOut.Name = "Inv";
       digiOut.Remark = App.Resources.GetString("STRING_BLOCK_PID_INV");
       digiOut.Code = plc.Code;
       digiOut.AccessRights = HMI.AccessRights.READABLE;
       digiOut.Type = Pin.Types.DIGITAL_INPUT;
       digiOut.CanonicalType = Pin.Types.DIGITAL_OUTPUT;
       digiOut.ZeroText = "Direct";
       digiOut.OneText = "Inverse";
       digiOut.Address = pinv.AbsoluteAddress;
       digiOut.Bit = pinv.Bit;
       digiOut.SamplingTime = samplingTime;
       CodeBlock.FillBlockDigitalNodeXaml(digiOut, type, this);
       group.AddNode(digiOut);

       group.Remark = Remark;
       // The group shows its Remark when one is set, and otherwise its Name.
       if(group.Remark == "") group.SetDisplayString(group.Name, page); else group.SetDisplayString(group.Remark, page);
       foreach(HMINode nd in group.Nodes)
       {
       string snum = nd.GetStandardDisplayString();
          nd.DisplayString = nd.Name;
          // StartData1 is 40 on a page and 20 otherwise, minus the length of the node's standard
          // display string. A 6-character string on a page gives 34.
          if(page) nd.StartData1 = 40 - snum.Length; else nd.StartData1 = 20 - snum.Length;
       }
       return group;
   }
   
   
   /// <summary>
   /// Copies the X pin's data onto Xp and onto each pin that Xp enumerates.
   /// </summary>
   public override void FillPinsbyHMI()
   {
      Pin px = GetPin("X");      
      Pin p = GetPin("Xp");
      SketchBlock.FillPinByPin(p, px);
      foreach(Pin pin in p)
      {
         SketchBlock.FillPinByPin(pin, px);
         // A pin owned by another block makes that block refresh its own pins too, so the update
         // spreads along the connections.
         if(pin.Parent != this)
         pin.Parent.FillPinsbyHMI();
      }
   }
}
}
