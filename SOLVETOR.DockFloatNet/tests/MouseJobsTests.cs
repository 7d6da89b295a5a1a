using System;
using System.Drawing;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using SOLVETOR.DockFloatNet;
using Xunit;

namespace DockFloatTests
{
	/// <summary>
	/// The library's own mouse and keyboard jobs, driven through the handlers of its captions, tab
	/// strips, sliders, pin strips, borders, tool bar handles and its key filter.
	/// </summary>
	public class MouseJobsTests
	{
		/// <summary>
		/// A point in the free middle of the frame, where no panel docks, on screen.
		/// </summary>
		private static Point Free(TestFrame f, int x, int y)
		{
			Rectangle free = f.RectangleToScreen(DockFrame.baseFrame.m_rcLeftOver);
			return new Point(free.Left + free.Width * x / 100, free.Top + free.Height * y / 100);
		}

		/// <summary>
		/// Lets the program run, for its timers, until done holds or three seconds pass.
		/// </summary>
		private static void Wait(Func<bool> done)
		{
			for(int i = 0; i < 60 && !done(); i++)
			{
				Thread.Sleep(50);
				Application.DoEvents();
			}
		}

		[Fact]
		public void CaptionDragFloatsAndDocksWhereThePanelMay()
		{
			Gui.Run(Gui.NewDir(), () =>
			{
				TestFrame f = Gui.Start<TestFrame>();
				int changes = 0;
				f.Debug.DockFloatStyleChanged += delegate { changes++; };
				Point drop = Free(f, 50, 50);
				Gui.Drag(f.Debug.m_DragLabel, new Point(20, 5), drop);
				Assert.Equal(DockFloat.Floating, f.Debug.DockFloatStyle);
				Assert.True(f.Debug.TopLevelControl != f && f.Debug.TopLevelControl.Bounds.Contains(drop));
				Assert.Equal(1, changes);

				// Pressed again where it was let go, the frame's caption takes it to an edge.
				Control caption = Gui.At(f.Debug.TopLevelControl, drop);
				Gui.Drag(caption, caption.PointToClient(drop), Free(f, 97, 50));
				Assert.Equal(DockFloat.Right, f.Debug.DockFloatStyle);
				Assert.Same(f, f.Debug.TopLevelControl);

				// An edge the panel may not dock to leaves it floating where it is let go.
				f.Debug.CanDockLeft = false;
				Gui.Drag(f.Debug.m_DragLabel, new Point(20, 5), Free(f, 2, 50));
				Assert.Equal(DockFloat.Floating, f.Debug.DockFloatStyle);
				// A panel that may not float stays docked.
				f.Watch.CanFloat = false;
				Rectangle watch = f.Watch.Bounds;
				Gui.Drag(f.Watch.m_DragLabel, new Point(20, 5), Free(f, 50, 50));
				Assert.Equal(DockFloat.Right, f.Watch.DockFloatStyle);
				Assert.Equal(watch, f.Watch.Bounds);
				f.Close();
			});
		}

		[Fact]
		public void CaptionDropMakesTabsThatClickAndDragOut()
		{
			Gui.Run(Gui.NewDir(), () =>
			{
				TestFrame f = Gui.Start<TestFrame>();
				Gui.Drag(f.Notes.m_DragLabel, new Point(20, 5), f.Debug.m_DragLabel.PointToScreen(new Point(30, 5)));
				CDragTab strip = f.Debug.m_pCurBlock.pdragtab;
				Assert.Same(strip, f.Notes.m_pCurBlock.pdragtab);
				Assert.Equal(2, strip.m_Tabs.GetCount());
				Assert.True(f.Notes.Visible && !f.Debug.Visible);
				Assert.Equal(DockFloat.Left, f.Notes.DockFloatStyle);

				CTabPosText debugTab = (CTabPosText)strip.m_Tabs.m_ppPtr[0];
				Gui.Mouse(strip, "OnMouseDown", (debugTab.m_iBegin + debugTab.m_iEnd) / 2, 5);
				Gui.Mouse(strip, "OnMouseUp", (debugTab.m_iBegin + debugTab.m_iEnd) / 2, 5);
				Assert.True(f.Debug.Visible && !f.Notes.Visible);

				CTabPosText notesTab = (CTabPosText)strip.m_Tabs.m_ppPtr[1];
				Point drop = Free(f, 50, 50);
				Gui.Drag(strip, new Point((notesTab.m_iBegin + notesTab.m_iEnd) / 2, 5), drop);
				Assert.Equal(DockFloat.Floating, f.Notes.DockFloatStyle);
				Assert.True(f.Notes.TopLevelControl.Bounds.Contains(drop));
				Assert.True(f.Debug.Visible);
				Assert.False(f.Debug.m_pCurBlock.pdragtab != null && f.Debug.m_pCurBlock.pdragtab.InTabs(f.Notes));
				f.Close();
			});
		}

