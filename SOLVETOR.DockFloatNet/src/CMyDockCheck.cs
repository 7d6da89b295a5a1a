using System.Drawing;

namespace SOLVETOR.DockFloatNet
{
	/// <summary>
	/// "CDockCheck" exported from DLL does not work currently
	/// </summary>
    internal class CMyDockCheck : CDockCheck
    {
        protected DockFloatControl m_pBar;				//(one of) Bar to dock contrast to others

        /// <summary>
        /// Every call is forwarded to pBar's m_DFInternal, so pBar must not be null.
        /// </summary>
        public CMyDockCheck(DockFloatControl pBar)
        {
            this.m_pBar = pBar;	
        }

        public override void GetSize(ref System.Drawing.Size pShowSize, int iSmallDim, ref Rectangle prcRef, bool bSmallOnly)
        {
            this.m_pBar.m_DFInternal.GetPossibleDockSize(ref pShowSize, iSmallDim, ref prcRef, bSmallOnly);
        }

        public override void SaveParm(byte btTmpDockStyle, DockFloatControl pSibleBar, byte btAlign)
        {
            this.m_pBar.m_DFInternal.SaveTmpDockParm(btTmpDockStyle, pSibleBar, btAlign);
        }
    }
}
