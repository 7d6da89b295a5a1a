/*
 * Stores dock state under a registry key opened by Init, for either writing or reading. Each child
 * store is a subkey and inherits the parent's mode; values are written by name under the current
 * key and read back by casting.
 */
using System;
using Microsoft.Win32;

namespace SOLVETOR.DockFloatNet
{
    internal class RegistryDFStatesIO : DFStatesIO
    {
        internal RegistryKey m_Key;
        private bool m_bWrite;
        public RegistryDFStatesIO()
        {
        }
        /// <summary>
        /// Writing creates HKEY\Software\&lt;store&gt; and reading opens it as writable; an empty
        /// or null store name falls back to CBaseFrame.DEFAULTREGDIR. Any missing key returns false
        /// and leaves m_Key null.
        /// </summary>
        public bool Init(String sStore, RegistryKey sRootKey, bool bWrite)
        {
            m_bWrite = bWrite;
            RegistryKey regsw;
            if(bWrite)
            {
                regsw=sRootKey.CreateSubKey("Software");
                if(regsw == null)
                    return false;
        
                m_Key = null;
                if(sStore != null && sStore.Length>0)
                    m_Key = regsw.CreateSubKey(sStore);
                else
                    m_Key = regsw.CreateSubKey(CBaseFrame.DEFAULTREGDIR);
                // Closing the Software key does not affect the opened child key, which stays
                // usable.
                regsw.Close();
                if(m_Key == null)
                    return false;
            }
            else
            {
                //this is for "Software"
                regsw = sRootKey.OpenSubKey("Software",true);
                if(regsw == null)
                    return false;
                if(sStore!=null && sStore.Length > 0)
                    m_Key = regsw.OpenSubKey(sStore,true);
                else
                    m_Key = regsw.OpenSubKey(CBaseFrame.DEFAULTREGDIR,true);
                regsw.Close();

                if(m_Key == null)
                    return false;
            }
            
            return true;
        }
        public override bool WriteVersion(String sVer, int iver,String extraInfo)
        {
            // The version number is stored under the name passed as extraInfo, where ReadVersion
            // looks for it.
            m_Key.SetValue(extraInfo, iver);
            return true;
        }
        public override DFStatesIO CreateChild(String sKeyName)
        {
            RegistryDFStatesIO pRet=new RegistryDFStatesIO();
            // Reading opens child keys without write access; a missing child yields null instead
            // of a store.
            if(m_bWrite)
                pRet.m_Key = m_Key.CreateSubKey(sKeyName);
            else
                pRet.m_Key = m_Key.OpenSubKey(sKeyName);
                
            pRet.m_bWrite=m_bWrite;
            if(pRet.m_Key == null)
                return null;
            
            return pRet;
        }
        public override void  RemoveChild(String sChildKeyName)
        {  
            // Checks that the key exists first, because DeleteSubKeyTree throws for a missing key.
            RegistryKey child = m_Key.OpenSubKey(sChildKeyName);
            if(child!=null)
            {
                child.Close();
                m_Key.DeleteSubKeyTree(sChildKeyName);
            }

        }
        public override bool  Save(DFStatesIO pParent, String sKey, int iValue)
        {
             // An int value is stored as a DWORD, which GetIntValue can read back with its cast.
             m_Key.SetValue(sKey, iValue);
             return true;
        }
        public override bool Save(DFStatesIO pParent, String sKey, String sValue)
        {
            m_Key.SetValue(sKey, sValue);
            return true;
        }
        public override int GetIntValue(String sKey, ref int iVal)
        {
            // The stored value must be a DWORD. A missing name returns null, and unboxing that to
            // int throws, so the 0 result never reports a miss.
            iVal = (int)m_Key.GetValue(sKey);
            return 0;
        }
        public override int GetStringValue(String sKey, ref String sVal)
        {
            // A missing name leaves sVal null, and 0 is still returned.
            sVal = (String)m_Key.GetValue(sKey);
            return 0;
        }
        public override int ReadVersion(String sVer, ref int iver, String extraInfo)
        {
            // The version is under the value name extraInfo, where WriteVersion puts it.
            return GetIntValue(extraInfo, ref iver);
        }
    }
}
