namespace Com.Garlabex.Asn1.Runtime {
    using System;

    /// <summary>Base of the errors the runtime throws while encoding or decoding.</summary>
    public class Asn1Exception : Exception {
        public Asn1Exception(string message) : base(message) {}

        protected static string Where(Asn1BerDecodeBuffer buffer) {
            return buffer == null ? "" : " (offset " + buffer.ByteCount + ")";
        }
    }

    /// <summary>A required element of a SEQUENCE is missing.</summary>
    public class Asn1MissingRequiredException : Asn1Exception {
        public Asn1MissingRequiredException(Asn1BerDecodeBuffer buffer)
            : base("Missing required element" + Where(buffer)) {}
    }

    /// <summary>A CHOICE holds no option, or the tag read fits none of its options.</summary>
    public class Asn1InvalidChoiceOptionException : Asn1Exception {
        public Asn1InvalidChoiceOptionException() : base("Invalid choice option") {}
        public Asn1InvalidChoiceOptionException(Asn1BerDecodeBuffer buffer, Asn1Tag tag)
            : base("Invalid choice option " + tag + Where(buffer)) {}
    }

    /// <summary>The tag read is not the one expected.</summary>
    public class Asn1TagMatchFailedException : Asn1Exception {
        public Asn1TagMatchFailedException(Asn1BerDecodeBuffer buffer, Asn1Tag expected, Asn1Tag parsed)
            : base("Tag match failed: expected " + expected + ", parsed " + parsed + Where(buffer)) {}
    }

    /// <summary>The message ended inside an element.</summary>
    public class Asn1EndOfBufferException : Asn1Exception {
        public Asn1EndOfBufferException(Asn1BerDecodeBuffer buffer)
            : base("Unexpected end of buffer" + Where(buffer)) {}
    }

    /// <summary>A length that does not fit the element or the message.</summary>
    public class Asn1InvalidLengthException : Asn1Exception {
        public Asn1InvalidLengthException(string message) : base(message) {}
    }
}
