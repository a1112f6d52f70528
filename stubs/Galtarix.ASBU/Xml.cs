// Stand-in for the capture product's shared base utilities (ASBU): an XML element wrapper. A DataElement
// made with new DataElement() holds no element (IsNull) until SetXmlString gives it the document's root.
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Xml;

namespace Galtarix.ASBU.Xml
{
    public class DataElement
    {
        private XmlElement m_oElement;

        public DataElement()
        {
        }

        private DataElement(XmlElement oElement)
        {
            m_oElement = oElement;
        }

        public void SetXmlString(string strXml)
        {
            XmlDocument oDocument = new XmlDocument();
            oDocument.LoadXml(strXml);
            m_oElement = oDocument.DocumentElement;
        }

        public string GetXmlString(bool bXmlDeclaration)
        {
            return (bXmlDeclaration ? "<?xml version=\"1.0\"?>" : "") + m_oElement.OuterXml;
        }

        public bool IsNull()
        {
            return m_oElement == null;
        }

        /// <summary>
        /// The first child element of that name, or null.
        /// </summary>
        public DataElement FindChildElementByName(string strName)
        {
            XmlElement oChild = m_oElement[strName];
            return oChild == null ? null : new DataElement(oChild);
        }

        public string GetStringAttribute(string strName)
        {
            return m_oElement.GetAttribute(strName);
        }

        public string GetStringAttribute(string strName, string strDefault)
        {
            return m_oElement.HasAttribute(strName) ? m_oElement.GetAttribute(strName) : strDefault;
        }

        public void Delete()
        {
            m_oElement.ParentNode.RemoveChild(m_oElement);
        }

        public int GetIntAttribute(string strName, int nDefault)
        {
            return m_oElement.HasAttribute(strName) ? int.Parse(m_oElement.GetAttribute(strName)) : nDefault;
        }

        /// <summary>
        /// A new document whose root element has that name.
        /// </summary>
        public DataElement(string strName)
        {
            XmlDocument oDocument = new XmlDocument();
            m_oElement = (XmlElement) oDocument.AppendChild(oDocument.CreateElement(strName));
        }

        public string GetXmlString()
        {
            return GetXmlString(false);
        }

        /// <summary>
        /// The elements an XPath query from this element selects, as DataElements.
        /// </summary>
        public IEnumerator FindChildElementsByQuery(string strQuery)
        {
            return FindAllChildElementsByName(strQuery).GetEnumerator();
        }

        /// <summary>
        /// The first element a relative path such as "Row/Columns" selects, or a null element (IsNull).
        /// </summary>
        public DataElement FindSingleChildElementByName(string strPath)
        {
            return new DataElement(m_oElement.SelectSingleNode(strPath) as XmlElement);
        }

        public List<DataElement> FindAllChildElementsByName(string strPath)
        {
            List<DataElement> oElements = new List<DataElement>();
            foreach (XmlNode oNode in m_oElement.SelectNodes(strPath))
            {
                if (oNode is XmlElement)
                {
                    oElements.Add(new DataElement((XmlElement) oNode));
                }
            }
            return oElements;
        }

        public DataElement CreateChildElement(string strName)
        {
            return new DataElement((XmlElement) m_oElement.AppendChild(m_oElement.OwnerDocument.CreateElement(strName)));
        }

        /// <summary>
        /// The element's text, unescaped.
        /// </summary>
        public string ElementText
        {
            get { return m_oElement.InnerText; }
            set { m_oElement.InnerText = value; }
        }

        /// <summary>
        /// A missing or empty attribute reads as 0.
        /// </summary>
        public int GetLongAttribute(string strName)
        {
            string strValue = GetStringAttribute(strName);
            return strValue.Length == 0 ? 0 : int.Parse(strValue, CultureInfo.InvariantCulture);
        }

        public int GetIntAttribute(string strName)
        {
            return GetLongAttribute(strName);
        }

        public bool GetBooleanAttribute(string strName)
        {
            return GetBooleanAttribute(strName, false);
        }

        /// <summary>
        /// "1" and "true" read as true; a missing attribute as the default.
        /// </summary>
        public bool GetBooleanAttribute(string strName, bool bDefault)
        {
            if (!m_oElement.HasAttribute(strName))
            {
                return bDefault;
            }
            string strValue = m_oElement.GetAttribute(strName);
            return strValue == "1" || string.Equals(strValue, "true", System.StringComparison.OrdinalIgnoreCase);
        }

        public void SetStringAttribute(string strName, string strValue)
        {
            m_oElement.SetAttribute(strName, strValue ?? "");
        }

        public void SetLongAttribute(string strName, int nValue)
        {
            SetStringAttribute(strName, nValue.ToString(CultureInfo.InvariantCulture));
        }

        public void SetBooleanAttribute(string strName, bool bValue)
        {
            SetStringAttribute(strName, bValue ? "1" : "0");
        }

        public void SetDateAttribute(string strName, System.DateTime dtmValue)
        {
            SetStringAttribute(strName, dtmValue.ToString(GetDateFormat(), CultureInfo.InvariantCulture));
        }

        /// <summary>
        /// The culture-independent format of dates in the product's XML.
        /// </summary>
        public static string GetDateFormat()
        {
            return "yyyy-MM-dd'T'HH:mm:ss";
        }
    }
}
