/*
 * Holds contact search options: the base database search fields plus a contact group, its cluster,
 * a store, an eTag, a newSearch flag and a switch for line contacts. The copy constructor lifts
 * the base fields from an existing options object, and Clone builds on it to copy both the base
 * and the added fields.
 */
using System;

namespace UCServerConnector.Model
{
    public class ClientContactsFindExtendedOptions : NetDatabaseFindOptions, ICloneable
    {

        public String contactGroupId;
        public String contactGroupClusterId;
        public String storeID;


        public Guid eTag = Guid.Empty;
        public bool? newSearch = null;
        public bool ignoreLineContacts = true;

        /// <summary>
        /// Copies each base search field listed below from findOptions; the added fields keep their
        /// defaults, except ignoreLineContacts, which is set true.
        /// </summary>
        public ClientContactsFindExtendedOptions(NetDatabaseFindOptions findOptions)
        {
            lDisplayNameFormat = findOptions.lDisplayNameFormat;
            lFlags = findOptions.lFlags;
            bsFlags = findOptions.bsFlags;
            lMaxNumEntries = findOptions.lMaxNumEntries;
            sAreaCodeOrCity = findOptions.sAreaCodeOrCity;
            sCompanyName = findOptions.sCompanyName;
            sCustomerID = findOptions.sCustomerID;
            sDepartment = findOptions.sDepartment;
            sEMail = findOptions.sEMail;
            sFirstName = findOptions.sFirstName;
            sLastName = findOptions.sLastName;
            sPhoneNo = findOptions.sPhoneNo;
            sStreetAddress = findOptions.sStreetAddress;
            sUser = findOptions.sUser;
            slistDatabaseNames = findOptions.slistDatabaseNames;
            spairlistCustomFieldsValues = findOptions.spairlistCustomFieldsValues;
            ignoreLineContacts = true;
        }

        public ClientContactsFindExtendedOptions()
        {
        }

        public object Clone()
        {
            NetDatabaseFindOptions nb = (NetDatabaseFindOptions)base.Clone();

            ClientContactsFindExtendedOptions idco = new ClientContactsFindExtendedOptions(nb);
            idco.eTag = this.eTag;
            idco.newSearch = this.newSearch;

            // The null check is needed because String.Copy throws on null; a null id stays null in
            // the copy.
            if (this.contactGroupId != null)
            {
                idco.contactGroupId = String.Copy(this.contactGroupId);
            }
            if (this.contactGroupClusterId != null)
            {
                idco.contactGroupClusterId = String.Copy(this.contactGroupClusterId);
            }
            // storeID is carried over as is.
            idco.storeID = this.storeID;
            // Must come after the constructor, which forces true; without it a source with false
            // would clone as true.
            idco.ignoreLineContacts = this.ignoreLineContacts;
            return idco;
        }
    }
}
