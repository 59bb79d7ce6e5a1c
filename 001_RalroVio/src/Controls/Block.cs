/*
 * Models one block on a diagram: its saved settings, its list of pins, an outline path and a grid
 * of Rows by Columns cells measured in BLOCK_SIZE units. Setting BlockShape builds the outline and
 * sets Rows and Columns, and these drive Rectangle, RectangleWithPin, the default remark size and
 * where Paint puts each pin. Paint draws the shadow, the body, an optional image, the name, the
 * remark box, the pin stubs and labels, and then the outline. PaintTopLayer draws separate label
 * boxes beside pins for live values or for addresses. Clone copies a block by serializing and
 * deserializing it, then attaches the copy to a diagram, links nested sub-diagram blocks and
 * clears pin IDs. CompareTo sorts blocks by position snapped to an ORDER_SIZE grid.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Collections;
using System.Threading;
using LorleLor.Serialization;
using System.IO;

namespace RalroVio.Controls
{
    /// <summary>
    /// Only the fields marked BinSerializable have a serializer tag. Path, Rows and Columns are not
    /// tagged: the BlockShape setter is what fills them in.
    /// </summary>
    [FileVersion("CFG_V01")]
    public class Block : Drawable, IComparable
    {
        /// <summary>
        /// Used as the alpha value (out of 255) for every fill of the block body and of the
        /// negation circles, so the canvas shows faintly through the block.
        /// </summary>
        public const byte TrasparentColor = 223;
        /// <summary>
        /// Distance in pixels, both right and down, between the grey shadow copy of the outline and
        /// the block itself in Paint.
        /// </summary>
        public const int ShadowOffset = 2;

        /// <summary>
        /// These static colours are shared by every block. ContourBlockColor is used for the final
        /// outline and for the rims of the negation circles. The two shadow colours are mostly
        /// transparent greys for the offset shadow. TextBlockColor is used for pin labels that are
        /// not selected and for the edge and negation strokes.
        /// </summary>
        static public Color ContourBlockColor = Color.FromArgb(190, 190, 190);
        static public Color ShadowBlockColor = Color.FromArgb(79, Color.LightGray);
        static public Color ContourShadowBlockColor = Color.FromArgb(19, Color.Gray);
        static public Color TextBlockColor = Color.FromArgb(70, 70, 70);

        public String Help1 = "";
        public String Help2 = "";
        public String Help3 = "";
        public String Help4 = "";

        /// <summary>
        /// Both fonts are static and must be assigned before any block is painted. PinFont is used
        /// for pin labels, the block name, the remark and run-grid addresses. TableFont is used
        /// only for the value labels in PaintTopLayer.
        /// </summary>
        static public Font PinFont;
        static public Font TableFont;
        public bool NumerableName = true;
        /// <summary>
        /// When true, Paint draws a second outline over the normal one, in dark red and twice as
        /// wide.
        /// </summary>
        public bool Error;

        public Diagram Diagram;
        /// <summary>
        /// Outline in block-local coordinates with its top-left at 0,0. Paint clones it and moves
        /// the clone to Location, so Path itself is never shifted. Only the BlockShape setter and
        /// CreateCompatibleShape replace it.
        /// </summary>
        public GraphicsPath Path;
        public GraphicsPath TextPath;
        /// <summary>
        /// Size of the block in BLOCK_SIZE cells. A pin's Row and Column pick one of these cells in
        /// Paint.
        /// </summary>
        public int Rows;
        public int Columns;
        public int intTag;
        public bool RunningProgram;

        public Size Size;

        [BinSerializable(115)]
        public string Name = "";

        [BinSerializable(116)]
        public string Remark = "";

        /// <summary>
        /// Holds Pin objects. Many members here loop over it without a null check, so it must be
        /// set before BlockShape, LinkPins, Paint or any of the connection helpers are used.
        /// </summary>
        [BinSerializable(120)]
        public ArrayList Pins = null;

        [BinSerializable(122)]
        public int UniqueID;

        [BinSerializable(124)]
        public string ImageResource = "";

        [BinSerializable(125)]
        public bool DrawPinsName = true;

        [BinSerializable(126)]
        public int Identifier = 0;

        /// <summary>
        /// A nested diagram inside this block. When it is not null, the body is filled with a
        /// blue-to-white gradient instead of StartColor to EndColor, and CompleteClone walks its
        /// blocks.
        /// </summary>
        [BinSerializable(127)]
        public Diagram SubDiagram = null;

        [BinSerializable(128)]
        public Color StartColor = Color.Yellow;

        [BinSerializable(129)]
        public Color EndColor = Color.White;

        /// <summary>
        /// The remark box is placed relative to Location. The default puts its top-left one
        /// BLOCK_SIZE above the block's top-left, so the box sits directly above the block.
        /// </summary>
        [BinSerializable(130)]
        public Point RemarkLocation = new Point(0, -Drawable.BLOCK_SIZE);

        /// <summary>
        /// A size of 0 by 0 means not yet chosen. The BlockShape setter then replaces it with a
        /// strip as wide as the block and one cell high.
        /// </summary>
        [BinSerializable(131)]
        public Size RemarkSize = new Size(0, 0);

        [BinSerializable(132)]
        public bool ShowRemark = true;

        [BinSerializable(133)]
        public Color RemarkTextColor = Color.Black;

        [BinSerializable(134)]
        public Color RemarkBackColor = Color.Transparent;

        [BinSerializable(135)]
        public Color RemarkBorderColor = Color.Transparent;

        /// <summary>
        /// Not serialized. When true, Paint draws a dashed orange frame around the remark, but only
        /// while the remark itself is shown.
        /// </summary>
        public bool HiLigthRemark = false;
        private BlockShapes m_blockShape;

        /// <summary>
        /// The setter does all the work. It throws away the old outline, builds a new one for the
        /// chosen shape, and sets Rows and Columns to match, because every size and pin position is
        /// later computed from those two values.
        /// </summary>
        [BinSerializable(150)]
        public BlockShapes BlockShape
        {
            get { return m_blockShape; }
            set
            {
                // The new value is stored before the switch. For a value that no case names, the
                // default branch still runs, so the block becomes a single 1x1 cell.
                m_blockShape = value;

                // The old path is disposed before a new one is made, because CreateBlockPath and
                // the special cases append figures to Path instead of replacing them.
                if (Path != null) Path.Dispose();
                Path = new GraphicsPath();

                switch (m_blockShape)
                {
                    // Each Box_RxC case only sets Rows and Columns and then calls CreateBlockPath.
                    // For example, Box_2x3 gives a rounded rectangle 3 cells wide and 2 cells
                    // high.
                    case BlockShapes.Box_1x3:
                        Rows = 1;
                        Columns = 3;
                        CreateBlockPath();
                        break;
                    case BlockShapes.Box_1x6:
                        Rows = 1;
                        Columns = 6;
                        CreateBlockPath();
                        break;
                    case BlockShapes.Box_2x3:
                        Rows = 2;
                        Columns = 3;
                        CreateBlockPath();
                        break;
                    case BlockShapes.Box_4x3:
                        Rows = 4;
                        Columns = 3;
                        CreateBlockPath();
                        break;
                    case BlockShapes.Box_2x2:
                        Rows = 2;
                        Columns = 2;
                        CreateBlockPath();
                        break;
                    case BlockShapes.Box_3x3:
                        Rows = 3;
                        Columns = 3;
                        CreateBlockPath();
                        break;
                    case BlockShapes.Box_4x4:
                        Rows = 4;
                        Columns = 4;
                        CreateBlockPath();
                        break;
                    case BlockShapes.Box_4x5:
                        Rows = 4;
                        Columns = 5;
                        CreateBlockPath();
                        break;
                    case BlockShapes.Box_5x5:
                        Rows = 5;
                        Columns = 5;
                        CreateBlockPath();
                        break;
                    case BlockShapes.Box_5x8:
                        Rows = 5;
                        Columns = 8;
                        CreateBlockPath();
                        break;
                    case BlockShapes.Box_6x5:
                        Rows = 6;
                        Columns = 5;
                        CreateBlockPath();
                        break;
                    case BlockShapes.Box_7x7:
                        Rows = 7;
                        Columns = 7;
                        CreateBlockPath();
                        break;
                    case BlockShapes.Box_8x5:
                        Rows = 8;
                        Columns = 5;
                        CreateBlockPath();
                        break;
                    case BlockShapes.Box_8x3:
                        Rows = 8;
                        Columns = 3;
                        CreateBlockPath();
                        break;
                    case BlockShapes.Box_3x7:
                        Rows = 3;
                        Columns = 7;
                        CreateBlockPath();
                        break;
                    case BlockShapes.Box_3x6:
                        Rows = 3;
                        Columns = 6;
                        CreateBlockPath();
                        break;
                    case BlockShapes.Box_6x3:
                        Rows = 6;
                        Columns = 3;
                        CreateBlockPath();
                        break;
                    case BlockShapes.Box_7x3:
                        Rows = 7;
                        Columns = 3;
                        CreateBlockPath();
                        break;
                    case BlockShapes.Box_9x3:
                        Rows = 9;
                        Columns = 3;
                        CreateBlockPath();
                        break;
                    case BlockShapes.Box_3x5:
                        Rows = 3;
                        Columns = 5;
                        CreateBlockPath();
                        break;
                    case BlockShapes.Box_5x3:
                        Rows = 5;
                        Columns = 3;
                        CreateBlockPath();
                        break;
                    case BlockShapes.Box_3x4:
                        Rows = 3;
                        Columns = 4;
                        CreateBlockPath();
                        break;
                    case BlockShapes.Box_4x7:
                        Rows = 4;
                        Columns = 7;
                        CreateBlockPath();
                        break;
                    case BlockShapes.Box_5x7:
                        Rows = 5;
                        Columns = 7;
                        CreateBlockPath();
                        break;
                    case BlockShapes.Box_7x13:
                        Rows = 7;
                        Columns = 13;
                        CreateBlockPath();
                        break;
                    case BlockShapes.Box_10x10:
                        Rows = 10;
                        Columns = 10;
                        CreateBlockPath();
                        break;
                    case BlockShapes.Box_11x5:
                        Rows = 11;
                        Columns = 5;
                        CreateBlockPath();
                        break;
                    case BlockShapes.Box_12x6:
                        Rows = 12;
                        Columns = 6;
                        CreateBlockPath();
                        break;
                    case BlockShapes.Box_12x7:
                        Rows = 12;
                        Columns = 7;
                        CreateBlockPath();
                        break;
                    case BlockShapes.Box_10x9:
                        Rows = 10;
                        Columns = 9;
                        CreateBlockPath();
                        break;
                    case BlockShapes.Box_13x7:
                        Rows = 13;
                        Columns = 7;
                        CreateBlockPath();
                        break;
                    case BlockShapes.Box_10x7:
                        Rows = 10;
                        Columns = 7;
                        CreateBlockPath();
                        break;
                    case BlockShapes.Box_11x7:
                        Rows = 11;
                        Columns = 7;
                        CreateBlockPath();
                        break;
                    //Special Shapes
                    case BlockShapes.Box_Form1_1x5:
                        // Stadium outline: a half circle on the left (start 90°, sweep 180°) and a
                        // half circle on the right (start -90°, sweep 180°). CloseFigure joins
                        // them with the straight top and bottom edges across the 5 cells.
                        Rows = 1;
                        Columns = 5;
                        Path.AddArc(0, 0, BLOCK_SIZE, BLOCK_SIZE, 90, 180);
                        Path.AddArc(BLOCK_SIZE * (Columns - 1), 0, BLOCK_SIZE, BLOCK_SIZE, -90, 180);
                        Path.CloseFigure();
                        break;
                    case BlockShapes.Box_Form2_1x6:
                        // Four-cornered outline whose top-left corner is moved one cell to the
                        // right, so the left edge slants from (BLOCK_SIZE, 0) down to (0, height).
                        // The first point is repeated at the end to close the polygon.
                        Rows = 1;
                        Columns = 6;
                        Path.AddPolygon(new Point[] { new Point(BLOCK_SIZE, 0), 
                                                  new Point(BLOCK_SIZE * Columns, 0), 
                                                  new Point(BLOCK_SIZE * Columns, BLOCK_SIZE * Rows), 
                                                  new Point(0, BLOCK_SIZE * Rows), 
                                                  new Point(BLOCK_SIZE, 0) });
                        break;
                    // Flat arrow 6 cells long. The body runs to (Columns - 1) cells, that is 5
                    // cells, and the last cell narrows to a tip at half height on the right edge.
                    case BlockShapes.Arrow1_1xL:
                        Rows = 1;
                        Columns = 6;
                        Path.AddPolygon(new Point[] { new Point(0, 0),
                                              new Point(BLOCK_SIZE * (Columns - 1), 0),
                                              new Point(BLOCK_SIZE * Columns, BLOCK_SIZE / 2),
                                              new Point(BLOCK_SIZE * (Columns - 1), BLOCK_SIZE),
                                              new Point(0, BLOCK_SIZE),
                                              new Point(0, 0) });
                        break;
                    // Arrow whose head sticks out BLOCK_SIZE / 2 above and below the one-cell
                    // band, from y = -BLOCK_SIZE/2 to 1.5 × BLOCK_SIZE. The drawn shape is
                    // therefore taller than Rectangle, which stays one row high.
                    case BlockShapes.Arrow2_1xL:
                        Rows = 1;
                        Columns = 6;
                        Path.AddPolygon(new Point[] { new Point(0, 0), 
                                              new Point(BLOCK_SIZE * (Columns - 1), 0), 
                                              new Point(BLOCK_SIZE * (Columns - 1), -BLOCK_SIZE / 2), 
                                              new Point(BLOCK_SIZE * Columns, BLOCK_SIZE / 2),
                                              new Point(BLOCK_SIZE * (Columns - 1), BLOCK_SIZE + BLOCK_SIZE / 2), 
                                              new Point(BLOCK_SIZE * (Columns - 1), BLOCK_SIZE), 
                                              new Point(0, BLOCK_SIZE), 
                                              new Point(0, 0) });
                        break;
                    // Rounded tail and pointed head. The arc runs from the bottom-middle of the
                    // first cell around the left side to its top-middle. GraphicsPath joins the
                    // arc's end to the first line, and CloseFigure runs the bottom edge back to
                    // where the arc started.
                    case BlockShapes.Arrow3_1xL:
                        Rows = 1;
                        Columns = 6;
                        Path.AddArc(0, 0, BLOCK_SIZE, BLOCK_SIZE, 90, 180);
                        Path.AddLine(new Point(BLOCK_SIZE * (Columns - 1), 0), new Point(BLOCK_SIZE * Columns, BLOCK_SIZE / 2));
                        Path.AddLine(new Point(BLOCK_SIZE * Columns, BLOCK_SIZE / 2), new Point(BLOCK_SIZE * (Columns - 1), BLOCK_SIZE));
                        Path.CloseFigure();
                        break;
                    // Hexagon pointed at both ends. Each end cuts half a cell in to a point at
                    // mid-height. The polygon lists the first vertices again at the end, and
                    // AddPolygon closes it regardless.
                    case BlockShapes.Arrow4_1xL:
                        Rows = 1;
                        Columns = 6;
                        Path.AddPolygon(new Point[] { new Point(0, BLOCK_SIZE / 2),
                                              new Point(BLOCK_SIZE / 2, 0),
                                              new Point(BLOCK_SIZE * (Columns - 1) + BLOCK_SIZE / 2, 0),
                                              new Point(BLOCK_SIZE * Columns, BLOCK_SIZE / 2),
                                              new Point(BLOCK_SIZE * (Columns - 1) + BLOCK_SIZE / 2, BLOCK_SIZE),
                                              new Point(BLOCK_SIZE / 2, BLOCK_SIZE),
                                              new Point(0, BLOCK_SIZE / 2), 
                                              new Point(BLOCK_SIZE / 2, 0) });
                        break;
                    // Band with two cut corners: the top-left and the bottom-right are each cut by
                    // a third of a cell.
                    case BlockShapes.Arrow5_1xL:
                        Rows = 1;
                        Columns = 6;
                        Path.AddPolygon(new Point[] { new Point(0, BLOCK_SIZE / 3),
                                              new Point(BLOCK_SIZE / 3, 0),
                                              new Point(BLOCK_SIZE * Columns, 0),
                                              new Point(BLOCK_SIZE * Columns, 2 * BLOCK_SIZE / 3),
                                              new Point(BLOCK_SIZE * Columns - BLOCK_SIZE / 3, BLOCK_SIZE),
                                              new Point(0, BLOCK_SIZE),
                                              new Point(0, BLOCK_SIZE / 3) });
                        break;
                    // As many rows and columns as its pins take (Pins are set before the shape, also when read).
                    case BlockShapes.RECTANGLE:
                        // Example: pins at (Row 0, Column 0), (Row 2, Column 1) and (Row 1, Column
                        // 999) give Rows 3 and Columns 2. Column 999 is left out of the width and
                        // is later drawn in the last column, because Paint clamps pin columns to
                        // Columns - 1.
                        Rows = Columns = 1;
                        foreach (Pin pin in Pins)
                        {
                            Rows = Math.Max(Rows, pin.Row + 1);
                            if (pin.Column != 999) Columns = Math.Max(Columns, pin.Column + 1);
                        }
                        CreateBlockPath();
                        break;
                    default:
                        Rows = 1;
                        Columns = 1;
                        CreateBlockPath();
                        break;
                }

                // The remark gets its default size only when none has been set, so a size that was
                // loaded or edited survives later shape changes.
                if (RemarkSize.Width == 0 && RemarkSize.Height == 0)
                    RemarkSize = new System.Drawing.Size(Drawable.BLOCK_SIZE * Columns, Drawable.BLOCK_SIZE);
            }
        }

        /// <summary>
        /// Appends a rounded rectangle to Path made of four quarter arcs of diameter BLOCK_SIZE,
        /// one in each corner cell, in the order top-left, top-right, bottom-right, bottom-left.
        /// CloseFigure draws the straight sides between them. It relies on Rows and Columns already
        /// being set. With 1 row and 1 column, all four arcs share one cell and make a circle.
        /// </summary>
        private void CreateBlockPath()
        {
            // The arc angles go clockwise in screen coordinates: 180° is the left side and -90° is
            // the top. Each arc starts where the previous side should end.
            Path.AddArc(0, 0, BLOCK_SIZE, BLOCK_SIZE, 180, 90);
            Path.AddArc(BLOCK_SIZE * (Columns - 1), 0, BLOCK_SIZE, BLOCK_SIZE, -90, 90);
            Path.AddArc(BLOCK_SIZE * (Columns - 1), BLOCK_SIZE * (Rows - 1), BLOCK_SIZE, BLOCK_SIZE, 0, 90);
            Path.AddArc(0, BLOCK_SIZE * (Rows - 1), BLOCK_SIZE, BLOCK_SIZE, 90, 90);
            Path.CloseFigure();
        }

        /// <summary>
        /// Runs at the very end of Clone, once the copy has its Diagram, linked sub-blocks, cleared
        /// pin IDs and copied Trunc values. A derived block can override it to finish its own
        /// state.
        /// </summary>
        public virtual void AfterDeserialize()
        {
        }

        /// <summary>
        /// Detaches this block from the diagram. For each pin with a live connection, it first
        /// removes the connections chained to that connection, then removes the pin's own
        /// connection from Diagram.Connections, deletes it and marks the pin as not connected.
        /// Diagram must not be null. Pin.Connection is left pointing at the deleted object, so
        /// later checks rely on Connected being false.
        /// </summary>
        public void DisconnectAll()
        {
            foreach (Pin p in Pins)
            {
                // Both conditions are needed: a pin can be flagged Connected while Connection is
                // null, and those pins are skipped.
                if (p.Connected && p.Connection != null)
                {
                    RemoveConnections(p.Connection);
                    this.Diagram.Connections.Remove(p.Connection);
                    p.Connection.Delete();
                    p.Connected = false;
                }
            }
        }

        /// <summary>
        /// Returns true as soon as any pin has a connection object, that is, when at least one pin
        /// is connected. It returns false for an empty pin list.
        /// </summary>
        public bool HasOnePinConnected()
        {
            foreach (Pin p in Pins)
                if (p.Connected && p.Connection != null)
                    return true;

            return false;
        }

        public virtual void ChangePinStructure(Pin pin)
        {
        }

        /// <summary>
        /// Walks c.Connections depth first. Each child is removed from the diagram before its own
        /// children are visited, and is deleted only after them. The connection c itself is neither
        /// removed nor deleted here; DisconnectAll does that for the top connection.
        /// </summary>
        public void RemoveConnections(Connection c)
        {
            foreach (Connection conn in c.Connections)
            {
                this.Diagram.Connections.Remove(conn);
                RemoveConnections(conn);
                conn.Delete();
            }
        }

        /// <summary>
        /// Base blocks report a length of 0 for any structure name. Derived blocks override this
        /// method to give real lengths.
        /// </summary>
        public virtual int GetStructureLen(string structname)
        {
            return 0;
        }

        /// <summary>
        /// The body's area on the canvas, in cells converted to pixels. For example, Columns 3 and
        /// Rows 2 at Location (100, 40) give a rectangle 3 × BLOCK_SIZE wide and 2 × BLOCK_SIZE
        /// high starting at (100, 40). Extra parts of the special shapes, such as the head of
        /// Arrow2, lie outside it.
        /// </summary>
        public Rectangle Rectangle
        {
            get
            {
                return new Rectangle(Location, new Size(BLOCK_SIZE * Columns, BLOCK_SIZE * Rows));
            }
        }

        /// <summary>
        /// Rectangle grown by one BLOCK_SIZE on every side. Paint draws each pin stub one
        /// BLOCK_SIZE outward from its cell edge, so this area covers the stubs.
        /// </summary>
        public Rectangle RectangleWithPin
        {
            get
            {
                return new Rectangle(new Point(Location.X - BLOCK_SIZE, Location.Y - BLOCK_SIZE), new Size(BLOCK_SIZE * Columns + (BLOCK_SIZE * 2), BLOCK_SIZE * Rows + (BLOCK_SIZE * 2)));
            }
        }

        public Block()
        {
        }

        /// <summary>
        /// Rebuilds Path as a plain rounded rectangle from the current Rows and Columns. It does
        /// not change m_blockShape, so a special shape keeps its BlockShape value while being drawn
        /// as a box.
        /// </summary>
        public void CreateCompatibleShape()
        {
            if (Path != null)
                Path.Dispose();
            Path = new GraphicsPath();
            CreateBlockPath();
        }

        public virtual string GetToolTip()
        {
            return Name;
        }

        /// <summary>
        /// Sets each pin's Parent to this block. Pins whose ID is 0 get a new ID from the diagram.
        /// When Diagram is null, IDs are left as they are, so a pin can keep ID 0 until it is
        /// linked again with a diagram set.
        /// </summary>
        public void LinkPins()
        {
            foreach (Pin pin in Pins)
            {
                pin.Parent = this;

                if (pin.ID == 0 && this.Diagram != null)
                    pin.ID = this.Diagram.GetNewPinID();
            }
        }

        /// <summary>
        /// Prepares pins for a copy. The current ID is kept in OldID only for connected pins;
        /// unconnected pins get OldID 0. Every ID is then set to 0, so the next LinkPins call gives
        /// each pin a fresh ID.
        /// </summary>
        internal void ResetIDsPins()
        {
            foreach (Pin pin in Pins)
            {
                pin.OldID = pin.ID;
                if (!pin.Connected) pin.OldID = 0;
                pin.ID = 0;
            }
        }

        public virtual void FillPinsbyHMI()
        {
        }

        /// <summary>
        /// Moves the block by (dx, dy) and moves the connections attached to its pins. The moved
        /// list is shared across calls, so when several selected blocks share a connection, only
        /// the first block that reaches it moves it. Without this list, a wire between two moved
        /// blocks would move twice.
        /// </summary>
        internal void Move(int dx, int dy, ref ArrayList moved)
        {
            Location.Offset(dx, dy);

            foreach (Pin p in Pins)
            {
                if (p.Connected && p.Connection != null && !moved.Contains(p.Connection))
                {
                    p.Connection.Move(dx, dy);
                    moved.Add(p.Connection);
                }
            }
        }

        /// <summary>
        /// Highlights the wire ends that touch this block. An output pin's connection gets its
        /// first two wire entries marked and an input pin's gets its last two, on the assumption
        /// that output wires start at the block and input wires end at it.
        /// </summary>
        internal void Select(bool select)
        {
            foreach (Pin p in Pins)
            {
                // Selecting a block resets every pin's shown value to "-", so old live values are
                // not displayed. Deselecting leaves ValueToShow unchanged.
                if (select) p.ValueToShow = "-";

                if (p.Connected && p.Connection != null)
                {
                    if (p.Output)
                    {
                        p.Connection.SetSelected(0, select);
                        p.Connection.SetSelected(1, select);
                    }
                    else
                    {
                        p.Connection.SetSelected(p.Connection.Wire.Length - 2, select);
                        p.Connection.SetSelected(p.Connection.Wire.Length - 1, select);
                    }
                }
            }
        }

        /// <summary>
        /// Paints in this order: shadow, body fill, optional image, block name, remark box, every
        /// visible pin (stub, markers and label), the outline and then the error outline. The
        /// outline comes late so it sits on top of the fill and the image. Pen widths are divided
        /// by zoom, so when gc is scaled by zoom the lines stay about one device pixel wide.
        /// drawRunGrid, selectedobject and showvalues are not read here.
        /// </summary>
        internal void Paint(Graphics gc, float zoom, Pin selectedPin, bool drawRunGrid, ref ArrayList selectedobject, bool showvalues)
        {
            Rectangle rectText, textInBlock;
            SizeF sizeText, sizeName;
            StringFormat strFormat = new StringFormat();
            strFormat.LineAlignment = StringAlignment.Center;
            strFormat.Alignment = StringAlignment.Center;
            GraphicsPath blockPath;
            Pen ContourBlock = new Pen(Color.Black);
            ContourBlock.Width = 1.0f / zoom;
            Pen ContourLayerIN = new Pen(Color.Blue);
            ContourLayerIN.Width = 1 / zoom;

            rectText = Rectangle.Empty;
            LinearGradientBrush linearBrush;
            SolidBrush blockBrush;
            Point smallRect = Point.Empty;

            // paint 3d shadow block
            blockPath = (GraphicsPath)Path.Clone();
            // The shadow is a copy of the outline moved ShadowOffset pixels right and down from
            // Location, filled and stroked in light grey before the body, so the body covers all
            // of it except a thin edge at the bottom-right.
            blockPath.Transform(new Matrix(1, 0, 0, 1, Location.X + ShadowOffset, Location.Y + ShadowOffset));
            gc.FillPath(new SolidBrush(ShadowBlockColor), blockPath);
            Pen shadowContour = new Pen(ContourShadowBlockColor);
            shadowContour.Width = 1 / zoom;
            gc.SmoothingMode = SmoothingMode.AntiAlias;
            gc.DrawPath(shadowContour, blockPath);
            gc.SmoothingMode = SmoothingMode.Default;


            // paint block
            blockPath = (GraphicsPath)Path.Clone();
            // A fresh clone moved to Location. It is used for the body fill and the final outlines
            // and is disposed at the end of Paint.
            blockPath.Transform(new Matrix(1, 0, 0, 1, Location.X, Location.Y));
            // When DrawPinsName is true, the body gets a 45° gradient over the outline's bounds.
            // When it is false, the body is filled with the colour of the first pin's type, so
            // Pins must hold at least one pin in that mode.
            if (DrawPinsName)
            {
                if (SubDiagram == null)
                {
                    linearBrush = new LinearGradientBrush(blockPath.GetBounds(), Color.FromArgb(TrasparentColor, StartColor), Color.FromArgb(TrasparentColor, EndColor), 45, false);
                }
                else
                {
                    linearBrush = new LinearGradientBrush(blockPath.GetBounds(), Color.FromArgb(TrasparentColor, Color.Blue), Color.FromArgb(TrasparentColor, Color.White), 45, false);
                }
                gc.FillPath(linearBrush, blockPath);
                linearBrush.Dispose();
            }
            else
            {
                // The low four bits of the pin type select the entry in TypeColors. Other flag
                // bits, such as ARRAY, do not change the colour.
                blockBrush = new SolidBrush(Color.FromArgb(TrasparentColor, Pin.TypeColors[(int)((Pin)Pins[0]).Type & 0xf]));
                gc.FillPath(blockBrush, blockPath);
                blockBrush.Dispose();
            }

            // The image is looked up by name in FBD.ImagesResource and centred in Rectangle using
            // integer halves of the size difference. For example, a block 60 wide holding a
            // 20-wide image puts the image 20 pixels in from the left. Any exception while loading
            // or drawing is ignored, so a missing image name just leaves the block without a
            // picture.
            if ((FBD.ImagesResource != null) && (ImageResource != ""))
            {
                try
                {
                    Bitmap b = (Bitmap)FBD.ImagesResource.GetObject(ImageResource);
                    Rectangle imgRectangle;
                    Rectangle r = Rectangle;

                    if (b != null)
                    {
                        imgRectangle = new Rectangle(r.Left + (r.Width - b.Width) / 2, r.Top + (r.Height - b.Height) / 2, b.Width, b.Height);
                        // Pure white in the bitmap is made transparent before drawing, so the
                        // gradient shows through around the picture.
                        b.MakeTransparent(Color.White);
                        gc.DrawImage(b, imgRectangle);
                    }
                }
                catch { }
            }

            // The name is written in white, centred on the body, only in the single-colour mode,
            // where pin labels are not drawn.
            if (!DrawPinsName && Name != null)
            {
                blockBrush = new SolidBrush(Color.White);
                gc.DrawString(Name, PinFont, blockBrush, Rectangle, strFormat);
            }

            // This brush is reused for the pin drawing further down, after its colour is set back
            // to black.
            blockBrush = new SolidBrush(RemarkTextColor);
            if (ShowRemark && Remark != "")
            {
                strFormat.Alignment = StringAlignment.Near; //line breaks only
                strFormat.LineAlignment = StringAlignment.Center;
                strFormat.FormatFlags = StringFormatFlags.LineLimit;
                strFormat.Trimming = StringTrimming.EllipsisWord;

                sizeName = gc.MeasureString(Remark, PinFont);
                // The remark box is positioned relative to the block, so moving the block moves it
                // too. It is filled, framed and then written into, with LineLimit and EllipsisWord
                // so text that does not fit is cut at a word with an ellipsis rather than spilling
                // out of the box.
                Rectangle rectRemark = new Rectangle(Location.X + RemarkLocation.X, Location.Y + RemarkLocation.Y, RemarkSize.Width, RemarkSize.Height);

                using (SolidBrush backBrush = new SolidBrush(RemarkBackColor))
                {
                    gc.FillRectangle(backBrush, rectRemark);
                }
                using (Pen borderPen = new Pen(RemarkBorderColor))
                {
                    gc.DrawRectangle(borderPen, rectRemark);
                }
                gc.DrawString(Remark, PinFont, blockBrush, rectRemark, strFormat);
                // The highlight frame is drawn over the normal remark border and has the same
                // rectangle.
                if (HiLigthRemark)
                {
                    using (Pen hilited = new Pen(Color.Orange))
                    {
                        hilited.Width = 1 / zoom;
                        hilited.DashStyle = DashStyle.Dash;
                        gc.DrawRectangle(hilited, rectRemark);
                    }
                }
            }

            blockBrush.Color = Color.Black;
            foreach (Pin pin in Pins)
            {
                if (pin.Hide == false)
                {
                    // Each pin resets the stub pen's colour and width from its own type, so
                    // settings left over from the previous pin do not carry across. Array pins
                    // start with a stub three times as wide.
                    ContourLayerIN.Color = Pin.TypeColors[(int)pin.Type & 0xf];
                    if ((pin.Type & Pin.Types.ARRAY) != 0x00)
                        ContourLayerIN.Width = 3 / zoom;
                    else
                        ContourLayerIN.Width = 1 / zoom;

                    // Only the selected pin gets a 4x4 square centred on its PinLocation, filled
                    // and framed in its type colour.
                    if (selectedPin != null && pin == selectedPin)
                    {
                        blockBrush.Color = Pin.TypeColors[(int)pin.Type & 0xf];
                        smallRect = pin.PinLocation;
                        gc.FillRectangle(blockBrush, new Rectangle(smallRect.X - 2, smallRect.Y - 2, 4, 4));
                        gc.DrawRectangle(ContourLayerIN, new Rectangle(smallRect.X - 2, smallRect.Y - 2, 4, 4));
                    }

                    blockBrush.Color = Color.Black;
                    sizeText = gc.MeasureString(pin.Text, PinFont);
                    
                    // The pin's cell inside the block. The column is clamped to Columns - 1, so a
                    // Column of 999 on a RECTANGLE block lands in the last column. For example,
                    // with Columns 4 it falls in cell column 3. Stubs, markers and labels are all
                    // measured from this cell.
                    textInBlock = new Rectangle(new Point(Location.X + Drawable.BLOCK_SIZE * System.Math.Min(pin.Column,Columns - 1), Location.Y + Drawable.BLOCK_SIZE * pin.Row), new Size(Drawable.BLOCK_SIZE, Drawable.BLOCK_SIZE));

                    switch (pin.Side)
                    {
                        case Pin.Sides.Top:
                            // Each side case follows the same pattern: a stub one BLOCK_SIZE long
                            // from the middle of the cell's outer edge, extra strokes for array or
                            // structure types, a label rectangle, then the edge and negation
                            // markers. Only the direction and the label alignment change between
                            // cases.
                            gc.DrawLine(ContourLayerIN, textInBlock.Left + textInBlock.Width / 2, textInBlock.Top, textInBlock.Left + textInBlock.Width / 2, textInBlock.Top - BLOCK_SIZE);
                            // Array pins get a thin white line drawn over the wide coloured stub,
                            // which makes it look hollow. The wide width is then put back for the
                            // structure check that follows.
                            if ((pin.Type & Pin.Types.ARRAY) != 0x00)
                            {
                                ContourLayerIN.Width = 1 / zoom;
                                Color linecolor = ContourLayerIN.Color;
                                ContourLayerIN.Color = Color.White;
                                gc.DrawLine(ContourLayerIN, textInBlock.Left + textInBlock.Width / 2, textInBlock.Top, textInBlock.Left + textInBlock.Width / 2, textInBlock.Top - BLOCK_SIZE);
                                ContourLayerIN.Color = linecolor;
                                ContourLayerIN.Width = 3 / zoom;
                            }
                            // Structure pins are drawn as a wide coloured line, then a thin
                            // coloured line, then a thin dashed white line on top, so the stub
                            // shows a dashed core. The wide width is put back at the end.
                            if ((pin.Type & Pin.Types.STRUCTURE) == Pin.Types.STRUCTURE)
                            {
                                ContourLayerIN.Width = 3 / zoom;
                                Color linecolor = ContourLayerIN.Color;
                                ContourLayerIN.DashStyle = DashStyle.Solid;
                                gc.DrawLine(ContourLayerIN, textInBlock.Left + textInBlock.Width / 2, textInBlock.Top, textInBlock.Left + textInBlock.Width / 2, textInBlock.Top - BLOCK_SIZE);
                                ContourLayerIN.Color = linecolor;
                                ContourLayerIN.Width = 1 / zoom;
                                ContourLayerIN.DashStyle = DashStyle.Solid;
                                gc.DrawLine(ContourLayerIN, textInBlock.Left + textInBlock.Width / 2, textInBlock.Top, textInBlock.Left + textInBlock.Width / 2, textInBlock.Top - BLOCK_SIZE);
                                ContourLayerIN.Color = Color.White;
                                ContourLayerIN.DashStyle = DashStyle.Dash;
                                gc.DrawLine(ContourLayerIN, textInBlock.Left + textInBlock.Width / 2, textInBlock.Top, textInBlock.Left + textInBlock.Width / 2, textInBlock.Top - BLOCK_SIZE);
                                ContourLayerIN.DashStyle = DashStyle.Solid;
                                ContourLayerIN.Color = linecolor;
                                ContourLayerIN.Width = 3 / zoom;
                            }
                            strFormat.Alignment = StringAlignment.Center;
                            // Top label: centred on the cell, two pixels wider than the measured
                            // text, and starting one pixel below the block row.
                            rectText = new Rectangle(new Point(textInBlock.Left + textInBlock.Width / 2 - (int)((2 + sizeText.Width) / 2), 1 + Location.Y + Drawable.BLOCK_SIZE * pin.Row), new Size((int)sizeText.Width + 2, Drawable.BLOCK_SIZE));
                            // Edge pins get a small wedge drawn inside the cell from the top edge,
                            // and the label is moved 3 pixels down to clear it.
                            if ((pin.Shape & Pin.PinType.EDGE) == Pin.PinType.EDGE)
                            {
                                ContourBlock.Color = TextBlockColor;
                                gc.DrawLine(ContourBlock, textInBlock.Left + 4, textInBlock.Top, textInBlock.Right - 9, textInBlock.Top + 6 - 1);
                                gc.DrawLine(ContourBlock, textInBlock.Right - 4, textInBlock.Top, textInBlock.Right - 9, textInBlock.Top + 6 - 1);
                                rectText.Offset(0, 3);
                            }
                            // Negated pins get a 6-pixel circle just outside the edge, filled with
                            // the block's start colour, and a line drawn over the top of the
                            // label.
                            if ((pin.Shape & Pin.PinType.NEGATE) == Pin.PinType.NEGATE)
                            {
                                gc.SmoothingMode = SmoothingMode.AntiAlias;
                                blockBrush.Color = Color.FromArgb(TrasparentColor, StartColor); // BACKGROND BLOCK & PIN NEGATION
                                gc.FillEllipse(blockBrush, textInBlock.Left + textInBlock.Width / 2 - 3, textInBlock.Top - 6, 6, 6);
                                ContourBlock.Color = ContourBlockColor;
                                gc.DrawEllipse(ContourBlock, textInBlock.Left + textInBlock.Width / 2 - 3, textInBlock.Top - 6, 6, 6);
                                ContourBlock.Color = TextBlockColor;
                                gc.DrawLine(ContourBlock, rectText.Left + 2, rectText.Top + 1, rectText.Right - 2, rectText.Top + 1);
                                gc.SmoothingMode = SmoothingMode.Default;
                            }

                            blockBrush.Color = Color.Black;
                            break;
                        case Pin.Sides.Bottom:
                            // Bottom side: the same as Top, mirrored. The stub goes down from the
                            // cell's bottom, the wedge points up, the label moves 3 pixels up, and
                            // the negation circle sits below the edge.
                            gc.DrawLine(ContourLayerIN, textInBlock.Left + textInBlock.Width / 2, textInBlock.Bottom, textInBlock.Left + textInBlock.Width / 2, textInBlock.Bottom + BLOCK_SIZE);
                            if ((pin.Type & Pin.Types.ARRAY) != 0x00)
                            {
                                ContourLayerIN.Width = 1 / zoom;
                                Color linecolor = ContourLayerIN.Color;
                                ContourLayerIN.Color = Color.White;
                                gc.DrawLine(ContourLayerIN, textInBlock.Left + textInBlock.Width / 2, textInBlock.Bottom, textInBlock.Left + textInBlock.Width / 2, textInBlock.Bottom + BLOCK_SIZE);
                                ContourLayerIN.Color = linecolor;
                                ContourLayerIN.Width = 3 / zoom;
                            }
                            if ((pin.Type & Pin.Types.STRUCTURE) == Pin.Types.STRUCTURE)
                            {
                                ContourLayerIN.Width = 3 / zoom;
                                Color linecolor = ContourLayerIN.Color;
                                ContourLayerIN.DashStyle = DashStyle.Solid;
                                gc.DrawLine(ContourLayerIN, textInBlock.Left + textInBlock.Width / 2, textInBlock.Bottom, textInBlock.Left + textInBlock.Width / 2, textInBlock.Bottom + BLOCK_SIZE);
                                ContourLayerIN.Color = linecolor;
                                ContourLayerIN.Width = 1 / zoom;
                                ContourLayerIN.DashStyle = DashStyle.Solid;
                                gc.DrawLine(ContourLayerIN, textInBlock.Left + textInBlock.Width / 2, textInBlock.Bottom, textInBlock.Left + textInBlock.Width / 2, textInBlock.Bottom + BLOCK_SIZE);
                                ContourLayerIN.Color = Color.White;
                                ContourLayerIN.DashStyle = DashStyle.Dash;
                                gc.DrawLine(ContourLayerIN, textInBlock.Left + textInBlock.Width / 2, textInBlock.Bottom, textInBlock.Left + textInBlock.Width / 2, textInBlock.Bottom + BLOCK_SIZE);
                                ContourLayerIN.DashStyle = DashStyle.Solid;
                                ContourLayerIN.Color = linecolor;
                                ContourLayerIN.Width = 3 / zoom;
                            }
                            strFormat.Alignment = StringAlignment.Center;
                            rectText = new Rectangle(new Point(textInBlock.Left + textInBlock.Width / 2 - (int)((2 + sizeText.Width) / 2), Location.Y + Drawable.BLOCK_SIZE * pin.Row), new Size((int)sizeText.Width + 2, Drawable.BLOCK_SIZE));
                            if ((pin.Shape & Pin.PinType.EDGE) == Pin.PinType.EDGE)
                            {
                                ContourBlock.Color = TextBlockColor;
                                gc.DrawLine(ContourBlock, textInBlock.Left + 4, textInBlock.Bottom, textInBlock.Right - 9, textInBlock.Bottom - 6 + 1);
                                gc.DrawLine(ContourBlock, textInBlock.Right - 4, textInBlock.Bottom, textInBlock.Right - 9, textInBlock.Bottom - 6 + 1);
                                rectText.Offset(0, -3);
                            }
                            if ((pin.Shape & Pin.PinType.NEGATE) == Pin.PinType.NEGATE)
                            {
                                gc.SmoothingMode = SmoothingMode.AntiAlias;
                                blockBrush.Color = Color.FromArgb(TrasparentColor, StartColor);
                                gc.FillEllipse(blockBrush, textInBlock.Left + textInBlock.Width / 2 - 3, textInBlock.Bottom, 6, 6);
                                ContourBlock.Color = ContourBlockColor;
                                gc.DrawEllipse(ContourBlock, textInBlock.Left + textInBlock.Width / 2 - 3, textInBlock.Bottom, 6, 6);
                                ContourBlock.Color = TextBlockColor;
                                gc.DrawLine(ContourBlock, rectText.Left + 2, rectText.Top + 1, rectText.Right - 2, rectText.Top + 1);
                                gc.SmoothingMode = SmoothingMode.Default;
                            }

                            blockBrush.Color = Color.Black;
                            break;
                        case Pin.Sides.Right:
                            // Right side: the stub goes out from the cell's right edge at
                            // mid-height, and the label is right-aligned.
                            gc.DrawLine(ContourLayerIN, textInBlock.Right, textInBlock.Top + textInBlock.Height / 2, textInBlock.Right + BLOCK_SIZE, textInBlock.Top + textInBlock.Height / 2);
                            if ((pin.Type & Pin.Types.ARRAY) != 0x00)
                            {
                                ContourLayerIN.Width = 1 / zoom;
                                Color linecolor = ContourLayerIN.Color;
                                ContourLayerIN.Color = Color.White;
                                gc.DrawLine(ContourLayerIN, textInBlock.Right, textInBlock.Top + textInBlock.Height / 2, textInBlock.Right + BLOCK_SIZE, textInBlock.Top + textInBlock.Height / 2);
                                ContourLayerIN.Color = linecolor;
                                ContourLayerIN.Width = 3 / zoom;
                            }
                            if ((pin.Type & Pin.Types.STRUCTURE) == Pin.Types.STRUCTURE)
                            {
                                ContourLayerIN.Width = 3 / zoom;
                                Color linecolor = ContourLayerIN.Color;
                                ContourLayerIN.DashStyle = DashStyle.Solid;
                                gc.DrawLine(ContourLayerIN, textInBlock.Right, textInBlock.Top + textInBlock.Height / 2, textInBlock.Right + BLOCK_SIZE, textInBlock.Top + textInBlock.Height / 2);
                                ContourLayerIN.Color = linecolor;
                                ContourLayerIN.Width = 1 / zoom;
                                ContourLayerIN.DashStyle = DashStyle.Solid;
                                gc.DrawLine(ContourLayerIN, textInBlock.Right, textInBlock.Top + textInBlock.Height / 2, textInBlock.Right + BLOCK_SIZE, textInBlock.Top + textInBlock.Height / 2);
                                ContourLayerIN.Color = Color.White;
                                ContourLayerIN.DashStyle = DashStyle.Dash;
                                gc.DrawLine(ContourLayerIN, textInBlock.Right, textInBlock.Top + textInBlock.Height / 2, textInBlock.Right + BLOCK_SIZE, textInBlock.Top + textInBlock.Height / 2);
                                ContourLayerIN.DashStyle = DashStyle.Solid;
                                ContourLayerIN.Color = linecolor;
                                ContourLayerIN.Width = 3 / zoom;
                            }
                            strFormat.Alignment = StringAlignment.Far;
                            // The label ends one pixel inside the right edge of the pin's column
                            // and grows leftward by the measured text width plus 2. Its column is
                            // taken from pin.Column directly, not the clamped cell.
                            rectText = new Rectangle(new Point(Location.X - 1 + Drawable.BLOCK_SIZE * (pin.Column + 1) - ((int)sizeText.Width + 2), Location.Y + Drawable.BLOCK_SIZE * pin.Row), new Size((int)sizeText.Width + 2, Drawable.BLOCK_SIZE));
                            if ((pin.Shape & Pin.PinType.EDGE) == Pin.PinType.EDGE)
                            {
                                ContourBlock.Color = TextBlockColor;
                                gc.DrawLine(ContourBlock, textInBlock.Right, textInBlock.Top + 4, textInBlock.Right - 6 + 1, textInBlock.Top + 9);
                                gc.DrawLine(ContourBlock, textInBlock.Right, textInBlock.Bottom - 4, textInBlock.Right - 6 + 1, textInBlock.Bottom - 9);
                                rectText.Offset(-4, 0);
                            }
                            if ((pin.Shape & Pin.PinType.NEGATE) == Pin.PinType.NEGATE)
                            {
                                gc.SmoothingMode = SmoothingMode.AntiAlias;
                                blockBrush.Color = Color.FromArgb(TrasparentColor, StartColor);
                                gc.FillEllipse(blockBrush, textInBlock.Right, textInBlock.Top + textInBlock.Height / 2 - 3, 6, 6);
                                ContourBlock.Color = ContourBlockColor;
                                gc.DrawEllipse(ContourBlock, textInBlock.Right, textInBlock.Top + textInBlock.Height / 2 - 3, 6, 6);
                                ContourBlock.Color = TextBlockColor;
                                gc.DrawLine(ContourBlock, rectText.Left + 4, rectText.Top + 2, rectText.Right - 1, rectText.Top + 2);
                                gc.SmoothingMode = SmoothingMode.Default;
                            }

                            break;
                        case Pin.Sides.Left:
                            // Left side: the stub goes out from the cell's left edge at
                            // mid-height. The label is left-aligned and starts one pixel inside
                            // the column, and an edge wedge moves it 4 pixels right.
                            gc.DrawLine(ContourLayerIN, textInBlock.Left, textInBlock.Top + textInBlock.Height / 2, textInBlock.Left - BLOCK_SIZE, textInBlock.Top + textInBlock.Height / 2);
                            if ((pin.Type & Pin.Types.ARRAY) != 0x00)
                            {
                                ContourLayerIN.Width = 1 / zoom;
                                Color linecolor = ContourLayerIN.Color;
                                ContourLayerIN.Color = Color.White;
                                gc.DrawLine(ContourLayerIN, textInBlock.Left, textInBlock.Top + textInBlock.Height / 2, textInBlock.Left - BLOCK_SIZE, textInBlock.Top + textInBlock.Height / 2);
                                ContourLayerIN.Color = linecolor;
                                ContourLayerIN.Width = 3 / zoom;
                            }
                            if ((pin.Type & Pin.Types.STRUCTURE) == Pin.Types.STRUCTURE)
                            {
                                ContourLayerIN.Width = 3 / zoom;
                                Color linecolor = ContourLayerIN.Color;
                                ContourLayerIN.DashStyle = DashStyle.Solid;
                                gc.DrawLine(ContourLayerIN, textInBlock.Left, textInBlock.Top + textInBlock.Height / 2, textInBlock.Left - BLOCK_SIZE, textInBlock.Top + textInBlock.Height / 2);
                                ContourLayerIN.Color = linecolor;
                                ContourLayerIN.Width = 1 / zoom;
                                ContourLayerIN.DashStyle = DashStyle.Solid;
                                gc.DrawLine(ContourLayerIN, textInBlock.Left, textInBlock.Top + textInBlock.Height / 2, textInBlock.Left - BLOCK_SIZE, textInBlock.Top + textInBlock.Height / 2);
                                ContourLayerIN.Color = Color.White;
                                ContourLayerIN.DashStyle = DashStyle.Dash;
                                gc.DrawLine(ContourLayerIN, textInBlock.Left, textInBlock.Top + textInBlock.Height / 2, textInBlock.Left - BLOCK_SIZE, textInBlock.Top + textInBlock.Height / 2);
                                ContourLayerIN.DashStyle = DashStyle.Solid;
                                ContourLayerIN.Color = linecolor;
                                ContourLayerIN.Width = 3 / zoom;
                            }
                            strFormat.Alignment = StringAlignment.Near;
                            rectText = new Rectangle(new Point(Location.X + Drawable.BLOCK_SIZE * pin.Column + 1, Location.Y + Drawable.BLOCK_SIZE * pin.Row), new Size((int)sizeText.Width + 2, Drawable.BLOCK_SIZE));
                            if ((pin.Shape & Pin.PinType.EDGE) == Pin.PinType.EDGE)
                            {
                                ContourBlock.Color = TextBlockColor;
                                gc.DrawLine(ContourBlock, textInBlock.Left, textInBlock.Top + 4, textInBlock.Left + 6 - 1, textInBlock.Top + 9);
                                gc.DrawLine(ContourBlock, textInBlock.Left, textInBlock.Bottom - 4, textInBlock.Left + 6 - 1, textInBlock.Bottom - 9);
                                rectText.Offset(4, 0);
                            }
                            if ((pin.Shape & Pin.PinType.NEGATE) == Pin.PinType.NEGATE)
                            {
                                gc.SmoothingMode = SmoothingMode.AntiAlias;
                                blockBrush.Color = Color.FromArgb(TrasparentColor, StartColor);
                                gc.FillEllipse(blockBrush, textInBlock.Left - 6, textInBlock.Top + textInBlock.Height / 2 - 3, 6, 6);
                                ContourBlock.Color = ContourBlockColor;
                                gc.DrawEllipse(ContourBlock, textInBlock.Left - 6, textInBlock.Top + textInBlock.Height / 2 - 3, 6, 6);
                                ContourBlock.Color = TextBlockColor;
                                gc.DrawLine(ContourBlock, rectText.Left + 2, rectText.Top + 2, rectText.Right - 4, rectText.Top + 2);
                                gc.SmoothingMode = SmoothingMode.Default;
                            }

                            blockBrush.Color = Color.Black;
                            break;
                    }
                    // Pin labels are drawn only when DrawPinsName is true. Any '/' characters at
                    // either end of pin.Text are removed before drawing. The selected pin's label
                    // is black and all others use TextBlockColor.
                    gc.SmoothingMode = SmoothingMode.AntiAlias;
                    if (DrawPinsName)
                    {
                        if (selectedPin != null && pin == selectedPin)
                        {
                            blockBrush.Color = Color.Black;
                            gc.DrawString(pin.Text.Trim('/'), PinFont, blockBrush, rectText, strFormat);
                        }
                        else
                        {
                            blockBrush.Color = TextBlockColor;
                            gc.DrawString(pin.Text.Trim('/'), PinFont, blockBrush, rectText, strFormat);
                        }
                    }
                    gc.SmoothingMode = SmoothingMode.Default;
                    // A pin in error gets a red X 8 pixels across, centred on PinLocation. It is
                    // drawn whether or not the pin is selected.
                    if (pin.Error)
                    {
                        ContourBlock.Color = Color.Red;
                        Point smallRectOrigin = pin.PinLocation;
                        gc.DrawLine(ContourBlock, smallRectOrigin.X - 4, smallRectOrigin.Y - 4, smallRectOrigin.X + 4, smallRectOrigin.Y + 4);
                        gc.DrawLine(ContourBlock, smallRectOrigin.X + 4, smallRectOrigin.Y - 4, smallRectOrigin.X - 4, smallRectOrigin.Y + 4);
                        ContourBlock.Color = Color.Black;
                    }
                }
            }

            // The outline is stroked last, with anti-aliasing, so it sits over the fill, the image
            // and the inner ends of the pin markers.
            gc.SmoothingMode = SmoothingMode.AntiAlias;
            ContourBlock.Color = ContourBlockColor;
            gc.DrawPath(ContourBlock, blockPath);
            gc.SmoothingMode = SmoothingMode.Default;
            // The error outline reuses the same pen and path with a wider red stroke. It is drawn
            // after the normal outline so it covers it.
            if (Error)
            {
                ContourBlock.Color = Color.FromArgb(220, 0, 0);
                ContourBlock.Width = 2 / zoom;
                gc.SmoothingMode = SmoothingMode.AntiAlias;
                ContourBlock.DashStyle = DashStyle.Solid;
                gc.DrawPath(ContourBlock, blockPath);
                gc.SmoothingMode = SmoothingMode.Default;
            }

            blockPath.Dispose();
            blockBrush.Dispose();
            ContourLayerIN.Dispose();
            ContourBlock.Dispose();
            strFormat.Dispose();
        }

        /// <summary>
        /// Draws label boxes beside pins and nothing else. In value mode, which needs showvalues,
        /// this block in selectedobject and the pin visible, it shows the pin's current value.
        /// Otherwise, in run-grid mode, it shows the address of visible output pins that have one.
        /// Value mode takes priority for each pin. selectedPin is not read.
        /// </summary>
        internal void PaintTopLayer(Graphics gc, float zoom, Pin selectedPin, bool drawRunGrid, ref ArrayList selectedobject, bool showvalues)
        {
            SolidBrush blockBrush = new SolidBrush(Color.Black);
            SizeF sizeText;
            Pen ContourBlock = new Pen(Color.Black);
            StringFormat strFormat = new StringFormat();
            strFormat.LineAlignment = StringAlignment.Center;
            strFormat.Alignment = StringAlignment.Center;

            blockBrush.Color = System.Drawing.Color.Black;

            foreach (Pin pin in Pins)
            {
                if ((showvalues == true) && (selectedobject.Contains(this) == true) && (pin.Hide == false))
                {
                    // ValueToShow is read while holding the shared FBD.Locker, so the read cannot
                    // overlap other code that holds the same lock while it changes values.
                    Monitor.Enter(FBD.Locker);
                    string strValue = pin.ValueToShow;
                    Monitor.Exit(FBD.Locker);
                    sizeText = gc.MeasureString(strValue, TableFont);
                    Rectangle r = pin.Rectangle;
                    strFormat.Alignment = StringAlignment.Near;
                    strFormat.LineAlignment = StringAlignment.Center;
                    // The label starts at the pin's own Rectangle, takes the text size plus 2
                    // pixels, and is then pushed outward according to the pin's side. For example,
                    // on a Left pin it shifts left by half its width plus 5.
                    r.Width = (int)sizeText.Width + 2;
                    r.Height = (int)sizeText.Height + 2;

                    if (pin.Side == Pin.Sides.Left)
                        r.Offset(-r.Width / 2 - 5, r.Height / 2 - (int)sizeText.Height / 2);
                    else if (pin.Side == Pin.Sides.Right)
                        r.Offset(r.Width / 2 + 5, r.Height / 2 - (int)sizeText.Height / 2);
                    else if (pin.Side == Pin.Sides.Top)
                        r.Offset(r.Width / 2 - 1, -r.Height / 2 - 4);
                    else if (pin.Side == Pin.Sides.Bottom)
                        r.Offset(r.Width / 2 - 1, r.Height / 2 + 4);

                    // A debug-selected pin is drawn inverted, with white text on dark green and a
                    // border twice as wide. Other pins get black text on white.
                    if (pin.DebugSelected == true)
                    {
                        blockBrush.Color = System.Drawing.Color.DarkGreen;
                    }
                    else
                    {
                        blockBrush.Color = System.Drawing.Color.White;
                    }

                    gc.FillRectangle(blockBrush, r);

                    if (pin.DebugSelected == true)
                    {
                        blockBrush.Color = System.Drawing.Color.White;
                    }
                    else
                    {
                        blockBrush.Color = System.Drawing.Color.Black;
                    }
                    // The final label rectangle is stored on the pin as well as being used for
                    // drawing, so other code can find where the value was drawn.
                    pin.ValueToShowRect = r;
                    gc.DrawString(strValue, TableFont, blockBrush, pin.ValueToShowRect, strFormat);

                    if (pin.DebugSelected == true)
                    {
                        ContourBlock.Width = 2 / zoom;
                    }
                    else
                    {
                        ContourBlock.Width = 1 / zoom;
                    }

                    ContourBlock.Color = Pin.TypeColors[(int)pin.Type & 0xf];
                    // Array pins get the same hollow look as their stubs: a wide coloured frame
                    // with a thin white frame drawn over it.
                    if ((pin.Type & Pin.Types.ARRAY) == 0x00)
                        gc.DrawRectangle(ContourBlock, r);
                    else
                    {
                        ContourBlock.Width = 3 / zoom;
                        ContourBlock.Color = Pin.TypeColors[(int)pin.Type & 0xf];
                        gc.DrawRectangle(ContourBlock, r);
                        ContourBlock.Width = 1 / zoom;
                        ContourBlock.Color = System.Drawing.Color.White;
                        gc.DrawRectangle(ContourBlock, r);
                    }
                }
                else if ((drawRunGrid == true) && (pin.Hide == false) && (pin.Address != "") && (pin.Output))
                {
                    // Address text has the symbolic address on one line and the absolute address
                    // in hex on the next. Only pins whose Type is exactly 0 add the Bit value. For
                    // example, AbsoluteAddress 26 with Bit 3 prints "0x1A 3" on the second line.
                    string strValue = "";
                    if (pin.Type == 0)
                    {
                        strValue = String.Format("{0} \n\r0x{1:X} {2}", pin.Address, pin.AbsoluteAddress, pin.Bit);
                    }
                    else
                    {
                        strValue = String.Format("{0} \n\r0x{1:X}", pin.Address, pin.AbsoluteAddress);
                    }

                    sizeText = gc.MeasureString(strValue, PinFont);
                    Rectangle r = pin.Rectangle;
                    strFormat.Alignment = StringAlignment.Center;
                    strFormat.LineAlignment = StringAlignment.Center;
                    r.Width = (int)sizeText.Width + 2;
                    r.Height = (int)sizeText.Height + 2;

                    // Separate ifs are used here, but only one side can match a pin, so at most
                    // one offset is applied. Right pins move only a fixed 5 right and 4 up.
                    if (pin.Side == Pin.Sides.Left)
                        r.Offset(-r.Width / 2 - 5, -r.Height / 2 - 4);
                    if (pin.Side == Pin.Sides.Right)
                        r.Offset(5, -4);
                    if (pin.Side == Pin.Sides.Top)
                        r.Offset(r.Width / 2 - 5, -r.Height / 2 - 4);
                    if (pin.Side == Pin.Sides.Bottom)
                        r.Offset(r.Width / 2 - 5, r.Height / 2 + 4);

                    // The address box is a half-transparent white fill with text in the type
                    // colour at alpha 207 and a faint black frame, so the diagram under it stays
                    // partly visible.
                    blockBrush.Color = Color.FromArgb(127, Color.WhiteSmoke);
                    gc.FillRectangle(blockBrush, r);

                    blockBrush.Color = Color.FromArgb(207, Pin.TypeColors[(int)pin.Type & 0xf]);
                    gc.DrawString(strValue, PinFont, blockBrush, r, strFormat);

                    ContourBlock.Color = Color.FromArgb(95, Color.Black);
                    gc.DrawRectangle(ContourBlock, r);
                }
            }

            strFormat.Dispose();
            blockBrush.Dispose();
            ContourBlock.Dispose();
        }

        /// <summary>
        /// Finishes a deserialized block that holds a sub-diagram. Each inner block gets its
        /// Diagram set to the sub-diagram. Each one then completes its own nested blocks first, and
        /// only then links its pins, so pin IDs come from the diagram the pins actually belong to.
        /// </summary>
        public void CompleteClone()
        {
            // Deserialize inner (M)FB
            if (this.SubDiagram != null)
            {
                foreach (Block b in this.SubDiagram.Blocks)
                {
                    b.Diagram = this.SubDiagram;
                    b.CompleteClone();
                    b.LinkPins();
                }
            }
        }

        /// <summary>
        /// Makes an independent copy by writing this block to a MemoryStream with BinarySerializer
        /// and reading it back. The copy is then given the target diagram, its nested blocks are
        /// linked, and its pin IDs are cleared so it does not share IDs with the original.
        /// </summary>
        public object Clone(Diagram diagram)
        {
            MemoryStream memstream = new MemoryStream();
            BinarySerializer formatter = new BinarySerializer();
            formatter.Serialize(memstream, this);
            memstream.Position = 0;
            Block b = (Block)formatter.Deserialize(memstream);
            // The copy is attached to the diagram passed in, which may differ from this block's
            // diagram, for example when pasting into another diagram.
            b.Diagram = diagram;

            // This must run before ResetIDsPins. Nested blocks get IDs from their sub-diagrams
            // through LinkPins, while this block's own pins are cleared next for the caller to
            // link.
            b.CompleteClone();

            // Desenlazamos los pines
            b.ResetIDsPins();

            // Copiamos los truncamientos (sólo copia a 8 bits. Si el truncamiento era superior a 8 bits y se cambia de 8 bits a bits, se pierde el dato.
            for (int i = 0; i < b.Pins.Count; i++)
                ((Pin)b.Pins[i]).Trunc = ((Pin)Pins[i]).Trunc;

            memstream.Close();

            // The hook comes last, so an override sees a fully prepared copy.
            b.AfterDeserialize();

            return b;
        }

        /// <summary>
        /// Orders blocks by position, first by x and then by y, after both locations are snapped
        /// down to an ORDER_SIZE grid. Blocks in the same grid square are compared by their exact
        /// coordinates instead. Any object that is not a Block, including null, gives -1.
        /// </summary>
        public int CompareTo(object obj)
        {
            if (obj is Block)
            {
                Block other = (Block)obj;

                int selfx, selfy;
                // Snapping subtracts the remainder. For example, if ORDER_SIZE were 20, x = 47
                // would become 40. C#'s % keeps the sign of the left operand, so a negative
                // coordinate such as -7 becomes 0, rounding toward zero rather than down.
                selfx = this.Location.X - (this.Location.X % Drawable.ORDER_SIZE);
                selfy = this.Location.Y - (this.Location.Y % Drawable.ORDER_SIZE);
                int otherx, othery;
                otherx = other.Location.X - (other.Location.X % Drawable.ORDER_SIZE);
                othery = other.Location.Y - (other.Location.Y % Drawable.ORDER_SIZE);
                // Only blocks that fall in the same grid square reach the exact comparison. This
                // lets blocks that are slightly out of line still sort by grid position.
                if (selfx == otherx && selfy == othery)
                {

                    // The exact comparison follows the same rules as the snapped one: when x is
                    // equal, the smaller y comes first; otherwise the smaller x comes first,
                    // whatever y is.
                    selfx = this.Location.X;
                    selfy = this.Location.Y;
                    otherx = other.Location.X;
                    othery = other.Location.Y;
                    // comparar el exacto
                    if (selfx == otherx && selfy == othery)
                        return 0;
                    else if (selfx == otherx && selfy < othery)
                        return -1;
                    else if (selfx == otherx && selfy > othery)
                        return 1;
                    else if (selfy == othery && selfx < otherx)
                        return -1;
                    else if (selfy == othery && selfx > otherx)
                        return 1;
                    else if (selfx > otherx && selfy < othery)
                        return 1;
                    else if (selfx > otherx && selfy > othery)
                        return 1;
                    else if (selfx < otherx && selfy < othery)
                        return -1;
                    else if (selfx < otherx && selfy > othery)
                        return -1;
                    else
                        return 0;
                }
                else
                {
                    // Here the snapped squares differ. A larger snapped x gives 1 and a smaller
                    // one gives -1; when the snapped x values are equal, the snapped y decides.
                    if (selfx == otherx && selfy < othery)
                        return -1;
                    else if (selfx == otherx && selfy > othery)
                        return 1;
                    else if (selfy == othery && selfx < otherx)
                        return -1;
                    else if (selfy == othery && selfx > otherx)
                        return 1;
                    else if (selfx > otherx && selfy < othery)
                        return 1;
                    else if (selfx > otherx && selfy > othery)
                        return 1;
                    else if (selfx < otherx && selfy < othery)
                        return -1;
                    else if (selfx < otherx && selfy > othery)
                        return -1;
                    else
                        return 1;
                }
            }
            else
            {
                return -1;
            }
        }
    }
}
