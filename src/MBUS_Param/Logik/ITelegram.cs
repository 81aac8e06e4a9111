namespace MBUS_Param.Logik
{
	/// <summary>
	/// A telegram built by a view. SData holds its data bytes, one char per byte.
	/// </summary>
	public interface ITelegram
	{
		string SData { get; set; }
	}
}
