/*
 * Edits the variables of an operator panel variables node and places each one on a character
 * display; the add button stops at four variables. Setting SelectedVariable first writes the
 * controls back into the previously selected variable through SaveVariable, then loads the new one
 * into the controls. Lost-focus and selection handlers call SaveVariable and RefillList, so edits
 * reach the PanelVariable objects at once. cmbType_SelectIndexChanged and CheckEnableControls show
 * or hide controls by type and display mode. Display area n belongs to list entry n, and enum mode
 * keeps its texts in lstEnumStrings, joined by a 0xFF separator.
 */
namespace PLCSketch.UI
{
	using System.Drawing; using RalroVio.Controls; using System.Windows.Forms; using System;
	
	
	/// <summary>
	/// Editing of Node properties for an Variables Node of the operator panel
	/// </summary>
	public class UIPanelNodeEditVariables : UIPanelNodeEditBase
	{
		#region Init

		/// <summary>
		/// Backing field of SelectedVariable; btnSelectVariable_Click writes into it directly
		/// before reassigning the property.
		/// </summary>
		PanelVariable				m_selectedvariable;

		/// <summary>
		/// List position of the selected variable, updated by the SelectedVariable setter.
		/// </summary>
		int							m_selectedindex;
		/// <summary>
		/// Index of the display area being dragged, set when a right-button drag starts in
		/// lstVariables_MouseMove and read by the drag handlers.
		/// </summary>
		int							m_selectArea;
		/// <summary>
		/// Node text captured in the constructor, written back to the display whenever positions
		/// are reset.
		/// </summary>
		string						m_oldtext;

		/// <summary>
		/// Selected Variable
		/// </summary>
		protected PanelVariable	SelectedVariable
		{
			// The value assigned must not be null, since its members are read straight away to
			// fill the controls.
			get
			{
				return m_selectedvariable;
			}
			set
			{
				// Saves the outgoing variable only when the selection really changes, so
				// reassigning the same object reloads the controls without overwriting the object
				// from them.
				if (value != m_selectedvariable && m_selectedvariable != null)
				{
					SaveVariable(m_selectedvariable);
				}
				m_selectedvariable = value;
				// Finds the list position of the new variable by reference; if it is not in the
				// list, m_selectedindex keeps its old value.
				int i = 0;
				foreach (PanelVariable pv in lstVariables.Items)
				{
					if (pv == m_selectedvariable)
					{
						m_selectedindex = i;
					}
					i++;
 				}

				cmbEnter.SelectedItem = m_selectedvariable.EnterMode;
				cmbCyclicMode.SelectedItem = m_selectedvariable.CyclicMode;
				txtMin.Filter = RalroVio.Controls.ExTextBox.Filters.signedinteger;
				txtMin.Value = m_selectedvariable.MinValue;
				txtMax.Filter = RalroVio.Controls.ExTextBox.Filters.signedinteger;
				txtMax.Value = m_selectedvariable.MaxValue;
				txtFormula.Filter = RalroVio.Controls.ExTextBox.Filters.formula;
				txtFormula.Text = m_selectedvariable.Formula;
				txtEU.Filter = RalroVio.Controls.ExTextBox.Filters.plain;            
				txtEU.Text = m_selectedvariable.EU;
				txtAddress.Filter = RalroVio.Controls.ExTextBox.Filters.hexa;
				txtAddress.MaxLength = 6;
				// The address is shown as six upper-case hex digits, e.g. 298 becomes "00012A";
				// SaveVariable parses it back as base 16.
				txtAddress.Text = string.Format("{0:X6}", m_selectedvariable.Address);
				cmbPLC.SelectedItem = (byte)(m_selectedvariable.Code);
				txtDigits.Filter = RalroVio.Controls.ExTextBox.Filters.unsignedinteger;
				txtDigits.Value = m_selectedvariable.Digits;
				txtZero.Filter = RalroVio.Controls.ExTextBox.Filters.textstring;
				txtOne.Filter = RalroVio.Controls.ExTextBox.Filters.textstring;
				txtZero.Text = m_selectedvariable.ZeroText;
				txtOne.Text = m_selectedvariable.OneText;

				cmbAccessRights.SelectedItem = m_selectedvariable.AccessRights;
				cmbLen.SelectedItem = (byte)m_selectedvariable.Len;
				cmbType.SelectedItem = m_selectedvariable.Type;
				cmbProtocol.SelectedItem = m_selectedvariable.Protocol;
				// Detaches the mode handler while the mode box is set, so loading a variable does
				// not trigger its save and list refill; it is called once by hand below and then
				// re-attached.
				cmbMode.SelectIndexChanged -= new SelectBox.SelectIndexChangedDelegate(cmbMode_SelectIndexChanged);
				cmbResetModify.SelectedItem = m_selectedvariable.ModifyByReset;
				cmbAlign.SelectedItem = m_selectedvariable.RightAlign;
				// Maps the two flags to a mode index: BinaryFormat gives 1, neither flag gives 0,
				// EnumMode gives 2; with both flags true the later branch wins and the index is 2.
				if (m_selectedvariable.BinaryFormat)
				{
					cmbMode.SelectedItem = 1;
				}
				if (!m_selectedvariable.BinaryFormat && !m_selectedvariable.EnumMode)
				{
					cmbMode.SelectedItem = 0;
				}
				else if (m_selectedvariable.EnumMode)
				{
					cmbMode.SelectedItem = 2;
				}
				cmbBase.SelectedItem = m_selectedvariable.Base;
				cmbBits.SelectedItem = m_selectedvariable.Bit;

				// Runs both layout handlers once by hand so the visible and enabled controls match
				// the loaded variable before the handlers are attached.
				cmbMode_SelectIndexChanged(null, null);
				cmbAccessRights_SelectIndexChanged(null, null);
				cmbAccessRights.SelectIndexChanged += new SelectBox.SelectIndexChangedDelegate(cmbAccessRights_SelectIndexChanged);
				cmbMode.SelectIndexChanged += new SelectBox.SelectIndexChangedDelegate(cmbMode_SelectIndexChanged);
				if ((int)(cmbMode.SelectedItem) == 2)
				{
					FillEnumStrings();
				}
				// Access rights can be changed only while the node has no child nodes.
				cmbAccessRights.Enabled = m_node.Nodes.Count == 0;
				RefillList();
                // An EUCode of 7 or less disables the whole variable group box.
                if (value.EUCode <= 7)
                {
                    panVariable.Enabled = false;
                }
                else
                {
                    panVariable.Enabled = true;
                }
			}
		}

		/// <summary>
		/// Read-only variables cannot be entered or modified, so the reset, cyclic and enter boxes
		/// are disabled for READABLE and enabled otherwise.
		/// </summary>
		private void cmbAccessRights_SelectIndexChanged(object sender, System.EventArgs e)
		{
			if ((HMI.AccessRights)cmbAccessRights.SelectedItem == HMI.AccessRights.READABLE)
			{
				cmbResetModify.Enabled = false;
				cmbCyclicMode.Enabled = false;
				cmbEnter.Enabled = false;
			}
			else
			{
				cmbResetModify.Enabled = true;
				cmbCyclicMode.Enabled = true;
				cmbEnter.Enabled = true;
			}
		}

		/// <summary>
		/// Refill list of operator panel variables
		/// </summary>
		protected void RefillList()
		{
			// Rebuilds the list from the node's variables so entries show their current ToString
			// text after a save. The old index is restored when still in range, otherwise the
			// first entry is selected. For example, an old index of 2 with two entries left
			// becomes 0.
			int oldsel = lstVariables.SelectedIndex;
			lstVariables.Items.Clear();
			foreach (PanelVariable pv in ((VariablesNode)m_node).Variables)
			{
				lstVariables.Items.Add(pv);
			}
			// The selection handler is detached while the index is restored, so restoring the
			// index does not run the SelectedVariable setter and save again.
			lstVariables.SelectedIndexChanged -= new EventHandler(lstVariables_SelectedIndexChanged);
			if (oldsel < lstVariables.Items.Count)
			{
				lstVariables.SelectedIndex = oldsel;
			}
			else
			{
				lstVariables.SelectedIndex = 0;
			}
			lstVariables.SelectedIndexChanged += new EventHandler(lstVariables_SelectedIndexChanged);
		}

		/// <summary>
		/// Save variable
		/// </summary>
		/// <param name="pv"></param>
		protected void SaveVariable(PanelVariable pv)
		{
			// Copies every control value into pv; a null pv is ignored.
			if (pv != null)
			{
				pv.Type = (Pin.Types)cmbType.SelectedItem;
				// The length box is written back only for string variables; other types keep the
				// Len they already have.
				if (pv.Type == Pin.Types.tString)
				{
					pv.Len = (byte)cmbLen.SelectedItem;
				}
			pv.Code = Convert.ToInt32((byte)cmbPLC.SelectedItem);
			pv.MinValue = (double)txtMin.Value;
			pv.MaxValue = (double)txtMax.Value;
			pv.Formula  = txtFormula.Text;
			pv.EU       = txtEU.Text;
			pv.ModifyByReset = (bool)cmbResetModify.SelectedItem;
			pv.RightAlign = (bool)cmbAlign.SelectedItem;
			// Parses the address text as hex, e.g. "00012A" gives 298.
			pv.Address = Convert.ToInt32(txtAddress.Text, 16);
			pv.Digits = (ushort)txtDigits.Value;
			pv.ZeroText = txtZero.Text;
			pv.OneText = txtOne.Text;
			pv.Bit = (int)cmbBits.SelectedItem;
			pv.AccessRights = (HMI.AccessRights)cmbAccessRights.SelectedItem;
			pv.CyclicMode = (bool)cmbCyclicMode.SelectedItem;
			pv.EnterMode = (bool)cmbEnter.SelectedItem;
				// Finds pv's list position, because display area i belongs to list entry i;
				// StartData then takes that area's start character.
				int i = 0;
				foreach (PanelVariable p in lstVariables.Items)
				{
					if (p == pv)
					{
						break;
					}
					i++;
				}
			pv.StartData = display.Areas[i].StartChar;

				// Turns the mode index back into the two flags; only enum mode rebuilds
				// EnumStrings from the enum list.
				if ((int)cmbMode.SelectedItem == 1)
				{
					pv.BinaryFormat = true;
					pv.EnumMode = false;
				}				
				else if ((int)cmbMode.SelectedItem == 0)
				{
					pv.BinaryFormat = false;
					pv.EnumMode = false;
				}
				else if ((int)(cmbMode.SelectedItem) == 2)
				{
					pv.BinaryFormat = false;
					pv.EnumMode = true;
					pv.EnumStrings = CreateEnumString();
				}
				pv.Base = (byte)cmbBase.SelectedItem;
				pv.Protocol = (OperatorPanel.Protocols)cmbProtocol.SelectedItem;
			}
		}
		#endregion

		#region Constructor

