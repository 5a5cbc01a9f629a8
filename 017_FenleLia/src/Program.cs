namespace FenleLia
{
	using System;
	using System.Windows.Forms;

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
			// Runs the main dialog until it closes, which ends the application.
			Application.Run(new FrameworkManagerDlg());
		}
	}
}
