using System;
using System.IO;
using System.Linq;
using MBUS_Param.GUI;
using Xunit;

// The specific-readout dialog as a host program uses it, in a new working directory
public class XSetSpecificReadOutTests : IDisposable
{
	private readonly string folder = Path.Combine(Path.GetTempPath(), "readout-test-" + Guid.NewGuid().ToString("N"));

	public XSetSpecificReadOutTests()
	{
		Directory.CreateDirectory(folder);
		Environment.CurrentDirectory = folder;
	}

	public void Dispose()
	{
		Directory.Delete(folder, true);
	}

	// specificReadout.dav with the ticks given by their line
	private static string[] Ticks(params int[] ticked)
	{
		return Enumerable.Range(0, 62).Select(i => ticked.Contains(i).ToString()).ToArray();
	}

	private static string Bytes(IXView view)
	{
		return string.Join(" ", view.getImpl().SData.Select(c => ((int)c).ToString("X2")));
	}

	[Theory]
	// Status byte, blind import T1 L1, current L1: no active import, so block 1 carries blind import
	[InlineData(new[] { 42, 17, 51 }, "06 01 00 00 00 01")]
	// Parameter set, active import T1 L1, active export T1 total, blind import T2 L2: blind import goes to block 3
	[InlineData(new[] { 0, 1, 12, 22 }, "21 01 08 20 00 00")]
	// Present reactive power L1 unticks apparent power L1, so block 3 holds present power
	[InlineData(new[] { 37, 43 }, "04 00 00 10 00 00")]
	// Active export T1 L1, blind export T1 L1 and apparent power L1: blind export keeps block 3,
	// so apparent power is unticked
	[InlineData(new[] { 9, 25, 43 }, "44 00 01 01 00 00")]
	public void ActionBuildsTheSelectionFromTheSavedTicks(int[] ticked, string bytes)
	{
		File.WriteAllLines("specificReadout.dav", Ticks(ticked));
		IXView view = new XSetSpecificReadOut();
		Assert.True(view.action());
		Assert.Equal(bytes, Bytes(view));
		view.Close();
	}

	[Fact]
	public void ClosingSavesTheTicks()
	{
		File.WriteAllLines("specificReadout.dav", Ticks(0, 1, 12, 22));
		IXView view = new XSetSpecificReadOut();
		File.Delete("specificReadout.dav");
		view.Close();
		Assert.Equal(Ticks(0, 1, 12, 22), File.ReadAllLines("specificReadout.dav"));
	}
}
