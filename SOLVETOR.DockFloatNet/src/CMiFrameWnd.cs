/*
 * Holds one or more dock bars in a floating window after they are dragged away from the main
 * frame. Every frame is kept in the shared static list m_pFloatFrames, and the most recently
 * attached or raised frame sits at index 0. AttachWindow creates the window through CreateEx on
 * first use, restores its saved position and docks the bar into dock stack 0. It then adds a drag
 * label once two bars are visible; AfterRemoveDockBar takes the label away again when fewer
 * remain. CanDock works out where a dragged bar would land in this frame, and MySizeChanged and
 * GetRealClient lay out the client area inside the m_iForeignWndHW margins.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace SOLVETOR.DockFloatNet
{
	/// <summary>
	/// A FloatFrame containing services or client toolbars that are dragged away from the application frame window
	/// </summary>
    internal class CMiFrameWnd : CBaseFrame
    {
        /// <summary>
        /// A list of all the current FloatFrames
        /// </summary>
        public static CArrayPtr m_pFloatFrames = new CArrayPtr();

        /// <summary>
        /// Unique ID for this frame
        /// </summary>
        public int m_iID = 0;
        /// <summary>
        /// The bar this frame was first attached for; in the non-general path MySizeChanged fills
        /// the client area with it, and Stretch casts it to DockFloatToolMenuBar.
        /// </summary>
        public DockFloatControl m_pFloatDockBar;
        /// <summary>
        /// The dock site whose Form, or the Form at the top of its control's parent chain, owns the
        /// floating window; AttachWindow takes it from the first bar when unset.
        /// </summary>
        public CBaseFrame m_pMainDockSite;

        public bool m_bLBDown;
        public bool m_bActive;
        /// <summary>
        /// Set by AttachWindow; it picks the multi-bar path in MySizeChanged, OnDblClick and
        /// StartResize.
        /// </summary>
        public bool m_bGeneral;
        /// <summary>
        /// DestroyFrame clears this while the window is disposed and sets it back afterwards, so
        /// code that reads it during the Dispose call sees false.
        /// </summary>
        public bool m_bDelete;

        /// <summary>
        /// Whether there should be a drag region on the FloatFrame
        /// If displaying a single DockChildControl with no DragLabel
        /// if this is false
        /// </summary>
        public bool m_bHaveCaption;

        /// <summary>
        /// The label for drag and drop
        /// </summary>
        public MiniDragLabel m_pMiniDragLabel;

        /// <summary>
        /// If the FloatFrame gets docked into a DockBar, there is an association
        /// betweeen it and its DockBar/FloatFrame, so that the floating position
        /// can be saved/restored.
        /// </summary>
        public short m_nFlags = 0;

        private Rectangle m_rcCurrentTrack;
        private Rectangle m_rcLastTrack;
        /// <summary>
        /// Hit-test code recorded by StartResize from wParam for non-general frames.
        /// </summary>
        private int m_iHitTest;
        /// <summary>
        /// Width last returned by GetResize in Stretch; a repeat of the same width skips the
        /// resize.
        /// </summary>
        private int m_iPreExtensionX = 0;
        private Size m_sizeLast = new Size();
        public Rectangle m_rcPin = new Rectangle();

        /// <summary>
        /// Saved floating position and size; -6000 in both members marks "nothing saved".
        /// CreateMiniObject, LoadPosition, CheckDestroyFrame and UpdatePosition write it, and
        /// AttachWindow and GetPosition read it.
        /// </summary>
        public Point m_prePoint;
        public Size m_preDimension;

        /// <summary>
        /// Only resets the track rectangles; m_prePoint and m_preDimension keep their default zero
        /// values here, so they are not marked with -6000.
        /// </summary>
        public CMiFrameWnd()
        {
            m_rcCurrentTrack = new Rectangle();
            m_rcLastTrack = new Rectangle();
        }

        /// <summary>
        /// Marks the saved position as unset, creates the four dock stacks and sets all four
        /// margins to the frame border size.
        /// </summary>
        public CMiFrameWnd(bool bDockMany)
            : base(bDockMany)
        {
            m_prePoint.X = m_prePoint.Y = -6000;
            m_preDimension.Width = m_preDimension.Height = -6000;
            m_bHaveCaption = false;
            m_pFloatDockBar = null;			// associated DockFloatControl
            m_pMiniDragLabel = null;		// associated drag region
            m_bLBDown = false;
            m_bGeneral = false;
            for (int i = 0; i < 4; i++)
            {
                // One DOCKSTACK per side; the layout and dock code below only ever reads stack 0.
                m_ppDockStacks[i] = new DOCKSTACK();
            }
            m_UserControl = null;
            m_bDelete = true;
            // Margins are indexed left, top, right, bottom, as the layout code subtracts [0]+[2]
            // from widths and [1]+[3] from heights; addDragArea later enlarges the top margin.
            m_iForeignWndHW[0] = m_sizeFrameBorder.Width;
            m_iForeignWndHW[1] = m_sizeFrameBorder.Height;
            m_iForeignWndHW[2] = m_sizeFrameBorder.Width;
            m_iForeignWndHW[3] = m_sizeFrameBorder.Height;
        }

        /// <summary>
        /// Creates a frame and copies prcBounds into its saved position when prcBounds has a real
        /// left and top. A fresh frame always passes the -6000 check on m_prePoint. Example:
        /// (50,60) with size 300x200 gives m_prePoint (50,60) and m_preDimension 300x200.
        /// </summary>
        internal static CMiFrameWnd CreateMiniObject(ref Rectangle prcBounds)
        {
            CMiFrameWnd pWnd = new CMiFrameWnd(false);
            if (prcBounds.Left != -6000 && prcBounds.Top != -6000
                && (pWnd.m_prePoint.X == -6000) && (pWnd.m_prePoint.Y == -6000))
            {
                pWnd.m_prePoint.X = prcBounds.Left;
                pWnd.m_prePoint.Y = prcBounds.Top;
                pWnd.m_preDimension.Width = prcBounds.Width;
                pWnd.m_preDimension.Height = prcBounds.Height;
            }
            // New frames from here go to the tail, while AttachWindow and PutToFront insert at
            // index 0.
            CMiFrameWnd.m_pFloatFrames.AddTail(pWnd);					//add to list at back
            return pWnd;
        }

        private int MiMesProc(int message, int wParam, int lParam)
        {
            return 0;
        }

        internal void Inactivate()
        {
            m_bActive = false;
            DrawCaption();
        }

        /// <summary>
        /// Both paths refresh the base frame's work area; only a non-general frame records the
        /// hit-test code, and it returns false while a general frame returns true.
        /// </summary>
        private bool StartResize(int wParam, int lParam)
        {
            if (m_bGeneral)
            {
                DockFrame.baseFrame.InitWorkArea();
                return true;
            }
            DockFrame.baseFrame.InitWorkArea();
            m_iHitTest = wParam;
            return false;
        }

        /// <summary>
        /// A general frame passes the double-click to the first visible bar found in the root block
        /// of section 0; otherwise it goes to the frame's own bar.
        /// </summary>
        private void OnDblClick()
        {
            if (m_bGeneral)
            {
                CDockBlock pTemp = ((DOCKSECTION)m_ppDockStacks[0].m_DockSection.m_ppPtr[0]).m_pDockState;
                CDockBlock pBlock = pTemp.FindFirstVisible();
                while (pBlock != null)
                {
                    pBlock.pfloatdockbar.OnDblClick();
                    pBlock = pTemp.FindFirstVisible();
                }
            }
            else
            {
                if (m_pFloatDockBar != null)
                {
                    m_pFloatDockBar.OnDblClick();
                }
            }
        }

        /// <summary>
        /// Non-general frames give the whole inset client area to their single bar and record the
        /// window's screen bounds as that bar's pre-floating position. General frames are laid out
        /// only when stack 0 holds exactly one section.
        /// </summary>
        public void MySizeChanged(ref Size sizeBorder, int iWidth, int iHeight)
        {
            Rectangle rc;
            if (!m_bGeneral)
            {
                // Docking is switched off first, because Windows Forms would otherwise override
                // the explicit Bounds set below.
                m_pFloatDockBar.Dock = DockStyle.None;
                rc = m_UserControl.ClientRectangle;
                // Example: a 200x100 client area with a 3x3 border gives the bar a rectangle at
                // (3,3) of size 194x94.
                rc.Inflate(-m_sizeFrameBorder.Width, -m_sizeFrameBorder.Height);
                m_pFloatDockBar.Bounds = rc;

                // Screen rectangle of the whole window, borders included, which becomes the bar's
                // remembered floating bounds.
                GetWindowRect(m_UserControl, ref rc);
                Size sizeTemp = new Size();
                sizeTemp.Width = rc.Width;
                sizeTemp.Height = rc.Height;
                m_pFloatDockBar.m_sizePreFloating = sizeTemp;
                Point ptTemp = new Point();
                ptTemp.X = rc.Left;
                ptTemp.Y = rc.Top;
                m_pFloatDockBar.m_ptPreFloating = ptTemp;
                return;
            }
            int x = 0;
            int y = 0;
            rc = m_UserControl.ClientRectangle;
            int iFrameWidth = rc.Width;
            int iFrameHeight = rc.Height;
            //baseFrame at least left bar is not empty
            int count = m_ppDockStacks[0].m_DockSection.GetCount();
            if (count == 1)												//for userform
            {
                // The label is a strip across the top inside the side borders, DragLabel.m_iDragHW
                // high.
                if (m_pMiniDragLabel != null)
                {
                    Rectangle rc1 = new Rectangle();
                    rc1.X = m_sizeFrameBorder.Width;
                    rc1.Width = iFrameWidth - 2 * m_sizeFrameBorder.Width;
                    rc1.Y = m_sizeFrameBorder.Height;
                    rc1.Height = DragLabel.m_iDragHW;
                    m_pMiniDragLabel.Bounds = rc1;
                }
                DOCKSECTION pSection = ((DOCKSECTION)m_ppDockStacks[0].m_DockSection.m_ppPtr[0]);
                // With a single section there is nothing to split, so the slider is collapsed to
                // zero size.
                if (pSection.m_pSliderWnd != null)
                {
                    pSection.m_pSliderWnd.Bounds = new Rectangle(0, 0, 0, 0);
                }
                // Section area is the client area minus the four margins; for example, a 200x150
                // client with margins (3,20,3,3) gives (3,20) of size 194x127.
                Rectangle rcLeft = new Rectangle();
                rcLeft.X = x + m_iForeignWndHW[0];
                rcLeft.Y = y + m_iForeignWndHW[1];
                rcLeft.Width = iFrameWidth - (m_iForeignWndHW[0] + m_iForeignWndHW[2]);
                rcLeft.Height = iFrameHeight - (m_iForeignWndHW[1] + m_iForeignWndHW[3]);
                pSection.m_rc = rcLeft;
                // ShrinkBlock fits the section's block tree into that rectangle, then ShrinkSecs
                // fits the left stack's sections.
                this.ShrinkBlock(pSection.m_pDockState, rcLeft, Window32AndCst.RIGHT_MOVE);
                ShrinkSecs(DockFloatControl.IDW_DOCKBAR_LEFT, -32767, Int16.MaxValue);
            }
        }

        private void OnGetMyMinMaxInfo(int pMMI)
        {
        }

        private void OnNcCalcSize()
        {
        }

        private void DrawCaption()
        {
        }

        /// <summary>
        /// Resizes the window while an edge is dragged. It measures from the pointer to the
        /// opposite window edge, asks the toolbar via GetResize for a size that fits, and applies
        /// it only when the width changes and the window keeps enough overlap with the work area.
        /// </summary>
        internal void Stretch(Point pt, int iDirection)
        {
            Rectangle rc = new Rectangle();
            GetWindowRect(m_UserControl, ref rc);
            Rectangle rcClient = m_UserControl.ClientRectangle;
            // ifoot is the caption height plus top and bottom borders, and iLR is both side
            // borders.
            int ifoot = Window32AndCst.MINI_CAPTION_HW + 2 * m_sizeFrameBorder.Height;
            int iLR = 2 * m_sizeFrameBorder.Width;
            int iDim = 0;
            bool bWidth = true;
            if (iDirection == SizeWnd.EASTSOUTH || iDirection == SizeWnd.EAST
                || iDirection == SizeWnd.EASTNORTH)
            {	//Calculate dim
                // Example: window left 100, pointer x 400, border width 3 gives iLR 6 and iDim
                // 297.
                iDim = pt.X - rc.Left - iLR / 2;//width including borders
            }
            else if (iDirection == SizeWnd.WESTSOUTH || iDirection == SizeWnd.WEST
                    || iDirection == SizeWnd.WESTNORTH)
            {
                iDim = rc.Right - pt.X - iLR / 2;
            }
            else if (iDirection == SizeWnd.SOUTH)
            {
                bWidth = false;		//stretch height
                iDim = pt.Y - rc.Top - ifoot;
            }
            else if (iDirection == SizeWnd.NORTH)
            {
                bWidth = false;		//stretch height
                iDim = rc.Bottom - pt.Y - ifoot;
            }

            Size size = new Size();
            size.Width = 0;
            ((DockFloatToolMenuBar)m_pFloatDockBar).GetResize(ref size, ref iDim, bWidth);
            // A zero width means GetResize proposed nothing, and the same width as last time would
            // be a redundant resize.
            if (size.Width == 0 || size.Width == m_iPreExtensionX)
            {
                return;
            }
            m_iPreExtensionX = size.Width;

            //include borders
            size.Width += iLR;
            size.Height += ifoot;
            // For west and north edges the opposite edge must stay put, so the left or top
            // coordinate moves by the new size.
            if (iDirection == SizeWnd.WEST || iDirection == SizeWnd.WESTNORTH
                || iDirection == SizeWnd.WESTSOUTH)
            {
                rc.X = rc.Right - size.Width;		//reverse stretch
            }
            else if (iDirection == SizeWnd.NORTH)				//If stretch down, does not need to change Bounds.X
            {											//because rc.X does not change
                rc.Y = rc.Bottom - size.Height;
            }
            // Applied only if the right edge is more than 15 px right of the work area's left, the
            // top is 15 px above its bottom, and the left is 15 px left of its right.
            if (size.Width + rc.X > m_rcWorkArea.Left + 15 &&
                rc.Y + 15 < m_rcWorkArea.Bottom && rc.Left + 15 < m_rcWorkArea.Right)
            {
                m_UserControl.Bounds = new Rectangle(rc.X, rc.Y, size.Width, size.Height);	//must on the screen
            }
        }

        private void EndDrag()
        {
            CancelLoop();
        }

        private void CancelLoop()
        {
        }

        /// <summary>
        /// The SizeWnd is created with the given owner and linked back to this frame through
        /// SetMiniFrame.
        /// </summary>
        internal void CreateEx(Control owner)
        {
            m_UserControl = new SizeWnd(owner);
            ((SizeWnd)m_UserControl).SetMiniFrame(this);
        }

        /// <summary>
        /// On first use this creates and places the window from the saved position, then reparents,
        /// shows and docks the bar in this frame. Attaching to an existing frame that now holds
        /// several visible bars adds the drag label.
        /// </summary>
        internal void AttachWindow(DockFloatControl pBar)
        {
            m_bGeneral = true;
            bool bCreatedFrame = false;
            Control ownerForm;

            if (m_UserControl == null)					//create a new one
            {
                if (m_pMainDockSite == null)
                {
                    // An already set dock site is kept, so later bars do not change the owner.
                    this.m_pMainDockSite = pBar.m_pDockSite;
                }

                m_pFloatDockBar = pBar;

                Rectangle rc = new Rectangle(0, 0, 0, 0);
                if (m_UserControl != null)
                {
                    m_UserControl.Text = pBar.Text;
                }
                m_bHaveCaption = true;
                bool bExist = false;
                // The frame appears in the global list only once and goes in at the front.
                int iCount = m_pFloatFrames.GetCount();
                for (int i = 0; i < iCount; i++)
                {
                    if (m_pFloatFrames.m_ppPtr[i] == this)
                    {
                        bExist = true;
                        break;
                    }
                }
                if (!bExist)
                {
                    m_pFloatFrames.AddAt(this, 0);				//in the front
                }
                // With no saved data the bar's pre-floating bounds are adopted; otherwise the
                // frame's saved bounds overwrite the bar's, so both agree.
                if (m_preDimension.Width == -6000 && m_preDimension.Height == -6000)
                {	//No data in the file
                    m_preDimension = pBar.m_sizePreFloating;
                    m_prePoint = pBar.m_ptPreFloating;
                }
                else
                {
                    pBar.m_ptPreFloating = m_prePoint;
                    pBar.m_sizePreFloating = m_preDimension;
                }
                rc.X = m_prePoint.X;
                rc.Y = m_prePoint.Y;
                rc.Width = m_preDimension.Width;
                rc.Height = m_preDimension.Height;

                // Owner stays null when neither the dock site's control nor its top-level control
                // is a Form.
                ownerForm = null;
                if (m_pMainDockSite.m_UserControl != null)
                {
                    if (m_pMainDockSite.m_UserControl is Form)
                    {
                        ownerForm = (Form)m_pMainDockSite.m_UserControl;
                    }
					//m_pMainDockSite.m_UserControl can be currently UserControl on main form that docks others ones
					//to fix bounds of FloatFrame for this case
                    else
                    {
                        Control pPUserControlOnForm = m_pMainDockSite.m_UserControl.TopLevelControl;
                        if (pPUserControlOnForm is Form)
                        {
                            ownerForm = (Form)pPUserControlOnForm;
                        }
                    }
                }

                this.CreateEx(ownerForm);

                //add the width of border of toolbar
                rc.Width += 4;
                m_UserControl.Bounds = rc;
                bCreatedFrame = true;
            }
            // The bar is reparented and shown before DockControlBar puts it into this frame's dock
            // structure.
            pBar.m_bRun = true;
            pBar.SetParent(this.m_UserControl);

            pBar.HideOrShow(true);

            pBar.m_pCurDockFrame = this;

            DOCKSECTION pSection = null;
            this.DockControlBar(pBar, out pSection);

            // A newly created window is made visible only after the bar is docked and the width
            // restored.
            if (bCreatedFrame)
            {
                Rectangle rctmp = m_UserControl.Bounds;
                rctmp.Width -= 4;
                m_UserControl.Bounds = rctmp;
                m_UserControl.Visible = true;
            }

            if (pBar.m_pCurBlock != null && pBar.m_pCurBlock.pdragtab != null)
            {
                pBar.m_pCurBlock.pdragtab.Relayout();
            }

            //if there are two controls, add draglabel
            if (!bCreatedFrame && MultiChildren(null, true))
            {
                addDragArea();
            }
        }

        /// <summary>
        /// After disposal the window reference is nulled, so the next AttachWindow builds a new
        /// window.
        /// </summary>
        private void DestroyFrame()
        {
            m_bDelete = false;
            m_UserControl.Dispose();
            m_bDelete = true;
            m_UserControl = null;
            m_bLBDown = false;
        }

        /// <summary>
        /// When section 0 is hidden, the window's screen bounds are saved before it is destroyed.
        /// DestroyFrame does not remove the frame from m_pFloatFrames, so the saved position is
        /// reused later.
        /// </summary>
        public override void CheckDestroyFrame()
        {
            DOCKSECTION pSection = (DOCKSECTION)m_ppDockStacks[0].m_DockSection.m_ppPtr[0];
            if (!pSection.m_bVisible)
            {
                Rectangle rc = new Rectangle();
                GetWindowRect(m_UserControl, ref rc);
                m_prePoint.X = rc.Left;
                m_prePoint.Y = rc.Top;
                m_preDimension.Width = rc.Width;
                m_preDimension.Height = rc.Height;
                DestroyFrame();
            }
        }

        /// <summary>
        /// Walks up the parent chain from the form's active control to the first DockFloatControl,
        /// activates it and has the base frame inactivate the other docked bars. The cast requires
        /// the frame window to be a Form.
        /// </summary>
        internal void ActivateDF()
        {
            ActivateDragLabel(true);
            //set focus on child control
            Form parentForm = (Form)m_UserControl;
            Control childControl = parentForm.ActiveControl;

            while (childControl != null)
            {
                if (childControl is DockFloatControl)
                {
                    ((DockFloatControl)childControl).SetActive();
                    DockFrame.baseFrame.InactivateDocked((DockFloatControl)childControl, false);
                    break;
                }
                childControl = childControl.Parent;
            }
        }

        /// <summary>
        /// Invalidates the label only when its state actually changes; without a label nothing
        /// happens.
        /// </summary>
        internal void ActivateDragLabel(bool bActive)
        {
            if(m_pMiniDragLabel != null)
            {
                if(bActive && m_pMiniDragLabel.m_iActive  == DockFloatControl.ACTIVE)
                {
                    return;
                }
                if(!bActive && m_pMiniDragLabel.m_iActive == 0)
                {
                    return;
                }
                if (bActive)
                {
                    m_pMiniDragLabel.m_iActive = DockFloatControl.ACTIVE;
                }
                else
                {
                    m_pMiniDragLabel.m_iActive = 0;
                }
                m_pMiniDragLabel.Invalidate();
            }
        }

        /// <summary>
        /// Switches the frame from a plain caption to a drag label. It clears the window title,
        /// adds the label as a child, raises the top margin to label height plus border, and lays
        /// out again. A second call returns early.
        /// </summary>
        internal void addDragArea()
        {
            if (m_pMiniDragLabel != null)
            {	//already exist
                return;
            }

            m_bHaveCaption = false;
            m_UserControl.Text = "";
            Rectangle rc = new Rectangle();
            GetWindowRect(m_UserControl, ref rc);
            this.m_UserControl.Bounds = rc;
            m_pMiniDragLabel = new MiniDragLabel();

            //set parent
            m_pMiniDragLabel.Parent = m_UserControl;

            m_pMiniDragLabel.m_pMiniFrame = this;
            m_iForeignWndHW[1] = m_pMiniDragLabel.Height + m_sizeFrameBorder.Height;
            
            //Redraws
            Size size = new Size();
            MySizeChanged(ref size, 0, 0);
        }

        /// <summary>
        /// Returns the dock style for a bar dragged over this frame, or 255 when it cannot dock. A
        /// pointer on an edge of the whole client area docks the bar along that edge, or as a tab
        /// onto the single child when the edge is the top and the frame has a plain caption.
        /// Otherwise CheckDockCondition looks for a sibling bar to dock beside.
        /// </summary>
        public override byte CanDock(CTmpDockContext pContext, CDockCheck pCheckInterface, Point ptMove, ref Size pShowSize)
        {
            if (m_UserControl == null)						//canDock - delay create
            {
                return 255;
            }
            if (!pContext.m_bGeneral)
            {
                return 255;
            }

            Rectangle pDockWin_rc = pContext.m_rcWindow;			//receive my rect
            int height = pDockWin_rc.Height;	//height where to be docked
            int width = pDockWin_rc.Width;
            // smallDim is the smaller side of the dragged bar's rectangle; for example, 120x300
            // gives 120, and it is passed on to GetSize.
            int smallDim = width < height ? width : height;
            pContext.m_bNewSec = false;
            pShowSize.Width = width;
            pShowSize.Height = height;

            Rectangle myRect = new Rectangle();
            GetWindowRect(m_UserControl, ref myRect);

            // When DockToItself returns false, the style it left in the context is the answer.
            if (!DockToItself(pContext, ref pShowSize, width, height, ref pDockWin_rc, ptMove))
            {
                return pContext.m_btDockStyle;
            }

            Rectangle clientRect = this.m_UserControl.ClientRectangle;
            //y begin to draw, top v
            clientRect.X += m_iForeignWndHW[0];
            clientRect.Width -= m_iForeignWndHW[0] + m_iForeignWndHW[2];
            clientRect.Y += m_iForeignWndHW[1];
            clientRect.Height -= m_iForeignWndHW[1] + m_iForeignWndHW[3];
            // The drag strip height is removed as well only when the top margin is exactly 4.
            if (m_iForeignWndHW[1] == 4)
            {
                clientRect.Y += DragLabel.m_iDragHW;
                clientRect.Height -= DragLabel.m_iDragHW;
            }
            clientRect = this.m_UserControl.RectangleToScreen(clientRect);
            byte btAlignInBlock = AlignRect(ref clientRect, ptMove);

            pContext.m_iSecIndex = 0;
            pContext.m_pBlock = null;

            pContext.m_btDockStyle = 255;		//error - cannot dock
            // An even alignment code means a frame edge, and the dock style is half of it; for
            // example, code 6 gives style 3.
            if (btAlignInBlock != 255 && (btAlignInBlock % 2 == 0))
            {
                pContext.m_btDockStyle = (byte)(btAlignInBlock / 2);
                // A plain-caption frame holds one visible bar, so dropping on its top edge docks
                // onto that bar and takes its size. Dropping a bar onto itself is rejected.
                if (m_bHaveCaption && pContext.m_btDockStyle == DockFloatControl.IDW_DOCKBAR_TOP)
                {
                    pContext.m_pDockTo = this.GetSingleChild();
                    if (pContext.m_pDockTo != pContext.m_pBar)
                    {
                        Rectangle rc1 = new Rectangle();
                        GetWindowRect(pContext.m_pDockTo, ref rc1);
                        pShowSize.Width = rc1.Width;
                        pShowSize.Height = rc1.Height;
                        pContext.m_bDockToCaption = true;
                        pContext.m_btDockStyle = 0;

                        GetDockLeftTop(pContext, ref rc1, ref pShowSize);
                    }
                    else
                    {
                        pContext.m_btDockStyle = 255;
                    }
                }
                else
                {
                    pCheckInterface.GetSize(ref pShowSize, smallDim, ref clientRect, false);

                    pContext.m_bNewSec = true;				//reposition
                    if (pContext.m_btDockStyle == DockFloatControl.IDW_DOCKBAR_TOP
                        || pContext.m_btDockStyle == DockFloatControl.IDW_DOCKBAR_BOTTOM)
                    {
                        // A proposed size larger than the frame is cut to half of it; for example,
                        // a 300 px wide frame and a 350 px proposal give 150.
                        if (myRect.Height - Window32AndCst.MINI_CAPTION_HW < pShowSize.Height)
                        {
                            pShowSize.Height = (myRect.Height - Window32AndCst.MINI_CAPTION_HW) / 2;
                        }
                    }
                    else
                    {
                        if (myRect.Width < pShowSize.Width)
                        {
                            pShowSize.Width = myRect.Width / 2;
                        }
                    }
                    GetDockLeftTop(pContext, ref clientRect, ref pShowSize);
                }
                return pContext.m_btDockStyle;
            }

            byte btAlign = 0;
            DockFloatControl pBarSible = null;

            DockFloatControl pBarSible2 = null;
            int iSecIndex2 = 0;
            btAlign = CheckDockCondition(pContext, 0, ptMove, ref pShowSize, smallDim, out pBarSible2, ref iSecIndex2);
            if (btAlign != 255)
            {
                // Only an odd code keeps the sibling bar found; an even code leaves pBarSible
                // null.
                if ((btAlign + 1) % 2 == 0)		//classical window
                {
                    pBarSible = pBarSible2;
                }
            }
            else
            {
                return 255;
            }

            // A bar cannot be docked beside itself.
            if (pContext.m_pBar == pBarSible)
            {
                pContext.m_btDockStyle = 255;
                return 255;
            }

            pContext.m_btDockStyle = (byte)(btAlign / 2);
            //for small windows
            if (pBarSible != null)
            {
                pCheckInterface.GetSize(ref pShowSize, smallDim, ref clientRect, true);
            }
            else
            {
                // Without a sibling, the reference rectangle becomes the current show size placed
                // at the origin.
                clientRect.X = clientRect.Y = 0;
                clientRect.Width = pShowSize.Width;
                clientRect.Height = pShowSize.Height;
                pCheckInterface.GetSize(ref pShowSize, smallDim, ref clientRect, false);
            }

            pCheckInterface.SaveParm(0, pBarSible, (byte)(btAlign / 2));
            // SaveParm stores the pending dock parameters; if the context still has no block
            // afterwards, the drop is rejected.
            if (pContext.m_pBlock == null)		//error
            {
                pContext.m_btDockStyle = 255;
                return 255;
            }
            return pContext.m_btDockStyle;
        }

        /// <summary>
        /// Client area minus the margins, with the drag strip height also removed when
        /// m_bHaveCaption is set. Example: client 200x150 and margins of 3 give (3,3) 194x144
        /// before that subtraction.
        /// </summary>
        public override void GetRealClient(ref Rectangle rc)
        {
            rc = this.m_UserControl.ClientRectangle;
            //y begin to draw, top v
            rc.X += m_iForeignWndHW[0];
            rc.Width -= m_iForeignWndHW[0] + m_iForeignWndHW[2];
            if (m_bHaveCaption)
            {
                rc.Y += DragLabel.m_iDragHW + m_iForeignWndHW[1];
                rc.Height -= DragLabel.m_iDragHW + m_iForeignWndHW[1] + m_iForeignWndHW[3];
            }
            else
            {
                rc.Y += m_iForeignWndHW[1];
                rc.Height -= m_iForeignWndHW[1] + m_iForeignWndHW[3];
            }
        }

        /// <summary>
        /// When fewer than two visible bars remain apart from pBar, the frame returns to
        /// plain-caption mode. It drops the drag label, sets the top margin back to the border
        /// height and lays out again if the window still exists.
        /// </summary>
        public override void AfterRemoveDockBar(DockFloatControl pBar)
        {
            if (!MultiChildren(pBar, true))
            {
                //Remove drag area for one child bars
                //Size the float window to no have space for the drag area
                m_bHaveCaption = true;
                if (m_pMiniDragLabel != null)
                {
                    m_pMiniDragLabel.Dispose();
                    m_pMiniDragLabel = null;
                }
                m_iForeignWndHW[1] = m_sizeFrameBorder.Height;
                
                //Redraws
                if (m_UserControl != null)
                {
                    Size size = new Size();
                    MySizeChanged(ref size, 0, 0);
                }
            }
        }

        /// <summary>
        /// True only when the root block of section 0 reports at least two children for the given
        /// bar and visibility arguments; an empty stack gives false.
        /// </summary>
        internal bool MultiChildren(DockFloatControl pBar, bool bVisible)
        {
            int iNum = 0;
            CDockBlock pBlock = null;
            int count = m_ppDockStacks[0].m_DockSection.GetCount();
            if (count < 1)
            {
                return false;
            }
            pBlock = ((DOCKSECTION)m_ppDockStacks[0].m_DockSection.m_ppPtr[0]).m_pDockState;
            iNum = pBlock.MultiChildren(pBar, bVisible);
            if (iNum < 2)
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// Returns the bar of the first visible block under section 0's root, or null when there is
        /// none.
        /// </summary>
        private DockFloatControl GetSingleChild()
        {
            CDockBlock pBlock = null;
            int count = m_ppDockStacks[0].m_DockSection.GetCount();
            if (count < 1)
            {
                return null;
            }
            pBlock = ((DOCKSECTION)m_ppDockStacks[0].m_DockSection.m_ppPtr[0]).m_pDockState;
            CDockBlock pTemp = pBlock.FindFirstVisible();
            if (pTemp != null)
            {
                return pTemp.pfloatdockbar;
            }
            return null;
        }

        /// <summary>
        /// The window title shows the bar's caption only while the frame holds fewer than two
        /// visible bars; with more, the drag label takes that role.
        /// </summary>
        internal void SetCaption(DockFloatControl pBar)
        {
            if (!MultiChildren(null, true))
            {
                m_UserControl.Text = pBar.m_szCaption;
            }
        }

        /// <summary>
        /// Does nothing when pRC's left or top is -6000. Otherwise each unset pair falls back to a
        /// default: position (100,100) and size 200x200. A saved point with no saved size gives the
        /// saved point with 200x200.
        /// </summary>
        public void GetPosition(ref Rectangle pRC)
        {
            if (pRC.Left != -6000 && pRC.Top != -6000)
            {
                if (m_prePoint.X != -6000 && m_prePoint.Y != -6000)
                {
                    pRC.X = m_prePoint.X;
                    pRC.Y = m_prePoint.Y;
                }
                else
                {
                    pRC.X = 100;
                    pRC.Y = 100;
                }
                if (m_preDimension.Width != -6000 && m_preDimension.Height != -6000)
                {
                    pRC.Width = m_preDimension.Width;
                    pRC.Height = m_preDimension.Height;
                }
                else
                {
                    pRC.Width = 200;
                    pRC.Height = 200;
                }
            }
        }

        /// <summary>
        /// Copies the window's current screen bounds into the saved position.
        /// </summary>
        private void UpdatePosition()
        {
            Rectangle rc = new Rectangle();
            GetWindowRect(m_UserControl, ref rc);
            m_prePoint.X = rc.Left;
            m_prePoint.Y = rc.Top;
            m_preDimension.Width = rc.Width;
            m_preDimension.Height = rc.Height;
        }

        /// <summary>
        /// Edges are turned into a size; for example, (10,20,310,220) gives point (10,20) and size
        /// 300x200.
        /// </summary>
        public void LoadPosition(Int32 iLeft, int iTop, int iRight, int iBottom)
        {
            m_prePoint.X = iLeft;
            m_prePoint.Y = iTop;
            m_preDimension.Width = iRight - iLeft;
            m_preDimension.Height = iBottom - iTop;
        }

        /// <summary>
        /// Inserts a block group into section 0's root block on the context's side, before the
        /// existing content for top and left. The context is then reset to style 0 and the group's
        /// section index is set to 0 for this frame.
        /// </summary>
        internal void InsertMiniGroup(CDockBlock pMiniBlock, CTmpDockContext pContext, ref Size pDockSize)
        {
            DOCKSECTION pSection = (DOCKSECTION)m_ppDockStacks[0].m_DockSection.m_ppPtr[0];
            CDockBlock pRoot = pSection.m_pDockState;
            bool bInsertBefore = false;

            if (pContext.m_btDockStyle == DockFloatControl.IDW_DOCKBAR_TOP ||
                pContext.m_btDockStyle == DockFloatControl.IDW_DOCKBAR_LEFT)
            {
                bInsertBefore = true;
            }

            pContext.m_iSecIndex = 0;		//left corresponding FloatFrame
            pRoot.InsertBlock(pMiniBlock, pContext.m_btDockStyle,
                bInsertBefore, pDockSize);

            pContext.m_btDockStyle = 0;		//stretch only
            pMiniBlock.SetSecIndex(0, this);
        }

        /// <summary>
        /// Wraps the dragged bar in a new block and inserts it into section 0's root on the chosen
        /// side. The bar's dock style is recorded as IDW_DOCKBAR_LEFT whatever edge it was inserted
        /// at.
        /// </summary>
        internal void DockToEdge(CTmpDockContext pContext, ref Size pDockSize)
        {
            DOCKSECTION pSection = (DOCKSECTION)m_ppDockStacks[0].m_DockSection.m_ppPtr[0];
            CDockBlock pRoot = pSection.m_pDockState;
            pContext.m_pBar.m_iCurSecIndex = 0;

            bool bInsertBefore = false;
            if (pContext.m_btDockStyle == DockFloatControl.IDW_DOCKBAR_TOP ||
                pContext.m_btDockStyle == DockFloatControl.IDW_DOCKBAR_LEFT)
            {
                bInsertBefore = true;
            }

            CDockBlock pBlock = new CDockBlock();
            pBlock.pfloatdockbar = pContext.m_pBar;
            pContext.m_pBar.m_pCurBlock = pBlock;
            pRoot.InsertBlock(pBlock, pContext.m_btDockStyle, bInsertBefore, pDockSize);

            pContext.m_pBar.m_btCurDockStyle = DockFloatControl.IDW_DOCKBAR_LEFT;
        }

        public void CheckDelete()
        {
            for (int i = CMiFrameWnd.m_pFloatFrames.GetCount(), j = 0; j < i; j++)
            {
                if (CMiFrameWnd.m_pFloatFrames.m_ppPtr[j] == this)
                {
                    return;
                }
            }
        }

        /// <summary>
        /// After the base removal, the frame leaves the global list when its stack has no section.
        /// It also leaves when section 0's root has no children, no bar and no persist info.
        /// Persist info keeps the frame listed so its layout can be restored.
        /// </summary>
        public override void PermRemove(DockFloatControl pFloatDockBar)
        {
            base.PermRemove(pFloatDockBar);
            int size = this.m_ppDockStacks[0].m_DockSection.GetCount();
            if (size > 0)	//EmptyWindow without docked, not in m_pFloatFrames
            {
                DOCKSECTION pSection = (DOCKSECTION)m_ppDockStacks[0].m_DockSection.m_ppPtr[0];
                if (pSection.m_pDockState.pfchild == null
                    && pSection.m_pDockState.pschild == null
                    && pSection.m_pDockState.pfloatdockbar == null
                    && (pSection.m_pDockState.m_pPersistInfoList == null
                    || ((pSection.m_pDockState.m_pPersistInfoList != null)
                    && pSection.m_pDockState.m_pPersistInfoList.GetCount() < 1)))
                {	//no data, delete persist info
                    int iSize = m_pFloatFrames.GetCount();
                    for (int i = 0; i < iSize; i++)
                    {
                        if (m_pFloatFrames.m_ppPtr[i] == this)
                        {
                            m_pFloatFrames.RemoveAt(i);	//free mini object
                            return;
                        }
                    }
                }
            }
            else
            {
                int iSize = m_pFloatFrames.GetCount();
                for (int i = 0; i < iSize; i++)
                {
                    if (m_pFloatFrames.m_ppPtr[i] == this)
                    {
                        m_pFloatFrames.RemoveAt(i);	//free mini object
                        return;
                    }
                }
            }
        }

        /// <summary>
        /// Moves this frame to index 0 of the global list; a frame not yet listed is simply
        /// inserted there.
        /// </summary>
        private void PutToFront()
        {
            //Find
            int iSize = m_pFloatFrames.GetCount();
            for (int i = 0; i < iSize; i++)
            {
                if (m_pFloatFrames.m_ppPtr[i] == this)
                {
                    m_pFloatFrames.RemoveAt(i);
                    break;
                }
            }
            m_pFloatFrames.AddAt(this, 0);
        }
    }
}
