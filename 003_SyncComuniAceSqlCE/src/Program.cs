using System;
using System.Windows.Forms;
namespace SyncComuniAceSqlCE
{
	static class Program
	{
		[STAThread]
		static void Main()
		{
			Application.EnableVisualStyles();
			Application.Run(new frmMain());
		}
	}
}
