/*
 * Lets the user build the menu tree that is downloaded to an operator panel. The panel's full tree
 * (panel.Root) fills trwDatabase and a clone of panel.RootToDownload fills trw. The user shapes
 * that clone by dragging nodes from either tree into trw, by context-menu commands (add, copy,
 * paste, delete, default node, properties) and by the check boxes, which set each node's Export
 * flag. Both trees are owner-drawn as grids of character cells. Each drawn box is stored on its
 * BaseNode and reused by the mouse handlers for hit-testing. The property grid edits the panel
 * itself, and Cancel swaps the original RootToDownload back in.
 */
namespace PLCSketch.UI
{
  using System;
  using System.IO;
  using System.Collections;
  using System.Windows.Forms;
  using System.Drawing;
  using System.Drawing.Drawing2D;
  using System.Drawing.Imaging;

  using PLCSketch;
  using PLCSketch.Controls;
  using RalroVio.Controls;
using System.ComponentModel;
using PLCSketch.Properties;
  public partial class UIModifyPanelMenu2: System.Windows.Forms.Form 
  {
    /// <summary>
    /// Values are positions in imlMenu; CreateProjectMenu casts them to pick the Delete and Copy
    /// icons, so this order must match the image list.
    /// </summary>
    private enum MenuImages
    {
      Image_Delete,
      Image_Copy
    }

    /// <summary>
    /// Values are indexes into iml, the ten-image list also used by the draw handlers when the path
    /// is shown; a node with children always gets IMAGE_GROUP, whatever its type.
    /// </summary>
    private enum TreeImages
    {
      IMAGE_GROUP = 0,
      IMAGE_ANALOG = 1,
      IMAGE_DIGITAL = 2,
      IMAGE_CLOCK = 3,
      IMAGE_SPECIAL = 4,
      IMAGE_GROUPAGGREGATE = 9
    }

    /// <summary>
    /// Sets up both trees, the property grid and all event wiring, and works on a clone of
    /// panel.RootToDownload so that Cancel can undo every change.
    /// </summary>
    public UIModifyPanelMenu2( OperatorPanel panel, Project project )
    {
      InitializeComponent();
      // The original RootToDownload is kept here and the panel is given a clone; btnCancel_Click
      // puts this object back, and every edit in the dialog goes to the clone.
      m_backupnode = panel.RootToDownload;
      panel.RootToDownload = (GroupNode)m_backupnode.Clone();

      trwDatabase.ItemHeight = 38;
      trwDatabase.Indent = 10;
      trwDatabase.ShowNodeToolTips = false;
      // The built-in image list is detached because OwnerDrawAll hands all painting to
      // trwDatabase_DrawNode, which draws icons itself from iml and imlNodeExt.
      trwDatabase.ImageList = null;
      trwDatabase.DrawMode = TreeViewDrawMode.OwnerDrawAll;
      // The left tree lists the panel's full tree (Root), not the download tree; -1 means append
      // every node.
      FillTreeDataBase( trwDatabase.Nodes , panel.Root.Nodes , -1 );
      trwDatabase.DrawNode += new DrawTreeNodeEventHandler( trwDatabase_DrawNode );

      // Panel must be set before CreateFixedMenu, which calls methods on the Panel field.
      Panel = panel;

      PanelCompiler.CompilingPanel = panel;
      CreateFixedMenu( panel.RootToDownload );

      m_pathshow = false;

      // FirstLevelPage picks how the top level is laid out; the draw handlers read the parent's
      // DisplayViewType to choose between one-row and two-row boxes.
      panel.Root.DisplayViewType =  panel.FirstLevelPage ? BaseNode.DisplayViewTypes.PAGELIST : BaseNode.DisplayViewTypes.ITEMLIST;
      panel.RootToDownload.DisplayViewType = panel.FirstLevelPage ? BaseNode.DisplayViewTypes.PAGELIST : BaseNode.DisplayViewTypes.ITEMLIST;

      // mcharacters is the number of character cells per row in both draw handlers and is given
      // the same value of 24.
      HMINode.DisplayCharacters = 24;
      mcharacters = 24;

      // m_backColor fills the node box, m_charColor fills each character cell and m_textcolor
      // paints the characters; unchecked nodes use translucent versions of the first two.
      m_backColor=Color.FromArgb( 16 , 105 , 158 );
      m_charColor = Color.FromArgb( 20 , 123 , 187 );
      m_textcolor = Color.White;
      

      // Only Download is offered here, and its Click handler is wired in code because the designer
      // leaves it unconnected.
      btnExport.Visible = false;

      btnDownload.Visible = true;
      btnDownload.Click += new EventHandler( btnDownload_Click );

      panProperties.Visible = true;
      splitter.Visible = true;


      Text = Text + " - " + Panel.Name;

      // The property grid is created in code and sized to fill panProperties under its title bar;
      // anchoring on all four sides makes it grow with the panel.
      UIProperties = new PLCSketch.Controls.PropertiesEditor();

      UIProperties.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
      UIProperties.Top = tltProperties.Bottom;
      UIProperties.Width = panProperties.Width;
      UIProperties.Height = panProperties.Height - tltProperties.Height;
      // The grid edits the OperatorPanel object itself; its changes are range-checked in
      // UIProperties_PropertyValueChanged.
      UIProperties.SelectedObject = panel;
      UIProperties.PropertySort = PropertySort.Categorized;
      UIProperties.PropertyValueChanged += new PropertyValueChangedEventHandler( UIProperties_PropertyValueChanged );

      panProperties.Controls.Add( UIProperties );

      trw.ItemHeight = 38;
      trw.Indent = 10;
      trw.ShowNodeToolTips = false;
      trw.ImageList = null;
      trw.DrawMode = TreeViewDrawMode.OwnerDrawAll;
      trw.DrawNode += new DrawTreeNodeEventHandler( trw_DrawNode );

      m_project = project;
      m_copynode = null;
      m_mousedown = false;

      // The right tree is filled before AfterCheck is attached, so copying each Export flag into
      // Checked here does not start the parent/child check propagation.
      FillTree( trw.Nodes , panel.RootToDownload.Nodes , -1 );

      CreateProjectMenu();

      // These trw handlers run the drag-and-drop (MouseDown, MouseMove, timer, DragOver,
      // DragDrop), check propagation and the context menu.
      trw.AfterCheck += new TreeViewEventHandler( trw_AfterCheck );
      trw.MouseDown += new MouseEventHandler( trw_MouseDown );
      trw.MouseMove += new MouseEventHandler( trw_MouseMove );
      trw.DragDrop += new DragEventHandler( trw_DragDrop );
      trw.MouseUp += new MouseEventHandler( trw_MouseUp );
      trw.DragEnter += new DragEventHandler( trw_DragEnter );
      trw.DragOver += new DragEventHandler( trw_DragOver );
      trw.GiveFeedback += new GiveFeedbackEventHandler( trw_GiveFeedback );
      trw.QueryContinueDrag += new QueryContinueDragEventHandler( trw_QueryContinueDrag );
      trw.DoubleClick += new EventHandler( trw_DoubleClick );
      trw.Resize += new EventHandler( trw_Resize );

      KeyDown += new KeyEventHandler( UIModifyPanelMenu_KeyDown );
      tmrdrag.Tick += new EventHandler( tmrdrag_Tick );


      // trwDatabase is only a drag source, so it gets mouse handlers but no drop handlers; it
      // shares trw_MouseUp so releasing the button in either tree resets the drag state.
      trwDatabase.Resize += new EventHandler( trwDatabase_Resize );
      trwDatabase.MouseMove += new MouseEventHandler( trwDatabase_MouseMove );
      trwDatabase.MouseUp += new MouseEventHandler( trw_MouseUp );
      trwDatabase.MouseDown += new MouseEventHandler( trwDatabase_MouseDown );

      // Each of the eight security levels above Admin is lowered to Admin; lower values are left
      // alone.
      if ( panel.Level1 > OperatorPanel.SecurityLevels.Admin )
      {
        panel.Level1 = OperatorPanel.SecurityLevels.Admin;
      }
      if ( panel.Level2 > OperatorPanel.SecurityLevels.Admin )
      {
        panel.Level2 = OperatorPanel.SecurityLevels.Admin;
      }
      if ( panel.Level3 > OperatorPanel.SecurityLevels.Admin )
      {
        panel.Level3 = OperatorPanel.SecurityLevels.Admin;
      }
      if ( panel.Level4 > OperatorPanel.SecurityLevels.Admin )
      {
        panel.Level4 = OperatorPanel.SecurityLevels.Admin;
      }
      if ( panel.Level5 > OperatorPanel.SecurityLevels.Admin )
      {
        panel.Level5 = OperatorPanel.SecurityLevels.Admin;
      }
      if ( panel.Level6 > OperatorPanel.SecurityLevels.Admin )
      {
        panel.Level6 = OperatorPanel.SecurityLevels.Admin;
      }
      if ( panel.Level7 > OperatorPanel.SecurityLevels.Admin )
      {
        panel.Level7 = OperatorPanel.SecurityLevels.Admin;
      }
      if ( panel.Level8 > OperatorPanel.SecurityLevels.Admin )
      {
        panel.Level8 = OperatorPanel.SecurityLevels.Admin;
      }
      // Makes sure the drag-delay timer is not running before any mouse input arrives.
      tmrdrag.Stop();
      Cursor = Cursors.Arrow;
    }
    /// <summary>
    /// Escape does not close the form; it only raises the application-wide App.Abort flag.
    /// </summary>
    private void UIModifyPanelMenu_KeyDown( object sender , KeyEventArgs e )
    {
      if ( e.KeyCode == Keys.Escape )
      {
        App.Abort = true;
      }
    }
    /// <summary>
    /// Applies side effects and range limits after the property grid changes a panel property, then
    /// repaints trw, whose drawing depends on the default node.
    /// </summary>
    private void UIProperties_PropertyValueChanged( object s , PropertyValueChangedEventArgs e )
    {
      
      // Turning the screen saver off clears the default node; turning it on points the screen
      // saver at the current default node, or at the download root when there is none.
      if ( e.ChangedItem.PropertyDescriptor.Name == "ScreenSaver"  )
      {
        if ( !Panel.ScreenSaver )
        {
          Panel.SetDefaultNode( null );
        }
        else
        {
          BaseNode node = Panel.GetDefaultNode();
          if ( node != null )
          {
            Panel.ScreenSaverNodeAddress = node.MyAddress;
          }
          else
          {
            Panel.ScreenSaverNodeAddress =  Panel.RootToDownload.MyAddress;
          }
        }
      }

      // Any band count outside 1..8 is reset to 8; for example 0 or 9 both become 8.
      if ( e.ChangedItem.PropertyDescriptor.Name == "PONOFFBands" )
      {
        if ( Panel.PONOFFBands < 1 || Panel.PONOFFBands > 8 )
     {
      Panel.PONOFFBands = 8;
     }
      }

      // Codes outside 1..254 are reset to 254, so entering 0 gives 254 and 300 gives 254.
      if ( e.ChangedItem.PropertyDescriptor.Name == "Code" )
      {
        if ( Panel.Code < 1 || Panel.Code > 254 )
     {
      Panel.Code = 254;
     }
      }

      trw.Invalidate();

      
    }
    private void trw_Resize( object sender , EventArgs e )
    {
      trw.Invalidate();
    }

