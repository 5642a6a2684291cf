/*
 * A WPF button keeps its border thickness, border colour and background colour in its own resource
 * dictionary, under the keys DynamicThickness, DynamicBorder and DynamicBackground. Both
 * constructors go through one setup method, which loads the component, fills those keys and hooks
 * the mouse enter and leave events. The colour properties and Set methods rewrite the same keys
 * and keep a cached brush for the getters. A tooltip object is held in a field and opened or
 * closed by the mouse handlers.
 */
using System;
using System.Windows.Controls;
using System.Windows;
using System.Windows.Media;
using System.Windows.Input;

namespace RoundButtonWPF
{
    public partial class RoundButtonWPF : Button
    {
        //sender controller ID
        private int m_iID;
        //sender controller tooltip
        private ToolTip m_Tooltip;
        /// <summary>
        /// Text last given through ToolTipContent, which also copies it into the tooltip's Content.
        /// </summary>
        private string m_TooltipString;

        // RoundButtonWPF border brush
        private SolidColorBrush m_borderBrush;
        // RoundButtonWPF background brush
        private SolidColorBrush m_backgroundBrush;


        public RoundButtonWPF()
        {
            // Defaults: thickness 10, border A=255 R=0 G=0 B=0 (opaque black), background
            // 255,255,255,255 (opaque white).
            setupRoundButtonWPF(10, 255, 0, 0, 0, 255, 255, 255, 255);
        }

        public RoundButtonWPF(int borderThickness,
                        byte borderColor_A, byte borderColor_R, byte borderColor_G, byte borderColor_B,
                        byte backgroundColor_A, byte backgroundColor_R, byte backgroundColor_G, byte backgroundColor_B)
        {
            setupRoundButtonWPF(borderThickness,
                        borderColor_A, borderColor_R, borderColor_G, borderColor_B,
                        backgroundColor_A, backgroundColor_R, backgroundColor_G, backgroundColor_B);
        }

        private void setupRoundButtonWPF(int borderThickness,
                            byte borderColor_A, byte borderColor_R, byte borderColor_G, byte borderColor_B,
                            byte backgroundColor_A, byte backgroundColor_R, byte backgroundColor_G, byte backgroundColor_B)
        {
            // Runs first so that a ToolTip assigned by the loaded component is already present for
            // the check below.
            InitializeComponent();

            // StrokeThickness is a double, so the resource holds one.
            this.Resources["DynamicThickness"] = (double)borderThickness;

            // Each byte goes into the colour channel of the same name, with no scaling.
            Color borderColor = new Color();
            borderColor.A = borderColor_A;
            borderColor.R = borderColor_R;
            borderColor.G = borderColor_G;
            borderColor.B = borderColor_B;
            this.Resources["DynamicBorder"] = new SolidColorBrush(borderColor);

            Color backgroundColor = new Color();
            backgroundColor.A = backgroundColor_A;
            backgroundColor.R = backgroundColor_R;
            backgroundColor.G = backgroundColor_G;
            backgroundColor.B = backgroundColor_B;
            this.Resources["DynamicBackground"] = backgroundColor;

            // Set Tool Tip
            if (this.ToolTip != null)
            {
                // Reuses an existing ToolTip object so its settings carry over; otherwise a new
                // empty one is made, and its null Content keeps the enter handler from opening it.
                m_Tooltip = (ToolTip)this.ToolTip;
            }
            else
            {
                m_Tooltip = new ToolTip();
            }
            // The handlers read m_Tooltip when the event fires, so a tooltip swapped in later
            // through the tooltip property is the one that opens.
            this.MouseEnter += RoundButtonWPF_MouseEnter;
            this.MouseLeave += RoundButtonWPF_MouseLeave;
        }

        public int ID
        {
            set
            {
                m_iID = value;
                // Shows the number as BtnID's text, so ID = 7 displays "7".
                BtnID.Text = Convert.ToString(m_iID);
            }
            get
            {
                return m_iID;
            }
        }

        /// <summary>
        /// Brush for the RoundButtonWPF’s border
        /// </summary>
        public SolidColorBrush borderBrush
        {
            set
            {
                // m_borderBrush stays null until this setter or SetBorderColor runs, because the
                // constructors write only the resource.
                m_borderBrush = value;
                this.Resources["DynamicBorder"] = m_borderBrush;
            }
            get
            {
                return m_borderBrush;
            }
        }

        /// <summary>
        /// Brush for the RoundButtonWPF’s background
        /// </summary>
        public SolidColorBrush BackgroundBrush
        {
            set
            {
                m_backgroundBrush = value;
                this.Resources["DynamicBackground"] = m_backgroundBrush;
            }
            get
            {
                return m_backgroundBrush;
            }
        }

        /// <summary>
        /// Tooltip for the RoundButtonWPF
        /// </summary>
        public ToolTip tooltip
        {
            set
            {
                m_Tooltip = value;
            }
            get
            {
                return m_Tooltip;
            }
        }

        /// <summary>
        /// string for the RoundButtonWPF tootip
        /// </summary>
        public string ToolTipContent
        {
            set
            {
                m_TooltipString = value;
                // Writes to whichever tooltip object m_Tooltip holds now; a null value makes the
                // enter handler skip opening it.
                m_Tooltip.Content = m_TooltipString;
            }
            get
            {
                return m_TooltipString;
            }
        }

        public void SetBorderColor(byte borderColor_A, byte borderColor_R, byte borderColor_G, byte borderColor_B)
        {
            Color borderColor = new Color();
            borderColor.A = borderColor_A;
            borderColor.R = borderColor_R;
            borderColor.G = borderColor_G;
            borderColor.B = borderColor_B;
            this.Resources["DynamicBorder"] = new SolidColorBrush(borderColor);
            // The resource and the field get separate brush instances of the same colour.
            m_borderBrush = new SolidColorBrush(borderColor);
        }

        public void SetBackgroundColor(byte backgroundColor_A, byte backgroundColor_R, byte backgroundColor_G, byte backgroundColor_B)
        {
            Color backgroundColor = new Color();
            backgroundColor.A = backgroundColor_A;
            backgroundColor.R = backgroundColor_R;
            backgroundColor.G = backgroundColor_G;
            backgroundColor.B = backgroundColor_B;
            this.Resources["DynamicBackground"] = backgroundColor;
            m_backgroundBrush = new SolidColorBrush(backgroundColor);
        }

        /// <summary>
        /// Opens the tooltip only when it has content.
        /// </summary>
        void RoundButtonWPF_MouseEnter(object sender, MouseEventArgs e)
        {
            if (m_Tooltip.Content != null)
            {
                m_Tooltip.IsOpen = true;
            }
        }

        void RoundButtonWPF_MouseLeave(object sender, MouseEventArgs e)
        {
            // Closes only if open, so leaving after an enter that opened nothing does nothing.
            if (m_Tooltip.IsOpen)
            {
                m_Tooltip.IsOpen = false;
            }
        }
    }
}
