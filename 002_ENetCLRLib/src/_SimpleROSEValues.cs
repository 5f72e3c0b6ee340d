namespace ENetCLRLib
{
    /// <summary>
    /// Values of the SimpleROSE module. _rtkey is the runtime key the generated classes pass to
    /// Asn1Type.SetKey; it holds none.
    /// </summary>
    public class _SimpleROSEValues
    {
        public const string _rtkey = null;
    }

    /// <summary>
    /// The options of RosePDU, numbered as its choice IDs: [1] invoke, [2] returnResult,
    /// [3] returnError, [4] reject.
    /// </summary>
    public enum ROSEMessageType
    {
        invokePDU = 1,
        returnResultPDU = 2,
        returnErrorPDU = 3,
        rejectPDU = 4
    }

    /// <summary>InvokeProblem codes a reject of an invoke carries (see InvokeProblem).</summary>
    public enum E_INVOKEREJECTREASON
    {
        UNRECOGNIZED_OPERATION = InvokeProblem.unrecognisedOperation,
        MISTYPED_ARGUMENT = InvokeProblem.mistypedArgument,
        RESOURCE_LIMITATION = InvokeProblem.resourceLimitation
    }

    /// <summary>The options of RejectPDU_invokedID.</summary>
    public enum E_INVOKEPROBLEM
    {
        INVOKEIDTYPE = RejectPDU_invokedID._INVOKEIDTYPE
    }
}