    private void trwDatabase_Resize( object sender , EventArgs e )
    {
      trw.Invalidate();
    }
    /// <summary>
    /// Walks the whole subtree below root depth-first and, for nodes with one of three fixed ID
    /// values, replaces their String with the text of a menu the panel generates; other nodes are
    /// only descended into.
    /// </summary>
    public void CreateFixedMenu( BaseNode root )
    {
      foreach ( BaseNode node in root.Nodes )
      {
        if ( node.ID == 1095501873152 )
        {
          BaseNode prefixnode = Panel.CreateModuloSketchVersionMenu();
          node.String = prefixnode.String;
        }

        if ( node.ID == 1095501873153 )
        {
          BaseNode prefixnode = Panel.CreateRebuildVersionMenu();
          node.String = prefixnode.String;
        }

        if ( node.ID == 1095501873154 )
        {
          BaseNode prefixnode = Panel.CreateDownloadDateMenu();
          node.String = prefixnode.String;
        }


        // Recursion runs for every child whether or not it matched, so a matching node anywhere in
        // the tree is updated.
        CreateFixedMenu( node );
      }
    }
    /// <summary>
    /// Opens the download wizard modally for this panel; the dialog's result is not used here.
    /// </summary>
    private void btnDownload_Click( object sender , EventArgs e )
    {
      UIDownloadDisplayWizard download = new UIDownloadDisplayWizard( Panel );
      download.ShowDialog();
    }
    /// <summary>
    /// Paints one node of trwDatabase as a box of character cells, stores that box on the BaseNode
    /// for hit-testing, and draws selection, expander glyph and optional icons.
    /// </summary>
    private void trwDatabase_DrawNode( object sender , DrawTreeNodeEventArgs e )
    {
      // Set by m_mnuProperties_Click while a node's text is being changed, so that no half-updated
      // node is painted.
      if ( LayoutSuspended )
      {
        return;
      }

      if ( !e.Node.IsVisible )
      {
        return;
      }

      // pmIndent is 9 here against 34 in trw_DrawNode because this tree draws no check-box image
      // left of the box.
      trwDatabase.Indent = 17;
      int lineIndent = 17;
      int hmiIndent = 0;
      int pmIndent = 9;
      int plusmin = 0;

      // Horizontal offset of the box: a node at depth 2 starts 2 * 17 = 34 pixels further right
      // than a top-level node.
      int level = e.Node.Level * lineIndent + hmiIndent;

      Rectangle rect = e.Bounds;

      // A node whose bounds are not fully inside the client area is not painted at all, so a
      // half-scrolled row stays as the control left it.
      if ( !trwDatabase.ClientRectangle.Contains( rect ) )
      {
        return;
      }

      SolidBrush brush = new SolidBrush( Color.White );
      Pen p = new Pen( Color.Black );
      // Clears the whole row to white first, since with OwnerDrawAll nothing else erases the
      // previous paint.
      e.Graphics.FillRectangle( brush , rect.X , rect.Y , rect.Width + 1 , rect.Height + 1 );
      brush.Color = ForeColor;
      BaseNode node = (BaseNode)e.Node.Tag;
      string s = node.DisplayStringFilled();
      // The width of "O" sets the grid pitch: each cell advances (int)(width - 2) pixels, so with
      // a 9-pixel "O" and 24 cells the box is 24 * 7 + 4 = 172 pixels wide.
      SizeF size = e.Graphics.MeasureString( "O" , Font );
      Rectangle rectnode = new Rectangle();
      Rectangle nextrect;
      StringFormat format = new StringFormat();
      format.Alignment = StringAlignment.Center;
      format.LineAlignment = StringAlignment.Center;
      // Nodes without a parent are drawn as under an ITEMLIST, which limits them to one row of
      // cells.
      BaseNode.DisplayViewTypes parentdisplayviewtype = BaseNode.DisplayViewTypes.ITEMLIST;
      if ( node.Parent != null )
      {
        parentdisplayviewtype = node.Parent.DisplayViewType;

        if ( node.Parent.DisplayViewType == BaseNode.DisplayViewTypes.ITEMLIST )
        {
          // Under an ITEMLIST parent the box is one row high (17 pixels) and is placed 14 pixels
          // below the top of the row.
          rectnode = new Rectangle( new Point( rect.Location.X + 5 + level + plusmin + hmiIndent + pmIndent , rect.Location.Y + 30 - 16 ) , new Size( mcharacters * (int)( size.Width - 2 ) + 4 , 17 ) );
        }
        else
        {
          // Under any other parent type the box is 30 pixels high to hold two rows of cells,
          // starting 1 pixel below the top of the row.
          rectnode = new Rectangle( new Point( rect.Location.X + 5 + level + plusmin + hmiIndent + pmIndent , rect.Location.Y + 01 ) , new Size( mcharacters * (int)( size.Width - 2 ) + 4 , 30 ) );
        }
      }
      else
      {
        rectnode = new Rectangle( new Point( rect.Location.X + 5 + level + plusmin + hmiIndent + pmIndent , rect.Location.Y + 14 - (int)size.Height / 2 ) , new Size( mcharacters * (int)( size.Width - 2 ) + 4 , 17 ) );
      }

      // Default nodes are always dark red; other nodes use the full background color when checked
      // for export and a translucent one (alpha 63 of 255) when not.
      if ( e.Node.Checked )
      {
        if ( !node.IsDefault )
        {
          brush.Color = m_backColor;
        }
        else
        {
          brush.Color = Color.DarkRed;
        }
      }
      else
      {
        if ( !node.IsDefault )
        {
          brush.Color = Color.FromArgb( 63 , m_backColor );
        }
        else
        {
          brush.Color = Color.DarkRed;
        }
      }
      e.Graphics.FillRectangle( brush , rectnode );
      // The first character cell sits 3 pixels inside the box and is 3 pixels narrower than the
      // measured "O", leaving a gap between cells.
      Rectangle rectchar = new Rectangle( new Point( rect.Location.X + 2 + 6 + level + plusmin + hmiIndent + pmIndent , rectnode.Y + 2 + 1 ) , new Size( (int)size.Width - 3 , (int)size.Height - 1 ) );

      // Up to two rows of mcharacters cells are drawn; each cell is filled first and then gets the
      // matching character of s, if s is that long.
      for ( int i = 0 ; i < mcharacters * 2 ; i++ )
      {
        if ( e.Node.Checked )
        {
          if ( !node.IsDefault )
          {
            brush.Color = m_charColor;
          }
          else
          {
            brush.Color = Color.Red;
          }
        }
        else
        {
          if ( !node.IsDefault )
          {
            brush.Color = Color.FromArgb( 31 , m_charColor );
          }
          else
          {
            brush.Color = Color.Red;
          }
        }
        e.Graphics.FillRectangle( brush , rectchar );
        // Cells past the end of the display string stay empty but are still filled, so the grid
        // always shows its full width.
        if ( i < s.Length )
        {
          brush.Color = m_textcolor;
          e.Graphics.DrawString( s[ i ].ToString() , Font , brush , rectchar , format );
        }

        // After the last cell of the first row (index mcharacters - 1) the next cell moves back to
        // the left edge, 2 pixels below that row.
        if ( i != mcharacters - 1 )
        {
          rectchar.Offset( (int)size.Width - 2 , 0 );
        }
        else if ( i == mcharacters - 1 )
        {
          rectchar = new Rectangle( new Point( rect.Location.X + 2 + 6 + level + plusmin + hmiIndent + pmIndent , rectchar.Bottom + 2 ) , new Size( (int)size.Width - 3 , (int)size.Height - 1 ) );
        }

        // Under an ITEMLIST parent the loop stops after the first row, so such nodes show at most
        // mcharacters characters.
        if ( parentdisplayviewtype == BaseNode.DisplayViewTypes.ITEMLIST && i >= mcharacters - 1 )
        {
          break;
        }

      }
      // When m_pathshow is set, the node's tree icon and name are drawn in gray to the right of
      // the box; nodes with ID -1 are skipped.
      if ( m_pathshow && node.ID != -1 )
      {
        
        string path = node.Name;

        brush.Color = Color.Gray;
        e.Graphics.DrawImage( iml.Images[ e.Node.ImageIndex ] , rectnode.Right + 15 , rectnode.Top );
        e.Graphics.DrawString( path , Font , brush , rectnode.Right + 15 + iml.Images[ e.Node.ImageIndex ].Width , rectnode.Top );
        
      }
      // Nodes with ID -1, the value the add-node handlers give to new nodes, get the third
      // imlNodeExt icon beside the box.
      if ( node.ID == -1 )
      {
        e.Graphics.DrawImage( imlNodeExt.Images[ 2 ] , rectnode.Right + 15 , rectnode.Top );
      }
      nextrect = new Rectangle( rectnode.Left + 1 , rectnode.Top + 1 , rectnode.Width - 2 , rectnode.Height - 2 );

      // The selected node gets a 2-pixel orange frame and a faint orange fill on a box inset by
      // one pixel; every other node gets a thin black frame.
      if ( e.Node.TreeView.SelectedNode == e.Node )
      {
        p.Width = 2;
        p.Color = Color.Orange;
        brush.Color=Color.FromArgb( 25 , Color.Orange );
        e.Graphics.FillRectangle( brush, nextrect );
        e.Graphics.DrawRectangle( p , nextrect );
      }
      else
      {
        p.Color = Color.Black;
        
        e.Graphics.DrawRectangle( p , rectnode );
      }

      // The expander glyph is drawn by the visual-style renderer, centered on the box's middle
      // line, only for nodes that have children.
      int centerline = ( rectnode.Top + rectnode.Bottom) / 2;
      if ( trwDatabase.ShowPlusMinus )
      {
        if ( e.Node.Nodes.Count > 0 )
        {
          Rectangle rectplusmin = new Rectangle( level + hmiIndent + plusmin - 1 , centerline - 7 , 16 , 16 );
          System.Windows.Forms.VisualStyles.VisualStyleRenderer rend = new System.Windows.Forms.VisualStyles.VisualStyleRenderer( e.Node.IsExpanded ? System.Windows.Forms.VisualStyles.VisualStyleElement.TreeView.Glyph.Opened : System.Windows.Forms.VisualStyles.VisualStyleElement.TreeView.Glyph.Closed );
          rend.DrawBackground( e.Graphics , rectplusmin );
        }
      }

      // The stored rectangle is what trwDatabase_MouseDown tests clicks against, so only clicks
      // inside the drawn box select a node.
      node.Rectangle = rectnode;

      brush.Dispose();
      p.Dispose();
    }

