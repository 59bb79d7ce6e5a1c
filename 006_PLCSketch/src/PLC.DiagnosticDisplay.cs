/*
 * Builds a PLC's diagnostic page for an HMI panel tree by filling the passed GroupNode with
 * VariablesNode entries. Each entry holds PanelVariables that point at addresses in the controller
 * selected by Code. Every entry gets its ID from the same three calls, which stamp this PLC's
 * UniqueID, a block code naming the entry, and a sub code of 0. The group receives, in order,
 * three version rows, an upload bitmask, the diagnostic value, and the run, reset and system alarm
 * bits. Last comes a "Diagnostic Bit" subgroup with one bit entry per flag found at
 * DIAGNOSTIC_ADDRESS, +1 and +2. Most single-bit and diagnostic entries set StartData from the
 * length of the type's standard display string, so that the string ends at position 24.
 */
using System;
using System.Collections;
using System.Data;
using System.Collections.Generic;

using RalroVio;
using LorleLor;

namespace PLCSketch
{
	public partial class PLC: ICloneable, IComparable {

            /// <summary>
            /// Appends entries to group in a fixed order, one section per entry, and leaves group
            /// holding them. The group must already exist: AddNode is called on it as soon as the
            /// first version row is built, so a null group throws a NullReferenceException at that
            /// first call. The whole method runs without branches, so every call adds the same set
            /// of entries. Only the addresses, bits, Code and UniqueID come from this PLC.
            /// </summary>
            public virtual  void GenerateDiagnosticNodeforDisplay(ref GroupNode  group)
            {
             // Reused by each section to hold the standard display string for its variable's type.
             // It is read only to compute StartData, right after the type is set.
             string s;
             // vN is reassigned to a new VariablesNode at the start of every section. A section's
             // property assignments must therefore stay after its own new, or they would land on
             // the previous entry.
             VariablesNode vN=new VariablesNode();              

              // pv serves the single-variable entries from the diagnostic value onward. pV1 to pV3
              // serve the three-part version rows and are recreated for each of those rows.
              PanelVariable pv;
              PanelVariable pV1=new PanelVariable();
              PanelVariable pV2=new PanelVariable();
              PanelVariable pV3=new PanelVariable();

              // Insertion order fixes the display order of the three parts: major, minor,
              // revision.
              vN.Variables.Add(pV1);
              vN.Variables.Add(pV2);
              vN.Variables.Add(pV3);
              // The version rows use the ITEMLIST view. Their String is the fixed row label, and
              // no Name is set on them.
              vN.DisplayViewType=BaseNode.DisplayViewTypes.ITEMLIST;
              vN.String="OS  Ver: . .";
              // The three Panel_Set calls write into vN.ID through ref, so they must run on the
              // entry's own ID field. All entries in this method use sub code 0, which leaves the
              // block code as what separates one entry of this PLC from another.
              BaseNode.Panel_SetPLCCode(ref vN.ID,UniqueID);
              BaseNode.Panel_SetBlockCode(ref vN.ID,(int)HMI.BlockCodeType.BLOCKCODE_BASIC_INFO_OS_VERSION_1);
              BaseNode.Panel_SetSubCode(ref vN.ID,0);

              // The three parts are read from separate addresses on the controller named by Code.
              pV1.Address=(int)MultiClassSketch.MultiClassSketch60.ADDRESS_VERSION_OS_MAJOR;
              pV2.Address=(int)MultiClassSketch.MultiClassSketch60.ADDRESS_VERSION_OS_MINOR;
              pV3.Address=(int)MultiClassSketch.MultiClassSketch60.ADDRESS_VERSION_OS_REVISION; 
              pV1.Code=pV2.Code=pV3.Code=Code;
              // Len 1 with Bit 0 makes each part a whole single-length value rather than one bit.
              // The parts are read-only, since the panel shows versions but never writes them.
              pV1.Len=pV2.Len=pV3.Len=1;
              pV1.Bit=pV2.Bit=pV3.Bit=0;  
              pV1.AccessRights=pV2.AccessRights=pV3.AccessRights=HMI.AccessRights.READABLE;
              // Each part is shown as an unsigned 8-bit value in decimal base.
              pV1.Type=pV2.Type=pV3.Type=RalroVio.Controls.Pin.Types.UINT_8;
              pV1.Base=pV2.Base=pV3.Base=(byte)RalroVio.Controls.Pin.Bases.DEC;
              // Major and minor are limited to 0..9, which is a single decimal digit each. The OS
              // revision may reach 255, the full UINT_8 range. StartData 9, 11 and 13 place the
              // three parts two positions apart along the row.
              pV1.MinValue=0;pV1.MaxValue=9;pV1.StartData=9;
              pV2.MinValue=0;pV2.MaxValue=9;pV2.StartData=11;
              pV3.MinValue=0;pV3.MaxValue=255;pV3.StartData=13;
              // Binary format and right alignment are set alike on all three parts of every
              // version row.
              pV1.BinaryFormat=pV2.BinaryFormat=pV3.BinaryFormat=true;
              pV1.RightAlign=pV2.RightAlign=pV3.RightAlign=true;
              // The entry is handed to the group only after its variables and ID are filled in.
              group.AddNode(vN);


              // The sketch version row repeats the OS row except for the revision part, which is
              // wider.
              vN=new VariablesNode();              
              pV1=new PanelVariable();
              pV2=new PanelVariable();
              pV3=new PanelVariable();

              vN.Variables.Add(pV1);
              vN.Variables.Add(pV2);
              vN.Variables.Add(pV3);
              vN.DisplayViewType=BaseNode.DisplayViewTypes.ITEMLIST;
              vN.String="Ske Ver: . .";
              BaseNode.Panel_SetPLCCode(ref vN.ID,UniqueID);
              BaseNode.Panel_SetBlockCode(ref vN.ID,(int)HMI.BlockCodeType.BLOCKCODE_BASIC_INFO_SKETCH_VERSION_1);
              BaseNode.Panel_SetSubCode(ref vN.ID,0);

              // The Modulo Sketch version follows the program version in the versions buffer.
              pV1.Address=(int)MultiClassSketch.MultiClassSketch60.ADDRESS_VERSION_SKETCH_MAJOR;
              // Minor and revision addresses come from the same MultiClassSketch60 address set as
              // the major part.
              pV2.Address=(int)MultiClassSketch.MultiClassSketch60.ADDRESS_VERSION_SKETCH_MINOR;
              pV3.Address=(int)MultiClassSketch.MultiClassSketch60.ADDRESS_VERSION_SKETCH_REVISION;
              pV1.Code=pV2.Code=pV3.Code=Code;
              // Here the revision is Len 2 and is paired with UINT_16 and MaxValue 65535 further
              // down. Length, type and range describe the same field and need to change together.
              pV1.Len=pV2.Len=1;pV3.Len=2;
              pV1.Bit=pV2.Bit=pV3.Bit=0;  
              pV1.AccessRights=pV2.AccessRights=pV3.AccessRights=HMI.AccessRights.READABLE;
              // Major and minor stay UINT_8 with range 0..9, as in the OS row.
              pV1.Type=pV2.Type=RalroVio.Controls.Pin.Types.UINT_8;
              pV3.Type=RalroVio.Controls.Pin.Types.UINT_16;
              pV1.Base=pV2.Base=pV3.Base=(byte)RalroVio.Controls.Pin.Bases.DEC;
              pV1.MinValue=0;pV1.MaxValue=9;pV1.StartData=9;
              pV2.MinValue=0;pV2.MaxValue=9;pV2.StartData=11;
              // 65535 is the largest UINT_16, so the revision range covers every value the
              // two-long field can hold.
              pV3.MinValue=0;pV3.MaxValue=65535;pV3.StartData=13;
              pV1.BinaryFormat=pV2.BinaryFormat=pV3.BinaryFormat=true;
              pV1.RightAlign=pV2.RightAlign=pV3.RightAlign=true;
              // Added as the second version row, after the OS row.
              group.AddNode(vN);


              // The program version row has the same layout as the sketch row: two one-digit parts
              // and a two-long UINT_16 revision.
              vN=new VariablesNode();              
              pV1=new PanelVariable();
              pV2=new PanelVariable();
              pV3=new PanelVariable();

              vN.Variables.Add(pV1);
              vN.Variables.Add(pV2);
              vN.Variables.Add(pV3);
              vN.DisplayViewType=BaseNode.DisplayViewTypes.ITEMLIST;
              vN.String="Prg Ver: . .";
              BaseNode.Panel_SetPLCCode(ref vN.ID,UniqueID);
              BaseNode.Panel_SetBlockCode(ref vN.ID,(int)HMI.BlockCodeType.BLOCKCODE_BASIC_INFO_PROGRAM_VERSION_1);
              BaseNode.Panel_SetSubCode(ref vN.ID,0);

              // Program version addresses come from the same address set as the OS and sketch
              // parts.
              pV1.Address=(int)MultiClassSketch.MultiClassSketch60.ADDRESS_VERSION_PROGRAMS_MAJOR;
              pV2.Address=(int)MultiClassSketch.MultiClassSketch60.ADDRESS_VERSION_PROGRAMS_MINOR;
              pV3.Address=(int)MultiClassSketch.MultiClassSketch60.ADDRESS_VERSION_PROGRAMS_REVISION;
              pV1.Code=pV2.Code=pV3.Code=Code;
              // Same length split as the sketch row, 1, 1 and 2.
              pV1.Len=pV2.Len=1;pV3.Len=2;
              pV1.Bit=pV2.Bit=pV3.Bit=0;  
              pV1.AccessRights=pV2.AccessRights=pV3.AccessRights=HMI.AccessRights.READABLE;
              pV1.Type=pV2.Type=RalroVio.Controls.Pin.Types.UINT_8;
              pV3.Type=RalroVio.Controls.Pin.Types.UINT_16;
              pV1.Base=pV2.Base=pV3.Base=(byte)RalroVio.Controls.Pin.Bases.DEC;
              pV1.MinValue=0;pV1.MaxValue=9;pV1.StartData=9;
              pV2.MinValue=0;pV2.MaxValue=9;pV2.StartData=11;
              // The revision range again matches UINT_16, 0..65535, with StartData 13 as in the
              // other two rows.
              pV3.MinValue=0;pV3.MaxValue=65535;pV3.StartData=13;
              pV1.BinaryFormat=pV2.BinaryFormat=pV3.BinaryFormat=true;
              pV1.RightAlign=pV2.RightAlign=pV3.RightAlign=true;
              // Third and last version row, added before the upload entry.
              group.AddNode(vN);

              //Aggiorna upload
             vN=new VariablesNode();              
             // The upload row carries a single variable instead of three parts.
             pV1=new PanelVariable();

             // The upload variable is the only one in its entry.
             vN.Variables.Add(pV1);
             vN.DisplayViewType=BaseNode.DisplayViewTypes.ITEMLIST;
             vN.String="Upload:";
             BaseNode.Panel_SetPLCCode(ref vN.ID,UniqueID);
             BaseNode.Panel_SetBlockCode(ref vN.ID,(int)HMI.BlockCodeType.BLOCKCODE_BASIC_INFO_UPLOAD_COMMANDS);
             BaseNode.Panel_SetSubCode(ref vN.ID,0);

              // This variable reads the upload command address as a bitmask: EUCode and Type are
              // both set to BITMASK. It is given StartData 8 and Len 6 directly instead of the
              // 24-minus-length formula.
              pV1.Address=(int)MultiClassSketch.MultiClassSketch60.ADDRESS_COMMAND_UPLOAD;
              pV1.EUCode=(byte)RalroVio.Controls.PlotGraphPinCollection.CustomEUCode.BITMASK;
              pV1.Type=RalroVio.Controls.Pin.Types.BITMASK;
              pV1.StartData=8;pV1.Len=6; 

              group.AddNode(vN);
             //Dati di diagnostica
               vN=new VariablesNode();              
               // The diagnostic entry exposes the whole diagnostic value in one variable.
               pv=new PanelVariable ();
               vN.Variables.Add(pv);
               // Access level 0 is set on this entry and on every single-variable entry that
               // follows.
               vN.AccessLevel=0;
               vN.AccessLevel=0;
               pv.Code=this.Code;
               // Reads from DIAGNOSTIC_ADDRESS with Len 3. That span lines up with the bit entries
               // further down, which read from offsets 0, 1 and 2 of the same address.
               pv.Address=this.DIAGNOSTIC_ADDRESS;
               pv.Type=RalroVio.Controls.Pin.Types.BINARY;
               pv.EU="";
               // The range is taken from Pin's per-type MinValues and MaxValues tables, indexed by
               // the BINARY type cast to int. A different Type here would need a matching index.
               pv.MinValue=RalroVio.Controls.Pin.MinValues[(int)RalroVio.Controls.Pin.Types.BINARY];
               pv.MaxValue=RalroVio.Controls.Pin.MaxValues[(int)RalroVio.Controls.Pin.Types.BINARY];
               pv.BinaryFormat=true;
               // Shown as binary-format data in hex base, right-aligned, with no engineering unit,
               // formula or decimal digits.
               pv.Base=(byte)RalroVio.Controls.Pin.Bases.HEX;
               pv.Formula="";
               pv.RightAlign=true;
               pv.Digits=0;
               pv.Len=3;
               // ModifyByReset is set on this entry, on System Alarm and on every diagnostic bit,
               // but not on the Programs and Reset entries.
               pv.ModifyByReset=true;
               pv.AccessRights=HMI.AccessRights.READABLE;

              // The name is fixed, while the help text comes from the application resources under
              // the given key. This is the only entry in the method marked for export.
              vN.Name="Diagnostic";
              vN.Remark=App.Resources.GetString("STRING_HMIHELP_DIAGNOSTIC");
              vN.Export=true;

              //Calcolare il numero di caratteri prossimo allo 00
              s=pv.GetStandardEUDisplayString(pv.Type);
              // Type must already be set, because the display string depends on it. A worked
              // example: a 6-character string gives StartData 24 − 6 = 18, so the text fills
              // positions 18 to 23. The result stays non-negative only while the string is at most
              // 24 characters long.
              pv.StartData = 24 - s.Length;  
              
              // The ID uses the diagnostics block code. The bit entries below each use their own
              // flag block code instead.
              BaseNode.Panel_SetPLCCode(ref vN.ID,UniqueID);
              BaseNode.Panel_SetBlockCode(ref vN.ID,(int)HMI.BlockCodeType.BLOCKCODE_DIAGNOSTICS);
              BaseNode.Panel_SetSubCode(ref vN.ID,0);
               
              group.AddNode(vN);
             //Esegui PLC Programs
             vN=new VariablesNode();              
             // The Programs entry is one writable BIT at PROGRAM_START_ADDRESS, using the bit
             // index PROGRAM_START_BIT. It shows RUN when the bit is 1 and STOP when it is 0, so
             // the panel can both show and switch program execution.
             pv=new PanelVariable ();
             vN.Variables.Add(pv);
             vN.AccessLevel=0;
             vN.AccessLevel=0;
             BaseNode.Panel_SetPLCCode(ref vN.ID,UniqueID);
              BaseNode.Panel_SetBlockCode(ref vN.ID,(int)HMI.BlockCodeType.BLOCKCODE_RUN_PROGRAMS);
              BaseNode.Panel_SetSubCode(ref vN.ID,0);
             pv.Code=this.Code;
             pv.Address=this.PROGRAM_START_ADDRESS;
             pv.Len=1;
             pv.Bit=this.PROGRAM_START_BIT;
             pv.OneText="RUN";
             pv.ZeroText="STOP";
             pv.AccessRights=HMI.AccessRights.WRITEABLE;
             pv.Type=RalroVio.Controls.Pin.Types.BIT;
              
              vN.Name="Programs";
              // Added to the top-level group, like the diagnostic entry. Its Remark comes from
              // resources and its String repeats the name.
              group.AddNode(vN);
              vN.Remark=App.Resources.GetString("STRING_HMIHELP_RUNPROGRAMS");
              vN.String="Programs";
              //Calcolare il numero di caratteri prossimo allo 00
              s=pv.GetStandardEUDisplayString(pv.Type);
              // Same right-edge rule as the diagnostic entry, now applied to the BIT display
              // string.
              pv.StartData = 24 - s.Length;  
              

              //Esegui reset
             vN=new VariablesNode();              
             // The Reset entry is bit 1 of COMMAND_ADDRESS, given as a literal rather than a named
             // bit constant. Its ZeroText is empty, so nothing is shown while the bit is clear and
             // RESET appears only when it is set.
             pv=new PanelVariable ();
             vN.Variables.Add(pv);
             vN.AccessLevel=0;
             vN.AccessLevel=0;
             BaseNode.Panel_SetPLCCode(ref vN.ID,UniqueID);
              BaseNode.Panel_SetBlockCode(ref vN.ID,(int)HMI.BlockCodeType.BLOCKCODE_RESET);
              BaseNode.Panel_SetSubCode(ref vN.ID,0);
             pv.Code=this.Code;
             pv.Address=COMMAND_ADDRESS;
             pv.Len=1;
             pv.Bit=1;
             pv.OneText="RESET";
             pv.ZeroText="";
             pv.AccessRights=HMI.AccessRights.WRITEABLE;
             pv.Type=RalroVio.Controls.Pin.Types.BIT;
              
              vN.Name="Reset";
              // Reset goes into the top-level group, with help text taken from resources.
              group.AddNode(vN);
              vN.Remark=App.Resources.GetString("STRING_HMIHELP_RESET");
              vN.String="Reset";
              //Calcolare il numero di caratteri prossimo allo 00
              s=pv.GetStandardEUDisplayString(pv.Type);
              pv.StartData = 24 - s.Length;  
              

             // The System Alarm entry reads the bit GENERALALARM_BIT at GENERALALARM_ADDRESS,
             // shows ALARM when it is set, and is writable.
             vN=new VariablesNode();              
             pv=new PanelVariable ();
             vN.Variables.Add(pv);
             vN.AccessLevel=0;
             vN.AccessLevel=0;
             BaseNode.Panel_SetPLCCode(ref vN.ID,UniqueID);
              BaseNode.Panel_SetBlockCode(ref vN.ID,(int)HMI.BlockCodeType.BLOCKCODE_SYSTEM_ALARM);
              BaseNode.Panel_SetSubCode(ref vN.ID,0);
             pv.Code=this.Code;
             pv.Address=this.GENERALALARM_ADDRESS;
             pv.Len=1;
             pv.Bit=GENERALALARM_BIT;
             pv.OneText="ALARM";
             pv.ZeroText="";
             pv.AccessRights=HMI.AccessRights.WRITEABLE;
             pv.Type=RalroVio.Controls.Pin.Types.BIT;
              
              vN.Name="System Alarm";
              // Unlike Programs and Reset, this bit is flagged ModifyByReset. Its Remark and
              // String are literal text rather than resource strings.
              pv.ModifyByReset=true;
              group.AddNode(vN);
              vN.Remark="System Alarm";
              vN.String="System Alarm";
              //Calcolare il numero di caratteri prossimo allo 00
              s=pv.GetStandardEUDisplayString(pv.Type);
              pv.StartData = 24 - s.Length;  

              // The subgroup is attached to group before it is filled. All following bit entries
              // are added to the subgroup, not to group.
              GroupNode subgroup=new GroupNode("Diagnostic Bit");
              group.AddNode(subgroup);

              // First diagnostic flag: bit 0 at DIAGNOSTIC_ADDRESS+2, labelled COM1 RX, showing
              // ERROR when set.
              vN=new VariablesNode();              
              pv=new PanelVariable ();
              vN.Variables.Add(pv);
              vN.AccessLevel=0;
              vN.AccessLevel=0;
              BaseNode.Panel_SetPLCCode(ref vN.ID,UniqueID);
              BaseNode.Panel_SetBlockCode(ref vN.ID,(int)HMI.BlockCodeType.BLOCKCODE_DIAGNOSTIC_COM1_RX_FLAG);
              BaseNode.Panel_SetSubCode(ref vN.ID,0);
              pv.Code=this.Code;
              // Offset +2 holds eight flags, bits 0 to 7, covering serial, SPI, configuration and
              // task checks. Each flag is a one-long BIT.
              pv.Address=this.DIAGNOSTIC_ADDRESS+2;
              pv.Len=1;
              pv.Bit=0;
              pv.OneText="ERROR";
              pv.ZeroText="";
              // Like every flag in the subgroup, this bit is writable and marked ModifyByReset.
              pv.AccessRights=HMI.AccessRights.WRITEABLE;
              pv.Type=RalroVio.Controls.Pin.Types.BIT;
              
              vN.Name="COM1 RX";
              pv.ModifyByReset=true;
              subgroup.AddNode(vN);
              // For subgroup entries, Remark and String are both copied from Name, so they must be
              // set after it.
              vN.Remark=vN.Name;
              vN.String=vN.Name;
              //Calcolare il numero di caratteri prossimo allo 00
              s=pv.GetStandardEUDisplayString(pv.Type);
              pv.StartData = 24 - s.Length;  
              

              // Bit 1 at DIAGNOSTIC_ADDRESS+2, labelled COM2 RX, showing ERROR when set.
              vN=new VariablesNode();              
              pv=new PanelVariable ();
              vN.Variables.Add(pv);
              vN.AccessLevel=0;
              vN.AccessLevel=0;
              BaseNode.Panel_SetPLCCode(ref vN.ID,UniqueID);
              BaseNode.Panel_SetBlockCode(ref vN.ID,(int)HMI.BlockCodeType.BLOCKCODE_DIAGNOSTIC_COM2_RX_FLAG);
              BaseNode.Panel_SetSubCode(ref vN.ID,0);
              pv.Code=this.Code;
              pv.Address=this.DIAGNOSTIC_ADDRESS+2;
              pv.Len=1;
              pv.Bit=1;
              pv.OneText="ERROR";
              pv.ZeroText="";
              pv.AccessRights=HMI.AccessRights.WRITEABLE;
              pv.Type=RalroVio.Controls.Pin.Types.BIT;
              
              vN.Name="COM2 RX";
              pv.ModifyByReset=true;
              subgroup.AddNode(vN);
              vN.Remark=vN.Name;
              vN.String=vN.Name;
              //Calcolare il numero di caratteri prossimo allo 00
              s=pv.GetStandardEUDisplayString(pv.Type);
              pv.StartData = 24 - s.Length;  
              
              // Bit 2 at DIAGNOSTIC_ADDRESS+2, the SPI flag.
              vN=new VariablesNode();
              pv=new PanelVariable ();
              vN.Variables.Add(pv);
              vN.AccessLevel=0;
              vN.AccessLevel=0;
              BaseNode.Panel_SetPLCCode(ref vN.ID,UniqueID);
              BaseNode.Panel_SetBlockCode(ref vN.ID,(int)HMI.BlockCodeType.BLOCKCODE_DIAGNOSTIC_SPI_RX_FLAG);
              BaseNode.Panel_SetSubCode(ref vN.ID,0);
              pv.Code=this.Code;
              pv.Address=this.DIAGNOSTIC_ADDRESS+2;
              pv.Len=1;
              pv.Bit=2;
              pv.OneText="ERROR";
              pv.ZeroText="";
              pv.AccessRights=HMI.AccessRights.WRITEABLE;
              pv.Type=RalroVio.Controls.Pin.Types.BIT;
              
              vN.Name="SPI";
              pv.ModifyByReset=true;
              subgroup.AddNode(vN);
              vN.Remark=vN.Name;
              vN.String=vN.Name;
              //Calcolare il numero di caratteri prossimo allo 00
              s=pv.GetStandardEUDisplayString(pv.Type);
              pv.StartData = 24 - s.Length;

              // Bit 3 at DIAGNOSTIC_ADDRESS+2. From here through bit 7 the set state reads CORRUPT
              // instead of ERROR.
              vN=new VariablesNode();
              pv=new PanelVariable ();
              vN.Variables.Add(pv);
              vN.AccessLevel=0;
              vN.AccessLevel=0;
              BaseNode.Panel_SetPLCCode(ref vN.ID,UniqueID);
              BaseNode.Panel_SetBlockCode(ref vN.ID,(int)HMI.BlockCodeType.BLOCKCODE_DIAGNOSTIC_PLC_CONFIG_FLAG);
              BaseNode.Panel_SetSubCode(ref vN.ID,0);
              pv.Code=this.Code;
              pv.Address=this.DIAGNOSTIC_ADDRESS+2;
              pv.Len=1;
              pv.Bit=3;
              pv.OneText="CORRUPT";
              pv.ZeroText="";
              pv.AccessRights=HMI.AccessRights.WRITEABLE;
              pv.Type=RalroVio.Controls.Pin.Types.BIT;
              
              vN.Name="PLC Config";
              pv.ModifyByReset=true;
              subgroup.AddNode(vN);
              vN.Remark=vN.Name;
              vN.String=vN.Name;
              //Calcolare il numero di caratteri prossimo allo 00
              s=pv.GetStandardEUDisplayString(pv.Type);
              pv.StartData = 24 - s.Length;   
              

              // Bit 4 at DIAGNOSTIC_ADDRESS+2, the Exec Config flag, showing CORRUPT when set.
              vN=new VariablesNode();
              pv=new PanelVariable ();
              vN.Variables.Add(pv);
              vN.AccessLevel=0;
              vN.AccessLevel=0;
              BaseNode.Panel_SetPLCCode(ref vN.ID,UniqueID);
              BaseNode.Panel_SetBlockCode(ref vN.ID,(int)HMI.BlockCodeType.BLOCKCODE_DIAGNOSTIC_EXEC_CONFIG_FLAG);
              BaseNode.Panel_SetSubCode(ref vN.ID,0);
              pv.Code=this.Code;
              pv.Address=this.DIAGNOSTIC_ADDRESS+2;
              pv.Len=1;
              pv.Bit=4;
              pv.OneText="CORRUPT";
              pv.ZeroText="";
              pv.AccessRights=HMI.AccessRights.WRITEABLE;
              pv.Type=RalroVio.Controls.Pin.Types.BIT;
              
              vN.Name="Exec Config";
              pv.ModifyByReset=true;
              subgroup.AddNode(vN);
              vN.Remark=vN.Name;
              vN.String=vN.Name;
              //Calcolare il numero di caratteri prossimo allo 00
              s=pv.GetStandardEUDisplayString(pv.Type);
              pv.StartData = 24 - s.Length;   
              
              

              // Bit 5 at DIAGNOSTIC_ADDRESS+2, the Task List flag.
              vN=new VariablesNode();
              pv=new PanelVariable ();
              vN.Variables.Add(pv);
              vN.AccessLevel=0;
              vN.AccessLevel=0;
              BaseNode.Panel_SetPLCCode(ref vN.ID,UniqueID);
              BaseNode.Panel_SetBlockCode(ref vN.ID,(int)HMI.BlockCodeType.BLOCKCODE_DIAGNOSTIC_TASK_LIST_FLAG);
              BaseNode.Panel_SetSubCode(ref vN.ID,0);
              pv.Code=this.Code;
              pv.Address=this.DIAGNOSTIC_ADDRESS+2;
              pv.Len=1;
              pv.Bit=5;
              pv.OneText="CORRUPT";
              pv.ZeroText="";
              pv.AccessRights=HMI.AccessRights.WRITEABLE;
              pv.Type=RalroVio.Controls.Pin.Types.BIT;
              
              vN.Name="Task List";
              pv.ModifyByReset=true;
              subgroup.AddNode(vN);
              vN.Remark=vN.Name;
              vN.String=vN.Name;
              //Calcolare il numero di caratteri prossimo allo 00
              s=pv.GetStandardEUDisplayString(pv.Type);
              pv.StartData = 24 - s.Length;   

              // Bit 6 at DIAGNOSTIC_ADDRESS+2, the Task Types flag.
              vN=new VariablesNode();
              pv=new PanelVariable ();
              vN.Variables.Add(pv);
              vN.AccessLevel=0;
              vN.AccessLevel=0;
              BaseNode.Panel_SetPLCCode(ref vN.ID,UniqueID);
              BaseNode.Panel_SetBlockCode(ref vN.ID,(int)HMI.BlockCodeType.BLOCKCODE_DIAGNOSTIC_TASK_TYPES_FLAG);
              BaseNode.Panel_SetSubCode(ref vN.ID,0);
              pv.Code=this.Code;
              pv.Address=this.DIAGNOSTIC_ADDRESS+2;
              pv.Len=1;
              pv.Bit=6;
              pv.OneText="CORRUPT";
              pv.ZeroText="";
              pv.AccessRights=HMI.AccessRights.WRITEABLE;
              pv.Type=RalroVio.Controls.Pin.Types.BIT;
              vN.Name="Task Types";
              pv.ModifyByReset=true;
              subgroup.AddNode(vN);
              vN.Remark=vN.Name;
              vN.String=vN.Name;

              //Calcolare il numero di caratteri prossimo allo 00
              s=pv.GetStandardEUDisplayString(pv.Type);
              pv.StartData = 24 - s.Length;   
              
              

              // Bit 7 at DIAGNOSTIC_ADDRESS+2, the last bit of that offset, labelled Task Cfg.
              vN=new VariablesNode();
              pv=new PanelVariable ();
              vN.Variables.Add(pv);
              vN.AccessLevel=0;
              vN.AccessLevel=0;
              BaseNode.Panel_SetPLCCode(ref vN.ID,UniqueID);
              BaseNode.Panel_SetBlockCode(ref vN.ID,(int)HMI.BlockCodeType.BLOCKCODE_DIAGNOSTIC_TASK_CONFIG_FLAG);
              BaseNode.Panel_SetSubCode(ref vN.ID,0);
              pv.Code=this.Code;
              pv.Address=this.DIAGNOSTIC_ADDRESS+2;
              pv.Len=1;
              pv.Bit=7;
              pv.OneText="CORRUPT";
              pv.ZeroText="";
              pv.AccessRights=HMI.AccessRights.WRITEABLE;
              pv.Type=RalroVio.Controls.Pin.Types.BIT;
              
              vN.Name="Task Cfg";
              pv.ModifyByReset=true;
              subgroup.AddNode(vN);
              vN.Remark=vN.Name;
              vN.String=vN.Name;
              //Calcolare il numero di caratteri prossimo allo 00
              s=pv.GetStandardEUDisplayString(pv.Type);
              pv.StartData = 24 - s.Length;   
              

              // The entries now move to DIAGNOSTIC_ADDRESS+1. Bit 0 there is the scheduler task
              // flag, showing ERROR.
              vN=new VariablesNode();
              pv=new PanelVariable ();
              vN.Variables.Add(pv);
              vN.AccessLevel=0;
              vN.AccessLevel=0;
              BaseNode.Panel_SetPLCCode(ref vN.ID,UniqueID);
              BaseNode.Panel_SetBlockCode(ref vN.ID,(int)HMI.BlockCodeType.BLOCKCODE_DIAGNOSTIC_SCHEDULER_TASK_FLAG);
              BaseNode.Panel_SetSubCode(ref vN.ID,0);
              pv.Code=this.Code;
              // Offset +1 carries flags for bits 0 to 6.
              pv.Address=this.DIAGNOSTIC_ADDRESS+1;
              pv.Len=1;
              pv.Bit=0;
              pv.OneText="ERROR";
              pv.ZeroText="";
              pv.AccessRights=HMI.AccessRights.WRITEABLE;
              pv.Type=RalroVio.Controls.Pin.Types.BIT;
              
              vN.Name="Sch Task";
              pv.ModifyByReset=true;
              subgroup.AddNode(vN);
              vN.Remark=vN.Name;
              vN.String=vN.Name;
              //Calcolare il numero di caratteri prossimo allo 00
              s=pv.GetStandardEUDisplayString(pv.Type);
              pv.StartData = 24 - s.Length;   

              // Bit 1 at DIAGNOSTIC_ADDRESS+1, the scheduler timeout flag.
              vN=new VariablesNode();
              pv=new PanelVariable ();
              vN.Variables.Add(pv);
              vN.AccessLevel=0;
              vN.AccessLevel=0;
              BaseNode.Panel_SetPLCCode(ref vN.ID,UniqueID);
              BaseNode.Panel_SetBlockCode(ref vN.ID,(int)HMI.BlockCodeType.BLOCKCODE_DIAGNOSTIC_SCHEDULER_TIMEOUT_FLAG);
              BaseNode.Panel_SetSubCode(ref vN.ID,0);
              pv.Code=this.Code;
              pv.Address=this.DIAGNOSTIC_ADDRESS+1;
              pv.Len=1;
              pv.Bit=1;
              pv.OneText="ERROR";
              pv.ZeroText="";
              pv.AccessRights=HMI.AccessRights.WRITEABLE;
              pv.Type=RalroVio.Controls.Pin.Types.BIT;
              
              vN.Name="Sch Timeout";
              pv.ModifyByReset=true;
              subgroup.AddNode(vN);
              vN.Remark=vN.Name;
              vN.String=vN.Name;
              //Calcolare il numero di caratteri prossimo allo 00
              s=pv.GetStandardEUDisplayString(pv.Type);
              pv.StartData = 24 - s.Length;   
              

              // Bit 2 at DIAGNOSTIC_ADDRESS+1, labelled Sch WB.
              vN=new VariablesNode();
              pv=new PanelVariable ();
              vN.Variables.Add(pv);
              vN.AccessLevel=0;
              vN.AccessLevel=0;
              BaseNode.Panel_SetPLCCode(ref vN.ID,UniqueID);
              BaseNode.Panel_SetBlockCode(ref vN.ID,(int)HMI.BlockCodeType.BLOCKCODE_DIAGNOSTIC_SCHEDULER_WB_FLAG);
              BaseNode.Panel_SetSubCode(ref vN.ID,0);
              pv.Code=this.Code;
              pv.Address=this.DIAGNOSTIC_ADDRESS+1;
              pv.Len=1;
              pv.Bit=2;
              pv.OneText="ERROR";
              pv.ZeroText="";
              pv.AccessRights=HMI.AccessRights.WRITEABLE;
              pv.Type=RalroVio.Controls.Pin.Types.BIT;
              
              vN.Name="Sch WB";
              pv.ModifyByReset=true;
              subgroup.AddNode(vN);
              vN.Remark=vN.Name;
              vN.String=vN.Name;
              //Calcolare il numero di caratteri prossimo allo 00
              s=pv.GetStandardEUDisplayString(pv.Type);
              pv.StartData = 24 - s.Length;   
              

              // Bit 3 at DIAGNOSTIC_ADDRESS+1, the library stack flag. It is the only flag that
              // shows OVERFLOW when set.
              vN=new VariablesNode();
              pv=new PanelVariable ();
              vN.Variables.Add(pv);
              vN.AccessLevel=0;
              vN.AccessLevel=0;
              BaseNode.Panel_SetPLCCode(ref vN.ID,UniqueID);
              BaseNode.Panel_SetBlockCode(ref vN.ID,(int)HMI.BlockCodeType.BLOCKCODE_DIAGNOSTIC_LIB_STACK_FLAG);
              BaseNode.Panel_SetSubCode(ref vN.ID,0);
              pv.Code=this.Code;
              pv.Address=this.DIAGNOSTIC_ADDRESS+1;
              pv.Len=1;
              pv.Bit=3;
              pv.OneText="OVERFLOW";
              pv.ZeroText="";
              pv.AccessRights=HMI.AccessRights.WRITEABLE;
              pv.Type=RalroVio.Controls.Pin.Types.BIT;
              
              vN.Name="Stack";
              pv.ModifyByReset=true;
              subgroup.AddNode(vN);
              vN.Remark=vN.Name;
              vN.String=vN.Name;
              //Calcolare il numero di caratteri prossimo allo 00
              s=pv.GetStandardEUDisplayString(pv.Type);
              pv.StartData = 24 - s.Length;    
              

              // Bit 4 at DIAGNOSTIC_ADDRESS+1, the AI timeout flag.
              vN=new VariablesNode();
              pv=new PanelVariable ();
              vN.Variables.Add(pv);
              vN.AccessLevel=0;
              vN.AccessLevel=0;
              BaseNode.Panel_SetPLCCode(ref vN.ID,UniqueID);
              BaseNode.Panel_SetBlockCode(ref vN.ID,(int)HMI.BlockCodeType.BLOCKCODE_DIAGNOSTIC_AI_TIMEOUT_FLAG);
              BaseNode.Panel_SetSubCode(ref vN.ID,0);
              pv.Code=this.Code;
              pv.Address=this.DIAGNOSTIC_ADDRESS+1;
              pv.Len=1;
              pv.Bit=4;
              pv.OneText="ERROR";
              pv.ZeroText="";
              pv.AccessRights=HMI.AccessRights.WRITEABLE;
              pv.Type=RalroVio.Controls.Pin.Types.BIT;
              vN.Name="AI Timeout";
              pv.ModifyByReset=true;
              subgroup.AddNode(vN);
              vN.Remark=vN.Name;
              vN.String=vN.Name;
              //Calcolare il numero di caratteri prossimo allo 00
              s=pv.GetStandardEUDisplayString(pv.Type);
              pv.StartData = 24 - s.Length;   
              
              

              // Bit 5 at DIAGNOSTIC_ADDRESS+1. The label is Setpoints while its block code is the
              // settings flag.
              vN=new VariablesNode();
              pv=new PanelVariable ();
              vN.Variables.Add(pv);
              vN.AccessLevel=0;
              vN.AccessLevel=0;
              BaseNode.Panel_SetPLCCode(ref vN.ID,UniqueID);
              BaseNode.Panel_SetBlockCode(ref vN.ID,(int)HMI.BlockCodeType.BLOCKCODE_DIAGNOSTIC_SETTINGS_FLAG);
              BaseNode.Panel_SetSubCode(ref vN.ID,0);
              pv.Code=this.Code;
              pv.Address=this.DIAGNOSTIC_ADDRESS+1;
              pv.Len=1;
              pv.Bit=5;
              pv.OneText="ERROR";
              pv.ZeroText="";
              pv.AccessRights=HMI.AccessRights.WRITEABLE;
              pv.Type=RalroVio.Controls.Pin.Types.BIT;
              
              vN.Name="Setpoints";
              pv.ModifyByReset=true;
              subgroup.AddNode(vN);
              vN.Remark=vN.Name;
              vN.String=vN.Name;
              //Calcolare il numero di caratteri prossimo allo 00
              s=pv.GetStandardEUDisplayString(pv.Type);
              pv.StartData = 24 - s.Length;   
              
              // Bit 6 at DIAGNOSTIC_ADDRESS+1, the Bus flag. No entry in this method reads bit 7
              // of this offset.
              vN=new VariablesNode();
              pv=new PanelVariable ();
              vN.Variables.Add(pv);
              vN.AccessLevel=0;
              vN.AccessLevel=0;
              BaseNode.Panel_SetPLCCode(ref vN.ID,UniqueID);
              BaseNode.Panel_SetBlockCode(ref vN.ID,(int)HMI.BlockCodeType.BLOCKCODE_DIAGNOSTIC_BUS_FLAG);
              BaseNode.Panel_SetSubCode(ref vN.ID,0);
              pv.Code=this.Code;
              pv.Address=this.DIAGNOSTIC_ADDRESS+1;
              pv.Len=1;
              pv.Bit=6;
              pv.OneText="ERROR";
              pv.ZeroText="";
              pv.AccessRights=HMI.AccessRights.WRITEABLE;
              pv.Type=RalroVio.Controls.Pin.Types.BIT;
              
              vN.Name="Bus";
              pv.ModifyByReset=true;
              subgroup.AddNode(vN);
              vN.Remark=vN.Name;
              vN.String=vN.Name;
              //Calcolare il numero di caratteri prossimo allo 00
              s=pv.GetStandardEUDisplayString(pv.Type);
              pv.StartData = 24 - s.Length;    
              

              // The entries now read DIAGNOSTIC_ADDRESS itself. Bit 0 is labelled Farm Sett under
              // the facility settings block code and shows CORRUPT.
              vN=new VariablesNode();
              pv=new PanelVariable ();
              vN.Variables.Add(pv);
              vN.AccessLevel=0;
              vN.AccessLevel=0;
              BaseNode.Panel_SetPLCCode(ref vN.ID,UniqueID);
              BaseNode.Panel_SetBlockCode(ref vN.ID,(int)HMI.BlockCodeType.BLOCKCODE_DIAGNOSTIC_FACILITY_SETTINGS_FLAG);
              BaseNode.Panel_SetSubCode(ref vN.ID,0);
              pv.Code=this.Code;
              // Offset 0 carries flags for bits 0 to 3 only, each shown as CORRUPT when set.
              pv.Address=this.DIAGNOSTIC_ADDRESS;
              pv.Len=1;
              pv.Bit=0;
              pv.OneText="CORRUPT";
              pv.ZeroText="";
              pv.AccessRights=HMI.AccessRights.WRITEABLE;
              pv.Type=RalroVio.Controls.Pin.Types.BIT;
              
              vN.Name="Farm Sett";
              pv.ModifyByReset=true;
              subgroup.AddNode(vN);
              vN.Remark=vN.Name;
              vN.String=vN.Name;
              //Calcolare il numero di caratteri prossimo allo 00
              s=pv.GetStandardEUDisplayString(pv.Type);
              pv.StartData = 24 - s.Length;    

              // Bit 1 at DIAGNOSTIC_ADDRESS, the Sensors flag.
              vN=new VariablesNode();
              pv=new PanelVariable ();
              vN.Variables.Add(pv);
              vN.AccessLevel=0;
              vN.AccessLevel=0;
              BaseNode.Panel_SetPLCCode(ref vN.ID,UniqueID);
              BaseNode.Panel_SetBlockCode(ref vN.ID,(int)HMI.BlockCodeType.BLOCKCODE_DIAGNOSTIC_SENSOR_FLAG);
              BaseNode.Panel_SetSubCode(ref vN.ID,0);
              pv.Code=this.Code;
              pv.Address=this.DIAGNOSTIC_ADDRESS;
              pv.Len=1;
              pv.Bit=1;
              pv.OneText="CORRUPT";
              pv.ZeroText="";
              pv.AccessRights=HMI.AccessRights.WRITEABLE;
              pv.Type=RalroVio.Controls.Pin.Types.BIT;
              
              vN.Name="Sensors";
              pv.ModifyByReset=true;
              subgroup.AddNode(vN);
              vN.Remark=vN.Name;
              vN.String=vN.Name;
              //Calcolare il numero di caratteri prossimo allo 00
              s=pv.GetStandardEUDisplayString(pv.Type);
              pv.StartData = 24 - s.Length;    
              

              // Bit 2 at DIAGNOSTIC_ADDRESS, the constants flag, labelled Const.
              vN=new VariablesNode();
              pv=new PanelVariable ();
              vN.Variables.Add(pv);
              vN.AccessLevel=0;
              vN.AccessLevel=0;
              BaseNode.Panel_SetPLCCode(ref vN.ID,UniqueID);
              BaseNode.Panel_SetBlockCode(ref vN.ID,(int)HMI.BlockCodeType.BLOCKCODE_DIAGNOSTIC_CONSTANTS_FLAG);
              BaseNode.Panel_SetSubCode(ref vN.ID,0);
              pv.Code=this.Code;
              pv.Address=this.DIAGNOSTIC_ADDRESS;
              pv.Len=1;
              pv.Bit=2;
              pv.OneText="CORRUPT";
              pv.ZeroText="";
              pv.AccessRights=HMI.AccessRights.WRITEABLE;
              pv.Type=RalroVio.Controls.Pin.Types.BIT;
              
              vN.Name="Const";
              pv.ModifyByReset=true;
              subgroup.AddNode(vN);
              vN.Remark=vN.Name;
              vN.String=vN.Name;
              //Calcolare il numero di caratteri prossimo allo 00
              s=pv.GetStandardEUDisplayString(pv.Type);
              pv.StartData = 24 - s.Length;   
              

              // Bit 3 at DIAGNOSTIC_ADDRESS, labelled Slots, is the last entry added. Bits 4 to 7
              // of this address get no entry here.
              vN=new VariablesNode();
              pv=new PanelVariable ();
              vN.Variables.Add(pv);
              vN.AccessLevel=0;
              vN.AccessLevel=0;
              BaseNode.Panel_SetPLCCode(ref vN.ID,UniqueID);
              BaseNode.Panel_SetBlockCode(ref vN.ID,(int)HMI.BlockCodeType.BLOCKCODE_DIAGNOSTIC_SLOTS_FLAG);
              BaseNode.Panel_SetSubCode(ref vN.ID,0);
              pv.Code=this.Code;
              pv.Address=this.DIAGNOSTIC_ADDRESS;
              pv.Len=1;
              pv.Bit=3;
              pv.OneText="CORRUPT";
              pv.ZeroText="";
              pv.AccessRights=HMI.AccessRights.WRITEABLE;
              pv.Type=RalroVio.Controls.Pin.Types.BIT;
              
              vN.Name="Slots";
              pv.ModifyByReset=true;
              subgroup.AddNode(vN);
              vN.Remark=vN.Name;
              vN.String=vN.Name;
              //Calcolare il numero di caratteri prossimo allo 00
              s=pv.GetStandardEUDisplayString(pv.Type);
              // Same 24-minus-length rule as every other bit entry. After this line the method
              // returns with group and its subgroup fully populated.
              pv.StartData = 24 - s.Length;      
            }


	}

}
