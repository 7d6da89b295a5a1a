/*
 * A plain data holder with no behavior for one docking operation. It keeps a Cur-prefixed set of
 * frame, section index, dock style and block alongside an unprefixed set with an extra
 * m_btMinStyle, plus the window rectangle, flags and a middle point.
 */
using System.Windows.Forms;
using System.Drawing;

namespace SOLVETOR.DockFloatNet
{
    internal class CTmpDockContext
    {
        public Rectangle m_rcWindow;
        public bool m_bFloating;
        public bool m_bGeneral;

        public CBaseFrame      m_pCurFrame;
        public DockFloatControl         m_pBar;
        public int             m_iCurSecIndex;
        public byte            m_btCurDockStyle;
        public CDockBlock      m_pCurBlock;

        public int             m_iSecIndex;
        public byte            m_btDockStyle;
        public byte            m_btMinStyle;
        public CDockBlock      m_pBlock;
        public CBaseFrame      m_pFrame;

        public bool            m_bNewSec;
        public DockFloatControl         m_pDockTo;
        public bool            m_bDockToCaption;

        /// <summary>
        /// m_iX and m_iY go with m_bInTab as the point used for tab placement.
        /// </summary>
        public bool            m_bInTab;
        public int             m_iX;           // x coordinate of middle
        public int             m_iY;           // y coordinate of middle
      
    }
}
