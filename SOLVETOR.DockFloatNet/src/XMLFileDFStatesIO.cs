/*
 * Reads or writes docking state as an XML document under a fixed root element. Each instance wraps
 * a current node: Save appends child elements whose text is the value, CreateChild returns a new
 * instance positioned on a nested element of the same XmlDocument, and Close writes the document
 * to the file in write mode. Reads search the current node's direct children by name, so unlike
 * the line-based format the order of reads need not match the order of writes, and the first
 * element with a given name wins.
 */
using System;
using System.Xml;


namespace SOLVETOR.DockFloatNet
{
    class XMLFileDFStatesIO:DFStatesIO
    {
                #region Constructor
                public
                XMLFileDFStatesIO() 
                {

                }
                #endregion

                #region Interface implementation
                /// <summary>
                /// When reading, returns true only if the root element EvviBex_DockFloatNetLayout
                /// is found.
                /// </summary>
                public
                bool
                Init( string sFileName, bool bWrite )
                {
                    // Any exception, such as a missing file or malformed XML, makes Init return
                    // false.
                    try {
                        m_Doc    = new XmlDocument();
                        // With a null XmlResolver, Load does not resolve external resources such
                        // as a DTD.
                        m_Doc.XmlResolver = null;
                        m_XMLNode= m_Doc;
                        m_FileName = string.Copy(sFileName);
                        m_bWrite = bWrite;
                        if( !bWrite ) {
                            // After loading, the document's direct children are scanned for the
                            // layout root; on a match the instance moves onto it, otherwise false
                            // is returned with m_XMLNode still on the document.
                            m_Doc.Load(sFileName);
                            int iCnt = m_XMLNode.ChildNodes.Count;
                            int i;
                            for( i = 0; i < iCnt; i++ ) {
                                if( m_XMLNode.ChildNodes[i].Name.CompareTo("EvviBex_DockFloatNetLayout") == 0 ) {
                                    m_XMLNode = m_XMLNode.ChildNodes[i];
                                    return true;
                                }
                            }
                            return false;
                        } else {
                            // Write mode builds the declaration and root in memory only; nothing
                            // reaches disk until Close.
                            m_Doc.AppendChild(m_Doc.CreateXmlDeclaration("1.0",null,null));
                            XmlElement xmlelem;
                            xmlelem = m_Doc.CreateElement("EvviBex_DockFloatNetLayout");
                            m_Doc.AppendChild(xmlelem);
                            m_XMLNode = xmlelem;                            
                        }
                    } catch( Exception e ) {
                        string sSource = e.Source;
                        return false;
                    }

                    return true;

                }

                public override bool WriteVersion(string sVer, int iver, string extraInfo)
            {
                Save(null,sVer,iver);
                return true;
            }

                public override DFStatesIO CreateChild( string sKeyName )
                {
                    XMLFileDFStatesIO newChild = new XMLFileDFStatesIO();
                    // The child shares mode and document, but m_FileName is not copied, so the
                    // file name stays only on the instance set up by Init.
                    newChild.m_bWrite = m_bWrite;
                    newChild.m_Doc    = m_Doc;
                    if( m_bWrite ) {
                        // Each call appends a new element, so calling twice with the same key
                        // produces two sibling elements.
                        newChild.m_XMLNode = m_Doc.CreateElement(sKeyName);
                        m_XMLNode.AppendChild(newChild.m_XMLNode);
                    } else {
                        //we need to find the correct m_XMLNode
                        int iCnt = m_XMLNode.ChildNodes.Count;
                        int i;
                        // In read mode the first child with a matching name is used; null means
                        // the section is absent.
                        for( i = 0; i < iCnt; i++ ) {
                            if( m_XMLNode.ChildNodes[i].Name.CompareTo(sKeyName) == 0 ) {
                                newChild.m_XMLNode = m_XMLNode.ChildNodes[i];
                                return newChild;
                            }
                        }
                        return null;//did not find it
                    }

                    return newChild;
                }
                public override void RemoveChild(string sChildKeyName)
                {

                }
                
                public override void End( string sToken )
                {
                    // Nesting is expressed by element structure, so no end marker is written.
                    ;
                }   

                public override void Close()
                {
                    if( m_bWrite ) {
                        // Saving happens only here; an instance opened for reading writes nothing.
                        m_Doc.Save(m_FileName);
                    }
                }



                public override bool Save(DFStatesIO pParent, string sKey, int iValue)
                {
                    // Example: Save(null, "Width", 120) appends <Width>120</Width> under the
                    // current node; sKey must be a valid XML name or CreateElement throws.
                    XmlElement newElem   = m_Doc.CreateElement(sKey);
                    newElem.InnerText    = iValue.ToString();
                    m_XMLNode.AppendChild(newElem);
                    return true;
                }
                public override bool Save(DFStatesIO pParent, string sKey, string sValue)
                {
                    XmlElement newElem   = m_Doc.CreateElement(sKey);
                    newElem.InnerText    = sValue;
                    m_XMLNode.AppendChild(newElem);
                    return true;
                }

                public override int GetIntValue(string sKey,ref int iVal)
                {
                    int iCnt = m_XMLNode.ChildNodes.Count;
                    int i;
                    for( i = 0; i < iCnt; i++ ) {
                        if( m_XMLNode.ChildNodes[i].Name.CompareTo(sKey) == 0 ) {
                            // Only direct children are searched; InnerText that is not an integer
                            // makes int.Parse throw.
                            iVal = int.Parse(m_XMLNode.ChildNodes[i].InnerText);
                            return 0;
                        }
                    }

                    return -1;
                }

                public override int GetStringValue(string sKey,ref string sVal)
                {
                    int iCnt = m_XMLNode.ChildNodes.Count;
                    int i;
                    for( i = 0; i < iCnt; i++ ) {
                        if( m_XMLNode.ChildNodes[i].Name.CompareTo(sKey) == 0 ) {
                            // The first matching child's text is returned, which is empty for an
                            // element without content.
                            sVal = string.Copy(m_XMLNode.ChildNodes[i].InnerText);
                            return 0;
                        }
                    }

                    // -1 means no direct child has that name; sVal is left unchanged.
                    return -1;
                }

                public override int ReadVersion(string sVer, ref int iver, string extraInfo)
            {
                // The version is looked up like any integer entry, so it is found wherever it sits
                // among the current node's children.
                return GetIntValue(sVer, ref iver);
            }
            #endregion

                #region Private methods
                #endregion

                #region Member variables

                internal   bool                m_bWrite;
                /// <summary>
                /// The node this instance reads from or appends to; Init starts it on the document
                /// itself, then moves it to the root element.
                /// </summary>
                internal   XmlNode             m_XMLNode = null;
                internal   XmlDocument         m_Doc     = null;
                internal   String              m_FileName= null;
                #endregion
    }
}