		/// <summary>
		/// Standard constructor
		/// </summary>
		public UIPanelNodeEditVariables() : base()
		{
			// MAXCOLUMNS is static, so setting it here before the designer code runs affects every
			// Display in the process.
			RalroVio.Controls.Display.MAXCOLUMNS = 24;
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
		}

		/// <summary>
		/// Standard constructor
		/// </summary>
		public UIPanelNodeEditVariables(BaseNode node, Project project) : base()
		{
			RalroVio.Controls.Display.MAXCOLUMNS = 24;
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			// m_node must be set before Init and before the fills below, which read its Variables,
			// Speed, DisplayViewType and String.
			m_node = node;
			Init();

			m_selectArea = 0;
			lstEnumStrings.DoubleClick += new EventHandler(lstEnumStrings_DoubleClick);

			// Entry 0 carries a resource label; each project PLC follows with its code as two hex
			// digits, e.g. code 10 shows "0AH".
			cmbPLC.AddItem((byte)0, App.Resources.GetString("STRING_DISPLAY"));
			foreach (PLC plc in project.PLCs)
			{
				cmbPLC.AddItem(plc.Code, string.Format("{0:X2}H", plc.Code));
			}
			cmbAccessRights.AddItem(HMI.AccessRights.READABLE,  "Read");
			cmbAccessRights.AddItem(HMI.AccessRights.WRITEABLE, "Read/Write");
			cmbEnter.AddItem(true,  App.Resources.GetString("STRING_PANEL_ENTERSTILL"));
			cmbEnter.AddItem(false, App.Resources.GetString("STRING_PANEL_ENTEREXIT"));
            cmbSpeed.AddItem((byte)1, App.Resources.GetString("STRING_PANEL_SPEED_1"));
            cmbSpeed.AddItem((byte)2, App.Resources.GetString("STRING_PANEL_SPEED_2"));
            cmbSpeed.AddItem((byte)0, App.Resources.GetString("STRING_PANEL_SPEED_0"));
            cmbSpeed.AddItem((byte)3, App.Resources.GetString("STRING_PANEL_SPEED_3"));
            cmbSpeed.SelectedItem = node.Speed;

            cmbCyclicMode.AddItem(false, App.Resources.GetString("STRING_NO"));
			cmbCyclicMode.AddItem(true,  App.Resources.GetString("STRING_YES"));
			cmbBits.AddItem(0, "Bit 0");
			cmbBits.AddItem(1, "Bit 1");
			cmbBits.AddItem(2, "Bit 2");
			cmbBits.AddItem(3, "Bit 3");
			cmbBits.AddItem(4, "Bit 4");
			cmbBits.AddItem(5, "Bit 5");
			cmbBits.AddItem(6, "Bit 6");
			cmbBits.AddItem(7, "Bit 7");
			// SEA displays offer string lengths 1 to 23; other views offer 1 to 47.
			if (m_node.DisplayViewType == BaseNode.DisplayViewTypes.SEA)
			{
				for (byte i = 1; i < 24; i++)
				{
					cmbLen.AddItem(i, i.ToString());
				}
			}
			else
			{
				for (byte i = 1; i < 48; i++)
				{
					cmbLen.AddItem(i, i.ToString());
				}
			}

			cmbProtocol.AddItem(OperatorPanel.Protocols.EZ80, "Modbus eZ");
			cmbProtocol.AddItem(OperatorPanel.Protocols.MODBUS, "Modbus RTU");
			cmbProtocol.AddItem(OperatorPanel.Protocols.MODULO, "Modbus eX");
			// The base box carries 10, 16, 2 and 255 as byte values, and SaveVariable casts its
			// selection back to byte.
			cmbBase.AddItem((byte)10, "Dec");
			cmbBase.AddItem((byte)16, "Hex");
			cmbBase.AddItem((byte)2, "Bin");
			cmbBase.AddItem((byte)255, "Ascii");

			cmbResetModify.AddItem(false, App.Resources.GetString("STRING_NO"));
			cmbResetModify.AddItem(true, App.Resources.GetString("STRING_YES"));

			cmbAlign.AddItem(false, App.Resources.GetString("STRING_ALIGNLEFT"));
			cmbAlign.AddItem(true, App.Resources.GetString("STRING_ALIGNRIGHT"));

			// The mode values 0, 1 and 2 are the same indices used by the SelectedVariable setter
			// and SaveVariable.
			cmbMode.AddItem(0, App.Resources.GetString("STRING_ENGMODE"));
			cmbMode.AddItem(1, App.Resources.GetString("STRING_BINARYMODE"));
			cmbMode.AddItem(2, App.Resources.GetString("STRING_ENUMMODE"));
			cmbMode.SelectIndexChanged += new SelectBox.SelectIndexChangedDelegate(cmbMode_SelectIndexChanged);

			// Types 0 to 10 are added by number with their names from Pin.TypeStrings, then
			// tString by name.
			cmbType.AddItem((Pin.Types)0, Pin.TypeStrings[0]);
			cmbType.AddItem((Pin.Types)1, Pin.TypeStrings[1]);
			cmbType.AddItem((Pin.Types)2, Pin.TypeStrings[2]);
			cmbType.AddItem((Pin.Types)3, Pin.TypeStrings[3]);
			cmbType.AddItem((Pin.Types)4, Pin.TypeStrings[4]);
			cmbType.AddItem((Pin.Types)5, Pin.TypeStrings[5]);
			cmbType.AddItem((Pin.Types)6, Pin.TypeStrings[6]);
			cmbType.AddItem((Pin.Types)7, Pin.TypeStrings[7]);
			cmbType.AddItem((Pin.Types)8, Pin.TypeStrings[8]);
			cmbType.AddItem((Pin.Types)9, Pin.TypeStrings[9]);
			cmbType.AddItem((Pin.Types)10, Pin.TypeStrings[10]);
            cmbType.AddItem(Pin.Types.tString, Pin.TypeStrings[(int)Pin.Types.tString]);

			cmbType.SelectIndexChanged += new SelectBox.SelectIndexChangedDelegate(cmbType_SelectIndexChanged);


			// Leaving any of these fields saves the selected variable and refreshes the list text.
			txtEU.LostFocus       += new EventHandler(EU_LostFocus);
			txtMin.LostFocus      += new EventHandler(EU_LostFocus);
			txtMax.LostFocus      += new EventHandler(EU_LostFocus);
			txtFormula.LostFocus  += new EventHandler(EU_LostFocus);
			txtZero.LostFocus     += new EventHandler(EU_LostFocus);
			txtOne.LostFocus      += new EventHandler(EU_LostFocus);
			txtDigits.LostFocus   += new EventHandler(EU_LostFocus);

			// fill list of operator panel variables

			int n = 0;
			// Loads each variable into the list and prepares display area n for variable n. A
			// StartData of -1 means no position, so that area stays as it is; other values enable
			// the area at that start character.
			foreach (PanelVariable pv in ((VariablesNode)m_node).Variables)
			{
				lstVariables.Items.Add(pv);
				if (pv.StartData != -1)
				{
					display.Areas[n].Enable = true;
					display.Areas[n].StartChar = pv.StartData;
				}
				
				display.Areas[n].TestString = pv.GetStandardEUDisplayString(pv.Type);
				n++;
			}
			lstVariables.SelectedIndexChanged += new EventHandler(lstVariables_SelectedIndexChanged);
			lstVariables.Click				  += new EventHandler(lstVariables_Click);
			// Set after the selection handler is attached, so this call loads the first variable
			// into the controls through the setter.
			lstVariables.SelectedIndex = 0;

			display.DragEnter   += new DragEventHandler(display_DragEnter);
			display.DragOver    += new DragEventHandler(display_DragOver);
			display.DragDrop	+= new DragEventHandler(display_DragDrop);

			lstVariables.MouseMove   += new MouseEventHandler(lstVariables_MouseMove);

			display.ControlAreas();

			cmbBase.SelectIndexChanged += new SelectBox.SelectIndexChangedDelegate(cmbBase_SelectIndexChanged);

			// txtMin and txtMax also have EU_LostFocus attached earlier; handlers run in the order
			// they were added, so the save runs before the clamp and a clamped value is saved only
			// at the next save.
			txtMin.LostFocus      += new EventHandler(txtMinMax_LostFocus);
			txtMax.LostFocus      += new EventHandler(txtMinMax_LostFocus);

			m_oldtext = m_node.String;
			display.SelectedArea = 0;

			// Applies the type-dependent layout for the variable loaded above.
			cmbType_SelectIndexChanged(null, null);
		}

		/// <summary>
		/// A click in the list saves and refreshes through the mode handler.
		/// </summary>
		private void lstVariables_Click(object sender, System.EventArgs e)
		{
			cmbMode_SelectIndexChanged(null, null);
		}

		/// <summary>
		/// In enum mode the maximum comes from the enum count rather than from the type limits, so
		/// the enum list is reloaded instead of clamping.
		/// </summary>
		private void txtMinMax_LostFocus(object sender, System.EventArgs e)
		{
			if ((int)cmbMode.SelectedItem != 2)
			{
				CheckMinMax();
			}
			else
			{
				FillEnumStrings();
			}
		}

		private void cmbBase_SelectIndexChanged(object sender, System.EventArgs e)
		{
			EU_LostFocus(null, null);
		}

		/// <summary>
		/// Clears the enum list before the layout update, reloads it only in enum mode, and then
		/// saves and refreshes. FillEnumStrings reads the stored EnumStrings before SaveVariable
		/// writes them back, so the saved text is the one just loaded.
		/// </summary>
		private void cmbMode_SelectIndexChanged(object sender, System.EventArgs e)
		{
			lstEnumStrings.Items.Clear();
			CheckEnableControls();
			if ((int)(cmbMode.SelectedItem) == 2)
			{
				FillEnumStrings();
			}
			SaveVariable(SelectedVariable);
			RefillList();
		}

