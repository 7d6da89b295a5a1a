/*
 * Holds a tab's horizontal extent and its label, both the possibly truncated text and the text as
 * given.
 */
using System;
using System.Windows.Forms;

namespace SOLVETOR.DockFloatNet
{
    internal class CTabPosText
    {
        /// <summary>
        /// m_iBegin and m_iEnd are the x values passed to the constructor, with begin first.
        /// </summary>
        public int m_iBegin;
        public int m_iEnd;
        public String m_sText;
        public String m_sOrgText;  // Prior to possible truncation
        public DockFloatControl m_pBar;


        public CTabPosText(int iX1, int iX2, String sText)
        {
            this.m_iBegin = iX1;
            this.m_iEnd = iX2;
            // Both labels start equal; only m_sText is meant to be shortened.
            m_sText = String.Copy(sText);
            m_sOrgText = String.Copy(sText);
        }
    }
}
