/*
 * Menu-bar routing: each override casts m_DF to DockFloatMenuBar and calls its Menu-prefixed
 * method, so m_DF must hold that type or the cast throws. Dragging, saving and restoring state are
 * inherited from CDFToolMenuInternal.
 */
using System.Drawing;

namespace SOLVETOR.DockFloatNet
{	
	internal class CDFMenuInternal : CDFToolMenuInternal
	{
		public override void GetResize(ref Size pSize, ref int pMaxSize, bool bHor)
		{
			((DockFloatMenuBar)m_DF).MenuGetResize(ref pSize, ref pMaxSize, bHor);
		}

		public override void GetPossibleDockSize(ref Size pShowSize, int iSmallDim, 
			ref Rectangle prcRef, bool bSmallOnly)
		{
			((DockFloatMenuBar)m_DF).MenuGetPossibleDockSize(ref pShowSize, 
				iSmallDim, ref prcRef, bSmallOnly);
		}

		public override void RelayoutDragLabel(byte dockStyle)
		{
			((DockFloatMenuBar)m_DF).MenuRelayoutDragLabel(dockStyle);
		}

		public override void RefreshLayouts()
		{
			((DockFloatMenuBar)m_DF).MenuRefreshLayouts();
		}

		public override void InitDockSize()
		{
			((DockFloatMenuBar)m_DF).MenuInitDockSize();
		}

		/// <summary>
		/// This overrides the ToolMenucreateSection route, so menu bars build their sections with
		/// MenucreateSection.
		/// </summary>
		public override DOCKSECTION createSection()
		{
			return ((DockFloatMenuBar)m_DF).MenucreateSection();
  		}
	}
}
