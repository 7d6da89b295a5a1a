using System;
using System.Collections;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows.Forms;

namespace SOLVETOR.DockFloatNet
{
	[StructLayout(LayoutKind.Sequential)]
	internal struct POINT
	{
		public int ix;
		public int iy;
	}

	[StructLayout(LayoutKind.Sequential)]
	internal struct RECT
	{
		public int left;
		public int top;
		public int right;
		public int bottom;
	}

	[StructLayout(LayoutKind.Sequential)]
	internal struct MSG
	{
		public IntPtr hwnd;
		public int message;
		public IntPtr wParam;
		public IntPtr lParam;
		public int time;
		public POINT pt;
	}

	[StructLayout(LayoutKind.Sequential)]
	internal struct CWPSTRUCT
	{
		public IntPtr lParam;
		public IntPtr wParam;
		public int message;
		public IntPtr hwnd;
	}

	[StructLayout(LayoutKind.Sequential)]
	internal struct WINDOWPLACEMENT
	{
		public int length;
		public int flags;
		public int showCmd;
		public POINT ptMinPosition;
		public POINT ptMaxPosition;
		public RECT rcNormalPosition;
	}

	internal delegate int SysMenuHookDelegate(int iCode, IntPtr wp, ref MSG lp);
	internal delegate int WndProcHookDelegate(int iCode, IntPtr wp, ref CWPSTRUCT lp);

	/// <summary>
	/// The library's constants and its window calls. There is no user32 here, so each call is
	/// answered through Windows Forms on the Control that owns the handle. Hooks, the native
	/// message queue and native class names have no Windows Forms answer: those calls answer as
	/// Win32 does when there is nothing, 0 or false.
	/// </summary>
	internal class Window32AndCst
	{
		// Windows messages
		public const int WM_PAINT = 0x000F;
		public const int WM_MOUSEACTIVATE = 0x0021;
		public const int WM_KEYDOWN = 0x0100;
		public const int WM_KEYUP = 0x0101;
		public const int WM_SYSKEYDOWN = 0x0104;
		public const int WM_COMMAND = 0x0111;
		public const int WM_SYSCOMMAND = 0x0112;
		public const int WM_MENUSELECT = 0x011F;
		public const int WM_MOUSEMOVE = 0x0200;
		public const int WM_LBUTTONDOWN = 0x0201;
		public const int WM_LBUTTONUP = 0x0202;
		public const int WM_RBUTTONDOWN = 0x0204;
		public const int WM_NCLBUTTONDOWN = 0x00A1;

		public const int SW_HIDE = 0;
		public const int SW_NORMAL = 1;
		public const int SW_SHOWMINIMIZED = 2;
		public const int SW_SHOWMAXIMIZED = 3;
		public const int SW_SHOWNOACTIVATE = 4;

		public const int SWP_NOSIZE = 0x0001;
		public const int SWP_NOMOVE = 0x0002;
		public const int SWP_NOACTIVATE = 0x0010;
		public const int HWND_TOP = 0;

		public const int SC_MINIMIZE = 0xF020;
		public const int SC_MAXIMIZE = 0xF030;
		public const int SC_CLOSE = 0xF060;
		public const int SC_RESTORE = 0xF120;

		public const int VK_LEFT = 0x25;
		public const int VK_UP = 0x26;
		public const int VK_RIGHT = 0x27;
		public const int VK_DOWN = 0x28;

		public const int WH_MSGFILTER = -1;
		public const int WH_CALLWNDPROC = 4;
		public const int MSGF_MENU = 2;
		public const int PM_NOREMOVE = 0;
		public const int MA_NOACTIVATE = 3;

		public const int COLOR_GRADIENTACTIVECAPTION = 27;
		public const int COLOR_GRADIENTINACTIVECAPTION = 28;
		public const int SM_CXSMICON = 49;

		// Sizes of the library's own parts, in pixels
		public const int MINI_CAPTION_HW = 18;
		public const int SLIDER_WND_HW = 5;
		public const int CANDOCKHW = 20;
		public const int DOCKMINHW = 30;
		public const int TABHEIGHT = 25;
		public const int ICONSIZE = 16;
		public const int ICONTEXTGAP = 4;
		public const int HTEXTBORDERGAP = 4;

		// Move directions share the values of the dock sides; limits name a stack's inner edge.
		public const int LEFT_MOVE = 0;
		public const int TOP_MOVE = 1;
		public const int RIGHT_MOVE = 2;
		public const int BOTTOM_MOVE = 3;
		public const int LEFT_LIMIT = 0;
		public const int TOP_LIMIT = 1;
		public const int RIGHT_LIMIT = 2;
		public const int BOTTOM_LIMIT = 3;

