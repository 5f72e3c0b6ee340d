/*
 * Choice for the problem field of a reject: four kinds of problem code, each an INTEGER carried
 * under its own context-specific tag 0 to 3 in place of the universal INTEGER tag. Decode reads
 * the outer tag to pick the option, then decodes only the integer content with the length read
 * there. Encode writes the integer body untagged and puts the option's context tag and length in
 * front. The choiceID constants 1 to 4 differ from the tag numbers 0 to 3.
 */
using System.IO;
using Com.Garlabex.Asn1.Runtime;

namespace ENetCLRLib
{

    public class RejectPDU_problem : Asn1Choice
    {
        public const byte _GENERALPROBLEM = 1;
        public const byte _INVOKEPROBLEM = 2;
        public const byte _RETURNRESULTPROBLEM = 3;
        public const byte _RETURNERRORPROBLEM = 4;

        public RejectPDU_problem() {
            SetKey(_SimpleROSEValues._rtkey);
        }

        /// <summary>
        /// element_ must have the type matching choiceId_, since Encode casts it by choiceID.
        /// </summary>
        public RejectPDU_problem(byte choiceId_, 
                Asn1Type element_) {
            SetElement(choiceId_, element_);
            SetKey(_SimpleROSEValues._rtkey);
        }

        public override string ElemName {
            get {
                switch (choiceID) {
                    case 1:
                        return "generalProblem";
                    case 2:
                        return "invokeProblem";
                    case 3:
                        return "returnResultProblem";
                    case 4:
                        return "returnErrorProblem";
                    default:
                        return "UNDEFINED";
                }
            }
        }

        public void Set_generalProblem(GeneralProblem value) {
            SetElement(_GENERALPROBLEM, value);
        }

        public void Set_invokeProblem(InvokeProblem value) {
            SetElement(_INVOKEPROBLEM, value);
        }

        public void Set_returnResultProblem(ReturnResultProblem value) {
            SetElement(_RETURNRESULTPROBLEM, value);
        }

        public void Set_returnErrorProblem(ReturnErrorProblem value) {
            SetElement(_RETURNERRORPROBLEM, value);
        }

        public override void Decode(Asn1BerDecodeBuffer buffer, bool explicitTagging,
            int implicitLength) {
            Asn1Tag tag = new Asn1Tag();

            // Unlike RejectPDU_invokedID, the buffer is not reset: the context tag stands in for
            // the integer's own, so the element reads only its content with the length read here.
            buffer.Mark();
            int elemLen = buffer.DecodeTagAndLength(tag);

            // E.g. a header byte 0x81, context tag 1, selects InvokeProblem instead of this
            // option.
            if (tag.Equals(128, 0, 0)) {
                SetElement(_GENERALPROBLEM, new GeneralProblem());
                element.Decode(buffer, false, elemLen);
                return;
            }
            if (tag.Equals(128, 0, 1)) {
                SetElement(_INVOKEPROBLEM, new InvokeProblem());
                element.Decode(buffer, false, elemLen);
                return;
            }
            if (tag.Equals(128, 0, 2)) {
                SetElement(_RETURNRESULTPROBLEM, new ReturnResultProblem());
                element.Decode(buffer, false, elemLen);
                return;
            }
            if (tag.Equals(128, 0, 3)) {
                SetElement(_RETURNERRORPROBLEM, new ReturnErrorProblem());
                element.Decode(buffer, false, elemLen);
                return;
            }

            // Any other tag, including a universal INTEGER, is rejected.
            throw new Asn1InvalidChoiceOptionException(buffer, tag);
        }

        /// <summary>
        /// explicitTagging is ignored; every option always gets its context tag.
        /// </summary>
        public override int Encode(Asn1BerEncodeBuffer buffer, bool explicitTagging) {
            int encodedLength = 0, tmpLen;
            switch (choiceID) {
                case _GENERALPROBLEM:
                    GeneralProblem generalProblemValue =
                        (GeneralProblem) GetElement();
                    // The body is written untagged, then the context tag with length tmpLen goes
                    // in front; an InvokeProblem value 1 would come out as 81 01 01.
                    tmpLen = generalProblemValue.Encode(buffer, false);
                    encodedLength += tmpLen;
                    encodedLength += buffer.EncodeTagAndLength((short) 128, 
                        0, 0, tmpLen);
                    break;
                case _INVOKEPROBLEM:
                    InvokeProblem invokeProblemValue =
                        (InvokeProblem) GetElement();
                    tmpLen = invokeProblemValue.Encode(buffer, false);
                    encodedLength += tmpLen;
                    encodedLength += buffer.EncodeTagAndLength((short) 128, 
                        0, 1, tmpLen);
                    break;
                case _RETURNRESULTPROBLEM:
                    ReturnResultProblem returnResultProblemValue =
                        (ReturnResultProblem) GetElement();
                    tmpLen = returnResultProblemValue.Encode(buffer, false);
                    encodedLength += tmpLen;
                    encodedLength += buffer.EncodeTagAndLength((short) 128, 
                        0, 2, tmpLen);
                    break;
                case _RETURNERRORPROBLEM:
                    ReturnErrorProblem returnErrorProblemValue =
                        (ReturnErrorProblem) GetElement();
                    tmpLen = returnErrorProblemValue.Encode(buffer, false);
                    encodedLength += tmpLen;
                    encodedLength += buffer.EncodeTagAndLength((short) 128, 
                        0, 3, tmpLen);
                    break;
                default:
                    // Thrown when choiceID is none of the four options.
                    throw new Asn1InvalidChoiceOptionException();
            }

            return encodedLength;
        }

        public override void Print(TextWriter _out, string _varName,
                int _level) {
            Indent(_out, _level);
            _out.WriteLine(_varName + " {");

            if (null != element)
                element.Print(_out, ElemName, _level + 1);

            Indent(_out, _level);
            _out.WriteLine("}");
        }
    }

}
