// Stand-in for the capture product's shared base utilities (ASBU): an XML element wrapper. A DataElement
// made with new DataElement() holds no element (IsNull) until SetXmlString gives it the document's root.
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
    }
}
