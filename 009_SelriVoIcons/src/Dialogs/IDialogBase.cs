// What DialogBase asks of the icon dialog it serves.
using SelriVo.Runtime;

namespace SelriVo.Icons.Dialogs
{
    public interface IDialogBase
    {
        /// <summary>Enables or disables the dialog's input fields.</summary>
        void SetToModifyMode(bool state);

        /// <summary>Collects the edited values and hands them to DialogBase.ContinueWrite.</summary>
        void BeginWrite();

        void OnDataChanged(object sender, OPCGroup.DataChangedEventArgs e);
    }
}
