using System;
using ENetASNLibV4;
using Com.Garlabex.Asn1.Runtime;
using ENetCLRLib;

namespace UCServerConnector.Model
{
    ///<summary>Contains the data required to register or de-registerved a mobil app at a PushServer.</summary>
    /// <remarks>This structure will be passed in the MobileAppRegisterPush method.</remarks>
    public class AppsRegisterPushArgument: ICloneable
    {
        ///<summary>Numeric value of the <see cref="E_APPSPUSH_OPERATION"/> enumeration which indicates if the device should register or deregister at the <c>PushServer</c>.</summary>
        public long lRegisterType;
        /// <summary>
        /// String information about the push device or push master.
        /// </summary>
        public string sDeviceId;
        ///<summary>String containing a validate push cloude id which identify the device / app at the push server. This data is required.</summary>
        public string sPushId;
        ///<summary>String containing a string which determine a push channel on the push cloud.. This data is required.</summary>
        public string sPushChannelId;

        /// <summary>
        /// Value indicating if the device / app should try to register or deregister at the push server. 
        /// </summary>
        public bool bPushEnabled { get { return lRegisterType == (int)E_APPSPUSH_OPERATION.REGISTER_PUSH ? true : false;
        } set { lRegisterType = value == true ? (long)E_APPSPUSH_OPERATION.REGISTER_PUSH : (long)E_APPSPUSH_OPERATION.UNREGISTER_PUSH; } }

        /// <summary>
        /// OptionalParameter
        /// </summary>
        private OptionalParameters optionalParams = new OptionalParameters();

        #region ICloneable Members

        ///<summary>Create a new instance of <see cref="AppsRegisterPushArgument"/>.</summary>
        public AppsRegisterPushArgument()
        {
        }

        /// <summary>
        /// Builds the argument from a decoded ASN.1 object. A missing optionalParams is handed to
        /// OptionalParameters as it stands.
        /// </summary>
        internal AppsRegisterPushArgument(AsnAppsRegisterPushArgument asnArgument)
        {
            this.lRegisterType = asnArgument.iRegisterType.mValue;
            this.sDeviceId = Common.Asn1ToString(asnArgument.u8sDeviceID);
            this.sPushChannelId = Common.Asn1ToString(asnArgument.u8sPushChannelID);
            this.sPushId = Common.Asn1ToString(asnArgument.u8sPushID);

            this.optionalParams = new OptionalParameters(asnArgument.optionalParams);
        }
        internal AsnAppsRegisterPushArgument GetAsnObject()
        {
            AsnAppsRegisterPushArgument result = new AsnAppsRegisterPushArgument();

            // lRegisterType is sent unchecked. Only REGISTER_PUSH reads back as bPushEnabled true;
            // any other value reads as false.
            result.iRegisterType = new Asn1Integer(this.lRegisterType);
            result.optionalParams = this.optionalParams.GetAsnObject();
            result.u8sDeviceID = Common.EnsureAsn1String(this.sDeviceId);
            result.u8sPushChannelID = Common.EnsureAsn1String(this.sPushChannelId);
            result.u8sPushID = Common.EnsureAsn1String(this.sPushId);
            
            return result;
        }

        /// <summary>Deep copy.</summary>
        /// <returns>A deep copy of this object.</returns>
        public object Clone()
        {
            // MemberwiseClone copies the strings and the long. Only the optional parameters need a
            // separate copy, otherwise the clone would share them.
            AppsRegisterPushArgument theClone = (AppsRegisterPushArgument)this.MemberwiseClone();
            theClone.optionalParams = (OptionalParameters)this.optionalParams.Clone();

            return theClone;
        }

        #endregion
    }
}
