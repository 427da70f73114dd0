using System;
using System.Resources;
using System.Windows.Forms;

namespace Calbevio.F5E_Analysis
{
	static class Program
	{
		/// <summary>
		/// The program's string resources, read by Parameter.ToDisplayString.
		/// </summary>
		public static ResourceManager resourceMgr = Properties.Resources.ResourceManager;

		/// <summary>
		/// Shows the About form as a splash until its progress bar fills, then runs the main
		/// window, which opens the files named on the command line once it is on screen.
		/// </summary>
		[STAThread]
		static void Main(string[] args)
		{
			Application.EnableVisualStyles();
			AboutForm splash = new AboutForm(null);
			splash.showPeriod = 2000;
			splash.ShowDialog();
			splash.Dispose();

			MainForm mainForm = new MainForm(args);
			mainForm.Shown += delegate { mainForm.CheckCommandLine(); };
			Application.Run(mainForm);
		}
	}
}
