namespace FenleLia
{
	using System;
	using System.Windows.Forms;
	using FenleLia.Utilities;

    internal static class Program
    {
        /// <summary>
		/// The main entry point for the application.
		/// </summary>
		[STAThread]
		static void Main()
		{
			// Visual styles are turned on before any form is created so every control picks them
			// up.
			System.Windows.Forms.Application.EnableVisualStyles();
			Application.SetCompatibleTextRenderingDefault(false);
			// The licence key registered for the program is checked before the main window opens;
			// without a valid one the program shows why and ends.
			var license = new LicenseController();
			if (!IsLicenseValid(license))
			{
				MessageBox.Show(license.GetStatus(), FenleLia.Properties.Resources.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Stop);
				return;
			}
			// Runs the main dialog until it closes, which ends the application.
			Application.Run(new FrameworkManagerDlg { License = license });
		}

		/// <summary>
		/// Reads the encrypted key from the registry, then parses and validates it.
		/// </summary>
		static bool IsLicenseValid(LicenseController license)
		{
			try
			{
				license.ParseLiceseKey(LicenseController.Decrypt(new RegistryInterface().GetSetting("LicenseKey", (string)null)));
				return license.Validate();
			}
			catch (Exception ex)
			{
				license.Status = ex.Message;
				return false;
			}
		}
	}
}
