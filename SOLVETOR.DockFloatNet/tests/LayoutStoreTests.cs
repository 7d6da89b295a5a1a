/*
 * Each test runs the program two or more times through Gui.Run, each run in a fresh AppDomain
 * sharing one temporary directory. A saving run changes the layout by user actions and saves it,
 * and a later run loads it. Both write Describe's text to files in that directory, and the test
 * compares them. The store and its place travel as Gui.Arg, "store:place", which Start copies into
 * TestFrame's static settings before the frame is built. Tests run one at a time, because Gui.Run
 * sets the process-wide working directory for each run.
 */
using System;
using System.Drawing;
using System.IO;
using System.Text;
using System.Windows.Forms;
using Microsoft.Win32;
using SOLVETOR.DockFloatNet;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace DockFloatTests
{
	/// <summary>
	/// Saving a layout to each store and loading it in the next start of the program.
	/// </summary>
	public class LayoutStoreTests
	{
		/// <summary>
		/// Each panel's place as the user sees it: its side or float, shown or not, its tab strip,
		/// its pin strip, MDI child, and where it stands on screen.
		/// </summary>
		internal static string Describe(TestFrame f)
		{
			StringBuilder s = new StringBuilder(f.Bounds.ToString());
			foreach(DockFloatControl p in new DockFloatControl[] { f.Bar, f.Debug, f.Output, f.Watch, f.Browser, f.Tasks, f.Notes })
			{
				// A panel the frame did not create is null and leaves no line, so a skipped
				// panel's saved place can only show up again in a later run.
				if(p == null)
					continue;
				s.Append("\n" + p.Text + " " + p.DockFloatStyle + " shown=" + p.Visible + " floats=" + p.CanFloat + " " + p.CurrentType);
				if(p.m_pCurBlock != null && p.m_pCurBlock.pdragtab != null && p.m_pCurBlock.pdragtab.InTabs(p))
					s.Append(" tab of " + p.m_pCurBlock.pdragtab.m_Tabs.GetCount());
				// All four edges' pin sections are searched, and the edge index is written. An
				// edge without a section is null and is passed over.
				for(int i = 0; i < 4; i++)
				{
					CPinDOCKSECTION pins = DockFrame.baseFrame.m_ppPinSections[i];
					for(int j = 0; pins != null && j < pins.m_PinBarList.GetCount(); j++)
					{
						if(((CTabPosText)pins.m_PinBarList.m_ppPtr[j]).m_pBar == p)
							s.Append(" pinned on " + i);
					}
				}
				// A panel with a form of its own, such as the MDI child, is placed by that form's
				// bounds. A shown docked panel is placed by its client area on screen, and a
				// hidden docked panel gets no place.
				if(p.m_Form != null)
					s.Append(" " + p.m_Form.Bounds);
				else if(p.Visible)
					s.Append(" " + p.RectangleToScreen(p.ClientRectangle));
			}
			return s.ToString();
		}

		/// <summary>
		/// Arg names the store and the place in it, as "xml:layout.xml".
		/// </summary>
		private static TestFrame Start()
		{
			// ":" gives an empty store and place, which the missing-file test takes as the initial
			// layout.
			string[] arg = Gui.Arg.Split(':');
			TestFrame.Store = arg[0];
			TestFrame.Place = arg[1];
			return Gui.Start<TestFrame>();
		}

		/// <summary>
		/// Moves the frame and every kind of place a layout knows, by the user's means, and saves:
		/// Tasks dragged out of its strip floats in a tab in front of Notes.
		/// </summary>
		private static void SaveChangedLayout()
		{
			// The frame starts with no store named; the place is read from Arg only after the
			// frame exists, for the save at the end.
			TestFrame.Store = null;
			TestFrame f = Gui.Start<TestFrame>();
			TestFrame.Place = Gui.Arg.Split(':')[1];
			f.Bounds = new Rectangle(60, 50, 720, 520);
			Gui.Pump();
			f.Debug.PinStyle = PinType.Pin;
			MouseJobsTests.ClickPin(f.Debug);
			f.Output.CurrentType = ControlType.MdiThis;
			f.Output.m_Form.Bounds = new Rectangle(20, 30, 250, 200);
			f.Watch.CanFloat = false;
			f.Watch.Visible = false;
			CDragTab strip = f.Browser.m_pCurBlock.pdragtab;
			CTabPosText tab = (CTabPosText)strip.m_Tabs.m_ppPtr[1];
			// Drags the strip's second tab from its middle, 5 pixels down, onto Notes' drag label,
			// leaving Tasks and Notes in one tab of two.
			Gui.Drag(strip, new Point((tab.m_iBegin + tab.m_iEnd) / 2, 5), f.Notes.m_DragLabel.PointToScreen(new Point(40, 5)));
			Rectangle free = f.RectangleToScreen(DockFrame.baseFrame.m_rcLeftOver);
			// The bar is dropped centred across the frame's left-over area, 40 pixels above its
			// bottom.
			Gui.Drag(f.Bar.m_DragLabel, new Point(5, 5), new Point(free.Left + free.Width / 2, free.Bottom - 40));
			Control slider = ((DOCKSECTION)DockFrame.baseFrame.m_ppDockStacks[DockFloatControl.IDW_DOCKBAR_BOTTOM].m_DockSection.m_ppPtr[0]).m_pSliderWnd;
			// Pressed 2 pixels into the bottom stack's first slider and released 38 pixels above
			// its top, the slider moves 40 pixels up.
			Gui.Drag(slider, new Point(slider.Width / 2, 2), slider.PointToScreen(new Point(slider.Width / 2, -38)));
			f.Save(Gui.Arg.Split(':')[0]);
			// Describe runs after the save, so saved.txt records the layout as stored, in the
			// directory Gui.Run made current.
			File.WriteAllText("saved.txt", Describe(f));
			f.Close();
		}

		private static void LoadAndDescribe()
		{
			TestFrame f = Start();
			File.WriteAllText("loaded.txt", Describe(f));
			f.Close();
		}

		private static void RoundTrip(string arg)
		{
			string dir = Gui.NewDir();
			// The load runs in a new AppDomain, so it starts with none of the saving run's state;
			// only the store and the text files carry over.
			Gui.Run(dir, SaveChangedLayout, arg);
			Gui.Run(dir, LoadAndDescribe, arg);
			string saved = File.ReadAllText(Path.Combine(dir, "saved.txt"));
			// These checks prove each change took hold before the save, so the equality below
			// cannot pass on two unchanged layouts.
			Assert.Contains("Bar DOCK_TAB", saved);
			Assert.Contains("Debug AllowAll shown=False floats=True DockFloatControl pinned on 0", saved);
			Assert.Contains("Watch Dock_Right shown=False floats=False", saved);
			Assert.Contains("MdiThis {X=20,Y=30,Width=250,Height=200}", saved);
			Assert.Contains("Tasks DOCK_TAB shown=True floats=True DockFloatControl tab of 2", saved);
			Assert.Contains("Notes DOCK_TAB shown=False floats=True DockFloatControl tab of 2", saved);
			Assert.Contains(",Width=690,Height=160}", saved);
			Assert.Equal(saved, File.ReadAllText(Path.Combine(dir, "loaded.txt")));
		}

		[Fact]
		public void XmlFileRoundTrip()
		{
			RoundTrip("xml:layout.xml");
		}

		[Fact]
		public void PlainFileRoundTrip()
		{
			RoundTrip("file:layout.txt");
		}

		[Fact]
		public void RegistryRoundTrip()
		{
			string key = "DockFloatTests" + Guid.NewGuid().ToString("N");
			try
			{
				RoundTrip("registry:" + key);
			}
			finally
			{
				// The false argument makes a key that was never written no error.
				Registry.CurrentUser.DeleteSubKeyTree("Software\\" + key, false);
			}
		}

		[Fact]
		public void APanelNotCreatedKeepsItsSavedPlaceThroughTheNextSave()
		{
			string dir = Gui.NewDir(), arg = "registry:DockFloatTests" + Guid.NewGuid().ToString("N");
			try
			{
				Gui.Run(dir, SaveChangedLayout, arg);
				Gui.Run(dir, () =>
				{
					// Watch is not created in this run, yet the final load must match the first
					// save exactly, so Watch's stored place has to survive this run's save.
					TestFrame.Skip = "Watch";
					TestFrame f = Start();
					f.Save("registry");
					f.Close();
				}, arg);
				Gui.Run(dir, LoadAndDescribe, arg);
				Assert.Equal(File.ReadAllText(Path.Combine(dir, "saved.txt")), File.ReadAllText(Path.Combine(dir, "loaded.txt")));
			}
			finally
			{
				Registry.CurrentUser.DeleteSubKeyTree("Software\\" + arg.Split(':')[1], false);
			}
		}

		[Fact]
		public void AMissingFileLeavesTheInitialLayout()
		{
			string dir = Gui.NewDir();
			Gui.Run(dir, LoadAndDescribe, ":");
			string initial = File.ReadAllText(Path.Combine(dir, "loaded.txt"));
			Gui.Run(dir, LoadAndDescribe, "xml:missing.xml");
			Assert.Equal(initial, File.ReadAllText(Path.Combine(dir, "loaded.txt")));
			Gui.Run(dir, LoadAndDescribe, "file:missing.txt");
			Assert.Equal(initial, File.ReadAllText(Path.Combine(dir, "loaded.txt")));
			Gui.Run(dir, LoadAndDescribe, "registry:DockFloatTestsMissing");
			Assert.Equal(initial, File.ReadAllText(Path.Combine(dir, "loaded.txt")));
		}

		[Fact]
		public void ALayoutIsLoadedOnceUntilClearLayout()
		{
			string dir = Gui.NewDir();
			Gui.Run(dir, SaveChangedLayout, "xml:layout.xml");
			Gui.Run(dir, () =>
			{
				TestFrame f = Start();
				Assert.Equal(new Rectangle(60, 50, 720, 520), f.Bounds);
				f.Bounds = new Rectangle(100, 100, 600, 400);
				// A second load in the same run leaves the bounds the user set.
				f.LoadFrom("xml");
				Assert.Equal(new Rectangle(100, 100, 600, 400), f.Bounds);
				// After ClearLayout the same store loads again and brings back the saved bounds.
				f.ClearLayout();
				f.LoadFrom("xml");
				Assert.Equal(new Rectangle(60, 50, 720, 520), f.Bounds);
				f.Close();
			}, "xml:layout.xml");
		}
	}
}
