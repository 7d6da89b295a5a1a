/*
 * Carries the DockFloat state of a style change to handlers of DockFloatStyleChangeEventHandler;
 * the value is fixed at construction and read through DockFloatStyle.
 */
using System;

namespace SOLVETOR.DockFloatNet
{
    public class DockFloatStyleChangeEventArgs : EventArgs
    {
        public DockFloatStyleChangeEventArgs(DockFloat df)
        {
            dfState = df;
        }

        public DockFloat DockFloatStyle
        {
            get { return dfState;}
        }

        readonly DockFloat dfState = DockFloat.DockToNone;
    }

    public delegate void DockFloatStyleChangeEventHandler(object sender, DockFloatStyleChangeEventArgs e);
}
