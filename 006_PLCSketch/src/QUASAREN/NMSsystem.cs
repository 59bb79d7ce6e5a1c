/*
 * Defines the concrete system types, each a subclass of system that differs from the others only
 * in the Driver, Channel and TelephoneNumber values its constructor sets. The eZ80, Modbus,
 * VIP-Energy and IPIC classes re-expose the inherited TelephoneNumber and Channel members through
 * attributed tmp* properties, and only the eZ80 and Modbus classes do the same for Driver.
 * vipenergysystem also has a constructor that takes a range of device codes and builds the whole
 * node tree under this.Nodes. That tree has three groups of NMSanalog tags for each code. The
 * database and simulator classes add no properties and only preset fields in their constructors.
 */
using System.Windows.Forms;

using CalvoRix;
using LorleLor.Serialization;
using RalroVio.Controls;

namespace QUASAREN
{
	//	Sistemi
	//================================================================
	//	•					SISTEMA EZ80							•
	//================================================================
	[FileVersion("SYS_V01")]
	[FieldSchemaAttribute("OPCSketch.Namespace.system")]
	public class ez80system: system
	{
		/// <summary>
		/// Reads and writes the inherited Driver member directly, so editing this property changes
		/// the same value the constructor presets; the same pass-through pattern applies to
		/// tmpTelephoneNumber and tmpChannel.
		/// </summary>
		[FieldComboAttribute("ez80Driver")]	public byte tmpDriver
		{
			get {return Driver;}					
			set {Driver = value;}
		}
		
		[FieldTextAttribute("Tel")]	public string tmpTelephoneNumber
		{
			get {return TelephoneNumber;}					
			set {TelephoneNumber = value;}
		}
		[FieldComboAttribute("Ch")]	public byte tmpChannel
		{
			get {return Channel;}					
			set {Channel = value;}
		}
		//----------------------------------------------------------------
		//Costruttore
		//
		public ez80system() 
		{
			// Driver per comunicazione con eZ80
			Driver=102; 
		}
	}
	//================================================================
	//	•					SISTEMA MODBUS							•
	//================================================================
	[FileVersion("SYS_V01")]
	[FieldSchemaAttribute("OPCSketch.Namespace.system")]
	public class modbussystem: system
	{
		[FieldComboAttribute("modbusDriver")]	public byte tmpDriver
		{
			get {return Driver;}					
			set {Driver = value;}
		}
		
