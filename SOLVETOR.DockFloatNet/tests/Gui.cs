using System;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Windows.Forms;

namespace DockFloatTests
{
	/// <summary>
	/// Runs a test body as a fresh start of a program: in an AppDomain of its own, so the
	/// library's static frame and lists start new, with the working directory the test chose.
	/// </summary>
	public static class Gui
	{
		public static string NewDir()
		{
			string dir = Path.Combine(Path.GetTempPath(), "dftest" + Guid.NewGuid().ToString("N"));
			Directory.CreateDirectory(dir);
			return dir;
		}

		/// <summary>
		/// arg, if given, is what Arg gives the body.
		/// </summary>
		public static void Run(string dir, CrossAppDomainDelegate body, string arg = null)
		{
			AppDomain domain = AppDomain.CreateDomain("run", null, AppDomain.CurrentDomain.SetupInformation);
			string old = Environment.CurrentDirectory;
			Environment.CurrentDirectory = dir;
			try
			{
				domain.SetData("body", body);
				domain.SetData("arg", arg);
				domain.DoCallBack(Guarded);
				string error = (string)domain.GetData("error");
				if(error != null)
					throw new Exception(error);
			}
			finally
			{
				Environment.CurrentDirectory = old;
				AppDomain.Unload(domain);
			}
		}

		public static string Arg
		{
			get { return (string)AppDomain.CurrentDomain.GetData("arg"); }
		}

		private static void Guarded()
		{
			try
			{
				((CrossAppDomainDelegate)AppDomain.CurrentDomain.GetData("body"))();
			}
			catch(Exception e)
			{
				AppDomain.CurrentDomain.SetData("error", e.ToString());
			}
		}

		/// <summary>
		/// Creates and shows a frame; a timer closes the demo-version notice its constructor shows.
		/// </summary>
		public static T Start<T>() where T : Form, new()
		{
			Timer timer = new Timer();
			timer.Interval = 100;
			timer.Tick += CloseNotice;
			timer.Start();
			T frame = new T();
			timer.Stop();
			frame.Show();
			Pump();
			return frame;
		}

		private static void CloseNotice(object sender, EventArgs e)
		{
			for(int i = Application.OpenForms.Count - 1; i >= 0; i--)
			{
				if(Application.OpenForms[i].Text == "DockFloatNet")
				{
					Application.OpenForms[i].Close();
					return;
				}
			}
		}

		public static void Pump()
		{
			for(int i = 0; i < 3; i++)
				Application.DoEvents();
		}

		public static object Field(object o, string name)
		{
			for(Type t = o.GetType(); t != null; t = t.BaseType)
			{
				FieldInfo f = t.GetField(name, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public);
				if(f != null)
					return f.GetValue(o);
			}
			throw new MissingFieldException(o.GetType().Name, name);
		}

		/// <summary>
		/// Calls a mouse handler of a control (OnMouseDown, OnMouseMove, OnMouseUp) with the left
		/// button at a client point, as a mouse event would.
		/// </summary>
		public static void Mouse(Control c, string handler, int x, int y)
		{
			MethodInfo m = typeof(Control).GetMethod(handler, BindingFlags.Instance | BindingFlags.NonPublic);
			m.Invoke(c, new object[] { new MouseEventArgs(MouseButtons.Left, 1, x, y, 0) });
			Pump();
		}

		/// <summary>
		/// Presses the left button at a client point of a control, moves in ten steps to a screen
		/// point and lets go there, as a user's drag.
		/// </summary>
		public static void Drag(Control c, Point start, Point target)
		{
			Point from = c.PointToScreen(start), p = start;
			Mouse(c, "OnMouseDown", start.X, start.Y);
			for(int i = 1; i <= 10; i++)
			{
				p = c.PointToClient(new Point(from.X + (target.X - from.X) * i / 10, from.Y + (target.Y - from.Y) * i / 10));
				Mouse(c, "OnMouseMove", p.X, p.Y);
			}
			Mouse(c, "OnMouseUp", p.X, p.Y);
		}

		/// <summary>
		/// The control that a press at a screen point of a window goes to: the deepest one shown there.
		/// </summary>
		public static Control At(Control window, Point screen)
		{
			Control c = window;
			for(Control child = c; child != null; child = c.GetChildAtPoint(c.PointToClient(screen), GetChildAtPointSkip.Invisible))
				c = child;
			return c;
		}

		/// <summary>
		/// Clicks a menu item of the frame, named by its field.
		/// </summary>
		public static MenuItem Click(object frame, string item)
		{
			MenuItem menu = (MenuItem)Field(frame, item);
			menu.PerformClick();
			Pump();
			return menu;
		}
	}
}
