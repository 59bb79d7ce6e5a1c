/*
 * Lets the user view and change the boolean state behind a SwitchImage icon whose IsOn property is
 * bound through an SEBooleanBinding. Init creates the shared DialogBase and reads the binding.
 * BeginUpdate creates an OPC group for that one item, OnCreateGroupCompleted looks the item up and
 * requests a refresh, and OnDataChanged copies its value into the checkbox. In edit mode the
 * checkbox is enabled, and BeginWrite sends its state through DialogBase.ContinueWrite with the
 * same inversion as the display.
 */
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Ink;
using System.Windows.Media.Animation;
using SelriVo.Runtime;
using SelriVo.Runtime.Controls;
using System.Windows.Data;

namespace SelriVo.Icons.Dialogs
{
    public partial class DigitalDialog : Window, IDialogBase
    {
        private DialogBase m_parentclass;
        private SwitchImage m_icon;
        private string m_tagGroup;
        private OPCItem m_item;
        private SEBooleanBinding m_binding;

        /// <summary>
        /// Exclusive or of the icon's InverseMode and the binding's Inverse: true/false or
        /// false/true inverts, true/true cancels out, and without a binding or icon nothing is
        /// inverted.
        /// </summary>
        public bool IsInverse
        {
            get
            {
                if (m_binding != null && m_icon != null)
                {
                    if (this.m_icon.InverseMode && m_binding.Inverse)
                        return false;
                    else
                        return (this.m_icon.InverseMode || m_binding.Inverse);
                }
                else
                    return false;
            }
        }

        private void Init()
        {
            DialogButton btnmodify = null;
            // Read-only icons pass null to DialogBase, so the Modify button stays collapsed and is
            // never wired.
            this.btnModify.Visibility = Visibility.Collapsed;

            if (!m_icon.IsReadOnly)
                btnmodify = btnModify;

            m_parentclass = new DialogBase(this, this.m_icon, btnmodify, this.btnConfirm, this.btnCancel, this.btnExit);

            this.lblValue.Text = Strings.STRING_STATE;
            this.lblOff.Text = this.m_icon.OffString;
            this.lblOn.Text = this.m_icon.OnString;

            BindingExpression exp = this.m_icon.GetBindingExpression(SwitchImage.IsOnProperty);
            // Without an SEBooleanBinding on IsOn, m_binding stays null and BeginUpdate creates no
            // group.
            if (exp != null && exp.ParentBinding is SEBooleanBinding)
                m_binding = exp.ParentBinding as SEBooleanBinding;

            this.BeginUpdate();
        }

        private void BeginUpdate()
        {
            if (m_binding != null)
            {
                m_tagGroup = "Group_" + this.m_binding.ItemID;
                this.m_parentclass.CurrentOPCGroup = new OPCGroup();
                m_parentclass.CurrentOPCGroup.UpdateRate = 1000;

                List<OPCItem> itemstocreate = new List<OPCItem>();
                OPCItem item = new OPCItem(this.m_binding.ItemID);
                item.RequestedDataType = OPCItem.ConvertTypeFromString(this.m_binding.RequestedDataType);
                itemstocreate.Add(item);

                // Handlers are attached and the item added before Create, so the completion and
                // the first data are not missed.
                this.m_parentclass.CurrentOPCGroup.DataChanged += new OPCGroup.DataChangedDelegate(this.OnDataChanged);
                m_parentclass.CurrentOPCGroup.CreateGroupCompleted += new OPCGroup.CreateGroupCompletedDelegate(this.OnCreateGroupCompleted);

                this.m_parentclass.CurrentOPCGroup.AddItems(itemstocreate);
                this.m_parentclass.CurrentOPCGroup.Create("");
            }
        }

        private void OnCreateGroupCompleted(object sender, OPCGroup.CreateGroupCompletedEventArgs e)
        {
            // One-shot handler; on success the item is fetched by the binding's ItemID, and a
            // refresh requests its initial value.
            m_parentclass.CurrentOPCGroup.CreateGroupCompleted -= this.OnCreateGroupCompleted;

            if (e.Group.GroupCreated)
            {
                this.m_item = e.Group.GetItem(this.m_binding.ItemID);
                e.Group.Refresh("", true);
            }
            else
                m_parentclass.ShowComError();
        }

        public void OnDataChanged(object sender, OPCGroup.DataChangedEventArgs e)
        {
            // Keeps incoming data from overwriting the checkbox while the user edits it.
            if (m_parentclass.Modifymode)
                return;

            if (DialogBase.QualityIsUncertain(m_parentclass.CurrentOPCGroup.Items.ToArray()))
                this.m_parentclass.ProgressPanel.ProgressMessage = Strings.MESSAGE_READINGDATA;
            else
            {
                if (DialogBase.QualityIsGood(m_parentclass.CurrentOPCGroup.Items.ToArray()))
                {
                    this.stkValue.Visibility = Visibility.Visible;
                    if (m_item != null && m_item.ItemCreated && RuntimeHelper.QualityIsGood(m_item.Quality))
                    {
                        // The value is cast to bool, so the item's data must arrive as a boolean;
                        // with IsInverse, a stored true shows as unchecked.
                        if (this.IsInverse)
                        {
                            this.chkValue.IsChecked = !((bool)m_item.Value);
                        }
                        else
                            this.chkValue.IsChecked = ((bool)m_item.Value);
                    }
                }

                m_parentclass.ContinueDataChanged();
            }
        }

        public void SetToModifyMode(bool state)
        {
            this.chkValue.IsEnabled = state;
        }

        public void BeginWrite()
        {
            // Nothing here adds errors, so after clearing, ContinueWrite always goes on to the
            // write.
            m_parentclass.Errors.Clear();
            List<OPCItem> itemstowrite = new List<OPCItem>();
            List<object> values = new List<object>();

            // Example: with IsInverse true, a checked box writes false, undoing the display
            // inversion; an indeterminate box writes null either way.
            itemstowrite.Add(m_item);
            if (this.IsInverse)
                values.Add(!this.chkValue.IsChecked);
            else
                values.Add(this.chkValue.IsChecked);

            m_parentclass.ContinueWrite(itemstowrite, values);
        }

        /// <summary>
        /// Only the icon constructor calls Init, so this one leaves m_parentclass and m_icon null.
        /// </summary>
        public DigitalDialog()
        {
            this.InitializeComponent();
        }

        public DigitalDialog(SwitchImage icon)
        {
            this.m_icon = icon;
            // InitializeComponent must run before Init, which uses the named controls.
            this.InitializeComponent();
            this.Init();
        }
    }
}
