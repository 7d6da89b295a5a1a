using System.Drawing;
using System.Windows.Forms;
using SOLVETOR.DockFloatNet;
using Xunit;

namespace DockFloatTests
{
	/// <summary>
	/// DockFloatControl's own surface where the demos do not reach it.
	/// </summary>
	public class PanelTests
	{
		[Fact]
		public void AHiddenFloatingOrTabbedPanelComesBackWhereItWas()
		{
			Gui.Run(Gui.NewDir(), () =>
			{
				TestFrame f = Gui.Start<TestFrame>();
				string events = "";
				f.Notes.Hidden += delegate { events += "-Notes"; };
				f.Notes.Shown += delegate { events += "+Notes"; };
				f.Tasks.Hidden += delegate { events += "-Tasks"; };
				f.Tasks.Shown += delegate { events += "+Tasks"; };
				Form frame = (Form)f.Notes.TopLevelControl;
				Rectangle floating = frame.Bounds;
				f.Notes.Visible = false;
				Assert.False(frame.Visible);
				f.Notes.Visible = true;
				Assert.Equal(floating, f.Notes.TopLevelControl.Bounds);
				Assert.True(f.Notes.TopLevelControl.Visible);

				CDragTab strip = f.Tasks.m_pCurBlock.pdragtab;
				Rectangle tabbed = f.Tasks.Bounds;
				f.Tasks.Visible = false;
				Assert.False(strip.InTabs(f.Tasks));
				Assert.True(f.Browser.Visible);
				f.Tasks.Visible = true;
				Assert.Same(strip, f.Tasks.m_pCurBlock.pdragtab);
				Assert.Equal(2, strip.m_Tabs.GetCount());
				Assert.True(f.Tasks.Visible && !f.Browser.Visible);
				Assert.Equal(tabbed, f.Tasks.Bounds);
				Assert.Equal("-Notes+Notes-Tasks+Tasks", events);
				f.Close();
			});
		}
	}
}