		// Alignment of a point against a rectangle: even outside an edge, odd inside it; half of
		// the value is the dock side.
		public const int IDW_ALIGN_LEFT_OUTSIDE = 0;
		public const int IDW_ALIGN_LEFT_INSIDE = 1;
		public const int IDW_ALIGN_TOP_OUTSIDE = 2;
		public const int IDW_ALIGN_TOP_INSIDE = 3;
		public const int IDW_ALIGN_RIGHT_OUTSIDE = 4;
		public const int IDW_ALIGN_RIGHT_INSIDE = 5;
		public const int IDW_ALIGN_BOTTOM_OUTSIDE = 6;
		public const int IDW_ALIGN_BOTTOM_INSIDE = 7;

		// Where a drag started
		public const int DRAGONBLOCK = 1;
		public const int DRAGONTAB = 2;
		public const int DRAGONMINI = 3;

		// Pin styles: no pin, pinned in place, unpinned to the edge's pin strip
		public const int NOPIN = 0;
		public const int FIXEDPIN = 1;
		public const int NOFIXEDPIN = 2;

		public const int PROPERTYPAGETAB = 0;

		// Flags of a saved tab entry; bits 12 to 16 hold the dock mask. Not constants: the saving code
		// clears them with a negated cast to uint.
		public static readonly int FDVISIBLEMASK = 0x0001;
		public static readonly int FDCURRENTMASK = 0x0002;
		public static readonly int FDNOFIXEDPINMASK = 0x0004;
		public static readonly int FDINTABMASK = 0x0008;
		public static readonly int HAVEPINMASK = 0x0010;
		public static readonly int HASDRAGAREAMASK = 0x0020;
		public static readonly int CANFLOATMASK = 0x0040;
		public static readonly int PERSISTDOCKABLEMASK = 0x0100;
		public static readonly int DOCKFLOATFORMMASK = 0x0200;
		public static readonly int FORMVISIBLE = 0x0400;

		private static Control FromHandle(int hWnd)
		{
			return Control.FromHandle(new IntPtr(hWnd));
		}

		public static int GetParent(int hWnd)
		{
			Control c = FromHandle(hWnd);
			if (c == null || c.Parent == null)
				return 0;
			return c.Parent.Handle.ToInt32();
		}

		/// <summary>
		/// HWND_TOP raises the control in its parent's z-order; the flags keep its place and size.
		/// </summary>
		public static bool SetWindowPos(int hWnd, int hWndInsertAfter, int x, int y, int cx, int cy, int uFlags)
		{
			Control c = FromHandle(hWnd);
			if (c == null)
				return false;
			if (hWndInsertAfter == HWND_TOP)
				c.BringToFront();
			if ((uFlags & SWP_NOMOVE) == 0)
				c.Location = new Point(x, y);
			if ((uFlags & SWP_NOSIZE) == 0)
				c.Size = new Size(cx, cy);
			return true;
		}

		public static int ShowWindow(int hWnd, int nCmdShow)
		{
			Control c = FromHandle(hWnd);
			if (c == null)
				return 0;
			int wasVisible = c.Visible ? 1 : 0;
			c.Visible = nCmdShow != SW_HIDE;
			return wasVisible;
		}

		/// <summary>
		/// The window above hWnd among its siblings (GW_HWNDPREV), the only direction asked for.
		/// </summary>
		public static int GetWindow(int hWnd, int uCmd)
		{
			Control c = FromHandle(hWnd);
			if (c == null || c.Parent == null)
				return 0;
			int i = c.Parent.Controls.GetChildIndex(c);
			if (i <= 0)
				return 0;
			return c.Parent.Controls[i - 1].Handle.ToInt32();
		}

		/// <summary>
		/// The deepest active control of the active form.
		/// </summary>
		public static int GetFocus()
		{
			Control c = Form.ActiveForm;
			while (c is ContainerControl && ((ContainerControl)c).ActiveControl != null)
				c = ((ContainerControl)c).ActiveControl;
			if (c == null)
				return 0;
			return c.Handle.ToInt32();
		}

		public static bool ClientToScreen(int hWnd, ref POINT pt)
		{
			Control c = FromHandle(hWnd);
			if (c == null)
				return false;
			Point p = c.PointToScreen(new Point(pt.ix, pt.iy));
			pt.ix = p.X;
			pt.iy = p.Y;
			return true;
		}

		/// <summary>
		/// A COLORREF, 0x00BBGGRR, of the caption gradient colours.
		/// </summary>
		public static int GetSysColor(int nIndex)
		{
			Color c;
			if (nIndex == COLOR_GRADIENTACTIVECAPTION)
				c = SystemColors.GradientActiveCaption;
			else if (nIndex == COLOR_GRADIENTINACTIVECAPTION)
				c = SystemColors.GradientInactiveCaption;
			else
				return 0;
			return c.R | (c.G << 8) | (c.B << 16);
		}

