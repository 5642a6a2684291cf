using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace ToolAdministrator
{
    /// <summary>
    /// Round WinForms button of one tool slot, filled with the slot's colour.
    /// </summary>
    public class RoundButton : Button
    {
        private Color m_buttonColor = Color.White;

        public Color ButtonColor
        {
            get { return m_buttonColor; }
        }

        public void SetColors(Color buttonColor)
        {
            m_buttonColor = buttonColor;
            BackColor = buttonColor;
        }

        protected override void OnResize(System.EventArgs e)
        {
            base.OnResize(e);
            // Only the ellipse inside the bounds takes clicks and is drawn.
            GraphicsPath path = new GraphicsPath();
            path.AddEllipse(0, 0, Width, Height);
            Region = new Region(path);
        }
    }
}
