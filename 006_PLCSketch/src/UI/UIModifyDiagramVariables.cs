/*
 * Shows a modal dialog that lets the user bind each non-shared variable block of a diagram to a
 * variable. The constructor builds one label and one SelectBox row per block and stores the block
 * in the combo's Tag. btnOK_Click then walks the combos and writes the chosen variable's name, ID,
 * remark, address and length back onto the block and its first pin. When the user picks the create
 * entry, it first builds a new local variable through CreateVariable. The combo item order is a
 * contract between the two methods: index 0 always means no binding, and for non-I/O blocks index
 * 1 means create.
 */
namespace PLCSketch.UI
{
    using RalroVio;
    using RalroVio.Controls;
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Drawing;
    using System.Linq;
    using System.Windows.Forms;

    public class UIModifyDiagramVariables : System.Windows.Forms.Form
    {
        /// <summary>
        /// Only rows that were actually built are added here; the Load handler relies on this count
        /// being zero to close the dialog at once.
        /// </summary>
        private System.Collections.Generic.List<Label> m_Labels;
        private System.Collections.Generic.List<SelectBox> m_Combos;
        private FBDProgram m_program;
        /// <summary>
        /// Candidate template variables and structure types handed to CreateVariable; templates are
        /// matched by name and structures by StructureName.
        /// </summary>
        private System.Collections.ArrayList m_Variables;
        private System.Collections.ArrayList m_Structures;
        private System.ComponentModel.IContainer components;
        private TitleBar panBottom;
        protected exButton btnOK;
        protected exButton btnCancel;

