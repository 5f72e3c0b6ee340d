/*
 * Converts two decoded ASN.1 location results into LocationInformation and LocationInformation2,
 * objects made of public fields. Each internal constructor reads scalar members through .mValue,
 * turns encoded strings into .NET strings with Asn1ToString, and hands each nested rule collection
 * to a private helper that builds one wrapper object per element. LocationInformation2 adds
 * boolean switches, a checksum, more rule lists, a DDI range and a dialing format that can be read
 * as an enum. After construction the objects are plain data that callers can read or change
 * through their fields.
 */
using System;
using System.Collections.Generic;




using ENetCLRLib;
using ENetASNLibV4;
namespace UCServerConnector.Model
{
    /// <summary>
    /// Keeps the switches lUseVanity, lUseTkSystem and lUseAdvancedLCR as the numbers received
    /// rather than as booleans, unlike LocationInformation2.
    /// </summary>
    public class LocationInformation
    {
        public string sLocationID;                              // LocationID als ';' separiertes Tupel: <LocationGUID>;<LocationName>
        public long lCountryID;
        public string sCountryCode;
        public string sLocalPrefix;
        public string sNationalPrefix;
        public string sInternationalPrefix;
        public string sLocalDialingRule;
        public string sNationalDialingRule;
        public string sInternationalDialingRule;
        public string sCityCodeNoPrefix;
        public string sVanityNumbers;
        public long lUseVanity;
        public string sAddressStreet;
        public string sAddressZIPCode;
        public string sAddressCity;
        public long lUseTkSystem;
        public string sTKLocalAccessCode;
        public string sTKLongDistanceAccessCode;
        public string sTKInternationalAccessCode;
        public string sTKpublicAccessCode;
        public string sTKAnschlussNr;
        public long lTKMaxLenInternalNumbers;
        /// <summary>
        /// These five string lists are set in the constructor by Common.Asn1StringListToArray, not
        /// by the private converters below, so whether they can be null depends on that call.
        /// </summary>
        public List<string> slistTKAkzListRemoveIn;
        public List<string> slistTKAkzListRemoveOut;
        public List<string> slistTKAkzListRemoveForwarding;
        public List<string> slistTKDetectInternalRules;
        public List<string> slistTKDetectExternalRules;
        public long lUseAdvancedLCR;
        /// <summary>
        /// The initializer's list is replaced in the constructor by the list from
        /// ConvertAsnProjectPinRuleList, which is never null.
        /// </summary>
        public List<ProjectPinRule> projectPINRules = new List<ProjectPinRule>();

        /// <summary>
        /// Replaced in the constructor by an instance built from the result's optional parameters.
        /// </summary>
        private OptionalParameters optionalParams = new OptionalParameters();
        /// <summary>
        /// All three lists come from ConvertAsnNumberFormatRegExpressList, so each is a list, empty
        /// when the result lacks that part.
        /// </summary>
        public List<NumberFormatRegExpression> numberFormatRegExpressListIn;
        public List<NumberFormatRegExpression> numberFormatRegExpressListOut;
        public List<NumberFormatRegExpression> numberFormatRegExpressListDial;

