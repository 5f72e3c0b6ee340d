using Jallavik.Shared.Common;
using System;


namespace ENetCLRLib
{
    // This class is used to wrap the information which is transmitted to the application
    // via delegate.
    public class ConnectionStateEventArgs : EventArgs
    {
        /// <summary>
        /// A free-text reason for the connection state change. It is sent to the application
        /// together with the address of the affected connection.
        /// </summary>
        public String sReason;
        public UCAddressInformation AddressInformation;

        public ConnectionStateEventArgs(String sReasonIN, UCAddressInformation AddressInformationIN)
        {
            sReason = sReasonIN;
            AddressInformation = AddressInformationIN;
        }
    }
}
