/*
 * Plain data holder: a dock section, its dock block and integer size, index and id fields.
 */
namespace SOLVETOR.DockFloatNet
{
	internal class CRegDockSection
	{
		public CDockBlock m_pDockState;
		public DOCKSECTION pdocksection;
		public int iltneibor;
		public int irbneibor;
		public int iwidth;
		public int iheight;
		public int iindex;
		public int isectionid;
		public CRegDockSection()
		{
		
		}
	}
}
