/*
 * Shared layer for tool and menu bars: it routes dragging, clearing, section creation, parenting,
 * temporary dock settings, floating size and state restore through DockFloatToolMenuBar by casting
 * m_DF. Methods left unoverridden, such as DrawCaption, still reach the Window-prefixed methods
 * through CDFInternal. GetResize and RefreshPopupButtons are added as empty hooks that
 * CDFToolInternal and CDFMenuInternal fill.
 */
using System.Drawing;

namespace SOLVETOR.DockFloatNet
{	
	internal class CDFToolMenuInternal : CDFInternal
	{
		public CDFToolMenuInternal()
		{
		}

		public override void OnBeginDrag()
		{
			((DockFloatToolMenuBar)m_DF).ToolOnBeginDrag();			
		}

		public override void OnMove(Point pt)
		{
			((DockFloatToolMenuBar)m_DF).ToolMenuOnMove(pt);
		}

		public override void EndDrag(Point pt)
		{
			((DockFloatToolMenuBar)m_DF).ToolMenuEndDrag(pt);
		}

		public override void ClearParam()
		{
			((DockFloatToolMenuBar)m_DF).ToolClearParam();			
		}
		public override DOCKSECTION createSection()
		{
			return ((DockFloatToolMenuBar)m_DF).ToolMenucreateSection();			
		}
		public override void AddToParent(CBaseFrame pFrame)
		{
			((DockFloatToolMenuBar)m_DF).ToolMenuAddToParent(pFrame);
		}
		public override void SaveTmpDockParm(byte btTmpDockStyle, DockFloatControl pSibleBar, byte btAlign)
		{
			((DockFloatToolMenuBar)m_DF).ToolMenuSaveTmpDockParm(btTmpDockStyle, pSibleBar, btAlign);
		}
		public override void RefreshFloatingSize()
		{
			((DockFloatToolMenuBar)m_DF).ToolMenuRefreshFloatingSize();
		}
		public override void RestorePreState(int iDockStyle, CBaseFrame[] ppFrame, 
			CDockBlock[] ppBlock, int[] pPreStyle, int[] pSecIndex,
			ref Point pLeftTop, ref Size pSize,	bool bVisible)
		{
			((DockFloatToolMenuBar)m_DF).ToolMenuRestorePreState(iDockStyle, ppFrame, 
				ppBlock, pPreStyle, pSecIndex, ref pLeftTop, ref pSize, bVisible);
		}

		/// <summary>
		/// Does nothing here, so the ref size and maximum come back unchanged unless a subclass
		/// forwards the call.
		/// </summary>
		public virtual void GetResize(ref Size pSize, ref int pMaxSize, bool bHor)
		{
		}
		public virtual void RefreshPopupButtons(int iOffset,
			int iBegin, ref Size pFreeSize, int iTotal, int iRemainMax)
		{
		}
	}
}