        /// <summary>
        /// Builds a new list with one ProjectPinRule per element; a null wrapper or a null element
        /// collection yields an empty list, so the field is never left null.
        /// </summary>
        private List<ProjectPinRule> ConvertAsnProjectPinRuleList(AsnProjectPinRuleList asnPinRules)
        {
            List<ProjectPinRule> listPinRules = new List<ProjectPinRule>();
            if (asnPinRules != null)
            {
                if (asnPinRules.elements != null)
                {
                    foreach (AsnProjectPinRule item in asnPinRules.elements)
                    {
                        listPinRules.Add(new ProjectPinRule(item));
                    }
                }
            }
            return listPinRules;
        }
        /// <summary>
        /// Follows the same pattern for number format rules: one NumberFormatRegExpression per
        /// element, and an empty list when the wrapper or its elements are null.
        /// </summary>
        private List<NumberFormatRegExpression> ConvertAsnNumberFormatRegExpressList(AsnNumberFormatRegExpressList asnNumberFormatRegExpressList)
        {
            List<NumberFormatRegExpression> listNumberFormatRules = new List<NumberFormatRegExpression>();
            if (asnNumberFormatRegExpressList != null)
            {
                if (asnNumberFormatRegExpressList.elements != null)
                {
                    foreach (AsnNumberFormatRegExpression item in asnNumberFormatRegExpressList.elements)
                    {
                        listNumberFormatRules.Add(new NumberFormatRegExpression(item));
                    }
                }
            }
            return listNumberFormatRules;
        }
        /// <summary>
        /// Copies the result field by field; because numeric members are read through .mValue, each
        /// of those members must be present or the access throws.
        /// </summary>
        internal LocationInformation(AsnGetLocationInformationResult asnLocationInformation)
        {
            sLocationID = ENetCLRLib.Common.Asn1ToString(asnLocationInformation.u8sLocationID);
            lCountryID = asnLocationInformation.iCountryID.mValue;
            sCountryCode = ENetCLRLib.Common.Asn1ToString(asnLocationInformation.u8sCountryCode);
            sLocalPrefix = ENetCLRLib.Common.Asn1ToString(asnLocationInformation.u8sLocalPrefix);
            sNationalPrefix = ENetCLRLib.Common.Asn1ToString(asnLocationInformation.u8sNationalPrefix);
            sInternationalPrefix = ENetCLRLib.Common.Asn1ToString(asnLocationInformation.u8sInternationalPrefix);
            sLocalDialingRule = ENetCLRLib.Common.Asn1ToString(asnLocationInformation.u8sLocalDialingRule);
            sNationalDialingRule = ENetCLRLib.Common.Asn1ToString(asnLocationInformation.u8sNationalDialingRule);
            sInternationalDialingRule = ENetCLRLib.Common.Asn1ToString(asnLocationInformation.u8sInternationalDialingRule);
            sCityCodeNoPrefix = ENetCLRLib.Common.Asn1ToString(asnLocationInformation.u8sCityCodeNoPrefix);
            sVanityNumbers = ENetCLRLib.Common.Asn1ToString(asnLocationInformation.u8sVanityNumbers);
            lUseVanity = asnLocationInformation.iUseVanity.mValue;
            sAddressStreet = ENetCLRLib.Common.Asn1ToString(asnLocationInformation.u8sAddressStreet);
            sAddressZIPCode = ENetCLRLib.Common.Asn1ToString(asnLocationInformation.u8sAddressZIPCode);
            sAddressCity = ENetCLRLib.Common.Asn1ToString(asnLocationInformation.u8sAddressCity);
            lUseTkSystem = asnLocationInformation.iUseTkSystem.mValue;
            sTKLocalAccessCode = ENetCLRLib.Common.Asn1ToString(asnLocationInformation.u8sTKLocalAccessCode);
            sTKLongDistanceAccessCode = ENetCLRLib.Common.Asn1ToString(asnLocationInformation.u8sTKLongDistanceAccessCode);
            sTKInternationalAccessCode = ENetCLRLib.Common.Asn1ToString(asnLocationInformation.u8sTKInternationalAccessCode);
            sTKLocalAccessCode = ENetCLRLib.Common.Asn1ToString(asnLocationInformation.u8sTKLocalAccessCode);
            sTKAnschlussNr = ENetCLRLib.Common.Asn1ToString(asnLocationInformation.u8sTKAnschlussNr);
            lTKMaxLenInternalNumbers = asnLocationInformation.iTKMaxLenInternalNumbers.mValue;
            lUseAdvancedLCR = asnLocationInformation.iUseAdvancedLCR.mValue;

            // Encoded string lists are turned into List<string> values in the same order as they
            // arrive.
            slistTKAkzListRemoveIn = Common.Asn1StringListToArray(asnLocationInformation.u8slistTKAkzListRemoveIn);
            slistTKAkzListRemoveOut = Common.Asn1StringListToArray(asnLocationInformation.u8slistTKAkzListRemoveOut);
            slistTKAkzListRemoveForwarding = Common.Asn1StringListToArray(asnLocationInformation.u8slistTKAkzListRemoveForwarding);
            slistTKDetectInternalRules = Common.Asn1StringListToArray(asnLocationInformation.u8slistTKDetectInternalRules);
            slistTKDetectExternalRules = Common.Asn1StringListToArray(asnLocationInformation.u8slistTKDetectExternalRules);

            // Inbound, outbound and dial rules are converted separately, so a missing part in the
            // result only empties its own list.
            numberFormatRegExpressListIn = ConvertAsnNumberFormatRegExpressList(asnLocationInformation.numberFormatRegExpressListIn);
            numberFormatRegExpressListOut = ConvertAsnNumberFormatRegExpressList(asnLocationInformation.numberFormatRegExpressListOut);
            numberFormatRegExpressListDial = ConvertAsnNumberFormatRegExpressList(asnLocationInformation.numberFormatRegExpressListDial);

            // Overwrites the list from the field initializer with the converted rules.
            projectPINRules = ConvertAsnProjectPinRuleList(asnLocationInformation.projectPINRules);

            // Passes the optional parameter block as received to OptionalParameters, replacing the
            // default instance.
            optionalParams = new OptionalParameters(asnLocationInformation.optionalParams);
        }
    }
    /// <summary>
    /// Extended location record: its switches arrive as encoded booleans, and it carries separate
    /// internal, external, cross-location and final dial rule lists of NumberFormatRegExpression2
    /// alongside the project PIN rules.
    /// </summary>
    public class LocationInformation2
    {
        public string sLocationID;                              // LocationID als ';' separiertes Tupel: <LocationGUID>;<LocationName>
        public string sLocationCheckSum;
        public bool bUseVanity;
        public bool bShowExtendedSettings;
        public bool bUseTkSystem;
        public bool bUseAdvancedLCR;
        public bool bFixedNumberLenExtensionDTMFDialing;
        public bool bMultiLocationSupport;
        public bool bAutoCreateOtherLocationRules;//+OM R2
        public bool bAllowNumberSearchOtherLocations;
        // +OM R2
        // bShortenOtherLocationSCNumbersForDialing added to enable the use of any numbers as a project number for other projects as it was in R1
        // When this setting is disabled, the users have to dial out with prefix to this location in order for a call to work
        public bool bShortenOtherLocationSCNumbersForDialing;


