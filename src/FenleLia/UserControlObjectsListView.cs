/*
 * Creates the control; InitializeComponent docks the inner list view and hooks Load, which relays
 * its add, edit and delete events.
 */
using System.Windows.Forms;

namespace FenleLia
{
    public partial class UserControlObjectsListView : UserControl
    {
        public UserControlObjectsListView()
        {
            InitializeComponent();
        }
    }
}