		/// <summary>
		/// Non-bool types switch controls by mode. Binary mode enables only the base box,
		/// engineering mode enables formula, digits and unit, and enum mode shows the enum list and
		/// buttons. Bool types get the same layout as the bool branch of
		/// cmbType_SelectIndexChanged.
		/// </summary>
		private void CheckEnableControls()
		{
			if ((Pin.Types)cmbType.SelectedItem != Pin.Types.tBool)
			{
				if ((int)cmbMode.SelectedItem == 1)
				{
					cmbType.Enabled = true;
					txtMax.Enabled = true;
					txtDigits.Visible  = true;
					lblDigits.Visible = true;
					lblBase.Visible = true;
					cmbBase.Visible = true;
					txtEU.Visible  = true;
					lblEU.Visible = true;
					txtFormula.Visible  = true;
					lblFormula.Visible = true;
					btnDeleteString.Visible = false;
					btnAddString.Visible = false;
					lstEnumStrings.Visible = false;
					lblBase.Enabled = true;
					cmbBase.Enabled = true;
					txtFormula.Enabled = false;
					lblFormula.Enabled = false;
					txtDigits.Enabled = false;
					lblDigits.Enabled  = false;
					txtEU.Enabled  = false;
					lblEU.Enabled = false;
				}
				else if ((int)cmbMode.SelectedItem == 0)
				{
					cmbType.Enabled = true;
					txtMax.Enabled = true;
					txtDigits.Visible  = true;
					lblDigits.Visible = true;
					lblBase.Visible = true;
					cmbBase.Visible = true;
					txtEU.Visible  = true;
					lblEU.Visible = true;
					txtFormula.Visible  = true;
					lblFormula.Visible = true;
					btnDeleteString.Visible = false;
					btnAddString.Visible = false;
					lstEnumStrings.Visible = false;
					lblBase.Enabled = false;
					cmbBase.Enabled = false;
					txtFormula.Enabled = true;
					lblFormula.Enabled = true;
					txtDigits.Enabled = true;
					lblDigits.Enabled  = true;
					txtEU.Enabled  = true;
					lblEU.Enabled = true;
				}
				else if ((int)(cmbMode.SelectedItem) == 2)
				{
					// Enum mode forces the byte type and locks the type box; the maximum is
					// disabled because it is derived from the enum count.
					cmbType.SelectedItem = Pin.Types.tByte;
					cmbType.Enabled = false;
					txtDigits.Visible  = false;
					lblDigits.Visible = false;
					lblBase.Visible = false;
					cmbBase.Visible = false;
					txtEU.Visible  = false;
					lblEU.Visible = false;
					txtFormula.Visible  = false;
					lblFormula.Visible = false;
					btnDeleteString.Visible = true;
					btnAddString.Visible = true;
					lstEnumStrings.Visible = true;
					lblBase.Enabled = false;
					cmbBase.Enabled = false;
					lblBase.Enabled = true;
					cmbBase.Enabled = true;
					txtMax.Enabled = false;
					txtFormula.Enabled = false;
					lblFormula.Enabled = false;
					txtDigits.Enabled = false;
					lblDigits.Enabled  = false;
					txtEU.Enabled  = false;
					lblEU.Enabled = false;
				}
			}
			else
			{
				btnDeleteString.Visible = false;
				btnAddString.Visible = false;
				lstEnumStrings.Visible = false;
				cmbBits.Visible = true;
				lblBits.Visible = true;
				lblBase.Visible = false;
				cmbBase.Visible = false;
				lblMode.Visible = false;
				cmbMode.Visible = false;
				cmbResetModify.Visible = true;
				cmbCyclicMode.Visible = true;
				cmbEnter.Visible = true;
				cmbAlign.Visible = true;
				lblCyclic.Visible = false;
				lblAlign.Visible = true;
				lblEnter.Visible = true;
				lblCyclic.Visible = true;
				lblOnlyReset.Visible = true;
				txtMin.Visible  = false;
				lblMin.Visible = false;
				txtMax.Visible  = false;
				lblMax.Visible = false;
				txtFormula.Visible  = false;
				lblFormula.Visible = false;
				txtDigits.Visible  = false;
				lblDigits.Visible = false;
				txtEU.Visible  = false;
				lblEU.Visible = false;
				cmbLen.Visible = false;
				lblLen.Visible = false;
				txtZero.Visible = true;
				lblZero.Visible = true;
				txtOne.Visible = true;
				lblOne.Visible = true;
				cmbAccessRights.Enabled = true;
			}
		}

		private void display_DragEnter(object sender, DragEventArgs e)
		{
			// FindSelectChar gives the character under the cursor or -1 outside the text. The drop
			// is refused when the dragged area would run past MaxChars. For example, with length 5
			// and MaxChars 24, start 20 ends at 24 and is refused, while start 19 ends at 23 and
			// is accepted.
			Point p = display.PointToClient(new Point(e.X, e.Y));
			int i = display.FindSelectChar(p.X, p.Y);
			if (i == -1)
			{
				e.Effect = DragDropEffects.None;
				return;
			}
			if (i + (display.Areas[m_selectArea].Length - 1) >= display.MaxChars)
			{
				e.Effect = DragDropEffects.None;
				return;
			}
			e.Effect = DragDropEffects.Move;
		}

		private void display_DragOver(object sender, DragEventArgs e)
		{
			// Repeats the DragEnter test at every move so the cursor effect follows the current
			// character.
			Point p = display.PointToClient(new Point(e.X, e.Y));
			int i = display.FindSelectChar(p.X, p.Y);
			if (i == -1)
			{
				e.Effect = DragDropEffects.None;
				return;
			}
			if (i + (display.Areas[m_selectArea].Length - 1) >= display.MaxChars)
			{
				e.Effect = DragDropEffects.None;
				return;
			}
			e.Effect = DragDropEffects.Move;
		}

		private void display_DragDrop(object sender, DragEventArgs e)
		{
			// Does not read the dragged data; the area moved is m_selectArea, chosen when the drag
			// started. The previous span is kept in OldStartChar and OldEndChar.
			Point p = display.PointToClient(new Point(e.X, e.Y));
			int i = display.FindSelectChar(p.X, p.Y);
			if (i != -1)
			{
				if (i + (display.Areas[m_selectArea].Length - 1) < display.MaxChars)
				{
					display.Areas[m_selectArea].Enable = true;
					display.Areas[m_selectArea].OldStartChar = display.Areas[m_selectArea].StartChar;
					display.Areas[m_selectArea].OldEndChar = display.Areas[m_selectArea].EndChar;
					display.Areas[m_selectArea].TestString = display.Areas[m_selectArea].TestString;
					display.Areas[m_selectArea].StartChar = i;
					// The end follows the text length, e.g. start 3 with a 6-character text ends
					// at 8.
					display.Areas[m_selectArea].EndChar = display.Areas[m_selectArea].StartChar + display.Areas[m_selectArea].TestString.Length - 1;
					display.ControlAreas();
					display.Invalidate();
				}
			}
		}

		/// <summary>
		/// A right-button move starts the drag. It first gives the selected variable's area its
		/// ToString text, which sets the length the drag handlers test.
		/// </summary>
		private void lstVariables_MouseMove(object sender, MouseEventArgs e)
		{
			if (e.Button == MouseButtons.Right)
			{
				m_selectArea = lstVariables.SelectedIndex;
				display.Areas[m_selectArea].TestString = SelectedVariable.ToString();
				display.ControlAreas();
				lstVariables.DoDragDrop(lstVariables.SelectedIndex, DragDropEffects.All);
			}
		}

		#endregion

		#region Events

		/// <summary>
		/// Shared lost-focus handler: saves the selected variable, then rebuilds the list so
		/// entries show the new text.
		/// </summary>
		private void EU_LostFocus(object sender, System.EventArgs e)
		{
			SaveVariable(SelectedVariable);
			RefillList();
		}

		/// <summary>
		/// Shows or hides controls for bool, string and all other types. The string branch forces
		/// read-only access and locks that box. Other types re-enable access rights and clamp min
		/// and max. CheckEnableControls then applies the mode-dependent part.
		/// </summary>
		private void cmbType_SelectIndexChanged(object sender, System.EventArgs e)
		{
			if ((Pin.Types)cmbType.SelectedItem == Pin.Types.tBool)
			{
				cmbBits.Visible = true;
				lblBits.Visible = true;
				lblBase.Visible = false;
				cmbBase.Visible = false;
				lblMode.Visible = false;
				cmbMode.Visible = false;
				cmbResetModify.Visible = true;
				cmbCyclicMode.Visible = true;
				cmbEnter.Visible = true;
				cmbAlign.Visible = true;
				lblCyclic.Visible = false;
				lblAlign.Visible = true;
				lblEnter.Visible = true;
				lblCyclic.Visible = true;
				lblOnlyReset.Visible = true;
				txtMin.Visible  = false;
				lblMin.Visible = false;
				txtMax.Visible  = false;
				lblMax.Visible = false;
				txtFormula.Visible  = false;
				lblFormula.Visible = false;
				txtDigits.Visible  = false;
				lblDigits.Visible = false;
				txtEU.Visible  = false;
				lblEU.Visible = false;
				cmbLen.Visible = false;
				lblLen.Visible = false;
				txtZero.Visible = true;
				lblZero.Visible = true;
				txtOne.Visible = true;
				lblOne.Visible = true;
				cmbAccessRights.Enabled = true;
			}
			else if ((Pin.Types)cmbType.SelectedItem == Pin.Types.tString)
			{
				cmbMode.SelectedItem = true;
				cmbBase.SelectedItem = 255;
				cmbAccessRights.SelectedItem = HMI.AccessRights.READABLE;
				cmbAccessRights.Enabled = false;
				cmbResetModify.Visible = false;
				cmbCyclicMode.Visible = false;
				cmbEnter.Visible = false;
				lblBase.Visible = false;
				cmbBase.Visible = false;
				lblMode.Visible = false;
				cmbMode.Visible = false;
				lblOnlyReset.Visible = false;
				cmbAlign.Visible = false;
				lblCyclic.Visible = false;
				lblAlign.Visible = false;
				lblEnter.Visible = false;
				lblCyclic.Visible = false;
				cmbLen.Visible = true;
				lblLen.Visible = true;
				txtMin.Visible  = false;
				lblMin.Visible = false;
				txtMax.Visible  = false;
				lblMax.Visible = false;
				txtFormula.Visible  = false;
				lblFormula.Visible = false;
				txtDigits.Visible  = false;
				lblDigits.Visible = false;
				txtEU.Visible  = false;
				lblEU.Visible = false;
				txtZero.Visible = false;
				lblZero.Visible = false;
				txtOne.Visible = false;
				lblOne.Visible = false;
				cmbBits.Visible = false;
				lblBits.Visible = false;
			}
			else
			{
				cmbAccessRights.Enabled = true;
				lblBase.Visible = true;
				cmbBase.Visible = true;
				lblMode.Visible = true;
				cmbMode.Visible = true;
				cmbResetModify.Visible = true;
				cmbCyclicMode.Visible = true;
				cmbEnter.Visible = true;
				cmbAlign.Visible = true;
				lblCyclic.Visible = true;
				lblAlign.Visible = true;
				lblEnter.Visible = true;
				lblCyclic.Visible = true;
				cmbLen.Visible = false;
				lblLen.Visible = false;
				lblOnlyReset.Visible = true;
				cmbBits.Visible = false;
				lblBits.Visible = false;
				txtMin.Visible  = true;
				lblMin.Visible = true;
				txtMax.Visible  = true;
				lblMax.Visible = true;
				txtFormula.Visible  = true;
				lblFormula.Visible = true;
				txtDigits.Visible  = true;
				lblDigits.Visible = true;
				txtEU.Visible  = true;
				lblEU.Visible = true;
				txtZero.Visible = false;
				lblZero.Visible = false;
				txtOne.Visible = false;
				lblOne.Visible = false;
				CheckMinMax();
			}
			CheckEnableControls();
		}

