/*
 * Keeps one client's contacts and produces or repairs XML contact-content documents whose root is
 * a "content" element carrying version, iseditable and revision attributes. One constructor reads
 * version and revision from an existing document, falling back to defaults. The other takes
 * prepared group lists, groups and contacts, and indexes the contacts by contact id. Builder
 * methods create a full skeleton with Favorites (100) and Contacts (200) grouplists, or a minimal
 * one with only an empty contactlist. VerifyAndFixXmlDataModel makes sure the content root, a
 * Favorites grouplist with an editable group, and the contactlist exist. Contact reads lock the
 * dictionary's SyncRoot and hand out clones.
 */
using System.Collections;
using System.Collections.Generic;
using NLog;
using System;
using System.Linq;
using System.Xml.Linq;

namespace UCServerConnector.Model
{
	internal class ClientContentXMLData
	{
		public string XmlVersion
		{
			get
			{
				return this.m_sXmlVersion;
			}
			private set
			{
				this.m_sXmlVersion = value;
			}
		}

		/// <summary>
		/// Client identifier text appended to every log message this class writes, so log lines can
		/// be traced to a client.
		/// </summary>
		internal string sClient_ToLog_String
		{
			get
			{
				return this.m_sClientToLog;
			}
			private set
			{
				this.m_sClientToLog = value;
			}
		}

		public string ConventRevision
		{
			get
			{
				return this.m_sConventRevision;
			}
			private set
			{
				this.m_sConventRevision = value;
			}
		}

		/// <summary>
		/// Only version and revision are read from the document; the contact dictionary starts
		/// empty and no groups are parsed here.
		/// </summary>
		internal ClientContentXMLData(XDocument xDocument, string sClientLogString)
		{
			this.m_sClientToLog = sClientLogString;
			this.m_ContactData = new Dictionary<string, ClientContentContact>();
			this.XmlVersion = this.GetXmlRootAttributeValue(xDocument, "version", "2");
			// The revision fallback is the current UTC time as a Unix timestamp string, so a
			// document without a revision attribute gets a fresh one on every load.
			string _s = Common.ConvertToUnixTimestamp(DateTime.UtcNow).ToString();
			this.ConventRevision = this.GetXmlRootAttributeValue(xDocument, "revision", _s);
		}

		/// <summary>
		/// Version is always "2", and the revision is a fixed timestamp rather than the current
		/// time, so every instance built this way reports the same revision.
		/// </summary>
		internal ClientContentXMLData(List<ContactGroupCluster> groupLists, List<ContactGroup> groups, List<ClientContentContact> contacts, string sClientLogString)
		{
			this.XmlVersion = "2";
			this.ConventRevision = Common.ConvertToUnixTimestamp(new DateTime(2019, 12, 19)).ToString();
			this.m_sClientToLog = sClientLogString;
			this.m_ContactData = new Dictionary<string, ClientContentContact>();
			foreach (ClientContentContact clientContentContact in contacts)
			{
				// Dictionary.Add throws ArgumentException when two contacts share an sContactId,
				// and ArgumentNullException when an id is null.
				this.m_ContactData.Add(clientContentContact.sContactId, clientContentContact);
			}
			// The caller's lists are stored by reference, so later changes to them by the caller
			// show up in this object.
			this._groupLists = groupLists;
			this._groups = groups;
		}

		internal void CleanupModel()
		{
		}

		/// <summary>
		/// Takes the dictionary's SyncRoot lock and clones every contact inside it, so callers can
		/// change the returned objects without touching the stored ones; the order follows
		/// dictionary enumeration.
		/// </summary>
		internal List<ClientContentContact> GetContactsClone()
		{
			List<ClientContentContact> list = new List<ClientContentContact>();
			lock (((ICollection)this.m_ContactData).SyncRoot)
			{
				foreach (ClientContentContact clientConentContact in this.m_ContactData.Values)
				{
					list.Add((ClientContentContact)clientConentContact.Clone());
				}
			}
			return list;
		}

