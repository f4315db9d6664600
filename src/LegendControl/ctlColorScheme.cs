/*
 * Lets a user pick a colour scheme type from a combo box and up to three colours from buttons, and
 * turns that choice into a cColorGradient. Colours live in the buttons' BackColor and the low, mid
 * and high values live in fields. The colorScheme getter builds a gradient from whatever the
 * controls hold, and its setter writes a gradient back into them. The combo is filled by Load or
 * by whichever colorScheme accessor runs first. Each index change or accepted colour pick raises
 * schemeChanged, so listeners can re-read colorScheme.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

using libColor;


namespace LegendControl
{
    public partial class ctlColorScheme : System.Windows.Forms.UserControl
    {
        private ComboBox cmbSchemeType;
        private Button btnLowColor;
        private Button btnMidColor;
        private Button btnHighColor;
        /// <summary>
        /// These three break values feed the gradient; the setters store them as given, enforce no
        /// low ≤ mid ≤ high order and raise no event.
        /// </summary>
        private double pLowVal = 000; //default value
        private double pMidVal = 050; //default value
        private double pHighVal = 100; //default value
        /// <summary>
        /// Passed as the argument to every schemeChanged handler; it stays null unless a caller
        /// assigns it.
        /// </summary>
        public EventArgs e = null;

        public ctlColorScheme()
        {
            InitializeComponent();
        }

        public double lowValue
        {
            get { return pLowVal; }
            set { pLowVal = value; }
        }
        public double highValue
        {
            get { return pHighVal; }
            set { pHighVal = value; }
        }
        public double midValue
        {
            get { return pMidVal; }
            set { pMidVal = value; }
        }
        /// <summary>
        /// Colours are held only as button BackColor, so each button shows its colour; setting
        /// these properties raises no schemeChanged.
        /// </summary>
        public Color lowColor
        {
            get { return btnLowColor.BackColor; }
            set { btnLowColor.BackColor = value; }
        }
        public Color midColor
        {
            get { return btnMidColor.BackColor; }
            set { btnMidColor.BackColor = value; }
        }
        public Color highColor
        {
            get { return btnHighColor.BackColor; }
            set { btnHighColor.BackColor = value; }
        }

        public cColorGradient colorScheme
        {
            get
            {
                // The getter can run before Load has filled the combo, in which case diverging
                // becomes the default.
                if (cmbSchemeType.Items.Count == 0)
                {
                    setSchemeTypeComboOptions();
                    cmbSchemeType.SelectedIndex = (int)cColorGradient.eGradientType.diverging;
                }
                // Only the branch matching the selected type fills the gradient: sequential
                // ignores the mid value and colour, and single colour uses only midColor.
                cColorGradient gradient = new cColorGradient();
                string schemeTypeStr = cmbSchemeType.SelectedItem.ToString();

                if (schemeTypeStr == cColorGradient.eGradientType.singleColor.ToString())
                {
                    gradient.setSingleColor(midColor);
                }
                if (schemeTypeStr == cColorGradient.eGradientType.sequential.ToString())
                {

                    gradient.setSequential(pLowVal, pHighVal, lowColor, highColor);
                }
                if (schemeTypeStr == cColorGradient.eGradientType.diverging.ToString())
                {
                    gradient.setDiverging(
                        pLowVal, pMidVal, pHighVal,
                        lowColor, midColor, highColor
                        );
                }

                return gradient;
            }
            set
            {
                // Colours and values are set before the index because an index change raises
                // schemeChanged, and listeners then read the new values. Setting the same scheme
                // type again raises no event. Before Load the combo is filled here, and Load keeps
                // the type chosen.
                if (cmbSchemeType.Items.Count == 0) { setSchemeTypeComboOptions(); }
                lowColor = value.lowColor;
                midColor = value.midColor;
                highColor = value.highColor;
                lowValue = value.lowValue;
                midValue = value.midValue;
                highValue = value.highValue;
                string myScheme = value.schemeType.ToString();
                // FindString returns the first item that begins with the name; none of the three
                // names is a prefix of another, so this picks the exact type.
                cmbSchemeType.SelectedIndex = cmbSchemeType.FindString(myScheme);
            }
        }

        public delegate void schemeChangeHandler(ctlColorScheme CS, EventArgs e);
        public event schemeChangeHandler schemeChanged = null;

        /// <summary>
        /// Public so outside code can also notify listeners; the null check skips the call when
        /// nobody has subscribed.
        /// </summary>
        public void handleSchemeChange()
        {
            if (schemeChanged != null)
            {
                schemeChanged(this, e);
            }
        }

        private void ctlColorScheme_Load(object sender, EventArgs e)
        {
            // Fills only if a colorScheme accessor has not already done so, because refilling
            // would reset the selection to diverging.
            if (cmbSchemeType.Items.Count == 0) { setSchemeTypeComboOptions(); }
        }

        /// <summary>
        /// Item order must stay single, sequential, diverging, the order of eGradientType, because
        /// an item's index is taken as its type's value here and in colorScheme.
        /// </summary>
        private void setSchemeTypeComboOptions()
        {
            cmbSchemeType.Items.Clear();
            cmbSchemeType.Items.Add(cColorGradient.eGradientType.singleColor.ToString());
            cmbSchemeType.Items.Add(cColorGradient.eGradientType.sequential.ToString());
            cmbSchemeType.Items.Add(cColorGradient.eGradientType.diverging.ToString());
            // After Clear the index is -1, so selecting diverging runs SelectedIndexChanged and
            // raises schemeChanged while the combo is being filled.
            cmbSchemeType.SelectedIndex = (int)cColorGradient.eGradientType.diverging;
        }


        private Color getUserColor()
        {
            // The using block disposes the dialog on both return paths; Color.Empty is the cancel
            // marker the click handlers test for.
            using (ColorDialog dlog = new ColorDialog())
            {
                DialogResult result = dlog.ShowDialog();

                if (result == DialogResult.OK)
                {
                    return dlog.Color;
                }
                else
                {
                    return Color.Empty;
                }
            }
        }

        private void btnLowColor_Click(object sender, EventArgs e)
        {
            Color newColor = getUserColor();
            // A cancelled dialog gives Color.Empty, so cancelling leaves the colour as it was and
            // raises no event.
            if (newColor != Color.Empty)
            {
                btnLowColor.BackColor = newColor;
                handleSchemeChange();
            }
        }

        private void btnMidColor_Click(object sender, EventArgs e)
        {
            Color newColor = getUserColor();
            if (newColor != Color.Empty)
            {
                btnMidColor.BackColor = newColor;
                handleSchemeChange();
            }
        }

        private void btnHighColor_Click(object sender, EventArgs e)
        {
            Color newColor = getUserColor();
            if (newColor != Color.Empty)
            {
                btnHighColor.BackColor = newColor;
                handleSchemeChange();
            }
        }

        /// <summary>
        /// Shows only the buttons the chosen type uses: mid alone for single colour, low and high
        /// with their labels for sequential, and all three for diverging; schemeChanged follows the
        /// visibility update.
        /// </summary>
        private void cmbSchemeType_SelectedIndexChanged(object sender, EventArgs e)
        {
            string schemeTypeStr = cmbSchemeType.SelectedItem.ToString();
            if (schemeTypeStr == cColorGradient.eGradientType.singleColor.ToString())
            {
                lblLow.Visible = false;
                lblHigh.Visible = false;
                btnLowColor.Visible = false;
                btnMidColor.Visible = true;
                btnHighColor.Visible = false;
            }
            if (schemeTypeStr == cColorGradient.eGradientType.sequential.ToString())
            {
                lblLow.Visible = true;
                lblHigh.Visible = true;
                btnLowColor.Visible = true;
                btnMidColor.Visible = false;
                btnHighColor.Visible = true;
            }
            if (schemeTypeStr == cColorGradient.eGradientType.diverging.ToString())
            {
                lblLow.Visible = true;
                lblHigh.Visible = true;
                btnLowColor.Visible = true;
                btnMidColor.Visible = true;
                btnHighColor.Visible = true;
            }

            handleSchemeChange();
        }
    }
}
