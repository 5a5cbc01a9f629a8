/*
 * Creates the user control and builds its contents by calling InitializeComponent.
 */
using System.Windows.Forms;

namespace FenleLia
{
    public partial class UserControlWebBrowser : UserControl
    {
        public UserControlWebBrowser()
        {
            InitializeComponent();
        }
    }
}
