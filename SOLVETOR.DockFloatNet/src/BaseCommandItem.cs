/*
 * Defines an abstract drawable command item that keeps its bounds in one rectangle, plus three
 * kinds built from a menu item, a control or a toolbar button, and a plain record of per-button
 * layout data. Callers size an item through InitSize, read the size back with GetSize, paint it
 * with Draw and pass pointer positions to MouseMove and MouseClick, which answer with an integer.
 * In the three kinds shown, the constructors, Draw and InitSize do nothing, and both mouse methods
 * return -1 for any point.
 */
using System.Drawing;
using System.Windows.Forms;

namespace SOLVETOR.DockFloatNet
{
    abstract class BaseCommandItem
    {
        internal Rectangle m_rc;

        abstract public void Draw(Graphics g);
        abstract public void InitSize(Size sz);
        abstract public int MouseMove(Point ptMouse);
        abstract public int MouseClick(Point ptMouse);

        public BaseCommandItem()
        {
            m_rc = new Rectangle();
        }

        /// <summary>
        /// Copies only the width and height of m_rc into the caller's Size, not its location, so an
        /// item whose m_rc is never set reports 0 by 0 from the constructor's empty rectangle.
        /// </summary>
        public void GetSize(ref Size sz)
        {
            sz.Width = m_rc.Width;
            sz.Height = m_rc.Height;
        }
    }

    class MenuCommandItem : BaseCommandItem
    {
        public MenuCommandItem(MenuItemEx menu)
        {
        }

        public override void Draw(Graphics g)
        {
        }

        public override void InitSize(Size sz)
        {
        }

        public override int MouseMove(Point ptMouse)
        {
            return -1;
        }

        public override int MouseClick(Point ptMouse)
        {
            return -1;
        }
    }

    class ControlCommandItem : BaseCommandItem
    {
        public ControlCommandItem(Control ctrl)
        {
        }

        public override void Draw(Graphics g)
        {
        }

        public override void InitSize(Size sz)
        {
        }

        public override int MouseMove(Point ptMouse)
        {
            return -1;
        }

        public override int MouseClick(Point ptMouse)
        {
            return -1;
        }
    }

    class ToolCommandItem : BaseCommandItem
    {
        public ToolCommandItem(ToolBarButton tb)
        {
        }

        public override void Draw(Graphics g)
        {
        }

        public override void InitSize(Size sz)
        {
        }

        public override int MouseMove(Point ptMouse)
        {
            return -1;
        }

        public override int MouseClick(Point ptMouse)
        {
            return -1;
        }
    }

    class ButtonsInfo
    {
        public int iimageindex;
        public Rectangle rc;
        public object m_Object;
        public float iposition = 0;
        public float fwidth = 0;
        public ToolBarButtonStyle istyle = 0;
        public static int PLACEHOLDER = 16;
    }
}
