/*
 * Holds one contact record and converts it between three forms: the ASN.1 object exchanged with
 * the server (the AsnNetDatabaseContact constructor and GetAsnObject), an XML contact element (the
 * XElement constructor and GetXmlContent), and plain properties. Identity rests on the
 * EntryIDDB/EntryIDStore/EntryID triple, with the SIP address as a fallback. CreateContactId and
 * GetUniqueKey derive IDs from these values, and IsSameContact and IsSamePresenceId compare by
 * them. UpdateNetDatabaseContact uses those comparisons to decide how far a remote copy may
 * overwrite local values. The photo lives both in ImageDatas and in the jpegPhoto optional
 * parameter, and the ImageDatas setter keeps the two in step.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.IO;
using System.Reflection;
using System.Xml.Linq;
using System.Drawing;

using ENetASNLibV4;
using ENetCLRLib;

using Jallavik.Shared.Common;

using NLog;

namespace UCServerConnector.Model
{
    /// <summary>
    /// Equals compares field values, while IsSameContact compares identity keys. Clone gives a
    /// memberwise copy that holds the objects returned by the Clone methods of the custom field
    /// list and the optional parameter collection.
    /// </summary>
    public class NetDatabaseContact : INetDatabaseContact, ICloneable
    {
        /// <summary>
        /// Logger for this class
        /// </summary>
        private static Logger m_Log = LogManager.GetCurrentClassLogger();

        #region static variables

        /// <summary>
        /// Property names with their first character cut off, in the form GetAdditionalAttributes
        /// compares them: "d" is what remains of Id, "ustomFields" of customFields, "mageDatas" of
        /// ImageDatas and "Valid" of bValid. A listed property is either written explicitly by
        /// GetXmlContent or not written to XML at all. The empty entry covers any one-letter
        /// property name.
        /// </summary>
        private static List<string> excludedVars = new List<string> { "d", "DatabaseName", "SIPAddress", "EntryIDDB", "EntryIDStore", "EntryID", "CtiServerUserName", "PrivateContact", "CtiServerUser", "Valid", "fields", "excludedVars", "ustomFields", "ptionalParams", "mageDatas", "" };
        /// <summary>
        /// Public properties of the runtime type, read once by the first constructor call and then
        /// shared by every instance. Both the XML constructor and GetAdditionalAttributes iterate
        /// this list. The internal sPresenceID is not in it, because GetProperties returns public
        /// members only.
        /// </summary>
        private static List<PropertyInfo> m_properties = null;

        #endregion

        #region class member

        /// <summary>
        /// Defaults to true. The ASN constructor overwrites it only when the server sends the flag,
        /// and GetXmlContent never writes it.
        /// </summary>
        bool _bValid = true;
        /// <summary>
        /// Numeric flags kept as Int64. XML writes them as IsCtiServerUser and IsPrivateContact,
        /// and GetMemberName maps those element names back to lCtiServerUser and lPrivateContact.
        /// </summary>
        Int64 _lCtiServerUser = default(Int64);
        Int64 _lPrivateContact = default(Int64);
        StringPairList _customFields = new StringPairList();
        /// <summary>
        /// Internal, so code elsewhere in the assembly can read it. Besides the parameters supplied
        /// by the server, it carries the jpegPhoto entry that UpdateOptionalParamsForImageData
        /// keeps equal to ImageDatas.
        /// </summary>
        internal OptionalParameters optionalParams = new OptionalParameters();
        string _sAssistantTelephoneNumber = "";
        string _sBody = "";
        string _sBusinessAddressCity = "";
        string _sBusinessAddressCountry = "";
        string _sBusinessAddressPostalCode = "";
        string _sBusinessAddressState = "";
        string _sBusinessAddressStreet = "";
        string _sCallbackTelephoneNumber = "";
        string _sCarTelephoneNumber = "";
        string _sCompany = "";
        string _sCompanyMainTelephoneNumber = "";
        string _sCtiServerUserName = "";
        string _sCustomerID = "";
        string _sDatabaseName = "";
        string _sDepartment = "";
        string _sDirectWebLink = "";
        string _sDisplayName = "";
        string _sEMail = "";
        string _sEMail2 = "";
        string _sEMail3 = "";
        /// <summary>
        /// The three entry keys. Together they identify a contact in IsSameContact, HasValidKeys,
        /// GetUniqueKey and CreateContactId. A DB part of "DB11" makes IsUCServerContact true, and
        /// a store part of "lines" or "users" selects the ID scheme in CreateContactId.
        /// </summary>
        string m_sEntryID = "";
        string m_sEntryIDDB = "";
        string m_sEntryIDStore = "";
        string _sFaxBusiness = "";
        string _sFaxHome = "";
        string _sFirstName = "";
        string _sFound = "";
        string _sISDNTelephoneNumber = "";
        string _sJobTitle = "";
        string _sLastName = "";
        string _sOfficeRoomNumber = "";
        string _sOtherAddressCity = "";
        string _sOtherAddressCountry = "";
        string _sOtherAddressPostalCode = "";
        string _sOtherAddressState = "";
        string _sOtherAddressStreet = "";
        string _sOtherTelephoneNumber = "";
        string _sPagerTelephoneNumber = "";
        string _sPhoneBusiness = "";
        string _sPhoneBusiness2 = "";
        string _sPhoneHome = "";
        string _sPhoneHome2 = "";
        string _sPhoneMobile = "";
        string _sPrimaryTelephoneNumber = "";
        string _sPrivateAddressCity = "";
        string _sPrivateAddressCountry = "";
        string _sPrivateAddressPostalCode = "";
        string _sPrivateAddressState = "";
        string _sPrivateAddressStreet = "";
        string _sRadioTelephoneNumber = "";
        /// <summary>
        /// Raw SIP value as it was assigned. The sSIPAddress getter normalises it on every read, so
        /// the property can return a different string than the one that was set.
        /// </summary>
        string m_sSIPAddress = "";
        string _sTTYTTDTelephoneNumber = "";
        string _sWebPageURL = "";
        /// <summary>
        /// Set from the XML presenceid element or attribute, from the SIP address in the ASN
        /// constructor, or by merging. IsSamePresenceId compares this value before falling back to
        /// the SIP address.
        /// </summary>
        string m_sPresenceID = "";
        /// <summary>
        /// Contact ID string in a "c:", "l:" or SIP-derived form. It is not part of Equals, but
        /// IsSameContact falls back to it when the entry IDs differ.
        /// </summary>
        string _id = "";
        /// <summary>
        /// Last result of GetUniqueKey, written under the lock there. Only that method and its
        /// trace log read it.
        /// </summary>
        string m_sContactUniqueKey;
        #endregion

        #region properties

        public string Id
        {
            get { return _id; }
            set { _id = value; }
        }

        /// <summary>
        /// Reads go through SIPManager.GetSIPAddressFromString. Comparisons, hashing in
        /// GetUniqueKey and serialisation therefore all see the normalised form, never the raw
        /// m_sSIPAddress.
        /// </summary>
        public string sSIPAddress
        {
            get { return SIPManager.GetSIPAddressFromString(m_sSIPAddress); }
            set { m_sSIPAddress = value; }
        }

        public string sEntryID
        {
            get { return m_sEntryID; }
            set { m_sEntryID = value; }
        }

        public string sEntryIDDB
        {
            get { return m_sEntryIDDB; }
            set { m_sEntryIDDB = value; }
        }

        public string sEntryIDStore
        {
            get { return m_sEntryIDStore; }
            set { m_sEntryIDStore = value; }
        }

        /// <summary>
        /// the presence id is for the most cases the sipaddress or at least the sip connection for the contact
        /// </summary>
        internal string sPresenceID
        {
            get { return m_sPresenceID; }
            set { m_sPresenceID = value; }
        }

        /// <summary>
        /// Photo bytes. The setter below mirrors them into optionalParams under the key jpegPhoto.
        /// </summary>
        byte[] m_imageDatas;
        public byte[] ImageDatas
        {
            get { return m_imageDatas; }
            set
            {
                // Compares SHA-1 hashes of the old and new data. Equal hashes, including null
                // replaced by null, leave both the field and optionalParams untouched, so
                // assigning the same bytes again does nothing.
                string sSha1HashValue_old = string.Empty;
                if (m_imageDatas != null)
                {
                    sSha1HashValue_old = StringManipulation.ToSHA1Hash(m_imageDatas);
                }
                string sSha1HashValue_new = string.Empty;
                if (value != null)
                {
                    sSha1HashValue_new = StringManipulation.ToSHA1Hash(value);
                }

                if (sSha1HashValue_old != sSha1HashValue_new)
                {
                    // The field is stored first and the jpegPhoto parameter is rebuilt afterwards,
                    // because UpdateOptionalParamsForImageData reads ImageDatas.
                    m_imageDatas = value;
                    UpdateOptionalParamsForImageData();
                }
            }
        }

        public bool bValid
        {
            get { return _bValid; }
            set { _bValid = value; }
        }

        /// <summary>
        /// The setter accepts null. GetCustomFields and HasCustomField treat null as an empty list,
        /// but Clone and GetAdditionalAttributes need it to be non-null.
        /// </summary>
        public StringPairList customFields
        {
            get { return _customFields; }
            set { _customFields = value; }
        }

        public Int64 lCtiServerUser
        {
            get { return _lCtiServerUser; }
            set { _lCtiServerUser = value; }
        }

        public Int64 lPrivateContact
        {
            get { return _lPrivateContact; }
            set { _lPrivateContact = value; }
        }

        public string sAssistantTelephoneNumber
        {
            get { return _sAssistantTelephoneNumber; }
            set { _sAssistantTelephoneNumber = value; }
        }

        public string sBody
        {
            get { return _sBody; }
            set { _sBody = value; }
        }

        public string sBusinessAddressCity
        {
            get { return _sBusinessAddressCity; }
            set { _sBusinessAddressCity = value; }
        }

        public string sBusinessAddressCountry
        {
            get { return _sBusinessAddressCountry; }
            set { _sBusinessAddressCountry = value; }
        }

        public string sBusinessAddressPostalCode
        {
            get { return _sBusinessAddressPostalCode; }
            set { _sBusinessAddressPostalCode = value; }
        }

        public string sBusinessAddressState
        {
            get { return _sBusinessAddressState; }
            set { _sBusinessAddressState = value; }
        }

        public string sBusinessAddressStreet
        {
            get { return _sBusinessAddressStreet; }
            set { _sBusinessAddressStreet = value; }
        }

        public string sCallbackTelephoneNumber
        {
            get { return _sCallbackTelephoneNumber; }
            set { _sCallbackTelephoneNumber = value; }
        }

        public string sCarTelephoneNumber
        {
            get { return _sCarTelephoneNumber; }
            set { _sCarTelephoneNumber = value; }
        }

        public string sCompany
        {
            get { return _sCompany; }
            set { _sCompany = value; }
        }

        public string sCompanyMainTelephoneNumber
        {
            get { return _sCompanyMainTelephoneNumber; }
            set { _sCompanyMainTelephoneNumber = value; }
        }

        public string sCtiServerUserName
        {
            get { return _sCtiServerUserName; }
            set { _sCtiServerUserName = value; }
        }

        public string sCustomerID
        {
            get { return _sCustomerID; }
            set { _sCustomerID = value; }
        }

        public string sDatabaseName
        {
            get { return _sDatabaseName; }
            set { _sDatabaseName = value; }
        }

        public string sDepartment
        {
            get { return _sDepartment; }
            set { _sDepartment = value; }
        }

        public string sDirectWebLink
        {
            get { return _sDirectWebLink; }
            set { _sDirectWebLink = value; }
        }

        public string sDisplayName
        {
            get { return _sDisplayName; }
            set { _sDisplayName = value; }
        }

        public string sEMail
        {
            get { return _sEMail; }
            set { _sEMail = value; }
        }

        public string sEMail2
        {
            get { return _sEMail2; }
            set { _sEMail2 = value; }
        }

        public string sEMail3
        {
            get { return _sEMail3; }
            set { _sEMail3 = value; }
        }

        public string sFaxBusiness
        {
            get { return _sFaxBusiness; }
            set { _sFaxBusiness = value; }
        }

        public string sFaxHome
        {
            get { return _sFaxHome; }
            set { _sFaxHome = value; }
        }

        public string sFirstName
        {
            get { return _sFirstName; }
            set { _sFirstName = value; }
        }

        public string sFound
        {
            get { return _sFound; }
            set { _sFound = value; }
        }

        public string sIsdnTelephoneNumber
        {
            get { return _sISDNTelephoneNumber; }
            set { _sISDNTelephoneNumber = value; }
        }

        public string sJobTitle
        {
            get { return _sJobTitle; }
            set { _sJobTitle = value; }
        }

        public string sLastName
        {
            get { return _sLastName; }
            set { _sLastName = value; }
        }

        public string sOfficeRoomNumber
        {
            get { return _sOfficeRoomNumber; }
            set { _sOfficeRoomNumber = value; }
        }

        public string sOtherAddressCity
        {
            get { return _sOtherAddressCity; }
            set { _sOtherAddressCity = value; }
        }

        public string sOtherAddressCountry
        {
            get { return _sOtherAddressCountry; }
            set { _sOtherAddressCountry = value; }
        }

        public string sOtherAddressPostalCode
        {
            get { return _sOtherAddressPostalCode; }
            set { _sOtherAddressPostalCode = value; }
        }

        public string sOtherAddressState
        {
            get { return _sOtherAddressState; }
            set { _sOtherAddressState = value; }
        }

        public string sOtherAddressStreet
        {
            get { return _sOtherAddressStreet; }
            set { _sOtherAddressStreet = value; }
        }

        public string sOtherTelephoneNumber
        {
            get { return _sOtherTelephoneNumber; }
            set { _sOtherTelephoneNumber = value; }
        }

        public string sPagerTelephoneNumber
        {
            get { return _sPagerTelephoneNumber; }
            set { _sPagerTelephoneNumber = value; }
        }

        public string sPhoneBusiness
        {
            get { return _sPhoneBusiness; }
            set { _sPhoneBusiness = value; }
        }

        public string sPhoneBusiness2
        {
            get { return _sPhoneBusiness2; }
            set { _sPhoneBusiness2 = value; }
        }

        public string sPhoneHome
        {
            get { return _sPhoneHome; }
            set { _sPhoneHome = value; }
        }

        public string sPhoneHome2
        {
            get { return _sPhoneHome2; }
            set { _sPhoneHome2 = value; }
        }

        public string sPhoneMobile
        {
            get { return _sPhoneMobile; }
            set { _sPhoneMobile = value; }
        }

        public string sPrimaryTelephoneNumber
        {
            get { return _sPrimaryTelephoneNumber; }
            set { _sPrimaryTelephoneNumber = value; }
        }

        public string sPrivateAddressCity
        {
            get { return _sPrivateAddressCity; }
            set { _sPrivateAddressCity = value; }
        }

        public string sPrivateAddressCountry
        {
            get { return _sPrivateAddressCountry; }
            set { _sPrivateAddressCountry = value; }
        }

        public string sPrivateAddressPostalCode
        {
            get { return _sPrivateAddressPostalCode; }
            set { _sPrivateAddressPostalCode = value; }
        }

        public string sPrivateAddressState
        {
            get { return _sPrivateAddressState; }
            set { _sPrivateAddressState = value; }
        }

        public string sPrivateAddressStreet
        {
            get { return _sPrivateAddressStreet; }
            set { _sPrivateAddressStreet = value; }
        }

        public string sRadioTelephoneNumber
        {
            get { return _sRadioTelephoneNumber; }
            set { _sRadioTelephoneNumber = value; }
        }

        public string sTtyttdTelephoneNumber
        {
            get { return _sTTYTTDTelephoneNumber; }
            set { _sTTYTTDTelephoneNumber = value; }
        }

        public string sWebPageUrl
        {
            get { return _sWebPageURL; }
            set { _sWebPageURL = value; }
        }

        #endregion


        /// <summary>
        /// Copies the custom fields into a NameValueCollection in list order, and a null list gives
        /// an empty collection. Duplicate keys end up under one name, whose values
        /// NameValueCollection returns joined with commas.
        /// </summary>
        public NameValueCollection GetCustomFields()
        {
            NameValueCollection customFields = new NameValueCollection();
            if (_customFields != null)
            {
                foreach (StringPair pair in _customFields)
                {
                    customFields.Add(pair.sKey, pair.sValue);
                }
            }
            return customFields;
        }

        public bool TryGetCustomField(int index, out string customFieldValue)
        {
            // Builds the field name from the index, so 3 gives "Custom3", and looks it up ignoring
            // case. customFieldValue is null whenever false is returned.
            string sFieldName = string.Format("Custom{0}", index);
            bool bResult = HasCustomField(sFieldName, out customFieldValue);

            return bResult;
        }

        public bool TryGetCustomField(string customFieldName, out string customFieldValue)
        {
            bool bResult = HasCustomField(customFieldName, out customFieldValue);
            return bResult;
        }

        public bool HasCustomField(int index)
        {
            // Uses the same "Custom" plus index naming as TryGetCustomField, so 0 gives "Custom0".
            // Only whether the field exists is reported.
            string sFieldName = string.Format("Custom{0}", index);
            bool bResult = HasCustomField(sFieldName);

            return bResult;
        }

        public bool HasCustomField(string customFieldName)
        {
            string sFieldValue = null;
            bool bResult = HasCustomField(customFieldName, out sFieldValue);
            return bResult;
        }

        /// <summary>
        /// Shared lookup behind all the public custom field accessors. It returns false with a null
        /// value when the list, its elements or any entries are missing. Otherwise it returns the
        /// value of the first key that matches ignoring case, so later duplicates are never seen.
        /// </summary>
        private bool HasCustomField(string customFieldName, out string customFieldValue)
        {
            customFieldValue = null;
            if (_customFields == null)
            {
                return false;
            }
            if (_customFields.elements == null)
            {
                return false;
            }
            if (_customFields.elements.Count <= 0)
            {
                return false;
            }

            bool bFieldFound = false;
            foreach (StringPair stringPair in _customFields.elements)
            {
                if (stringPair.sKey.Equals(customFieldName, StringComparison.InvariantCultureIgnoreCase))
                {
                    bFieldFound = true;
                    customFieldValue = stringPair.sValue;
                    break;
                }
            }
            return bFieldFound;
        }

        #region Constructors

        public NetDatabaseContact()
        {
            // Fills the static property cache on first use; it is never refreshed afterwards.
            if (m_properties == null)
                m_properties = GetType().GetProperties().ToList();

            // The XML constructor's GetMemberName adds to _customFields, and the ImageDatas setter
            // reads optionalParams. Both objects must therefore exist before either of those runs.
            optionalParams = new OptionalParameters();
            _customFields = new StringPairList();
        }

        internal NetDatabaseContact(XElement xmlElement)
            : this()
        {
            if (xmlElement != null)
            {             
                // Each child element is resolved in one of two ways: directly to a property, or
                // through GetMemberName when no property name fits.
                foreach (XElement contactItem in xmlElement.Elements())
                {
                    // Appending "*" to both lower-case names turns the substring search into a
                    // suffix test. For example, <FirstName> matches sFirstName, and <EntryID>
                    // matches sEntryID but not sEntryIDDB. SingleOrDefault throws when two
                    // property names end with the same element name, so a new property must not
                    // end with a name already used in the XML.
                    PropertyInfo propertyInfo = m_properties.SingleOrDefault(f => (f.Name.ToLower() + "*").IndexOf(contactItem.Name.LocalName.ToLower() + "*") >= 0);
                    if (propertyInfo != null)
                    {
                        // SetValue converts the value by the property's first letter. A matched
                        // property starting with any other letter, such as customFields, is left
                        // unset.
                        SetValue(propertyInfo, contactItem.Value);
                    }
                    else
                    {
                        // No property matched. GetMemberName either stores the value itself
                        // (presence ID, entry keys, SIP address, photo, or unknown names as custom
                        // fields) and returns "", or it returns a property name for the
                        // IsCtiServerUser and IsPrivateContact elements.
                        string Membername = GetMemberName(contactItem.Name.LocalName.ToLower(), contactItem, contactItem.Value);
                        if (Membername.Length > 0)
                        {
                            // This second lookup is a plain substring test, so the returned name
                            // must appear in only one property name.
                            propertyInfo = m_properties.SingleOrDefault(f => f.Name.ToLower().IndexOf(Membername.ToLower()) >= 0);
                            if (propertyInfo != null)
                            {
                                SetValue(propertyInfo, contactItem.Value);
                            }
                        }
                    }
                }

                // The id attribute is consulted only while Id is still blank. A value that starts
                // with "DB" and has none of the c:, l: or sip: markers gets "c:" prepended:
                // "DB11abc" becomes "c:DB11abc", while "sip:a@b" is kept. GetXmlContent applies
                // the same rule when writing.
                if (string.IsNullOrWhiteSpace(this.Id))
                {
                    XAttribute idAttr = xmlElement.Attribute("id");
                    if (idAttr != null)
                    {
                        string sValue = idAttr.Value;
                        if (!string.IsNullOrWhiteSpace(sValue))
                        {
                            if (sValue.IndexOf("c:", StringComparison.InvariantCultureIgnoreCase) < 0 &&
                                sValue.IndexOf("l:", StringComparison.InvariantCultureIgnoreCase) < 0 &&
                                sValue.IndexOf("sip:", StringComparison.InvariantCultureIgnoreCase) < 0 &&
                                sValue.IndexOf("DB", StringComparison.InvariantCultureIgnoreCase) == 0)
                            {
                                sValue = "c:" + sValue;
                            }
                            Id = sValue;
                        }
                    }
                }

                // The presence ID falls back in steps. A non-blank presenceid attribute is taken
                // only if SIPManager recognises it as a SIP address. An empty attribute, which
                // GetXmlContent writes when the presence ID equals the contact ID, means Id is
                // reused if it is a SIP address. A missing attribute does neither.
                if (string.IsNullOrWhiteSpace(this.sPresenceID))
                {
                    XAttribute prsIdAttr = xmlElement.Attribute("presenceid");
                    if (prsIdAttr != null)
                    {
                        string sValue = prsIdAttr.Value;
                        if (!string.IsNullOrWhiteSpace(sValue))
                        {
                            if (SIPManager.IsSIPAddress(sValue) == true)
                            {
                                this.sPresenceID = sValue;
                            }
                        }
                        else
                        {
                            if (SIPManager.IsSIPAddress(this.Id) == true)
                            {
                                this.sPresenceID = this.Id;
                            }
                        }
                    }
                }

                // Last fallback: the normalised SIP address, again only if it is recognised as a
                // SIP address.
                if (string.IsNullOrWhiteSpace(this.sPresenceID) == true)
                {
                    if (SIPManager.IsSIPAddress(this.sSIPAddress) == true)
                    {
                        this.sPresenceID = this.sSIPAddress;
                    }
                }
            }
        }

        #endregion


        #region public methods
        internal NetDatabaseContact(string sContactId, AsnNetDatabaseContact asnRemoteContact)
            : this()
        {
            // Id is taken from the caller as given. It is generated at the end only when it is
            // blank and HasValidKeys holds.
            this.Id = sContactId;
            if (asnRemoteContact != null)
            {
                // The ASN wrappers for the boolean and integer fields are optional. When a wrapper
                // is absent, the defaults (true, 0, 0) stay.
                if (asnRemoteContact.bValid != null)
                {
                    bValid = asnRemoteContact.bValid.mValue;
                }
                if (asnRemoteContact.iCtiServerUser != null)
                {
                    lCtiServerUser = asnRemoteContact.iCtiServerUser.mValue;
                }
                if (asnRemoteContact.iPrivateContact != null)
                {
                    lPrivateContact = asnRemoteContact.iPrivateContact.mValue;
                }

                // Each string listed below is converted from its UTF-8 ASN form by
                // Common.Asn1ToString and overwrites the initial empty value.
                sCallbackTelephoneNumber = Common.Asn1ToString(asnRemoteContact.u8sCallbackTelephoneNumber);
                sFound = Common.Asn1ToString(asnRemoteContact.u8sFound);
                sDisplayName = Common.Asn1ToString(asnRemoteContact.u8sDisplayName);
                sBody = Common.Asn1ToString(asnRemoteContact.u8sBody);
                sBusinessAddressCity = Common.Asn1ToString(asnRemoteContact.u8sBusinessAddressCity);
                sBusinessAddressCountry = Common.Asn1ToString(asnRemoteContact.u8sBusinessAddressCountry);
                this.sBusinessAddressPostalCode = Common.Asn1ToString(asnRemoteContact.u8sBusinessAddressPostalCode);
                this.sBusinessAddressState = Common.Asn1ToString(asnRemoteContact.u8sBusinessAddressState);
                sBusinessAddressStreet = Common.Asn1ToString(asnRemoteContact.u8sBusinessAddressStreet);
                sCarTelephoneNumber = Common.Asn1ToString(asnRemoteContact.u8sCallbackTelephoneNumber);

                sCompany = Common.Asn1ToString(asnRemoteContact.u8sCompany);
                sCompanyMainTelephoneNumber = Common.Asn1ToString(asnRemoteContact.u8sCompanyMainTelephoneNumber);
                sCtiServerUserName = Common.Asn1ToString(asnRemoteContact.u8sCtiServerUserName);
                sCustomerID = Common.Asn1ToString(asnRemoteContact.u8sCustomerID);
                sDatabaseName = Common.Asn1ToString(asnRemoteContact.u8sDatabaseName);
                sDepartment = Common.Asn1ToString(asnRemoteContact.u8sDepartment);
                sDirectWebLink = Common.Asn1ToString(asnRemoteContact.u8sDirectWebLink);
                sEMail = Common.Asn1ToString(asnRemoteContact.u8sEMail);
                this.sEMail2 = Common.Asn1ToString(asnRemoteContact.u8sEMail2);
                this.sEMail3 = Common.Asn1ToString(asnRemoteContact.u8sEMail3);
                this.sSIPAddress = Common.Asn1ToString(asnRemoteContact.u8sSIPAddress);
                this.sEntryID = Common.Asn1ToString(asnRemoteContact.u8sEntryID);
                this.sEntryIDDB = Common.Asn1ToString(asnRemoteContact.u8sEntryIDDB);
                this.sEntryIDStore = Common.Asn1ToString(asnRemoteContact.u8sEntryIDStore);


                sFaxBusiness = Common.Asn1ToString(asnRemoteContact.u8sFaxBusiness);
                sFaxHome = Common.Asn1ToString(asnRemoteContact.u8sFaxHome);
                sFirstName = Common.Asn1ToString(asnRemoteContact.u8sFirstName);
                sIsdnTelephoneNumber = Common.Asn1ToString(asnRemoteContact.u8sISDNTelephoneNumber);
                this.sJobTitle = Common.Asn1ToString(asnRemoteContact.u8sJobTitle);
                sLastName = Common.Asn1ToString(asnRemoteContact.u8sLastName);
                sOfficeRoomNumber = Common.Asn1ToString(asnRemoteContact.u8sOfficeRoomNumber);


                this.sOtherAddressCity = Common.Asn1ToString(asnRemoteContact.u8sOtherAddressCity);
                this.sOtherAddressCountry = Common.Asn1ToString(asnRemoteContact.u8sOtherAddressCountry);
                sOtherAddressPostalCode = Common.Asn1ToString(asnRemoteContact.u8sOtherAddressPostalCode);
                sOtherAddressState = Common.Asn1ToString(asnRemoteContact.u8sOtherAddressState);
                sOtherAddressStreet = Common.Asn1ToString(asnRemoteContact.u8sOtherAddressStreet);
                sOtherTelephoneNumber = Common.Asn1ToString(asnRemoteContact.u8sOtherTelephoneNumber);
                sPagerTelephoneNumber = Common.Asn1ToString(asnRemoteContact.u8sPagerTelephoneNumber);
                sPhoneBusiness = Common.Asn1ToString(asnRemoteContact.u8sPhoneBusiness);
                sPhoneBusiness2 = Common.Asn1ToString(asnRemoteContact.u8sPhoneBusiness2);
                sPhoneHome = Common.Asn1ToString(asnRemoteContact.u8sPhoneHome);
                sPhoneHome2 = Common.Asn1ToString(asnRemoteContact.u8sPhoneHome2);
                sPhoneMobile = Common.Asn1ToString(asnRemoteContact.u8sPhoneMobile);
                sPrimaryTelephoneNumber = Common.Asn1ToString(asnRemoteContact.u8sPrimaryTelephoneNumber);
                this.sPrivateAddressCity = Common.Asn1ToString(asnRemoteContact.u8sPrivateAddressCity);
                sPrivateAddressCountry = Common.Asn1ToString(asnRemoteContact.u8sPrivateAddressCountry);
                sPrivateAddressPostalCode = Common.Asn1ToString(asnRemoteContact.u8sPrivateAddressPostalCode);
                sPrivateAddressState = Common.Asn1ToString(asnRemoteContact.u8sPrivateAddressState);
                sPrivateAddressStreet = Common.Asn1ToString(asnRemoteContact.u8sPrivateAddressStreet);
                sRadioTelephoneNumber = Common.Asn1ToString(asnRemoteContact.u8sRadioTelephoneNumber);
                sTtyttdTelephoneNumber = Common.Asn1ToString(asnRemoteContact.u8sTTYTTDTelephoneNumber);
                sWebPageUrl = Common.Asn1ToString(asnRemoteContact.u8sWebPageURL);
                sAssistantTelephoneNumber = Common.Asn1ToString(asnRemoteContact.u8sAssistantTelephoneNumber);

                // Custom fields are rebuilt from scratch, converting each ASN key/value pair in
                // order. If the server sends no list, the result is an empty list.
                _customFields = new StringPairList();
                if (asnRemoteContact.customFields != null)
                {
                    foreach (AsnStringPair pair in asnRemoteContact.customFields.elements)
                    {
                        StringPair csp = new StringPair(Common.Asn1ToString(pair.key), Common.Asn1ToString(pair.value_));
                        _customFields.elements.Add(csp);
                    }
                }
                // The presence ID comes from the normalised SIP address here, not from a separate
                // server field.
                sPresenceID = sSIPAddress;
                
                // optionalParams must be replaced before ImageDatas is set. The setter writes the
                // jpegPhoto entry into the current optionalParams, so the reverse order would put
                // the photo into a collection that is then discarded.
                optionalParams = new OptionalParameters(asnRemoteContact.optionalParams);
                if (optionalParams.Contains("jpegPhoto"))
                {
                    this.ImageDatas = optionalParams.GetByteArrayParam("jpegPhoto");                    
                }
                // A missing ID is generated only when the entry triple or a SIP address exists;
                // otherwise Id stays blank.
                if (string.IsNullOrWhiteSpace(Id) && this.HasValidKeys())
                {
                    Id = CreateContactId();
                }
            }
        }

        internal AsnNetDatabaseContact GetAsnObject()
        {
            // Builds a fresh ASN object from the current values, passing each string through
            // Common.EnsureAsn1String. The boolean and the two integers are always sent, whereas
            // the reading side treats them as optional.
            AsnNetDatabaseContact asnContent = new AsnNetDatabaseContact();

            asnContent.bValid = new Com.Garlabex.Asn1.Runtime.Asn1Boolean(bValid);
            asnContent.iCtiServerUser = new Com.Garlabex.Asn1.Runtime.Asn1Integer(lCtiServerUser);
            asnContent.iPrivateContact = new Com.Garlabex.Asn1.Runtime.Asn1Integer(lPrivateContact);

            asnContent.u8sCallbackTelephoneNumber = Common.EnsureAsn1String(sCallbackTelephoneNumber);
            asnContent.u8sFound = Common.EnsureAsn1String(sFound);
            asnContent.u8sDirectWebLink = Common.EnsureAsn1String(sDirectWebLink);
            asnContent.u8sDisplayName = Common.EnsureAsn1String(sDisplayName);
            asnContent.u8sBody = Common.EnsureAsn1String(sBody);
            asnContent.u8sBusinessAddressCity = Common.EnsureAsn1String(sBusinessAddressCity);
            asnContent.u8sBusinessAddressCountry = Common.EnsureAsn1String(sBusinessAddressCountry);
            asnContent.u8sBusinessAddressPostalCode = Common.EnsureAsn1String(sBusinessAddressPostalCode);
            asnContent.u8sBusinessAddressState = Common.EnsureAsn1String(sBusinessAddressState);
            asnContent.u8sBusinessAddressStreet = Common.EnsureAsn1String(sBusinessAddressStreet);
            asnContent.u8sCallbackTelephoneNumber = Common.EnsureAsn1String(sCarTelephoneNumber);

            asnContent.u8sCompany = Common.EnsureAsn1String(sCompany);
            asnContent.u8sCompanyMainTelephoneNumber = Common.EnsureAsn1String(sCompanyMainTelephoneNumber);
            asnContent.u8sCtiServerUserName = Common.EnsureAsn1String(sCtiServerUserName);
            asnContent.u8sCustomerID = Common.EnsureAsn1String(sCustomerID);
            asnContent.u8sDatabaseName = Common.EnsureAsn1String(sDatabaseName);
            asnContent.u8sDepartment = Common.EnsureAsn1String(sDepartment);
            asnContent.u8sDirectWebLink = Common.EnsureAsn1String(sDirectWebLink);
            asnContent.u8sEMail = Common.EnsureAsn1String(sEMail);
            asnContent.u8sEMail2 = Common.EnsureAsn1String(sEMail2);
            asnContent.u8sEMail3 = Common.EnsureAsn1String(sEMail3);

            asnContent.u8sEntryID = Common.EnsureAsn1String(sEntryID);
            asnContent.u8sEntryIDDB = Common.EnsureAsn1String(sEntryIDDB);
            asnContent.u8sEntryIDStore = Common.EnsureAsn1String(sEntryIDStore);
            asnContent.u8sFaxBusiness = Common.EnsureAsn1String(sFaxBusiness);
            asnContent.u8sFaxHome = Common.EnsureAsn1String(sFaxHome);
            asnContent.u8sFirstName = Common.EnsureAsn1String(sFirstName);
            asnContent.u8sISDNTelephoneNumber = Common.EnsureAsn1String(sIsdnTelephoneNumber);
            asnContent.u8sJobTitle = Common.EnsureAsn1String(sJobTitle);
            asnContent.u8sLastName = Common.EnsureAsn1String(sLastName);
            asnContent.u8sOfficeRoomNumber = Common.EnsureAsn1String(sOfficeRoomNumber);

            asnContent.u8sOtherAddressCity = Common.EnsureAsn1String(sOtherAddressCity);
            asnContent.u8sOtherAddressCountry = Common.EnsureAsn1String(sOtherAddressCountry);
            asnContent.u8sOtherAddressPostalCode = Common.EnsureAsn1String(sOtherAddressPostalCode);
            asnContent.u8sOtherAddressState = Common.EnsureAsn1String(sOtherAddressState);
            asnContent.u8sOtherAddressStreet = Common.EnsureAsn1String(sOtherAddressStreet);
            asnContent.u8sOtherTelephoneNumber = Common.EnsureAsn1String(sOtherTelephoneNumber);
            asnContent.u8sPagerTelephoneNumber = Common.EnsureAsn1String(sPagerTelephoneNumber);
            asnContent.u8sPhoneBusiness = Common.EnsureAsn1String(sPhoneBusiness);
            asnContent.u8sPhoneBusiness2 = Common.EnsureAsn1String(sPhoneBusiness2);
            asnContent.u8sPhoneHome = Common.EnsureAsn1String(sPhoneHome);

            asnContent.u8sPhoneHome2 = Common.EnsureAsn1String(sPhoneHome2);
            asnContent.u8sPhoneMobile = Common.EnsureAsn1String(sPhoneMobile);
            asnContent.u8sPrimaryTelephoneNumber = Common.EnsureAsn1String(sPrimaryTelephoneNumber);
            asnContent.u8sPrivateAddressCity = Common.EnsureAsn1String(sPrivateAddressCity);
            asnContent.u8sPrivateAddressCountry = Common.EnsureAsn1String(sPrivateAddressCountry);
            asnContent.u8sPrivateAddressPostalCode = Common.EnsureAsn1String(sPrivateAddressPostalCode);
            asnContent.u8sPrivateAddressState = Common.EnsureAsn1String(sPrivateAddressState);
            asnContent.u8sPrivateAddressStreet = Common.EnsureAsn1String(sPrivateAddressStreet);
            asnContent.u8sRadioTelephoneNumber = Common.EnsureAsn1String(sRadioTelephoneNumber);
            asnContent.u8sSIPAddress = Common.EnsureAsn1String(sSIPAddress);
            asnContent.u8sTTYTTDTelephoneNumber = Common.EnsureAsn1String(sTtyttdTelephoneNumber);
            asnContent.u8sWebPageURL = Common.EnsureAsn1String(sWebPageUrl);
            asnContent.u8sAssistantTelephoneNumber = Common.EnsureAsn1String(sAssistantTelephoneNumber);

            // The ASN list stays null when customFields is null or empty. Otherwise a list of the
            // same size is filled index by index, so two pairs fill elements[0] and elements[1].
            asnContent.customFields = null;
            if (customFields != null && customFields.Count > 0)
            {
                asnContent.customFields = new AsnStringPairList(customFields.Count);
                for (int i = 0; i < customFields.Count; i++)
                {
                    asnContent.customFields.elements[i] = new AsnStringPair(Common.EnsureAsn1String(customFields[i].sKey), Common.EnsureAsn1String(customFields[i].sValue));
                }
            }

            if (optionalParams != null)
            {
                // The optional parameters, including any jpegPhoto entry mirrored from ImageDatas,
                // are sent as their own ASN object.
                asnContent.optionalParams = optionalParams.GetAsnObject();
            }

            return asnContent;
        }

        #endregion


        #region private functions
        /// <summary>
        /// Handles XML element names that matched no property. xmlName arrives already lower-cased,
        /// so the case labels are lower-case. Returning "" tells the XML constructor the value was
        /// consumed here; returning a property name asks the constructor to set that property.
        /// </summary>
        private string GetMemberName(string xmlName, XElement contactItem, string value)
        {
            switch (xmlName.ToLower())
            {
                case "presenceid":
                    this.sPresenceID = value;
                    return "";
                case "entryid":
                    this.sEntryID = value;
                    return "";
                case "entryiddb":
                    this.sEntryIDDB = value;
                    return "";
                case "entryidstore":
                    this.sEntryIDStore = value;
                    return "";
                case "sipaddress":
                    this.sSIPAddress = value;
                    return "";
                case "isctiserveruser":
                    return "lCtiServerUser";
                case "isprivatecontact":
                    return "lPrivateContact";
                case "binarydata":
                    // The photo sits one level down, as
                    // <binarydata><jpegPhoto>base64</jpegPhoto></binarydata>, the shape
                    // GetXmlContent writes. Convert.FromBase64String throws FormatException on
                    // malformed text, and an empty binarydata element changes nothing.
                    XElement binaryDataItem = contactItem.Element("jpegPhoto");
                    if (binaryDataItem != null)
                    {
                        byte[] sha1HashValue_jpegPhoto = Convert.FromBase64String(binaryDataItem.Value);
                        this.ImageDatas = sha1HashValue_jpegPhoto;
                    }
                    break;
                default:
                    // Any other element becomes a custom field keyed by the lower-cased element
                    // name, so <Custom1>x</Custom1> is stored under custom1. The custom field
                    // lookups ignore case, so it still matches "Custom1".
                    this._customFields.Add(new StringPair(xmlName, contactItem.Value));
                    return "";
            }

            return "";
        }



        /// <summary>
        /// Sets a property through reflection, choosing the conversion from the first letter of its
        /// name. 's' passes the string through, 'b' uses Convert.ToBoolean (which accepts "True" or
        /// "False" text), and 'l' uses Convert.ToInt64, so "1" becomes 1L. For any other first
        /// letter the value is ignored. Conversion errors throw out of the XML constructor.
        /// </summary>
        private void SetValue(PropertyInfo propertyInfo, object value)
        {
            if (propertyInfo != null)
            {
                if (propertyInfo.Name[0] == 's')
                {
                    propertyInfo.GetSetMethod().Invoke(this, new object[] { value });
                }
                else if (propertyInfo.Name[0] == 'b')
                {
                    propertyInfo.GetSetMethod().Invoke(this, new object[] { Convert.ToBoolean(value) });
                }
                else if (propertyInfo.Name[0] == 'l')
                {
                    propertyInfo.GetSetMethod().Invoke(this, new object[] { Convert.ToInt64(value) });
                }
            }
        }

        #endregion

        #region internal functions

        internal XElement GetXmlContent(ref string contactId)
        {
            // contactId is passed by reference. When it is empty, CreateContactId replaces it and
            // the caller receives the new ID. It must not be null, because Length is read first.
            if (contactId.Length == 0)
            {
                contactId = CreateContactId();
            }

            XElement contactElement = new XElement("contact");
            // Uses the same prefix rule as the XML constructor: an ID that starts with "DB" and
            // has no c:, l: or sip: marker is written with "c:" in front, so "DB11x" becomes
            // "c:DB11x". Only the attribute gets the prefix; the caller's contactId is left as it
            // was.
            if (contactId.IndexOf("c:", StringComparison.InvariantCultureIgnoreCase) < 0 &&
                contactId.IndexOf("l:", StringComparison.InvariantCultureIgnoreCase) < 0 &&
                contactId.IndexOf("sip:", StringComparison.InvariantCultureIgnoreCase) < 0 &&
                contactId.IndexOf("DB", StringComparison.InvariantCultureIgnoreCase) == 0)
            {
                contactElement.SetAttributeValue("id", "c:" + contactId);
            }
            else
            {
                contactElement.SetAttributeValue("id", contactId);
            }
            // When the presence ID equals the contact ID (ignoring case), an empty attribute is
            // written. The XML constructor turns an empty presenceid back into Id when Id is a SIP
            // address.
            if (contactId.Equals(sPresenceID, StringComparison.InvariantCultureIgnoreCase) == false)
            {
                contactElement.SetAttributeValue("presenceid", sPresenceID);
            }
            else
            {
                contactElement.SetAttributeValue("presenceid", "");
            }
            // The identity fields are written explicitly, in a fixed order. excludedVars stops
            // GetAdditionalAttributes from writing them a second time.
            contactElement.Add(new XElement("DatabaseName", this.sDatabaseName));

            contactElement.Add(new XElement("EntryIDDB", this.sEntryIDDB));
            contactElement.Add(new XElement("EntryIDStore", this.sEntryIDStore));
            contactElement.Add(new XElement("EntryID", this.sEntryID));
            contactElement.Add(new XElement("SIPAddress", this.sSIPAddress));
            contactElement.Add(new XElement("CtiServerUserName", this.sCtiServerUserName));

            // Appends the remaining non-empty public properties and then the custom fields to
            // contactElement in place; the return value is not needed here.
            GetAdditionalAttributes(contactElement);

            // Written as numbers under the Is… names, which GetMemberName maps back to
            // lPrivateContact and lCtiServerUser.
            contactElement.Add(new XElement("IsPrivateContact", this.lPrivateContact));
            contactElement.Add(new XElement("IsCtiServerUser", this.lCtiServerUser));


            // The binarydata element is always present and is empty when there is no photo.
            // Reading an empty one leaves ImageDatas unchanged.
            XElement binData = new XElement("binarydata");
            if (this.ImageDatas != null && this.ImageDatas.Length > 0)
            {
                binData.Add(new XElement("jpegPhoto", Convert.ToBase64String(this.ImageDatas)));
            }
            contactElement.Add(binData);


            return contactElement;
        }


        private XElement GetAdditionalAttributes(XElement parentXml)
        {
            // Strips the first character from each cached property name (sCompany becomes
            // Company), which the XML constructor's suffix match maps back to the property. An
            // element is added only when the stripped name is not in excludedVars and the value's
            // ToString is non-empty.
            foreach (PropertyInfo info in m_properties)
            {
                string varName = info.Name.Substring(1);
                if (!excludedVars.Contains(varName))
                {
                    string varValue = "";
                    Object obj = info.GetGetMethod().Invoke(this, null);
                    if (obj != null)
                        varValue = obj.ToString();

                    if (!string.IsNullOrEmpty(varValue))
                    {
                        parentXml.Add(new XElement(varName, varValue));
                    }
                }
            }

            // One element per custom field, named by its key. Keys must be valid XML names or
            // XElement throws, and duplicate keys produce duplicate elements.
            foreach (StringPair pair in _customFields)
            {
                parentXml.Add(new XElement(pair.sKey, pair.sValue));
            }
            return parentXml;
        }



        internal string CreateContactId()
        {
            string ctcId = string.Empty;
            // The ID is chosen by scheme. For a DB11 contact, a "lines" store returns sEntryID and
            // a "users" store uses the lower-cased normalised SIP address. Otherwise, or when that
            // result is blank, the hashed key from GetUniqueKey is used. The store and DB
            // comparisons here ignore case.
            if ("DB11".Equals(sEntryIDDB, StringComparison.InvariantCultureIgnoreCase))
            {
                if ("lines".Equals(sEntryIDStore, StringComparison.InvariantCultureIgnoreCase))
                {
                    // Returned directly, without the blank checks below, so an empty sEntryID
                    // gives an empty ID.
                    return sEntryID;
                }
                else if ("users".Equals(sEntryIDStore, StringComparison.InvariantCultureIgnoreCase))
                {
                    ctcId = GetContactIDForSIPAddress(sSIPAddress);
                }
            }
            if (string.IsNullOrWhiteSpace(ctcId))
            {
                ctcId = GetUniqueKey();
            }
            if (string.IsNullOrWhiteSpace(ctcId))
            {
                // Used only when GetUniqueKey returned null. Guid.ToString gives 36 characters
                // with four hyphens; removing them leaves 32 hex digits after "c:".
                ctcId = string.Format("c:" + Guid.NewGuid().ToString().Replace("-", ""));
            }

            return ctcId;
        }

        String GetContactIDForSIPAddress(string sContactSIPAddress)
        {
            // Blank input gives "", which makes CreateContactId fall through to GetUniqueKey.
            // Otherwise the normalised address is lower-cased, so addresses that differ only in
            // letter case give the same ID.
            if (string.IsNullOrWhiteSpace(sContactSIPAddress))
            {
                return "";
            }

            string sTmpAddress = SIPManager.GetSIPAddressFromString(sContactSIPAddress);
            return sTmpAddress.ToLower();
        }
        #endregion

        #region public functions

        /// <summary>
        /// Serves as a hash function for a particular type. 
        /// </summary>
        /// <returns>
        /// A hash code for the current <see cref="T:System.Object"/>.
        /// </returns>
        public override int GetHashCode()
        {                        
            // Uses the identity hash inherited from object; the field values compared by Equals do
            // not enter into it.
            return base.GetHashCode();
        }

        private bool IsEquals(Object val1, Object val2)
        {
            // Null equals only null. Otherwise both values are compared by their ToString output
            // using ordinal, case-sensitive equality. This lets the boolean and Int64 flags share
            // the helper: 1L and 1L both give "1".
            if (val1 == null && val2 == null)
            {
                return true;
            }
            if (val1 == null || val2 == null)
            {
                return false;
            }
            string sVal1 = val1.ToString();
            string sVal2 = val2.ToString();

            return sVal1.Equals(sVal2);
        }
        public override bool Equals(object obj)
        {
            // Value equality over the flags and the listed string properties. Id, presence ID,
            // custom fields, optional parameters and the photo take no part. A null argument or an
            // object of another type gives false. sSIPAddress is compared in its normalised form.
            NetDatabaseContact objToCompare = obj as NetDatabaseContact;
            if (objToCompare == null)
                return false;

            System.Boolean bResult
                = IsEquals(this.bValid, objToCompare.bValid)
                && IsEquals(this._lCtiServerUser, objToCompare._lCtiServerUser)
                && IsEquals(this._lPrivateContact, objToCompare._lPrivateContact)

                && IsEquals(this.sCallbackTelephoneNumber, objToCompare.sCallbackTelephoneNumber)
                && IsEquals(this.sFound, objToCompare.sFound)
                && IsEquals(this.sDirectWebLink, objToCompare.sDirectWebLink)
                && IsEquals(this.sDisplayName, objToCompare.sDisplayName)
                && IsEquals(this.sBody, objToCompare.sBody)
                && IsEquals(this.sBusinessAddressCity, objToCompare.sBusinessAddressCity)
                && IsEquals(this.sBusinessAddressCountry, objToCompare.sBusinessAddressCountry)
                && IsEquals(this.sBusinessAddressPostalCode, objToCompare.sBusinessAddressPostalCode)
                && IsEquals(this.sBusinessAddressState, objToCompare.sBusinessAddressState)
                && IsEquals(this.sBusinessAddressStreet, objToCompare.sBusinessAddressStreet)
                && IsEquals(this.sCarTelephoneNumber, objToCompare.sCarTelephoneNumber)
                && IsEquals(this.sCompany, objToCompare.sCompany)
                && IsEquals(this.sCompanyMainTelephoneNumber, objToCompare.sCompanyMainTelephoneNumber)
                && IsEquals(this.sCtiServerUserName, objToCompare.sCtiServerUserName)
                && IsEquals(this.sCustomerID, objToCompare.sCustomerID)
                && IsEquals(this.sDatabaseName, objToCompare.sDatabaseName)
                && IsEquals(this.sDepartment, objToCompare.sDepartment)
                && IsEquals(this.sDirectWebLink, objToCompare.sDirectWebLink)
                && IsEquals(this.sEMail, objToCompare.sEMail)
                && IsEquals(this.sEMail2, objToCompare.sEMail2)
                && IsEquals(this.sEMail3, objToCompare.sEMail3)
                && IsEquals(this.sEntryID, objToCompare.sEntryID)
                && IsEquals(this.sEntryIDDB, objToCompare.sEntryIDDB)
                && IsEquals(this.sEntryIDStore, objToCompare.sEntryIDStore)
                && IsEquals(this.sFaxBusiness, objToCompare.sFaxBusiness)
                && IsEquals(this.sFaxHome, objToCompare.sFaxHome)
                && IsEquals(this.sFirstName, objToCompare.sFirstName)
                && IsEquals(this.sIsdnTelephoneNumber, objToCompare.sIsdnTelephoneNumber)
                && IsEquals(this.sJobTitle, objToCompare.sJobTitle)
                && IsEquals(this.sLastName, objToCompare.sLastName)
                && IsEquals(this.sOfficeRoomNumber, objToCompare.sOfficeRoomNumber)
                && IsEquals(this.sOtherAddressCity, objToCompare.sOtherAddressCity)
                && IsEquals(this.sOtherAddressCountry, objToCompare.sOtherAddressCountry)
                && IsEquals(this.sOtherAddressPostalCode, objToCompare.sOtherAddressPostalCode)
                && IsEquals(this.sOtherAddressStreet, objToCompare.sOtherAddressStreet)
                && IsEquals(this.sOtherTelephoneNumber, objToCompare.sOtherTelephoneNumber)
                && IsEquals(this.sPagerTelephoneNumber, objToCompare.sPagerTelephoneNumber)
                && IsEquals(this.sPhoneBusiness, objToCompare.sPhoneBusiness)
                && IsEquals(this.sPhoneBusiness2, objToCompare.sPhoneBusiness2)
                && IsEquals(this.sPhoneHome, objToCompare.sPhoneHome)
                && IsEquals(this.sPhoneHome2, objToCompare.sPhoneHome2)
                && IsEquals(this.sPhoneMobile, objToCompare.sPhoneMobile)
                && IsEquals(this.sPrimaryTelephoneNumber, objToCompare.sPrimaryTelephoneNumber)
                && IsEquals(this.sPrivateAddressCity, objToCompare.sPrivateAddressCity)
                && IsEquals(this.sPrivateAddressCountry, objToCompare.sPrivateAddressCountry)
                && IsEquals(this.sPrivateAddressPostalCode, objToCompare.sPrivateAddressPostalCode)
                && IsEquals(this.sPrivateAddressState, objToCompare.sPrivateAddressState)
                && IsEquals(this.sPrivateAddressStreet, objToCompare.sPrivateAddressStreet)
                && IsEquals(this.sRadioTelephoneNumber, objToCompare.sRadioTelephoneNumber)
                && IsEquals(this.sSIPAddress, objToCompare.sSIPAddress)
                && IsEquals(this.sTtyttdTelephoneNumber, objToCompare.sTtyttdTelephoneNumber)
                && IsEquals(this.sWebPageUrl, objToCompare.sWebPageUrl)
                && IsEquals(this.sAssistantTelephoneNumber, objToCompare.sAssistantTelephoneNumber);

            return bResult;
        }


        public Image GetPhoto()
        {
            Image im = null;
            // Reads the photo from optionalParams rather than from ImageDatas; the ImageDatas
            // setter keeps the two equal. Missing or empty data returns null.
            byte[] imageBytes = optionalParams.GetByteArrayParam("jpegPhoto");
            if (imageBytes != null && imageBytes.Length > 0)
            {
                // The MemoryStream is left open, because Image.FromStream needs its stream for the
                // lifetime of the image. Bytes that are not a valid image make Image.FromStream
                // throw ArgumentException.
                im = Image.FromStream(new MemoryStream(imageBytes));
            }
            return im;
        }


        public bool IsLineContact()
        {
            // These checks are case-sensitive, unlike those in CreateContactId. The store must be
            // exactly "lines", the DB exactly "DB11", and the entry ID must start with "l:".
            // {DB11, lines, "l:42"} is a line contact, but {db11, Lines, "l:42"} is not.
            return "lines".Equals(sEntryIDStore) &&
                "DB11".Equals(sEntryIDDB) &&
                !string.IsNullOrWhiteSpace(sEntryID) &&
                sEntryID.StartsWith("l:");
        }

        public bool IsUCServerContact()
        {
            // Exact, case-sensitive match of the DB part only.
            return "DB11".Equals(sEntryIDDB);
        }

        public bool HasValidKeys()
        {
            // A key counts as present when it is non-empty, so whitespace-only values pass here
            // even though GetUniqueKey treats them as missing. The SIP test uses the normalised
            // getter.
            if (string.IsNullOrEmpty(sEntryID) == false &&
                string.IsNullOrEmpty(sEntryIDDB) == false &&
                string.IsNullOrEmpty(sEntryIDStore) == false)
            {
                return true;
            }
            if (string.IsNullOrEmpty(sSIPAddress) == false)
            {
                return true;
            }
            return false;
        }


        #endregion

        #region Velocity

        /// <summary>
        /// Erzeugt den UniqueKey fuer die Mengenbildung entsprechend Pflichtenheft.
        ///     uniqueKey = ""c:"" + sEntryIDDB + SHA1(sEntryIDStore + sEntryID). 
        ///     Liegen sEntryIDDB, sEntryIDStore oder sEntryID nicht vor, wird durch SHA1(sSIPAddress)
        /// </summary>
        public string GetUniqueKey()
        {
            // Locks on the instance so concurrent calls do not interleave their writes to
            // m_sContactUniqueKey. The finally block logs whichever key was produced, including
            // null, before the lock is released.
            lock (this)
            {
                try
                {
                    // Any blank entry key switches to the SIP-based form: "c:DBXX" followed by the
                    // SHA-1 of the normalised SIP address. With no SIP address either, null is
                    // cached and returned.
                    if (string.IsNullOrWhiteSpace(sEntryIDDB) || string.IsNullOrWhiteSpace(sEntryIDStore) || string.IsNullOrWhiteSpace(sEntryID))
                    {
                        #region Berechnung auf bassis von sSIPAddress
                        if (!string.IsNullOrWhiteSpace(sSIPAddress))
                        {
                            string sSipAdrTemp = sSIPAddress;
                            m_sContactUniqueKey = string.Format("c:{0}{1}", "DBXX", sSipAdrTemp.ToSHA1Hash());
                            return m_sContactUniqueKey;
                        }
                        m_sContactUniqueKey = null;
                        return m_sContactUniqueKey;
                        #endregion
                    }
                    // Store and entry ID are concatenated before hashing, while the DB part stays
                    // readable. DB "DB11", store "users" and entry "42" give "c:DB11" followed by
                    // the hash of "users42".
                    string sEntryIDTmp = sEntryIDStore + sEntryID;
                    m_sContactUniqueKey = string.Format("c:{0}{1}", sEntryIDDB, sEntryIDTmp.ToSHA1Hash());
                    return m_sContactUniqueKey;
                }
                finally
                {
                    if (m_Log.IsTraceEnabled)
                    {
                        m_Log.Trace("[UniqueKey={0}] [EntryIDDB={1}] [EntryIDStore={2}] [EntryID={3}] [SIP={4}]", m_sContactUniqueKey, sEntryIDDB, sEntryIDStore, sEntryID, sSIPAddress);
                    }
                }
            }
        }

        /// <summary>
        /// Vergleicht die Contacts anhand ihrer Eintragsinformationen.
        /// </summary>
        public bool IsSameContact(NetDatabaseContact contact2)
        {
            Boolean bReturnVal = false;
            if (contact2 == null)
            {
                return false;
            }
            // If this contact has no entry keys at all, identity rests on the SIP address alone,
            // compared ignoring case; a blank own SIP address gives false.
            if (string.IsNullOrWhiteSpace(this.sEntryID) &&
                string.IsNullOrWhiteSpace(this.sEntryIDDB) &&
                string.IsNullOrWhiteSpace(this.sEntryIDStore))
            {
                if (!string.IsNullOrWhiteSpace(this.sSIPAddress))
                {
                    bReturnVal = this.sSIPAddress.Equals(contact2.sSIPAddress, StringComparison.InvariantCultureIgnoreCase);
                }
                return bReturnVal;
            }
            // The same rule applied from the other side: a contact2 with no entry keys matches
            // only by SIP address.
            if (string.IsNullOrWhiteSpace(contact2.sEntryID) &&
                string.IsNullOrWhiteSpace(contact2.sEntryIDDB) &&
                string.IsNullOrWhiteSpace(contact2.sEntryIDStore))
            {
                if (!string.IsNullOrWhiteSpace(contact2.sSIPAddress))
                {
                    bReturnVal = contact2.sSIPAddress.Equals(this.sSIPAddress, StringComparison.InvariantCultureIgnoreCase);
                }
                return bReturnVal;
            }

            // A partial key set on this side never matches, for example DB and store present but
            // an empty entry ID.
            if (string.IsNullOrWhiteSpace(this.sEntryID) ||
                string.IsNullOrWhiteSpace(this.sEntryIDDB) ||
                string.IsNullOrWhiteSpace(this.sEntryIDStore))
            {
                return false;
            }


            // DB and store must match ignoring case. Equal entry IDs then decide; failing that,
            // two non-blank Ids that are equal ignoring case, such as both "c:DB11abc", still
            // count as the same contact.
            if (sEntryIDDB.Equals(contact2.sEntryIDDB, StringComparison.InvariantCultureIgnoreCase) &&
                sEntryIDStore.Equals(contact2.sEntryIDStore, StringComparison.InvariantCultureIgnoreCase))
            {
                if (this.sEntryID.Equals(contact2.sEntryID, StringComparison.InvariantCultureIgnoreCase))
                {
                    bReturnVal = true;
                }
                else if (!string.IsNullOrWhiteSpace(this.Id) && !string.IsNullOrWhiteSpace(contact2.Id))
                {
                    bReturnVal = this.Id.Equals(contact2.Id, StringComparison.InvariantCultureIgnoreCase);
                    return bReturnVal;
                }
            }
            return bReturnVal;
        }


        /// <summary>
        /// Vergleicht ob die beiden Kontakte die selbe PresenceID/SIP-Adresse haben
        /// </summary>
        public bool IsSamePresenceId(NetDatabaseContact contact2)
        {
            Boolean bReturnVal = false;
            if (contact2 == null)
            {
                return false;
            }

            // The comparison is one-sided. This contact's presence ID is compared with contact2's
            // presence ID when set, else its SIP address with contact2's SIP address. When this
            // contact has neither, the result is false.
            if (!string.IsNullOrWhiteSpace(this.sPresenceID))
            {
                bReturnVal = this.sPresenceID.Equals(contact2.sPresenceID, StringComparison.InvariantCultureIgnoreCase);
            }
            else if (!string.IsNullOrWhiteSpace(this.sSIPAddress))
            {
                bReturnVal = this.sSIPAddress.Equals(contact2.sSIPAddress, StringComparison.InvariantCultureIgnoreCase);
            }
            return bReturnVal;
        }



        internal void UpdateNetDatabaseContact(NetDatabaseContact remoteContact)
        {
            // Both identity tests run before anything is merged, because the merges below change
            // sEntryID, sSIPAddress, Id and sPresenceID, which the tests read. remoteContact must
            // not be null: the tests tolerate null, but the property reads after them do not.
            bool bIsSameContact = this.IsSameContact(remoteContact);
            bool bIsSamePresence = this.IsSamePresenceId(remoteContact);

            // Custom fields, optional parameters and the photo are taken from the remote side
            // whenever it has them, whatever the identity tests returned.
            if (remoteContact.customFields != null)
            {                
                customFields = (StringPairList)remoteContact.customFields.Clone();
            }
            if (remoteContact.optionalParams != null)
            {
                optionalParams = (OptionalParameters)remoteContact.optionalParams.Clone();
            }

            // Assigned after optionalParams, so the setter writes jpegPhoto into the cloned
            // collection. When the hash is unchanged, nothing is rewritten.
            if (remoteContact.ImageDatas != null)
            {
                ImageDatas = (byte[])remoteContact.ImageDatas.Clone();
            }

            // The validity flag and the two numeric flags are copied only when the presence ID
            // matches.
            if (bIsSamePresence)
            {
                this.bValid = remoteContact.bValid;
                this.lCtiServerUser = remoteContact.lCtiServerUser;
                this.lPrivateContact = remoteContact.lPrivateContact;
            }

            // For the same contact, the identity keys are filled in only where they are blank
            // here; existing values are never overwritten.
            if (bIsSameContact)
            {
                this.sEntryID = this.MergeStrings(this.sEntryID, remoteContact.sEntryID, false);
                this.sEntryIDDB = this.MergeStrings(this.sEntryIDDB, remoteContact.sEntryIDDB, false);
                this.sEntryIDStore = this.MergeStrings(this.sEntryIDStore, remoteContact.sEntryIDStore, false);
                this.sSIPAddress = this.MergeStrings(this.sSIPAddress, remoteContact.sSIPAddress, false);
                this.Id = this.MergeStrings(this.Id, remoteContact.Id, false);
            }

            // If either test matched, each remote value that is not null replaces the local one,
            // even when it is empty. With no match, remote values only fill blank local fields.
            // sSIPAddress is merged a second time, now with this flag.
            bool bForceUpdate = bIsSameContact || bIsSamePresence;
            this.sPresenceID = this.MergeStrings(this.sPresenceID, remoteContact.sPresenceID, bForceUpdate);
            this.sSIPAddress = this.MergeStrings(this.sSIPAddress, remoteContact.sSIPAddress, bForceUpdate);
            this.sCtiServerUserName = this.MergeStrings(this.sCtiServerUserName, remoteContact.sCtiServerUserName, bForceUpdate);

            this.sFound = this.MergeStrings(this.sFound, remoteContact.sFound, bForceUpdate);
            
            this.sDisplayName = this.MergeStrings(this.sDisplayName, remoteContact.sDisplayName, bForceUpdate);
            this.sFirstName = this.MergeStrings(this.sFirstName, remoteContact.sFirstName, bForceUpdate);
            this.sLastName = this.MergeStrings(this.sLastName, remoteContact.sLastName, bForceUpdate);
            this.sCompany = this.MergeStrings(this.sCompany, remoteContact.sCompany, bForceUpdate);
            this.sJobTitle = this.MergeStrings(this.sJobTitle, remoteContact.sJobTitle, bForceUpdate);
            this.sDepartment = this.MergeStrings(this.sDepartment, remoteContact.sDepartment, bForceUpdate);
            this.sOfficeRoomNumber = this.MergeStrings(this.sOfficeRoomNumber, remoteContact.sOfficeRoomNumber, bForceUpdate);
            this.sCustomerID = this.MergeStrings(this.sCustomerID, remoteContact.sCustomerID, bForceUpdate);
            this.sBody = this.MergeStrings(this.sBody, remoteContact.sBody, bForceUpdate);

            this.sDirectWebLink = this.MergeStrings(this.sDirectWebLink, remoteContact.sDirectWebLink, bForceUpdate);
            this.sEMail = this.MergeStrings(this.sEMail, remoteContact.sEMail, bForceUpdate);
            this.sEMail2 = this.MergeStrings(this.sEMail2, remoteContact.sEMail2, bForceUpdate);
            this.sEMail3 = this.MergeStrings(this.sEMail3, remoteContact.sEMail3, bForceUpdate);
            this.sWebPageUrl = this.MergeStrings(this.sWebPageUrl, remoteContact.sWebPageUrl, bForceUpdate);

            this.sBusinessAddressCountry = this.MergeStrings(this.sBusinessAddressCountry, remoteContact.sBusinessAddressCountry, bForceUpdate);
            this.sBusinessAddressState = this.MergeStrings(this.sBusinessAddressState, remoteContact.sBusinessAddressState, bForceUpdate);
            this.sBusinessAddressPostalCode = this.MergeStrings(this.sBusinessAddressPostalCode, remoteContact.sBusinessAddressPostalCode, bForceUpdate);
            this.sBusinessAddressCity = this.MergeStrings(this.sBusinessAddressCity, remoteContact.sBusinessAddressCity, bForceUpdate);
            this.sBusinessAddressStreet = this.MergeStrings(this.sBusinessAddressStreet, remoteContact.sBusinessAddressStreet, bForceUpdate);

            this.sPrivateAddressCountry = this.MergeStrings(this.sPrivateAddressCountry, remoteContact.sPrivateAddressCountry, bForceUpdate);
            this.sPrivateAddressState = this.MergeStrings(this.sPrivateAddressState, remoteContact.sPrivateAddressState, bForceUpdate);
            this.sPrivateAddressPostalCode = this.MergeStrings(this.sPrivateAddressPostalCode, remoteContact.sPrivateAddressPostalCode, bForceUpdate);
            this.sPrivateAddressCity = this.MergeStrings(this.sPrivateAddressCity, remoteContact.sPrivateAddressCity, bForceUpdate);
            this.sPrivateAddressStreet = this.MergeStrings(this.sPrivateAddressStreet, remoteContact.sPrivateAddressStreet, bForceUpdate);

            this.sOtherAddressCountry = this.MergeStrings(this.sOtherAddressCountry, remoteContact.sOtherAddressCountry, bForceUpdate);
            this.sOtherAddressState = this.MergeStrings(this.sOtherAddressState, remoteContact.sOtherAddressState, bForceUpdate);
            this.sOtherAddressPostalCode = this.MergeStrings(this.sOtherAddressPostalCode, remoteContact.sOtherAddressPostalCode, bForceUpdate);
            this.sOtherAddressCity = this.MergeStrings(this.sOtherAddressCity, remoteContact.sOtherAddressCity, bForceUpdate);
            this.sOtherAddressStreet = this.MergeStrings(this.sOtherAddressStreet, remoteContact.sOtherAddressStreet, bForceUpdate);

            this.sPhoneBusiness = this.MergeStrings(this.sPhoneBusiness, remoteContact.sPhoneBusiness, bForceUpdate);
            this.sPhoneBusiness2 = this.MergeStrings(this.sPhoneBusiness2, remoteContact.sPhoneBusiness2, bForceUpdate);
            this.sPhoneHome = this.MergeStrings(this.sPhoneHome, remoteContact.sPhoneHome, bForceUpdate);
            this.sPhoneHome2 = this.MergeStrings(this.sPhoneHome2, remoteContact.sPhoneHome2, bForceUpdate);
            this.sPhoneMobile = this.MergeStrings(this.sPhoneMobile, remoteContact.sPhoneMobile, bForceUpdate);
            this.sPrimaryTelephoneNumber = this.MergeStrings(this.sPrimaryTelephoneNumber, remoteContact.sPrimaryTelephoneNumber, bForceUpdate);
            this.sCompanyMainTelephoneNumber = this.MergeStrings(this.sCompanyMainTelephoneNumber, remoteContact.sCompanyMainTelephoneNumber, bForceUpdate);
            this.sAssistantTelephoneNumber = this.MergeStrings(this.sAssistantTelephoneNumber, remoteContact.sAssistantTelephoneNumber, bForceUpdate);
            this.sCallbackTelephoneNumber = this.MergeStrings(this.sCallbackTelephoneNumber, remoteContact.sCallbackTelephoneNumber, bForceUpdate);
            this.sCarTelephoneNumber = this.MergeStrings(this.sCarTelephoneNumber, remoteContact.sCarTelephoneNumber, bForceUpdate);
            this.sIsdnTelephoneNumber = this.MergeStrings(this.sIsdnTelephoneNumber, remoteContact.sIsdnTelephoneNumber, bForceUpdate);
            this.sPagerTelephoneNumber = this.MergeStrings(this.sPagerTelephoneNumber, remoteContact.sPagerTelephoneNumber, bForceUpdate);
            this.sRadioTelephoneNumber = this.MergeStrings(this.sRadioTelephoneNumber, remoteContact.sRadioTelephoneNumber, bForceUpdate);
            this.sTtyttdTelephoneNumber = this.MergeStrings(this.sTtyttdTelephoneNumber, remoteContact.sTtyttdTelephoneNumber, bForceUpdate);
            this.sOtherTelephoneNumber = this.MergeStrings(this.sOtherTelephoneNumber, remoteContact.sOtherTelephoneNumber, bForceUpdate);

            this.sFaxBusiness = this.MergeStrings(this.sFaxBusiness, remoteContact.sFaxBusiness, bForceUpdate);
            this.sFaxHome = this.MergeStrings(this.sFaxHome, remoteContact.sFaxHome, bForceUpdate);

        }

        private string MergeStrings(string curValue, string newValue, bool bForceUpdate)
        {
            // With cur "A" and new "B", the result is "A" without force and "B" with force. With
            // cur " " and new "B", the result is "B" either way. A null newValue always keeps
            // curValue, while an empty one replaces it whenever the early return is not taken.
            if ((!bForceUpdate) && (!string.IsNullOrWhiteSpace(curValue)))
            {
                return curValue;
            }
            if (newValue != null)
            {
                curValue = newValue;
            }
            return curValue;
        }
        #endregion

        #region interface implementations

        #region NetDatabaseContact only

        private void UpdateOptionalParamsForImageData()
        {
            // Replaces the jpegPhoto entry with the current bytes, and a null ImageDatas only
            // removes it. optionalParams must be non-null when this runs.
            if (optionalParams.Contains("jpegPhoto"))
            {
                optionalParams.Remove("jpegPhoto");
            }
            if (ImageDatas != null)
            {
                optionalParams.Add(new OptionalParam("jpegPhoto", ImageDatas));
            }
        }
        #endregion
        #region ICloneable

        public System.Object Clone()
        {
            // MemberwiseClone copies every field, so strings, flags and the photo array reference
            // start out shared. customFields and optionalParams are then replaced with the objects
            // their own Clone methods return. customFields must be non-null here.
            NetDatabaseContact newObj = (NetDatabaseContact)this.MemberwiseClone();
            newObj.customFields = (StringPairList)customFields.Clone();
            newObj.optionalParams = (OptionalParameters)optionalParams.Clone();
            if (ImageDatas != null)
            {
                newObj.ImageDatas = (byte[])ImageDatas.Clone();
            }

            return newObj;
        }
        #endregion  


        #endregion

    }
}