    /// <summary>
    /// Paints a node of trw with the same cell grid as trwDatabase_DrawNode, plus an export check
    /// image left of the box and a fainter frame for unchecked nodes.
    /// </summary>
    private void trw_DrawNode( object sender , DrawTreeNodeEventArgs e )
    {

      if ( LayoutSuspended )
      {
        return;
      }

      if ( !e.Node.IsVisible )
      {
        return;
      }

      trw.Indent = 17;
      int lineIndent = 17;
      int hmiIndent = 0;
      // The 34-pixel indent leaves room for the 16-pixel check image drawn 20 pixels left of the
      // box.
      int pmIndent = 34;
      int plusmin = 0;

      int level = e.Node.Level * lineIndent + hmiIndent;

      Rectangle rect = e.Bounds;

      if ( !trw.ClientRectangle.Contains( rect ) )
      {
        return;
      }

      SolidBrush brush = new SolidBrush( Color.White );
      Pen p = new Pen( Color.Black );
      e.Graphics.FillRectangle( brush , rect.X , rect.Y , rect.Width + 1 , rect.Height + 1 );
      brush.Color = ForeColor;
      BaseNode node = (BaseNode)e.Node.Tag;
      string s = node.DisplayStringFilled();
      SizeF size = e.Graphics.MeasureString( "O" , Font );
      Rectangle rectnode = new Rectangle();

      Rectangle nextrect;

      StringFormat format = new StringFormat();
      format.Alignment = StringAlignment.Center;
      format.LineAlignment = StringAlignment.Center;
      BaseNode.DisplayViewTypes parentdisplayviewtype = BaseNode.DisplayViewTypes.ITEMLIST;
      if ( node.Parent != null )
      {
        parentdisplayviewtype = node.Parent.DisplayViewType;

        if ( node.Parent.DisplayViewType == BaseNode.DisplayViewTypes.ITEMLIST )
        {
          rectnode = new Rectangle( new Point( rect.Location.X + 5 + level + plusmin + hmiIndent + pmIndent , rect.Location.Y + 30 - 16 ) , new Size( mcharacters * (int)( size.Width - 2 ) + 4 , 17 ) );
        }
        else
        {
          rectnode = new Rectangle( new Point( rect.Location.X + 5 + level + plusmin + hmiIndent + pmIndent , rect.Location.Y + 01 ) , new Size( mcharacters * (int)( size.Width - 2 ) + 4 , 30 ) );
        }
      }
      else
      {
        rectnode = new Rectangle( new Point( rect.Location.X + 5 + level + plusmin + hmiIndent + pmIndent , rect.Location.Y + 14 - (int)size.Height / 2 ) , new Size( mcharacters * (int)( size.Width - 2 ) + 4 , 17 ) );
      }

      if ( e.Node.Checked )
      {
        if ( !node.IsDefault )
        {
          brush.Color = m_backColor;
        }
        else
        {
          brush.Color = Color.DarkRed;
        }

      }
      else
      {
        if ( !node.IsDefault )
        {
          brush.Color = Color.FromArgb( 63 , m_backColor );
        }
        else
        {
          brush.Color = Color.DarkRed;
        }
      }
      e.Graphics.FillRectangle( brush , rectnode );
      Rectangle rectchar = new Rectangle( new Point( rect.Location.X + 2 + 6 + level + plusmin + hmiIndent + pmIndent , rectnode.Y + 2 + 1 ) , new Size( (int)size.Width - 3 , (int)size.Height - 1 ) );

      for ( int i = 0 ; i < mcharacters * 2 ; i++ )
      {
        if ( e.Node.Checked )
        {
          if ( !node.IsDefault )
          {
            brush.Color = m_charColor;
          }
          else
          {
            brush.Color = Color.Red;
          }
        }
        else
        {
          if ( !node.IsDefault )
          {
            brush.Color = Color.FromArgb( 31 , m_charColor );
          }
          else
          {
            brush.Color = Color.Red;
          }
        }
        e.Graphics.FillRectangle( brush , rectchar );
        if ( i < s.Length )
        {
          brush.Color = m_textcolor;
          e.Graphics.DrawString( s[ i ].ToString() , Font , brush , rectchar , format );
        }

        if ( i != mcharacters - 1 )
        {
          rectchar.Offset( (int)size.Width - 2 , 0 );
        }
        else if ( i == mcharacters - 1 )
        {
          rectchar = new Rectangle( new Point( rect.Location.X + 2 + 6 + level + plusmin + hmiIndent + pmIndent , rectchar.Bottom + 2 ) , new Size( (int)size.Width - 3 , (int)size.Height - 1 ) );
        }

        if ( parentdisplayviewtype == BaseNode.DisplayViewTypes.ITEMLIST && i >= mcharacters - 1 )
        {
          break;
        }

      }
      if ( m_pathshow && node.ID != -1 )
      {
        string path = node.Name;

        brush.Color = Color.Gray;
        e.Graphics.DrawImage( iml.Images[ e.Node.ImageIndex ] , rectnode.Right + 15 , rectnode.Top );
        e.Graphics.DrawString( path , Font , brush , rectnode.Right + 15 + iml.Images[ e.Node.ImageIndex ].Width , rectnode.Top );
      }
      if ( node.ID == -1 )
      {
        e.Graphics.DrawImage( imlNodeExt.Images[ 2 ] , rectnode.Right + 15 , rectnode.Top );
      }
      nextrect = new Rectangle( rectnode.Left + 1 , rectnode.Top + 1 , rectnode.Width - 2 , rectnode.Height - 2 );

      if ( e.Node.TreeView.SelectedNode == e.Node )
      {
        p.Width = 2;
        p.Color = Color.Orange;
        brush.Color=Color.FromArgb( 25 , Color.Orange );
        e.Graphics.FillRectangle( brush , nextrect);
        e.Graphics.DrawRectangle( p , nextrect );
      }
      else if ( e.Node.Checked )
      {
        // A checked node that is not selected gets a solid black frame.
        p.Color = Color.Black;
        e.Graphics.DrawRectangle( p , rectnode );
      }
      else
      {
        // An unchecked node that is not selected gets a black frame at alpha 100, matching its
        // translucent fill.
        p.Color = Color.FromArgb( 100 , Color.Black );

        e.Graphics.DrawRectangle( p , rectnode );
      }

      int centerline = ( rectnode.Top + rectnode.Bottom) / 2;
      if ( trw.ShowPlusMinus )
      {
        if ( e.Node.Nodes.Count > 0 )
        {
          Rectangle rectplusmin = new Rectangle( level + hmiIndent + plusmin - 1 , centerline - 7 , 16 , 16 );
          System.Windows.Forms.VisualStyles.VisualStyleRenderer rend = new System.Windows.Forms.VisualStyles.VisualStyleRenderer( e.Node.IsExpanded ? System.Windows.Forms.VisualStyles.VisualStyleElement.TreeView.Glyph.Opened : System.Windows.Forms.VisualStyles.VisualStyleElement.TreeView.Glyph.Closed );
          rend.DrawBackground( e.Graphics , rectplusmin );
        }
      }
      // Draws the node's export state in place of the native check box: imlNodeExt image 1 when
      // checked, image 0 when not.
      if ( e.Node.Checked )
      {
        e.Graphics.DrawImage( imlNodeExt.Images[ 1 ] , rectnode.Left - 20  , centerline - 8 , 16 , 16 );
      }
      else
      {
        e.Graphics.DrawImage( imlNodeExt.Images[ 0 ] , rectnode.Left - 20 , centerline - 8 , 16 , 16 );
      }

      ( (BaseNode)e.Node.Tag ).Rectangle = rectnode;

      brush.Dispose();
      p.Dispose();
    }

