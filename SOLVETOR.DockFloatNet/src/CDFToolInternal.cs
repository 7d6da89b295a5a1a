/*
 * Tool-bar routing: each override casts m_DF to DockFloatToolBar and calls the matching
 * Tool-prefixed method, so m_DF must hold that type or the cast throws. createSection is not
 * overridden here, so tool bars still use ToolMenucreateSection from the base.
 */
using System.Drawing;

namespace SOLVETOR.DockFloatNet
{	
	internal class CDFToolInternal : CDFToolMenuInternal
	{
		public override void GetResize(ref Size pSize, ref int pMaxSize, bool bHor)
		{
			((DockFloatToolBar)m_DF).ToolGetResize(ref pSize, ref pMaxSize, bHor);
		}

		public override void GetPossibleDockSize(ref Size pShowSize, int iSmallDim, 
			ref Rectangle prcRef, bool bSmallOnly)
		{
			((DockFloatToolBar)m_DF).ToolGetPossibleDockSize(ref pShowSize, iSmallDim, 
				ref prcRef, bSmallOnly);
		}

		public override void RelayoutDragLabel(byte dockStyle)
		{
			((DockFloatToolBar)m_DF).ToolRelayoutDragLabel(dockStyle);
		}

		public override void RefreshLayouts()
		{
			((DockFloatToolBar)m_DF).ToolRefreshLayouts();
		}

		public override void InitDockSize()
		{
			((DockFloatToolBar)m_DF).ToolInitDockSize();
		}

		/// <summary>
		/// This fills the popup-button hook, which is empty in CDFToolMenuInternal and is not
		/// overridden for menu bars.
		/// </summary>
		public override void RefreshPopupButtons(int iOffset,
			int iBegin, ref Size pFreeSize, int iTotal, int iRemainMax)
		{
			((DockFloatToolBar)m_DF).RefreshPopupButtons(iOffset, iBegin, ref pFreeSize, 
				iTotal, iRemainMax);
		}
	}
}