		[Fact]
		public void DoubleClickOnACaptionFloatsAndDocksBack()
		{
			Gui.Run(Gui.NewDir(), () =>
			{
				TestFrame f = Gui.Start<TestFrame>();
				Rectangle docked = f.Debug.Bounds;
				Gui.Mouse(f.Debug.m_DragLabel, "OnMouseDown", 20, 5);
				Gui.Mouse(f.Debug.m_DragLabel, "OnMouseUp", 20, 5);
				Gui.Mouse(f.Debug.m_DragLabel, "OnDoubleClick", 20, 5);
				Assert.Equal(DockFloat.Floating, f.Debug.DockFloatStyle);
				Gui.Mouse(f.Debug.m_DragLabel, "OnMouseDown", 20, 5);
				Gui.Mouse(f.Debug.m_DragLabel, "OnMouseUp", 20, 5);
				Gui.Mouse(f.Debug.m_DragLabel, "OnDoubleClick", 20, 5);
				Assert.Equal(DockFloat.Left, f.Debug.DockFloatStyle);
				Assert.Equal(docked, f.Debug.Bounds);
				f.Close();
			});
		}

		/// <summary>
		/// Clicks the pin on a panel's caption.
		/// </summary>
		internal static void ClickPin(DockFloatControl panel)
		{
			Rectangle pin = panel.m_DragLabel.m_rcPin;
			Gui.Mouse(panel.m_DragLabel, "OnMouseDown", pin.X + 2, pin.Y + 2);
			Gui.Mouse(panel.m_DragLabel, "OnMouseUp", pin.X + 2, pin.Y + 2);
		}

		/// <summary>
		/// Rests the pointer on the first tab of a pin strip, as a user does to slide its panel out.
		/// </summary>
		private static void RestOnFirstTab(CPinDOCKSECTION strip)
		{
			CTabPosText tab = (CTabPosText)strip.m_PinBarList.m_ppPtr[0];
			Point onTab = new Point(strip.m_hWnd.Width / 2, (tab.m_iBegin + tab.m_iEnd) / 2);
			Cursor.Position = strip.m_hWnd.PointToScreen(onTab);
			Gui.Mouse(strip.m_hWnd, "OnMouseMove", onTab.X, onTab.Y);
		}