    /// <summary>
    /// Builds the trw context menu in the order Delete, Copy, Paste, separator, three Add items,
    /// separator, Set Default, Properties; trw_MouseDown enables each item before showing it.
    /// </summary>
    private void CreateProjectMenu()
    {
      Color c1 = Color.FromArgb( 230 , 230 , 230 );
      Color c2 = Color.White;
      // Texts come from the application's resource strings; only Delete and Copy get an icon,
      // picked from imlMenu through MenuImages.
      m_mnuDelete = new GraphicMenuItem( App.Resources.GetString( "MENU_HMITREE_DELETE" ) , imlMenu.Images[ (int)MenuImages.Image_Delete ] , SystemInformation.MenuFont );
      m_mnuDelete.BackgroudColorLeft = c1;
      m_mnuDelete.BackgroudColorRight = c2;
      m_mnuDelete.Click += new EventHandler( m_mnuDelete_Click );
      m_mnu.MenuItems.Add( m_mnuDelete );

      m_mnuCopy = new GraphicMenuItem( App.Resources.GetString( "MENU_HMITREE_COPY" ) , imlMenu.Images[ (int)MenuImages.Image_Copy ] , SystemInformation.MenuFont );
      m_mnuCopy.BackgroudColorLeft = c1;
      m_mnuCopy.BackgroudColorRight = c2;
      m_mnuCopy.Click += new EventHandler( m_mnuCopy_Click );
      m_mnu.MenuItems.Add( m_mnuCopy );

      m_mnuPaste = new GraphicMenuItem( App.Resources.GetString( "MENU_HMITREE_PASTE" ) , null , SystemInformation.MenuFont );
      m_mnuPaste.BackgroudColorLeft = c1;
      m_mnuPaste.BackgroudColorRight = c2;
      m_mnuPaste.Click += new EventHandler( m_mnuPaste_Click );
      m_mnu.MenuItems.Add( m_mnuPaste );

      // A GraphicMenuItem with the caption "-" acts as the separator line.
      GraphicMenuItem mnu_separator = new GraphicMenuItem( "-" , null , SystemInformation.MenuFont );
      mnu_separator.BackgroudColorLeft = c1;
      mnu_separator.BackgroudColorRight = c2;
      m_mnu.MenuItems.Add( mnu_separator );

      m_mnuAddGroupNode = new GraphicMenuItem( App.Resources.GetString( "MENU_HMITREE_ADDGROUP" ) , null , SystemInformation.MenuFont );
      m_mnuAddGroupNode.BackgroudColorLeft = c1;
      m_mnuAddGroupNode.BackgroudColorRight = c2;
      m_mnuAddGroupNode.Click += new EventHandler( m_mnuAddGroupNodeNode_Click );
      m_mnu.MenuItems.Add( m_mnuAddGroupNode );

      m_mnuAddVariablesNode = new GraphicMenuItem( App.Resources.GetString( "MENU_HMITREE_ADDVARIABLENODE" ) , null , SystemInformation.MenuFont );
      m_mnuAddVariablesNode.BackgroudColorLeft = c1;
      m_mnuAddVariablesNode.BackgroudColorRight = c2;
      m_mnuAddVariablesNode.Click += new EventHandler( m_mnuAddVariablesNode_Click );
      m_mnu.MenuItems.Add( m_mnuAddVariablesNode );

      m_mnuAddClockNode = new GraphicMenuItem( App.Resources.GetString( "MENU_HMITREE_ADDCLOCKNODE" ) , null , SystemInformation.MenuFont );
      m_mnuAddClockNode.BackgroudColorLeft = c1;
      m_mnuAddClockNode.BackgroudColorRight = c2;
      m_mnuAddClockNode.Click += new EventHandler( m_mnuAddClockNode_Click );
      m_mnu.MenuItems.Add( m_mnuAddClockNode );

      mnu_separator = new GraphicMenuItem( "-" , null , SystemInformation.MenuFont );
      mnu_separator.BackgroudColorLeft = c1;
      mnu_separator.BackgroudColorRight = c2;
      m_mnu.MenuItems.Add( mnu_separator );

      m_mnuSetDefaultNode = new GraphicMenuItem( App.Resources.GetString( "MENU_HMITREE_DEFAULTNODE" ) , null , SystemInformation.MenuFont );
      m_mnuSetDefaultNode.BackgroudColorLeft = c1;
      m_mnuSetDefaultNode.BackgroudColorRight = c2;
      m_mnuSetDefaultNode.Click += new EventHandler( m_mnuSetDefaultNode_Click );
      m_mnu.MenuItems.Add( m_mnuSetDefaultNode );

      m_mnuProperties = new GraphicMenuItem( App.Resources.GetString( "MENU_HMITREE_PROPERTIES" ) , null , SystemInformation.MenuFont );
      m_mnuProperties.BackgroudColorLeft = c1;
      m_mnuProperties.BackgroudColorRight = c2;
      m_mnuProperties.Click += new EventHandler( m_mnuProperties_Click );
      m_mnu.MenuItems.Add( m_mnuProperties );
    }
    /// <summary>
    /// Adds a TreeNode for each BaseNode in subnodes to nodes, with the BaseNode in Tag and Export
    /// in Checked; it is used for the left tree.
    /// </summary>
    private void FillTreeDataBase( TreeNodeCollection nodes , ArrayList subnodes , int insertindex )
    {
        SuspendLayout();
        foreach ( BaseNode node in subnodes )
        {
          TreeNode treenode = new TreeNode( node.Name , node.NodeType , node.NodeType );
          // -1 appends; any other value inserts at that index, so several nodes passed with one
          // index would each land there in reverse order; callers that pass an index pass one
          // node.
          if ( insertindex == -1 )
          {
            nodes.Add( treenode );
          }
          else
          {
            nodes.Insert( insertindex , treenode );
          }
          treenode.Tag = node;
          // Checked mirrors Export on creation; later changes go the other way through CheckAll.
          treenode.Checked = node.Export;

          if ( node is VariablesNode )
          {
            treenode.ImageIndex = (int)TreeImages.IMAGE_ANALOG;
            treenode.SelectedImageIndex = treenode.ImageIndex;
          }
          else if ( node is ClockNode )
          {
            treenode.ImageIndex = (int)TreeImages.IMAGE_CLOCK;
            treenode.SelectedImageIndex = treenode.ImageIndex;
          }
          else if ( node is PONOFFNode )
          {
            treenode.ImageIndex = (int)TreeImages.IMAGE_SPECIAL;
            treenode.SelectedImageIndex = treenode.ImageIndex;
          }

          // A node with children is shown as a group whatever its type, and its children are added
          // by FillTree.
          if ( node.Nodes.Count > 0 )
          {
            treenode.ImageIndex = (int)TreeImages.IMAGE_GROUP;
            treenode.SelectedImageIndex = treenode.ImageIndex;
            FillTree( treenode.Nodes , node.Nodes , -1 );
          }
        }
      
      ResumeLayout();
    }
    /// <summary>
    /// Same conversion as FillTreeDataBase, recursing into every level; used for trw, for pasted
    /// and dropped nodes, and for children of the left tree.
    /// </summary>
    private void FillTree( TreeNodeCollection nodes , ArrayList subnodes , int insertindex )
    {
      SuspendLayout();
      foreach ( BaseNode node in subnodes )
      {
          TreeNode treenode = new TreeNode( node.Name , node.NodeType , node.NodeType );
          if ( insertindex == -1 )
          {
            nodes.Add( treenode );
          }
          else
          {
            nodes.Insert( insertindex , treenode );
          }
          treenode.Tag = node;
          treenode.Checked = node.Export;

          

          if ( node is VariablesNode )
          {
            treenode.ImageIndex = (int)TreeImages.IMAGE_ANALOG;
            treenode.SelectedImageIndex = treenode.ImageIndex;
          }
          else if ( node is ClockNode )
          {
            treenode.ImageIndex = (int)TreeImages.IMAGE_CLOCK;
            treenode.SelectedImageIndex = treenode.ImageIndex;
          }
          else if ( node is PONOFFNode )
          {
            treenode.ImageIndex = (int)TreeImages.IMAGE_SPECIAL;
            treenode.SelectedImageIndex = treenode.ImageIndex;
          }
          
          if ( node.Nodes.Count > 0 )
          {
            treenode.ImageIndex = (int)TreeImages.IMAGE_GROUP;
            treenode.SelectedImageIndex = treenode.ImageIndex;
            FillTree( treenode.Nodes , node.Nodes , -1 );
          }
        
      }
      ResumeLayout();
    }

