using System.Drawing;

namespace SOLVETOR.DockFloatNet
{
    internal class CPersistInfo
    {
        public string m_sToken;
        public int m_dwMisc;
        /// <summary>
        /// Zero means the bar floats in a frame of its own.
        /// </summary>
        public int m_iFormLeftTop;		//0 means floating separately, != 0 within var 
        public int m_iFormWH;
        /// <summary>
        /// The bar can be null for user-defined entries.
        /// </summary>
        public DockFloatControl m_pBar;				//normally not null, when user define can be null
        public Point m_ptFloating;		//picked off from DockFloat
        public Size m_sizeFloating;

        public CPersistInfo()
        {
        }
    }
}
