/*
 * Wraps an array of ClientCapabilityData built from either a capabilities-changed message or a
 * plain capabilities list. Both constructors convert each ASN.1 element, in order, into the array.
 * Only the changed-message constructor also reads optional parameters; optionalParams stays null
 * for the list form.
 */
using ENetCLRLib;

using ENetASNLibV4;

using Com.Garlabex.Asn1.Runtime;

namespace UCServerConnector.Model
{
    public class ClientCapabilitiesList
    {
        internal OptionalParameters optionalParams;
        internal ClientCapabilityData[] capabilitiesList;

        internal ClientCapabilitiesList(AsnClientCapabilitiesChangedArgument asnArgument)
        {
            // The message must carry a list; a list with zero elements yields an empty array.
            int iNumCapabilities = asnArgument.listCapabilities.elements.Length;
            capabilitiesList = new ClientCapabilityData[iNumCapabilities];

            for (int i = 0; i < iNumCapabilities; i++)
            {
                capabilitiesList[i] = new ClientCapabilityData(asnArgument.listCapabilities.elements[i]);
            }

            optionalParams = new OptionalParameters(asnArgument.optionalParams);
        }

        internal ClientCapabilitiesList(AsnClientCapabilitiesList asnList)
        {
            int iNumCapabilities = asnList.elements.Length;
            capabilitiesList = new ClientCapabilityData[iNumCapabilities];

            for (int i = 0; i < iNumCapabilities; i++)
            {
                capabilitiesList[i] = new ClientCapabilityData(asnList.elements[i]);
            }
        }
    }
}
