using System.Drawing;

namespace MBUS_Param.GUI
{
	/// <summary>
	/// A view of the parameter program: action() builds its telegram from the controls and
	/// getImpl() hands that telegram out.
	/// </summary>
	public interface IXView
	{
		MBUS_Param.Logik.ITelegram getImpl();
		bool action();
		void Close();
		bool Visible { get; set; }
		Point Location { get; set; }
	}
}