    /// <summary>
    /// Adds one BaseNode (and its subtree through FillTree) to the given collection and returns the
    /// new TreeNode so the add-node handlers can select it.
    /// </summary>
    private TreeNode AddNodeToTree( TreeNodeCollection nodes , BaseNode node , int insertindex )
    {
      TreeNode treenode = new TreeNode( node.Name , node.NodeType , node.NodeType );
      if ( insertindex == -1 )
      {
        nodes.Add( treenode );
      }
      else
      {
        nodes.Insert( insertindex , treenode );
      }
      treenode.Tag = node;
      treenode.Checked = node.Export;

      if ( node is VariablesNode )
      {
        treenode.ImageIndex = (int)TreeImages.IMAGE_ANALOG;
        treenode.SelectedImageIndex = treenode.ImageIndex;
      }
      else if ( node is ClockNode )
      {
        treenode.ImageIndex = (int)TreeImages.IMAGE_CLOCK;
        treenode.SelectedImageIndex = treenode.ImageIndex;
      }
      else if ( node is PONOFFNode )
      {
        treenode.ImageIndex = (int)TreeImages.IMAGE_SPECIAL;
        treenode.SelectedImageIndex = treenode.ImageIndex;
      }

      if ( node.Nodes.Count > 0 )
      {
        treenode.ImageIndex = (int)TreeImages.IMAGE_GROUP;
        treenode.SelectedImageIndex = treenode.ImageIndex;
        FillTree( treenode.Nodes , node.Nodes , -1 );
      }
      // Scrolls and expands as needed so the new node is on screen.
      treenode.EnsureVisible();

      trw.Invalidate();

      return treenode;
    }

    /// <summary>
    /// Keeps the tree and the Export flags consistent when a check box changes: the whole subtree
    /// follows the node, and checking also checks every ancestor.
    /// </summary>
    private void trw_AfterCheck( object sender , TreeViewEventArgs e )
    {
      
      // The handler is detached while it sets Checked on other nodes, so those changes do not
      // re-enter it; it is attached again afterwards.
      trw.AfterCheck -= new TreeViewEventHandler( trw_AfterCheck );
      CheckAll( e.Node , e.Node.Checked );
      CheckAllParents( e.Node , e.Node.Checked );
      trw.AfterCheck += new TreeViewEventHandler( trw_AfterCheck );
      
    }

    /// <summary>
    /// Sets Checked and Export on the node and, recursively, on every node below it; for example
    /// unchecking a group clears Export on all its descendants.
    /// </summary>
    private void CheckAll( TreeNode parentNode , bool status )
    {
      parentNode.Checked = status;
      ( (BaseNode)( parentNode.Tag ) ).Export = status;
      foreach ( TreeNode subnode in parentNode.Nodes )
      {
        CheckAll( subnode , status );
        subnode.Checked = status;
        ( (BaseNode)( subnode.Tag ) ).Export = status;
      }
    }
    /// <summary>
    /// Only checking climbs the tree: each ancestor up to the top level is checked and exported,
    /// while unchecking leaves ancestors as they are.
    /// </summary>
    private void CheckAllParents( TreeNode parentNode , bool status )
    {
      if ( parentNode.Parent != null & status )
      {
        parentNode.Parent.Checked = status;
        ( (BaseNode)( parentNode.Parent.Tag ) ).Export = status;
        CheckAllParents( parentNode.Parent , status );
      }
    }

    /// <summary>
    /// Closes with OK and keeps the edited clone as the panel's RootToDownload.
    /// </summary>
    private void btnOK_Click( object sender , EventArgs e )
    {
      DialogResult = DialogResult.OK;
    }

    /// <summary>
    /// The backup from the constructor is put back before closing, which discards every change made
    /// to the download tree; among the handlers here, only this one restores it.
    /// </summary>
    private void btnCancel_Click( object sender , EventArgs e )
    {
      Panel.RootToDownload = m_backupnode;
      DialogResult = DialogResult.Cancel;
    }

    /// <summary>
    /// Makes the selected node the panel's default node, points the screen saver at it and switches
    /// the screen saver on; reassigning SelectedObject refreshes the grid.
    /// </summary>
    private void m_mnuSetDefaultNode_Click( object sender , EventArgs e )
    {
      if ( trw.SelectedNode != null )
      {
        BaseNode node = (BaseNode)( trw.SelectedNode.Tag );
        Panel.SetDefaultNode( node );
        Panel.ScreenSaverNodeAddress = node.MyAddress;
        Panel.ScreenSaver = true;
        UIProperties.SelectedObject = Panel;
      }
    }
    /// <summary>
    /// Opens the node's own edit dialog from BaseNode.CreateDialog and, on OK, copies the possibly
    /// new name into the tree node.
    /// </summary>
    private void m_mnuProperties_Click( object sender , EventArgs e )
    {
      if ( trw.SelectedNode != null )
      {
        TreeNode treenode = trw.SelectedNode;
        BaseNode node = (BaseNode)treenode.Tag;
        if ( BaseNode.CreateDialog( node , m_project ).ShowDialog( this ) == DialogResult.OK )
        {
          // Drawing is paused through LayoutSuspended while the text changes and the tree
          // refreshes, then a single Invalidate repaints with the new name.
          LayoutSuspended = true;
          trw.SuspendLayout();
          treenode.Text = node.Name;
          trw.ResumeLayout();
          trw.Refresh();
          LayoutSuspended = false;
          trw.Invalidate();
        }
      }
    }

    /// <summary>
    /// Asks for confirmation, with a separate question for groups, then removes the selected node
    /// from its parent BaseNode and from the tree.
    /// </summary>
    private void m_mnuDelete_Click( object sender , System.EventArgs e )
    {
      if ( trw.SelectedNode != null )
      {
        DialogResult result;

        if ( trw.SelectedNode.Tag is GroupNode )
        {
          result = MessageBox.Show( string.Format( App.Resources.GetString( "QUESTION_DELETEHMIGROUP" ) , ( (BaseNode)trw.SelectedNode.Tag ).Name ) , App.Resources.GetString( "MESSAGE_CAPTION_DELETE" ) , MessageBoxButtons.YesNo , MessageBoxIcon.Question );
        }
        else
        {
          result = MessageBox.Show( string.Format( App.Resources.GetString( "QUESTION_DELETEHMINODE" ) , ( (BaseNode)trw.SelectedNode.Tag ).Name ) , App.Resources.GetString( "MESSAGE_CAPTION_DELETE" ) , MessageBoxButtons.YesNo , MessageBoxIcon.Question );
        }


        // Model and tree are both updated so the TreeNode and its Tag stay in step; a group's
        // subtree goes with it.
        if ( result == DialogResult.Yes )
        {
          ( (BaseNode)trw.SelectedNode.Tag ).Parent.Remove( (BaseNode)trw.SelectedNode.Tag );
          trw.SelectedNode.Remove();
        }
      }
    }


