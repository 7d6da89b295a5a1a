/*
 * Declares virtual GetSize and SaveParm hooks with empty bodies, so an instance of this base type
 * computes and stores nothing.
 */
using System.Drawing;

namespace SOLVETOR.DockFloatNet
{
    class CDockCheck
    {
        public virtual void GetSize(ref Size pShowSize, int iSmallDim, ref Rectangle prcRef, bool bSmallOnly)
        {
        }
        public virtual void SaveParm(byte btTmpDockStyle, DockFloatControl pSibleBar, byte btAlign)
        {
        }

        public CDockCheck()
        {
        }
	};
}