        public long lCountryID;
        public long lLanguage;
        public string sCountryCode;
        public string sLocalPrefix;
        public string sNationalPrefix;
        public string sInternationalPrefix;
        public string sLocalDialingRule;
        public string sNationalDialingRule;
        public string sInternationalDialingRule;
        public string sCityCodeNoPrefix;
        public string sVanityNumbers;
        public string sTKLocalAccessCode;
        public string sTKLongDistanceAccessCode;
        public string sTKInternationalAccessCode;
        public string sTKPrivateAccessCode;  //+OM R2
        public string sTKForwardingAccessCode; //+OM R2
        public string sTKAnschlussNr;
        public long lTKMinLenInternalNumbers;           //+OM R2
        public long lTKMaxLenInternalNumbers;

        public List<NumberFormatRegExpression2> numberFormatInternal;
        public List<NumberFormatRegExpression2> numberFormatExternal;

        // also for Other Locations R1
        public List<NumberFormatRegExpression2> numberFormatAutomaticOtherLocationsDDItoSC;
        /// <summary>
        /// The counterpart of the list above, filled from the result's SC-to-DDI rules.
        /// </summary>
        public List<NumberFormatRegExpression2> numberFormatAutomaticOtherLocationsSCtoDDI;

        public List<NumberFormatRegExpression2> numberFormatRegExpressListIn;
        public List<NumberFormatRegExpression2> numberFormatRegExpressListOut;

        public List<NumberFormatRegExpression2> numberFormatRegExpressListDial;
        public List<NumberFormatRegExpression2> numberFormatRegExpressListFinalDial;    // (was not returned so far)
        public List<ProjectPinRule> projectPINRules;

        /// <summary>
        /// Range start and end are copied as strings; nothing here checks their order or numeric
        /// form.
        /// </summary>
        public string sDDIRangeBegin;
        public string sDDIRangeEnd;

        /// <summary>
        /// Raw numeric dialing format; eDialingNumberFormat reads and writes this same field.
        /// </summary>
        public long lDialingNumberFormat;