		[Fact]
		public void PinnedPanelSlidesOutOfItsStripAndBack()
		{
			Gui.Run(Gui.NewDir(), () =>
			{
				TestFrame f = Gui.Start<TestFrame>();
				Rectangle docked = f.Debug.Bounds;
				f.Debug.PinStyle = PinType.Pin;
				ClickPin(f.Debug);
				CPinDOCKSECTION strip = DockFrame.baseFrame.m_ppPinSections[DockFloatControl.IDW_DOCKBAR_LEFT];
				Assert.Equal(1, strip.m_PinBarList.GetCount());
				Assert.False(f.Debug.Visible);

				// Resting on the strip's tab slides the panel out.
				RestOnFirstTab(strip);
				Wait(() => DockFrame.baseFrame.m_pPinPopupFrame != null);
				Assert.NotNull(DockFrame.baseFrame.m_pPinPopupFrame);
				Assert.True(f.Debug.Visible);

				// Leaving it slides the panel back.
				Cursor.Position = Free(f, 60, 50);
				Wait(() => DockFrame.baseFrame.m_pPinPopupFrame == null);
				Assert.Null(DockFrame.baseFrame.m_pPinPopupFrame);
				Assert.False(f.Debug.Visible);

				// A panel on the right strip slides out as wide as it was docked, as on the left.
				int watchWidth = f.Watch.Width;
				f.Watch.PinStyle = PinType.Pin;
				ClickPin(f.Watch);
				CPinDOCKSECTION right = DockFrame.baseFrame.m_ppPinSections[DockFloatControl.IDW_DOCKBAR_RIGHT];
				RestOnFirstTab(right);
				Wait(() => f.Watch.Visible);
				Assert.Equal(watchWidth, f.Watch.Width);
				Assert.Equal(right.m_hWnd.RectangleToScreen(right.m_hWnd.ClientRectangle).Left, f.Watch.TopLevelControl.Bounds.Right);
				Cursor.Position = Free(f, 60, 50);
				Wait(() => DockFrame.baseFrame.m_pPinPopupFrame == null);

				// The pin on the slid-out panel docks it where it was.
				RestOnFirstTab(strip);
				Wait(() => f.Debug.Visible);
				ClickPin(f.Debug);
				Assert.Equal(0, strip.m_PinBarList.GetCount());
				Assert.True(f.Debug.Visible);
				Assert.Equal(docked, f.Debug.Bounds);
				f.Close();
			});
		}

		[Fact]
		public void SlidersAndFloatingBordersResize()
		{
			Gui.Run(Gui.NewDir(), () =>
			{
				TestFrame f = Gui.Start<TestFrame>();
				int width = f.Debug.Width;
				DOCKSECTION left = (DOCKSECTION)DockFrame.baseFrame.m_ppDockStacks[DockFloatControl.IDW_DOCKBAR_LEFT].m_DockSection.m_ppPtr[0];
				Control slider = left.m_pSliderWnd;
				Gui.Drag(slider, new Point(2, slider.Height / 2), slider.PointToScreen(new Point(42, slider.Height / 2)));
				Assert.Equal(width + 40, f.Debug.Width);

				// Notes let go just inside Debug's bottom edge shares Debug's section below it.
				Gui.Drag(f.Notes.m_DragLabel, new Point(20, 5), f.Debug.PointToScreen(new Point(f.Debug.Width / 2, f.Debug.Height - 5)));
				Assert.Equal(f.Debug.Left, f.Notes.Left);
				Assert.True(f.Notes.Top > f.Debug.Bottom);
				int debugHeight = f.Debug.Height, notesHeight = f.Notes.Height;
				Control between = f.Debug.m_pCurBlock.pparent.pminsliderwnd;
				Gui.Drag(between, new Point(between.Width / 2, 2), between.PointToScreen(new Point(between.Width / 2, -28)));
				Assert.Equal(debugHeight - 30, f.Debug.Height);
				Assert.Equal(notesHeight + 30, f.Notes.Height);

				// The right border of a floating frame.
				f.Tasks.ReFloat();
				Form frame = (Form)f.Tasks.TopLevelControl;
				Rectangle bounds = frame.Bounds;
				Point border = new Point(frame.Width - 2, frame.Height / 2), to = frame.PointToScreen(new Point(border.X + 50, border.Y));
				Gui.Mouse(frame, "OnMouseMove", border.X, border.Y);
				Gui.Drag(frame, border, to);
				Assert.Equal(Rectangle.FromLTRB(bounds.Left, bounds.Top, to.X, bounds.Bottom), frame.Bounds);
				f.Close();
			});
		}

		[Fact]
		public void ToolBarFloatsByItsHandle()
		{
			Gui.Run(Gui.NewDir(), () =>
			{
				TestFrame f = Gui.Start<TestFrame>();
				Point drop = Free(f, 50, 80);
				// The pointer is where the user lets go.
				Cursor.Position = drop;
				Gui.Drag(f.Bar.m_DragLabel, new Point(5, 5), drop);
				Assert.Equal(DockFloat.Floating, f.Bar.DockFloatStyle);
				Form frame = (Form)f.Bar.TopLevelControl;
				Assert.NotSame(f, frame);
				Assert.True(frame.Bounds.Contains(drop));
				// Its own caption above the buttons, every button on show.
				Assert.Equal(DockStyle.Top, f.Bar.m_DragLabel.Dock);
				foreach(ToolBarButton button in f.Bar.ToolBar.Buttons)
					Assert.True(f.Bar.ToolBar.ClientRectangle.Contains(button.Rectangle));

				Assert.Equal(0, MovesAfterLetGo(f));
				f.Close();
			});
		}

