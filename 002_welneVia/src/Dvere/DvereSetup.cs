namespace Dvere
{
    using System;
    using System.Windows.Forms;
    using Microsoft.Win32;

    /// <summary>
    /// Setup of the door labels: the texts written for left and right doors, kept per user in the
    /// registry where DescribeDoor reads them.
    /// </summary>
    public partial class DvereSetup : Form
    {
        /// <summary>
        /// Per-user registry key of the add-in, and the names of the two texts in it
        /// </summary>
        private const string KeyPath = "Software\\RaldeRio WelneVia";
        private const string LeftName = "Door_Left";
        private const string RightName = "Door_Right";

        public DvereSetup()
        {
            InitializeComponent();
            Text = WelneVia.Application.LocalizationManager.GetString("Dvere Setup", WelneVia.Application.currentCulture);
            ReadTexts(out string left, out string right);
            txtLeft.Text = left;
            txtRight.Text = right;
        }

        /// <summary>
        /// Reads the texts for left and right doors; "L" and "P" until the setup saves others.
        /// The key is created when missing.
        /// </summary>
        /// <param name="left">text for a left door</param>
        /// <param name="right">text for a right door</param>
        internal static void ReadTexts(out string left, out string right)
        {
            using (RegistryKey key = Registry.CurrentUser.CreateSubKey(KeyPath))
            {
                left = key.GetValue(LeftName, "L").ToString();
                right = key.GetValue(RightName, "P").ToString();
            }
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            RegistryKey key = Registry.CurrentUser.CreateSubKey(KeyPath);
            key.SetValue(LeftName, txtLeft.Text);
            key.SetValue(RightName, txtRight.Text);
            Close();
        }
    }
}