		/// <summary>
		/// Builds a fresh default document that ignores this instance's contacts and groups: an
		/// empty contactlist, plus Favorites (id 100) and Contacts (id 200) grouplists, each
		/// holding one unnamed editable group. The revision is the current UTC timestamp.
		/// </summary>
		internal XDocument CreateDataAsXDocument()
		{
			XDocument xdocument = new XDocument(new XDeclaration("1.0", "UTF-8", "yes"), new object[0]);
			string text = Common.ConvertToUnixTimestamp(DateTime.UtcNow).ToString();
			xdocument.Add(new XElement("content", new object[]
			{
				new XAttribute("version", "2"),
				new XAttribute("iseditable", "1"),
				new XAttribute("revision", text),
				new XElement("contactlist", new XElement("contactdata")),
				new XElement("grouplist", new object[]
				{
					new XAttribute("name", "Favorites"),
					new XAttribute("id", "100"),
					new XAttribute("iseditable", "1"),
					new XElement("group", new object[]
					{
						new XAttribute("name", ""),
						new XAttribute("id", "g:G780"),
						new XAttribute("iseditable", "1"),
						new XAttribute("autorefresh", "0"),
						new XAttribute("orderby", "")
					})
				}),
				new XElement("grouplist", new object[]
				{
					new XAttribute("name", "Contacts"),
					new XAttribute("id", "200"),
					new XAttribute("iseditable", "1"),
					new XElement("group", new object[]
					{
						new XAttribute("name", ""),
						new XAttribute("id", "g:G781"),
						new XAttribute("iseditable", "1"),
						new XAttribute("autorefresh", "0"),
						new XAttribute("orderby", "")
					})
				})
			}));
			return xdocument;
		}

		/// <summary>
		/// Returns the same default skeleton as CreateDataAsXDocument, stamped with the current
		/// time; the stored contacts and groups are not written into it.
		/// </summary>
		internal XDocument GetDataAsXDocument()
		{
			XDocument xdocument = new XDocument(new XDeclaration("1.0", "UTF-8", "yes"), new object[0]);
			string text = Common.ConvertToUnixTimestamp(DateTime.UtcNow).ToString();
			xdocument.Add(new XElement("content", new object[]
			{
				new XAttribute("version", "2"),
				new XAttribute("iseditable", "1"),
				new XAttribute("revision", text),
				new XElement("contactlist", new XElement("contactdata")),
				new XElement("grouplist", new object[]
				{
					new XAttribute("name", "Favorites"),
					new XAttribute("id", "100"),
					new XAttribute("iseditable", "1"),
					new XElement("group", new object[]
					{
						new XAttribute("name", ""),
						new XAttribute("id", "g:G780"),
						new XAttribute("iseditable", "1"),
						new XAttribute("autorefresh", "0"),
						new XAttribute("orderby", "")
					})
				}),
				new XElement("grouplist", new object[]
				{
					new XAttribute("name", "Contacts"),
					new XAttribute("id", "200"),
					new XAttribute("iseditable", "1"),
					new XElement("group", new object[]
					{
						new XAttribute("name", ""),
						new XAttribute("id", "g:G781"),
						new XAttribute("iseditable", "1"),
						new XAttribute("autorefresh", "0"),
						new XAttribute("orderby", "")
					})
				})
			}));
			return xdocument;
		}

		internal void WriteDataMembers4Log(string sLoggerPrefixMessage, Logger logger)
		{
			if (logger == null)
			{
				return;
			}
		}

		/// <summary>
		/// Builds the smallest valid document, holding only the root attributes and an empty
		/// contactlist/contactdata pair; VerifyAndFixXmlDataModel can later add the Favorites
		/// grouplist.
		/// </summary>
		internal static XDocument CreateNewClientContentXml(string sRevision)
		{
			XDocument xdocument = new XDocument(new XDeclaration("1.0", "UTF-8", "yes"), new object[0]);
			XElement content = new XElement("contactlist", new XElement("contactdata"));
			xdocument.Add(new XElement("content", new object[]
			{
				new XAttribute("version", "2"),
				new XAttribute("iseditable", "1"),
				new XAttribute("revision", sRevision),
				content
			}));
			return xdocument;
		}

