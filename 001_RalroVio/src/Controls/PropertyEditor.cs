/*
 * A control that builds an edit form from the public fields and properties of the object given to
 * Source that carry a Property attribute (PropertyText or PropertyCombo). CreateLayout sorts the
 * members by the attribute's Order, gathers them into Group records by GroupName, and makes one
 * Item per member with its editor control and a snapshot of its value. OnPaint draws the group
 * title bars and the labels, places each editor in the right half of its row, and shows error and
 * help text near the bottom. An edit is written back to the object through reflection only when
 * its control loses focus, which raises DataChanged. Store forces that write-back before Source is
 * replaced, and DataInit and PressButton report item creation and clicks on combo buttons.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Collections;
using System.ComponentModel;
using System.Reflection;
using RalroVio.Exceptions;

namespace RalroVio.Controls
{ 
    [ToolboxBitmap(typeof(PropertyEditor),"PropertyEditor.bmp")]
    public class PropertyEditor : System.Windows.Forms.Control
    {
        /// <summary>
        /// Parallel lists: m_GroupTitles[i] is the name of m_Groups[i], so IndexOf on the titles
        /// finds a group, and both are cleared together in CreateLayout.
        /// </summary>
        private ArrayList m_Groups = new ArrayList();
        private ArrayList m_GroupTitles = new ArrayList();

        private Color m_TitleStartColor;
        private Color m_TitleEndColor;
        private Color m_TitleBorderColor;
        private Color m_TitleForeColor;
        private bool m_TitleBorder;
        private Font m_TitleFont;
        /// <summary>
        /// Derived in the TitleFont setter and used as the starting height of each group before its
        /// editors' heights are added.
        /// </summary>
        private int m_TitleHeight;

        private Color m_PropertyBorderColor;
        private Font m_PropertyFont;
        private Color m_PropertyForeColor;

        private StringAlignment m_HTitleTextAlign;
        private StringAlignment m_VTitleTextAlign;

        private bool m_Border;
        private Color m_BorderColor;
        private object m_object;
        private string m_HelpString;
        /// <summary>
        /// Set in OnPaint when help is drawn; Control_EnterFocus invalidates only this area when
        /// the focused editor changes.
        /// </summary>
        private Rectangle m_HelpRectangle;
        private Rectangle m_ErrorRectangle;
        /// <summary>
        /// Used only as a store of one string per child control: CreateLayout sets the string from
        /// the attribute's HelpString and Control_EnterFocus reads it back.
        /// </summary>
        private HelpProvider m_Help;

        public event DataChangedDelegate DataChanged;
        public event DataInitDelegate DataInit;
        public event PressButtonDelegate PressButton;

        public PropertyEditor()
        {
            SuspendLayout();
            this.Name = "PropertyEditor1";
            
            this.Font = new Font("Microsoft Sans Serif",8.25f,FontStyle.Regular,GraphicsUnit.Point,0);
           
            this.Size = new System.Drawing.Size(312, 24);
            this.BackColor = System.Drawing.SystemColors.Window;

          

            
            // Assigned through the property rather than the field so that m_TitleHeight is
            // computed; CreateLayout, triggered by the Source assignment below, uses that height.
            TitleFont = new Font("Microsoft Sans Serif",11f,FontStyle.Regular,GraphicsUnit.Point,0);
            m_PropertyFont = (Font)Font.Clone();

            m_TitleStartColor = System.Drawing.Color.DarkBlue;
            m_TitleEndColor = System.Drawing.Color.LightBlue;
            m_TitleBorderColor = System.Drawing.Color.LightGray;
            m_TitleBorder = true;
            m_TitleForeColor = System.Drawing.SystemColors.ActiveCaptionText;
            m_PropertyForeColor = System.Drawing.SystemColors.WindowText;



            m_Border = false;
            m_PropertyBorderColor = System.Drawing.Color.LightGray;
            m_BorderColor = System.Drawing.Color.Gray;
            m_HelpString = "";

            m_Help = new HelpProvider();
           
           

            Utility.ContentAlignmentToStringAlignement(ContentAlignment.MiddleLeft,out m_HTitleTextAlign,out m_VTitleTextAlign);





            // Starts the control with a sample layout of four text items in two groups.
            this.Source = new PropertyEditor.ExampleObject();
            ResumeLayout(false);
            
            
        }

        /// <summary>
        /// If a child editor holds focus, runs its lost-focus write-back now so that a pending edit
        /// goes to the current object before that object or the layout is replaced; it stops at the
        /// first focused child.
        /// </summary>
        private void Store()
        {
            if (ContainsFocus)
            {
                foreach (Control c in Controls)
                {
                    if (c.Focused)
                    {
                        Control_LostFocus(c, new EventArgs());
                        break;
                    }
                }
            }
        }

        #region "Dispose"
        protected override void Dispose(bool disposing)
        {
            // Also disposes any font assigned through TitleFont, so a font passed in there is
            // owned by this control afterwards.
            base.Dispose(disposing);           
            if (m_TitleFont!=null)
                m_TitleFont.Dispose();

           
        }
        #endregion   
     
        #region "Public Properties"

        public object Source
        {
            get
            {
                return m_object;
            }
            set
            {
                // Store must run while m_object still refers to the old object, because
                // Control_LostFocus writes into m_object. A null value keeps the existing editors
                // on screen.
                Store();
                m_object = value;
                if (value !=null)
                    CreateLayout(value);
            }
        }

        [
        Description("Colore del bordo del titolo"),Browsable(true)
        ]
        public bool TitleBorder
        {
            get
            {
                return this.m_TitleBorder;
            }
            set
            {
                m_TitleBorder = value;
                Invalidate();
            }
        }
        [
        Description("Colore del bordo del titolo"), Browsable(true)
        ]
        public Color TitleBorderColor
        {
            get
            {
                return m_TitleBorderColor;
            }
            set
            {
                m_TitleBorderColor = value;
                Invalidate();
            }
        }
        
        [
        Description ("Font dei titoli"),Browsable(true)
        ]
        public System.Drawing.Font TitleFont
        {
            get
            {
                return m_TitleFont;
            }
            set
            {
                m_TitleFont = value;

                // The title bar height is the font's line height plus 4 pixels of padding; OnPaint
                // uses the same sum when it draws the bar.
                m_TitleHeight = m_TitleFont.Height + 4; //Valido solo in ambiente Miscrosoft Vista 

                Invalidate();
            }
        }
        
        [
            Description("Colore di partenza della sfumatura del titolo"), Browsable(true)
        ]
        public Color TitleStartColor
        {
            get
            {
                return m_TitleStartColor;
            }
            set
            {
                m_TitleStartColor = value;
                Invalidate();
            }
        }

        [
            Description("Colore di arrivo della sfumatura del titolo"), Browsable(true)
        ]
        public Color TitleEndColor
        {
            get
            {
                return m_TitleEndColor;
            }
            set
            {
                m_TitleEndColor = value;
                Invalidate();
            }
        }
        [
        Description ("Colore del testo dei titoli"), Browsable(true)
        ]
        public Color TitleForeColor
        {
            get
            {
                return m_TitleForeColor;
            }
            set
            {
                m_TitleForeColor = value;
                Invalidate();
            }
        }

        [
        Description("Colore del bordo delle proprietà"), Browsable(true)
        ]
        public Color PropertyBorderColor
        {
            get
            {
                return m_PropertyBorderColor;
            }
            set
            {
                m_PropertyBorderColor = value;
                Invalidate();
            }
        }
        [
        Description("Colore del testo della proprietà"), Browsable(true)
        ]
        public Color PropertyForeColor
        {
            get
            {
                return m_PropertyForeColor;
            }
            set
            {
                m_PropertyForeColor = value;
                Invalidate();
            }
        }

        [
        Description("Font delle proprietà"), Browsable(true)
        ]
        public Font PropertyFont
        {
            get
            {
                return m_PropertyFont;
            }
            set
            {
                m_PropertyFont = value;
                // Assigning Source again commits focused edits and rebuilds every editor, so they
                // are created with the new font.
                Source = m_object;
                Invalidate();
            }
        }
        #endregion

        #region "Public Methods"


        /// <summary>
        /// Relabels the first item whose member name matches and returns; nothing is invalidated
        /// here, so the label changes on the next paint. An unknown name throws
        /// PropertyEditorException.
        /// </summary>
        public void ChangeDescription(string MemberName, string newDescription)
        {
            foreach (Group g in m_Groups)
            {
                foreach (Item item in g.Items) 
                {
                    if (item.Name == MemberName)
                    {
                        item.Label = newDescription;
                        return;
                    }    
                }
            }

            throw new RalroVio.Exceptions.PropertyEditorException("Impossibile cambiare la label del membro di classe è inesistente");
        }

        /// <summary>
        /// Marks the first item with a matching member name. The error icon, and the error text
        /// when that editor has focus, appear on the next paint, which also clears ErrorText for
        /// items not in error.
        /// </summary>
        public void SetError(string MemberName,bool error,string ErrorText)
        {
            foreach (Group g in m_Groups)
            {
                foreach (Item item in g.Items)
                {
                    if (item.Name == MemberName)
                    {
                        item.Error = error;
                        item.ErrorText = ErrorText;
                        return;
                    }
                }
            }

            throw new RalroVio.Exceptions.PropertyEditorException("Impossibile trovare l'elemento");
        }
        #endregion
        private void CreateLayout(object obj)
        {
            #region "Input Check"
            SuspendLayout();
            // Handlers are detached before Controls.Clear so that the old editors no longer call
            // back into this control.
            foreach (Control c in Controls)
            {
                c.GotFocus -= new EventHandler(Control_EnterFocus);
                c.LostFocus -= new EventHandler(Control_LostFocus);
                c.KeyDown -= new KeyEventHandler(Control_KeyDown);
            }

            Controls.Clear();
            m_Groups.Clear();
            m_GroupTitles.Clear();
            
            #region "Members Order"

            Hashtable Ordin;
            Ordin = new Hashtable();

            Property prop;

            // Type.GetMembers() with no arguments returns public members only, so non-public
            // fields and properties never get an editor.
            foreach (MemberInfo iter in obj.GetType().GetMembers())
            {
                if ((iter.MemberType == MemberTypes.Field) || (iter.MemberType == MemberTypes.Property))
                {
                    if (iter.GetCustomAttributes (typeof(Property),true).Length!=0)
                    {
                        prop = (Property)iter.GetCustomAttributes (typeof(Property),true)[0];
                        // Hashtable.Add throws on a duplicate key, so two members with the same
                        // Order make CreateLayout fail.
                        Ordin.Add(prop.Order,iter);
                    }
                }
            }

            MemberInfo[] ValInfo = new MemberInfo[Ordin.Count];
            

            Int32[] KeyInfo = new Int32[Ordin.Count];
            
            Ordin.Values.CopyTo(ValInfo,0);
            Ordin.Keys.CopyTo(KeyInfo,0);
            // Sorts the members in step with their Order keys; Orders 3, 0, 1 give the members in
            // the order 0, 1, 3.
            Array.Sort(KeyInfo,ValInfo);
            #endregion
            #endregion

            #region "Layot Creation"
            int indGroup=0;
            Group grp;
            int h=0;
            foreach (MemberInfo memI in ValInfo)
            {
                prop =(Property) memI.GetCustomAttributes(typeof (Property),true)[0];
                // Groups are made in order of first appearance in the sorted list, so a group's
                // place follows the smallest Order among its members.
                if (!m_GroupTitles.Contains(prop.GroupName))
                {
                    
                    grp = new Group (prop.GroupName);
                    m_GroupTitles.Add (prop.GroupName);                    
                    m_Groups.Add(grp);
                    grp.Height = m_TitleHeight;
                    
                }
                else
                {
                    grp = (Group)m_Groups[m_GroupTitles.IndexOf(prop.GroupName)];
                  
                }

                Item item = new Item ();
                item.Name = memI.Name;
                grp.Items.Add(item);
                item.Label = prop.Description;
                item.attribute = prop;

                #region Set Data
                //SET DATA
                if (memI is FieldInfo)
                    item.oldValue = ((FieldInfo)memI).GetValue(obj);
                else
                    item.oldValue = ((PropertyInfo)memI).GetValue(obj,null);
                #endregion

                #region PropertyText
                if (prop is PropertyText)
                {
                    ExTextBox txt;

                    txt = new ExTextBox();


                    txt.BorderStyle = BorderStyle.FixedSingle;
                    txt.BorderColor = m_PropertyBorderColor;
                    txt.TextAlign = HorizontalAlignment.Left;
                    txt.MaxLength = ((PropertyText)prop).MaxChars;
                    txt.Filter = ((PropertyText)prop).Filter;
                    txt.ForeColor = m_PropertyForeColor;
                    txt.Font = m_PropertyFont;

                    // The MemberInfo kept in Tag is what Control_LostFocus uses to find the item
                    // and write the value.
                    txt.Tag = memI;
                    //SET DATA 2
                    if (memI is FieldInfo)
                        txt.Value = ((FieldInfo)memI).GetValue(obj);
                    else
                        txt.Value = ((PropertyInfo)memI).GetValue(obj,null);
                    
                    txt.SelectionLength = 0;
                   
                    txt.GotFocus += new EventHandler(Control_EnterFocus);
                    txt.LostFocus += new EventHandler(Control_LostFocus);
                    txt.KeyDown += new KeyEventHandler(Control_KeyDown);

                    item.Control = txt;
                    Controls.Add(txt);
                    grp.Height += txt.Height;

                    m_Help.SetHelpString(txt,prop.HelpString);
                    // For a text item DataInit is raised after the editor is filled and added to
                    // Controls.
                    if (DataInit !=null)
                            DataInit(this,new EventPropertyArgs(item));

                }

                #endregion                
                #region PropertyCombo
                else if (prop is PropertyCombo)
                {

                    ExComboBox cmb;

                    cmb = new ExComboBox();
                    cmb.BorderStyle = BorderStyle.FixedSingle;
                    cmb.BorderColor = m_PropertyBorderColor;
                    
                    cmb.Tag = memI;


                    cmb.Font = m_PropertyFont;
                    cmb.ForeColor = m_PropertyForeColor;
                    cmb.DropDownStyle = ComboBoxStyle.DropDownList;
                    if (((PropertyCombo)prop).DisplayStrings !=null)
                    {
                        for (int i=0;i<((PropertyCombo)prop).DisplayStrings.Length;i++)
                        {
                            // DisplayStrings and Values are paired by index, so Values needs at
                            // least as many entries as DisplayStrings.
                            cmb.Add (((PropertyCombo)prop).DisplayStrings[i],((PropertyCombo)prop).Values[i]);
                        }
                    }

                    cmb.GotFocus +=new EventHandler (Control_EnterFocus);
                    cmb.LostFocus+=new EventHandler (Control_LostFocus);
                    cmb.KeyDown +=new KeyEventHandler (Control_KeyDown);
                    cmb.Tag = memI;


                    item.Control = cmb;
                    // For a combo, DataInit is raised before SelectedData is set and before the
                    // control is added, so a handler can still add entries to item.Control.
                    if (DataInit !=null)
                        DataInit(this,new EventPropertyArgs(item));
                    if (memI is FieldInfo)
                        cmb.SelectedData = (((FieldInfo)memI).GetValue(obj));
                    else
                        cmb.SelectedData = (((PropertyInfo)memI).GetValue(obj,null));

                 
                    // The optional button carries its Item in Tag, so btn_Click can raise
                    // PressButton for that row; OnPaint later places it at the row's right edge.
                    if (((PropertyCombo)prop).HasButton)
                    {
                        Button btn = new Button();
                        btn.Width = ((PropertyCombo)prop).btnWidth;
                        btn.ForeColor= m_PropertyForeColor;
                        btn.BackColor = this.BackColor;
                        btn.FlatStyle = FlatStyle.Flat;
                        btn.Text = ((PropertyCombo)prop).btnText;
                        btn.Click +=new EventHandler (btn_Click);
                        btn.Tag = item;
                        item.Button = btn;

                        Controls.Add(btn);

                    }

                    Controls.Add(cmb);
                    grp.Height += cmb.Height;


                    m_Help.SetHelpString(cmb,prop.HelpString);

                    
                }
                #endregion

            }
            #region "Layout Graphic"
            // Stacks the groups vertically with 15 pixels between them; heights 60 and 40 place
            // them at y = 0 and y = 75.
            h=0;
            for (int i=0;i<m_Groups.Count;i++)
            {
                grp = (Group)m_Groups[i];

                grp.Location = new Point(0,h);
                h+= (grp.Height + 15);
            }
            #endregion
            #endregion
            ResumeLayout();
            Invalidate();
        }

        private void btn_Click(object sender, EventArgs e)
        {
            if (PressButton !=null)
                PressButton(this,new EventPropertyArgs((Item)((Button)sender).Tag));
        }

        private void Control_EnterFocus(object sender, EventArgs e)
        {
            // Shows the help string of the editor that just got focus and repaints only the help
            // area.
            m_HelpString = m_Help.GetHelpString((Control)sender);
            Invalidate(m_HelpRectangle);
        }
        /// <summary>
        /// Returns the first item with that member name, or null when there is none.
        /// </summary>
        private Item FindItem(string Name)
        {
            foreach (Group g in m_Groups)
            {
                foreach (Item item in g.Items)
                {
                    if (item.Name == Name)
                    {
                        return item; 
                    }    
                }
            }
            return null;
        }
        private void Control_LostFocus(object sender, EventArgs e)
        {
            // Tag holds the MemberInfo that CreateLayout stored; this handler is attached only to
            // ExTextBox and ExComboBox editors.
            MemberInfo m = (MemberInfo)((Control)sender).Tag;

            #region "ExTextBox"
            try
            {
                


                m_HelpString = "";
                Item item;
                if (sender is ExTextBox)
                {
                    item = FindItem(m.Name);
                    // object.Equals copes with null on either side; write-back happens only when
                    // the value differs from the snapshot, and refreshing the snapshot stops a
                    // later focus loss from raising DataChanged again.
                    if (!object.Equals(item.oldValue, ((ExTextBox)sender).Value))
                    {
                        if (m is FieldInfo)
                            ((FieldInfo)m).SetValue(m_object, ((ExTextBox)sender).Value);
                        else
                            ((PropertyInfo)m).SetValue(m_object, ((ExTextBox)sender).Value, null);


                        item.oldValue = ((ExTextBox)sender).Value;
                        if (DataChanged != null)
                            DataChanged(sender, new EventPropertyArgs(item));

                        
                    }
                }
                else if (sender is ExComboBox )
                {
                    
                    m = (MemberInfo)((Control)sender).Tag;
                    item = FindItem(m.Name);
                    // For a combo, the comparison and write-back run only when the snapshot is not
                    // null.
                    if (item.oldValue != null && !item.oldValue.Equals(((ExComboBox)sender).SelectedData))
                    {
                        if (m is FieldInfo)
                            ((FieldInfo)m).SetValue(m_object, ((ExComboBox)sender).SelectedData);
                        else
                            ((PropertyInfo)m).SetValue(m_object, ((ExComboBox)sender).SelectedData, null);


                        item.oldValue = ((ExComboBox)sender).SelectedData;
                        if (DataChanged != null)
                            DataChanged(sender, new EventPropertyArgs(item));
                    }
                }
                Invalidate();
            }
            catch 
            {
                throw new RalroVio.Exceptions.PropertyEditorException("Tipo di dato non corretto. \nNome:" + m.Name + "\nTipo:" + m.MemberType.GetTypeCode().ToString());

            }
            #endregion
            
        }

        /// <summary>
        /// Up and Down move through the child controls in tab order, wrapping at either end, while
        /// the editor does not handle the key itself.
        /// </summary>
        private void Control_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Down)
            {
                e.Handled = true;
                SelectNextControl((Control)sender,true,true,false,true);
            }
            if (e.KeyCode == Keys.Up)
            {
                e.Handled = true;
                SelectNextControl((Control)sender,false,true,false,true);
            }

        }
        
        protected override void OnResize(EventArgs e)
        {
            base.OnResize (e);
            // The whole control is repainted because each editor's width comes from Width during
            // OnPaint.
            Invalidate(ClientRectangle); 
        }
       
        /// <summary>
        /// Besides drawing, OnPaint sets the location and size of every editor and button, so the
        /// layout follows Width on each paint.
        /// </summary>
        protected override void OnPaint(PaintEventArgs e)
        {
            string ToolTip=null;
            base.OnPaint (e);
            SuspendLayout();
            
             
            if (m_Border)
            {
                 using (Pen pen = new Pen(m_BorderColor))
                     e.Graphics.DrawRectangle(pen,ClientRectangle);
             }
            
                
            Rectangle GroupRect;
            Pen TerBorderPen =   new Pen(TitleBorderColor);
            
            SolidBrush Terbrush = new  SolidBrush(TitleForeColor);
            StringFormat fmtG = new StringFormat();
            fmtG.Alignment = m_HTitleTextAlign;
            fmtG.LineAlignment = m_VTitleTextAlign;
            
            StringFormat propertyTextFormat = new StringFormat();
            propertyTextFormat.Trimming = StringTrimming.EllipsisCharacter;
            propertyTextFormat.Alignment = StringAlignment.Near;
            propertyTextFormat.LineAlignment = StringAlignment.Center;
            propertyTextFormat.FormatFlags = StringFormatFlags.NoWrap;


           
            Pen PropertyPen =new Pen(PropertyBorderColor);

            SolidBrush PropertyBrush = new SolidBrush(PropertyForeColor);
 
            
 
            #region "Groups Drawing"
            foreach (Group g in this.m_Groups)
            {
                // GroupRect is reused as a cursor: first the title bar, then each label cell below
                // the previous one via GroupRect.Bottom.
                GroupRect = new Rectangle(g.Location,new Size(Width-1,this.TitleFont.Height+4));
                using (LinearGradientBrush b = new LinearGradientBrush (GroupRect,m_TitleStartColor,m_TitleEndColor,45,false))
                    e.Graphics.FillRectangle(b,GroupRect);

                e.Graphics.DrawString(g.Name,this.TitleFont,Terbrush,GroupRect,fmtG);
                if (TitleBorder)
                    e.Graphics.DrawRectangle(TerBorderPen,GroupRect);

                #region "Property Drawing"
                int w = GroupRect.Width +1;
                int left = GroupRect.Left;
                
                Item item;
                
                for (int i=0;i<g.Items.Count;i++)
                {
                    item = (Item)g.Items[i];
                    // The label cell takes half the width (w >> 1). w equals Width, so with Width
                    // 312 the label gets 156 pixels and the editor the other 156; the row height
                    // follows the editor's height.
                    GroupRect = new Rectangle (left,GroupRect.Bottom,w>>1,item.Control.Height - ((item.Control is ExTextBox)?1:2) );

                    e.Graphics.DrawRectangle(PropertyPen,GroupRect);
                    e.Graphics.DrawString(item.Label,PropertyFont,PropertyBrush,GroupRect,propertyTextFormat);
                    
                    #region Error Drawing
                    
                    if (item.Error)
                    {
                        if (item.Control.Focused)
                            ToolTip = item.ErrorText;

                        // The error icon sits at the right end of the label cell, inset 3 pixels
                        // from top and bottom.
                        e.Graphics.DrawIcon(SystemIcons.Error,new Rectangle(GroupRect.Right-GroupRect.Height,GroupRect.Top+3,GroupRect.Height-6,GroupRect.Height-6)); 
                    }
                    else
                        item.ErrorText = "";
                    #endregion

                    item.Control.Location = new Point (GroupRect.Right,GroupRect.Y);

                    if (item.Button == null)
                    {
                        if (item.Control.Width!=w - GroupRect.Width)
                            item.Control.Size = new Size(w-GroupRect.Width,PropertyFont.Height+4); //4 valido solo in ambiente Microsoft Vista
                    }
                    else
                    {
                        // The button is pinned to the right edge and the editor shrinks by the
                        // button's width, so both fit in the right half.
                        item.Button.Location = new Point(GroupRect.Right+w-GroupRect.Width-item.Button.Width,GroupRect.Y);
                        if (item.Control.Width!=w-GroupRect.Width - item.Button.Width)
                            item.Control.Size =new Size(w-GroupRect.Width-item.Button.Width,PropertyFont.Height+4); //4 valido solo in ambiente Microsoft Vista

                        item.Button.Height = item.Control.Height-1;
                        
                     }
                    
                }
                #endregion
            }
            #endregion

            #region "Tool Tip"
            propertyTextFormat.FormatFlags = StringFormatFlags.LineLimit;
            propertyTextFormat.LineAlignment = StringAlignment.Near;
            propertyTextFormat.Alignment = StringAlignment.Near;
            propertyTextFormat.Trimming = StringTrimming.EllipsisWord;
            
            
            
            // The error area is fixed 120 pixels above the bottom, and the help area sits 10
            // pixels below it with a height of 65, so a short control draws them outside its
            // client area.
            m_ErrorRectangle = new   Rectangle (45,Height-120,Width-50,40);
            if (ToolTip != null)
            {
                
                
                e.Graphics.DrawIcon(SystemIcons.Error,5,m_ErrorRectangle.Top);
                e.Graphics.DrawString(ToolTip,PropertyFont,PropertyBrush,m_ErrorRectangle,propertyTextFormat);
            }


            if (m_HelpString!=null && m_HelpString !="")
            {
                m_HelpRectangle = new Rectangle (45,m_ErrorRectangle.Bottom+ 10,
                                                 m_ErrorRectangle.Width,65);
                e.Graphics.DrawIcon(SystemIcons.Question,5,m_HelpRectangle.Top);
                e.Graphics.DrawString(m_HelpString,PropertyFont,PropertyBrush,m_HelpRectangle,propertyTextFormat);   
            }
            
            #endregion
            #region "Dispose"
            PropertyBrush.Dispose();
            propertyTextFormat.Dispose();
            PropertyPen.Dispose();
            Terbrush.Dispose();
            fmtG.Dispose();
            TerBorderPen.Dispose();
            #endregion
            ResumeLayout();

        }

        #region PropertyEditor Class
        /// <summary>
        /// One row of the form: member name, editor control, label, attribute, value snapshot,
        /// error state and optional button.
        /// </summary>
        public class Item
        {
            public Item()
            {
            }
            public string Name;
            public Control Control;
            public string Label;
            public Attribute attribute;
            public object oldValue;
            public string ErrorText;
            public bool Error;
            public Button Button;

        }
        #endregion

        #region EventArgs
        public class EventPropertyArgs:EventArgs
        {
            private Item m_Item;

            public Item Item
            {
                get
                {
                    return m_Item;
                }
            }
            public EventPropertyArgs(Item item)
            {
                m_Item = item;
            }
        }
        public delegate void DataChangedDelegate(object sender, EventPropertyArgs e);
        public delegate void DataInitDelegate(object sender, EventPropertyArgs e);
		public delegate void PressButtonDelegate(object sender, EventPropertyArgs e);
        #endregion

        #region Group Class
        /// <summary>
        /// A titled block of items; Location and Height are computed in CreateLayout and read by
        /// OnPaint.
        /// </summary>
        class Group
        {
            private string m_Name;
            public ArrayList Items;
            public Point Location;
            public int Height;

            public Group(string name)
            {
                m_Name = name;
                Height = 0;
                Items = new ArrayList ();
            }
            public string Name
            {
                get
                {
                    return m_Name;
                }
            }
        }
        #endregion

        #region ExampleObject
        /// <summary>
        /// Sample source shown until another object is assigned; its attributes give Order,
        /// GroupName, label, filter, maximum length and help text.
        /// </summary>
        class ExampleObject
        {
            [PropertyText(0,"Guppo1","Etichetta 1",ExTextBox.Filters.NONE,100,"Qui sarà visualizzata la stringa di help 1")]
            public string item1;
            [PropertyText(1,"Guppo1","Etichetta 2",ExTextBox.Filters.NONE,100,"Qui sarà visualizzata la stringa di help 2")]
            public string item2;
            [PropertyText(2,"Guppo2","Etichetta 3",ExTextBox.Filters.NONE,100,"Qui sarà visualizzata la stringa di help 3")]
            public string item3;
            [PropertyText(3,"Guppo2","Etichetta 3",ExTextBox.Filters.NONE,100,"Qui sarà visualizzata la stringa di help 3")]
            public string item4;
            public ExampleObject()
            {
                item1 = "Questo è il contenuto";
                item2 = "Questo è il contenuto";
                item3 = "Questo è il contenuto";
                item4 = "Questo è il contenuto";
            }
        }

        #endregion 
    }



}