    /// <summary>
    /// Pastes a clone of the copied node as the last child of the selected node, or at the top
    /// level of the download tree when nothing is selected.
    /// </summary>
    private void m_mnuPaste_Click( object sender , System.EventArgs e )
    {
      IDataObject dataObject = Clipboard.GetDataObject();
      // Data in the clipboard under "PanelMenu" replaces m_copynode, so content copied elsewhere
      // takes priority over a node copied earlier in this form.
      if ( dataObject.GetDataPresent( "PanelMenu" ) )
      {
        MemoryStream st = new MemoryStream( (Byte[])dataObject.GetData( "PanelMenu" ) );
        LorleLor.Serialization.BinarySerializer bf = new LorleLor.Serialization.BinarySerializer();
        m_copynode = (BaseNode)bf.Deserialize( st );
        st.Close();
      }

      // Both sides of the non-short-circuit & are always evaluated; with a selection the paste
      // goes under the selected node and the next block is skipped.
      if ( trw.SelectedNode != null & m_copynode != null )
      {
        ArrayList nodes = new ArrayList();
        BaseNode newnode = (BaseNode)m_copynode.Clone();
        ( (BaseNode)trw.SelectedNode.Tag ).AddNode( newnode );
        nodes.Add( newnode );
        FillTree( trw.SelectedNode.Nodes , nodes , -1 );
        trw.SelectedNode.Expand();
      }
      // With nothing selected the clone is added to RootToDownload and appended to the top level
      // of trw.
      if ( trw.SelectedNode == null & m_copynode != null )
      {
        ArrayList nodes = new ArrayList();
        BaseNode newnode = (BaseNode)m_copynode.Clone();
        Panel.RootToDownload.AddNode( newnode );
        nodes.Add( newnode );
        FillTree( trw.Nodes , nodes , -1 );
      }

      trw.Invalidate();
    }

    /// <summary>
    /// Copies the selected node into m_copynode and puts its serialized bytes on the clipboard
    /// under the "PanelMenu" format.
    /// </summary>
    private void m_mnuCopy_Click( object sender , System.EventArgs e )
    {
      if ( trw.SelectedNode != null )
      {
        // m_copynode refers to the live node, not a clone; m_mnuPaste_Click clones it on each
        // paste.
        m_copynode = (BaseNode)trw.SelectedNode.Tag;
        DataObject dataObject = new DataObject();
        MemoryStream st = new MemoryStream();
        LorleLor.Serialization.BinarySerializer bf = new LorleLor.Serialization.BinarySerializer();
        bf.Serialize( st , m_copynode );
        dataObject.SetData( "PanelMenu" , false , st.ToArray() );
        // With copy set to false the clipboard data does not outlive the application.
        Clipboard.SetDataObject( dataObject , false );
      }
    }

    /// <summary>
    /// Left click on trwDatabase selects the node whose drawn box contains the point, or clears the
    /// selection, and then primes a drag through trwDatabase_MouseMove.
    /// </summary>
    private void trwDatabase_MouseDown( object sender , MouseEventArgs e )
    {
      if ( e.Button == MouseButtons.Left )
      {
        TreeNode nodeselected = trwDatabase.GetNodeAt( e.X , e.Y );
        // GetNodeAt matches the whole row, so the stored box from trwDatabase_DrawNode is checked
        // as well; a click beside the box selects nothing.
        if ( nodeselected != null && ( (BaseNode)nodeselected.Tag ).Rectangle.Contains( e.X , e.Y ) )
        {
          trwDatabase.SelectedNode = nodeselected;

          // Clearing the trw selection leaves only one tree showing a selected node.
          trw.SelectedNode = null;
        }
        else
        {
          trwDatabase.SelectedNode = null;
        }
      }
      // With the left button down and a node selected, this sets m_mousedown, so the next mouse
      // move starts the drag.
      trwDatabase_MouseMove( sender , e );
      trwDatabase.Invalidate();
    }

    /// <summary>
    /// Right click shows the context menu with items enabled for the current selection; left click
    /// selects the node whose drawn box was hit, or clears the selection.
    /// </summary>
    private void trw_MouseDown( object sender , MouseEventArgs e )
    {
      // Reset on every press; set again below when the menu opens, which makes trw_DragDrop ignore
      // drops during that time.
      m_contextmenu = false;
      if ( e.Button == MouseButtons.Right )
      {
        // Set Default is only offered for a selected node that is exported and not already the
        // default.
        m_mnuSetDefaultNode.Enabled = ( ( trw.SelectedNode != null && !( (BaseNode)trw.SelectedNode.Tag ).IsDefault && ( (BaseNode)trw.SelectedNode.Tag ).Export ) );

        IDataObject dataObject = Clipboard.GetDataObject();
        m_mnuPaste.Enabled = dataObject.GetDataPresent( "PanelMenu" );
        m_mnuCopy.Enabled = ( trw.SelectedNode != null );
        m_mnuDelete.Enabled = ( trw.SelectedNode != null );
        m_mnuProperties.Enabled = ( trw.SelectedNode != null );

        // The Add items need either no selection, adding at the top level, or a selected node that
        // can have children.
        m_mnuAddGroupNode.Enabled = ( trw.SelectedNode == null || ( (BaseNode)trw.SelectedNode.Tag ).CanHaveChildren() );
        m_mnuAddVariablesNode.Enabled = m_mnuAddGroupNode.Enabled;
        m_mnuAddClockNode.Enabled = m_mnuAddGroupNode.Enabled;

        // Only the left button changes the selection, so the menu acts on the node picked by an
        // earlier left click.
        m_contextmenu = true;
        m_mnu.Show( this , new Point( e.X , e.Y ) );
      }
      if ( e.Button == MouseButtons.Left )
      {
        TreeNode nodeselected = trw.GetNodeAt( e.X , e.Y );
        if ( nodeselected != null && ( (BaseNode)nodeselected.Tag ).Rectangle.Contains( e.X , e.Y ) )
        {
          trw.SelectedNode = nodeselected;
        }
        else
        {
          trw.SelectedNode = null;
        }
      }
      trw.Invalidate();
    }

    /// <summary>
    /// A drag from trw starts only after tmrdrag has ticked once while the button is held: earlier
    /// moves just start the timer, and the first move after the tick calls DoDragDrop.
    /// </summary>
    private void trw_MouseMove( object sender , MouseEventArgs e )
    {
      if ( e.Button == MouseButtons.Left )
      {
        if ( trw.SelectedNode != null )
        {
          if ( m_mousedown )
          {
            DataObject dataobject = new DataObject();
            dataobject.SetData( new dropPanelobject( trw.SelectedNode ) );
            m_mousedown = false;
            // DoDragDrop returns only after the drop or cancel, so DragFromDB is already false
            // while trw_DragDrop runs for this drag.
            trw.DoDragDrop( dataobject , DragDropEffects.All );
            DragFromDB = false;
          }
          else
          {
            DragFromDB = false;
            if ( !m_mousedown )
            {
              tmrdrag.Start();
            }
          }
        }
      }
    }

    /// <summary>
    /// Same two-step start as trw_MouseMove but without the timer: the first move, or the call from
    /// trwDatabase_MouseDown, sets m_mousedown, and the next move starts the drag.
    /// </summary>
    private void trwDatabase_MouseMove( object sender , MouseEventArgs e )
    {
      if ( e.Button == MouseButtons.Left )
      {
        if ( trwDatabase.SelectedNode != null )
        {
          if ( m_mousedown )
          {
            DataObject dataobject = new DataObject();
            dataobject.SetData( new dropPanelobject( trwDatabase.SelectedNode ) );
            m_mousedown = false;
            // The drag is started on trw, so trw's GiveFeedback and QueryContinueDrag handlers
            // govern it as they do for drags inside trw.
            trw.DoDragDrop( dataobject , DragDropEffects.All );
            DragFromDB = true;
          }
          else
          {
            // This is the value trw_DragDrop reads for a drag from this tree, telling it to keep
            // the source ID and never remove the source.
            DragFromDB = true;
            m_mousedown = true;
          }
        }
      }
    }

    /// <summary>
    /// Releasing the left button in either tree cancels a pending drag: the timer stops and the
    /// next move will not start one.
    /// </summary>
    private void trw_MouseUp( object sender , MouseEventArgs e )
    {
      if ( e.Button == MouseButtons.Left )
      {
        m_mousedown = false;
        tmrdrag.Stop();
      }
    }

    /// <summary>
    /// Fires once after the timer's interval with the button still held, arming the drag for the
    /// next mouse move.
    /// </summary>
    private void tmrdrag_Tick( object sender , EventArgs e )
    {
      m_mousedown = true;
      tmrdrag.Stop();
    }

    /// <summary>
    /// Accepts only data holding a dropPanelobject; any other format shows the no-drop effect.
    /// </summary>
    private void trw_DragEnter( object sender , DragEventArgs e )
    {
      dropPanelobject dropobject = new dropPanelobject( null );

      if ( e.Data.GetDataPresent( dropobject.GetType() ) )
      {
        // Bit 8 of KeyState is the Ctrl key: Ctrl copies, otherwise the drop moves.
        if ( ( e.KeyState & 8 ) == 8 )
        {
          e.Effect = DragDropEffects.Copy;
        }
        else
        {
          e.Effect = DragDropEffects.Move;
        }
      }
      else e.Effect = DragDropEffects.None;
    }

