/*
 * Decodes the result of a phone-line snapshot request into five parts: line information,
 * remote-office state, the do-not-disturb flag, the calls on the line and the line's forwarding
 * entries. Only the internal constructor fills these fields; the parameterless one leaves both
 * lists null.
 */
namespace UCServerConnector.Model
{
    using System.Collections.Generic;
    using ENetASNLibV4;
    using ENetCLRLib;
    using NLog;

    public class CtiPhoneLineSnapshot
    {
        public CtiLineInfo lineInfo;
        public RemoteOfficeState remoteOfficeState;
        public bool bDoNotDisturb;
        public List<CtiCallInformation> seqCalls;
        public List<LineForward> seqLineForwards;
        private OptionalParameters optionalParams = new OptionalParameters();

        internal CtiPhoneLineSnapshot() { }

        internal CtiPhoneLineSnapshot( AsnCtiSnapshotPhoneLineResult snapshotPhoneLineResult )
        {
            lineInfo = new CtiLineInfo( snapshotPhoneLineResult.lineInfo );
            // Only the value 1 means do-not-disturb is on; 0, 2 or any other number reads as off.
            bDoNotDisturb = snapshotPhoneLineResult.iDoNotDisturb.mValue == 1;
            remoteOfficeState = new RemoteOfficeState( snapshotPhoneLineResult.remoteOfficeState );
            optionalParams = new OptionalParameters(snapshotPhoneLineResult.optionalParams);
            // Both lists are always created and are empty when their sequence is absent. When a
            // sequence is present, its elements array is iterated directly and must not be null.
            seqCalls = new List<CtiCallInformation>(0);
            if (snapshotPhoneLineResult.seqCalls != null)
            {
                foreach (AsnCtiCallInformation asnCallInfo in snapshotPhoneLineResult.seqCalls.elements)
                {
                    seqCalls.Add(new CtiCallInformation(asnCallInfo));
                }
            }
            seqLineForwards = new List<LineForward>(0);
            if (snapshotPhoneLineResult.seqLineForwards != null)
            {
                foreach (AsnLineForward linefoward in snapshotPhoneLineResult.seqLineForwards.elements)
                {
                    this.seqLineForwards.Add(new LineForward(linefoward));
                }
            }
        }
    }
}
