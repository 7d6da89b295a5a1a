/*
 * Each test builds a fresh TestFrame inside Gui.Run, whose Load creates the panels through
 * SetInitialLayout, then checks the result against DockFrame.baseFrame's free middle rectangle and
 * the panels' shared blocks and tab strips before closing the frame.
 */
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
		public void SetInitialLayoutDocksOnEachSideAndTabsWithTheReference()
		{
			Gui.Run(Gui.NewDir(), () =>
			{
				TestFrame f = Gui.Start<TestFrame>();
				Rectangle free = DockFrame.baseFrame.m_rcLeftOver;
				// Each docked panel stops one slider width (SLIDER_WND_HW) outside the free
				// middle, so its edge plus the slider meets m_rcLeftOver exactly.
				Assert.Equal(free.Left - Window32AndCst.SLIDER_WND_HW, f.Debug.Right);
				Assert.Equal(free.Top - Window32AndCst.SLIDER_WND_HW, f.Output.Bottom);
				Assert.Equal(free.Right + Window32AndCst.SLIDER_WND_HW, f.Watch.Left);
				Assert.Equal(free.Bottom + Window32AndCst.SLIDER_WND_HW, f.Tasks.Top);
				// 120 is the InitDockHW that TestFrame.Panel gives every panel.
				Assert.Equal(120, f.Debug.Width);
				Assert.Equal(120, f.Output.Height);
				Assert.Same(f.Browser.m_pCurBlock, f.Tasks.m_pCurBlock);
				Assert.Equal(2, f.Tasks.m_pCurBlock.pdragtab.m_Tabs.GetCount());
				Assert.True(f.Tasks.Visible && !f.Browser.Visible);
				Assert.Equal(DockFloat.Floating, f.Notes.DockFloatStyle);
				// (300, 200) are the InitFloatLeft and InitFloatTop that TestFrame.Panel sets for
				// Notes.
				Assert.Equal(new Point(300, 200), f.Notes.TopLevelControl.Location);
				f.Close();
			});
		}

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
				// The string records the order: each panel is hidden before it is shown, and Notes
				// before Tasks.
				Assert.Equal("-Notes+Notes-Tasks+Tasks", events);
				f.Close();
			});
		}

		[Fact]
		public void ATabTakenOutBeforeTheShownOneLeavesItShown()
		{
			Gui.Run(Gui.NewDir(), () =>
			{
				TestFrame f = Gui.Start<TestFrame>();
				// Dropped on Tasks' caption, Notes joins the Browser and Tasks strip as its third
				// tab and becomes the shown one.
				Gui.Drag(f.Notes.m_DragLabel, new Point(20, 5), f.Tasks.m_DragLabel.PointToScreen(new Point(30, 5)));
				CDragTab strip = f.Tasks.m_pCurBlock.pdragtab;
				Assert.Equal(3, strip.m_Tabs.GetCount());
				// Browser comes before the shown Notes in the strip, so removing it must not
				// change which tab is shown.
				f.Browser.ClearLayout();
				Assert.Equal(2, strip.m_Tabs.GetCount());
				Assert.True(f.Notes.Visible && !f.Tasks.Visible);
				Assert.Same(f.Notes, f.Notes.m_pCurBlock.pfloatdockbar);
				f.Close();
			});
		}

		[Fact]
		public void AShortFrameSqueezesTopAndBottomPanelsAroundTheFreeMiddle()
		{
			Gui.Run(Gui.NewDir(), () =>
			{
				TestFrame f = Gui.Start<TestFrame>();
				// At 250 high, the two 120-high panels, the sliders, menu and tool bar no longer
				// fit, yet their edges must still meet the free middle after layout runs.
				f.Height = 250;
				Gui.Pump();
				Rectangle free = DockFrame.baseFrame.m_rcLeftOver;
				Assert.Equal(free.Top - Window32AndCst.SLIDER_WND_HW, f.Output.Bottom);
				Assert.Equal(free.Bottom + Window32AndCst.SLIDER_WND_HW, f.Tasks.Top);
				f.Close();
			});
		}
	}
}
