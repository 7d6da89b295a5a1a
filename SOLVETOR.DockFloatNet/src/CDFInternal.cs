/*
 * Base dispatcher that forwards each docking operation to the matching Window-prefixed method of
 * the control held in m_DF. OnBeginDrag and ClearParam do nothing at this level. Subclasses
 * override methods to reach tool-bar or menu-bar versions instead, so the class of this object
 * picks which path a call takes.
 */
using System.Drawing;

namespace SOLVETOR.DockFloatNet
{	
	internal class CDFInternal
	{
		/// <summary>
		/// Starts null and must be assigned before any forwarding method runs, since each one
		/// dereferences it directly.
		/// </summary>
		public DockFloatControl m_DF=null;
		public CDFInternal()
		{
		}
		public virtual void OnBeginDrag()
		{
		}

		public virtual void ClearParam()
		{
		}

		public virtual void OnMove(Point pt)
		{
			m_DF.MyMove(pt);
		}

		public virtual void EndDrag(Point pt)
		{
			m_DF.WindowEndDrag(pt);
		}

		public virtual void DrawCaption(bool bActive)
		{
			m_DF.WindowDrawCaption(bActive);
		}		

		public virtual void AddToParent(CBaseFrame pFrame)
		{
			m_DF.WindowAddToParent(pFrame);
		}

		public virtual DOCKSECTION createSection()
		{
			return m_DF.WindowcreateSection();
		}		

		public virtual void InitDockSize()
		{
			m_DF.WindowInitDockSize();
		}

		public virtual void SaveTmpDockParm(byte btTmpDockStyle, 
			DockFloatControl pSibleBar, byte btAlign)
		{
			m_DF.WindowSaveTmpDockParm(btTmpDockStyle, pSibleBar, btAlign);		
		}

		/// <summary>
		/// The size and reference rectangle are passed by ref, so the control's method can write
		/// its results back to the original caller.
		/// </summary>
		public virtual void GetPossibleDockSize(ref Size pShowSize, int iSmallDim, 
			ref Rectangle prcRef, bool bSmallOnly)
		{
			m_DF.WindowGetPossibleDockSize(ref pShowSize, iSmallDim, ref prcRef, bSmallOnly);
		}

		public virtual void RefreshFloatingSize()
		{
			m_DF.WindowRefreshFloatingSize();
		}

		/// <summary>
		/// Arrays and ref values go through untouched, so the control fills or reads the caller's
		/// own storage.
		/// </summary>
		public virtual void RestorePreState(int iDockStyle, CBaseFrame[] ppFrame, 
			CDockBlock[] ppBlock, int[] pPreStyle, int[] pSecIndex,
			ref Point pLeftTop, ref Size pSize, bool bVisible)
		{
			m_DF.WindowRestorePreState(iDockStyle, ppFrame, ppBlock, pPreStyle, pSecIndex,
				ref pLeftTop, ref pSize, bVisible);
		}

		public virtual void RefreshLayouts()
		{
			m_DF.WindowRefreshLayouts();
		}

		public virtual void RelayoutDragLabel(byte dockStyle)
		{
			m_DF.WindowRelayoutDragLabel(dockStyle);
		}
    }
}
