// Stand-in for the Windows Runtime's Windows.Data.Xml.Dom (part of Windows, not to be had here),
// handed on to System.Xml; only the members that ixnono.w8r calls are here.
namespace Windows.Data.Xml.Dom
{
    public interface IXmlNode
    {
        IXmlNode AppendChild(IXmlNode newChild);
    }

    public class XmlNode : IXmlNode
    {
        internal readonly System.Xml.XmlNode Inner;

        internal XmlNode(System.Xml.XmlNode inner) { Inner = inner; }

        /// <summary>
        /// Here a matched text, attribute or other non-element node comes back as a plain XmlNode.
        /// Windows returns its typed class, such as XmlText.
        /// </summary>
        internal static XmlNode Wrap(System.Xml.XmlNode node)
        {
            if (node == null) return null;
            var element = node as System.Xml.XmlElement;
            return element != null ? new XmlElement(element) : new XmlNode(node);
        }

        public IXmlNode AppendChild(IXmlNode newChild)
        {
            Inner.AppendChild(((XmlNode)newChild).Inner);
            return newChild;
        }
    }

    public sealed class XmlElement : XmlNode
    {
        internal XmlElement(System.Xml.XmlElement inner) : base(inner) { }

        public void SetAttribute(string attributeName, string attributeValue)
        {
            ((System.Xml.XmlElement)Inner).SetAttribute(attributeName, attributeValue);
        }
    }

    public sealed class XmlNodeList
    {
        readonly System.Xml.XmlNodeList inner;

        internal XmlNodeList(System.Xml.XmlNodeList inner) { this.inner = inner; }

        public IXmlNode Item(uint index) { return XmlNode.Wrap(inner.Item((int)index)); }
    }

    public sealed class XmlDocument : XmlNode
    {
        public XmlDocument() : base(new System.Xml.XmlDocument()) { }

        System.Xml.XmlDocument Doc { get { return (System.Xml.XmlDocument)Inner; } }

        /// <summary>Malformed XML throws System.Xml.XmlException.</summary>
        public void LoadXml(string xml) { Doc.LoadXml(xml); }

        public string GetXml() { return Doc.OuterXml; }

        public XmlNodeList GetElementsByTagName(string tagName) { return new XmlNodeList(Doc.GetElementsByTagName(tagName)); }

        public XmlElement CreateElement(string tagName) { return new XmlElement(Doc.CreateElement(tagName)); }

        public IXmlNode CreateTextNode(string data) { return new XmlNode(Doc.CreateTextNode(data)); }

        public IXmlNode SelectSingleNode(string xpath) { return Wrap(Doc.SelectSingleNode(xpath)); }
    }
}
