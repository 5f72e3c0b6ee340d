/*
 * Converts contact-status requests and results between the connector's own objects and the
 * generated ASN.1 types. A request entry is filled in code and turned into its ASN.1 form by
 * GetAsnObject. A result is built from a received AsnContactStatusRequestResult: its counters are
 * copied and each returned entry is wrapped. Both classes provide deep copies through Clone, which
 * recreate every list and clone each element, so a copy can be changed without touching its
 * source.
 */
namespace UCServerConnector.Model
{
    using System;
    using System.Collections.Generic;
    using ENetASNLibV4;
    using ENetCLRLib;

    /// <summary>
    /// Request-side entry. Clone carries optionalParams over to the copy, but GetAsnObject does not
    /// encode it.
    /// </summary>
    internal class ContactStatusRequestEntry : ICloneable
    {
        internal bool bActivateNotify;

		private OptionalParameters optionalParams;

        public long lClientSearchID;

        public long lClientRowID;

        public List<ContactStatusParameter> listSearchParameter;

        /// <summary>
        /// Starts as an empty list. If the source's list is null, the copy made by Clone keeps this
        /// empty list instead of becoming null.
        /// </summary>
        internal List<int> listDeactivateNotify = new List<int>();

        /// <summary>
        /// Builds a fresh ASN.1 entry on each call. The two long IDs are wrapped as Asn1Integer
        /// values and the notify flag as an Asn1Boolean.
        /// </summary>
        internal AsnContactStatusRequestEntry GetAsnObject()
        {
            AsnContactStatusRequestEntry asnContactStatusRequestEntry = new AsnContactStatusRequestEntry();

            asnContactStatusRequestEntry.bActivateNotify = new Com.Garlabex.Asn1.Runtime.Asn1Boolean(bActivateNotify);

            asnContactStatusRequestEntry.iClientRowID = new Com.Garlabex.Asn1.Runtime.Asn1Integer(lClientRowID);

            asnContactStatusRequestEntry.iClientSearchID = new Com.Garlabex.Asn1.Runtime.Asn1Integer(lClientSearchID);

            // When listSearchParameter is null, the ASN.1 field is left unset; an empty list is
            // sent as a zero-length sequence. Each parameter encodes itself and list order is
            // kept, so three parameters fill indexes 0, 1 and 2.
            if ( this.listSearchParameter != null ) 
            {
                var asnContactStatusParameters = new ENetASNLibV4.AsnContactStatusParameter[listSearchParameter.Count];

                for ( int i = 0; i < listSearchParameter.Count; i++ ) 
                {
                    asnContactStatusParameters[i] = this.listSearchParameter[i].GetAsnObject();
                }

                asnContactStatusRequestEntry.listSearchParameter = new ENetASNLibV4.SEQContactStatusParameter( asnContactStatusParameters );
            }

            var responseEntry = new SEQInteger( new[] { new Com.Garlabex.Asn1.Runtime.Asn1Integer(0) } );

            asnContactStatusRequestEntry.listDeactivateNotify = responseEntry;

            return asnContactStatusRequestEntry;
        }

        /// <summary>
        /// Search parameters and optionalParams are cloned element by element, and the deactivate
        /// list is copied into a new list. Changing any list on the copy leaves the source
        /// untouched.
        /// </summary>
        public object Clone()
        {
            var contactStatusRequestEntry = new ContactStatusRequestEntry();
            contactStatusRequestEntry.bActivateNotify = this.bActivateNotify;
            contactStatusRequestEntry.lClientRowID = this.lClientRowID;
            contactStatusRequestEntry.lClientSearchID = this.lClientSearchID;

            if ( this.listSearchParameter != null )
            {
                contactStatusRequestEntry.listSearchParameter = new List<ContactStatusParameter>();

                foreach ( var contactStatusParameter in this.listSearchParameter )
                {
                    contactStatusRequestEntry.listSearchParameter.Add((ContactStatusParameter) contactStatusParameter.Clone());
                }
            }

            if ( this.optionalParams != null )
            {
                contactStatusRequestEntry.optionalParams = (OptionalParameters) this.optionalParams.Clone();
            }

            if ( this.listDeactivateNotify != null )
            {
                contactStatusRequestEntry.listDeactivateNotify = new List<int>();
                foreach ( var integer in this.listDeactivateNotify )
                {
                    contactStatusRequestEntry.listDeactivateNotify.Add(integer);
                }
            }

            return contactStatusRequestEntry;
        }
    }

    /// <summary>
    /// Result side, built from the server's answer by the internal constructor. lResult and lCount
    /// are taken as received, so lCount is not derived from the number of entries in the list.
    /// </summary>
    internal class ContactStatusRequestResult : ICloneable
    {
        public long lResult;
        public long lCount;

        /// <summary>
        /// Initialised here, so a result made by the parameterless constructor, and therefore every
        /// Clone, has an instance even when the source's field is null.
        /// </summary>
        internal OptionalParameters optionalParams = new OptionalParameters();

        public List<ContactStatusResultEntry> ContactStatusResultEntries;

        internal ContactStatusRequestResult() { }

        /// <summary>
        /// Always leaves ContactStatusResultEntries as a list. The list stays empty when
        /// listStatusResult or its elements array is missing or has length zero. Otherwise it holds
        /// one wrapper per received entry, in server order.
        /// </summary>
        internal ContactStatusRequestResult( AsnContactStatusRequestResult asnContactStatusRequestResult )
        {
            this.lResult = asnContactStatusRequestResult.iResult.mValue;
            this.lCount = asnContactStatusRequestResult.iCount.mValue;
            this.ContactStatusResultEntries = new List<ContactStatusResultEntry>();

            if ( asnContactStatusRequestResult.listStatusResult != null
                 && asnContactStatusRequestResult.listStatusResult.elements != null
                 && asnContactStatusRequestResult.listStatusResult.elements.Length > 0 )
            {
                foreach (
                    AsnContactStatusResultEntry asnContactStatusResultEntry in
                        asnContactStatusRequestResult.listStatusResult.elements )
                {
                    this.ContactStatusResultEntries.Add(new ContactStatusResultEntry(asnContactStatusResultEntry));
                }
            }
        }

        /// <summary>
        /// Entries are cloned one by one. A null entry list on the source stays null on the copy,
        /// because the parameterless constructor does not create one.
        /// </summary>
        public object Clone()
        {
            var contactStatusRequestResult = new ContactStatusRequestResult(); ;
            contactStatusRequestResult.lCount = this.lCount;
            contactStatusRequestResult.lResult = this.lResult;

            if (this.optionalParams != null)
            {
                contactStatusRequestResult.optionalParams = (OptionalParameters)this.optionalParams.Clone();
            }

            if (ContactStatusResultEntries != null)
            {
                contactStatusRequestResult.ContactStatusResultEntries = new List<ContactStatusResultEntry>();

                foreach ( var contactStatusResultEntry in this.ContactStatusResultEntries )
                {
                    contactStatusRequestResult.ContactStatusResultEntries.Add((ContactStatusResultEntry)contactStatusResultEntry.Clone());
                }
            }

            return contactStatusRequestResult;
        }
    }
}
