using System;
using System.Collections.Generic;
using System.Linq;
using ENetASNLibV4;
using Com.Garlabex.Asn1.Runtime;
using ENetCLRLib;


namespace UCServerConnector.Model
{
    /// <summary>
    /// This argument extends the <see cref="NetDatabaseFindOptions"/> by an <see cref="NetDatabaseFindExtendedOptions.eTag"/> and <see cref="NetDatabaseFindExtendedOptions.newSearch"/> argument.
    /// </summary>
    public class NetDatabaseFindExtendedOptions : NetDatabaseFindOptions
    {
        private static NLog.Logger  m_Log   = NLog.LogManager.GetCurrentClassLogger();

        #region public properties

        /// <summary>
        /// Gets / sets the value of the eTag argument that is used to fetch changed entries since the last request. Set it to Guid.Empty if you want to get the full search result.
        /// </summary>
        public Guid eTag = Guid.Empty;

        /// <summary>
        /// Gets / sets the value of the new search argument flag. The new search flag is needed to notify the <c>LCC</c> about a new search if it requests the last search results. This prevents misimpentations of the search plugin at the <c>LCC</c>.
        /// </summary>
        public bool? newSearch = null;

        /// <summary>
        /// Gets / sets the value of the <c>SearchContact</c> argument. The <c>SearchContact</c> argument explains the main search pattern which is stardardized between all <c>UC</c> applications. This value will be automatically filled with content in the <see cref="NetDatabaseFindExtendedOptions.FillSearchFieldsFromPattern"/> method.
        /// </summary>
        public string sSearchContact = "";

        #endregion

        #region public method definitions

        /// <summary>
        /// Create a new instance of <see cref="NetDatabaseFindExtendedOptions"/>.
        /// </summary>
        public NetDatabaseFindExtendedOptions() : base() { }

        #region FillSearchFieldsFromPattern

        /// <summary>
        /// Autofills the object with the items which are listed in the <paramref name="searchPattern"/> argument. The known items listed in <paramref name="searchPatternFieldOrder"/> are parsed in the same order as they are listed. If <paramref name="bSetFlags"/> is <c>true</c> the search flags (that define where the server should find the strings to compare) will be automatically set. Use <c>SetDefaultFindOptionsFlags</c> to explicityl set the flags.
        /// </summary>
        /// <param name="searchPattern"></param>
        /// <param name="searchPatternFieldOrder">Set this value to null to use the default <paramref name="searchPattern"/> order.</param>
        /// <param name="bSetFlags">Sets the value of the <c>bsFlags</c> variable automatically.</param>
        /// <param name="bOnlyCtiUsers"></param>
        public void FillSearchFieldsFromPattern(string searchPattern, List<string> searchPatternFieldOrder, bool bSetFlags, bool bOnlyCtiUsers)
        {
            // A null or blank pattern changes nothing, and even the flags keep their values.
            if (string.IsNullOrWhiteSpace(searchPattern)) return;
            bool bSearchUnknownFields = true;

            if ((searchPatternFieldOrder == null) || (searchPatternFieldOrder.Count == 0))
            {
                // Default order of the fields. For example, "Smith,John" sets the last name to
                // "smith*" and the first name to "john*".
                searchPatternFieldOrder = new List<string>(new string[]{"lastname", "firstname", "company", "city", "street", "phonenumber", "email"});
            }
            // The pattern is lowercased for field matching. The fallback below uses the original
            // casing.
            string[] searchArray = searchPattern.ToLower().Trim().Split(new char[]{','});
            {
                int sizeOfSearchQuery = searchArray.Count();

                for (int i = 0; i < searchPatternFieldOrder.Count; i++)
                {
                    // Stops at whichever list is shorter: a pattern with extra parts, or a field
                    // order with extra names.
                    if (i >= sizeOfSearchQuery) break;

                    string SearchFieldName = searchPatternFieldOrder[i].ToLower().Trim();
                    if (string.IsNullOrEmpty(SearchFieldName)) continue;
                    
                    string SearchFieldContent = searchArray[i].Trim();
                    // An empty part is skipped, so ",john" fills only the first name.
                    if (string.IsNullOrEmpty(SearchFieldContent)) continue;

                    switch (SearchFieldName)
                    {
                        case "lastname":
                            {
                                sLastName = SearchFieldContent + "*";
                                if (m_Log.IsDebugEnabled) m_Log.Debug(": Search [{0}] in [{1}]", SearchFieldContent, SearchFieldName);
                                bSearchUnknownFields = false;
                                break;
                            }
                        case "firstname":
                            {
                                sFirstName = SearchFieldContent + "*";
                                if (m_Log.IsDebugEnabled) m_Log.Debug(": Search [{0}] in [{1}]", SearchFieldContent, SearchFieldName);
                                bSearchUnknownFields = false;
                                break;
                            }
                        case "company":
                            {
                                sCompanyName = SearchFieldContent + "*";
                                if (m_Log.IsDebugEnabled) m_Log.Debug(": Search [{0}] in [{1}]", SearchFieldContent, SearchFieldName);
                                bSearchUnknownFields = false;
                                break;
                            }
                        case "city":
                            {
                                sAreaCodeOrCity = SearchFieldContent + "*";
                                if (m_Log.IsDebugEnabled) m_Log.Debug(": Search [{0}] in [{1}]", SearchFieldContent, SearchFieldName);
                                bSearchUnknownFields = false;
                                break;
                            }
                        case "street":
                            {
                                sStreetAddress = SearchFieldContent + "*";
                                if (m_Log.IsDebugEnabled) m_Log.Debug(": Search [{0}] in [{1}]", SearchFieldContent, SearchFieldName);
                                bSearchUnknownFields = false;
                                break;
                            }
                        case "phonenumber":
                            {
                                sPhoneNo = SearchFieldContent + "*";
                                if (m_Log.IsDebugEnabled) m_Log.Debug(": Search [{0}] in [{1}]", SearchFieldContent, SearchFieldName);
                                bSearchUnknownFields = false;
                                break;
                            }
                        case "email":
                            {
                                // Unlike the other fields, email gets no trailing wildcard.
                                sEMail = SearchFieldContent;
                                if (m_Log.IsDebugEnabled) m_Log.Debug(": Search [{0}] in [{1}]", SearchFieldContent, SearchFieldName);
                                bSearchUnknownFields = false;
                                break;
                            }
                        // An unknown field name sets nothing and leaves bSearchUnknownFields
                        // unchanged.
                        default:
                            {
                                break;
                            }
                    }
                }

                if (bSetFlags)
                {
					if (m_Log.IsDebugEnabled) m_Log.Debug(": SetDefaultFindOptionsFlags [{0}]", bSearchUnknownFields);
                    // Flags must be set after the loop, because they depend on whether any known
                    // field was filled.
                    this.bsFlags = SetDefaultFindOptionsFlags(bSearchUnknownFields, bOnlyCtiUsers);
                }

                // No known field was filled, so the whole pattern becomes a single contact search.
                // For example, "a,b" gives "a b*".
                if (bSearchUnknownFields)
                {
                    // the given searchStringQuery contains an unknown format; so use the whole string to search                   
                    if (searchPattern.IndexOf(",") >= 0)
                    {
                        sSearchContact = string.Format("{0}*", searchPattern.Replace(",", " "));
                    }
                    else
                    {
                        sSearchContact = string.Format("{0}*", searchPattern);
                    }
					if (m_Log.IsDebugEnabled) m_Log.Debug(": Search [{0}] in [sSearchContact]", sSearchContact);
                }
            }
        }

        #endregion

        #endregion
    }
}
