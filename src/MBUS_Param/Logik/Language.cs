/*
 * Holds the English texts the views display and hands each one out by its numeric id through a
 * single static lookup.
 */
using System.Collections.Generic;

namespace MBUS_Param.Logik
{
	/// <summary>
	/// Texts of the views by id.
	/// </summary>
	public static class Language
	{
		/// <summary>
		/// The ids are not contiguous: 34 stands alone, and 174 is missing from the run 153 to 184,
		/// so callers must use only the keys listed here.
		/// </summary>
		private static readonly Dictionary<int, string> texts = new Dictionary<int, string>
		{
			{34, "The selection is longer than 240 bytes."},
			{153, "Energy and power"},
			{154, "Network values"},
			{155, "Parameter set identification"},
			{156, "Active energy import tariff 1"},
			{157, "Active energy import tariff 2"},
			{158, "Active energy export tariff 1"},
			{159, "Active energy export tariff 2"},
			{160, "Reactive energy import tariff 1"},
			{161, "Reactive energy import tariff 2"},
			{162, "Reactive energy export tariff 1"},
			{163, "Reactive energy export tariff 2"},
			{164, "Present active power"},
			{165, "Present reactive power"},
			{166, "Present tariff"},
			{167, "Status byte 4 (range overflow alarms)"},
			{168, "L1"},
			{169, "L2"},
			{170, "L3"},
			{171, "Total"},
			{172, "Active energy import total"},
			{173, "Reactive energy import total"},
			{175, "Present apparent power"},
			{176, "Present voltage"},
			{177, "Present current"},
			{178, "Present form factor"},
			{179, "Present network frequency"},
			{180, "Readout type:"},
			{181, "Three-phase, type 1"},
			{182, "Three-phase, type 2"},
			{183, "Single-phase, type 1"},
			{184, "Single-phase, type 2"},
		};

		public static string getText(int id)
		{
			// The dictionary indexer throws KeyNotFoundException for any id not in the table, for
			// example getText(174), so this never returns null.
			return texts[id];
		}
	}
}
