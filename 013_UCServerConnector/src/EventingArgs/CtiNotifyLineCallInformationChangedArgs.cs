using System;
using ENetASNLibV4;
using ENetCLRLib;
using UCServerConnector.Model;

namespace UCServerConnector.EventingArgs
{
    #region Ctr

    /// <summary>
    /// EventArgs
    /// 
    /// Information given to the Application if CTI-Event is triggered
    /// because a call is changed
    /// </summary>
    public class CtiNotifyLineCallInformationChangedArgs : System.EventArgs
    {
        public CtiCallInformation callInformation;
        private OptionalParameters optionalParams = new OptionalParameters();
        public long lReason;
        public string sLinePhoneNumber;
        public string sMonitorCrossRefID;

        /// <summary>
        /// The reason is stored as a long so it can round-trip through the ASN.1 integer; this
        /// property casts through int, so values outside the int range are truncated.
        /// </summary>
        public E_CTI_CALLINFORMATION_REASON eCallInformationReason
        {
            get { return (E_CTI_CALLINFORMATION_REASON)(int)lReason; }
            set { lReason = (int)value; }
        }

        /// <summary>
        /// constructor, sets the reason to reasonOther, sLinePhoneNumber and sMonitorCrossRefID to an empty string and the imstance of CtiCallInformation to a new instance.
        /// </summary>  
        public CtiNotifyLineCallInformationChangedArgs()
        {
            // Going through the property stores the enum's int value into lReason, so the default
            // stays consistent with the ASN.1 form.
            eCallInformationReason = E_CTI_CALLINFORMATION_REASON.reasonOther;
            sLinePhoneNumber = string.Empty;
            sMonitorCrossRefID = string.Empty;
            callInformation = new CtiCallInformation();
        }

        /// <summary>
        /// Builds the event from the decoded ASN.1 argument; the reason is taken raw, so a value
        /// with no matching enum member still survives in lReason.
        /// </summary>
        internal CtiNotifyLineCallInformationChangedArgs(
            AsnCtiNotifyLineCallInformationChangedArgument asnCtiNotifyLineInfoChangedArgs)
        {
            lReason = asnCtiNotifyLineInfoChangedArgs.reason.mValue;
            sLinePhoneNumber = Common.Asn1ToString(asnCtiNotifyLineInfoChangedArgs.u8sLinePhoneNumber);
            sMonitorCrossRefID = Common.Asn1ToString(asnCtiNotifyLineInfoChangedArgs.u8sMonitorCrossRefID);
            callInformation = new CtiCallInformation(asnCtiNotifyLineInfoChangedArgs.callinformation);
            optionalParams = new OptionalParameters(asnCtiNotifyLineInfoChangedArgs.optionalParams);
        }

        /// <summary>
        /// returns the converted Object to an AsnCtiNotifyLineCallInformationChangedArgument
        /// </summary>
        /// <returns>converted data to an AsnCtiNotifyLineCallInformationChangedArgument.</returns>
        internal AsnCtiNotifyLineCallInformationChangedArgument GetAsnObject()
        {
            // Strings go through EnsureAsn1String and the nested objects produce their own ASN.1
            // form, so this is the inverse of the ASN.1 constructor.
            var asnValue = new AsnCtiNotifyLineCallInformationChangedArgument();
            asnValue.u8sLinePhoneNumber = Common.EnsureAsn1String(sLinePhoneNumber);
            asnValue.u8sMonitorCrossRefID = Common.EnsureAsn1String(sMonitorCrossRefID);
            asnValue.reason = new Com.Garlabex.Asn1.Runtime.Asn1Integer(lReason);
            asnValue.callinformation = callInformation.GetAsnObject();
            asnValue.optionalParams = optionalParams.GetAsnObject();
            return asnValue;
        }
    }
    #endregion Ctr
}