    /// <summary>
    /// The Scroll effect, set by trw_DragOver near a node's top or bottom edge, is shown as the
    /// horizontal split cursor to mark an insert between nodes.
    /// </summary>
    private void trw_GiveFeedback( object sender , GiveFeedbackEventArgs e )
    {
      if ( ( e.Effect & DragDropEffects.Scroll ) == DragDropEffects.Scroll )
      {
        e.UseDefaultCursors = false;
        Cursor.Current = Cursors.HSplit;
      }
      else e.UseDefaultCursors = true;
    }

    /// <summary>
    /// Decides from the pointer's vertical distance to the node's edges whether the drop would go
    /// between nodes (Scroll) or onto or into a node (Copy or Move).
    /// </summary>
    private void trw_DragOver( object sender , DragEventArgs e )
    {
      Point point = trw.PointToClient( new Point( e.X , e.Y ) );
      TreeNode currentnode = trw.GetNodeAt( point );

      // Example: for a row with Bounds.Y 76 and Bottom 114, a pointer at Y 78 is 2 pixels from the
      // top and gives Scroll, while Y 95 is more than 3 pixels from both edges and gives Move, or
      // Copy with Ctrl.
      if ( currentnode == null || ( System.Math.Abs( point.Y - currentnode.Bounds.Y ) > 3 && ( System.Math.Abs( point.Y - currentnode.Bounds.Bottom ) > 3 ) ) )
      {
        if ( ( e.KeyState & 8 ) == 8 )
        {
          e.Effect = DragDropEffects.Copy;
        }
        else
        {
          e.Effect = DragDropEffects.Move;
        }
      }

      else
      {
        // Near an edge the effect is Scroll with or without Ctrl; trw_DragDrop reads Ctrl from
        // KeyState itself.
        if ( ( e.KeyState & 8 ) == 8 )
        {
          e.Effect = DragDropEffects.Scroll;
        }
        else
        {
          e.Effect = DragDropEffects.Scroll;
        }
      }
    }

    /// <summary>
    /// Cancels the drag on Escape or when the right button (bit 2) is down, drops once no mouse
    /// button is held, and continues otherwise.
    /// </summary>
    private void trw_QueryContinueDrag( object sender , QueryContinueDragEventArgs e )
    {
      if ( e.EscapePressed )
      {
        e.Action = DragAction.Cancel;
      }
      else
      {
        if ( ( e.KeyState & 2 ) == 2 )
        {
          e.Action = DragAction.Cancel;
        }
        else
        {
          // Bits 1 and 2 are the left and right buttons; with both clear the left button has been
          // released and the drop happens.
          if ( ( e.KeyState & 3 ) == 0 )
          {
            e.Action = DragAction.Drop;
          }
          else
          {
            e.Action = DragAction.Continue;
          }
        }
      }
    }

    /// <summary>
    /// Inserts a clone of the dragged node into RootToDownload and trw, at the top level, inside a
    /// group or next to the target, and for a move within trw removes the original.
    /// </summary>
    private void trw_DragDrop( object sender , DragEventArgs e )
    {
      // A drop that arrives while the context menu flag is set is ignored.
      if ( m_contextmenu )
      {
        return;
      }
      if ( e.Effect == DragDropEffects.None )
      {
        return;
      }
      dropPanelobject dropobject = new dropPanelobject( null );
      if ( e.Data.GetDataPresent( dropobject.GetType() ) )
      {

        dropobject = (dropPanelobject)e.Data.GetData( dropobject.GetType() );
        BaseNode copynode = dropobject.Node;

        Point point = trw.PointToClient( new Point( e.X , e.Y ) );
        TreeNode currentnode = trw.GetNodeAt( point );

        if ( currentnode != null )
        {
          // Dropping a node onto its own row does nothing.
          if ( currentnode.Tag == dropobject.Node )
          {
            return;
          }
        }


        // The drop always inserts a clone; a node taken from the database tree also keeps the
        // source ID.
        BaseNode node = (BaseNode)copynode.Clone();
        if ( DragFromDB )
        {
          node.ID = copynode.ID;
        }

        ArrayList nodes = new ArrayList();

        // Dropping on empty space appends to the top level and selects the new last top-level
        // node.
        if ( currentnode == null )
        {
          Panel.RootToDownload.AddNode( node );
          nodes.Add( node );
          FillTree( trw.Nodes , nodes , -1 );
          // A move applies only to drags inside trw without Ctrl; the dragged node is still
          // trw.SelectedNode, so that node and its BaseNode are removed.
          if ( ( e.KeyState & 8 ) != 8 && !DragFromDB )
          {
            ( (BaseNode)trw.SelectedNode.Tag ).Parent.Remove( (BaseNode)trw.SelectedNode.Tag );
            trw.SelectedNode.Remove();
          }
          trw.Refresh();
          trw.SelectedNode = trw.Nodes[ trw.Nodes.Count - 1 ];
        }
        else
        {
          // Drags inside trw may not drop a node into its own subtree; such a drop does nothing.
          if ( DragFromDB || !NodeIsChild( currentnode , dropobject.TreeNode ) )
          {
            // More than 3 pixels from both the top and bottom edges means the drop is on the node
            // itself; otherwise it goes between nodes below.
            if ( System.Math.Abs( point.Y - currentnode.Bounds.Y ) > 3f )
            {
              if ( System.Math.Abs( point.Y - currentnode.Bounds.Bottom ) > 3f )
              {

                // Drop interno al nodo
                if ( currentnode.Nodes.Count > 0 | currentnode.Tag is GroupNode )
                {
                  // A node dropped on the group that already holds it as a direct child is left
                  // where it is.
                  if ( currentnode.Nodes.Contains( trw.SelectedNode ) )
                  {
                    return;
                  }

                  // The new node becomes the last child: InsertNode at the child count when there
                  // are children, AddNode for an empty group.
                  if ( currentnode.Nodes.Count > 0 )
                  {
                    ( (BaseNode)currentnode.Tag ).InsertNode( node , currentnode.Nodes.Count );
                  }
                  else
                  {
                    ( (BaseNode)currentnode.Tag ).AddNode( node );
                  }
                  nodes.Add( node );
                  FillTree( currentnode.Nodes , nodes , -1 );
                  if ( ( e.KeyState & 8 ) != 8 && !DragFromDB )
                  {
                    ( (BaseNode)trw.SelectedNode.Tag ).Parent.Remove( (BaseNode)trw.SelectedNode.Tag );
                    trw.SelectedNode.Remove();
                  }
                  currentnode.Expand();
                  trw.Refresh();
                  trw.SelectedNode = currentnode.Nodes[ currentnode.Nodes.Count - 1 ];
                }
                else
                {
                  // Drop come nodo esterno
                  TreeNodeCollection targetnodes = currentnode.Parent != null ? currentnode.Parent.Nodes : trw.Nodes;
                  // A target that is not a group takes the new node as a sibling placed at its
                  // index, in its parent or in the download root.
                  BaseNode targetparent = currentnode.Parent != null ? (BaseNode)currentnode.Parent.Tag : Panel.RootToDownload;
                  targetparent.InsertNode( node , currentnode.Index );
                  nodes.Add( node );
                  if ( ( e.KeyState & 8 ) != 8 && !DragFromDB )
                  {
                    ( (BaseNode)trw.SelectedNode.Tag ).Parent.Remove( (BaseNode)trw.SelectedNode.Tag );
                    trw.SelectedNode.Remove();
                  }
                  FillTree( targetnodes , nodes , currentnode.Index );
                  trw.Refresh();
                  trw.SelectedNode = targetnodes[ currentnode.Index ];

                }

                // Drops onto a node end here; only edge drops reach the code below.
                return;
              }
            }


            // Sopra o sotto di un piano
            if ( currentnode.Parent == null )
            {
              // An edge drop on a top-level node inserts the new node at that node's index, before
              // it.
              Panel.RootToDownload.InsertNode( node , currentnode.Index );
              nodes.Add( node );
              if ( ( e.KeyState & 8 ) != 8 && !DragFromDB )
              {
                ( (BaseNode)trw.SelectedNode.Tag ).Parent.Remove( (BaseNode)trw.SelectedNode.Tag );
                trw.SelectedNode.Remove();
              }
              FillTree( trw.Nodes , nodes , currentnode.Index );
              trw.Refresh();
              // currentnode.Index is read after the insert, which has pushed the target down one
              // place, so Index - 1 selects the new node.
              trw.SelectedNode = trw.Nodes[ currentnode.Index - 1 ];
              
              trw.Refresh();
            }
            else
            {
              ( (BaseNode)currentnode.Parent.Tag ).InsertNode( node , currentnode.Index );
              nodes.Add( node );
              if ( ( e.KeyState & 8 ) != 8 && !DragFromDB )
              {
                ( (BaseNode)trw.SelectedNode.Tag ).Parent.Remove( (BaseNode)trw.SelectedNode.Tag );
                trw.SelectedNode.Remove();
              }
              FillTree( currentnode.Parent.Nodes , nodes , currentnode.Index );
              trw.Refresh();
              trw.SelectedNode = currentnode.Parent.Nodes[ currentnode.Index ];

              trw.Refresh();
            }
          }
        }
      }
    }
    /// <summary>
    /// Depth-first search of parentnode's descendants; returns true when node is any of them and
    /// false for parentnode itself or a leaf.
    /// </summary>
    private bool NodeIsChild( TreeNode node , TreeNode parentnode )
    {
      foreach ( TreeNode child in parentnode.Nodes )
      {
        if ( child == node )
        {
          return true;
        }

        if ( NodeIsChild( node , child ) )
        {
          return true;
        }
      }
      return false;
    }
    /// <summary>
    /// Adds an empty group as the last top-level node when nothing is selected, otherwise as the
    /// last child of the selected node, and selects it.
    /// </summary>
    private void m_mnuAddGroupNodeNode_Click( object sender , EventArgs e )
    {
      ArrayList nodes = new ArrayList();
      if ( trw.SelectedNode == null )
      {
        GroupNode node = new GroupNode();
        node.DisplayViewType = Panel.RootToDownload.DisplayViewType;
        // ID -1 marks the node as created in this dialog; the draw handlers show the extra
        // imlNodeExt icon for it.
        node.ID = -1;
        node.Parent = Panel.RootToDownload;
        node.Syncronize = false;
        nodes.Add( node );

        // The one-item list is only walked to add the node to the model; the tree node comes from
        // AddNodeToTree.
        foreach ( GroupNode newnode in nodes )
        {
          Panel.RootToDownload.AddNode( newnode );
        }

        TreeNode treenode = AddNodeToTree( trw.Nodes , node , -1 );

        trw.SelectedNode = treenode;
      }
      else
      {
        GroupNode node = new GroupNode();
        node.Parent = (BaseNode)trw.SelectedNode.Tag;
        node.DisplayViewType = Panel.RootToDownload.DisplayViewType;
        node.ID = -1;
        node.Syncronize = false;
        nodes.Add( node );

        foreach ( GroupNode newnode in nodes )
        {
          ( (BaseNode)trw.SelectedNode.Tag ).AddNode( newnode );
        }

        TreeNode treenode = AddNodeToTree( trw.SelectedNode.Nodes , node , -1 );

        trw.SelectedNode.Expand();
        trw.SelectedNode = treenode;
      }
    }