		/// <summary>
		/// Let go, the bar leaves the mouse free: the pointer moved over a panel no longer reaches
		/// the bar's handle. Gives how many moves still did.
		/// </summary>
		private static int MovesAfterLetGo(TestFrame f)
		{
			int moves = 0, steps = 0;
			f.Bar.m_DragLabel.MouseMove += delegate { moves++; };
			Control text = f.Watch.DockFloatContent;
			Cursor.Position = text.PointToScreen(new Point(10, 10));
			Cursor.Position = text.PointToScreen(new Point(20, 20));
			Wait(() => ++steps > 10);
			return moves;
		}

		/// <summary>
		/// Presses the bar's handle and moves the X pointer to a screen point in ten steps, as a
		/// mouse does: each move reaches the handle only as X delivers it. Then lets go there.
		/// </summary>
		private static void DragByPointer(DockFloatToolBar bar, Point target)
		{
			Form f = bar.m_DragLabel.FindForm();
			// Setting Cursor.Position also makes up a move of Mono's own, in the coordinates of the
			// window under the pointer; a move asked of the frame's window makes up none.
			MethodInfo warp = typeof(Control).Assembly.GetType("System.Windows.Forms.XplatUI").GetMethod("SetCursorPos", BindingFlags.Static | BindingFlags.NonPublic);
			Point from = bar.m_DragLabel.PointToScreen(new Point(5, 5)), p = from;
			for(int i = 0; i <= 10; i++)
			{
				p = f.PointToClient(new Point(from.X + (target.X - from.X) * i / 10, from.Y + (target.Y - from.Y) * i / 10));
				warp.Invoke(null, new object[] { f.Handle, p.X, p.Y });
				// Asking X where the pointer is waits until the move's event has come.
				p = Cursor.Position;
				Gui.Pump();
				if(i == 0)
					Gui.Mouse(bar.m_DragLabel, "OnMouseDown", 5, 5);
			}
			p = bar.m_DragLabel.PointToClient(p);
			Gui.Mouse(bar.m_DragLabel, "OnMouseUp", p.X, p.Y);
		}

		[Fact]
		public void ToolBarDockedOnASideFollowsThePointerOutOfTheTopRows()
		{
			Gui.Run(Gui.NewDir(), () =>
			{
				TestFrame f = Gui.Start<TestFrame>();
				Rectangle client = f.RectangleToScreen(f.ClientRectangle);
				DragByPointer(f.Bar, new Point(client.Left - 4, client.Top + client.Height / 2));
				Assert.Equal(DockFloat.Left, f.Bar.DockFloatStyle);
				DragByPointer(f.Bar, new Point(client.Left + client.Width / 2, client.Top - 4));
				Assert.Equal(DockFloat.Top, f.Bar.DockFloatStyle);
				Point drop = Free(f, 50, 80);
				DragByPointer(f.Bar, drop);
				Assert.Equal(DockFloat.Floating, f.Bar.DockFloatStyle);
				Assert.True(f.Bar.TopLevelControl.Bounds.Contains(drop));
				Assert.Equal(0, MovesAfterLetGo(f));
				f.Close();
			});
		}

