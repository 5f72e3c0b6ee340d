/*
 * Holds a request to drop a call: a numeric reason with an enum view, the target as an
 * AVCallOrConnection, and a cause text. It converts to and from the generated ASN.1 argument.
 */
using System;

namespace UCServerConnector.Model
{
    public class AVDropCallArgument
    {
        internal OptionalParameters optionalParams;
        public long lDropReason;
        public AVCallOrConnection dropTarget;
        public string sCause;

        /// <summary>
        /// This is a plain cast with no range check, so an unknown reason number reads back as an
        /// undefined enum value.
        /// </summary>
        public E_AV_DROPREASON eDropReason
        {
            get
            {
                return (E_AV_DROPREASON)this.lDropReason;
            }
            set
            {
                this.lDropReason = (long)value;
            }
        }

        //////////////////////////////////////////////////////////////////////
        public AVDropCallArgument()
        {
        }

        internal AVDropCallArgument(ENetASNLibV4.AsnAVDropCallArgument asnArgument)
        {
            if (asnArgument == null) { return; }
            this.lDropReason = asnArgument.iAvDropReason.mValue;
            // The target is decoded through AVCallOrConnection's ASN.1 constructor, which picks
            // the branch from the choice tag.
            this.dropTarget = new AVCallOrConnection(asnArgument.dropTarget);
            this.sCause = ENetCLRLib.Common.Asn1ToString(asnArgument.u8sCause);
            this.optionalParams = new OptionalParameters(asnArgument.optionalParams);
        }

        internal ENetASNLibV4.AsnAVDropCallArgument GetAsnObject()
        {
            ENetASNLibV4.AsnAVDropCallArgument asnObject = new ENetASNLibV4.AsnAVDropCallArgument();
            asnObject.iAvDropReason = new Com.Garlabex.Asn1.Runtime.Asn1Integer(this.lDropReason);
            // dropTarget must be set, because its GetAsnObject is called without a check.
            asnObject.dropTarget = this.dropTarget.GetAsnObject();
            asnObject.u8sCause = ENetCLRLib.Common.EnsureAsn1String(this.sCause);

            if (this.optionalParams != null)
            {
                asnObject.optionalParams = this.optionalParams.GetAsnObject();
            }

            return asnObject;
        }

        //////////////////////////////////////////////////////////////////////
        public override string ToString()
        {
            // This logs the raw numeric reason rather than the enum name. dropTarget must be
            // non-null, because its ToString is called directly.
            string s = String.Format("AVDropCallArgument [DropReason={0}] [DropTarget={1}]",
                this.lDropReason, this.dropTarget.ToString());
            return s;
        }
        //////////////////////////////////////////////////////////////////////
    }
}
