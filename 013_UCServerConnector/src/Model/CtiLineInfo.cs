namespace UCServerConnector.Model
{
    using ENetASNLibV4;

    /// <summary>A CTI phone line the server offers to the user.</summary>
    public class CtiLineInfo
    {
        public string sLinePhoneNumber;

        internal CtiLineInfo(AsnCtiLineInfo asnCtiLineInfo)
        {
            sLinePhoneNumber = Common.Asn1ToString(asnCtiLineInfo.u8sLinePhoneNumber);
        }
    }
}