        public UIModifyDiagramVariables(List<VariableBlock> variablesblock, FBDProgram program, System.Collections.ArrayList vars, System.Collections.ArrayList structs)
        {
            this.InitializeComponent();
            this.m_Variables = vars;
            this.m_Structures = structs;
            this.m_program = program;
            this.m_Labels = new System.Collections.Generic.List<Label>(variablesblock.Count);
            this.m_Combos = new System.Collections.Generic.List<SelectBox>(variablesblock.Count);
            // Layout: labels sit at x=5 and combos at x=230. Each row advances y by the label
            // height (0x18 = 24) plus 10, so rows start at y = 20, 54, 88 and so on.
            int x = 5;
            int y = 20;
            foreach (VariableBlock block in variablesblock)
            {
                // Shared blocks get no row, so btnOK_Click never touches them.
                if (!(block is SharedVariableBlock))
                {
                    Label label = new Label();
                    SelectBox combo = new SelectBox();
                    this.m_Labels.Add(label);
                    this.m_Combos.Add(combo);
                    x = 5;
                    label.Location = new System.Drawing.Point(x, y);
                    label.AutoSize = false;
                    label.Size = new System.Drawing.Size(220, 0x18);
                    string caption = "";
                    // The caption prefers OldName, falling back to Name when OldName is null,
                    // empty or the placeholder "??".
                    if ((block.OldName != null) && ((block.OldName != "") && (block.OldName != "??")))
                    {
                        caption = block.OldName;
                    }
                    else
                    {
                        caption = block.Name;
                    }
                    // A block with no variable ID, no usable name and no remark gets a generic
                    // caption instead, chosen by whether it is an I/O block.
                    if (((block.VariableID == 0) && ((caption == "??") || (caption == ""))) && (block.Remark == ""))
                    {
                        if (block is IOBlock)
                        {
                            label.Text = "Associazione I/O";
                        }
                        else
                        {
                            label.Text = "Associazione Variabile";
                        }
                    }
                    else
                    {
                        // A remark is appended in parentheses; for example, name "Speed" with
                        // remark "set" shows "Speed (set)".
                        label.Text = caption + ((block.Remark != "") ? (" (" + block.Remark + ")") : "");
                    }
                    label.Font = this.Font;
                    label.BackColor = Color.White;
                    label.Visible = true;
                    label.ForeColor = Color.Black;
                    label.TextAlign = ContentAlignment.MiddleLeft;
                    x = 230;
                    combo.Location = new System.Drawing.Point(x, y + 3);
                    combo.Size = new System.Drawing.Size(200, 0x18);
                    combo.Font = this.Font;
                    combo.BackBorderColor = Color.Black;
                    combo.BackColor = SystemColors.Window;
                    combo.BackEndColor = Color.White;
                    combo.BackStartColor = Color.CornflowerBlue;
                    combo.BorderColor = SystemColors.AppWorkspace;
                    combo.ButtonBorderColor = SystemColors.AppWorkspace;
                    combo.ButtonEndColor = Color.LightBlue;
                    combo.ButtonStartColor = Color.Navy;
                    combo.ForeColor = Color.Black;
                    combo.DrawBorder = true;
                    combo.MaxItems = 8;
                    combo.Radius = 0;
                    // Item 0 carries a null value; btnOK_Click treats index 0 as "leave this block
                    // unchanged".
                    combo.AddItem(null, "Nessuna associazione");
                    combo.Tag = block;
                    if (block is IOBlock)
                    {
                        // For I/O blocks only PLC I/O variables are offered. A variable qualifies
                        // when its Readable flag equals the first pin's Output flag, or when it is
                        // writeable, and its Type must equal the pin's Type. Every block is
                        // assumed to have at least one pin.
                        foreach (Variable variable in program.PLC.Variables)
                        {
                            if (variable is IOVariable)
                            {
                                if ((variable.Readable == ((Pin)block.Pins[0]).Output) || variable.Writeable)
                                {
                                    if (variable.Type == ((Pin)block.Pins[0]).Type)
                                    {
                                        combo.AddItem(variable, variable.Name + ((variable.Remark == "") ? "" : ("(" + variable.Remark + ")")));
                                    }
                                }
                            }
                        }
                        // An ID of 0 means unbound and selects item 0; otherwise the bound
                        // variable is looked up by ID in the PLC.
                        if (block.VariableID == 0)
                        {
                            combo.SelectedIndex = 0;
                        }
                        else
                        {
                            combo.SelectedItem = program.PLC.GetVariableByID(block.VariableID);
                        }
                    }
                    else
                    {
                        // This entry sits at index 1, which btnOK_Click reads as a request to
                        // create a new compatible variable.
                        combo.AddItem(null, "Crea una variabile compatibile");
                        foreach (Variable localVariable in program.Variables)
                        {
                            if (localVariable is MemoryVariable)
                            {
                                if ((localVariable.Readable == ((Pin)block.Pins[0]).Output) || localVariable.Writeable)
                                {
                                    if (localVariable.Type == ((Pin)block.Pins[0]).Type)
                                    {
                                        // The "L:" prefix marks program-local variables;
                                        // btnOK_Click reads its first character from SelectedText
                                        // to set block.Local.
                                        combo.AddItem(localVariable, "L:" + localVariable.Name + ((localVariable.Remark == "") ? "" : ("(" + localVariable.Remark + ")")));
                                    }
                                }
                            }
                        }
                        foreach (Variable globalVariable in program.PLC.Variables)
                        {
                            if (globalVariable is MemoryVariable)
                            {
                                if ((globalVariable.Readable == ((Pin)block.Pins[0]).Output) || globalVariable.Writeable)
                                {
                                    if (globalVariable.Type == ((Pin)block.Pins[0]).Type)
                                    {
                                        // Global PLC memory variables are listed after the locals
                                        // with a "G:" prefix and pass the same readable/writeable
                                        // and type filter.
                                        combo.AddItem(globalVariable, "G:" + globalVariable.Name + ((globalVariable.Remark == "") ? "" : ("(" + globalVariable.Remark + ")")));
                                    }
                                }
                            }
                        }
                        // The by-name selection below runs for every non-I/O block, even after
                        // index 0 was chosen here. It looks in the program's own list when
                        // block.Local is set and in the PLC list otherwise.
                        if (block.VariableID == 0)
                        {
                            combo.SelectedIndex = 0;
                        }
                        if (block.Local)
                        {
                            combo.SelectedItem = program.GetVariableByName(block.Name);
                        }
                        else
                        {
                            combo.SelectedItem = program.PLC.GetVariableByName(block.Name);
                        }
                    }
                    y += label.Height + 10;
                    base.Controls.Add(label);
                    base.Controls.Add(combo);
                    // The height is recomputed after each row, so the last assignment fits all
                    // rows. For example, two rows leave y at 88, giving 138 plus the bottom
                    // panel's height.
                    base.Height = (y + 50) + this.panBottom.Height;
                }
            }
            // The handler is attached only after the rows are built, so it sees the final m_Labels
            // count.
            base.Load += new EventHandler(this.UIModifyDiagramVariables_Load);
        }

        private void UIModifyDiagramVariables_Load(object sender, EventArgs e)
        {
            // With no rows (an empty list or only shared blocks) the dialog closes itself on load,
            // and the caller receives Cancel.
            if (this.m_Labels.Count == 0)
            {
                base.DialogResult = DialogResult.Cancel;
                base.Close();
            }
        }