        /// <summary>
        /// Casts the stored long to the enum and back; setting a member whose value is 2 stores 2
        /// and reading returns that member again. A number with no matching member is still
        /// returned, since the cast does not validate.
        /// </summary>
        public E_TAPI_DIALNUMBER_FORMAT eDialingNumberFormat
        {
            get
            {
                return (E_TAPI_DIALNUMBER_FORMAT)lDialingNumberFormat;
            }
            set
            {
                // The enum value is cast to int and then widened to long on assignment.
                lDialingNumberFormat = (int)value;
            }
        }
        public bool bNoLocalDialing;
        private OptionalParameters optionalParams = new OptionalParameters();
        /// <summary>
        /// Rejects a null argument with ArgumentNullException before any member is read; after
        /// that, every member read through .mValue must itself be present.
        /// </summary>
        internal LocationInformation2(AsnLocationInformation2 asnObject)
        {
            if (asnObject == null) throw new ArgumentNullException("asnObject", "AsnLocationInformation2 is null");
            sLocationID = ENetCLRLib.Common.Asn1ToString(asnObject.u8sLocationID);
            sLocationCheckSum = ENetCLRLib.Common.Asn1ToString(asnObject.u8sLocationCheckSum);
            // Each switch is copied directly as a bool, with no numeric step as in
            // LocationInformation.
            bUseVanity = asnObject.bUseVanity.mValue;
            bShowExtendedSettings = asnObject.bShowExtendedSettings.mValue;
            bUseTkSystem = asnObject.bUseTkSystem.mValue;
            bUseAdvancedLCR = asnObject.bUseAdvancedLCR.mValue;
            bFixedNumberLenExtensionDTMFDialing = asnObject.bFixedNumberLenExtensionDTMFDialing.mValue;
            bMultiLocationSupport = asnObject.bMultiLocationSupport.mValue;
            bAutoCreateOtherLocationRules = asnObject.bAutoCreateOtherLocationRules.mValue;
            bAllowNumberSearchOtherLocations = asnObject.bAllowNumberSearchOtherLocations.mValue;
            bShortenOtherLocationSCNumbersForDialing = asnObject.bShortenOtherLocationSCNumbersForDialing.mValue;
            lCountryID = asnObject.iCountryID.mValue;
            lLanguage = asnObject.iLanguage.mValue;
            sCountryCode = ENetCLRLib.Common.Asn1ToString(asnObject.u8sCountryCode);
            sLocalPrefix = ENetCLRLib.Common.Asn1ToString(asnObject.u8sLocalPrefix);
            sLocalDialingRule = ENetCLRLib.Common.Asn1ToString(asnObject.u8sLocalDialingRule);
            sNationalPrefix = ENetCLRLib.Common.Asn1ToString(asnObject.u8sNationalPrefix);
            sNationalDialingRule = ENetCLRLib.Common.Asn1ToString(asnObject.u8sNationalDialingRule);
            sInternationalPrefix = ENetCLRLib.Common.Asn1ToString(asnObject.u8sInternationalPrefix);
            sInternationalDialingRule = ENetCLRLib.Common.Asn1ToString(asnObject.u8sInternationalDialingRule);
            sCityCodeNoPrefix = ENetCLRLib.Common.Asn1ToString(asnObject.u8sCityCodeNoPrefix);
            sVanityNumbers = ENetCLRLib.Common.Asn1ToString(asnObject.u8sVanityNumbers);
            sTKLocalAccessCode = ENetCLRLib.Common.Asn1ToString(asnObject.u8sTKLocalAccessCode);
            sTKLongDistanceAccessCode = ENetCLRLib.Common.Asn1ToString(asnObject.u8sTKLongDistanceAccessCode);
            sTKInternationalAccessCode = ENetCLRLib.Common.Asn1ToString(asnObject.u8sTKInternationalAccessCode);
            sTKPrivateAccessCode = ENetCLRLib.Common.Asn1ToString(asnObject.u8sTKPrivateAccessCode);
            sTKForwardingAccessCode = ENetCLRLib.Common.Asn1ToString(asnObject.u8sTKForwardingAccessCode);
            sTKAnschlussNr = ENetCLRLib.Common.Asn1ToString(asnObject.u8sTKAnschlussNr);
            lTKMinLenInternalNumbers = asnObject.iTKMinLenInternalNumbers.mValue;
            lTKMaxLenInternalNumbers = asnObject.iTKMaxLenInternalNumbers.mValue;

            // All eight rule lists go through the same helper, so each field ends up as a list,
            // empty where the result has no rules for it.
            numberFormatInternal = ConvertAsnNumberFormatRegExpressionList2(asnObject.numberFormatInternal);
            numberFormatExternal = ConvertAsnNumberFormatRegExpressionList2(asnObject.numberFormatExternal);            
            numberFormatAutomaticOtherLocationsDDItoSC = ConvertAsnNumberFormatRegExpressionList2(asnObject.numberFormatAutomaticOtherLocationsDDItoSC);
            numberFormatAutomaticOtherLocationsSCtoDDI = ConvertAsnNumberFormatRegExpressionList2(asnObject.numberFormatAutomaticOtherLocationsSCtoDDI);
            numberFormatRegExpressListIn = ConvertAsnNumberFormatRegExpressionList2(asnObject.numberFormatRegExpressListIn);
            numberFormatRegExpressListOut = ConvertAsnNumberFormatRegExpressionList2(asnObject.numberFormatRegExpressListOut);
            numberFormatRegExpressListDial = ConvertAsnNumberFormatRegExpressionList2(asnObject.numberFormatRegExpressListDial);
            numberFormatRegExpressListFinalDial = ConvertAsnNumberFormatRegExpressionList2(asnObject.numberFormatRegExpressListFinalDial);
            // Project PIN rules use this class's own helper, which matches the one in
            // LocationInformation.
            projectPINRules = ConvertAsnProjectPinRuleList(asnObject.projectPINRules);


            sDDIRangeBegin = ENetCLRLib.Common.Asn1ToString(asnObject.u8sDDIRangeBegin);
            sDDIRangeEnd = ENetCLRLib.Common.Asn1ToString(asnObject.u8sDDIRangeEnd);
            // Kept as the raw number; the enum view is derived on demand by eDialingNumberFormat.
            lDialingNumberFormat = asnObject.iDialingNumberFormat.mValue;
            bNoLocalDialing = asnObject.bNoLocalDialing.mValue;
            // Replaces the default OptionalParameters instance from the field initializer.
            optionalParams = new OptionalParameters(asnObject.optionalParams);

        }
        /// <summary>
        /// Creates one ProjectPinRule per element and returns an empty list when the wrapper or its
        /// elements are null.
        /// </summary>
        private List<ProjectPinRule> ConvertAsnProjectPinRuleList(AsnProjectPinRuleList asn1PinRulesObject)
        {
            List<ProjectPinRule> listPinRules = new List<ProjectPinRule>();
            if (asn1PinRulesObject != null)
            {
                if (asn1PinRulesObject.elements != null)
                {
                    foreach (AsnProjectPinRule item in asn1PinRulesObject.elements)
                    {
                        listPinRules.Add(new ProjectPinRule(item));
                    }
                }
            }
            return listPinRules;
        }
        /// <summary>
        /// Checks three levels in turn, the list object, its formatRules and their elements, and
        /// returns the empty list as soon as one is null; otherwise it adds one
        /// NumberFormatRegExpression2 per element, so three elements give a list of three.
        /// </summary>
        private List<NumberFormatRegExpression2> ConvertAsnNumberFormatRegExpressionList2(AsnNumberFormatRegExpressions2 asn1ObjectList)
        {
            List<NumberFormatRegExpression2> listPinRules = new List<NumberFormatRegExpression2>();
            if (asn1ObjectList == null) return listPinRules;
            if (asn1ObjectList.formatRules == null) return listPinRules;
            if (asn1ObjectList.formatRules.elements == null) return listPinRules;
            {
                // Elements keep the order in which the result lists them.
                foreach (AsnNumberFormatRegExpression2 item in asn1ObjectList.formatRules.elements)
                {
                    listPinRules.Add(new NumberFormatRegExpression2(item));
                }
            }
            return listPinRules;
        }
    }
}