		/// <summary>
		/// Clamps the range text to the limits of the selected type in Pin.MinValues and
		/// Pin.MaxValues. With limits 0..255, min 300 and max 200 give min "0" and max 200. Text
		/// that does not parse leaves both fields unchanged, because the catch swallows the error.
		/// Limits are written as long, dropping any fraction.
		/// </summary>
		private void CheckMinMax()
		{
			try
			{
				Double	minvalue = Pin.MinValues[(int)(Pin.Types)cmbType.SelectedItem];
				Double	maxvalue = Pin.MaxValues[(int)(Pin.Types)cmbType.SelectedItem];
				Double tmpmin = double.Parse(txtMin.Text);
				Double	tmpmax = double.Parse(txtMax.Text);
				if (tmpmin > tmpmax)
				{
					txtMin.Text = ((long)minvalue).ToString();
				}
				if (tmpmin < minvalue)
				{
					txtMin.Text = ((long)minvalue).ToString();
				}
				if (tmpmax > maxvalue)
				{
					txtMax.Text = ((long)maxvalue).ToString();
				}
			}
			catch
			{

			}
		}

		/// <summary>
		/// Selecting an entry saves the previous variable through the setter and highlights its
		/// display area. Remove needs more than one entry, and add allows at most four.
		/// </summary>
		private void lstVariables_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			if (lstVariables.SelectedItem != null)
			{
				SelectedVariable = (PanelVariable)lstVariables.SelectedItem;
				display.SelectedArea = lstVariables.SelectedIndex;
			}
			btnRemoveVar.Enabled = (lstVariables.SelectedItem != null && lstVariables.Items.Count > 1);
			btnAddVar.Enabled = lstVariables.Items.Count < 4;
		}

		private void btnAddVar_Click(object sender, System.EventArgs e)
		{
			// The limit of four matches the four display areas cleared by ResetVariables.
			if (lstVariables.Items.Count <= 3)
			{
				// Neue Variable an den Node anhängen
				PanelVariable np = new PanelVariable();
				// The new variable goes into both the list and the node, then the association
				// dialog opens at once.
				lstVariables.Items.Add(np);
				((VariablesNode)m_node).Variables.Add(np);
				lstVariables.SelectedIndex = lstVariables.Items.Count - 1;
				SelectedVariable = np;
				btnSelectVariable.PerformClick();
			}
		}

