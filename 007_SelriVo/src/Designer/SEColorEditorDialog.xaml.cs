/*
 * Provides a color-choosing window: a fixed list of named preset colors beside a solid color
 * picker, with the linear and radial tabs hidden in solid-only mode. SelectedColor must be set
 * before the window loads, because Loaded reads its brush to preselect a matching preset. After
 * that, list selections and picker changes both update it, and the caller reads it once
 * DialogResult is true. The favorite colors are static on ColorPicker, so every dialog shares
 * them; OK writes a manually picked color into the next favorite slot in rotation.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Controls;
using System.Windows;
using System.ComponentModel;
using System.Windows.Media;

namespace SelriVo.Designer
{
    public class ColorItem
    {
        public Brush ColorBrush { get; set; }
        public string ColorName { get; set; }


        public ColorItem(Color? color, string name)            
        {
            // A null color gives a null brush; every preset below passes a color, so Loaded can
            // call ToString on each brush.
            if (color==null) ColorBrush = null;
            else ColorBrush = new SolidColorBrush((Color)color);
            ColorName = name;
        }
    }


    public partial class ColorEditorDialog : Window
    {
        private List<ColorItem> m_colors;
        private bool m_onlysolid;
        

        /// <summary>
        /// This constructor leaves m_onlysolid false, so all tabs stay visible.
        /// </summary>
        public ColorEditorDialog()
        {
            InitializeComponent();
            Loaded += new RoutedEventHandler(ColorEditorDialog_Loaded);
            btnOk.Click += new RoutedEventHandler(btnOk_Click);
            btnCancel.Click += new RoutedEventHandler(btnCancel_Click);
        }

        public ColorEditorDialog(bool onlysolid)
        {
            InitializeComponent();
            m_onlysolid = onlysolid;
            Loaded += new RoutedEventHandler(ColorEditorDialog_Loaded);
            btnOk.Click += new RoutedEventHandler(btnOk_Click);
            btnCancel.Click += new RoutedEventHandler(btnCancel_Click);
        }

        void ColorEditorDialog_Loaded(object sender, RoutedEventArgs e)
        {
            // The favorites are seeded only while the shared list is empty, so colors picked in
            // earlier dialogs persist; NextFavColors is the slot the next manual choice
            // overwrites.
            if (ColorPicker.FavColors.Count == 0)
            {
                ColorPicker.FavColors.Add(new Color() { A = 255, B = 255, R = 255, G = 255 });
                ColorPicker.FavColors.Add(new Color() { A = 255, B = 255, R = 255, G = 255 });
                ColorPicker.FavColors.Add(new Color() { A = 255, B = 255, R = 255, G = 255 });
                ColorPicker.FavColors.Add(new Color() { A = 255, B = 255, R = 255, G = 255 });
                ColorPicker.FavColors.Add(new Color() { A = 255, B = 255, R = 255, G = 255 });
                ColorPicker.NextFavColors = 0;
            }

            m_colors = new List<ColorItem>();
            m_colors.Add(new ColorItem(Colors.Transparent, DesignerIconResources.COLOR_TRANSPARENT));
            m_colors.Add(new ColorItem(Colors.White, DesignerIconResources.COLOR_WHITE));
            m_colors.Add(new ColorItem(Colors.Black, DesignerIconResources.COLOR_BLACK));
            m_colors.Add(new ColorItem(Colors.Red, DesignerIconResources.COLOR_RED));
            m_colors.Add(new ColorItem(Colors.Green, DesignerIconResources.COLOR_GREEN));
            m_colors.Add(new ColorItem(Color.FromArgb(255, 19, 255, 19), DesignerIconResources.COLOR_LIGHTGREEN));
            m_colors.Add(new ColorItem(Colors.Yellow, DesignerIconResources.COLOR_YELLOW));
            m_colors.Add(new ColorItem(Colors.Orange, DesignerIconResources.COLOR_ORANGE));
            m_colors.Add(new ColorItem(Colors.Blue, DesignerIconResources.COLOR_BLUE));
            m_colors.Add(new ColorItem(Color.FromArgb(255, 0, 0, 127), DesignerIconResources.COLOR_DARKBLUE));
            m_colors.Add(new ColorItem(Colors.Pink, DesignerIconResources.COLOR_PINK));
            m_colors.Add(new ColorItem(Color.FromArgb(255, 240, 240, 240), DesignerIconResources.COLOR_LIGHTGRAY));
            m_colors.Add(new ColorItem(Color.FromArgb(255, 192, 192, 192), DesignerIconResources.COLOR_GRAY));
            m_colors.Add(new ColorItem(Color.FromArgb(255, 127, 127, 127), DesignerIconResources.COLOR_DARKGRAY));
            m_colors.Add(new ColorItem(Colors.Purple, DesignerIconResources.COLOR_PURPLE));

            lstColors.ItemsSource = m_colors;
            if (m_onlysolid)
            {
                tabLinear.Visibility = Visibility.Collapsed;
                tabRadial.Visibility = Visibility.Collapsed;
            }
                      
            lstColors.SelectionChanged += new SelectionChangedEventHandler(lstColors_SelectionChanged);
            colSolidPicker.ColorChanged +=new ColorPicker.ColorChangedDelegate(colSolidPicker_ColorChanged);
            lstColors.SelectionChanged +=new SelectionChangedEventHandler(lstColors_SelectionChanged);
            
            int i = 0;
            foreach (ColorItem citem in m_colors)
            {
                // Brushes are compared by their string form, and the first matching preset wins.
                // Setting SelectedIndex raises SelectionChanged, which replaces SelectedColor with
                // that preset item; return then skips the fallback calls below.
                if (citem.ColorBrush.ToString() == SelectedColor.ColorBrush.ToString())
                {
                    lstColors.SelectedIndex = i;
                    colSolidPicker.FavColorsUpdate();
                    AlignColors();
                    return;
                }
                i++;
            }
            colSolidPicker.FavColorsUpdate();
            AlignColors();
        }

        void btnCancel_Click(object sender, RoutedEventArgs e)
        {
            DialogResult = false;
            Close();
        }

        void btnOk_Click(object sender, RoutedEventArgs e)
        {
            // INSERISCO COLORE NEI "PREFERITI", SE SCELTA MANUALE
            if (ColorPicker.ChoiceFav == false && ColorPicker.FavColors.Count > 0) 
            {
                // Favorites work as a ring: with five slots, a write to slot 4 makes NextFavColors
                // reach the count and wrap back to 0.
                ColorPicker.FavColors[ColorPicker.NextFavColors] = (this.SelectedColor.ColorBrush as SolidColorBrush).Color;
                ColorPicker.NextFavColors++;
                if (ColorPicker.NextFavColors == ColorPicker.FavColors.Count)
                    ColorPicker.NextFavColors = 0;
            }
            DialogResult = true;
            Close();
        }

        void colSolidPicker_ColorChanged(object sender, ColorPicker.ColorChangedEventArgs e)
        {
            // Each picker change replaces SelectedColor with a new item whose name is the color's
            // string form rather than a preset name.
            SelectedColor = new ColorItem(e.Color,e.Color.ToString());
        }

        public ColorItem SelectedColor { get; set; }

        
        //change edits values
        void AlignColors()
        {
            // Pushes the selected color into the solid picker so the picker's values match the
            // current choice.
            if (SelectedColor != null)
            {
                if (SelectedColor.ToString()!=Colors.Transparent.ToString())
                    colSolidPicker.AlignColor((SelectedColor.ColorBrush as SolidColorBrush).Color);
            }
        }

        //selection changed 
        void lstColors_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if (lstColors.SelectedItem != null)
            {
                // A null selection keeps the previous SelectedColor; AlignColors still runs either
                // way.
                SelectedColor = lstColors.SelectedItem as ColorItem;                            
            }
            AlignColors();                           
        }
    }
}
