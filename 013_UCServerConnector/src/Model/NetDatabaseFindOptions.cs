/*
 * Holds the search criteria for a contact database lookup and builds the ASN.1
 * AsnNetDatabaseFindOptions request from them. Text criteria default to empty strings, the result
 * cap to 1000 and the typed flags to ENDBF_NOTSET. SetDefaultFindOptionsFlags and
 * SetDefaultDatabaseNames fill in standard flags and database names before GetAsnObject is called.
 * Clone copies every field, giving the copy its own database name list and a Clone of the custom
 * field list. Equals compares only the text criteria.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using ENetCLRLib;
using ENetASNLibV4;

using Com.Garlabex.Asn1.Runtime;

namespace UCServerConnector.Model
{
    public class NetDatabaseFindOptions : IFindOptions, ICloneable
    {
        public long lDisplayNameFormat;
        public long lFlags;
        /// <summary>
        /// Starts empty; while it stays empty, GetAsnObject sends a single "CtiUsers" entry.
        /// </summary>
        public List<string> slistDatabaseNames = new List<string>(0);
        public long lMaxNumEntries;
        public string sAreaCodeOrCity = "";
        public string sCompanyName = "";
        public string sCustomerID = "";
        public string sDepartment = "";
        public string sEMail = "";
        public string sFirstName = "";
        public string sLastName = "";
        public string sPhoneNo = "";
        public string sStreetAddress = "";
        public string sUser = "";
        public StringPairList spairlistCustomFieldsValues;
        /// <summary>
        /// While this stays ENDBF_NOTSET, the request keeps whatever iFlags its constructor set
        /// from lFlags; otherwise this value replaces iFlags after construction.
        /// </summary>
        public E_NETDATABASE_FIND_OPTIONS bsFlags;

        public NetDatabaseFindOptions()
        {
            lDisplayNameFormat = (long)1;
            lFlags = (long)1;
            this.bsFlags = E_NETDATABASE_FIND_OPTIONS.ENDBF_NOTSET;
            lMaxNumEntries = (long)1000;
        }

        internal AsnNetDatabaseFindOptions GetAsnObject()
        {
            AsnStringPairList asnCustomFieldsValues;

            UTF8StringList asnDatabaseNamesList = null;
            // A null or empty list sends one database, "CtiUsers"; e.g. after
            // SetDefaultDatabaseNames the list is ["UCServer"], and that single name is sent
            // instead.
            if (slistDatabaseNames == null || slistDatabaseNames.Count == 0)
            {
                asnDatabaseNamesList = new UTF8StringList(1);

                asnDatabaseNamesList.elements[0] = ENetCLRLib.Common.EnsureAsn1String("CtiUsers");
            }
            else
            {
                asnDatabaseNamesList = new UTF8StringList(slistDatabaseNames.Count);
                for (int i = 0; i < slistDatabaseNames.Count; i++)
                {
                    asnDatabaseNamesList.elements[i] = ENetCLRLib.Common.EnsureAsn1String(slistDatabaseNames[i]);
                }
            }

            // Custom field pairs are copied by index into an ASN.1 list of the same size; without
            // them an empty list with zero elements is sent, not null.
            if (spairlistCustomFieldsValues != null)
            {
                asnCustomFieldsValues = new AsnStringPairList(spairlistCustomFieldsValues.Count);
                for (int i = 0; i < spairlistCustomFieldsValues.Count; i++)
                {
                    AsnStringPair buf = new AsnStringPair(spairlistCustomFieldsValues[i].sKey, spairlistCustomFieldsValues[i].sValue);
                    asnCustomFieldsValues.elements[i] = buf;
                }
            }
            else
            {
                asnCustomFieldsValues = new AsnStringPairList(0);
            }

            // Arguments are positional, so their order has to follow the parameter order of the
            // AsnNetDatabaseFindOptions constructor.
            AsnNetDatabaseFindOptions asnFindOptions = new AsnNetDatabaseFindOptions
                (this.sFirstName, this.sLastName, this.sCompanyName,
                this.sCustomerID, this.sDepartment, this.sStreetAddress,
                this.sAreaCodeOrCity, this.sPhoneNo, sEMail, asnCustomFieldsValues,
                this.lMaxNumEntries, asnDatabaseNamesList, this.sUser,
                this.lFlags, this.lDisplayNameFormat);

            // E.g. after SetDefaultFindOptionsFlags(false, false), iFlags carries the five default
            // flags combined.
            if (!this.bsFlags.Equals(E_NETDATABASE_FIND_OPTIONS.ENDBF_NOTSET))
            {
                asnFindOptions.iFlags = new Asn1Integer((long)this.bsFlags);
            }

            return asnFindOptions;
        }

        #region ICloneable Members

        public object Clone()
        {
            NetDatabaseFindOptions findOptionsClone = new NetDatabaseFindOptions();

            findOptionsClone.bsFlags = this.bsFlags;
            findOptionsClone.lDisplayNameFormat = this.lDisplayNameFormat;
            findOptionsClone.lFlags = this.lFlags;
            findOptionsClone.lMaxNumEntries = this.lMaxNumEntries;
            findOptionsClone.sAreaCodeOrCity = this.sAreaCodeOrCity;
            findOptionsClone.sCompanyName = this.sCompanyName;
            findOptionsClone.sCustomerID = this.sCustomerID;
            findOptionsClone.sDepartment = this.sDepartment;
            findOptionsClone.sEMail = this.sEMail;
            findOptionsClone.sFirstName = this.sFirstName;
            findOptionsClone.sLastName = this.sLastName;
            findOptionsClone.slistDatabaseNames = this.slistDatabaseNames;

            if (this.spairlistCustomFieldsValues != null)
            {
                findOptionsClone.spairlistCustomFieldsValues = (StringPairList)this.spairlistCustomFieldsValues.Clone();
            }

            // The clone gets its own list with the same names, so adding to one list leaves the
            // other unchanged; the source list must not be null at this point.
            findOptionsClone.slistDatabaseNames = new List<string>();
            this.slistDatabaseNames.ForEach(item =>
            {
                findOptionsClone.slistDatabaseNames.Add(item);
            });

            findOptionsClone.sPhoneNo = this.sPhoneNo;
            findOptionsClone.sStreetAddress = this.sStreetAddress;
            findOptionsClone.sUser = this.sUser;

            return findOptionsClone;
        }

        #endregion

        public override bool Equals(object obj)
        {
            NetDatabaseFindOptions findOptions = (NetDatabaseFindOptions)obj;

            // Only the ten text criteria are compared; flags, limits, database names and custom
            // fields are ignored, e.g. two searches for the same last name in different databases
            // compare equal.
            return this.sAreaCodeOrCity.Equals(findOptions.sAreaCodeOrCity)
                && this.sCompanyName.Equals(findOptions.sCompanyName)
                && this.sCustomerID.Equals(findOptions.sCustomerID)
                && this.sDepartment.Equals(findOptions.sDepartment)
                && this.sEMail.Equals(findOptions.sEMail)
                && this.sFirstName.Equals(findOptions.sFirstName)
                && this.sLastName.Equals(findOptions.sLastName)
                && this.sPhoneNo.Equals(findOptions.sPhoneNo)
                && this.sStreetAddress.Equals(findOptions.sStreetAddress)
                && this.sUser.Equals(findOptions.sUser);
        }

        public override int GetHashCode()
        {
            return base.GetHashCode();
        }

        /// <summary>
        /// This function sets the default bit stream flags for the NetDatabase FindOptions.
        /// </summary>
        /// <param name="bMultiField">Specifies whether the multi-field name search flag is set.</param>
        /// <param name="bOnlyCtiUsers">Specifies whether the results should include only CTI server users.</param>
        /// <returns>bitstream of the default flags contained in the NetDatabaseFindOptions</returns>
        public E_NETDATABASE_FIND_OPTIONS SetDefaultFindOptionsFlags(bool bMultiField, bool bOnlyCtiUsers)
        {
            // Starts from five flags set on every call, then adds the two optional ones; the
            // result is both stored in bsFlags, so GetAsnObject sends it, and returned.
            E_NETDATABASE_FIND_OPTIONS bsFlags = E_NETDATABASE_FIND_OPTIONS.ENDBF_OTHERDBS |
                                E_NETDATABASE_FIND_OPTIONS.ENDBF_PHONETICAL |
                                E_NETDATABASE_FIND_OPTIONS.ENDBF_MANUALSEARCH |
                                E_NETDATABASE_FIND_OPTIONS.ENDBF_SORTBYDISPLAYNAME |
                                E_NETDATABASE_FIND_OPTIONS.ENDBF_USENOCACHE;

            if (bMultiField) bsFlags |= E_NETDATABASE_FIND_OPTIONS.ENDBF_MULTIFIELDNAME;
            if (bOnlyCtiUsers) bsFlags |= E_NETDATABASE_FIND_OPTIONS.ENDBF_ONLYCTISERVERUSERS;

            this.bsFlags = bsFlags;
            return bsFlags;
        }

        /// <summary>
        /// Sets the default database names for the find options.
        /// </summary>
        public void SetDefaultDatabaseNames()
        {
            // A null list is replaced and any earlier names are dropped, so exactly one name,
            // "UCServer", remains.
            if (slistDatabaseNames == null) slistDatabaseNames = new List<string>();
            slistDatabaseNames.Clear();
            slistDatabaseNames.Add("UCServer");
        }
    }
}
