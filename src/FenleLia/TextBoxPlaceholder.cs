using System.Drawing;
using System.Windows.Forms;

namespace FenleLia
{
    /// <summary>
    /// Shows a grey hint inside an empty text box. The hint goes when the box gets the focus and
    /// comes back when it is left empty. A box that already holds text keeps it.
    /// </summary>
    internal class TextBoxPlaceholder
    {
        private readonly TextBoxBase textBox;
        private readonly string placeholder;
        private readonly Color foreColor;
        private bool isShown;

        public TextBoxPlaceholder(TextBoxBase textBox, string placeholder)
        {
            this.textBox = textBox;
            this.placeholder = placeholder;
            this.foreColor = textBox.ForeColor;
            textBox.Enter += (sender, e) => Clear();
            textBox.Leave += (sender, e) => Initialize();
            Initialize();
        }

        /// <summary>
        /// Removes a shown hint, so the box holds only what the user typed.
        /// </summary>
        public void Clear()
        {
            if (isShown)
            {
                isShown = false;
                if (textBox.Text == placeholder)
                    textBox.Text = "";
                textBox.ForeColor = foreColor;
            }
        }

        /// <summary>
        /// Shows the hint again when the box is empty.
        /// </summary>
        public void Initialize()
        {
            if (!isShown && string.IsNullOrEmpty(textBox.Text))
            {
                isShown = true;
                textBox.Text = placeholder;
                textBox.ForeColor = SystemColors.GrayText;
            }
        }
    }
}
