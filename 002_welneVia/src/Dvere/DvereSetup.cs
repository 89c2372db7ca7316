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
        public DvereSetup()
        {
            InitializeComponent();
            Text = WelneVia.Application.LocalizationManager.GetString("Dvere Setup", WelneVia.Application.currentCulture);
            RegistryKey key = Registry.CurrentUser.CreateSubKey("Software\\RaldeRio WelneVia");
            txtLeft.Text = key.GetValue("Door_Left", "L").ToString();
            txtRight.Text = key.GetValue("Door_Right", "P").ToString();
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            RegistryKey key = Registry.CurrentUser.CreateSubKey("Software\\RaldeRio WelneVia");
            key.SetValue("Door_Left", txtLeft.Text);
            key.SetValue("Door_Right", txtRight.Text);
            Close();
        }
    }
}
