/*
 * Shows the event log in a grid and lets the user narrow it by category. Init subscribes to the
 * engine's log-read event, localizes the captions and requests the log. A successful reply is
 * stored in m_eventlist, and the current combo box choice is reapplied over it. Category filtering
 * works only on the stored list and sends no new request.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Ink;
using System.Windows.Input;
using System.Windows.Media.Animation;
using System.ServiceModel;
using System.ServiceModel.Channels;
using SelriVo.Runtime.ScadaServices;
using SelriVo.Runtime.Converters;
using SelriVo;
using System.Collections.Generic;
using SelriVo.Windows.Printing;
using SelriVo.Windows;
using System.ComponentModel;

namespace SelriVo.Runtime.Controls
{
    public partial class UIEvents : UserControl
    {

        /// <summary>
        /// Pairs a category code with the caption shown in the filter combo box; the code -1 stands
        /// for no filtering.
        /// </summary>
        public class CategoryFilter
        {
            int m_category;
            public int Category
            {
                set { m_category = value; }
                get { return m_category; }
            }
            string m_description;
            public string Description
            {
                set { m_description = value; }
                get { return m_description; }
            }

            public CategoryFilter(int category, string description)
            {
                Category = category;
                Description = description; 
            }
        }
        List<UIEvents.CategoryFilter> m_categoryfilterlist = new List<UIEvents.CategoryFilter>();


         /// <summary>
         /// Holds the last list from a successful read. It is null until then, and while it is null
         /// the filter handler does nothing.
         /// </summary>
         List<EventLogEntryDescriptor> m_eventlist;


        public UIEvents()
        {
            InitializeComponent();
            Init();
        }

        public void Init()
        {
            // Subscribed before GetEventsLog below, so the reply reaches
            // UIEngine_EventsLogReadCompleted.
            RuntimeHelper.UIEngine.EventsLogReadCompleted += new UIEngine.EventsLogReadCompletedDelegate(UIEngine_EventsLogReadCompleted);
            
            cmbCategoryFilter.SelectionChanged += new SelectionChangedEventHandler(cmbCategoryFilter_SelectionChanged);

            // Only admins see the all-events checkbox. For everyone else it stays collapsed and
            // unchecked, so every request passes false.
            if (RuntimeHelper.UIEngine.CurrentUser.Level == UserSecurityCategories.Admin)
            {
                chkAllEvents.Visibility = Visibility.Visible;
                chkAllEvents.IsChecked = false;
            }
            else
            {
                chkAllEvents.Visibility = Visibility.Collapsed;
                chkAllEvents.IsChecked = false;   
            }

            chkAllEvents.Content = Strings.CAPTION_SHOWALLEVENTS;

            lblFilter.Text = Strings.CAPTION_EVENTFILTER;

            grid.Columns[0].Header = Strings.STRING_EVENTDATETIME;
            grid.Columns[1].Header = Strings.STRING_EVENTDESCRIPTION;
            grid.Columns[2].Header = Strings.STRING_EVENTCATEGORY;
            grid.Columns[3].Header = Strings.STRING_EVENTUSER;


            chkAllEvents.Checked +=new RoutedEventHandler(chkAllEvents_Checked);
            chkAllEvents.Unchecked += new RoutedEventHandler(chkAllEvents_Checked);
            
            // This request goes out before the filter list exists. Setting SelectedIndex below
            // runs the selection handler, which does nothing if no log has arrived yet.
            RuntimeHelper.UIEngine.GetEventsLog(chkAllEvents.IsChecked == true ? true : false);

            m_categoryfilterlist.Add(new CategoryFilter(-1, Strings.STRING_FILTERCATEGORY_NONE));   //none
            m_categoryfilterlist.Add(new CategoryFilter(0, Strings.STRING_FILTERCATEGORY_SYSTEM));  //system
            m_categoryfilterlist.Add(new CategoryFilter(1, Strings.STRING_FILTERCATEGORY_ALARMS));  //alarms
            m_categoryfilterlist.Add(new CategoryFilter(2, Strings.STRING_FILTERCATEGORY_LOGIN));
            m_categoryfilterlist.Add(new CategoryFilter(3, Strings.STRING_FILTERCATEGORY_CLIENT));   //client
            m_categoryfilterlist.Add(new CategoryFilter(100, Strings.STRING_FILTERCATEGORY_WRITE));
            m_categoryfilterlist.Add(new CategoryFilter(999, Strings.STRING_FILTERCATEGORY_SYSTEMCRITICAL));


            cmbCategoryFilter.ItemsSource = m_categoryfilterlist;
            cmbCategoryFilter.SelectedIndex = 0;

            this.MouseLeftButtonDown+=new MouseButtonEventHandler(EventsLogPage_MouseLeftButtonDown);
        }

        void chkAllEvents_Checked(object sender, RoutedEventArgs e)
        {
            // Handles both check and uncheck. Clearing the grid hides entries from the previous
            // mode while the new read is pending; m_eventlist keeps the old list until a reply
            // succeeds.
            grid.ItemsSource = null;
            grid.UpdateLayout();
            RuntimeHelper.UIEngine.GetEventsLog(chkAllEvents.IsChecked == true ? true : false);
        }
        
        void EventsLogPage_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            // Marks clicks as handled so they stop bubbling to the elements that contain this
            // control.
            e.Handled = true;
        }


        void cmbCategoryFilter_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {

            if (cmbCategoryFilter.SelectedItem != null && m_eventlist!=null)
            {
                int category = ((UIEvents.CategoryFilter)cmbCategoryFilter.SelectedItem).Category;
                
                // A negative code binds the full list. Otherwise a new list keeps only the
                // matching entries, leaving m_eventlist untouched. For example, code 100 keeps
                // just the entries whose Category is 100.
                if (category >= 0)
                {
                    List<EventLogEntryDescriptor> eventlist = new List<EventLogEntryDescriptor>();
                    foreach (EventLogEntryDescriptor entry in m_eventlist)
                    {
                        if (entry.Category == category)
                            eventlist.Add(entry);
                    }
                    grid.ItemsSource = eventlist; 
                }
                else
                    grid.ItemsSource = m_eventlist; 
            }
        }


        /// <summary>
        /// A failed read leaves both the grid and m_eventlist as they were. A successful read
        /// replaces the grid contents and reapplies the selected category filter.
        /// </summary>
        void UIEngine_EventsLogReadCompleted(object sender, UIEngine.EventsLogReadCompletedEventArgs e)
        {
            if (e.Result == true)
            {
                m_eventlist = e.Events;
                grid.ItemsSource = e.Events;
                // Null args work here because the handler reads only SelectedItem. This applies
                // the chosen category to the newly received list.
                cmbCategoryFilter_SelectionChanged(cmbCategoryFilter, null);
            }
        }
    }
}