		private void RemoveVar_Click(object sender, System.EventArgs e)
		{

			if (SelectedVariable != null && lstVariables.Items.Count > 1)
			{
				PanelVariable pv = SelectedVariable;
				if (MessageBox.Show(App.Resources.GetString("QUESTION_DELETEPANELVARIABLE"), App.Resources.GetString("MESSAGE_CAPTION_PANEL"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
				{
					// Variables are tied to display areas by list position, so removing one shifts
					// the mapping; every position is reset before the button states are refreshed.
					lstVariables.Items.Remove(SelectedVariable);
					lstVariables.SelectedItem = lstVariables.Items[0];
					lstVariables.SelectedIndex = 0;
					((VariablesNode)m_node).Variables.Remove(pv);
					ResetVariables();
					lstVariables_SelectedIndexChanged(null, null);
				}
			}
		}


		private void btnReset_Click(object sender, System.EventArgs e)
		{
			if (MessageBox.Show(App.Resources.GetString("QUESTION_DELETEPANELPOSITIONS"), App.Resources.GetString("MESSAGE_CAPTION_PANEL"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
			{
				ResetVariables();
			}
		}

		/// <summary>
		/// Clears the placement of all four areas and sets StartData to -1 on every variable, which
		/// the constructor reads as not placed; the display text goes back to m_oldtext.
		/// </summary>
		private void ResetVariables()
		{
			display.Areas[0].Enable = false;
			display.Areas[1].Enable = false;
			display.Areas[2].Enable = false;
			display.Areas[3].Enable = false;

			display.Areas[0].StartChar = -1;
			display.Areas[1].StartChar = -1;
			display.Areas[2].StartChar = -1;
			display.Areas[3].StartChar = -1;

			foreach (PanelVariable pv in lstVariables.Items)
			{
				pv.StartData = -1;
			}
			display.Text = m_oldtext;
			display.ControlAreas();
			display.SelectedArea = -1;
		}

		/// <summary>
		/// Single-variable form of the reset, for area n and list entry n only.
		/// </summary>
		private void ResetVariables(int n)
		{
			display.Areas[n].Enable = false;
			display.Areas[n].StartChar = -1;
			(lstVariables.Items[n] as PanelVariable).StartData = -1;
			display.Text = m_oldtext;
			display.ControlAreas();
			display.SelectedArea = -1;
		}

		// OK
		private void btnOK_Click(object sender, System.EventArgs e)
		{
			// Saves node data through the base class, then the refresh speed, then the selected
			// variable; setting DialogResult closes the modal dialog.
			Save();
			m_node.Speed = (byte)cmbSpeed.SelectedItem;
			SaveVariable(SelectedVariable);
			DialogResult = DialogResult.OK;
		}

		private void FillEnumStrings()
		{
			lstEnumStrings.Items.Clear();
			// Entries are separated by char 0xFF. An empty stored string gives one default entry
			// "en1". The maximum becomes min plus count minus 1, e.g. min 0 with three entries
			// gives max 2.
			string[] enums = SelectedVariable.EnumStrings.Split((char)0xff);
			if (enums.Length == 0)
			{
				lstEnumStrings.Items.Add("en1");
			}
			else if (enums.Length == 1 && enums[0] == "")
			{
				lstEnumStrings.Items.Add("en1");
			}
			else
			{
				for (int i = 0; i < enums.Length; i++)
				{
					lstEnumStrings.Items.Add(enums[i]);
				}
			}
			txtMax.Value = (double)txtMin.Value + lstEnumStrings.Items.Count - 1;
		}


		private void btnAddString_Click(object sender, System.EventArgs e)
		{
			// The joined length, separators included, must be under 23 before an entry is added;
			// new entries are named by position, e.g. two entries give "en3".
			if (CreateEnumString().Length < 23)
			{
				lstEnumStrings.Items.Add("en" + (lstEnumStrings.Items.Count + 1).ToString());
				txtMax.Value = (double)txtMin.Value + lstEnumStrings.Items.Count - 1;
				SelectedVariable.EnumStrings = CreateEnumString();
			}
			else
			{
				MessageBox.Show(App.Resources.GetString("MESSAGE_ENUMSFULL"), App.Resources.GetString("MESSAGE_CAPTION_PANEL"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
			}	
		}

		private void lstEnumStrings_DoubleClick(object sender, System.EventArgs e)
		{
			if (lstEnumStrings.SelectedItem != null)
			{
				string oldString = (string)lstEnumStrings.SelectedItem;
				Rename name = new Rename(oldString);
				if (name.ShowDialog(this) == DialogResult.OK)
				{
					// Checks the joined length after replacing the old text with the new one, e.g.
					// 20 - 3 + 8 = 25 passes the limit of 26.
					if ((CreateEnumString().Length - oldString.Length + name.newName.Length) < 26)
					{
						int index = lstEnumStrings.SelectedIndex;
						lstEnumStrings.Items.RemoveAt(index);
						lstEnumStrings.Items.Insert(index, name.newName);
						SelectedVariable.EnumStrings = CreateEnumString();
					}
					else
					{
						MessageBox.Show(App.Resources.GetString("MESSAGE_ENUMSFULL"), App.Resources.GetString("MESSAGE_CAPTION_PANEL"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
					}
				}
			}
		}

		/// <summary>
		/// Joins the entries with 0xFF between them and none at the end: "A","B","C" gives a
		/// 5-character string, and an empty list gives "".
		/// </summary>
		private string CreateEnumString()
		{
			string ss = "";
			for (int i = 0; i < lstEnumStrings.Items.Count; i++)
			{
				if (i < lstEnumStrings.Items.Count - 1)
				{
					ss = ss + lstEnumStrings.Items[i]?.ToString() + (char)0xff;
				}
				else
				{
					ss += lstEnumStrings.Items[i]?.ToString();
				}
			}
			return ss;
		}

		private void btnDeleteString_Click(object sender, System.EventArgs e)
		{
			if (lstEnumStrings.SelectedItem != null)
			{
				// The entry is removed only after confirmation, but the maximum is recomputed
				// either way.
				if (MessageBox.Show(App.Resources.GetString("QUESTION_DELETEENUMSTRING"), App.Resources.GetString("MESSAGE_CAPTION_PANEL"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
				{
					lstEnumStrings.Items.Remove(lstEnumStrings.SelectedItem);
					SelectedVariable.EnumStrings = CreateEnumString();
				}
				txtMax.Value = (double)txtMin.Value + lstEnumStrings.Items.Count - 1;
			}
		}

		private void btnSelectVariable_Click(object sender, System.EventArgs e)
		{
			UISelectVariable f = new UISelectVariable();
			if (f.ShowDialog(this) == DialogResult.OK)
			{
				// A digital node sets length 1 and copies bit and texts; an analog node copies
				// range, formula, unit and digits and takes its length from Pin.TypeLen. In both
				// cases any access right other than READABLE becomes WRITEABLE.
				if (f.SelectedNode is HMIDigitalNode)
				{
					HMIDigitalNode dnode = f.SelectedNode as HMIDigitalNode;
					m_selectedvariable.Code = dnode.Code;
					m_selectedvariable.Address = dnode.Address;
					m_selectedvariable.Bit = dnode.Bit;
					m_selectedvariable.OneText = dnode.OneText;
					m_selectedvariable.ZeroText = dnode.ZeroText;
                    m_selectedvariable.AccessRights = dnode.AccessRights == HMI.AccessRights.READABLE
                        ? HMI.AccessRights.READABLE : HMI.AccessRights.WRITEABLE;
					m_selectedvariable.Type = dnode.Type;
					m_selectedvariable.Len  = 1;
				}
				else if (f.SelectedNode is HMIAnalogNode)
				{
					HMIAnalogNode anode = f.SelectedNode as HMIAnalogNode;
					m_selectedvariable.Code = anode.Code;
					m_selectedvariable.Address = anode.Address;
					m_selectedvariable.Type = anode.Type;
					m_selectedvariable.EU = anode.EU;
					m_selectedvariable.MinValue = anode.MinValue;
					m_selectedvariable.MaxValue = anode.MaxValue;
					m_selectedvariable.Formula = anode.Formula;
					m_selectedvariable.Digits = anode.Digits;
					m_selectedvariable.Len = Pin.TypeLen[(byte)anode.Type];
                    m_selectedvariable.AccessRights = anode.AccessRights == HMI.AccessRights.READABLE
                        ? HMI.AccessRights.READABLE : HMI.AccessRights.WRITEABLE;
				}
				// Assigning the same object skips the save in the setter, so the controls reload
				// from the copied fields instead of overwriting them; the variable's display
				// position is then cleared.
				SelectedVariable = m_selectedvariable;
				display.SelectedArea = lstVariables.SelectedIndex;
				ResetVariables(lstVariables.SelectedIndex);
			}
		}
		#endregion

		#region Dispose

		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components;

		/// <summary>
		/// Entry order matches display area indices.
		/// </summary>
		private System.Windows.Forms.ListBox lstVariables;
		private System.Windows.Forms.GroupBox groupBox2;
		protected RalroVio.Controls.exButton btnRemoveVar;
		protected RalroVio.Controls.exButton btnAddVar;
		private System.Windows.Forms.GroupBox panVariable;
		internal RalroVio.Controls.ExTextBox txtDigits;
		private System.Windows.Forms.Label lblDigits;
		internal RalroVio.Controls.ExTextBox txtMax;
		private System.Windows.Forms.Label lblMax;
		internal RalroVio.Controls.ExTextBox txtMin;
		private System.Windows.Forms.Label lblMin;
		private System.Windows.Forms.Label lblEU;
		private System.Windows.Forms.Label label5;
		private RalroVio.Controls.SelectBox cmbType;
		internal RalroVio.Controls.ExTextBox txtEU;
		internal RalroVio.Controls.ExTextBox txtFormula;
		private System.Windows.Forms.Label lblFormula;
		private System.Windows.Forms.Label lblPLC;
		private RalroVio.Controls.SelectBox cmbPLC;
		internal RalroVio.Controls.ExTextBox txtAddress;
		private System.Windows.Forms.Label lblAddress;
		private System.Windows.Forms.Label label3;
		private RalroVio.Controls.SelectBox cmbAccessRights;
		internal RalroVio.Controls.ExTextBox txtZero;
		private System.Windows.Forms.Label lblZero;
		internal RalroVio.Controls.ExTextBox txtOne;
		private System.Windows.Forms.Label lblOne;
		private System.Windows.Forms.Label lblBits;
		private RalroVio.Controls.SelectBox cmbBits;
		protected RalroVio.Controls.exButton btnReset;
		private RalroVio.Controls.SelectBox cmbBase;
		private System.Windows.Forms.Label lblOnlyReset;
		private RalroVio.Controls.SelectBox cmbResetModify;
		private System.Windows.Forms.Label label2;
		private RalroVio.Controls.SelectBox cmbAlign;
		private System.Windows.Forms.Label lblBase;
		private System.Windows.Forms.Label lblMode;
		private RalroVio.Controls.SelectBox cmbMode;
		private RalroVio.Controls.SelectBox cmbProtocol;
		private System.Windows.Forms.Label label6;
		private RalroVio.Controls.SelectBox cmbSpeed;
		private System.Windows.Forms.Label label7;
		private RalroVio.Controls.SelectBox cmbEnter;
		private System.Windows.Forms.Label lblEnter;
		private System.Windows.Forms.Label lblAlign;
		private RalroVio.Controls.SelectBox cmbCyclicMode;
		private System.Windows.Forms.Label lblCyclic;
		private System.Windows.Forms.Label lblLen;
		private RalroVio.Controls.SelectBox cmbLen;
		/// <summary>
		/// Holds the enum texts of the selected variable; CreateEnumString builds the stored string
		/// from it.
		/// </summary>
		private System.Windows.Forms.ListBox lstEnumStrings;
		protected RalroVio.Controls.exButton btnDeleteString;
		protected RalroVio.Controls.exButton btnAddString;
		private System.Windows.Forms.Label label4;
		protected RalroVio.Controls.exButton btnSelectVariable;

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// The container is disposed only on an explicit dispose, not from a finalizer.
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#endregion

		#region Windows Forms Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            this.lstVariables = new System.Windows.Forms.ListBox();
            this.groupBox2 = new System.Windows.Forms.GroupBox();
            this.label4 = new System.Windows.Forms.Label();
            this.cmbSpeed = new RalroVio.Controls.SelectBox();
            this.btnReset = new RalroVio.Controls.exButton();
            this.label7 = new System.Windows.Forms.Label();
            this.btnRemoveVar = new RalroVio.Controls.exButton();
            this.btnAddVar = new RalroVio.Controls.exButton();
            this.panVariable = new System.Windows.Forms.GroupBox();
            this.btnDeleteString = new RalroVio.Controls.exButton();
            this.btnAddString = new RalroVio.Controls.exButton();
            this.lstEnumStrings = new System.Windows.Forms.ListBox();
            this.cmbCyclicMode = new RalroVio.Controls.SelectBox();
            this.lblCyclic = new System.Windows.Forms.Label();
            this.lblAlign = new System.Windows.Forms.Label();
            this.cmbEnter = new RalroVio.Controls.SelectBox();
            this.lblEnter = new System.Windows.Forms.Label();
            this.cmbProtocol = new RalroVio.Controls.SelectBox();
            this.lblOnlyReset = new System.Windows.Forms.Label();
            this.cmbResetModify = new RalroVio.Controls.SelectBox();
            this.cmbAlign = new RalroVio.Controls.SelectBox();
            this.lblBase = new System.Windows.Forms.Label();
            this.cmbBase = new RalroVio.Controls.SelectBox();
            this.cmbBits = new RalroVio.Controls.SelectBox();
            this.txtZero = new RalroVio.Controls.ExTextBox();
            this.label3 = new System.Windows.Forms.Label();
            this.cmbAccessRights = new RalroVio.Controls.SelectBox();
            this.lblPLC = new System.Windows.Forms.Label();
            this.cmbPLC = new RalroVio.Controls.SelectBox();
            this.txtAddress = new RalroVio.Controls.ExTextBox();
            this.lblAddress = new System.Windows.Forms.Label();
            this.txtDigits = new RalroVio.Controls.ExTextBox();
            this.lblDigits = new System.Windows.Forms.Label();
            this.txtMax = new RalroVio.Controls.ExTextBox();
            this.lblMax = new System.Windows.Forms.Label();
            this.txtMin = new RalroVio.Controls.ExTextBox();
            this.lblMin = new System.Windows.Forms.Label();
            this.lblEU = new System.Windows.Forms.Label();
            this.label5 = new System.Windows.Forms.Label();
            this.cmbType = new RalroVio.Controls.SelectBox();
            this.txtEU = new RalroVio.Controls.ExTextBox();
            this.txtFormula = new RalroVio.Controls.ExTextBox();
            this.lblFormula = new System.Windows.Forms.Label();
            this.lblZero = new System.Windows.Forms.Label();
            this.txtOne = new RalroVio.Controls.ExTextBox();
            this.lblOne = new System.Windows.Forms.Label();
            this.lblBits = new System.Windows.Forms.Label();
            this.label6 = new System.Windows.Forms.Label();
            this.cmbMode = new RalroVio.Controls.SelectBox();
            this.cmbLen = new RalroVio.Controls.SelectBox();
            this.lblMode = new System.Windows.Forms.Label();
            this.lblLen = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.btnSelectVariable = new RalroVio.Controls.exButton();
            this.tabs.SuspendLayout();
            this.tabVariables.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).BeginInit();
            this.groupBox2.SuspendLayout();
            this.panVariable.SuspendLayout();
            this.SuspendLayout();
            // 
            // btnOK
            // 
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // tabVariables
            // 
            this.tabVariables.Controls.Add(this.panVariable);
            this.tabVariables.Controls.Add(this.groupBox2);
            // 
            // lstVariables
            // 
            this.lstVariables.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lstVariables.FormattingEnabled = true;
            this.lstVariables.Location = new System.Drawing.Point(216, 14);
            this.lstVariables.Name = "lstVariables";
            this.lstVariables.Size = new System.Drawing.Size(150, 54);
            this.lstVariables.TabIndex = 61;
            // 
            // groupBox2
            // 
            this.groupBox2.Controls.Add(this.label4);
            this.groupBox2.Controls.Add(this.cmbSpeed);
            this.groupBox2.Controls.Add(this.btnReset);
            this.groupBox2.Controls.Add(this.label7);
            this.groupBox2.Controls.Add(this.btnRemoveVar);
            this.groupBox2.Controls.Add(this.btnAddVar);
            this.groupBox2.Controls.Add(this.lstVariables);
            this.groupBox2.Location = new System.Drawing.Point(5, 8);
            this.groupBox2.Name = "groupBox2";
            this.groupBox2.Size = new System.Drawing.Size(620, 90);
            this.groupBox2.TabIndex = 62;
            this.groupBox2.TabStop = false;
            this.groupBox2.Text = "Variabili";
            // 
            // label4
            // 
            this.label4.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.label4.Location = new System.Drawing.Point(4, 72);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(615, 17);
            this.label4.TabIndex = 94;
            this.label4.Text = "Premendo il tasto destro del Mouse trascina una variabile sul display per il posi" +
    "zionamento";
            // 
            // cmbSpeed
            // 
            this.cmbSpeed.BackBorderColor = System.Drawing.Color.Black;
            this.cmbSpeed.BackColor = System.Drawing.SystemColors.Window;
            this.cmbSpeed.BackEndColor = System.Drawing.Color.White;
            this.cmbSpeed.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbSpeed.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbSpeed.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbSpeed.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbSpeed.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbSpeed.DrawBorder = true;
            this.cmbSpeed.ForeColor = System.Drawing.SystemColors.WindowText;
            this.cmbSpeed.Location = new System.Drawing.Point(69, 21);
            this.cmbSpeed.MaxItems = 8;
            this.cmbSpeed.Name = "cmbSpeed";
            this.cmbSpeed.Radius = 0;
            this.cmbSpeed.SelectedIndex = -1;
            this.cmbSpeed.SelectedItem = null;
            this.cmbSpeed.Size = new System.Drawing.Size(114, 24);
            this.cmbSpeed.TabIndex = 92;
            // 
            // btnReset
            // 
            this.btnReset.BackColor = System.Drawing.SystemColors.Control;
            this.btnReset.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.btnReset.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.btnReset.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.btnReset.Caption = "Reset Posizioni";
            this.btnReset.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnReset.DialogResult = System.Windows.Forms.DialogResult.None;
            this.btnReset.ForeColor = System.Drawing.Color.White;
            this.btnReset.Image = null;
            this.btnReset.Location = new System.Drawing.Point(501, 14);
            this.btnReset.Name = "btnReset";
            this.btnReset.Radius = 3;
            this.btnReset.Size = new System.Drawing.Size(114, 25);
            this.btnReset.TabIndex = 65;
            this.btnReset.TrasparentColor = System.Drawing.Color.Purple;
            this.btnReset.Click += new System.EventHandler(this.btnReset_Click);
            // 
            // label7
            // 
            this.label7.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.label7.Location = new System.Drawing.Point(6, 20);
            this.label7.Name = "label7";
            this.label7.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.label7.Size = new System.Drawing.Size(58, 20);
            this.label7.TabIndex = 93;
            this.label7.Text = "Aggiorn.";
            this.label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // btnRemoveVar
            // 
            this.btnRemoveVar.BackColor = System.Drawing.SystemColors.Control;
            this.btnRemoveVar.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.btnRemoveVar.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.btnRemoveVar.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.btnRemoveVar.Caption = "Elimina Variabile";
            this.btnRemoveVar.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnRemoveVar.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnRemoveVar.ForeColor = System.Drawing.Color.White;
            this.btnRemoveVar.Image = null;
            this.btnRemoveVar.Location = new System.Drawing.Point(378, 45);
            this.btnRemoveVar.Name = "btnRemoveVar";
            this.btnRemoveVar.Radius = 3;
            this.btnRemoveVar.Size = new System.Drawing.Size(114, 25);
            this.btnRemoveVar.TabIndex = 64;
            this.btnRemoveVar.TrasparentColor = System.Drawing.Color.Purple;
            this.btnRemoveVar.Click += new System.EventHandler(this.RemoveVar_Click);
            // 
            // btnAddVar
            // 
            this.btnAddVar.BackColor = System.Drawing.SystemColors.Control;
            this.btnAddVar.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.btnAddVar.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.btnAddVar.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.btnAddVar.Caption = "Aggiungi Variabile";
            this.btnAddVar.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnAddVar.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnAddVar.ForeColor = System.Drawing.Color.White;
            this.btnAddVar.Image = null;
            this.btnAddVar.Location = new System.Drawing.Point(378, 14);
            this.btnAddVar.Name = "btnAddVar";
            this.btnAddVar.Radius = 3;
            this.btnAddVar.Size = new System.Drawing.Size(114, 25);
            this.btnAddVar.TabIndex = 63;
            this.btnAddVar.TrasparentColor = System.Drawing.Color.Purple;
            this.btnAddVar.Click += new System.EventHandler(this.btnAddVar_Click);
            // 
            // panVariable
            // 
            this.panVariable.Controls.Add(this.btnSelectVariable);
            this.panVariable.Controls.Add(this.btnDeleteString);
            this.panVariable.Controls.Add(this.btnAddString);
            this.panVariable.Controls.Add(this.lstEnumStrings);
            this.panVariable.Controls.Add(this.cmbCyclicMode);
            this.panVariable.Controls.Add(this.lblCyclic);
            this.panVariable.Controls.Add(this.lblAlign);
            this.panVariable.Controls.Add(this.cmbEnter);
            this.panVariable.Controls.Add(this.lblEnter);
            this.panVariable.Controls.Add(this.cmbProtocol);
            this.panVariable.Controls.Add(this.lblOnlyReset);
            this.panVariable.Controls.Add(this.cmbResetModify);
            this.panVariable.Controls.Add(this.cmbAlign);
            this.panVariable.Controls.Add(this.lblBase);
            this.panVariable.Controls.Add(this.cmbBase);
            this.panVariable.Controls.Add(this.cmbBits);
            this.panVariable.Controls.Add(this.txtZero);
            this.panVariable.Controls.Add(this.label3);
            this.panVariable.Controls.Add(this.cmbAccessRights);
            this.panVariable.Controls.Add(this.lblPLC);
            this.panVariable.Controls.Add(this.cmbPLC);
            this.panVariable.Controls.Add(this.txtAddress);
            this.panVariable.Controls.Add(this.lblAddress);
            this.panVariable.Controls.Add(this.txtDigits);
            this.panVariable.Controls.Add(this.lblDigits);
            this.panVariable.Controls.Add(this.txtMax);
            this.panVariable.Controls.Add(this.lblMax);
            this.panVariable.Controls.Add(this.txtMin);
            this.panVariable.Controls.Add(this.lblMin);
            this.panVariable.Controls.Add(this.lblEU);
            this.panVariable.Controls.Add(this.label5);
            this.panVariable.Controls.Add(this.cmbType);
            this.panVariable.Controls.Add(this.txtEU);
            this.panVariable.Controls.Add(this.txtFormula);
            this.panVariable.Controls.Add(this.lblFormula);
            this.panVariable.Controls.Add(this.lblZero);
            this.panVariable.Controls.Add(this.txtOne);
            this.panVariable.Controls.Add(this.lblOne);
            this.panVariable.Controls.Add(this.lblBits);
            this.panVariable.Controls.Add(this.label6);
            this.panVariable.Controls.Add(this.cmbMode);
            this.panVariable.Controls.Add(this.cmbLen);
            this.panVariable.Controls.Add(this.lblMode);
            this.panVariable.Controls.Add(this.lblLen);
            this.panVariable.Location = new System.Drawing.Point(5, 98);
            this.panVariable.Name = "panVariable";
            this.panVariable.Size = new System.Drawing.Size(620, 183);
            this.panVariable.TabIndex = 63;
            this.panVariable.TabStop = false;
            this.panVariable.Text = "Variabile";
            // 
            // btnDeleteString
            // 
            this.btnDeleteString.BackColor = System.Drawing.SystemColors.Control;
            this.btnDeleteString.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.btnDeleteString.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.btnDeleteString.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.btnDeleteString.Caption = "Del";
            this.btnDeleteString.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnDeleteString.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnDeleteString.ForeColor = System.Drawing.Color.White;
            this.btnDeleteString.Image = null;
            this.btnDeleteString.Location = new System.Drawing.Point(305, 69);
            this.btnDeleteString.Name = "btnDeleteString";
            this.btnDeleteString.Radius = 3;
            this.btnDeleteString.Size = new System.Drawing.Size(38, 25);
            this.btnDeleteString.TabIndex = 103;
            this.btnDeleteString.TrasparentColor = System.Drawing.Color.Purple;
            this.btnDeleteString.Click += new System.EventHandler(this.btnDeleteString_Click);
            // 
            // btnAddString
            // 
            this.btnAddString.BackColor = System.Drawing.SystemColors.Control;
            this.btnAddString.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.btnAddString.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.btnAddString.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.btnAddString.Caption = "Add";
            this.btnAddString.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnAddString.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnAddString.ForeColor = System.Drawing.Color.White;
            this.btnAddString.Image = null;
            this.btnAddString.Location = new System.Drawing.Point(305, 40);
            this.btnAddString.Name = "btnAddString";
            this.btnAddString.Radius = 3;
            this.btnAddString.Size = new System.Drawing.Size(38, 25);
            this.btnAddString.TabIndex = 102;
            this.btnAddString.TrasparentColor = System.Drawing.Color.Purple;
            this.btnAddString.Click += new System.EventHandler(this.btnAddString_Click);
            // 
            // lstEnumStrings
            // 
            this.lstEnumStrings.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lstEnumStrings.FormattingEnabled = true;
            this.lstEnumStrings.Location = new System.Drawing.Point(195, 40);
            this.lstEnumStrings.Name = "lstEnumStrings";
            this.lstEnumStrings.Size = new System.Drawing.Size(107, 54);
            this.lstEnumStrings.TabIndex = 101;
            // 
            // cmbCyclicMode
            // 
            this.cmbCyclicMode.BackBorderColor = System.Drawing.Color.Black;
            this.cmbCyclicMode.BackColor = System.Drawing.SystemColors.Window;
            this.cmbCyclicMode.BackEndColor = System.Drawing.Color.White;
            this.cmbCyclicMode.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbCyclicMode.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbCyclicMode.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbCyclicMode.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbCyclicMode.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbCyclicMode.DrawBorder = true;
            this.cmbCyclicMode.ForeColor = System.Drawing.SystemColors.WindowText;
            this.cmbCyclicMode.Location = new System.Drawing.Point(289, 157);
            this.cmbCyclicMode.MaxItems = 8;
            this.cmbCyclicMode.Name = "cmbCyclicMode";
            this.cmbCyclicMode.Radius = 0;
            this.cmbCyclicMode.SelectedIndex = -1;
            this.cmbCyclicMode.SelectedItem = null;
            this.cmbCyclicMode.Size = new System.Drawing.Size(54, 24);
            this.cmbCyclicMode.TabIndex = 97;
            // 
            // lblCyclic
            // 
            this.lblCyclic.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.lblCyclic.Location = new System.Drawing.Point(196, 152);
            this.lblCyclic.Name = "lblCyclic";
            this.lblCyclic.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.lblCyclic.Size = new System.Drawing.Size(97, 29);
            this.lblCyclic.TabIndex = 98;
            this.lblCyclic.Text = "Modifica Ciclica";
            this.lblCyclic.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lblAlign
            // 
            this.lblAlign.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.lblAlign.Location = new System.Drawing.Point(7, 132);
            this.lblAlign.Name = "lblAlign";
            this.lblAlign.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.lblAlign.Size = new System.Drawing.Size(48, 16);
            this.lblAlign.TabIndex = 96;
            this.lblAlign.Text = "Allinea";
            this.lblAlign.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // cmbEnter
            // 
            this.cmbEnter.BackBorderColor = System.Drawing.Color.Black;
            this.cmbEnter.BackColor = System.Drawing.SystemColors.Window;
            this.cmbEnter.BackEndColor = System.Drawing.Color.White;
            this.cmbEnter.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbEnter.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbEnter.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbEnter.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbEnter.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbEnter.DrawBorder = true;
            this.cmbEnter.ForeColor = System.Drawing.SystemColors.WindowText;
            this.cmbEnter.Location = new System.Drawing.Point(83, 157);
            this.cmbEnter.MaxItems = 8;
            this.cmbEnter.Name = "cmbEnter";
            this.cmbEnter.Radius = 0;
            this.cmbEnter.SelectedIndex = -1;
            this.cmbEnter.SelectedItem = null;
            this.cmbEnter.Size = new System.Drawing.Size(106, 24);
            this.cmbEnter.TabIndex = 94;
            // 
            // lblEnter
            // 
            this.lblEnter.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.lblEnter.Location = new System.Drawing.Point(5, 152);
            this.lblEnter.Name = "lblEnter";
            this.lblEnter.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.lblEnter.Size = new System.Drawing.Size(76, 29);
            this.lblEnter.TabIndex = 95;
            this.lblEnter.Text = "Press.Enter";
            this.lblEnter.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // cmbProtocol
            // 
            this.cmbProtocol.BackBorderColor = System.Drawing.Color.Black;
            this.cmbProtocol.BackColor = System.Drawing.SystemColors.Window;
            this.cmbProtocol.BackEndColor = System.Drawing.Color.White;
            this.cmbProtocol.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbProtocol.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbProtocol.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbProtocol.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbProtocol.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbProtocol.DrawBorder = true;
            this.cmbProtocol.ForeColor = System.Drawing.SystemColors.WindowText;
            this.cmbProtocol.Location = new System.Drawing.Point(438, 130);
            this.cmbProtocol.MaxItems = 8;
            this.cmbProtocol.Name = "cmbProtocol";
            this.cmbProtocol.Radius = 0;
            this.cmbProtocol.SelectedIndex = -1;
            this.cmbProtocol.SelectedItem = null;
            this.cmbProtocol.Size = new System.Drawing.Size(166, 24);
            this.cmbProtocol.TabIndex = 92;
            // 
            // lblOnlyReset
            // 
            this.lblOnlyReset.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.lblOnlyReset.Location = new System.Drawing.Point(195, 130);
            this.lblOnlyReset.Name = "lblOnlyReset";
            this.lblOnlyReset.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.lblOnlyReset.Size = new System.Drawing.Size(70, 20);
            this.lblOnlyReset.TabIndex = 89;
            this.lblOnlyReset.Text = "Solo Reset";
            this.lblOnlyReset.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // cmbResetModify
            // 
            this.cmbResetModify.BackBorderColor = System.Drawing.Color.Black;
            this.cmbResetModify.BackColor = System.Drawing.SystemColors.Window;
            this.cmbResetModify.BackEndColor = System.Drawing.Color.White;
            this.cmbResetModify.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbResetModify.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbResetModify.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbResetModify.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbResetModify.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbResetModify.DrawBorder = true;
            this.cmbResetModify.ForeColor = System.Drawing.SystemColors.WindowText;
            this.cmbResetModify.Location = new System.Drawing.Point(289, 130);
            this.cmbResetModify.MaxItems = 8;
            this.cmbResetModify.Name = "cmbResetModify";
            this.cmbResetModify.Radius = 0;
            this.cmbResetModify.SelectedIndex = -1;
            this.cmbResetModify.SelectedItem = null;
            this.cmbResetModify.Size = new System.Drawing.Size(54, 24);
            this.cmbResetModify.TabIndex = 88;
            // 
            // cmbAlign
            // 
            this.cmbAlign.BackBorderColor = System.Drawing.Color.Black;
            this.cmbAlign.BackColor = System.Drawing.SystemColors.Window;
            this.cmbAlign.BackEndColor = System.Drawing.Color.White;
            this.cmbAlign.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbAlign.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbAlign.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbAlign.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbAlign.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbAlign.DrawBorder = true;
            this.cmbAlign.ForeColor = System.Drawing.SystemColors.WindowText;
            this.cmbAlign.Location = new System.Drawing.Point(83, 130);
            this.cmbAlign.MaxItems = 8;
            this.cmbAlign.Name = "cmbAlign";
            this.cmbAlign.Radius = 0;
            this.cmbAlign.SelectedIndex = -1;
            this.cmbAlign.SelectedItem = null;
            this.cmbAlign.Size = new System.Drawing.Size(106, 24);
            this.cmbAlign.TabIndex = 86;
            // 
            // lblBase
            // 
            this.lblBase.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.lblBase.Location = new System.Drawing.Point(195, 100);
            this.lblBase.Name = "lblBase";
            this.lblBase.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.lblBase.Size = new System.Drawing.Size(54, 20);
            this.lblBase.TabIndex = 85;
            this.lblBase.Text = "Base";
            this.lblBase.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // cmbBase
            // 
            this.cmbBase.BackBorderColor = System.Drawing.Color.Black;
            this.cmbBase.BackColor = System.Drawing.SystemColors.Window;
            this.cmbBase.BackEndColor = System.Drawing.Color.White;
            this.cmbBase.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbBase.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbBase.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbBase.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbBase.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbBase.DrawBorder = true;
            this.cmbBase.ForeColor = System.Drawing.SystemColors.WindowText;
            this.cmbBase.Location = new System.Drawing.Point(251, 102);
            this.cmbBase.MaxItems = 8;
            this.cmbBase.Name = "cmbBase";
            this.cmbBase.Radius = 0;
            this.cmbBase.SelectedIndex = -1;
            this.cmbBase.SelectedItem = null;
            this.cmbBase.Size = new System.Drawing.Size(92, 24);
            this.cmbBase.TabIndex = 84;
            // 
            // cmbBits
            // 
            this.cmbBits.BackBorderColor = System.Drawing.Color.Black;
            this.cmbBits.BackColor = System.Drawing.SystemColors.Window;
            this.cmbBits.BackEndColor = System.Drawing.Color.White;
            this.cmbBits.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbBits.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbBits.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbBits.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbBits.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbBits.DrawBorder = true;
            this.cmbBits.ForeColor = System.Drawing.SystemColors.WindowText;
            this.cmbBits.Location = new System.Drawing.Point(550, 102);
            this.cmbBits.MaxItems = 8;
            this.cmbBits.Name = "cmbBits";
            this.cmbBits.Radius = 0;
            this.cmbBits.SelectedIndex = -1;
            this.cmbBits.SelectedItem = null;
            this.cmbBits.Size = new System.Drawing.Size(54, 24);
            this.cmbBits.TabIndex = 82;
            // 
            // txtZero
            // 
            this.txtZero.AcceptsTab = true;
            this.txtZero.BackColor = System.Drawing.SystemColors.Window;
            this.txtZero.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtZero.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtZero.Filter = RalroVio.Controls.ExTextBox.Filters.plain;
            this.txtZero.ForeColor = System.Drawing.SystemColors.WindowText;
            this.txtZero.Location = new System.Drawing.Point(83, 40);
            this.txtZero.Name = "txtZero";
            this.txtZero.Size = new System.Drawing.Size(106, 20);
            this.txtZero.TabIndex = 76;
            this.txtZero.TabStop = false;
            this.txtZero.Value = "";
            this.txtZero.WordWrap = false;
            // 
            // label3
            // 
            this.label3.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.label3.Location = new System.Drawing.Point(367, 105);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(39, 20);
            this.label3.TabIndex = 75;
            this.label3.Text = "R/W";
            // 
            // cmbAccessRights
            // 
            this.cmbAccessRights.BackBorderColor = System.Drawing.Color.Black;
            this.cmbAccessRights.BackColor = System.Drawing.SystemColors.Window;
            this.cmbAccessRights.BackEndColor = System.Drawing.Color.White;
            this.cmbAccessRights.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbAccessRights.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbAccessRights.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbAccessRights.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbAccessRights.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbAccessRights.DrawBorder = true;
            this.cmbAccessRights.ForeColor = System.Drawing.SystemColors.WindowText;
            this.cmbAccessRights.Location = new System.Drawing.Point(438, 102);
            this.cmbAccessRights.MaxItems = 8;
            this.cmbAccessRights.Name = "cmbAccessRights";
            this.cmbAccessRights.Radius = 0;
            this.cmbAccessRights.SelectedIndex = -1;
            this.cmbAccessRights.SelectedItem = null;
            this.cmbAccessRights.Size = new System.Drawing.Size(86, 24);
            this.cmbAccessRights.TabIndex = 74;
            // 
            // lblPLC
            // 
            this.lblPLC.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.lblPLC.Location = new System.Drawing.Point(367, 43);
            this.lblPLC.Name = "lblPLC";
            this.lblPLC.Size = new System.Drawing.Size(39, 21);
            this.lblPLC.TabIndex = 73;
            this.lblPLC.Text = "DDC";
            // 
            // cmbPLC
            // 
            this.cmbPLC.BackBorderColor = System.Drawing.Color.Black;
            this.cmbPLC.BackColor = System.Drawing.SystemColors.Window;
            this.cmbPLC.BackEndColor = System.Drawing.Color.White;
            this.cmbPLC.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbPLC.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbPLC.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbPLC.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbPLC.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbPLC.DrawBorder = true;
            this.cmbPLC.ForeColor = System.Drawing.SystemColors.WindowText;
            this.cmbPLC.Location = new System.Drawing.Point(438, 40);
            this.cmbPLC.MaxItems = 8;
            this.cmbPLC.Name = "cmbPLC";
            this.cmbPLC.Radius = 0;
            this.cmbPLC.SelectedIndex = -1;
            this.cmbPLC.SelectedItem = null;
            this.cmbPLC.Size = new System.Drawing.Size(166, 24);
            this.cmbPLC.TabIndex = 72;
            // 
            // txtAddress
            // 
            this.txtAddress.AcceptsTab = true;
            this.txtAddress.BackColor = System.Drawing.SystemColors.Window;
            this.txtAddress.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtAddress.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtAddress.Filter = RalroVio.Controls.ExTextBox.Filters.plain;
            this.txtAddress.ForeColor = System.Drawing.SystemColors.WindowText;
            this.txtAddress.Location = new System.Drawing.Point(438, 73);
            this.txtAddress.MaxLength = 2;
            this.txtAddress.Name = "txtAddress";
            this.txtAddress.Size = new System.Drawing.Size(86, 20);
            this.txtAddress.TabIndex = 70;
            this.txtAddress.TabStop = false;
            this.txtAddress.Value = "";
            this.txtAddress.WordWrap = false;
            // 
            // lblAddress
            // 
            this.lblAddress.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.lblAddress.Location = new System.Drawing.Point(367, 75);
            this.lblAddress.Name = "lblAddress";
            this.lblAddress.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.lblAddress.Size = new System.Drawing.Size(52, 12);
            this.lblAddress.TabIndex = 71;
            this.lblAddress.Text = "Indirizzo";
            this.lblAddress.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // txtDigits
            // 
            this.txtDigits.AcceptsTab = true;
            this.txtDigits.BackColor = System.Drawing.SystemColors.Window;
            this.txtDigits.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtDigits.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtDigits.Filter = RalroVio.Controls.ExTextBox.Filters.plain;
            this.txtDigits.ForeColor = System.Drawing.SystemColors.WindowText;
            this.txtDigits.Location = new System.Drawing.Point(83, 102);
            this.txtDigits.MaxLength = 2;
            this.txtDigits.Name = "txtDigits";
            this.txtDigits.Size = new System.Drawing.Size(106, 20);
            this.txtDigits.TabIndex = 60;
            this.txtDigits.TabStop = false;
            this.txtDigits.Value = "";
            this.txtDigits.WordWrap = false;
            // 
            // lblDigits
            // 
            this.lblDigits.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.lblDigits.Location = new System.Drawing.Point(7, 103);
            this.lblDigits.Name = "lblDigits";
            this.lblDigits.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.lblDigits.Size = new System.Drawing.Size(48, 16);
            this.lblDigits.TabIndex = 68;
            this.lblDigits.Text = "Decimali";
            this.lblDigits.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // txtMax
            // 
            this.txtMax.AcceptsTab = true;
            this.txtMax.BackColor = System.Drawing.SystemColors.Window;
            this.txtMax.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtMax.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtMax.Filter = RalroVio.Controls.ExTextBox.Filters.plain;
            this.txtMax.ForeColor = System.Drawing.SystemColors.WindowText;
            this.txtMax.Location = new System.Drawing.Point(83, 73);
            this.txtMax.Name = "txtMax";
            this.txtMax.Size = new System.Drawing.Size(106, 20);
            this.txtMax.TabIndex = 56;
            this.txtMax.TabStop = false;
            this.txtMax.Value = "";
            this.txtMax.WordWrap = false;
            // 
            // lblMax
            // 
            this.lblMax.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.lblMax.Location = new System.Drawing.Point(6, 76);
            this.lblMax.Name = "lblMax";
            this.lblMax.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.lblMax.Size = new System.Drawing.Size(60, 16);
            this.lblMax.TabIndex = 66;
            this.lblMax.Text = "Massimo";
            this.lblMax.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // txtMin
            // 
            this.txtMin.AcceptsTab = true;
            this.txtMin.BackColor = System.Drawing.SystemColors.Window;
            this.txtMin.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtMin.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtMin.Filter = RalroVio.Controls.ExTextBox.Filters.plain;
            this.txtMin.ForeColor = System.Drawing.SystemColors.WindowText;
            this.txtMin.Location = new System.Drawing.Point(83, 40);
            this.txtMin.Name = "txtMin";
            this.txtMin.Size = new System.Drawing.Size(106, 20);
            this.txtMin.TabIndex = 55;
            this.txtMin.TabStop = false;
            this.txtMin.Value = "";
            this.txtMin.WordWrap = false;
            // 
            // lblMin
            // 
            this.lblMin.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.lblMin.Location = new System.Drawing.Point(6, 44);
            this.lblMin.Name = "lblMin";
            this.lblMin.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.lblMin.Size = new System.Drawing.Size(64, 16);
            this.lblMin.TabIndex = 65;
            this.lblMin.Text = "Minimo";
            this.lblMin.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lblEU
            // 
            this.lblEU.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.lblEU.Location = new System.Drawing.Point(195, 76);
            this.lblEU.Name = "lblEU";
            this.lblEU.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.lblEU.Size = new System.Drawing.Size(40, 16);
            this.lblEU.TabIndex = 64;
            this.lblEU.Text = "Unità";
            this.lblEU.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // label5
            // 
            this.label5.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.label5.Location = new System.Drawing.Point(6, 18);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(64, 16);
            this.label5.TabIndex = 63;
            this.label5.Text = "Tipo";
            // 
            // cmbType
            // 
            this.cmbType.BackBorderColor = System.Drawing.Color.Black;
            this.cmbType.BackColor = System.Drawing.SystemColors.Window;
            this.cmbType.BackEndColor = System.Drawing.Color.White;
            this.cmbType.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbType.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbType.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbType.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbType.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbType.DrawBorder = true;
            this.cmbType.ForeColor = System.Drawing.SystemColors.WindowText;
            this.cmbType.Location = new System.Drawing.Point(83, 14);
            this.cmbType.MaxItems = 8;
            this.cmbType.Name = "cmbType";
            this.cmbType.Radius = 0;
            this.cmbType.SelectedIndex = -1;
            this.cmbType.SelectedItem = null;
            this.cmbType.Size = new System.Drawing.Size(260, 24);
            this.cmbType.TabIndex = 53;
            // 
            // txtEU
            // 
            this.txtEU.AcceptsTab = true;
            this.txtEU.BackColor = System.Drawing.SystemColors.Window;
            this.txtEU.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtEU.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtEU.Filter = RalroVio.Controls.ExTextBox.Filters.plain;
            this.txtEU.ForeColor = System.Drawing.SystemColors.WindowText;
            this.txtEU.Location = new System.Drawing.Point(251, 73);
            this.txtEU.Name = "txtEU";
            this.txtEU.Size = new System.Drawing.Size(92, 20);
            this.txtEU.TabIndex = 54;
            this.txtEU.TabStop = false;
            this.txtEU.Value = "";
            this.txtEU.WordWrap = false;
            // 
            // txtFormula
            // 
            this.txtFormula.AcceptsTab = true;
            this.txtFormula.BackColor = System.Drawing.SystemColors.Window;
            this.txtFormula.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtFormula.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtFormula.Filter = RalroVio.Controls.ExTextBox.Filters.plain;
            this.txtFormula.ForeColor = System.Drawing.SystemColors.WindowText;
            this.txtFormula.Location = new System.Drawing.Point(251, 40);
            this.txtFormula.Name = "txtFormula";
            this.txtFormula.Size = new System.Drawing.Size(92, 20);
            this.txtFormula.TabIndex = 58;
            this.txtFormula.TabStop = false;
            this.txtFormula.Value = "";
            this.txtFormula.WordWrap = false;
            // 
            // lblFormula
            // 
            this.lblFormula.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.lblFormula.Location = new System.Drawing.Point(195, 42);
            this.lblFormula.Name = "lblFormula";
            this.lblFormula.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.lblFormula.Size = new System.Drawing.Size(64, 16);
            this.lblFormula.TabIndex = 61;
            this.lblFormula.Text = "Formula";
            this.lblFormula.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lblZero
            // 
            this.lblZero.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.lblZero.Location = new System.Drawing.Point(9, 37);
            this.lblZero.Name = "lblZero";
            this.lblZero.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.lblZero.Size = new System.Drawing.Size(72, 30);
            this.lblZero.TabIndex = 78;
            this.lblZero.Text = "Testo Zero Logico";
            this.lblZero.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // txtOne
            // 
            this.txtOne.AcceptsTab = true;
            this.txtOne.BackColor = System.Drawing.SystemColors.Window;
            this.txtOne.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtOne.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtOne.Filter = RalroVio.Controls.ExTextBox.Filters.plain;
            this.txtOne.ForeColor = System.Drawing.SystemColors.WindowText;
            this.txtOne.Location = new System.Drawing.Point(83, 73);
            this.txtOne.Name = "txtOne";
            this.txtOne.Size = new System.Drawing.Size(106, 20);
            this.txtOne.TabIndex = 77;
            this.txtOne.TabStop = false;
            this.txtOne.Value = "";
            this.txtOne.WordWrap = false;
            // 
            // lblOne
            // 
            this.lblOne.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.lblOne.Location = new System.Drawing.Point(6, 69);
            this.lblOne.Name = "lblOne";
            this.lblOne.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.lblOne.Size = new System.Drawing.Size(84, 28);
            this.lblOne.TabIndex = 79;
            this.lblOne.Text = "Testo Uno Logico";
            this.lblOne.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lblBits
            // 
            this.lblBits.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.lblBits.Location = new System.Drawing.Point(530, 104);
            this.lblBits.Name = "lblBits";
            this.lblBits.Size = new System.Drawing.Size(28, 12);
            this.lblBits.TabIndex = 83;
            this.lblBits.Text = "Bit";
            // 
            // label6
            // 
            this.label6.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.label6.Location = new System.Drawing.Point(366, 132);
            this.label6.Name = "label6";
            this.label6.Size = new System.Drawing.Size(71, 17);
            this.label6.TabIndex = 93;
            this.label6.Text = "Protocollo";
            // 
            // cmbMode
            // 
            this.cmbMode.BackBorderColor = System.Drawing.Color.Black;
            this.cmbMode.BackColor = System.Drawing.SystemColors.Window;
            this.cmbMode.BackEndColor = System.Drawing.Color.White;
            this.cmbMode.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbMode.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbMode.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbMode.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbMode.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbMode.DrawBorder = true;
            this.cmbMode.ForeColor = System.Drawing.SystemColors.WindowText;
            this.cmbMode.Location = new System.Drawing.Point(438, 14);
            this.cmbMode.MaxItems = 8;
            this.cmbMode.Name = "cmbMode";
            this.cmbMode.Radius = 0;
            this.cmbMode.SelectedIndex = -1;
            this.cmbMode.SelectedItem = null;
            this.cmbMode.Size = new System.Drawing.Size(166, 24);
            this.cmbMode.TabIndex = 90;
            // 
            // cmbLen
            // 
            this.cmbLen.BackBorderColor = System.Drawing.Color.Black;
            this.cmbLen.BackColor = System.Drawing.SystemColors.Window;
            this.cmbLen.BackEndColor = System.Drawing.Color.White;
            this.cmbLen.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbLen.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbLen.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbLen.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbLen.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbLen.DrawBorder = true;
            this.cmbLen.ForeColor = System.Drawing.SystemColors.WindowText;
            this.cmbLen.Location = new System.Drawing.Point(550, 14);
            this.cmbLen.MaxItems = 8;
            this.cmbLen.Name = "cmbLen";
            this.cmbLen.Radius = 0;
            this.cmbLen.SelectedIndex = -1;
            this.cmbLen.SelectedItem = null;
            this.cmbLen.Size = new System.Drawing.Size(46, 24);
            this.cmbLen.TabIndex = 100;
            // 
            // lblMode
            // 
            this.lblMode.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.lblMode.Location = new System.Drawing.Point(367, 13);
            this.lblMode.Name = "lblMode";
            this.lblMode.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.lblMode.Size = new System.Drawing.Size(54, 20);
            this.lblMode.TabIndex = 91;
            this.lblMode.Text = "Modo";
            this.lblMode.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lblLen
            // 
            this.lblLen.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.lblLen.Location = new System.Drawing.Point(365, 13);
            this.lblLen.Name = "lblLen";
            this.lblLen.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.lblLen.Size = new System.Drawing.Size(65, 20);
            this.lblLen.TabIndex = 99;
            this.lblLen.Text = "Lunghezza";
            this.lblLen.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // label2
            // 
            this.label2.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.label2.Location = new System.Drawing.Point(7, 146);
            this.label2.Name = "label2";
            this.label2.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.label2.Size = new System.Drawing.Size(54, 20);
            this.label2.TabIndex = 87;
            this.label2.Text = "Allinea";
            this.label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // btnSelectVariable
            // 
            this.btnSelectVariable.BackColor = System.Drawing.SystemColors.Control;
            this.btnSelectVariable.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.btnSelectVariable.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.btnSelectVariable.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.btnSelectVariable.Caption = "Associa...";
            this.btnSelectVariable.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnSelectVariable.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnSelectVariable.ForeColor = System.Drawing.Color.White;
            this.btnSelectVariable.Image = null;
            this.btnSelectVariable.Location = new System.Drawing.Point(530, 70);
            this.btnSelectVariable.Name = "btnSelectVariable";
            this.btnSelectVariable.Radius = 3;
            this.btnSelectVariable.Size = new System.Drawing.Size(74, 25);
            this.btnSelectVariable.TabIndex = 104;
            this.btnSelectVariable.TrasparentColor = System.Drawing.Color.Purple;
            this.btnSelectVariable.Click += new System.EventHandler(this.btnSelectVariable_Click);
            // 
            // UIPanelNodeEditVariables
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.ClientSize = new System.Drawing.Size(662, 605);
            this.Name = "UIPanelNodeEditVariables";
            this.Text = "Menù Variabili Pannello Operatore";
            this.tabs.ResumeLayout(false);
            this.tabVariables.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).EndInit();
            this.groupBox2.ResumeLayout(false);
            this.panVariable.ResumeLayout(false);
            this.panVariable.PerformLayout();
            this.ResumeLayout(false);

		}

		#endregion

	}
}
