using System;
using System.Windows.Forms;
using VTBase70;
using VTCore70;

namespace VisualTrader70
{
	/// <summary>
	/// Starts the program: the application core gets the program's folder and the command line,
	/// then runs the main window until the program ends.
	/// </summary>
	internal static class Program
	{
		[STAThread]
		private static void Main(string[] args)
		{
			IVTLaunch oCore = new CCoreLib();
			oCore.PreInit(Application.StartupPath, string.Join(" ", args));
			oCore.LaunchVT(new mdiMain());
		}
	}
}
