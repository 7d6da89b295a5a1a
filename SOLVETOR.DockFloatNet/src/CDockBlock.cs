/*
 * Maintains a binary split tree of docking blocks. Each split divides its area between a first and
 * a second child, and each leaf shows one docked window, optionally with a tab strip for several
 * windows sharing the leaf. InsertBlock makes a new split by moving the old contents into a new
 * child, and sizes the pair through CalculateRatio from rectangles gathered by GetBlockRect.
 * Windows keep back-references to their current and previous block and frame, so the methods that
 * move contents between blocks rewrite those references. Each leaf's CPersistInfo list records
 * which windows belong to it and in what order, which drives tab indexing, while CheckDockInBlock
 * probes the tree for the block and edge under a point.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace SOLVETOR.DockFloatNet {
    /// <summary>
    /// A block with either child set is a split and otherwise a leaf; a leaf shows pfloatdockbar
    /// and, when it holds several windows, a CDragTab strip whose active tab is that bar.
    /// </summary>
    internal class CDockBlock {
        /// <summary>
        /// Null only for the root; AdjustParent and CheckIfAllEmpty rely on this to detect the top
        /// of the tree.
        /// </summary>
        public CDockBlock pparent;//父亲
        /// <summary>
        /// When either child is set, GetBlockRect and CheckDockInBlock recurse into the children
        /// and ignore this block's own pfloatdockbar.
        /// </summary>
        public CDockBlock pfchild;//左儿子或者上儿子
        public CDockBlock pschild;//右儿子或者下儿子
        public byte btstyle;//本块样式包括停靠区域和 对齐方式
        /// <summary>
        /// InsertBlock gives the first child LEFT or TOP and the second RIGHT or BOTTOM;
        /// GetBlockRect and FindBlockOrder swap the pair when the second child carries LEFT or TOP.
        /// </summary>
        public byte btalign;//卢用于存储本块是左右儿子还是上下，默认为左
        /// <summary>
        /// Empty blocks are skipped by GetWindows, MultiChildren, RemoveFromBlock, RefreshNewLink
        /// and hit testing, and AdjustParent propagates emptiness upward.
        /// </summary>
        public bool bempty;   //本块是否显示
        public bool bregempty;
        /// <summary>
        /// CalculateRatio stores the first child's extent divided by the second's; it stays 1.0
        /// when the sizes cannot be derived.
        /// </summary>
        public float fratio;    //本块的比例 小于1的话是 做儿子大 反之是右
        /// <summary>
        /// InsertBlock and RemoveFromBlock write whichever block owns this slider into the slider's
        /// m_pDockBlock.
        /// </summary>
        public CBaseSliderWnd pminsliderwnd;//当本块最小化时的对象
        /// <summary>
        /// The window a leaf displays; for a tab group it is the active tab. InsertBlock clears it
        /// when the block becomes a split.
        /// </summary>
        public DockFloatControl pfloatdockbar;
        public string sztitle;//当本块最小化时本快的显示文字
        public Rectangle prc;   //边界改变时使用的
        public int idockleft;   //当窗口停靠在边沿的时候设置为1 用于设置比例为1
        public int idocktop;    
        public Size sizedock;   //当dck分开时使用的
        public bool previsible;//刷新滚动条时用的none
        public int ifdtype;     //没有用 none
        /// <summary>
        /// Treated as holding several windows only when m_Tabs has more than one entry; with one
        /// tab the block behaves as a single-window leaf.
        /// </summary>
        public CDragTab pdragtab; //本块里不止一个窗口时使用的

        public int dwmisc;        //misc 会一直保存在 CDockBlock 中当在最近的文件窗口恢复
        /// <summary>
        /// Created on first use; while it is null the lookups return 0, -1 or false and the update
        /// methods do nothing.
        /// </summary>
        public CArrayPtr m_pPersistInfoList; //用于保存 CPersistInfo 的列表当文件窗口变为使用状态时用到

        /// <summary>
        /// Records a restorable entry that carries a token but no bar reference. Floating sizes of
        /// 10 or less are replaced by 200, so (5, 300) is stored as 200 by 300.
        /// </summary>
        public void AddToPersist(string sToken, int dwMisc, Point ptFloat, int iFloatX, int iFloatY, int iFormLeftTop, int iFormWH) {
            CPersistInfo cp = new CPersistInfo();
            cp.m_sToken = sToken;
            cp.m_dwMisc = dwMisc;
            cp.m_ptFloating.X = ptFloat.X;
            cp.m_ptFloating.Y = ptFloat.Y;
            if(iFloatX <= 10) {
                iFloatX = 200;
            }
            if(iFloatY <= 10) {
                iFloatY = 200;
            }
            cp.m_sizeFloating.Width = iFloatX;
            cp.m_sizeFloating.Height = iFloatY;
            cp.m_iFormLeftTop = iFormLeftTop;
            cp.m_iFormWH = iFormWH;
            if(this.m_pPersistInfoList == null) {
                this.m_pPersistInfoList = new CArrayPtr();
            }
            this.m_pPersistInfoList.AddTail(cp);
        }

        /// <summary>
        /// Collects docked windows depth first, first child before second, so pList follows tree
        /// order. A leaf with more than one tab contributes every tab's bar in strip order; any
        /// other visible leaf contributes its pfloatdockbar.
        /// </summary>
        public void GetWindows(CArrayPtr pList) {
            if(pfchild != null) {
                pfchild.GetWindows(pList);
            }
            if(pschild != null) {
                pschild.GetWindows(pList);
            }
            if(pfchild == null && pschild == null && bempty == false) {
                if(pdragtab != null && pdragtab.m_Tabs.GetCount() > 1) {
                    int size = pdragtab.m_Tabs.GetCount();
                    for(int i = 0; i < size; i++) {
                        pList.AddTail(((CTabPosText)pdragtab.m_Tabs.m_ppPtr[i]).m_pBar);
                    }
                } else {
                    pList.AddTail(pfloatdockbar);
                }
            }
        }

        /// <summary>
        /// Counts visible leaves whose shown bar is not pBar, stopping the recursion once the count
        /// reaches 2, so a result of 2 or more means several windows. With bVisible false a tabbed
        /// leaf adds 2 extra: one other leaf with three tabs gives 1 + 2 = 3. A leaf whose shown
        /// bar is pBar is not counted even if it holds other tabs.
        /// </summary>
        public int MultiChildren(DockFloatControl pBar, bool bVisible) {
            int iChild = 0;//孩子的数量
            if(pfchild != null) {
                iChild += pfchild.MultiChildren(pBar, bVisible);
            }
            // Once the first subtree has found two, the second subtree is not visited.
            if(iChild >= 2) {
                return iChild;
            }
            if(pschild != null) {
                iChild += pschild.MultiChildren(pBar, bVisible);
            }
            if(iChild >= 2) {
                return iChild;
            }
            //have none child
            if(pfchild == null && pschild == null && bempty == false && pfloatdockbar != null && pfloatdockbar != pBar) {
                iChild++;
                if(bVisible == false && pdragtab != null && pdragtab.m_Tabs.GetCount() > 1) {
                    //多重窗口 返回不为1
                    iChild += 2;
                    return iChild;
                }
            }
            return iChild;
        }
        /// <summary>
        /// Rebinds a subtree to pFrame. Minimized slider windows are pointed at the frame,
        /// reparented into its component, shown and brought to front, and each visible leaf's bar
        /// gets this block, btDockStyle and pFrame as its current placement.
        /// </summary>
        public void RefreshNewLink(CBaseFrame pFrame, byte btDockStyle) {
            if(pminsliderwnd != null) {
                ((CSliderWnd)pminsliderwnd).m_pDockFrame = pFrame;
                pminsliderwnd.Parent = pFrame.GetComponent();
                pminsliderwnd.Visible = true;
                pminsliderwnd.BringToFront();
            }
            // Only non-empty children are descended into, so bars in hidden blocks keep their old
            // links.
            if(pfchild != null && pfchild.bempty == false) {
                pfchild.RefreshNewLink(pFrame, btDockStyle);
            }
            if(pschild != null && pschild.bempty == false) {
                pschild.RefreshNewLink(pFrame, btDockStyle);
            } else if(pschild == null && bempty == false && pfloatdockbar != null) {
                // Leaf case, taken when there is no second child, the block is visible and it
                // holds a bar.
                pfloatdockbar.m_pCurBlock = this;
                pfloatdockbar.m_btCurDockStyle = btDockStyle;
                pfloatdockbar.m_pCurDockFrame = pFrame;
                //here add TabToSave
                if(pdragtab != null && pdragtab.m_Tabs.GetCount() > 1) {
                    if(this.m_pPersistInfoList == null) {
                        m_pPersistInfoList = new CArrayPtr();
                    }
                    // For a tab group, every tab's bar is linked the same way and appended to the
                    // persist list as a bar-only entry, which lets FindIndex and UpdateBlock find
                    // it.
                    int size = pdragtab.m_Tabs.GetCount();
                    for(int i = 0; i < size; i++) {
                        DockFloatControl pBar = ((CTabPosText)pdragtab.m_Tabs.m_ppPtr[i]).m_pBar;
                        CPersistInfo pp = new CPersistInfo();
                        pBar.m_btCurDockStyle = btDockStyle;
                        pp.m_pBar = pBar;
                        pBar.m_pCurDockFrame = pFrame;
                        m_pPersistInfoList.AddTail(pp);
                        pBar.m_pCurBlock = this;
                    }
                }
            }
        }

        /// <summary>
        /// Walks up from this block and marks each ancestor empty while that ancestor's other child
        /// is missing or empty; it stops at the first ancestor whose other child is visible.
        /// Returns true when the walk passed the root, so the root and every block on the path are
        /// now empty. This block's own bempty is not changed.
        /// </summary>
        public bool AdjustParent() {
            bool bAllEmpty = false;
            CDockBlock prevBlock = pparent;
            CDockBlock curBlock = this;
            while(prevBlock!=null){
                CDockBlock sibBlock = null;
                // The sibling is whichever child of prevBlock is not curBlock. If only curBlock is
                // present, sibBlock stays null and the ancestor is marked empty as well.
                if(prevBlock.pfchild != null && prevBlock.pfchild!=curBlock) {
                    sibBlock = prevBlock.pfchild;
                } else if(prevBlock.pschild != null && prevBlock.pschild!=curBlock) {
                    sibBlock = prevBlock.pschild;
                }
                if(sibBlock != null && sibBlock.bempty == false) {
                    break;
                }
                //没有退出并且sibBlock为空或者不可见
                prevBlock.bempty = true;
                curBlock = prevBlock;
                prevBlock = prevBlock.pparent;
            }
            //到这里如果curBlock是最大的块的话，则有prevBlock==null
            //如果不是，则prevBlock不为空
            if(prevBlock == null) {//curBlock是最大的块
                bAllEmpty=true;
            }
            return bAllEmpty;
        }
        /// <summary>
        /// copy the visible parts of the block
        /// </summary>
        public void RemoveFromBlock(CDockBlock pBlock) {
            // Rebuilds pBlock's visible subtree under this block with newly created child blocks,
            // recursing only into non-empty children. The persist list is not copied. The drag tab
            // is carried over only when it has more than one tab, and then its m_pDockBlock is
            // pointed here.
            CDockBlock pNewBlock = null;
            if(pBlock != null) {
                btstyle = pBlock.btstyle;
                btalign = pBlock.btalign;
                fratio = pBlock.fratio;
                bempty = pBlock.bempty;
                pminsliderwnd = pBlock.pminsliderwnd;
                // The minimized slider is handed to this block, hidden and parented to
                // DockFrame.baseFrame.m_UserControl.
                if(pminsliderwnd != null) {
                    ((CSliderWnd)pminsliderwnd).m_pDockBlock = this;
                    if(pminsliderwnd != null) {
                        pminsliderwnd.Visible = false;
                        pminsliderwnd.Parent = DockFrame.baseFrame.m_UserControl;
                    }
                }
                if(pBlock.pfchild != null && pBlock.pfchild.bempty == false) {
                    pNewBlock = new CDockBlock();
                    this.pfchild = pNewBlock;
                    pNewBlock.pparent = this;
                    pNewBlock.RemoveFromBlock(pBlock.pfchild);
                }
                if(pBlock.pschild != null && pBlock.pschild.bempty == false) {
                    pNewBlock = new CDockBlock();
                    this.pschild = pNewBlock;
                    pNewBlock.pparent = this;
                    pNewBlock.RemoveFromBlock(pBlock.pschild);
                } else if(pBlock.pschild==null && pBlock.bempty==false&&pBlock.pfloatdockbar!=null) {
                    // Leaf copy, reached only when the source has no second child at all. A source
                    // whose second child exists but is empty copies neither that child nor the
                    // bar.
                    this.pfloatdockbar = pBlock.pfloatdockbar;
                    btstyle = pBlock.btstyle;
                    btalign = pBlock.btalign;
                    fratio = pBlock.fratio;
                    bempty = pBlock.bempty;
                    if(pBlock.pdragtab != null && pBlock.pdragtab.m_Tabs.GetCount() > 1) {
                        this.pdragtab = pBlock.pdragtab;
                        this.pdragtab.m_pDockBlock = this;
                    }
                }
            }
        }

        //插入块
        //并把 pNewBlock 的块设置为空
        internal void InsertBlock(CDockBlock pNewBlock, byte btStyle, bool bFirst, Size pDockSize) {
                // Splits this block in two. tmpBlock takes over everything this block held and
                // becomes one child, and pNewBlock becomes the other. This block then turns into a
                // split with no bar, tab strip, slider or persist list.
                CDockBlock tmpBlock = new CDockBlock();//记录插入点块的状态
                CDockBlock pWantToInsert = pNewBlock;
                // Every back-reference to this block is redirected to tmpBlock: the children's
                // parent, the bar's current or previous block, the slider and drag-tab owner, and
                // the persist entries through UpdateBlock. Any window still pointing here would
                // point at a block that is now a split.
                tmpBlock.pparent = this;//以下四段记录插入点块
                pWantToInsert.pparent = this;
                tmpBlock.pfchild = this.pfchild;
                tmpBlock.pschild = this.pschild;
                if(pfchild != null) {
                    pfchild.pparent = tmpBlock;
                }
                if(pschild != null) {
                    pschild.pparent = tmpBlock;
                }
                tmpBlock.pfloatdockbar = this.pfloatdockbar;
                // Only one of the bar's two links is rewritten here; bars listed in the persist
                // list get both rewritten by UpdateBlock below.
                if(this.pfloatdockbar != null) {
                    //变成了tmpBlock的浮动块
                    if(this.pfloatdockbar.m_pCurBlock == this) {
                        this.pfloatdockbar.m_pCurBlock = tmpBlock;
                    } else if(this.pfloatdockbar.m_pPreBlock == this) {
                        this.pfloatdockbar.m_pPreBlock = tmpBlock;
                    }
                }
                tmpBlock.fratio = this.fratio;
                tmpBlock.m_pPersistInfoList = this.m_pPersistInfoList;
                tmpBlock.pdragtab = this.pdragtab;
                tmpBlock.btstyle = this.btstyle;
                tmpBlock.pminsliderwnd = this.pminsliderwnd;
                if(this.pminsliderwnd != null) {
                    ((CSliderWnd)this.pminsliderwnd).m_pDockBlock = tmpBlock;
                }
                tmpBlock.idockleft = this.idockleft;
                tmpBlock.idocktop = this.idocktop;
                tmpBlock.previsible = this.previsible;
                tmpBlock.prc = this.prc;
                if(this.pdragtab != null) {
                    this.pdragtab.m_pDockBlock = tmpBlock;
                }
                // Must run after the persist list has been moved to tmpBlock, because UpdateBlock
                // walks tmpBlock's own list.
                tmpBlock.UpdateBlock(this);
                tmpBlock.bempty = this.bempty;
                // bFirst places the new block on the left or top side, otherwise on the right or
                // bottom.
                if(bFirst == true) {//插入的块在在前面
                    this.pfchild = pWantToInsert;
                    this.pschild = tmpBlock;
                }//否则在插入点的块在前面
                else {
                    this.pfchild = tmpBlock;
                    this.pschild = pWantToInsert;
                }
                // A LEFT or RIGHT dock style makes a side-by-side split and any other style a
                // stacked split. In both cases the first child gets LEFT or TOP.
                if(btStyle == DockFloatControl.IDW_DOCKBAR_LEFT || btStyle == DockFloatControl.IDW_DOCKBAR_RIGHT) {
                    this.pfchild.btalign = DockFloatControl.IDW_DOCKBAR_LEFT;
                    this.pschild.btalign = DockFloatControl.IDW_DOCKBAR_RIGHT;
                }else{
                    this.pfchild.btalign = DockFloatControl.IDW_DOCKBAR_TOP;
                    this.pschild.btalign=DockFloatControl.IDW_DOCKBAR_BOTTOM;
                }
                this.bempty = false;
                // Marked empty, so GetBlockRect and the hit tests ignore the inserted block.
                pWantToInsert.bempty = true;
                // fratio starts at 1.0 and keeps that value when CalculateRatio cannot compute
                // sizes. btstyle must be set before the call because CalculateRatio branches on
                // it.
                this.fratio = 1.0f;
                this.btstyle = this.pfchild.btalign;
                CalculateRatio(tmpBlock, pWantToInsert, pDockSize);
                // The leaf fields are cleared only after tmpBlock has copied them; from here on
                // this block is a pure split.
                this.m_pPersistInfoList = null;
                this.pdragtab = null;
                this.pfloatdockbar = null;
                this.pminsliderwnd = null;
        }

        /// <summary>
        /// Sets this split's fratio to first-child size over second-child size. pExistBlock's
        /// current rectangle is the whole area and pNewSize is the new block's share. For a
        /// side-by-side split 300 wide and a new width of 100, the new block first gives 100 / 200
        /// = 0.5, and the new block second gives 200 / 100 = 2.0. If the area is zero or not larger
        /// than the requested size, fratio is left unchanged.
        /// </summary>
        public void CalculateRatio(CDockBlock pExistBlock, CDockBlock pNewBlock, Size pNewSize) {
            Rectangle rc=new Rectangle(0,0,0,0);
            pExistBlock.GetBlockRect(null, ref rc);
            int iHeight = rc.Bottom - rc.Top;
            int iWidth = rc.Right - rc.Left;
            // Stacked split: heights are used and the method returns on success.
            if(btstyle == DockFloatControl.IDW_DOCKBAR_TOP || btstyle == DockFloatControl.IDW_DOCKBAR_BOTTOM) {
                if(iHeight > 0 && iHeight > pNewSize.Height && pNewSize.Height > 0) {
                    if(pNewBlock.btalign == DockFloatControl.IDW_DOCKBAR_TOP) {
                        fratio = ((float)pNewSize.Height) / ((float)(iHeight - pNewSize.Height));
                    } else {
                        fratio = ((float)(iHeight - pNewSize.Height)) / ((float)pNewSize.Height);
                    }
                    return;
                }
            }
            if(btstyle == DockFloatControl.IDW_DOCKBAR_LEFT || btstyle == DockFloatControl.IDW_DOCKBAR_RIGHT) {
                if(iWidth > 0 && iWidth > pNewSize.Width && pNewSize.Width > 0) {
                    if(pNewBlock.btalign == DockFloatControl.IDW_DOCKBAR_LEFT) {
                        fratio = ((float)pNewSize.Width) / ((float)(iWidth - pNewSize.Width));
                    } else {
                        fratio = ((float)(iWidth - pNewSize.Width)) / ((float)pNewSize.Width);
                    }
                }
            }
        }

        /// <summary>
        /// Delegates to the tab strip; without a strip it reports false.
        /// </summary>
        public bool RemoveFromTab(DockFloatControl pBar) {
            if(pdragtab != null) {
                return pdragtab.RemoveFromTab(pBar);
            }
            return false;
        }

        /// <summary>
        /// Repoints every listed bar whose current or previous block is pOldBlock to this block;
        /// entries without a bar are skipped.
        /// </summary>
        public void UpdateBlock(CDockBlock pOldBlock) {
            if(this.m_pPersistInfoList == null) {
                return;
            }
            int iTabs = this.m_pPersistInfoList.GetCount();
            for(int i = 0 ; i < iTabs ; i++) {
                DockFloatControl pBar = ((CPersistInfo)this.m_pPersistInfoList.m_ppPtr[i]).m_pBar;
                if(pBar != null) {
                    if(pBar.m_pCurBlock == pOldBlock) {
                        pBar.m_pCurBlock = this;
                    }
                    if(pBar.m_pPreBlock == pOldBlock) {
                        pBar.m_pPreBlock = this;
                    }
                }
            }
        }

        /// <summary>
        /// Stores iIndex as the current section index for listed bars whose current frame is
        /// pFrame, and as the previous index for bars whose previous frame is pFrame. A bar
        /// matching both gets both.
        /// </summary>
        public void SetSecIndex(int iIndex, CBaseFrame pFrame) {
            if(this.m_pPersistInfoList == null) {
                return;
            }
            int iTabs = this.m_pPersistInfoList.GetCount();
            for(int i = 0; i < iTabs; i++) {
                DockFloatControl pBar = ((CPersistInfo)this.m_pPersistInfoList.m_ppPtr[i]).m_pBar;
                if(pBar != null) {
                    if(pBar.m_pCurDockFrame == pFrame) {
                        pBar.m_iCurSecIndex = iIndex;
                    }
                    if(pBar.m_pPreDockFrame == pFrame) {
                        pBar.m_iPreSecIndex = iIndex;
                    }
                }
            }
        }

        //把数组中的控件emm添加到本块的新添加的pdragtab中并设置浮动块对象你m_pCurDockframe和pnewframe一样，都和本块一样
        //如果pdragtab为空则创建一个新的pdragtab
        public void AttchFromArray(DockFloatControl[] dwin, int iNo, DockFloatControl pActive, CBaseFrame pNewFrame) {
            // Acts only when pActive is this block's shown bar and at least two windows are
            // passed; iNo is the number of dwin entries read.
            if(pfloatdockbar != pActive) {
                return;
            }
            if(dwin == null || iNo < 2) {
                return;
            }
            if(m_pPersistInfoList == null) {
                m_pPersistInfoList = new CArrayPtr();
            }
            if(pdragtab == null) {//初始化出pDragtab
                pdragtab = new CDragTab();
                Rectangle rc = new Rectangle(0, 0, 0, 0);
                CBaseFrame.SetRectEmpty(ref rc);
                pdragtab.Dock = DockStyle.Bottom;
                pdragtab.Parent = pActive;
            }
            // pActive's entry and tab are removed first, so it is re-added at its array position
            // together with the others. Only the first matching entry is removed.
            int iSize = m_pPersistInfoList.GetCount();
            for(int i = 0 ; i < iSize ; i++) {
                if(((CPersistInfo)m_pPersistInfoList.m_ppPtr[i]).m_pBar == pActive) {
                    m_pPersistInfoList.RemoveAt(i);
                    break;
                }
            }
            pdragtab.RemoveFromTab(pActive);
            pdragtab.m_pDockBlock = this;
            // Add ignores bars that are already listed, so existing persist entries keep their
            // position.
            for(int i = 0; i < iNo; i++) {//从数组中逐个添加dragbar
                dwin[i].m_bRun = true;
                dwin[i].SetParent(pNewFrame.m_UserControl);
                this.Add(dwin[i]);
                pdragtab.Add(dwin[i]);
                dwin[i].m_pCurBlock=this;
                dwin[i].m_pCurDockFrame=pNewFrame;
                if(dwin[i] == pActive) {//如果是Active则设置为dragab中的active且将其设置为可见，设置pDlock的浮动块对象
                    pdragtab.m_iActive = i;
                    this.pfloatdockbar = dwin[i];
                    pdragtab.Visible = true;
                    pdragtab.m_pBar = dwin[i];
                    pdragtab.Parent = dwin[i];
                } else {//如果不是active则将其隐藏
                    dwin[i].HideOrShow(false);
                }
            }
            // Called after the loop, once the tab strip sits on the active bar.
            pActive.OnSize();
            pdragtab.Invalidate();
        }

       /// <summary>
       /// Builds a fresh tab group from dwin. A new persist list and a new tab strip replace any
       /// previous ones, so earlier entries are dropped. Each bar is linked to this block and
       /// reparented into pNewFrame's user control; the active one becomes pfloatdockbar and the
       /// rest are hidden. Nothing happens when dwin is null or fewer than two windows are given.
       /// </summary>
       public void CreateFromArray(DockFloatControl[] dwin, int iNo, DockFloatControl pActive, CBaseFrame pNewFrame) {
            if(dwin == null || iNo < 2) {
                return;
            }
            int i;
            this.m_pPersistInfoList = new CArrayPtr();
            this.pdragtab = new CDragTab();
            this.pdragtab.Dock = DockStyle.Bottom;
            this.pdragtab.Parent = pActive;
            pdragtab.m_pDockBlock=this;

            for(i=0;i<iNo;i++) {
                // Add compares only bar references, so adding before m_pCurBlock is set gives the
                // same list.
                this.Add(dwin[i]);
                pdragtab.Add(dwin[i]);
                dwin[i].m_pCurBlock = this;
                dwin[i].m_bRun = true;
                dwin[i].SetParent(pNewFrame.m_UserControl);
                if(dwin[i] == pActive) {
                    pdragtab.m_iActive = i;
                    this.pfloatdockbar = dwin[i];
                    pdragtab.Visible = true;
                    pdragtab.m_pBar = dwin[i];
                    pdragtab.Parent = dwin[i];
                } else {
                    dwin[i].HideOrShow(false);
                }
            }
            pActive.OnSize();
        }


        /// <summary>
        /// Returns true only when the persist list exists, has at least one entry and this block is
        /// not empty; the entries themselves are not inspected.
        /// </summary>
        public bool GetActiveTab() {
            if(this.m_pPersistInfoList == null) {
                return false;
            }
            int iSize = this.m_pPersistInfoList.GetCount();
            for(int i = 0; i < iSize; i++) {
                if(this.bempty == false) {
                    return true;
                }
            }
            return false;
        }
        /// <summary>
        /// Removes the first entry whose token equals szToken, compared case-sensitively, and
        /// returns how many entries remain. Entries with a null token never match, and a missing
        /// list gives 0.
        /// </summary>
        public int PermRemoveFromTab(string szToken) {
            if(this.m_pPersistInfoList == null) {
                return 0;
            }
            int iTabs = this.m_pPersistInfoList.GetCount();
            for(int i = 0; i < iTabs; i++) {
                string szPermToken = ((CPersistInfo)this.m_pPersistInfoList.m_ppPtr[i]).m_sToken;
                if(szPermToken != null && szPermToken.Equals(szToken)) {
                    this.m_pPersistInfoList.RemoveAt(i);
                    break;
                }
            }
            iTabs = this.m_pPersistInfoList.GetCount();
            return iTabs;
        }

        /// <summary>
        /// Removes one bar's entry and clears that bar's m_pCurBlock. If the removed bar was the
        /// one on display, pfloatdockbar is cleared too. The return value is the number of entries
        /// left, so 3 entries with one match give 2. A null pBar empties the whole list, unlinks
        /// every listed bar and returns 0.
        /// </summary>
        public int PermRemoveFromTab( DockFloatControl pBar) {
            if(this.m_pPersistInfoList == null) {
                return 0;
            }
            int iTabs = this.m_pPersistInfoList.GetCount();
            if(pBar == null) {
                // Always removes index 0 and re-reads the count, so the loop ends when the list is
                // empty.
                while(iTabs > 0) {
                    DockFloatControl pBarInTab = ((CPersistInfo)this.m_pPersistInfoList.m_ppPtr[0]).m_pBar;
                    if(pBarInTab != null) {
                        pBarInTab.m_pCurBlock = null;
                    }
                    this.m_pPersistInfoList.RemoveAt(0);
                    iTabs = this.m_pPersistInfoList.GetCount();
                }
                return 0;
            }
            for(int i = 0; i < iTabs; i++) {
                DockFloatControl pBarInTab = ((CPersistInfo)this.m_pPersistInfoList.m_ppPtr[i]).m_pBar;
                if(pBarInTab != null && pBarInTab == pBar) {
                    this.m_pPersistInfoList.RemoveAt(i);
                    pBarInTab.m_pCurBlock = null;
                    if(this.pfloatdockbar != pBar) {
                        break;
                    }
                    this.pfloatdockbar = null;
                    break;
                }
            }
            iTabs = this.m_pPersistInfoList.GetCount();
            return iTabs;
        }

        /// <summary>
        /// Tab reordering applies only to a strip with two or more tabs; otherwise false is
        /// returned without delegating.
        /// </summary>
        public bool HandleDockSameBlock(DockFloatControl pBar, Point ptMove) {
            if(pdragtab == null) {
                return false;
            }
            if(pdragtab.m_Tabs.GetCount() < 2) {
                return false;
            }
            return pdragtab.CheckSwapTabs(pBar, ptMove);
        }

        /// <summary>
        /// True when ptMove lies inside the tab strip's window rectangle, so ptMove must be in the
        /// coordinates that CBaseFrame.GetWindowRect yields. A single tab never counts.
        /// </summary>
        public bool IfInTab(Point ptMove) {
            if(pdragtab == null || pdragtab.m_Tabs.GetCount() < 2) {
                return false;
            }
            Rectangle rc=new Rectangle(0,0,0,0);
            CBaseFrame.GetWindowRect(pdragtab, ref rc);
            return CBaseFrame.PtInRect(rc, ptMove);
        }

        /// <summary>
        /// Switches which bar this leaf shows. pBar takes the old bar's window rectangle converted
        /// to the frame's user-control client coordinates, and the old bar is hidden. Both persist
        /// indices are read before the tab strip changes, so the tabs can be ordered by list
        /// position. pfloatdockbar and pBar.m_pCurBlock are dereferenced, so both must be set.
        /// </summary>
        public void ActivateTab(DockFloatControl pBar) {
            Rectangle rc = new Rectangle(0, 0, 0, 0);
            CBaseFrame.GetWindowRect(pfloatdockbar, ref rc);
            CBaseFrame pFrame = this.pfloatdockbar.m_pCurDockFrame;
            rc = pFrame.m_UserControl.RectangleToClient(rc);
            pBar.m_bRun = true;
            pBar.SetParent(pFrame.m_UserControl);
            DockFloatControl pOldBar = pfloatdockbar;
            pfloatdockbar.HideOrShow(false);
            // The new shown bar is written through the block pBar records as current, not through
            // this.
            pBar.m_pCurBlock.pfloatdockbar = pBar;
            pBar.m_pCurDockFrame = pFrame;
            pBar.Bounds = rc;
            pBar.HideOrShow(true);
            pBar.BringToFront();
            int iIndex = this.FindIndex(pBar);
            int iOldIndex = this.FindIndex(pOldBar);
            // Without usable tabs, a two-tab strip is built from the old and the new bar ordered
            // by persist index. Old at 0 and new at 1 give [old, new] with pBar active at 1. When
            // both indices are -1, the old bar goes first.
            if(pdragtab == null || pdragtab.m_Tabs.GetCount() == 0) {
                if(pdragtab == null) {
                    pdragtab = new CDragTab();
                    pdragtab.Dock = DockStyle.Bottom;
                    pdragtab.Parent = pBar;
                }
                pdragtab.m_pDockBlock = this;
                if(iOldIndex <= iIndex) {
                    pdragtab.Add(pOldBar);
                    pdragtab.Add(pBar);
                    pdragtab.m_iActive = 1;
                } else {
                    pdragtab.Add(pBar);
                    pdragtab.Add(pOldBar);
                    pdragtab.m_iActive = 0;
                }
                pdragtab.Parent = pBar;
                if(pdragtab.Visible == false) {
                    pdragtab.Visible = true;
                }
            } else {
                // With an existing strip, pBar is inserted at its FindIndex position and made
                // active; if it is not listed, it is appended and becomes the last, active tab.
                if(iIndex >= 0) {
                    pdragtab.Add(pBar, iIndex);
                    pdragtab.m_iActive = iIndex;
                } else {
                    pdragtab.Add(pBar);
                    pdragtab.m_iActive = pdragtab.m_Tabs.GetCount() - 1;
                }
                pdragtab.Parent = pBar;
            }
            // A block without a list seeds it with the previously shown bar before pBar is added,
            // so both appear in persist order.
            if(m_pPersistInfoList == null) {
                m_pPersistInfoList = new CArrayPtr();
                this.Add(pOldBar);
            }
            pdragtab.m_pBar = pBar;
            this.Add(pBar);
            // The caption is set to pBar only when m_bDockMany is false, and the frame is then
            // cast to CMiFrameWnd.
            if(pFrame.m_bDockMany == false) {
                ((CMiFrameWnd)pFrame).SetCaption(pBar);
            }
            pOldBar.FireHideOrShow(false);
            pBar.OnSize();
        }

        /// <summary>
        /// Exchanges the persist entries of two bars so their saved order swaps. Nothing changes if
        /// either bar is not listed, or if both arguments are the same bar, because the else-if
        /// then never records a second index.
        /// </summary>
        public void SwapPosition(DockFloatControl pBar1,DockFloatControl pBar2) {
            if(this.m_pPersistInfoList == null) {
                return;
            }
            int bar1iplace=-1;
            int bar2iplace=-1;
            int iTabs = this.m_pPersistInfoList.GetCount();
            for(int i = 0 ; i < iTabs; i++) {
                if(((CPersistInfo)this.m_pPersistInfoList.m_ppPtr[i]).m_pBar == pBar1) {
                    bar1iplace = i;
                } else if(((CPersistInfo)this.m_pPersistInfoList.m_ppPtr[i]).m_pBar == pBar2) {
                    bar2iplace = i;
                }
                if(bar1iplace >= 0 && bar2iplace >= 0) {
                    break;
                }
            }
            if(bar1iplace >= 0 && bar2iplace >= 0) {
                CPersistInfo cp = (CPersistInfo)this.m_pPersistInfoList.m_ppPtr[bar1iplace];
                this.m_pPersistInfoList.m_ppPtr[bar1iplace] = this.m_pPersistInfoList.m_ppPtr[bar2iplace];
                this.m_pPersistInfoList.m_ppPtr[bar2iplace] = cp;
            }
        }

        /// <summary>
        /// Without tabs, returns pBar's raw list index. With tabs, it returns the number of earlier
        /// entries whose bar belongs to this visible block and is in the strip; for list [A, B, C]
        /// with B not in the strip, C gives 1. Returns -1 when pBar is not listed or the list is
        /// missing.
        /// </summary>
        public int FindIndex(DockFloatControl pBar) {
            if(this.m_pPersistInfoList == null) {
                return -1;
            }
            int index;
            int iTabs = this.m_pPersistInfoList.GetCount();
            int iTabPos = 0;
            for(index = 0 ; index < iTabs ; index++) {
                DockFloatControl pBarInTab = ((CPersistInfo)this.m_pPersistInfoList.m_ppPtr[index]).m_pBar;
                if(pBarInTab != null) {
                    if((pBarInTab.m_pCurBlock == this) && (pBarInTab.m_pCurBlock.bempty == false)) {
                        if(pBar != pBarInTab) {
                            if(pdragtab != null && pdragtab.InTabs(pBarInTab)) {
                                iTabPos++;
                            }
                        }
                    }
                    if(pBarInTab == pBar) {
                        if(pdragtab == null || pdragtab.m_Tabs.GetCount() == 0) {
                            return index;
                        }
                        return iTabPos;
                    }
                }
            }
            return -1;
        }

        /// <summary>
        /// Appends a bar-only entry unless the bar is already listed. On first use the list is
        /// seeded with the currently shown bar, so a block showing A gets [A, B] after Add(B),
        /// while Add(A) gives just [A].
        /// </summary>
        public void Add(DockFloatControl pBar) {
            CPersistInfo cp;
            int i;
            if(this.m_pPersistInfoList == null) {
                this.m_pPersistInfoList = new CArrayPtr();
                if(this.pfloatdockbar != null && this.pfloatdockbar != pBar) {
                    cp = new CPersistInfo();
                    cp.m_pBar = this.pfloatdockbar;
                    this.m_pPersistInfoList.AddTail(cp);
                }
                cp = new CPersistInfo();
                cp.m_pBar = pBar;
                this.m_pPersistInfoList.AddTail(cp);
                return;
            }
            int iTabs = this.m_pPersistInfoList.GetCount();
            for(i = 0; i < iTabs; i++) {
                if(pBar == ((CPersistInfo)this.m_pPersistInfoList.m_ppPtr[i]).m_pBar) {
                    return;
                }
            }
            cp = new CPersistInfo();
            cp.m_pBar = pBar;
            this.m_pPersistInfoList.AddTail(cp);
        }

        /// <summary>
        /// Returns the first visible leaf in depth-first order. Once a second child exists, its
        /// result is returned as is, null included.
        /// </summary>
        public CDockBlock FindFirstVisible() {
            CDockBlock dockOne = null;
            if(this.pfchild != null) {
                dockOne = this.pfchild.FindFirstVisible();
            }
            if(dockOne != null) {
                return dockOne;
            }
            if(this.pschild != null) {
                dockOne = this.pschild.FindFirstVisible();
            }
            if(this.pschild != null) {
                return dockOne;
            }
            // Only a childless, visible block counts as a hit.
            if(this.pschild == null && this.pfchild == null && this.bempty == false) {
                return this;
            }
            return null;
        }

        /// <summary>
        /// Returns the two children and their rectangles ordered by position, left or top first,
        /// swapping when the second child is aligned LEFT or TOP. A missing child gets a rectangle
        /// with X -6000 and zero size.
        /// </summary>
        public void FindBlockOrder(CBaseFrame pFrame, out CDockBlock pOne, out CDockBlock pTwo, ref Rectangle prcOne, ref Rectangle prcTwo) {
            Rectangle rc1 = new Rectangle(0,0,0,0);
            Rectangle rc2=new Rectangle(0,0,0,0);
            rc1.X = rc2.X = -6000;
            rc1.Width = rc1.Height = 0;//为了计算上的一致性
            pOne = this.pfchild;
            pTwo = this.pschild;
            if(this.pfchild != null) {
                this.pfchild.GetBlockRect(pFrame, ref rc1);
            }
            if(this.pschild != null) {
                this.pschild.GetBlockRect(pFrame, ref rc2);
            }
            if(pTwo != null) {
                if(pTwo.btalign == DockFloatControl.IDW_DOCKBAR_TOP || pTwo.btalign == DockFloatControl.IDW_DOCKBAR_LEFT) {
                    pOne = this.pschild;
                    pTwo = this.pfchild;
                    Rectangle rc = rc1;
                    rc1 = rc2;
                    rc2 = rc;
                }
            }
            prcOne = rc1;
            prcTwo = rc2;
        }

        /// <summary>
        /// Reports whether any block below the root still shows a bar. A leaf counts as empty when
        /// it has no bar or bempty is set, and a split passes once both subtrees pass. The root
        /// returns true as soon as its children pass, including a root with no children.
        /// </summary>
        public bool CheckIfAllEmpty() {
            if(pfchild != null) {
                if(pfchild.CheckIfAllEmpty() == false) {
                    return false;
                }
            }
            if(pschild != null) {
                if(pschild.CheckIfAllEmpty() == false) {
                    return false;
                }
            }
            if(pparent == null) {//当只有一块的时候
                return true;
            }
            return pschild != null || pfchild != null || pfloatdockbar == null || bempty;
        }

        //参数二为引用型，该方法吧参数二的属性引用范围定义出来
        public void GetBlockRect(CBaseFrame pFrame, ref Rectangle rcBlock) {
            // X = Y = -6000 with zero size means no rectangle; an empty leaf returns it unchanged,
            // so CalculateRatio then sees zero width and height.
            rcBlock.X = -6000;
            rcBlock.Width = 0;
            rcBlock.Y = -6000;
            rcBlock.Height = 0;
            CDockBlock pOne = pfchild;
            CDockBlock pTwo = pschild;
            // Ordering the children so pOne is the left or top one lets the merge below extend the
            // rectangle only toward the bottom or right.
            if(pschild != null) {
                if(pschild.btalign == DockFloatControl.IDW_DOCKBAR_LEFT || pschild.btalign == DockFloatControl.IDW_DOCKBAR_TOP) {
                    pOne = pschild;
                    pTwo = pfchild;
                }
            }
            Rectangle rc=new Rectangle(0,0,0,0);

            //以上代码应该是为了使块地址按照上下左右排序

            if(pOne!=null&&pTwo==null){
                pOne.GetBlockRect(pFrame, ref rcBlock);
            } else if(pOne==null&&pTwo!=null){
                pTwo.GetBlockRect(pFrame, ref rcBlock);
            } else if(pOne!=null&&pTwo!=null){
                // Split with two children: start from pOne's rectangle, take pTwo's if pOne
                // returned no rectangle, otherwise stretch to pTwo's far edge. For a stacked
                // split, pOne at Y 0 with height 200 and pTwo ending at Y 350 give height 350.
                // Only the split axis is extended; the other axis comes from pOne.
                pOne.GetBlockRect(pFrame, ref rcBlock);
                pTwo.GetBlockRect(pFrame, ref rc);
                if(btstyle == DockFloatControl.IDW_DOCKBAR_TOP || btstyle == DockFloatControl.IDW_DOCKBAR_BOTTOM) {
                    if(rcBlock.Top == rcBlock.Bottom && rcBlock.Top == -6000) {
                        rcBlock=rc;
                    } else if(rc.Bottom > rcBlock.Bottom) {
                        rcBlock.Height = rc.Bottom - rcBlock.Y;
                    }
                } else {
                    if(rcBlock.Left == rcBlock.Right && rcBlock.Left == -6000) {
                        rcBlock=rc;
                    } else if(rc.Right > rcBlock.Right) {
                        rcBlock.Width = rc.Right - rcBlock.X;
                    }
                }
            } else if(bempty==false){
            // Visible leaf: the bar's window rectangle, converted to pFrame's component client
            // coordinates when a frame is given.
            CBaseFrame.GetWindowRect(pfloatdockbar, ref rcBlock);
            if(pFrame != null) {
                rcBlock = pFrame.GetComponent().RectangleToClient(rcBlock);
            }
            }
        }//end

        /// <summary>
        /// Finds where ptMove would dock in this subtree and returns a code, with 255 meaning no
        /// hit. Odd codes carry the dock style as code / 2, end the search and fill pShowSize and
        /// pContext. Even codes only set ppDockWnd. In a split, an odd result from the first child
        /// wins at once; otherwise the second child's result is used when it is odd or the first
        /// found nothing.
        /// </summary>
        public byte CheckDockInBlock(CTmpDockContext pContext, Point ptMove, ref Size pShowSize, int iSmallDim, out DockFloatControl ppDockWnd) {
            byte btDim = 255;
            ppDockWnd = null;
            if(pfchild != null || pschild != null) {
                // The second child probes a copy of the original size, so the first child's
                // changes do not affect it; pShowSize takes that copy only when the second child's
                // answer is used.
                Size pOldShow = pShowSize;
                if(pfchild!= null) {
                    btDim = pfchild.CheckDockInBlock(pContext, ptMove, ref pShowSize, iSmallDim, out ppDockWnd);
                }
                if(btDim != 255 && (btDim+1) % 2 == 0) {
                    return btDim;
                }
                byte btDimSchild = 255;
                DockFloatControl pDockWndSchild = null;
                if(pschild != null) {
                    btDimSchild = pschild.CheckDockInBlock(pContext, ptMove, ref pOldShow, iSmallDim, out pDockWndSchild);
                } 
                if(btDimSchild!=255) {
                    if((btDimSchild + 1) % 2 == 0 || btDim==255) {
                        ppDockWnd = pDockWndSchild;
                        pShowSize = pOldShow;
                        return btDimSchild;
                    }
                }
                return btDim;
            }
            if(bempty == false) {
                Rectangle rcBlock=new Rectangle(0,0,0,0);
                byte btDim2 = 255;
                if(pfloatdockbar == null) {
                    return btDim2;
                }
                CBaseFrame.GetWindowRect(pfloatdockbar, ref rcBlock);
                Rectangle rcTop = new Rectangle(0, 0, 0, 0);
                rcTop = pfloatdockbar.m_DragLabel.ClientRectangle;
                rcTop = pfloatdockbar.m_DragLabel.RectangleToScreen(rcTop);
                int iBottom;
                // The probe area is trimmed at the caption. Its top moves to the caption's bottom
                // when m_iDragStyle is 0 or the bar is docked left or right; otherwise its left
                // moves to the caption's left edge.
                if(pfloatdockbar.m_iDragStyle == 0 || pfloatdockbar.m_btCurDockStyle == DockFloatControl.IDW_DOCKBAR_LEFT || pfloatdockbar.m_btCurDockStyle == DockFloatControl.IDW_DOCKBAR_RIGHT) {
                    iBottom = rcBlock.Bottom;
                    rcBlock.Y = rcTop.Bottom;
                    rcBlock.Height = iBottom - rcBlock.Y;
                } else {
                    iBottom = rcBlock.Right;
                    rcBlock.X = rcTop.Left;
                    rcBlock.Width = iBottom - rcBlock.X;
                }
                // A point over a non-empty caption means docking onto that caption, flagged by
                // m_bDockToCaption. The show size spans the block's width and runs from the
                // caption top to the block bottom, and the code returned is the target bar's style
                // * 2 + 1.
                if(rcTop.Left != 0 || rcTop.Right != 0 || rcTop.Top != 0 || rcTop.Bottom != 0) {
                    if(CBaseFrame.PtInRect(rcTop, ptMove)) {
                        pShowSize.Width = rcBlock.Right - rcBlock.Left;
                        ppDockWnd = pfloatdockbar;
                        pShowSize.Height = rcBlock.Bottom - rcTop.Top;
                        pContext.m_bDockToCaption = true;
                        pContext.m_pDockTo = pfloatdockbar;
                        rcTop.Height = pShowSize.Height;
                        pContext.m_btDockStyle = pfloatdockbar.m_btCurDockStyle;
                        if(pContext.m_pBar != null && pContext.m_pBar.m_iDragStyle != 0) {
                            if(pContext.m_btDockStyle == DockFloatControl.IDW_DOCKBAR_TOP || pContext.m_btDockStyle == DockFloatControl.IDW_DOCKBAR_BOTTOM) {
                                rcTop.X += Window32AndCst.MINI_CAPTION_HW;
                            }
                        }
                        CBaseFrame.GetDockLeftTop(pContext, ref rcTop, ref pShowSize);
                        pContext.m_iSecIndex = pfloatdockbar.m_iCurSecIndex;
                        // A point over the dragged bar's own caption cancels the caption dock and
                        // reports no hit.
                        if(pfloatdockbar == pContext.m_pBar) {
                            pContext.m_bDockToCaption = false;
                            return 255;
                        }
                        return (byte)((pfloatdockbar.m_btCurDockStyle * 2) + 1);
                    }
                }
                // Edge probe. An odd code docks beside this bar: the show size takes the block's
                // full extent along the edge and is halved across it when it would not fit. A 400
                // x 300 block with a requested height of 350 docking at the bottom gives 400 x
                // 150.
                btDim = CBaseFrame.AlignRect(ref rcBlock, ptMove);
                if(btDim != 255) {
                    if((btDim+1) % 2 == 0) {
                        ppDockWnd = pfloatdockbar;
                        if(btDim / 2 == DockFloatControl.IDW_DOCKBAR_BOTTOM || btDim / 2 == DockFloatControl.IDW_DOCKBAR_TOP) {
                            pShowSize.Width = rcBlock.Width;
                            if(pShowSize.Height >= rcBlock.Bottom - rcBlock.Top) {
                                pShowSize.Height = rcBlock.Height / 2;
                            }
                        } else {
                            pShowSize.Height = rcBlock.Height;
                            if(pShowSize.Width >= rcBlock.Width) {
                                pShowSize.Width = rcBlock.Width / 2;
                            }
                        }
                        pContext.m_btDockStyle = (byte)(btDim / 2);
                        CBaseFrame.GetDockLeftTop(pContext, ref rcBlock, ref pShowSize);
                        return btDim;
                    } else if(btDim2 == 255) {
                        btDim2 = btDim;
                        ppDockWnd = pfloatdockbar;
                        return btDim;
                    }
                }
            }
            return 255;
        }//end
    }
}
