// Stand-in for the DevExpress appearance settings (the real DevExpress library cannot be had here).
// Values take effect on the owning control while their Use... option is set.
using System.Drawing;
using System.Windows.Forms;

namespace DevExpress.Utils
{
    public class AppearanceObject
    {
        private readonly Control m_oOwner;
        private Color m_BackColor;
        private Color m_ForeColor;
        private Font m_oFont;

        internal AppearanceObject(Control oOwner)
        {
            m_oOwner = oOwner;
            Options = new AppearanceOptions(this);
            TextOptions = new TextOptions(this);
        }

        public AppearanceOptions Options { get; private set; }

        public TextOptions TextOptions { get; private set; }

        public Color BackColor
        {
            get { return m_BackColor; }
            set { m_BackColor = value; Apply(); }
        }

        public Color ForeColor
        {
            get { return m_ForeColor; }
            set { m_ForeColor = value; Apply(); }
        }

        public Font Font
        {
            get { return m_oFont; }
            set { m_oFont = value; Apply(); }
        }

        internal void Apply()
        {
            if (Options.UseBackColor && !m_BackColor.IsEmpty)
                m_oOwner.BackColor = m_BackColor;
            if (Options.UseForeColor && !m_ForeColor.IsEmpty)
                m_oOwner.ForeColor = m_ForeColor;
            if (Options.UseFont && m_oFont != null)
                m_oOwner.Font = m_oFont;
            Label oLabel = m_oOwner as Label;
            if (Options.UseTextOptions && oLabel != null && TextOptions.VAlignment != VertAlignment.Default)
                oLabel.TextAlign = TextOptions.VAlignment == VertAlignment.Top ? ContentAlignment.TopLeft
                    : TextOptions.VAlignment == VertAlignment.Center ? ContentAlignment.MiddleLeft : ContentAlignment.BottomLeft;
        }
    }

    public class AppearanceOptions
    {
        private readonly AppearanceObject m_oAppearance;
        private bool m_bUseBackColor;
        private bool m_bUseForeColor;
        private bool m_bUseFont;
        private bool m_bUseTextOptions;

        internal AppearanceOptions(AppearanceObject oAppearance)
        {
            m_oAppearance = oAppearance;
        }

        public bool UseBackColor
        {
            get { return m_bUseBackColor; }
            set { m_bUseBackColor = value; m_oAppearance.Apply(); }
        }

        public bool UseForeColor
        {
            get { return m_bUseForeColor; }
            set { m_bUseForeColor = value; m_oAppearance.Apply(); }
        }

        public bool UseFont
        {
            get { return m_bUseFont; }
            set { m_bUseFont = value; m_oAppearance.Apply(); }
        }

        public bool UseTextOptions
        {
            get { return m_bUseTextOptions; }
            set { m_bUseTextOptions = value; m_oAppearance.Apply(); }
        }
    }

    public class TextOptions
    {
        private readonly AppearanceObject m_oAppearance;
        private VertAlignment m_eVAlignment;

        internal TextOptions(AppearanceObject oAppearance)
        {
            m_oAppearance = oAppearance;
        }

        public VertAlignment VAlignment
        {
            get { return m_eVAlignment; }
            set { m_eVAlignment = value; m_oAppearance.Apply(); }
        }

        /// <summary>
        /// NoWrap keeps a SimpleButton's text on one line; the plain controls wrap their texts as they do.
        /// </summary>
        public WordWrap WordWrap { get; set; }
    }
}