        /// <summary>
        /// Every change to blocks, pins and variables happens only here, so Cancel leaves
        /// everything untouched.
        /// </summary>
        private void btnOK_Click(object sender, EventArgs e)
        {
            foreach (SelectBox combo in this.m_Combos)
            {
                VariableBlock block = (VariableBlock)combo.Tag;
                // Index 0 skips the block entirely and keeps its current binding.
                if (combo.SelectedIndex != 0)
                {
                    // Index 1 means create only for non-I/O blocks; for I/O blocks index 1 is
                    // already the first real variable.
                    if (!(block is IOBlock) && (combo.SelectedIndex == 1))
                    {
                        // The new variable's base name is the block Name, or else OldName, as long
                        // as it is non-empty and contains no '?'. Otherwise it is "V". For
                        // example, Name "??" and OldName "Speed" give "Speed".
                        string baseName = "V";
                        if (((block.Name != "") && (block.Name != "?")) && !block.Name.Contains<char>('?'))
                        {
                            baseName = block.Name;
                        }
                        else if (((block.OldName != "") && (block.OldName != "?")) && !block.OldName.Contains<char>('?'))
                        {
                            baseName = block.OldName;
                        }
                        Variable created = this.CreateVariable(this.m_program, this.m_Variables, this.m_Structures, (Pin)block.Pins[0], baseName);
                        block.Name = created.Name;
                        // Shared memory names are qualified with the source PLC in two hex digits;
                        // for example, Source 10 and name "Speed" give "PLC0A:Speed".
                        if (created is SharedMemoryVariable)
                        {
                            block.Name = string.Format("PLC{0:X2}:{1}", ((SharedMemoryVariable)created).Source, created.Name);
                        }
                        else
                        {
                            block.Name = created.Name;
                        }
                        // Remarks flow one way: an empty variable remark takes the block's,
                        // otherwise the block adopts the variable's.
                        if (created.Remark == "")
                        {
                            created.Remark = block.Remark;
                        }
                        else
                        {
                            block.Remark = created.Remark;
                        }
                        block.VariableID = created.ID;
                        // Shared variables always mark the block non-local; anything
                        // CreateVariable returns otherwise counts as local.
                        if (created is SharedMemoryVariable)
                        {
                            block.Local = false;
                        }
                        else
                        {
                            block.Local = true;
                        }
                        ((Pin)block.Pins[0]).Address = created.Address;
                        ((Pin)block.Pins[0]).Len = created.Len;
                        ((Pin)block.Pins[0]).Allocated = true;
                        if (created.Remark == "")
                        {
                            created.Remark = block.Remark;
                        }
                        // STRUCTURE is a flag bit within Type, so it is tested with a mask, and
                        // the pin then needs the structure name.
                        if ((created.Type & Pin.Types.STRUCTURE) == Pin.Types.STRUCTURE)
                        {
                            ((Pin)block.Pins[0]).StructureName = created.StructureName;
                        }
                        // Skips the existing-variable path below, which would otherwise read
                        // SelectedItem, the null value stored for the create entry.
                        continue;
                    }
                    if (block is IOBlock)
                    {
                        // I/O variables are bound directly; unlike the other paths, no structure
                        // name is copied to the pin.
                        Variable ioVariable = (Variable)combo.SelectedItem;
                        block.Name = ioVariable.Name;
                        if (ioVariable.Remark == "")
                        {
                            ioVariable.Remark = block.Remark;
                        }
                        else
                        {
                            block.Remark = ioVariable.Remark;
                        }
                        ((IOBlock)block).VariableID = ioVariable.ID;
                        ((IOBlock)block).Local = combo.SelectedText.Substring(0, 1) == "L";
                        ((Pin)block.Pins[0]).Address = ioVariable.Address;
                        ((Pin)block.Pins[0]).Len = ioVariable.Len;
                        ((Pin)block.Pins[0]).Allocated = true;
                        continue;
                    }
                    // Remaining case: an existing local or global memory variable picked from the
                    // list.
                    Variable selected = (Variable)combo.SelectedItem;
                    block.Name = selected.Name;
                    if (selected is SharedMemoryVariable)
                    {
                        block.Name = string.Format("PLC{0:X2}:{1}", ((SharedMemoryVariable)selected).Source, selected.Name);
                    }
                    else
                    {
                        block.Name = selected.Name;
                    }
                    // A protected variable never takes the block's remark; the block always
                    // receives the variable's remark instead.
                    if ((selected.Remark == "") & !selected.Protected)
                    {
                        selected.Remark = block.Remark;
                    }
                    else
                    {
                        block.Remark = selected.Remark;
                    }
                    block.VariableID = selected.ID;
                    if (selected is SharedMemoryVariable)
                    {
                        block.Local = false;
                    }
                    else
                    {
                        // Non-shared variables are local only if their item text starts with the
                        // "L:" prefix added in the constructor.
                        block.Local = combo.SelectedText.Substring(0, 1) == "L";
                    }
                    ((Pin)block.Pins[0]).Address = selected.Address;
                    ((Pin)block.Pins[0]).Len = selected.Len;
                    ((Pin)block.Pins[0]).Allocated = true;
                    if ((selected.Remark == "") & !selected.Protected)
                    {
                        selected.Remark = block.Remark;
                    }
                    if ((selected.Type & Pin.Types.STRUCTURE) == Pin.Types.STRUCTURE)
                    {
                        ((Pin)block.Pins[0]).StructureName = selected.StructureName;
                    }
                }
            }
            // Reached only after every combo has been processed, so the caller sees OK with all
            // blocks already updated.
            base.DialogResult = DialogResult.OK;
            base.Close();
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            // Nothing has been written yet, so closing with Cancel discards all choices.
            base.DialogResult = DialogResult.Cancel;
            base.Close();
        }