		/// <summary>
		/// Repairs a document in place and, through the ref parameter, hands back the revision it
		/// settled on. Each missing piece is created and then looked up again, and the method stops
		/// with an error log if a re-lookup still finds nothing.
		/// </summary>
		private void VerifyAndFixXmlDataModel(ref XDocument xmlDocument, ref string sRevisionId)
		{
			// The revision is resolved in this order: the caller's value, then the root attribute,
			// then a fixed timestamp. As a result sRevisionId is never blank after these two
			// checks.
			if (string.IsNullOrWhiteSpace(sRevisionId))
			{
				sRevisionId = this.GetXmlRootAttributeValue(xmlDocument, "revision", sRevisionId);
			}
			if (string.IsNullOrWhiteSpace(sRevisionId))
			{
				sRevisionId = Common.ConvertToUnixTimestamp(new DateTime(2009, 12, 19)).ToString();
			}
			// SingleOrDefault throws InvalidOperationException when the document holds more than
			// one content element at any depth.
			XElement xelement = (from element in xmlDocument.Descendants("content")
			select element).SingleOrDefault<XElement>();
			if (xelement == null)
			{
				if (ClientContentXMLData.m_Log.IsDebugEnabled)
				{
					ClientContentXMLData.m_Log.Debug(string.Format("ClientContent add element [content] {0}", this.sClient_ToLog_String));
				}
				// XDocument accepts only one root element, so this add succeeds only when the
				// document has no root yet.
				xmlDocument.Add(new XElement("content", new object[]
				{
					new XAttribute("revision", sRevisionId),
					new XAttribute("iseditable", "1"),
					new XAttribute("version", "2")
				}));
			}
			xelement = (from element in xmlDocument.Descendants("content")
			select element).SingleOrDefault<XElement>();
			if (xelement == null)
			{
				ClientContentXMLData.m_Log.Error("ClientContent add element [content] failed. {0}", this.sClient_ToLog_String);
				return;
			}
			bool flag = false;
			// An existing Favorites grouplist is parsed together with its groups and items, so the
			// rebuilt element written back below keeps them.
			XElement groupClusterElement = this.GetGroupClusterElement(xmlDocument, "100");
			ContactGroupCluster contactGroupCluster = null;
			if (groupClusterElement != null)
			{
				contactGroupCluster = new ContactGroupCluster(groupClusterElement, true, true);
			}
			else
			{
				if (ClientContentXMLData.m_Log.IsDebugEnabled)
				{
					ClientContentXMLData.m_Log.Debug(string.Format("ClientContent add element [content.grouplist.favorites] {0}", this.sClient_ToLog_String));
				}
				contactGroupCluster = new ContactGroupCluster("100", "Favorites");
				contactGroupCluster.IsEditable = true;
				flag = true;
			}
			// A new Favorites group is added only when the cluster has no editable group. For
			// example, a parsed cluster whose groups all have iseditable="0" gets one, and so does
			// a cluster with no groups, because the loop finds nothing.
			flag = true;
			foreach (ContactGroup contactGroup in contactGroupCluster.ContactGroups)
			{
				if (contactGroup.IsEditable)
				{
					flag = false;
					break;
				}
			}
			if (flag)
			{
				string nextGroupId = contactGroupCluster.GetNextGroupId();
				ContactGroup contactGroup2 = new ContactGroup();
				contactGroup2.GroupId = nextGroupId;
				contactGroup2.GroupName = "Favorites";
				contactGroupCluster.AddOrUpdateGroup(ref contactGroup2);
			}
			// Any existing Favorites grouplist is removed before the rebuilt one, items included, is
			// appended.
			if (groupClusterElement != null)
			{
				groupClusterElement.Remove();
			}
			xelement.Add(contactGroupCluster.GetXmlContent(true, true));
			// This second lookup confirms that the rebuilt grouplist actually landed under the
			// content element.
			groupClusterElement = this.GetGroupClusterElement(xmlDocument, "100");
			if (groupClusterElement == null)
			{
				ClientContentXMLData.m_Log.Error("ClientContent add element [content.grouplist.favorites] failed {0}", this.sClient_ToLog_String);
				return;
			}
			// Only a contactlist under a content element counts; if none is found, an empty
			// contactlist/contactdata pair is appended to the root.
			XElement xelement2 = (from element in xmlDocument.Descendants("content").Descendants("contactlist")
			select element).SingleOrDefault<XElement>();
			if (xelement2 == null)
			{
				if (ClientContentXMLData.m_Log.IsDebugEnabled)
				{
					ClientContentXMLData.m_Log.Debug(string.Format("ClientContent add element [content.contactlist] {0}", this.sClient_ToLog_String));
				}
				xelement.Add(new XElement("contactlist", new XElement("contactdata")));
			}
		}