		[Fact]
		public void AShortToolBarListsItsHiddenButtonsBehindItsOverflowButton()
		{
			Gui.Run(Gui.NewDir(), () =>
			{
				TestFrame f = Gui.Start<TestFrame>();
				f.Width = 100;
				Gui.Pump();
				CustomButton more = f.Bar.m_CustButton;
				Assert.True(more.Visible && more.Width > 0);
				Assert.True(f.Bar.m_PopupButtons.GetCount() > 0);
				Gui.Mouse(more, "OnMouseDown", 2, 2);
				ToolBar popup = (ToolBar)Gui.Field(more, "m_pToolBar");
				Assert.NotNull(CustomButton.m_ExpandPopup);
				Assert.Equal(f.Bar.m_PopupButtons.GetCount(), popup.Buttons.Count);
				ToolBarButton last = popup.Buttons[popup.Buttons.Count - 1];
				Gui.Mouse(popup, "OnMouseMove", last.Rectangle.X + 2, last.Rectangle.Y + 2);
				Gui.Mouse(popup, "OnMouseDown", last.Rectangle.X + 2, last.Rectangle.Y + 2);
				Gui.Mouse(popup, "OnMouseUp", last.Rectangle.X + 2, last.Rectangle.Y + 2);
				Assert.Same(last, f.Clicked);
				f.Close();
			});
		}

		[Fact]
		public void ToolBarsSharingARowWrapSideBySideAndOutliveTheRow()
		{
			Gui.Run(Gui.NewDir(), () =>
			{
				TestFrame f = Gui.Start<TestFrame>();
				DockFloatToolBar second = TestFrame.NewToolBar("Second", 3, DockFloat.Right, f.Bar);
				DockFloatToolBar third = TestFrame.NewToolBar("Third", 3, DockFloat.Right, second);
				Gui.Pump();
				Control row = f.Bar.Parent;
				Assert.Same(row, third.Parent);
				// Too short for one row: the first two share the first row, one after the other.
				f.Width = 120;
				Gui.Pump();
				Assert.Equal(f.Bar.Right, second.Left);
				Assert.True(third.Top >= f.Bar.Bottom);

				// Hidden bars stay with the row; when the last one shown leaves, they are kept.
				f.Width = 700;
				second.Visible = false;
				third.Visible = false;
				Gui.Drag(f.Bar.m_DragLabel, new Point(5, 5), Free(f, 50, 50));
				Assert.True(row.IsDisposed);
				second.Visible = third.Visible = true;
				Assert.False(second.IsDisposed || third.IsDisposed);
				Assert.Equal(DockFloat.Top, second.DockFloatStyle);
				f.Close();
			});
		}

		[Fact]
		public void CloseAndPinButtonsShowTheirTips()
		{
			Gui.Run(Gui.NewDir(), () =>
			{
				TestFrame f = Gui.Start<TestFrame>();
				f.Debug.PinStyle = PinType.Pin;
				DragLabel label = f.Debug.m_DragLabel;
				foreach(Rectangle rc in new Rectangle[] { label.m_rcClose, label.m_rcPin })
				{
					Cursor.Position = label.PointToScreen(new Point(rc.X + 2, rc.Y + 2));
					Gui.Mouse(label, "OnMouseMove", rc.X + 2, rc.Y + 2);
					PopupToolTip tip = null;
					Wait(() =>
					{
						foreach(Form form in Application.OpenForms)
						{
							if(form is PopupToolTip && form.Visible)
								tip = (PopupToolTip)form;
						}
						return tip != null;
					});
					Assert.NotNull(tip);
					Assert.Equal(rc == label.m_rcClose ? "Close" : "Auto Hide", tip.m_sToolTip);
					Gui.Mouse(label, "OnMouseLeave", 0, 0);
					Assert.True(tip.IsDisposed);
				}
				f.Close();
			});
		}

		[Fact]
		public void AShortcutTypedInAFloatingPanelRunsItsMenuItem()
		{
			Gui.Run(Gui.NewDir(), () =>
			{
				TestFrame f = Gui.Start<TestFrame>();
				f.Debug.ReFloat();
				Control text = f.Debug.DockFloatContent;
				text.Focus();
				foreach(int key in new int[] { (int)Keys.ControlKey, (int)Keys.D })
				{
					Message down = Message.Create(text.Handle, Window32AndCst.WM_KEYDOWN, (IntPtr)key, IntPtr.Zero);
					Assert.Equal(key == (int)Keys.D, CBaseFrame.m_Filter.PreFilterMessage(ref down));
				}
				Assert.False(f.Debug.Visible);
				f.Close();
			});
		}
	}
}