        /// <summary>
        /// Builds a new memory variable, adds it to the program and allocates it. If vars holds a
        /// variable named startname, that variable is cloned as a template, along with its
        /// structure type when it is structured. Otherwise the variable is filled from the pin's
        /// type. Every element of vars must be a MemoryVariable, or the foreach cast throws.
        /// </summary>
        private Variable CreateVariable(Program program, System.Collections.ArrayList vars, System.Collections.ArrayList structs, Pin sourcepin, string startname)
        {
            MemoryVariable memoryVariable = new MemoryVariable();
            memoryVariable.Name = startname;
            bool nameTaken = true;
            int counter = 1;
            MemoryVariable template = null;
            string newName = startname;
            StructType templateStructure = null;
            if (vars != null)
            {
                foreach (MemoryVariable candidate in vars)
                {
                    if (candidate.Name == newName)
                    {
                        template = candidate;
                        if ((template.Type & Pin.Types.STRUCTURE) == Pin.Types.STRUCTURE)
                        {
                            // structs must be non-null whenever a structured template is found,
                            // since foreach over null throws.
                            foreach (StructType structType in structs)
                            {
                                if (structType.Name == template.StructureName)
                                {
                                    templateStructure = structType;
                                    break;
                                }
                            }
                        }
                        break;
                    }
                }
                if (template != null)
                {
                    newName = template.Name;
                    nameTaken = true;
                    // The scan repeats until a full pass finds no clash. For example, with "Speed"
                    // and "Speed1" in the program, the first pass moves to Speed1 and then Speed2,
                    // and the second pass accepts "Speed2".
                    while (nameTaken)
                    {
                        nameTaken = false;
                        foreach (object existingVariable in program.Variables)
                        {
                            if (((Variable)existingVariable).Name == newName)
                            {
                                nameTaken = true;
                                newName = startname + counter.ToString();
                                counter++;
                            }
                        }
                    }
                }
            }
            if (template != null)
            {
                // The clone keeps the template's type and settings; its name and IDs are
                // overwritten below.
                memoryVariable = (MemoryVariable)template.Clone();
            }
            else
            {
                // Without a template, type and length come from the pin, and the program supplies
                // a free name derived from startname.
                memoryVariable.FillByPin(sourcepin);
                newName = program.GetNewVariableName(startname);
            }
            // Fresh unique and program-level IDs are assigned in every case, so a clone never
            // shares IDs with its template.
            memoryVariable.UniqueID = program.PLC.GetNewUniqueID();
            memoryVariable.ID = program.GetNewVariableID();
            memoryVariable.Name = newName;
            program.Variables.Add(memoryVariable);
            // An equal structure already in the project is reused. Otherwise the template
            // structure is renamed to a free name and added. Suffixes start at 0, so a clashing
            // "Recipe" becomes "Recipe0" if that name is free.
            if (templateStructure != null)
            {
                counter = 0;
                string name = templateStructure.Name;
                StructType structure = program.PLC.Project.GetStructure(name);
                if ((structure != null) && structure.IsEqual(templateStructure))
                {
                    sourcepin.StructureName = structure.Name;
                }
                else
                {
                    while (program.PLC.Project.GetStructure(name) != null)
                    {
                        name = templateStructure.Name + counter.ToString();
                        counter++;
                    }
                    templateStructure.Name = name;
                    program.PLC.Project.Structures.Add(templateStructure);
                    sourcepin.StructureName = templateStructure.Name;
                }
            }
            // Allocation comes last, after the variable is in the program list; btnOK_Click reads
            // Address and Len only after this returns.
            program.PLC.Allocate(memoryVariable);
            return memoryVariable;
        }

