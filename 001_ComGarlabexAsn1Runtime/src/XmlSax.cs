namespace Com.Garlabex.Asn1.Runtime {
    using System.Xml;

    /// <summary>Receives the content events of a SAX parse.</summary>
    public interface XmlSaxContentHandler {
        void Characters(char[] ch, int start, int length);
        void EndDocument();
        void EndElement(string ns, string localName, string qName);
        void EndPrefixMapping(string prefix);
        void IgnorableWhitespace(char[] chars, int start, int length);
        void ProcessingInstruction(string target, string data);
        void SetDocumentLocator(XmlSaxLocator locator);
        void SkippedEntity(string name);
        void StartDocument();
        void StartElement(string ns, string localName, string qName, XmlAttributes attributes);
        void StartPrefixMapping(string prefix, string uri);
    }

    /// <summary>Receives the errors of a SAX parse.</summary>
    public interface XmlSaxErrorHandler {
        void Error(XmlException exception);
        void FatalError(XmlException exception);
        void Warning(XmlException exception);
    }

    /// <summary>Resolves external entities of a SAX parse.</summary>
    public interface XmlSaxEntityResolver {
        XmlSource ResolveEntity(string publicId, string systemId);
    }

    /// <summary>Where in the document a SAX event comes from.</summary>
    public interface XmlSaxLocator {
    }

    /// <summary>The attributes of an element in a SAX StartElement event.</summary>
    public interface XmlAttributes {
    }

    /// <summary>An input document of a SAX parse.</summary>
    public class XmlSource {
    }
}
