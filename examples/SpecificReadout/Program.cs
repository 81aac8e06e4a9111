// Example: shows the specific-readout dialog as a host program does. Done (or Enter) builds the
// selection with action(), prints its six bytes in hex and closes the dialog, which saves the ticks.
using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using MBUS_Param.GUI;

static class Program
{
	[STAThread]
	static void Main()
	{
		IXView view = new XSetSpecificReadOut();
		Form host = new Form { Text = "Specific readout", ClientSize = new Size(120, 50) };
		Button done = new Button { Text = "Done", Location = new Point(20, 12) };
		host.Controls.Add(done);
		host.AcceptButton = done;
		done.Click += delegate
		{
			view.action();
			Console.WriteLine(string.Join(" ", view.getImpl().SData.Select(c => ((int)c).ToString("X2"))));
			view.Close();
			host.Close();
		};
		host.Shown += delegate
		{
			view.Location = new Point(host.Right, host.Top);
			view.Visible = true;
		};
		Application.Run(host);
	}
}