        /// <summary>
        /// Only the designer's component container is disposed here; the rows added in the
        /// constructor belong to the form's Controls collection.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds the bottom panel holding OK and Cancel. These are wired as AcceptButton and
        /// CancelButton so Enter and Esc trigger the same handlers. The form is fixed-size and
        /// centered, and the constructor later stretches its height to fit the rows.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UIModifyDiagramVariables));
            this.panBottom = new TitleBar();
            this.btnOK = new exButton();
            this.btnCancel = new exButton();
            this.panBottom.SuspendLayout();
            base.SuspendLayout();
            this.panBottom.Border = true;
            this.panBottom.BorderColor = SystemColors.ControlDarkDark;
            this.panBottom.Controls.Add(this.btnOK);
            this.panBottom.Controls.Add(this.btnCancel);
            this.panBottom.Dock = DockStyle.Bottom;
            this.panBottom.EndColor = SystemColors.ControlLightLight;
            this.panBottom.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25f);
            this.panBottom.ForeColor = Color.White;
            this.panBottom.HTextAlign = System.Windows.Forms.HorizontalAlignment.Left;
            this.panBottom.Location = new System.Drawing.Point(0, 0x6f);
            this.panBottom.Name = "panBottom";
            this.panBottom.Size = new System.Drawing.Size(0x1bc, 0x29);
            this.panBottom.StartColor = SystemColors.ActiveBorder;
            this.panBottom.TabIndex = 0x23;
            this.panBottom.Title = null;
            this.panBottom.VTextAlign = VerticalAlignment.Center;
            this.btnOK.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            this.btnOK.BackColor = SystemColors.Control;
            this.btnOK.ButtonBorderColor = Color.Black;
            this.btnOK.ButtonEndColor = Color.FromArgb(0xc0, 0xc0, 0xff);
            this.btnOK.ButtonStartColor = Color.FromArgb(0, 0, 0xc0);
            this.btnOK.Caption = "OK";
            this.btnOK.Cursor = Cursors.Hand;
            this.btnOK.DialogResult = DialogResult.OK;
            this.btnOK.ForeColor = Color.White;
            this.btnOK.Image = (Image)resources.GetObject("btnOK.Image");
            this.btnOK.Location = new System.Drawing.Point(8, 6);
            this.btnOK.Name = "btnOK";
            this.btnOK.Radius = 9;
            this.btnOK.Size = new System.Drawing.Size(0x4c, 30);
            this.btnOK.TabIndex = 0x12;
            this.btnOK.TrasparentColor = Color.Purple;
            this.btnOK.Click += new EventHandler(this.btnOK_Click);
            this.btnCancel.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            this.btnCancel.BackColor = SystemColors.Control;
            this.btnCancel.ButtonBorderColor = Color.Black;
            this.btnCancel.ButtonEndColor = Color.FromArgb(0xc0, 0xc0, 0xff);
            this.btnCancel.ButtonStartColor = Color.FromArgb(0, 0, 0xc0);
            this.btnCancel.Caption = "Annulla";
            this.btnCancel.Cursor = Cursors.Hand;
            this.btnCancel.DialogResult = DialogResult.Cancel;
            this.btnCancel.ForeColor = Color.White;
            this.btnCancel.Image = (Image)resources.GetObject("btnCancel.Image");
            this.btnCancel.Location = new System.Drawing.Point(0x69, 6);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Radius = 8;
            this.btnCancel.Size = new System.Drawing.Size(0x52, 30);
            this.btnCancel.TabIndex = 0x13;
            this.btnCancel.TrasparentColor = Color.Purple;
            this.btnCancel.Click += new EventHandler(this.btnCancel_Click);
            base.AcceptButton = this.btnOK;
            base.AutoScaleDimensions = new System.Drawing.SizeF(6f, 13f);
            base.AutoScaleMode = AutoScaleMode.Font;
            this.BackColor = Color.White;
            base.CancelButton = this.btnCancel;
            base.ClientSize = new System.Drawing.Size(0x1bc, 0x98);
            base.Controls.Add(this.panBottom);
            base.FormBorderStyle = FormBorderStyle.FixedSingle;
            base.Icon = (Icon)resources.GetObject("$this.Icon");
            base.MaximizeBox = false;
            base.MinimizeBox = false;
            base.Name = "UIModifyDiagramVariables";
            base.StartPosition = FormStartPosition.CenterScreen;
            this.Text = "Modifica Associazione Variabili e I/O";
            this.panBottom.ResumeLayout(false);
            base.ResumeLayout(false);
        }
    }
}