		/// <summary>
		/// Gathers the attributes of every content element at any depth and returns the first one
		/// whose local name matches case-insensitively. A null document or no match returns
		/// sDefaultValue. Example: with &lt;content Version="3"&gt;, asking for "version" returns
		/// "3".
		/// </summary>
		internal string GetXmlRootAttributeValue(XDocument xmlContentDoc, string sAttributeName, string sDefaultValue)
		{
			string result = sDefaultValue;
			if (xmlContentDoc == null)
			{
				return result;
			}
			List<XAttribute> list = (from attribute in xmlContentDoc.Descendants("content").Attributes()
			select attribute).ToList<XAttribute>();
			foreach (XAttribute xattribute in list)
			{
				if (xattribute.Name.LocalName.Equals(sAttributeName, StringComparison.InvariantCultureIgnoreCase))
				{
					result = xattribute.Value;
					break;
				}
			}
			return result;
		}

		internal void SetXmlRootAttributeValue(ref XDocument xmlContentDoc, string sAttributeName, string sAttributeValue)
		{
			if (xmlContentDoc == null)
			{
				return;
			}
			bool flag = false;
			List<XAttribute> list = (from attribute in xmlContentDoc.Descendants("content").Attributes()
			select attribute).ToList<XAttribute>();
			foreach (XAttribute xattribute in list)
			{
				// When a match is found, only its value changes; the attribute keeps its original
				// name casing.
				if (xattribute.Name.LocalName.Equals(sAttributeName, StringComparison.InvariantCultureIgnoreCase))
				{
					xattribute.SetValue(sAttributeValue);
					flag = true;
					break;
				}
			}
			if (!flag)
			{
				// With no matching attribute, a new one is added to the first content element; if
				// there is no content element, nothing is written.
				XElement contentElement = xmlContentDoc.Descendants("content").FirstOrDefault<XElement>();
				if (contentElement != null)
				{
					contentElement.Add(new XAttribute(sAttributeName, sAttributeValue));
				}
			}
		}

		/// <summary>
		/// Returns the first grouplist under any content element whose id exactly equals the given
		/// id, using ordinal, case-sensitive string equality, or null if none matches.
		/// </summary>
		private XElement GetGroupClusterElement(XDocument xmlContentDoc, string contactGroupClusterId)
		{
			XElement xelement = (from contactGroup in xmlContentDoc.Descendants("content").Descendants("grouplist")
			let groupClusterId = contactGroup.Attribute("id")
			where groupClusterId != null && groupClusterId.Value == contactGroupClusterId
			select contactGroup).FirstOrDefault<XElement>();
			return xelement;
		}

		private static Logger m_Log = LogManager.GetCurrentClassLogger();

		/// <summary>
		/// Every enumeration of this dictionary locks its ICollection.SyncRoot; volatile only makes
		/// reads of the reference itself volatile.
		/// </summary>
		private volatile Dictionary<string, ClientContentContact> m_ContactData;

		private readonly List<ContactGroupCluster> _groupLists = new List<ContactGroupCluster>();
		private readonly List<ContactGroup> _groups = new List<ContactGroup>();

		private string m_sXmlVersion = "2";

		private string m_sClientToLog = "1";

		private string m_sConventRevision = string.Empty;
	}
}
