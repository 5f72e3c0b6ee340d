/*
 * Provides a do-nothing base for SAX-style XML callbacks by implementing the content, error and
 * entity-resolver interfaces with empty virtual methods. One object can fill all three roles, and
 * a subclass overrides only the events it cares about. Because Error, FatalError and Warning have
 * empty bodies, any XmlException passed to them is dropped unless a subclass overrides them.
 */
using System.Xml;

namespace Com.Garlabex.Asn1.Runtime
{
	public class XmlSaxDefaultHandler : XmlSaxContentHandler
		, XmlSaxErrorHandler
		, XmlSaxEntityResolver
	{
		/// <summary> Simple constructor</summary>
		public XmlSaxDefaultHandler()
			: base()
		{
		}
		
		#region XmlSaxContentHandler Members
		
		public virtual void Characters(char[] ch, int start, int length)
		{
		}
		
		public virtual void EndDocument()
		{
		}
		
		public virtual void EndElement(string ns, string localName, string qName)
		{
		}
		
		public virtual void EndPrefixMapping(string prefix)
		{
		}
		
		public virtual void IgnorableWhitespace(char[] chars, int start, int length)
		{
		}
		
		public virtual void ProcessingInstruction(string target, string data)
		{
		}

		public virtual void SetDocumentLocator(XmlSaxLocator locator)
		{
		}
		
		public virtual void SkippedEntity(string name)
		{
		}
		
		public virtual void StartDocument()
		{
		}
		
		public virtual void StartElement(string ns, string localName, string qName,
		                                XmlAttributes attributes)
		{
		}
	
		public virtual void StartPrefixMapping(string prefix, string uri)
		{
		}
	
		#endregion
	
		#region XmlSaxErrorHandler Members
		
		public virtual void Error(System.Xml.XmlException exception)
		{
		}
	
		public virtual void FatalError(System.Xml.XmlException exception)
		{
		}
	
		public virtual void Warning(System.Xml.XmlException exception)
		{
		}
		#endregion
	
		#region XmlSaxEntityResolver Members
	
		public virtual XmlSource ResolveEntity(string publicId, string systemId)
		{
		    // Every entity request gets null here; a subclass must override this to return an
		    // XmlSource.
		    return null;
		}
		
		#endregion
	}
}