		public static bool GetWindowPlacement(int hWnd, ref WINDOWPLACEMENT lpwndpl)
		{
			Form f = FromHandle(hWnd) as Form;
			if (f == null)
				return false;
			Rectangle rc = f.WindowState == FormWindowState.Normal ? f.Bounds : f.RestoreBounds;
			lpwndpl.flags = 0;
			lpwndpl.showCmd = f.WindowState == FormWindowState.Maximized ? SW_SHOWMAXIMIZED :
				f.WindowState == FormWindowState.Minimized ? SW_SHOWMINIMIZED : SW_NORMAL;
			lpwndpl.ptMinPosition.ix = lpwndpl.ptMinPosition.iy = -1;
			lpwndpl.ptMaxPosition.ix = lpwndpl.ptMaxPosition.iy = -1;
			lpwndpl.rcNormalPosition.left = rc.Left;
			lpwndpl.rcNormalPosition.top = rc.Top;
			lpwndpl.rcNormalPosition.right = rc.Right;
			lpwndpl.rcNormalPosition.bottom = rc.Bottom;
			return true;
		}

		public static bool SetWindowPlacement(int hWnd, ref WINDOWPLACEMENT lpwndpl)
		{
			Form f = FromHandle(hWnd) as Form;
			if (f == null)
				return false;
			f.WindowState = FormWindowState.Normal;
			f.Bounds = Rectangle.FromLTRB(lpwndpl.rcNormalPosition.left, lpwndpl.rcNormalPosition.top,
				lpwndpl.rcNormalPosition.right, lpwndpl.rcNormalPosition.bottom);
			if (lpwndpl.showCmd == SW_SHOWMAXIMIZED)
				f.WindowState = FormWindowState.Maximized;
			else if (lpwndpl.showCmd == SW_SHOWMINIMIZED)
				f.WindowState = FormWindowState.Minimized;
			return true;
		}

		// Menu items handed out as command ids, so that WM_COMMAND can click them.
		private static ArrayList m_MenuCommands = new ArrayList();

		/// <summary>
		/// Menus have no handle here, so the menu itself is passed; the id is the item's place in
		/// the command list plus one.
		/// </summary>
		public static int GetMenuItemID(Menu hMenu, int nPos)
		{
			if (nPos < 0 || nPos >= hMenu.MenuItems.Count)
				return -1;
			MenuItem item = hMenu.MenuItems[nPos];
			int i = m_MenuCommands.IndexOf(item);
			if (i < 0)
				i = m_MenuCommands.Add(item);
			return i + 1;
		}

		/// <summary>
		/// WM_COMMAND with a menu id clicks that menu item; other messages have no answer.
		/// </summary>
		public static int SendMessage(int hWnd, int msg, int wParam, int lParam)
		{
			int id = wParam & 0xFFFF;
			if (msg == WM_COMMAND && id >= 1 && id <= m_MenuCommands.Count)
				((MenuItem)m_MenuCommands[id - 1]).PerformClick();
			return 0;
		}

		public static int GetCurrentThreadId()
		{
			return System.Threading.Thread.CurrentThread.ManagedThreadId;
		}

		// No hooks: none is installed and the next hook answers 0.
		public static int SetWindowsHookEx(int idHook, SysMenuHookDelegate lpfn, int hMod, int dwThreadId)
		{
			return 0;
		}

		public static int SetWindowsHookEx(int idHook, WndProcHookDelegate lpfn, int hMod, int dwThreadId)
		{
			return 0;
		}

		public static int CallNextHookEx(int hhk, int nCode, IntPtr wParam, ref MSG lParam)
		{
			return 0;
		}

		public static int CallNextHookEx(int hhk, int nCode, IntPtr wParam, ref CWPSTRUCT lParam)
		{
			return 0;
		}

		// No native message queue: nothing is waiting.
		public static bool PeekMessage(ref MSG lpMsg, int hWnd, int wMsgFilterMin, int wMsgFilterMax, int wRemoveMsg)
		{
			return false;
		}

		public static bool GetMessage(ref MSG lpMsg, int hWnd, int wMsgFilterMin, int wMsgFilterMax)
		{
			return false;
		}

		public static int DispatchMessage(ref MSG lpMsg)
		{
			return 0;
		}

		// No native window classes: the name stays empty.
		public static int GetClassName(int hWnd, StringBuilder lpClassName, int nMaxCount)
		{
			return 0;
		}
	}
}
