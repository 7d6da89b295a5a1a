/*
 * Keeps an ordered list of object references in an array that grows in blocks of ten and always
 * has at least one free slot after the last item.
 */
namespace SOLVETOR.DockFloatNet
{
	class CArrayPtr
	{
		private int m_iCount;
		private int m_iBlockSize;
		private int m_iCurLimit;
		
		public object[] m_ppPtr;
		public CArrayPtr()
		{
			m_iCurLimit = m_iBlockSize = 10;
			m_iCount = 0;
			m_ppPtr = new object[m_iCurLimit];
		}
		public void Reset()
		{
			m_iCurLimit = m_iBlockSize = 10;
			m_iCount = 0;
			m_ppPtr = new object[m_iCurLimit];
		}
        public void AddTail(object pPtr)
		{
			// The item is stored before growing, so the array must grow as soon as it is full; for
			// example, the tenth add makes the count 10 equal to the limit 10, and the items move
			// to a 20-slot array.
			m_ppPtr[m_iCount]=pPtr;
			m_iCount++;
			if(m_iCount==m_iCurLimit)
			{
				object[] pTmp = new object[m_iCount+m_iBlockSize];
				int i;

				for(i=0;i<m_iCount;i++)
				{
					pTmp[i] = m_ppPtr[i];
				}
				m_ppPtr = pTmp;
				m_iCurLimit+=m_iBlockSize;
			}
		}

		public void RemoveAt(int iIndex)
		{
			// An index past the last item is ignored, and later items shift down by one.
			if(m_iCount==0 || iIndex > m_iCount-1)
				return;
				
			for (int i=iIndex;i<m_iCount-1;i++)
			{
				m_ppPtr[i] = m_ppPtr[i+1];
			}		
			m_iCount--;
		}

        /// <summary>
        /// An index past the count returns false, and an index equal to it appends; otherwise later
        /// items shift up by one, into a new array that is ten slots larger when the new count
        /// reaches the limit.
        /// </summary>
        public bool AddAt(object pPtr,int iIndex)
		{
			int i;

			if(iIndex>m_iCount)
				return false;
			if(iIndex==m_iCount)
			{
				AddTail(pPtr);
				return true;	
			}
			m_iCount++;
			if(m_iCount==m_iCurLimit)
			{
				object[] pTmp = new object[m_iCount+m_iBlockSize];
				for(i=0;i<iIndex;i++)
				{
					pTmp[i] = m_ppPtr[i];
				}
				for(i=0;i<m_iCount-iIndex-1;i++)
				{
					pTmp[iIndex+1+i] = m_ppPtr[iIndex+i];
				}
				pTmp[iIndex]=pPtr;
				m_ppPtr=pTmp;
				m_iCurLimit+=m_iBlockSize;
			}
			else
			{
				for(i=m_iCount-1;i>iIndex;i--)
				{
					m_ppPtr[i] = m_ppPtr[i-1];
				}
				m_ppPtr[iIndex]=pPtr;
				
			}
			return true;		
		}
		public int GetCount()
		{
			return m_iCount;
		}
	}
}
