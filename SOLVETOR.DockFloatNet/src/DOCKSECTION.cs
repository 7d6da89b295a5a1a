/*
 * Models one docking section of a frame: a slider window on the frame's user control, a rectangle
 * in client coordinates, links to the sections at either end, and a binary tree of CDockBlock
 * nodes rooted at m_pDockState that holds the docked bars. The frame drives layout through Shrink
 * and Move, which hand the block tree to the frame's ShrinkBlock and MoveBlock and then reposition
 * the slider, while RecalSecRect derives m_rc back from the tree. During a drag, CheckDockInBlock
 * either asks the block tree or uses InnerSection to test the point against the section's edges.
 * PermRemove, AdjustBlock and AddFDToBlock edit the tree and resize the surviving siblings when a
 * bar leaves or returns. SaveStates walks the tree through SaveBlocks and SaveBlock, writing
 * nested SEC, block and TAB keys to a DFStatesIO store.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
namespace SOLVETOR.DockFloatNet
{
    #region internal class DOCKSECTION

    /// <summary>
    /// Holds the state of one section; most members are virtual so a subclass can replace the
    /// layout, removal and save steps, while the non-virtual Move, Shrink and SaveStates keep the
    /// calling order.
    /// </summary>
    internal class DOCKSECTION
    {
        internal CBaseFrame m_pDockSite = null;
        /// <summary>
        /// Created by createSliderWnd and disposed by removeSliderWnd; InnerSection dereferences it
        /// without a null check, and Move and Shrink do so while m_bVisible is true, so it must
        /// exist before those calls.
        /// </summary>
        public CBaseSliderWnd m_pSliderWnd;    // connected slider window
        /// <summary>
        /// Root of the block tree; CheckIfAllEmpty, ShrinkBlock, MoveBlock, RecalSecRect and the
        /// save methods work on it, and CheckValidBlock on it decides whether the section is saved
        /// at all.
        /// </summary>
        public CDockBlock m_pDockState;    // link to this block.
        /// <summary>
        /// Neighbour at the left or top end; Shrink asks the frame for the stack size up to it and
        /// trims that much off the start of m_rc, and SaveStates records its index.
        /// </summary>
        public DOCKSECTION m_pLTSection; // a section without any bar docking
        /// <summary>
        /// Neighbour at the right or bottom end, used the same way for the far end of m_rc and
        /// saved as RBNEIBOR.
        /// </summary>
        public DOCKSECTION m_pRBSection; // a section without any bar docking
        /// <summary>
        /// Move and Shrink do nothing while this is false; removeSliderWnd clears it.
        /// </summary>
        public bool m_bVisible;      // whether to visible
        /// <summary>
        /// Kept in client coordinates of pFrame.m_UserControl: RecalSecRect converts a window
        /// rectangle into them, and CheckDockInBlock converts out of them to screen coordinates
        /// before hit-testing.
        /// </summary>
        public Rectangle m_rc;           // indicate the slider's rect, relative to the client recitangle 
        /// <summary>
        /// Starts at the slider thickness SLIDER_WND_HW and is read back through GetWH.
        /// </summary>
        public int m_iWH;            // width or height of the section
        public int m_iSecID;         // section ID

        // constructor
        public DOCKSECTION()
        {
            m_pSliderWnd = null;
            m_pDockState = null;
            m_pLTSection = null;
            m_pRBSection = null;
            m_bVisible = false;
            m_iWH = Window32AndCst.SLIDER_WND_HW;
            m_iSecID = 0;
            m_rc.X = m_rc.Y = 0; m_rc.Width = m_rc.Height = 0;
            m_bVisible = false;
        }
        public int GetWH()    // get wid/ht
        {
            return m_iWH;
        }

        #region Virtual Functions
        // Move its showing position according to the "point"
        public virtual void Relayout(DockFloatControl pBar,
                       Point pt, ref Rectangle prcTrack)
        {
            // The base section moves nothing and leaves pBar, pt and prcTrack untouched, so any
            // effect comes only from an override.
            return;
        }


        #endregion

        #region definitions of functions
        // check if this section is the inner section for each direction
        //call it before this section is "relayout"
        public byte InnerSection(ref Rectangle prcSec, Point ptMove, ref int iSecFlag)
        {
            byte btAlign = CBaseFrame.AlignRect(ref prcSec, ptMove);
            // Reset first so every 0xFF return, including the case where AlignRect finds no edge,
            // leaves the flag at 0.
            iSecFlag = 0;
            if (btAlign != 0XFF)
            {// align with top
                // iSecFlag becomes 1 when the matched inner edge is on the same side as the
                // slider's dock style (top edge for a top section, left for left) and 2 for the
                // opposite edge; any other alignment leaves it 0.
                if (m_pSliderWnd.m_btDockStyle == DockFloatControl.IDW_DOCKBAR_TOP)
                {
                    if (btAlign == Window32AndCst.IDW_ALIGN_TOP_INSIDE)
                        iSecFlag = 1;    // section space after border collapsion.
                    else if (btAlign == Window32AndCst.IDW_ALIGN_BOTTOM_INSIDE)
                        iSecFlag = 2;  // section space before border collapsion.
                }
                else if (m_pSliderWnd.m_btDockStyle == DockFloatControl.IDW_DOCKBAR_BOTTOM)
                {
                    if (btAlign == Window32AndCst.IDW_ALIGN_TOP_INSIDE)
                        iSecFlag = 2;    // section space after border collapsion.
                    else if (btAlign == Window32AndCst.IDW_ALIGN_BOTTOM_INSIDE)
                        iSecFlag = 1;  // section space before border collapsion.
                }
                else if (m_pSliderWnd.m_btDockStyle == DockFloatControl.IDW_DOCKBAR_LEFT)
                {
                    if (btAlign == Window32AndCst.IDW_ALIGN_LEFT_INSIDE)
                        iSecFlag = 1;    // section space after border collapsion.
                    if (btAlign == Window32AndCst.IDW_ALIGN_RIGHT_INSIDE)
                        iSecFlag = 2;  // section space before border collapsion.
                }
                else if (m_pSliderWnd.m_btDockStyle == DockFloatControl.IDW_DOCKBAR_RIGHT)
                {
                    if (btAlign == Window32AndCst.IDW_ALIGN_LEFT_INSIDE)
                        iSecFlag = 2;    // section space after border collapsion.
                    if (btAlign == Window32AndCst.IDW_ALIGN_RIGHT_INSIDE)
                        iSecFlag = 1;  // section space before border collapsion.
                }
                // A match on an edge that has no meaning for this dock style ends here with 0xFF
                // rather than the raw alignment code.
                if (iSecFlag == 0)
                    return 0XFF;

                // On a match the alignment code is replaced by twice the slider's dock style plus
                // one; a style of 2 would give 5, and (result - 1) / 2 gives the style back.
                btAlign = (byte)((m_pSliderWnd.m_btDockStyle << 1) + 1);
            }
            return btAlign;
        }
        // for user scrolling
        public void Move(CBaseFrame pFrame, byte btDockStyle, // one of the four: top, left, bottom, right
                                 int iSecIndex, int iMove)
        {		// the section count of moving
            if (m_bVisible)
            {
                // The block tree is shifted first; m_rc then follows a signed rule where a
                // positive iMove moves a right or bottom section towards smaller coordinates and a
                // left or top section towards larger ones; any style other than right, left or
                // bottom is treated as top.
                MoveBlock(pFrame, iMove, btDockStyle);
                if (btDockStyle == DockFloatControl.IDW_DOCKBAR_RIGHT)
                    m_rc.X -= iMove;
                else if (btDockStyle == DockFloatControl.IDW_DOCKBAR_LEFT)
                    m_rc.X += iMove;
                else if (btDockStyle == DockFloatControl.IDW_DOCKBAR_BOTTOM)
                    m_rc.Y -= iMove;
                else m_rc.Y += iMove;

                // The slider gets a signed delta instead: for iMove = 10 on a right section m_rc.X
                // drops by 10 and MoveTo receives -10, while a left section gets +10 for both.
                int iSliderMove = iMove;
                if (btDockStyle == DockFloatControl.IDW_DOCKBAR_RIGHT ||
                        btDockStyle == DockFloatControl.IDW_DOCKBAR_BOTTOM)
                    iSliderMove = -iMove;
                m_pSliderWnd.MoveTo(iSliderMove);
            }
        }


        public void Shrink(
                  CBaseFrame pFrame,    // the parent window
                  Rectangle rcclient,    // the client window
                  byte btDockStyle,	// dock direction
                  int iLimitLT,
                  int iLimitRB,
                  ref int iChange)
        {
            // Hidden sections are left completely unchanged.
            if (m_bVisible)
            {
                Rectangle rect_Sectionold = new Rectangle();
                byte btMove = 0;

                int iSecTopLeft, iSecBottomRight;
                int iCenter;

                // A top or bottom section spans horizontally, so its X and Width are fitted
                // between the left and right stacks, and iCenter is taken on the vertical axis
                // before anything changes.
                if (btDockStyle == DockFloatControl.IDW_DOCKBAR_TOP ||
                         btDockStyle == DockFloatControl.IDW_DOCKBAR_BOTTOM)
                {
                    iCenter = (m_rc.Top + m_rc.Bottom) / 2;
                    iSecTopLeft = pFrame.GetStackDisplayHW(DockFloatControl.IDW_DOCKBAR_LEFT, m_pLTSection);
                    iSecBottomRight = pFrame.GetStackDisplayHW(DockFloatControl.IDW_DOCKBAR_RIGHT, m_pRBSection);

                    // Example: client X = 0 and Width = 800 with stacks of 150 and 100 gives X =
                    // 150 and Width = 550.
                    m_rc.X = rcclient.X + iSecTopLeft; m_rc.Width = rcclient.Width - iSecBottomRight - iSecTopLeft;
                }
                else
                {
                    // A left or right section spans vertically, so Y and Height are fitted between
                    // the top and bottom stacks and iCenter is taken on the horizontal axis.
                    iCenter = (m_rc.Left + m_rc.Right) / 2;
                    iSecTopLeft = pFrame.GetStackDisplayHW(DockFloatControl.IDW_DOCKBAR_TOP, m_pLTSection);
                    iSecBottomRight = pFrame.GetStackDisplayHW(DockFloatControl.IDW_DOCKBAR_BOTTOM, m_pRBSection);

                    m_rc.Y = rcclient.Top + iSecTopLeft;
                    m_rc.Height = rcclient.Height - iSecBottomRight - iSecTopLeft;
                }
                // When the section's centre lies outside [iLimitLT, iLimitRB], m_rc keeps the
                // fitted span but the blocks and the slider are not touched.
                if (iCenter < iLimitLT || iCenter > iLimitRB)
                    return;

                // The slider's current screen rectangle is converted to client coordinates so its
                // position and thickness across the section can be kept.
                CBaseFrame.GetWindowRect(m_pSliderWnd, ref rect_Sectionold);
                rect_Sectionold = pFrame.m_UserControl.RectangleToClient(rect_Sectionold);

                // Horizontal sections lay their blocks out with the left move, vertical ones with
                // the top move.
                if (btDockStyle == DockFloatControl.IDW_DOCKBAR_TOP ||
                                 btDockStyle == DockFloatControl.IDW_DOCKBAR_BOTTOM)
                    btMove = DockFloatControl.IDW_DOCKBAR_LEFT;
                else if (btDockStyle == DockFloatControl.IDW_DOCKBAR_LEFT ||
                                 btDockStyle == DockFloatControl.IDW_DOCKBAR_RIGHT)
                    btMove = DockFloatControl.IDW_DOCKBAR_TOP;
                ShrinkBlock(pFrame, btMove, ref iChange);  // not dependent on judgement.
                // Only the span along the section's length is copied into the slider's bounds; the
                // other axis stays as it was.
                if (btDockStyle == DockFloatControl.IDW_DOCKBAR_TOP ||
                                  btDockStyle == DockFloatControl.IDW_DOCKBAR_BOTTOM)
                {
                    rect_Sectionold.X = m_rc.X;
                    rect_Sectionold.Width = m_rc.Width;
                }
                else
                {
                    rect_Sectionold.Y = m_rc.Top;
                    rect_Sectionold.Height = m_rc.Height;
                }
                m_pSliderWnd.Bounds = rect_Sectionold;
                return;
            }		// m_bVisible == TRUE
        }	// shrink

        // pcontext->m_ptMove coordinate are in the client area
        // returned: docking direction
        // *ppDragSlider: slider window
        // *ppParent: the dockbar parent
        public virtual byte CheckDockInBlock(
                      CBaseFrame pFrame,
                      CTmpDockContext pContext,
                      Point ptMove,    // track position
                      ref Size pShowSize,
                      int iSmallDim,
                      out DockFloatControl ppDockWnd,
                      ref int iSecFlag)
        {
            // Both outputs are reset so the non-general path returns no dock window and a 0 flag
            // unless InnerSection sets one.
            iSecFlag = 0;
            ppDockWnd = null;
            // A general drag context hands the whole test to the block tree, which may pick a
            // target bar; the section edges are not checked then.
            if (pContext.m_bGeneral)
                return m_pDockState.CheckDockInBlock(pContext, ptMove, ref pShowSize, iSmallDim, out ppDockWnd);
            Rectangle rc = new Rectangle(m_rc.X, m_rc.Y, m_rc.Width, m_rc.Height);
            // m_rc is converted to screen coordinates, so the edge test against ptMove runs in
            // screen space.
            rc = pFrame.m_UserControl.RectangleToScreen(rc);
            return InnerSection(ref rc, ptMove, ref iSecFlag);
        }
        public bool CheckIfAllEmpty()
        {
            // Delegates to the root block, so m_pDockState must be set.
            return (m_pDockState.CheckIfAllEmpty());
        }

        // when the holding bar state, the slider's rect is predefined
        public virtual void ShrinkBlock(CBaseFrame pBaseFrame, byte btMove, ref int iChange)
        {
            // This version always reports 0 through iChange and lets the frame lay the root block
            // out inside m_rc along btMove.
            iChange = 0;
            pBaseFrame.ShrinkBlock(m_pDockState, m_rc, btMove);
            return;
        }


        public virtual void createSliderWnd(CBaseFrame pFrame, byte btDockStyle)
        {
            m_pSliderWnd = new CSliderWnd();
            m_pSliderWnd.m_btDockStyle = btDockStyle;
            ((CSliderWnd)m_pSliderWnd).m_pDockFrame = pFrame;
            // The slider starts zero-sized; Shrink later copies a real span into its bounds.
            m_pSliderWnd.Bounds = new Rectangle(0, 0, 0, 0);

            // Parenting to the frame's user control puts the slider in the same client coordinate
            // space as m_rc; BringToFront then raises it above its sibling controls in z-order.
            m_pSliderWnd.Parent = pFrame.m_UserControl;
            m_pSliderWnd.BringToFront();
            return;
        }
        // only when empty and not while pin
        public virtual void removeSliderWnd()
        {
            // The null check makes a second call harmless; after it, Move, Shrink and InnerSection
            // must not run until a new slider is created.
            if (m_pSliderWnd != null)
            {
                m_pSliderWnd.Dispose();
                m_pSliderWnd = null;
            }

            m_bVisible = false;	// invisible outside dockframe.
            return;
        }

        // directly called by the frame
        public virtual void refreshDockWindow(DockFloatControl pBar, Rectangle rc)
        {
            // Bounds is relative to the bar's parent control, so rc must be in that parent's
            // client coordinates.
            pBar.Bounds = rc;
            return;
        }
        public virtual void MoveBlock(CBaseFrame pFrame, int iMove,
                  byte btDockStyle)
        {
            // The frame shifts the whole root block; Move updates m_rc and the slider afterwards.
            pFrame.MoveBlock(m_pDockState, iMove, btDockStyle);
            return;
        }


        // called:
        //	in the section at last
        public virtual void RecalSecRect(CBaseFrame pFrame)
        {
            CDockBlock pFstBlock, pScdBlock;
            Rectangle rcFstBlock = new Rectangle();
            Rectangle rcScdBlock = new Rectangle();
            // FindBlockOrder returns the tree's first and second blocks with their rectangles, and
            // m_rc is rebuilt from whichever are present.
            m_pDockState.FindBlockOrder(pFrame, out pFstBlock, out pScdBlock,
                                     ref rcFstBlock, ref rcScdBlock);
            // With neither block present the section takes the window rectangle of the root's bar,
            // converted to client coordinates.
            if (pFstBlock == null && pScdBlock == null)
            {
                CBaseFrame.GetWindowRect(m_pDockState.pfloatdockbar, ref m_rc);
                m_rc = pFrame.m_UserControl.RectangleToClient(m_rc);
                return;
            }
            if (pFstBlock == null)
            {
                m_rc = rcScdBlock;
                return;
            }
            if (pScdBlock == null)
            {
                m_rc = rcFstBlock;
                return;
            }

            // both have sections in them
            if (rcFstBlock.Left != -6000 && rcScdBlock.Left != -6000)
            {
                m_rc = rcFstBlock;
                if (m_pDockState.btstyle == DockFloatControl.IDW_DOCKBAR_TOP ||
                          m_pDockState.btstyle == DockFloatControl.IDW_DOCKBAR_BOTTOM)
                    m_rc.Height = rcScdBlock.Bottom - m_rc.Top;
                else
                    m_rc.Width = rcScdBlock.Right - m_rc.Left;
            }
            else
                if (rcFstBlock.Left == -6000 && rcScdBlock.Left != -6000)
                m_rc = rcScdBlock;
            else if (rcFstBlock.Left != -6000 && rcScdBlock.Left == -6000)
                m_rc = rcFstBlock;
            else m_rc.X = m_rc.Width = m_rc.Y = m_rc.Height = 0;

        }
        //
        // see if the block is a floatDockBar (a leaf node) and if an ancestor tab contains
        // it
        // if it is of the form A<-B<-C where B is inside a tab then C is in the ancestor tab
        // by relooping too
        //
        // If block is:
        // 1) an empty node it cannot be removed
        // 2) a tab then it is removed
        //
        // returns TRUE if removed(so parent section also empty)
        public virtual bool PermRemove(CDockBlock pBlock)
        {
            // The return is true only when removal climbs to the root; a root block just loses its
            // children and reports the tree as empty.
            CDockBlock pParent = pBlock.pparent;
            if (pParent == null)
            {
                pBlock.pfchild = null;
                pBlock.pschild = null;
                return true;
            }
            // Removing a first child clears its links and the parent's first slot; if the parent
            // has no second child it is now empty, is removed the same way, and that result is
            // returned.
            if (pBlock == pParent.pfchild)
            {
                pBlock.pfchild = null;
                pBlock.pschild = null;
                pParent.pfchild = null;
                if (pParent.pschild == null)
                    return PermRemove(pParent);

                // Otherwise the surviving sibling takes the parent's place under the grandparent,
                // inheriting its alignment, and the parent is unlinked: with G over P over A and
                // B, removing A leaves B as G's child with P's alignment, while if P is the root,
                // B simply stays as P's only child.
                if (pParent.pparent != null)
                {
                    pParent.pschild.pparent = pParent.pparent;
                    pParent.pschild.btalign = pParent.btalign;
                    if (pParent.pparent.pfchild == pParent)
                        pParent.pparent.pfchild = pParent.pschild;
                    else pParent.pparent.pschild = pParent.pschild;
                    pParent.pfchild = null;
                    pParent.pschild = null;
                }
            }
            else
            {
                // Mirror of the first-child case for a second child, with the first child
                // surviving.
                pBlock.pfchild = null;
                pBlock.pschild = null;
                pParent.pschild = null;
                if (pParent.pfchild == null)
                    return PermRemove(pParent);
                if (pParent.pparent != null)
                {
                    pParent.pfchild.pparent = pParent.pparent;
                    pParent.pfchild.btalign = pParent.btalign;
                    if (pParent.pparent.pfchild == pParent)
                        pParent.pparent.pfchild = pParent.pfchild;
                    else pParent.pparent.pschild = pParent.pfchild;
                    pParent.pfchild = null;
                    pParent.pschild = null;
                }
            }
            // Reached when a sibling survives, so the tree is not empty.
            return false;
        }

        // adjust the empty block's rect when a block is deleted from the section
        public virtual bool AdjustBlock(
                   CBaseFrame pFrame,
                   CDockBlock pBlock,
                   Rectangle prc)
        {                       // the removed block's rect
            Rectangle oldRC = new Rectangle();
            // rc holds the removed block's extent for every level of the climb and is not
            // recomputed as the walk moves up.
            Rectangle rc = new Rectangle(prc.X, prc.Y, prc.Width, prc.Height);
            bool result = false;
            CDockBlock pTmpParent = pBlock.pparent;
            CDockBlock pTmpChild = pBlock;
            // Climbs from the removed block until an ancestor has a non-empty other child; every
            // ancestor passed on the way is marked empty.
            while (pTmpParent != null)
            {
                CDockBlock pOther = null;
                if (pTmpParent.pfchild != null && pTmpParent.pfchild != pTmpChild)
                    pOther = pTmpParent.pfchild;
                else if (pTmpParent.pschild != null && pTmpParent.pschild != pTmpChild)
                    pOther = pTmpParent.pschild;
                if (pOther != null && !pOther.bempty)
                {
                    // Any minor slider on this parent is disposed before the sibling is resized.
                    if (pTmpParent.pminsliderwnd != null)
                    {
                        pTmpParent.pminsliderwnd.Dispose();
                        pTmpParent.pminsliderwnd = null;
                    }
                    // The sibling grows by the removed extent plus one slider thickness along the
                    // parent's stacking axis.
                    pOther.GetBlockRect(pFrame, ref oldRC);
                    int cx;
                    if (pTmpParent.btstyle == DockFloatControl.IDW_DOCKBAR_TOP ||
                            pTmpParent.btstyle == DockFloatControl.IDW_DOCKBAR_BOTTOM)
                    {
                        cx = (rc.Height + Window32AndCst.SLIDER_WND_HW);
                        // A removed child aligned bottom frees space below, so the sibling only
                        // grows; otherwise the space is above and the sibling also moves up, so Y
                        // = 200 and Height = 100 with a removed Height of 80 become Y = 120 -
                        // SLIDER_WND_HW and Height = 180 + SLIDER_WND_HW.
                        if (pTmpChild.btalign == DockFloatControl.IDW_DOCKBAR_BOTTOM)
                        {
                            oldRC.Height += cx;
                        }
                        else
                        {
                            oldRC.Y -= cx; oldRC.Height += cx;
                        }
                        // pTmpChild.pparent is pTmpParent here, so the frame lays that parent's
                        // whole subtree into the enlarged rectangle.
                        pFrame.ShrinkBlock(pTmpChild.pparent, oldRC, Window32AndCst.TOP_MOVE);
                    }
                    else
                    {
                        cx = (rc.Width + Window32AndCst.SLIDER_WND_HW);
                        // Same rule across the width: a right-aligned removed child frees space on
                        // the right, otherwise the space is on the left.
                        if (pTmpChild.btalign == DockFloatControl.IDW_DOCKBAR_RIGHT)
                        {
                            oldRC.Width += cx;
                        }
                        else
                        {
                            oldRC.X -= cx; oldRC.Width += cx;
                        }
                        pFrame.ShrinkBlock(pTmpChild.pparent, oldRC, Window32AndCst.LEFT_MOVE);
                    }
                    break;
                }
                else
                {
                    // here pFloatDock->GetChildCount() == 0 or 1
                    pTmpParent.bempty = true;
                    pTmpChild = pTmpParent;
                    pTmpParent = pTmpParent.pparent;
                    continue;
                }
            }	// while

            #region
            // Running off the top means no level had a non-empty sibling, so the caller gets true;
            // after a resize the result stays false.
            if (pTmpParent == null)	// when the desired empty parent is found, it will break the loop.
            {
                return true;
            }
            #endregion
            return result;
        }

        // add the CDockURL block to the floatdock block
        // i.e. to remove the empty block by adopting it.
        public void AddFDToBlock(CBaseFrame pFrame, CDockBlock pBlock)
        {
            CDockBlock pTmpChild = pBlock;
            CDockBlock pTmpParent = pTmpChild.pparent;
            // A root block is left as it is, since it has no sibling or ancestor to adjust.
            if (pTmpParent == null)  // must since this must be singular
                return;

            byte btAlign;
            // The sibling's alignment becomes the opposite of pBlock's, so a block aligned top
            // leaves its sibling aligned bottom, and left pairs with right.
            if (pTmpChild.btalign == DockFloatControl.IDW_DOCKBAR_TOP)
                btAlign = DockFloatControl.IDW_DOCKBAR_BOTTOM;
            else if (pTmpChild.btalign == DockFloatControl.IDW_DOCKBAR_BOTTOM)
                btAlign = DockFloatControl.IDW_DOCKBAR_TOP;
            else if (pTmpChild.btalign == DockFloatControl.IDW_DOCKBAR_LEFT)
                btAlign = DockFloatControl.IDW_DOCKBAR_RIGHT;
            else btAlign = DockFloatControl.IDW_DOCKBAR_LEFT;
            // check if there is any noempty in the parent accommodates.
            if ((pTmpParent.pfchild != null) && pTmpParent.pfchild != pTmpChild)
            {
                pTmpParent.pfchild.btalign = btAlign;
            }
            else if ((pTmpParent.pschild != null) && pTmpParent.pschild != pTmpChild)
            {
                pTmpParent.pschild.btalign = btAlign;
            }
            // Climbs to the nearest ancestor whose other child is not empty; if the root is passed
            // without one, nothing more is done.
            while (pTmpParent != null)
            {
                CDockBlock pOther = null;
                if (pTmpParent.pfchild != null && pTmpParent.pfchild != pTmpChild)
                    pOther = pTmpParent.pfchild;
                else if (pTmpParent.pschild != null && pTmpParent.pschild != pTmpChild)
                    pOther = pTmpParent.pschild;
                if (pOther != null && !pOther.bempty)
                {
                    byte btSty;
                    // The new minor slider runs along the ancestor's stacking axis: top for top or
                    // bottom stacks, left otherwise.
                    if (pTmpParent.btstyle == DockFloatControl.IDW_DOCKBAR_TOP ||
                                 pTmpParent.btstyle == DockFloatControl.IDW_DOCKBAR_BOTTOM)
                        btSty = DockFloatControl.IDW_DOCKBAR_TOP;
                    else btSty = DockFloatControl.IDW_DOCKBAR_LEFT;
                    Rectangle rc = new Rectangle(0, 0, 0, 0);
                    // The ancestor is laid out again inside the other child's current rectangle,
                    // since pOther.pparent is the ancestor itself.
                    pOther.GetBlockRect(pFrame, ref rc);
                    // either has empty parent to accommodate, so we place this in the slider window.
                    pTmpParent.pminsliderwnd = new CSliderWnd();
                    ((CSliderWnd)pTmpParent.pminsliderwnd).m_pDockFrame = pFrame;
                    // The slider is marked minor, linked back to its block and placed zero-sized
                    // on the frame's user control above its siblings.
                    pTmpParent.pminsliderwnd.m_bMinor = true;
                    pTmpParent.pminsliderwnd.m_btDockStyle = btSty;
                    ((CSliderWnd)pTmpParent.pminsliderwnd).m_pDockBlock = pTmpParent;

                    Rectangle rc1 = new Rectangle();
                    rc1.X = rc1.Y = rc1.Width = rc1.Height = 0;
                    pTmpParent.pminsliderwnd.Parent = pFrame.m_UserControl;
                    pTmpParent.pminsliderwnd.Bounds = rc1;
                    pTmpParent.pminsliderwnd.BringToFront();

                    // The shrink runs once with LEFT_MOVE and once with TOP_MOVE, over the same
                    // rectangle.
                    pFrame.ShrinkBlock(pOther.pparent, rc, Window32AndCst.LEFT_MOVE);
                    pFrame.ShrinkBlock(pOther.pparent, rc, Window32AndCst.TOP_MOVE);
                    return;
                }
                else
                {
                    pTmpChild = pTmpParent;
                    pTmpParent = pTmpChild.pparent;
                    if (pTmpParent == null)
                        return;
                }
            }
        }

        // pFloatDockBar MUST be singular will be only called by pFloatDockBar
        public virtual void AddFDToBlock(CBaseFrame pFrame, DockFloatControl pFloatDockBar)
        {
            // Uses the block the bar currently sits in, so m_pCurBlock must be set and have a
            // parent for anything to happen.
            AddFDToBlock(pFrame, pFloatDockBar.m_pCurBlock);
        }

        public virtual void GetRemoveRect(DockFloatControl pBar, ref Rectangle pRC)
        {
            // The base version reports the bar's whole window rectangle as the area being removed.
            CBaseFrame.GetWindowRect(pBar, ref pRC);
        }
        // 试图找一个block， 它是显示的，或者是tab的前置对象
        public bool CheckValidBlock(CDockBlock pBlock)
        {
            if (pBlock == null) return false;
            if (pBlock.pfloatdockbar != null)
            {
                // A block whose bar has an empty token is invalid at once, without looking at its
                // children.
                if (pBlock.pfloatdockbar.GetVirtualToken().Length < 1) return (false);
            }

            // Any block holding a bar is valid, as is one whose left edge is not the -6000 marker.
            if (pBlock.pfloatdockbar != null || pBlock.prc.Left != -6000)
                return true;

            // A childless block with a persisted tab list is judged by its entries, and an empty
            // list makes it invalid.
            if (pBlock.pfchild == null && pBlock.pschild == null && pBlock.m_pPersistInfoList != null)// it is a tab
            {
                int nCount = pBlock.m_pPersistInfoList.GetCount();
                if (nCount > 0)
                {
                    int i;
                    for (i = 0; i < nCount; i++)
                    {
                        CPersistInfo pPersist = (CPersistInfo)((pBlock.m_pPersistInfoList.m_ppPtr[i]));
                        string sz;
                        if (pPersist.m_sToken != null)
                            sz = string.Copy(pPersist.m_sToken);
                        else sz = string.Copy(pPersist.m_pBar.GetVirtualToken());
                        // The loop returns on its first pass, so the first entry's token, stored
                        // or taken from its bar, alone decides validity.
                        if (sz.Length > 0)
                            return (true);
                        else return (false);
                    }

                }
                else return (false);
            }
            // Any other block is valid if either child is; a childless marked block with neither a
            // bar nor a tab list ends up false.
            Boolean bValid = false;
            if (pBlock.pfchild != null)
                bValid = CheckValidBlock(pBlock.pfchild);
            if (bValid == true)
                return bValid;
            if (pBlock.pschild != null)
                bValid = CheckValidBlock(pBlock.pschild);
            return bValid;

        }

        public virtual void SaveBlock(CBaseFrame pFrame,
                  DFStatesIO pRegKey,
                  CDockBlock pBlock,
                  ref int dwMisc)
        {
            DFStatesIO childKey_Section = null;
            #region Save tabs
            CPersistInfo[] ppInfo = null;
            int nNum = 0;
            int nCountDrag = 0;
            DockFloatControl[] ppDrag = null;
            // Bars currently in the block's drag tab are collected first so each saved entry can
            // be flagged as in the tab or not.
            if (pBlock.pdragtab != null)
            {
                ppDrag = pBlock.pdragtab.GetBars(ref nCountDrag);
            }
            // A non-empty persisted list is saved entry by entry; otherwise one new entry wrapping
            // the block's own bar is saved.
            if (pBlock.m_pPersistInfoList != null && pBlock.m_pPersistInfoList.GetCount() >= 1)
            {
                nNum = (pBlock.m_pPersistInfoList.GetCount());
                ppInfo = new CPersistInfo[nNum];
                int i;
                for (i = 0; i < nNum; i++)
                {
                    ppInfo[i] = (CPersistInfo)pBlock.m_pPersistInfoList.m_ppPtr[i];
                }
            }
            else
            {
                ppInfo = new CPersistInfo[1];
                nNum = 1;
                ppInfo[0] = new CPersistInfo();
                ppInfo[0].m_pBar = pBlock.pfloatdockbar;
            }

            for (int i = 0; i < nNum; i++)
            {
                // Each entry gets its own child key, TAB0, TAB1 and so on, holding title, flag
                // word and caption setting.
                childKey_Section = pRegKey.CreateChild("TAB" + i);
                string sz; uint dwMisc1 = 0XFF8E0F80;
                int iCap = 1;
                // A stored token wins: its saved flag word is reused as it is, and the caption
                // setting is 0 when that word lacks HASDRAGAREAMASK.
                if (ppInfo[i].m_sToken != null)
                {
                    sz = String.Copy(ppInfo[i].m_sToken);
                    dwMisc1 =(uint) ppInfo[i].m_dwMisc;
                    if ((ppInfo[i].m_dwMisc & Window32AndCst.HASDRAGAREAMASK) == 0)
                        iCap = 0;

                }
                else if (ppInfo[i].m_pBar != null)
                {
                    // For a live bar, flag bits are ORed onto the starting word from the bar's pin
                    // style, visibility, current frame and drag area.
                    sz = String.Copy(ppInfo[i].m_pBar.GetVirtualToken());
                    if (ppInfo[i].m_pBar.m_iPinStyle == Window32AndCst.NOFIXEDPIN)
                        dwMisc1 |= (uint)Window32AndCst.FDNOFIXEDPINMASK;

                    if (ppInfo[i].m_pBar.Visible == true)
                        dwMisc1 |= (uint)Window32AndCst.FDVISIBLEMASK;

                    if (ppInfo[i].m_pBar.m_pCurDockFrame == pFrame)
                        dwMisc1 |= (uint)Window32AndCst.FDCURRENTMASK;

                    if (ppInfo[i].m_pBar.m_iPinStyle == Window32AndCst.NOFIXEDPIN)
                        dwMisc1 |= (uint)Window32AndCst.FDNOFIXEDPINMASK;

                    if (ppInfo[i].m_pBar.m_iPinStyle != Window32AndCst.NOPIN)
                        dwMisc1 |= (uint)Window32AndCst.HAVEPINMASK;

                    if (ppInfo[i].m_pBar.HasDragArea)
                        dwMisc1 |= (uint)Window32AndCst.HASDRAGAREAMASK;

                    // The low five bits of the dock mask land in bits 12 to 16, so a mask of 0x0B
                    // adds 0xB000.
                    dwMisc1 |= (uint)((ppInfo[i].m_pBar.m_iDockMask & 0X1f) << 12);
                    // The form and form-visible bits are set or explicitly cleared so the saved
                    // word matches the bar's state either way.
                    if (ppInfo[i].m_pBar.CurrentType == ControlType.InDockFloat)
                        dwMisc1 |= (uint)Window32AndCst.DOCKFLOATFORMMASK;
                    else dwMisc1 &= (uint)~Window32AndCst.DOCKFLOATFORMMASK;

                    if (ppInfo[i].m_pBar.m_bFormVisible)
                        dwMisc1 |= (uint)Window32AndCst.FORMVISIBLE;
                    else dwMisc1 &= (uint)~Window32AndCst.FORMVISIBLE;

                }
                else
                {
                    // With neither a token nor a bar, the block's own title is written and the
                    // entry is flagged visible and current.
                    sz = pBlock.sztitle;
                    dwMisc1 |= (uint)(Window32AndCst.FDVISIBLEMASK | Window32AndCst.FDCURRENTMASK);
                }

                int j;

                // FDINTABMASK is set when the entry's bar is among the drag-tab bars and cleared
                // when the search runs to the end without a match.
                for (j = 0; j < nCountDrag; j++)
                {
                    if (ppDrag[j] == ppInfo[i].m_pBar)
                    {
                        dwMisc1 |= (uint)Window32AndCst.FDINTABMASK;
                        break;
                    }
                }

                if (j == nCountDrag)
                    dwMisc1 &= (uint)~Window32AndCst.FDINTABMASK;

                childKey_Section.Save(pRegKey, "WINDOWTITLE", sz);
                childKey_Section.Save(pRegKey, "MISC", (int)dwMisc1);
                childKey_Section.Save(pRegKey, "CaptionAreaVisible", iCap);
                // Floating and form geometry is written only when the frame's m_bDockMany is set.
                if (pFrame.m_bDockMany == true)
                {
                    if (ppInfo[i].m_pBar != null)
                    {
                        Point prePt = ppInfo[i].m_pBar.m_ptPreFloating;
                        Size preSize = ppInfo[i].m_pBar.m_sizePreFloating;

                        // LEFT, TOP, RIGHT and BOTTOM hold the pre-floating edges, so a point of
                        // (100, 50) with size 300x200 saves 100, 50, 400 and 250.
                        childKey_Section.Save(pRegKey, "LEFT", prePt.X);
                        childKey_Section.Save(pRegKey, "TOP", prePt.Y);
                        childKey_Section.Save(pRegKey, "RIGHT", prePt.X + preSize.Width);
                        childKey_Section.Save(pRegKey, "BOTTOM", prePt.Y + preSize.Height);
                        int left_Form, top_Form, width_Form, height_Form;
                        // The live form's bounds are used when the form exists, otherwise the
                        // bar's remembered form values.
                        if (ppInfo[i].m_pBar.m_Form != null)
                        {
                            left_Form = ppInfo[i].m_pBar.m_Form.Left;
                            top_Form = ppInfo[i].m_pBar.m_Form.Top;
                            width_Form = ppInfo[i].m_pBar.m_Form.Width;
                            height_Form = ppInfo[i].m_pBar.m_Form.Height;
                        }
                        else
                        {
                            left_Form = ppInfo[i].m_pBar.m_iFormX;
                            top_Form = ppInfo[i].m_pBar.m_iFormY;
                            width_Form = ppInfo[i].m_pBar.m_iFormW;
                            height_Form = ppInfo[i].m_pBar.m_iFormH;
                        }

                        // Position and size are each packed into one int with the second value in
                        // the upper 16 bits: left 100 and top 50 give 100 + 50 * 65536 = 3276900.
                        left_Form += top_Form << 16;
                        width_Form += height_Form << 16;
                        childKey_Section.Save(pRegKey, "FORMLEFTTOP", left_Form);
                        childKey_Section.Save(pRegKey, "FORMWIDTHHEIGHT", width_Form);
                    }
                    else
                    {
                        // An entry whose floating point is exactly (-4000, -4000) gets a position
                        // of (100, 200) and a size of 200x200 before it is written.
                        if (ppInfo[i].m_ptFloating.X == -4000 &&
                                  ppInfo[i].m_ptFloating.Y == -4000)
                        {
                            ppInfo[i].m_ptFloating.X = 100;
                            ppInfo[i].m_ptFloating.Y = 200;
                            ppInfo[i].m_sizeFloating.Width = 200;
                            ppInfo[i].m_sizeFloating.Height = 200;
                        }
                        childKey_Section.Save(pRegKey, "LEFT", ppInfo[i].m_ptFloating.X);
                        childKey_Section.Save(pRegKey, "TOP", ppInfo[i].m_ptFloating.Y);
                        childKey_Section.Save(pRegKey, "RIGHT", ppInfo[i].m_sizeFloating.Width);
                        childKey_Section.Save(pRegKey, "BOTTOM", ppInfo[i].m_sizeFloating.Height);
                        childKey_Section.Save(pRegKey, "FORMLEFTTOP", ppInfo[i].m_iFormLeftTop);
                        childKey_Section.Save(pRegKey, "FORMWIDTHHEIGHT", ppInfo[i].m_iFormWH);
                    }
                }
            }
            // The TABNONE end marker closes the tab list after all entries.
            pRegKey.End("TABNONE");
        #endregion
        }

        public virtual void SaveBlocks(CBaseFrame pFrame,
                  DFStatesIO pRegKey,
                  CDockBlock pBlock)
        {
            DFStatesIO childKey_Section = null;
            // The split ratio is saved as an int in thousandths, truncated, so 0.3336 becomes 333.
            pRegKey.Save(null, "RATIO", (int)(pBlock.fratio * 1000));
            // dwMisc packs btalign into bits 16 to 23 and btstyle into bits 8 to 15, so alignment
            // 2 and style 1 give 0x020100.
            int dwMisc = pBlock.btalign;
            dwMisc <<= 8;
            dwMisc |= pBlock.btstyle;
            dwMisc <<= 8; // last byte to represent the window status bit 0:pinstatus: default 1, nopin 0  bit 1: visible status default: false bit 2:currentshowing:  default: false
            // Children are saved depth first under LEFTBLOCK and RIGHTBLOCK keys, with a LEFTNONE
            // or RIGHTNONE end marker for a missing child.
            if (pBlock.pfchild != null)
            {
                childKey_Section = pRegKey.CreateChild("LEFTBLOCK");
                SaveBlocks(pFrame, childKey_Section, pBlock.pfchild);
            }
            else
                pRegKey.End("LEFTNONE");

            if (pBlock.pschild != null)
            {
                childKey_Section = pRegKey.CreateChild("RIGHTBLOCK");
                SaveBlocks(pFrame, childKey_Section, pBlock.pschild);
            }
            else
                pRegKey.End("RIGHTNONE");
            // Only a leaf carries tab entries, written into the same key as its block data.
            if (pBlock.pfchild == null && pBlock.pschild == null)
                SaveBlock(pFrame, pRegKey, pBlock, ref dwMisc);

            // MISC is written after the children and tabs, into this block's own key.
            pRegKey.Save(null, "MISC", dwMisc);
            return;
        }

        public virtual void SaveExtraSecInfo(DFStatesIO pSecKey)
        {
            // SaveStates runs this virtual hook on each saved section's key; this version writes a
            // SECTIONID of 0.
            pSecKey.Save(null, "SECTIONID", 0);
        }
        // return the number (ok:1) of blocks saved
        public int SaveStates(CBaseFrame pFrame,
                  DFStatesIO psecskey, int iSecNo,
                  int iltneibor, int irbneibor)
        {
            // A section whose tree has no valid block is skipped and the index comes back
            // unchanged, so saved SEC numbers stay consecutive.
            if (!CheckValidBlock(m_pDockState)) return iSecNo;

            DFStatesIO childKey_Section = psecskey.CreateChild("SEC" + iSecNo);
            childKey_Section.Save(psecskey, "WIDTH", m_rc.Width);
            childKey_Section.Save(psecskey, "HEIGHT", m_rc.Height);

            // 0xFFFFFFFF, saved as -1 after the cast, records that there is no neighbour.
            uint i = 0Xffffffff;
            int iv;
            if (m_pLTSection != null)
            {
                i = (uint)pFrame.GetSecIndex(iltneibor, m_pLTSection);

                // When the neighbour's stack holds a pinned section before the neighbour, the
                // index drops by one, counting positions as if the pinned section were absent:
                // neighbour 3 with pinned 1 saves 2.
                if (pFrame.m_ppPinSections[iltneibor] != null)
                {
                    iv = pFrame.GetSecIndex(iltneibor, pFrame.m_ppPinSections[iltneibor]);
                    if ((int)i > iv) i--;
                }
            }
            childKey_Section.Save(psecskey, "LTNEIBOR", (int)i);

            i = 0Xffffffff;
            // Same lookup and pinned-section correction for the right or bottom neighbour in stack
            // irbneibor.
            if (m_pRBSection != null)
            {
                i = (uint)pFrame.GetSecIndex(irbneibor, m_pRBSection);
                if (pFrame.m_ppPinSections[irbneibor] != null)
                {
                    iv = pFrame.GetSecIndex(irbneibor, pFrame.m_ppPinSections[irbneibor]);
                    if ((int)i > iv) i--;
                }
            }
            childKey_Section.Save(psecskey, "RBNEIBOR", (int)i);
            SaveExtraSecInfo(childKey_Section);

            #region To save the block
            // The block tree is written last under ROOTBLOCK, and the returned value is the next
            // free section number.
            SaveBlocks(pFrame, childKey_Section.CreateChild("ROOTBLOCK"), m_pDockState);
            #endregion To save the block
            iSecNo++;
            return iSecNo;
        }
    }
    #endregion definitions of functions
    #endregion

}