    /// <summary>
    /// Adds a node holding one PanelVariable, at the top level or under the selected node, and
    /// selects it.
    /// </summary>
    private void m_mnuAddVariablesNode_Click( object sender , EventArgs e )
    {
      ArrayList nodes = new ArrayList();
      
      if ( trw.SelectedNode == null )
      {
        VariablesNode node = new VariablesNode();
        node.DisplayViewType = Panel.RootToDownload.DisplayViewType;
        node.Parent = Panel.RootToDownload;
        
        PanelVariable variable = new PanelVariable();
        // At the top level the variable takes the code of the first PLC in the project; with no
        // PLCs it keeps its default code.
        foreach ( PLC plc in m_project.PLCs )
        {
          variable.Code = plc.Code;
          break;
        }
        node.Variables.Add( variable );
        node.ID = -1;
        node.Syncronize = false;
        nodes.Add( node );

        foreach ( VariablesNode newnode in nodes )
        {
          Panel.RootToDownload.AddNode( newnode );
        }

        
        TreeNode treenode = AddNodeToTree( trw.Nodes , node , -1 );

        trw.SelectedNode = treenode;
      }
      else
      {
        VariablesNode node = new VariablesNode();
        node.Parent = (BaseNode)trw.SelectedNode.Tag;
        node.DisplayViewType = Panel.RootToDownload.DisplayViewType;
        // Under a selected node the variable is added without a PLC code.
        node.Variables.Add( new PanelVariable() );
        node.ID = -1;
        node.Syncronize = false;
        nodes.Add( node );

        foreach ( VariablesNode newnode in nodes )
        {
          ( (BaseNode)trw.SelectedNode.Tag ).AddNode( newnode );
        }

        TreeNode treenode = AddNodeToTree( trw.SelectedNode.Nodes , node , -1 );

        trw.SelectedNode.Expand();
        trw.SelectedNode = treenode;
      }
    }

    /// <summary>
    /// Adds a clock node and switches the view type of the node that receives it to PAGELIST, so
    /// its children are drawn with two rows of cells.
    /// </summary>
    private void m_mnuAddClockNode_Click( object sender , EventArgs e )
    {
      ArrayList nodes = new ArrayList();
      if ( trw.SelectedNode == null )
      {
        ClockNode node = new ClockNode();
        node.DisplayViewType = Panel.RootToDownload.DisplayViewType;
        node.Parent = Panel.RootToDownload;
        node.ID = -1;
        node.Syncronize = false;
        nodes.Add( node );

        foreach ( ClockNode newnode in nodes )
        {
          Panel.RootToDownload.AddNode( newnode );
        }

        // A top-level clock switches both roots to PAGELIST and turns FirstLevelPage on, then
        // reassigns the grid's object to show it.
        Panel.Root.DisplayViewType = BaseNode.DisplayViewTypes.PAGELIST;
        Panel.RootToDownload.DisplayViewType = BaseNode.DisplayViewTypes.PAGELIST;
        Panel.FirstLevelPage=true;
        UIProperties.SelectedObject = Panel;

        TreeNode treenode = AddNodeToTree( trw.Nodes , node , -1 );

        trw.SelectedNode = treenode;
      }
      else
      {
        ClockNode node = new ClockNode();
        node.Parent = (BaseNode)trw.SelectedNode.Tag;

        node.DisplayViewType = Panel.RootToDownload.DisplayViewType;
        node.ID = -1;
        node.Syncronize = false;

        nodes.Add( node );

        foreach ( ClockNode newnode in nodes )
        {
          ( (BaseNode)trw.SelectedNode.Tag ).AddNode( newnode );
        }
        // Only the receiving parent switches to PAGELIST here; the roots keep their view type.
        node.Parent.DisplayViewType = BaseNode.DisplayViewTypes.PAGELIST;
        UIProperties.SelectedObject = Panel;
        TreeNode treenode = AddNodeToTree( trw.SelectedNode.Nodes , node , -1 );

        trw.SelectedNode.Expand();
        trw.SelectedNode = treenode;
      }
    }

    private void m_mnuAddPONOFFNode_Click( object sender , EventArgs e )
    {
    }

    /// <summary>
    /// Double-clicking the selected node's drawn box opens its properties by running the Properties
    /// menu handler; double clicks elsewhere do nothing.
    /// </summary>
    private void trw_DoubleClick( object sender , EventArgs e )
    {
      Point point = trw.PointToClient( new Point( Control.MousePosition.X , Control.MousePosition.Y ) );

      if ( trw.SelectedNode != null )
      {
        if ( ( (BaseNode)trw.SelectedNode.Tag ).Rectangle.Contains( point ) )
        {
          m_mnuProperties.PerformClick();
        }
      }
    }

    private void btnShowPath_Click( object sender , EventArgs e )
    {
      trw.Invalidate();
    }

    /// <summary>
    /// After confirmation resets the panel's settings through SetDefaultConfiguration and reloads
    /// the grid; the menu trees are not touched here.
    /// </summary>
    private void btnDefault_Click( object sender , EventArgs e )
    {
      if ( MessageBox.Show( App.Resources.GetString( "QUESTION_PANELTODEFAULT" ) , App.Resources.GetString( "MESSAGE_CAPTION_PANEL" ) , MessageBoxButtons.YesNo , MessageBoxIcon.Question ) == DialogResult.Yes )
      {
        Panel.SetDefaultConfiguration();
        UIProperties.SelectedObject = Panel;
      }
    }

    /// <summary>
    /// After confirmation empties the download tree in both the model and trw.
    /// </summary>
    private void toolStripButton1_Click( object sender , EventArgs e )
    {
      if ( MessageBox.Show( App.Resources.GetString( "QUESTION_DELETEALLMENU" ) , App.Resources.GetString( "MESSAGE_CAPTION_PANEL" ) , MessageBoxButtons.YesNo , MessageBoxIcon.Question ) == DialogResult.Yes )
      {
        Panel.RootToDownload.Nodes.Clear();
        trw.Nodes.Clear();
        trw.Invalidate();
      }
    }

    /// <summary>
    /// After confirmation replaces the download tree with clones of every top-level node of the
    /// full tree, then rebuilds trw from it.
    /// </summary>
    private void btnAllMenu_Click( object sender , EventArgs e )
    {
      if ( MessageBox.Show( App.Resources.GetString( "QUESTION_IMPORTALLMENU" ) , App.Resources.GetString( "MESSAGE_CAPTION_PANEL" ) , MessageBoxButtons.YesNo , MessageBoxIcon.Question ) == DialogResult.Yes )
      {
        Cursor = Cursors.WaitCursor;
        trw.SuspendLayout();
        // Old entries are cleared first so the import replaces the download tree rather than
        // adding duplicates.
        Panel.RootToDownload.Nodes.Clear();
        foreach ( BaseNode node in Panel.Root.Nodes )
        {
          Panel.RootToDownload.AddNode( (BaseNode)node.Clone() );
        }
        trw.Nodes.Clear();
        FillTree( trw.Nodes , Panel.RootToDownload.Nodes , -1 );
        trw.ResumeLayout();
        trw.Invalidate();
        Cursor = Cursors.Arrow;
      }
    }
  }
}
