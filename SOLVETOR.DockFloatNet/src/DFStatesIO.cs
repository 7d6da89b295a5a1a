/*
 * A base class for saving and reading dock state as keyed values in child stores. Every member is
 * a no-op default: writes report success, CreateChild returns null, GetIntValue returns −1 and the
 * other reads return 0. None of them changes their ref arguments.
 */
using System;
using Microsoft.Win32;

namespace SOLVETOR.DockFloatNet
{
    internal class DFStatesIO
    {
        public DFStatesIO()
        {
        }
        public virtual DFStatesIO CreateChild(String sKeyName)
        {
            // A null result means no child store exists; callers of subclasses get the same result
            // when a child can't be opened.
            return null;
        }
        public virtual void RemoveChild(String sChildKeyName)
        {
        }
        public virtual bool  WriteVersion(String sVer, int iver, String extraInfo)
        {
            return true;
        }
        public virtual void End(String sEndToken)
        {
        }
        public virtual void Close()
        {
        }
        public virtual bool Save(DFStatesIO pParent, String sKey, int iValue)
        {
            return true;
        }
        public virtual bool Save(DFStatesIO pParent, String sKey, String sValue)
        {
            return true;
        }
        /// <summary>
        /// −1 with iVal unchanged is the only failure signal the base class gives.
        /// </summary>
        public virtual int GetIntValue(String sKey, ref int iVal)
        {
            return -1;
        }
        public virtual int GetStringValue(String sKey, ref String sVal)
        {
            return 0;
        }
        public virtual int ReadVersion(String sVer, ref int iver, String extraInfo)
        {
            return 0;
        }
    }
}
