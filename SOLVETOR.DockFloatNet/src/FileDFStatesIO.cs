/*
 * Reads or writes docking state as a line-based text file, with one stream per instance chosen by
 * Init. Each entry is a line of key, space, value; CreateChild and End write a bare key line as a
 * marker and CreateChild returns this same instance, so nesting is flattened into sequence. Each
 * read consumes exactly one line and compares its key to the one asked for, so values must be read
 * back in the order they were written.
 */
using System;
using System.IO;


namespace SOLVETOR.DockFloatNet
{
        class FileDFStatesIO:DFStatesIO
        {
               #region Constructor
                public
                FileDFStatesIO() 
                {

                }
                #endregion

                #region Interface implementation
                public
                bool
                Init( string sFileName, bool bWrite )
                {
                    // With bWrite true the file is truncated, because append is false; otherwise
                    // it is opened for reading. An open failure returns false and leaves both
                    // streams null.
                    try {
                        if( bWrite ) {
                            m_Writer      = new StreamWriter(sFileName,false);
                        } else {
                            m_Reader        = new StreamReader(sFileName);
                        }
                    } catch( Exception e ) {
		                string sSource = e.Source;

                        return false;
                    }

                    return true;

                }

                public override bool WriteVersion(string sVer, int iver, string extraInfo)
            {
                // Written as an ordinary integer entry; extraInfo is not stored.
                Save(null,sVer,iver);
                return true;
            }

                public override DFStatesIO CreateChild( string sKeyName )
                {
                    if( m_Writer != null ) {
                        m_Writer.Write(sKeyName);
                        m_Writer.Write(" ");
                        m_Writer.WriteLine();
                    } else {
                        // On read, the next line must equal the key after trimming; end of file or
                        // a different key yields null, and the line is consumed either way.
                        String s  = m_Reader.ReadLine();
                        if( s == null ) {
                            return null;
                        }
                        s = s.Trim();
                        if( s.CompareTo(sKeyName) != 0 ) {
                            return null;
                        }
                    }

                    // No separate child object exists, so the caller keeps using this reader or
                    // writer.
                    return this;
                }
                public override void RemoveChild(string sChildKeyName)
                {

                }
                
                public override void End( string sToken )
                {
                    // The token line has the same shape as a CreateChild marker line; an open
                    // writer is required.
                    m_Writer.Write(sToken);
                    m_Writer.Write(" ");
                    m_Writer.WriteLine();
                }   

                public override void Close()
                {
                    // Flush comes before Close so buffered lines reach the file; only the stream
                    // opened by Init is non-null.
                    if( m_Writer != null ) {
                        m_Writer.Flush();
                        m_Writer.Close();
                    }

                    if( m_Reader != null ) {
                        m_Reader.Close();
                    }
                }

                public override bool Save(DFStatesIO pParent, string sKey, int iValue)
                {
                    // Example: key Width and value 120 produce the line "Width 120 "; Trim removes
                    // the trailing space when it is read.
                    m_Writer.Write(sKey + " " + iValue + " ");
                    m_Writer.WriteLine();
                    return true;
                }

                public override bool Save(DFStatesIO pParent, string sKey, string sValue)
                {
                    m_Writer.Write(sKey + " " + sValue + " ");
                    m_Writer.WriteLine();
                    return true;
                }



                public override int GetIntValue(string sKey,ref int iVal)
                {
                    String sLine = m_Reader.ReadLine();
                    if( sLine == null ) {
                        return -1;
                    }

                    sLine  = sLine.Trim();
                    // The first space splits key from value; a line with no space, such as a bare
                    // marker, gives -1.
                    int iIdx = sLine.IndexOf(" ");
                    if( iIdx < 0 ) {
                        return -1;
                    }

                    String sLineKey = sLine.Substring(0,iIdx);
                    // Example: "Width 120" after trimming has its space at index 5, giving key
                    // "Width" and value "120", of length 9-5-1 = 3.
                    String sLineValue = sLine.Substring(iIdx+1,sLine.Length-iIdx-1);

                    if( sLineKey.CompareTo(sKey) != 0 ) {
                        return -1;
                    }

                    // A non-numeric value makes int.Parse throw rather than return -1.
                    iVal = int.Parse(sLineValue);
                    return 0;
                }

                public override int GetStringValue(string sKey,ref string sVal)
                {
                    String sLine = m_Reader.ReadLine();
                    if( sLine == null ) {
                        return -1;
                    }
                    sLine  = sLine.Trim();
                    int iIdx = sLine.IndexOf(" ");
                    // A line without a space is accepted as an empty value without checking the
                    // key, so a marker line also reads back as success.
                    if( iIdx < 0 ) {
                        sVal   = string.Copy("");
                        return 0;
                    }

                    String sLineKey = sLine.Substring(0,iIdx);
                    String sLineValue = sLine.Substring(iIdx+1,sLine.Length-iIdx-1);

                    if( sLineKey.CompareTo(sKey) != 0 ) {
                        return -1;
                    }

                    sVal   = string.Copy(sLineValue);

                    return 0;
                }
                public override int ReadVersion(string sVer, ref int iver, string extraInfo)
            {
                // The version is read as an ordinary integer entry, so it must be the line at the
                // current reading position.
                return GetIntValue(sVer, ref iver);
            }
            #endregion

                #region Private methods
                #endregion

                #region Member variables

                StreamReader   m_Reader = null;
                StreamWriter   m_Writer = null;
                #endregion

        }
}
