/*
 * Models one phone line of a contact, with its do-not-disturb flag, state, type, numbers, active
 * calls and call forwards, built from an AsnContactPhoneLine or copied from another line. The
 * ASN.1 constructor converts each call to a ContactCallInformation and each forward to a
 * LineForward, and leaves both lists empty rather than null when the sequences are absent. Clone
 * makes a deep copy: the optional parameters are cloned and every list item is rebuilt through its
 * own copy constructor, so the copy's lists and items are separate objects. eType and eState give
 * enum views of the raw long fields.
 */
using System;
using System.Collections.Generic;
using ENetCLRLib;
using ENetASNLibV4;
using Com.Garlabex.Asn1.Runtime;

namespace UCServerConnector.Model
{
    /// <summary>
    /// Public class represents ContactPhoneLine structure
    /// </summary>
    public class ContactPhoneLine : ICloneable
    {
        public bool bDoNotDisturb;
        public long lState;
        public long lType;
        internal OptionalParameters optionalParams;
        public List<ContactCallInformation> seqCalls;
        public List<LineForward> seqLineForwards;
        public string sDescriptor;
        public string sLinePhoneNumber;
        public string sNumber;

        /// <summary>
        /// Casts lType to E_PHONELINE_TYPE; a number with no named member still casts and shows as
        /// that number. The private setter keeps the enum view read-only from outside, so writes go
        /// through lType.
        /// </summary>
        public E_PHONELINE_TYPE eType
        {
            get { return (E_PHONELINE_TYPE)lType; }
            private set { lType = (long)value; }
        }
        /// <summary>
        /// Same enum view over lState as eType has over lType.
        /// </summary>
        public E_PHONELINE_STATE eState
        {
            get { return (E_PHONELINE_STATE)lState; }
            private set { lState = (long)value; }
        }

        /// <summary>
        /// Private, so outside code gets instances only from an ASN.1 structure or through Clone.
        /// </summary>
        private ContactPhoneLine()
        { }

        internal ContactPhoneLine(AsnContactPhoneLine contactPhoneLine) : this()
        {
            this.bDoNotDisturb = contactPhoneLine.bDoNotDisturb.mValue;
            // iState is read through an Asn1Enumerated cast before taking mValue, unlike iType on
            // the next line.
            this.lState = ((Asn1Enumerated)contactPhoneLine.iState).mValue;
            this.lType = contactPhoneLine.iType.mValue;
            this.optionalParams = new OptionalParameters(contactPhoneLine.optionalParams);

            this.seqCalls = new List<ContactCallInformation>();
            // seqCalls may be absent in the ASN.1 structure; the list then stays empty, so callers
            // can iterate it without a null check.
            if (contactPhoneLine.seqCalls != null)
            {
                foreach (AsnContactCallInformation asnContactCallInformation in contactPhoneLine.seqCalls.elements)
                {
                    this.seqCalls.Add(new ContactCallInformation(asnContactCallInformation));
                }
            }
            this.seqLineForwards = new List<LineForward>();
            if (contactPhoneLine.seqLineForwards != null)
            {
                foreach (AsnLineForward asnLineForward in contactPhoneLine.seqLineForwards.elements)
                {
                    this.seqLineForwards.Add(new LineForward(asnLineForward));
                }
            }
            this.sDescriptor = Common.Asn1ToString(contactPhoneLine.u8sDescriptor);
            this.sLinePhoneNumber = Common.Asn1ToString(contactPhoneLine.u8sLinePhoneNumber);
            this.sNumber = Common.Asn1ToString(contactPhoneLine.u8sNumber);
        }

        private ContactPhoneLine(ContactPhoneLine contactPhoneLine) : this()
        {
            this.bDoNotDisturb = contactPhoneLine.bDoNotDisturb;
            this.lState = contactPhoneLine.lState;
            this.lType = contactPhoneLine.lType;
            // Needs a non-null optionalParams on the source. Lines built by the ASN.1 constructor
            // always have one, because it always creates the object.
            this.optionalParams = (OptionalParameters)contactPhoneLine.optionalParams.Clone();
            this.sDescriptor = contactPhoneLine.sDescriptor;
            this.sLinePhoneNumber = contactPhoneLine.sLinePhoneNumber;
            this.sNumber = contactPhoneLine.sNumber;

            // Each forward is copied through the LineForward copy constructor into a new object.
            // That constructor shares the caller ID array with the source.
            List<LineForward> lineForwards = new List<LineForward>();
            if (contactPhoneLine.seqLineForwards != null)
            {
                for (int i = 0; i < contactPhoneLine.seqLineForwards.Count; i++ )
                {
                    LineForward lineForward = contactPhoneLine.seqLineForwards[i];
                    lineForwards.Add(new LineForward(lineForward));
                }
            }
            this.seqLineForwards = lineForwards;
	
            // Calls go through the internal ContactCallInformation copy constructor, so the copies
            // keep the derived fields as well as the inherited ones.
            List<ContactCallInformation> seqCalls = new List<ContactCallInformation>();
            if (contactPhoneLine.seqCalls != null)
            {
                for (int i = 0; i < contactPhoneLine.seqCalls.Count; i++)
                {
                    ContactCallInformation callInformation = contactPhoneLine.seqCalls[i];
                    seqCalls.Add(new ContactCallInformation(callInformation));
                }
            }
            this.seqCalls = seqCalls;
        }

        /// <summary>
        /// Returns a new, deeply copied line built by the private copy constructor.
        /// </summary>
        public object Clone()
        {
            return new ContactPhoneLine(this);
        }
    }
}
