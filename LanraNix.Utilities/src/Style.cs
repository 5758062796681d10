using System.Drawing;
using System.Windows.Forms;

namespace LanraNix.Utilities.View.WinForms
{
    /// <summary>
    /// The program's colour scheme for its windows and panels.
    /// </summary>
    public static class Style
    {
        public static readonly Color FormBackColor = Color.FromArgb(235, 241, 250);
        public static readonly Color ButtonBackColor = Color.FromArgb(214, 227, 245);

        /// <summary>Gives a window or user control the program's background colour.</summary>
        public static void ChangeFormColors(Control form)
        {
            form.BackColor = FormBackColor;
            form.ForeColor = Color.Black;
        }

        /// <summary>
        /// Colours the buttons of a window, at any depth; labels and panels take the background of
        /// their container, input boxes keep their own colours.
        /// </summary>
        public static void ChangeControlColors(Control parent)
        {
            foreach (Control control in parent.Controls)
            {
                if (control is Button button)
                {
                    button.BackColor = ButtonBackColor;
                    button.UseVisualStyleBackColor = false;
                }
                ChangeControlColors(control);
            }
        }
    }
}
