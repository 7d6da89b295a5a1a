/*
 * Hosts a CBaseFrame inside a UserControl: the constructor binds the frame to this control and
 * fills its dock stacks, resize and selected layout notifications are forwarded to the frame, and
 * the Client property swaps the control the frame keeps as m_LeftOverControl. The frame is created
 * before any override can run, so later calls use m_BaseFrame without a null check.
 */
using System;
using System.Windows.Forms;


namespace SOLVETOR.DockFloatNet
{
        class DockContainer:UserControl
        {
        public
        DockContainer()
        {
            m_BaseFrame = new CBaseFrame(true);
            m_BaseFrame.SetComponent(this);
            int i;
            // The loop fills indices 0 through 3 of m_ppDockStacks, each with a fresh DOCKSTACK.
            for( i = 0; i < 4; i++ ) {
                m_BaseFrame.m_ppDockStacks[i] = new DOCKSTACK();
            }
        }

        

        protected
        override
        void
            OnLayout(LayoutEventArgs e)
        {
            // Only a Parent or Visible change of a component whose Dock is not None triggers work;
            // relayout runs before AdjustLeftOver.
            if( e.AffectedProperty == null ) {
                return;
            }
                String sAffectedProperty = string.Copy(e.AffectedProperty);
            if( sAffectedProperty.Equals("Parent") || sAffectedProperty.Equals("Visible") ) {
                // The cast requires the affected component to be a Control.
                if( ((Control)e.AffectedComponent).Dock != DockStyle.None ) {

                    m_BaseFrame.Relayout();

                    m_BaseFrame.AdjustLeftOver();

                }
            }
        }//OnLayout


        protected
        override
        void
        OnResize(EventArgs e)
        {
            base.OnResize(e);
            m_BaseFrame.OnSizeChanged(ClientSize.Width,ClientSize.Height);
        }//OnResize

        //interface functions to External World
        public
        Control
        Client
        {
            get{return m_BaseFrame.m_LeftOverControl;}
            set
            {
                m_BaseFrame.m_LeftOverControl = value;
                // Without a bound user control the value is only stored; value must be non-null
                // here because its Parent is set.
                if( m_BaseFrame.m_UserControl != null ) {
                    value.Parent = m_BaseFrame.m_UserControl;
                    m_BaseFrame.AdjustLeftOver();
                }
            }
        }


        internal CBaseFrame     m_BaseFrame;
    }
}
