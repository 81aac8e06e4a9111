namespace MBUS_Param.Logik
{
	/// <summary>
	/// The specific-readout selection: six bytes, the protocol spec and data blocks 1 to 5.
	/// </summary>
	public class SetSpecifcReadOut : ITelegram
	{
		public string SData { get; set; }
	}
}