		[FieldTextAttribute("Tel")]	public string tmpTelephoneNumber
		{
			get {return TelephoneNumber;}					
			set {TelephoneNumber = value;}
		}
		[FieldComboAttribute("Ch")]	public byte tmpChannel
		{
			get {return Channel;}					
			set {Channel = value;}
		}
		//----------------------------------------------------------------
		//Costruttore
		//
		public modbussystem() 
		{
			Driver=104; 
		}
	}
	//================================================================
	//	•					SISTEMA VIP-ENERGY						•
	//================================================================
	[FileVersion("SYS_V01")]
	[FieldSchemaAttribute("OPCSketch.Namespace.system")]
	public class vipenergysystem: system
	{
		/// <summary>
		/// Unlike the eZ80 and Modbus classes, no property here exposes Driver, so it keeps the
		/// value assigned by whichever constructor ran.
		/// </summary>
		[FieldTextAttribute("Tel")]	public string tmpTelephoneNumber
		{
			get {return TelephoneNumber;}					
			set {TelephoneNumber = value;}
		}
		[FieldComboAttribute("Ch")]	public byte tmpChannel
		{
			get {return Channel;}					
			set {Channel = value;}
		}
		//----------------------------------------------------------------
		//Costruttore
		//
		public vipenergysystem() 
		{
			// Both constructors assign the same driver value, so an instance reports the same
			// Driver whether it was created empty or from a code range.
			Driver=230;
		}
		/// <summary>
		/// Builds the tag tree for every device code from firstcode to lastcode inclusive. Each
		/// code gets three group nodes, Trifase, Fasi and Consumi, whose NMSanalog tags carry that
		/// code. If firstcode is greater than lastcode the loop never runs and no nodes are added.
		/// </summary>
		public vipenergysystem(byte firstcode, byte lastcode) 
		{
			// onode stays null when firstcode equals lastcode. It is only dereferenced in the else
			// branches, which run only when lastcode is greater than firstcode, and in that case
			// it was assigned at the top of the same iteration.
			NMSnode node, onode = null; 			
			NMSanalog ntag;
			
			Driver=230;

			// The counter is a ushort rather than a byte so that lastcode = 255 still ends the
			// loop: a byte counter would wrap from 255 to 0 and code <= lastcode would stay true
			// forever.
			for (ushort code=firstcode;code<=lastcode;code++)
			{
				// A per-code parent node is only created for a real range; for a single code the
				// groups hang directly off the system instead.
				if (lastcode>firstcode)
				{
					onode = new NMSnode();
					// Names the parent from the code in two uppercase hex digits, e.g. code 10
					// gives "VIP_0AH" and code 1 gives "VIP_01H".
					onode.Name = string.Format("VIP_{0:X2}H", code);
					this.Nodes.Add(onode);
				}

				// node is reused for each of the three groups in turn; every tag created after a
				// group node is added to that group until the next group replaces it.
				node = new NMSnode();
				node.Name = "Trifase";
				// Same placement rule as for the parent: straight under the system for a single
				// code, otherwise under the per-code node.
				if (lastcode == firstcode)
				{
					this.Nodes.Add(node);
				}
				else
				{
					onode.Nodes.Add(node);
				}

				// All tags in this constructor share Deadband, AccessRights, AnalogDataType,
				// Signed and Len. They differ only in name, address, units, range and display
				// format.
				ntag = new NMSanalog();
				ntag.Name = "Tensione";
				// Addresses advance by 4 from one tag to the next, matching Len = 4. Across the
				// three groups the 35 tags tile 0x00050005 through 0x00050090 with no gap or
				// overlap. Any added tag needs an address outside that block.
				ntag.Address = 0x00050005;
				ntag.EUUnits = "V";
				ntag.MinValue = 0.0F;
				ntag.MaxValue = 1000.0F;
				// printf-style format: "%.1f" shows one decimal, "%.2f" two, "%.0f" none.
				ntag.Format = "%.1f";
				ntag.Deadband = 0.1F;
				ntag.AccessRights = 1;
				ntag.AnalogDataType = 8;
				ntag.Signed = 2; 
				ntag.Code = code;
				ntag.Len = 4;
				node.Nodes.Add(ntag);

				ntag = new NMSanalog();
				ntag.Name = "Corrente";
				ntag.Address = 0x00050009;
				ntag.EUUnits = "A";
				ntag.MinValue = 0.0F;
				ntag.MaxValue = 1000.0F;
				ntag.Format = "%.2f";
				ntag.Deadband = 0.1F;
				ntag.AccessRights = 1;
				ntag.AnalogDataType = 8;
				ntag.Signed = 2; 
				ntag.Code = code;
				ntag.Len = 4;
				node.Nodes.Add(ntag);

				ntag = new NMSanalog();
				ntag.Name = "Potenza";
				ntag.Address = 0x0005000D;
				ntag.EUUnits = "W";
				ntag.MinValue = 0.0F;
				ntag.MaxValue = 99000.0F;
				ntag.Format = "%.0f";
				ntag.Deadband = 0.1F;
				ntag.AccessRights = 1;
				ntag.AnalogDataType = 8;
				ntag.Signed = 2; 
				ntag.Code = code;
				ntag.Len = 4;
				node.Nodes.Add(ntag);

				ntag = new NMSanalog();
				ntag.Name = "Cos fi";
				ntag.Address = 0x00050011;
				ntag.EUUnits = "";
				// Power-factor tags use the range -1 to 1 and no unit, unlike the other Trifase
				// tags, which start at 0.
				ntag.MinValue = -1.0F;
				ntag.MaxValue = 1.0F;
				ntag.Format = "%.2f";
				ntag.Deadband = 0.1F;
				ntag.AccessRights = 1;
				ntag.AnalogDataType = 8;
				ntag.Signed = 2; 
				ntag.Code = code;
				ntag.Len = 4;
				node.Nodes.Add(ntag);

				ntag = new NMSanalog();
				ntag.Name = "VA";
				// The address jumps from 0x00050011 to 0x00050069 because 0x00050015 through
				// 0x00050065 are taken by the Fasi group built below.
				ntag.Address = 0x00050069;
				ntag.EUUnits = "VA";
				ntag.MinValue = 0.0F;
				ntag.MaxValue = 99000.0F;
				ntag.Format = "%.0f";
				ntag.Deadband = 0.1F;
				ntag.AccessRights = 1;
				ntag.AnalogDataType = 8;
				ntag.Signed = 2; 
				ntag.Code = code;
				ntag.Len = 4;
				node.Nodes.Add(ntag);

				ntag = new NMSanalog();
				ntag.Name = "VAR";
				ntag.Address = 0x0005006D;
				ntag.EUUnits = "VAR";
				ntag.MinValue = 0.0F;
				ntag.MaxValue = 99000.0F;
				ntag.Format = "%.0f";
				ntag.Deadband = 0.1F;
				ntag.AccessRights = 1;
				ntag.AnalogDataType = 8;
				ntag.Signed = 2; 
				ntag.Code = code;
				ntag.Len = 4;
				node.Nodes.Add(ntag);

				ntag = new NMSanalog();
				ntag.Name = "Frequenza";
				// 0x00050071 follows the VAR tag at 0x0005006D, and the Consumi group resumes at
				// 0x00050075.
				ntag.Address = 0x00050071;
				ntag.EUUnits = "Hz";
				ntag.MinValue = 0.0F;
				ntag.MaxValue = 100.0F;
				ntag.Format = "%.1f";
				ntag.Deadband = 0.1F;
				ntag.AccessRights = 1;
				ntag.AnalogDataType = 8;
				ntag.Signed = 2; 
				ntag.Code = code;
				ntag.Len = 4;
				node.Nodes.Add(ntag);

				//-------------------------------
				node = new NMSnode();
				node.Name = "Fasi";
				if (lastcode == firstcode)
				{
					this.Nodes.Add(node);
				}
				else
				{
					onode.Nodes.Add(node);
				}

				ntag = new NMSanalog();
				ntag.Name = "V1";
				// The Fasi group starts right after the Trifase power factor at 0x00050011 and
				// runs contiguously through 21 tags to 0x00050065 (0x15 + 20 × 4 = 0x65).
				ntag.Address = 0x00050015;
				ntag.EUUnits = "V";
				ntag.MinValue = 0.0F;
				ntag.MaxValue = 1000.0F;
				ntag.Format = "%.1f";
				ntag.Deadband = 0.1F;
				ntag.AccessRights = 1;
				ntag.AnalogDataType = 8;
				ntag.Signed = 2; 
				ntag.Code = code;
				ntag.Len = 4;
				node.Nodes.Add(ntag);

				ntag = new NMSanalog();
				ntag.Name = "V2";
				ntag.Address = 0x00050019;
				ntag.EUUnits = "V";
				ntag.MinValue = 0.0F;
				ntag.MaxValue = 1000.0F;
				ntag.Format = "%.1f";
				ntag.Deadband = 0.1F;
				ntag.AccessRights = 1;
				ntag.AnalogDataType = 8;
				ntag.Signed = 2; 
				ntag.Code = code;
				ntag.Len = 4;
				node.Nodes.Add(ntag);

				ntag = new NMSanalog();
				ntag.Name = "V3";
				ntag.Address = 0x0005001D;
				ntag.EUUnits = "V";
				ntag.MinValue = 0.0F;
				ntag.MaxValue = 1000.0F;
				ntag.Format = "%.1f";
				ntag.Deadband = 0.1F;
				ntag.AccessRights = 1;
				ntag.AnalogDataType = 8;
				ntag.Signed = 2; 
				ntag.Code = code;
				ntag.Len = 4;
				node.Nodes.Add(ntag);

				ntag = new NMSanalog();
				ntag.Name = "I1";
				ntag.Address = 0x00050021;
				ntag.EUUnits = "A";
				ntag.MinValue = 0.0F;
				ntag.MaxValue = 1000.0F;
				ntag.Format = "%.2f";
				ntag.Deadband = 0.1F;
				ntag.AccessRights = 1;
				ntag.AnalogDataType = 8;
				ntag.Signed = 2; 
				ntag.Code = code;
				ntag.Len = 4;
				node.Nodes.Add(ntag);

				ntag = new NMSanalog();
				ntag.Name = "I2";
				ntag.Address = 0x00050025;
				ntag.EUUnits = "A";
				ntag.MinValue = 0.0F;
				ntag.MaxValue = 1000.0F;
				ntag.Format = "%.2f";
				ntag.Deadband = 0.1F;
				ntag.AccessRights = 1;
				ntag.AnalogDataType = 8;
				ntag.Signed = 2; 
				ntag.Code = code;
				ntag.Len = 4;
				node.Nodes.Add(ntag);

				ntag = new NMSanalog();
				ntag.Name = "I3";
				ntag.Address = 0x00050029;
				ntag.EUUnits = "A";
				ntag.MinValue = 0.0F;
				ntag.MaxValue = 1000.0F;
				ntag.Format = "%.2f";
				ntag.Deadband = 0.1F;
				ntag.AccessRights = 1;
				ntag.AnalogDataType = 8;
				ntag.Signed = 2; 
				ntag.Code = code;
				ntag.Len = 4;
				node.Nodes.Add(ntag);

				ntag = new NMSanalog();
				ntag.Name = "W1";
				// Per-phase power tags cap at 1000, while the three-phase totals in Trifase cap at
				// 99000.
				ntag.Address = 0x0005002D;
				ntag.EUUnits = "W";
				ntag.MinValue = 0.0F;
				ntag.MaxValue = 1000.0F;
				ntag.Format = "%.0f";
				ntag.Deadband = 0.1F;
				ntag.AccessRights = 1;
				ntag.AnalogDataType = 8;
				ntag.Signed = 2; 
				ntag.Code = code;
				ntag.Len = 4;
				node.Nodes.Add(ntag);

				ntag = new NMSanalog();
				ntag.Name = "W2";
				ntag.Address = 0x00050031;
				ntag.EUUnits = "W";
				ntag.MinValue = 0.0F;
				ntag.MaxValue = 1000.0F;
				ntag.Format = "%.0f";
				ntag.Deadband = 0.1F;
				ntag.AccessRights = 1;
				ntag.AnalogDataType = 8;
				ntag.Signed = 2; 
				ntag.Code = code;
				ntag.Len = 4;
				node.Nodes.Add(ntag);

				ntag = new NMSanalog();
				ntag.Name = "W3";
				ntag.Address = 0x00050035;
				ntag.EUUnits = "W";
				ntag.MinValue = 0.0F;
				ntag.MaxValue = 1000.0F;
				ntag.Format = "%.0f";
				ntag.Deadband = 0.1F;
				ntag.AccessRights = 1;
				ntag.AnalogDataType = 8;
				ntag.Signed = 2; 
				ntag.Code = code;
				ntag.Len = 4;
				node.Nodes.Add(ntag);

				ntag = new NMSanalog();
				ntag.Name = "Cos fi 1";
				ntag.Address = 0x00050039;
				ntag.EUUnits = "";
				ntag.MinValue = -1.0F;
				ntag.MaxValue = 1.0F;
				ntag.Format = "%.2f";
				ntag.Deadband = 0.1F;
				ntag.AccessRights = 1;
				ntag.AnalogDataType = 8;
				ntag.Signed = 2; 
				ntag.Code = code;
				ntag.Len = 4;
				node.Nodes.Add(ntag);

				ntag = new NMSanalog();
				ntag.Name = "Cos fi 2";
				ntag.Address = 0x0005003D;
				ntag.EUUnits = "";
				ntag.MinValue = -1.0F;
				ntag.MaxValue = 1.0F;
				ntag.Format = "%.2f";
				ntag.Deadband = 0.1F;
				ntag.AccessRights = 1;
				ntag.AnalogDataType = 8;
				ntag.Signed = 2; 
				ntag.Code = code;
				ntag.Len = 4;
				node.Nodes.Add(ntag);

				ntag = new NMSanalog();
				ntag.Name = "Cos fi 3";
				ntag.Address = 0x00050041;
				ntag.EUUnits = "";
				ntag.MinValue = -1.0F;
				ntag.MaxValue = 1.0F;
				ntag.Format = "%.2f";
				ntag.Deadband = 0.1F;
				ntag.AccessRights = 1;
				ntag.AnalogDataType = 8;
				ntag.Signed = 2; 
				ntag.Code = code;
				ntag.Len = 4;
				node.Nodes.Add(ntag);

				ntag = new NMSanalog();
				ntag.Name = "VAR1";
				ntag.Address = 0x00050045;
				ntag.EUUnits = "VAR";
				ntag.MinValue = 0.0F;
				ntag.MaxValue = 1000.0F;
				ntag.Format = "%.0f";
				ntag.Deadband = 0.1F;
				ntag.AccessRights = 1;
				ntag.AnalogDataType = 8;
				ntag.Signed = 2; 
				ntag.Code = code;
				ntag.Len = 4;
				node.Nodes.Add(ntag);

				ntag = new NMSanalog();
				ntag.Name = "VAR2";
				ntag.Address = 0x00050049;
				ntag.EUUnits = "VAR";
				ntag.MinValue = 0.0F;
				ntag.MaxValue = 1000.0F;
				ntag.Format = "%.0f";
				ntag.Deadband = 0.1F;
				ntag.AccessRights = 1;
				ntag.AnalogDataType = 8;
				ntag.Signed = 2; 
				ntag.Code = code;
				ntag.Len = 4;
				node.Nodes.Add(ntag);

				ntag = new NMSanalog();
				ntag.Name = "VAR3";
				ntag.Address = 0x0005004D;
				ntag.EUUnits = "VAR";
				ntag.MinValue = 0.0F;
				ntag.MaxValue = 1000.0F;
				ntag.Format = "%.0f";
				ntag.Deadband = 0.1F;
				ntag.AccessRights = 1;
				ntag.AnalogDataType = 8;
				ntag.Signed = 2; 
				ntag.Code = code;
				ntag.Len = 4;
				node.Nodes.Add(ntag);

				ntag = new NMSanalog();
				ntag.Name = "VA1";
				ntag.Address = 0x00050051;
				ntag.EUUnits = "VA";
				ntag.MinValue = 0.0F;
				ntag.MaxValue = 1000.0F;
				ntag.Format = "%.0f";
				ntag.Deadband = 0.1F;
				ntag.AccessRights = 1;
				ntag.AnalogDataType = 8;
				ntag.Signed = 2; 
				ntag.Code = code;
				ntag.Len = 4;
				node.Nodes.Add(ntag);

				ntag = new NMSanalog();
				ntag.Name = "VA2";
				ntag.Address = 0x00050055;
				ntag.EUUnits = "VA";
				ntag.MinValue = 0.0F;
				ntag.MaxValue = 1000.0F;
				ntag.Format = "%.0f";
				ntag.Deadband = 0.1F;
				ntag.AccessRights = 1;
				ntag.AnalogDataType = 8;
				ntag.Signed = 2; 
				ntag.Code = code;
				ntag.Len = 4;
				node.Nodes.Add(ntag);

				ntag = new NMSanalog();
				ntag.Name = "VA3";
				ntag.Address = 0x00050059;
				ntag.EUUnits = "VA";
				ntag.MinValue = 0.0F;
				ntag.MaxValue = 1000.0F;
				ntag.Format = "%.0f";
				ntag.Deadband = 0.1F;
				ntag.AccessRights = 1;
				ntag.AnalogDataType = 8;
				ntag.Signed = 2; 
				ntag.Code = code;
				ntag.Len = 4;
				node.Nodes.Add(ntag);

				ntag = new NMSanalog();
				ntag.Name = "CF 1";
				ntag.Address = 0x0005005D;
				ntag.EUUnits = "";
				ntag.MinValue = -1.0F;
				ntag.MaxValue = 1.0F;
				ntag.Format = "%.2f";
				ntag.Deadband = 0.1F;
				ntag.AccessRights = 1;
				ntag.AnalogDataType = 8;
				ntag.Signed = 2; 
				ntag.Code = code;
				ntag.Len = 4;
				node.Nodes.Add(ntag);

				ntag = new NMSanalog();
				ntag.Name = "CF 2";
				ntag.Address = 0x00050061;
				ntag.EUUnits = "";
				ntag.MinValue = -1.0F;
				ntag.MaxValue = 1.0F;
				ntag.Format = "%.2f";
				ntag.Deadband = 0.1F;
				ntag.AccessRights = 1;
				ntag.AnalogDataType = 8;
				ntag.Signed = 2; 
				ntag.Code = code;
				ntag.Len = 4;
				node.Nodes.Add(ntag);

				ntag = new NMSanalog();
				ntag.Name = "CF 3";
				ntag.Address = 0x00050065;
				ntag.EUUnits = "";
				ntag.MinValue = -1.0F;
				ntag.MaxValue = 1.0F;
				ntag.Format = "%.2f";
				ntag.Deadband = 0.1F;
				ntag.AccessRights = 1;
				ntag.AnalogDataType = 8;
				ntag.Signed = 2; 
				ntag.Code = code;
				ntag.Len = 4;
				node.Nodes.Add(ntag);

				//-------------------------------
				node = new NMSnode();
				node.Name = "Consumi";
				if (lastcode == firstcode)
				{
					this.Nodes.Add(node);
				}
				else
				{
					onode.Nodes.Add(node);
				}

				ntag = new NMSanalog();
				ntag.Name = "Energia Attiva";
				// The Consumi group continues from Frequenza at 0x00050071 and runs through seven
				// tags to 0x0005008D.
				ntag.Address = 0x00050075;
				ntag.EUUnits = "kWh";
				ntag.MinValue = 0.0F;
				// The upper bound of 1.0E+38 leaves the energy counters with no practical ceiling;
				// it stays below the float maximum of about 3.4E+38.
				ntag.MaxValue = 1.0E+38;
				ntag.Format = "%.2f";
				ntag.Deadband = 0.1F;
				ntag.AccessRights = 1;
				ntag.AnalogDataType = 8;
				ntag.Signed = 2; 
				ntag.Code = code;
				ntag.Len = 4;
				node.Nodes.Add(ntag);
				ntag = new NMSanalog();
				ntag.Name = "Energia Apparente";
				ntag.Address = 0x00050079;
				ntag.EUUnits = "kVArh";
				ntag.MinValue = 0.0F;
				ntag.MaxValue = 1.0E+38;
				ntag.Format = "%.2f";
				ntag.Deadband = 0.1F;
				ntag.AccessRights = 1;
				ntag.AnalogDataType = 8;
				ntag.Signed = 2; 
				ntag.Code = code;
				ntag.Len = 4;
				node.Nodes.Add(ntag);

				ntag = new NMSanalog();
				ntag.Name = "Potenza reattiva media";
				ntag.Address = 0x0005007D;
				ntag.EUUnits = "VAR";
				ntag.MinValue = 0.0F;
				ntag.MaxValue = 99000.0F;
				ntag.Format = "%.0f";
				ntag.Deadband = 0.1F;
				ntag.AccessRights = 1;
				ntag.AnalogDataType = 8;
				ntag.Signed = 2; 
				ntag.Code = code;
				ntag.Len = 4;
				node.Nodes.Add(ntag);
				ntag = new NMSanalog();
				ntag.Name = "Potenza apparente media";
				ntag.Address = 0x00050081;
				ntag.EUUnits = "VA";
				ntag.MinValue = 0.0F;
				ntag.MaxValue = 99000.0F;
				ntag.Format = "%.0f";
				ntag.Deadband = 0.1F;
				ntag.AccessRights = 1;
				ntag.AnalogDataType = 8;
				ntag.Signed = 2; 
				ntag.Code = code;
				ntag.Len = 4;
				node.Nodes.Add(ntag);

				ntag = new NMSanalog();
				ntag.Name = "Potenza attiva media";
				ntag.Address = 0x00050085;
				ntag.EUUnits = "W";
				ntag.MinValue = 0.0F;
				ntag.MaxValue = 99000.0F;
				ntag.Format = "%.0f";
				ntag.Deadband = 0.1F;
				ntag.AccessRights = 1;
				ntag.AnalogDataType = 8;
				ntag.Signed = 2; 
				ntag.Code = code;
				ntag.Len = 4;
				node.Nodes.Add(ntag);
				ntag = new NMSanalog();
				ntag.Name = "Picco potenza apparente";
				ntag.Address = 0x00050089;
				ntag.EUUnits = "VA";
				ntag.MinValue = 0.0F;
				ntag.MaxValue = 99000.0F;
				ntag.Format = "%.0f";
				ntag.Deadband = 0.1F;
				ntag.AccessRights = 1;
				ntag.AnalogDataType = 8;
				ntag.Signed = 2; 
				ntag.Code = code;
				ntag.Len = 4;
				node.Nodes.Add(ntag);

				ntag = new NMSanalog();
				ntag.Name = "Picco potenza attiva";
				ntag.Address = 0x0005008D;
				ntag.EUUnits = "W";
				ntag.MinValue = 0.0F;
				ntag.MaxValue = 99000.0F;
				ntag.Format = "%.0f";
				ntag.Deadband = 0.1F;
				ntag.AccessRights = 1;
				ntag.AnalogDataType = 8;
				ntag.Signed = 2; 
				ntag.Code = code;
				ntag.Len = 4;
				// This last tag occupies 0x0005008D to 0x00050090, which closes the address block
				// for each code.
				node.Nodes.Add(ntag);
			}
		}
	}
	//================================================================
	//	•					SISTEMA IPIC							•
	//================================================================
	[FileVersion("SYS_V01")]
	[FieldSchemaAttribute("OPCSketch.Namespace.system")]
	public class ipicsystem: system
	{
		[FieldTextAttribute("Tel")]	public string tmpTelephoneNumber
		{
			get {return TelephoneNumber;}					
			set {TelephoneNumber = value;}
		}
		[FieldComboAttribute("Ch")]	public byte tmpChannel
		{
			get {return Channel;}					
			set {Channel = value;}
		}
		public ipicsystem() 
		{
			// IPIC exposes telephone number and channel like the others, but not Driver, so this
			// value is only changeable through the base member.
			Driver=100;
		}
	}
	//================================================================
	//	•					SISTEMA DATABASE						•
	//================================================================
	[FileVersion("SYS_V01")]
	[FieldSchemaAttribute("OPCSketch.Namespace.system")]
	public class databasesystem: system
	{
		/// <summary>
		/// Only TelephoneNumber and Channel are preset here; Driver keeps whatever value the base
		/// class gives it.
		/// </summary>
		public databasesystem() 
		{
			TelephoneNumber = "";
			Channel = 199;
		}
	}
	//================================================================
	//	•					SISTEMA SIMULATORE						•
	//================================================================
	[FileVersion("SYS_V01")]
	[FieldSchemaAttribute("OPCSketch.Namespace.system")]
	public class simulatorsystem: system
	{
		/// <summary>
		/// Unlike databasesystem, the simulator presets Driver as well, to the same value as
		/// Channel.
		/// </summary>
		public simulatorsystem() 
		{
			TelephoneNumber = "";
			Driver = 199;
			Channel = 199;
		}
	}
}
