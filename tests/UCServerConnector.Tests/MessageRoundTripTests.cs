/*
 * Checks that protocol messages survive BER encoding and decoding. Sample builds a message filled
 * with values by reflection, RoundTrip encodes it and decodes it into a new instance, and Dump
 * prints both so they can be compared as text. ProtocolMessages collects the argument, result and
 * event types from the ROSE interface. The remaining tests check absent optional components, an
 * unknown trailing component and a choice option.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using Com.Garlabex.Asn1.Runtime;
using ENetASNLibV4;
using Xunit;

namespace UCServerConnector.Tests
{
    /// <summary>The protocol messages through their BER encoding and back.</summary>
    public class MessageRoundTripTests
    {
        /// <summary>
        /// Fills every component of a message with a value of its type: strings, numbers, flags,
        /// octets, times, two elements for a list and the last option for a choice.
        /// </summary>
        private static Asn1Type Sample(Type t, int depth, ref int seed)
        {
            // The seed rises on every call, so the sampled values differ from field to field; for
            // example, an integer sampled at seed 3 is 3000009 and a boolean then is false.
            seed++;
            if (t == typeof(Asn1UTF8String)) return new Asn1UTF8String("wert-ä-" + seed);
            if (typeof(Asn1Enumerated).IsAssignableFrom(t)) return (Asn1Type)Activator.CreateInstance(t, seed % 5);
            if (t == typeof(Asn1Integer)) return new Asn1Integer(seed * 1000003L);
            if (t == typeof(Asn1Boolean)) return new Asn1Boolean(seed % 2 == 0);
            if (typeof(Asn1Real).IsAssignableFrom(t)) return (Asn1Type)Activator.CreateInstance(t, 45000.25 + seed);
            if (typeof(Asn1OctetString).IsAssignableFrom(t))
            {
                var o = (Asn1OctetString)Activator.CreateInstance(t);
                o.mValue = new byte[] { 0, (byte)seed, 0xFF };
                return o;
            }
            // Past depth 4, constructed types return null, which keeps recursive types from
            // nesting without end.
            if (depth > 4) return null;
            // Types without a parameterless constructor are built through the constructor taking
            // one array argument, given an empty array.
            var value = (Asn1Type)(t.GetConstructor(Type.EmptyTypes) != null ? Activator.CreateInstance(t) : Activator.CreateInstance(t, new object[] { new object[0] }));
            FieldInfo elements = t.GetField("elements");
            if (elements != null)
            {
                Type e = elements.FieldType.GetElementType();
                // Lists get two elements up to depth 3 and none at depth 4.
                Array a = Array.CreateInstance(e, depth < 4 ? 2 : 0);
                for (int i = 0; i < a.Length; i++) a.SetValue(Sample(e, depth + 1, ref seed), i);
                elements.SetValue(value, a);
            }
            else if (value is Asn1Choice choice)
            {
                // The alternatives come from a non-public property; the last one is set with its
                // 1-based ID, which equals the number of alternatives.
                var options = (Type[])t.GetProperty("Alternatives", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(value);
                Asn1Type option = Sample(options[options.Length - 1], depth + 1, ref seed);
                // If the option cannot be built at this depth, the whole choice is left absent.
                if (option == null) return null;
                choice.SetElement(options.Length, option);
            }
            else
            {
                // A sequence gets a sampled value in each public field of an ASN.1 type.
                foreach (FieldInfo f in t.GetFields(BindingFlags.Public | BindingFlags.Instance).Where(f => typeof(Asn1Type).IsAssignableFrom(f.FieldType)))
                    f.SetValue(value, Sample(f.FieldType, depth + 1, ref seed));
            }
            return value;
        }

        private static string Dump(Asn1Type value)
        {
            var w = new StringWriter();
            // The printed form lists every component with its value, so equal text means equal
            // content.
            value.Print(w, "value", 0);
            return w.ToString();
        }

        private static T RoundTrip<T>(T value) where T : Asn1Type
        {
            var buffer = new Asn1BerEncodeBuffer();
            value.Encode(buffer, true);
            // The decoded message is created the same way Sample creates it.
            var decoded = (T)(value.GetType().GetConstructor(Type.EmptyTypes) != null ? Activator.CreateInstance(value.GetType()) : Activator.CreateInstance(value.GetType(), new object[] { new object[0] }));
            var input = new Asn1BerDecodeBuffer(buffer.MsgCopy);
            decoded.Decode(input);
            // Zero bytes left means the decoder consumed the whole encoding.
            Assert.Equal(0, input.Available);
            return decoded;
        }

        /// <summary>The messages the client sends and those it receives: arguments, results and errors.</summary>
        public static IEnumerable<Type> ProtocolMessages()
        {
            Type rose = typeof(ENetROSEInterfaceROSE);
            // Parameter types of methods named Invoke_asn and Event_asn are joined with the second
            // parameter type of each event's handler, and Distinct removes repeated types.
            return rose.GetMethods().Where(m => m.Name.StartsWith("Invoke_asn") || m.Name.StartsWith("Event_asn"))
                .SelectMany(m => m.GetParameters().Select(p => p.ParameterType).Where(p => typeof(Asn1Type).IsAssignableFrom(p)))
                .Concat(rose.GetEvents().Select(e => e.EventHandlerType.GetMethod("Invoke").GetParameters()[1].ParameterType))
                .Distinct();
        }

        [Fact]
        public void EveryProtocolMessageRoundTripsThroughBer()
        {
            var failed = new List<string>();
            int count = 0;
            foreach (Type t in ProtocolMessages())
            {
                count++;
                int seed = 0;
                Asn1Type message = Sample(t, 0, ref seed);
                try
                {
                    // Exceptions are recorded per type, so one run reports every failing message.
                    if (Dump(RoundTrip(message)) != Dump(message)) failed.Add(t.Name + ": differs");
                }
                catch (Exception ex)
                {
                    failed.Add(t.Name + ": " + ex.Message);
                }
            }
            // The count guard keeps the test from passing with an empty failure list when
            // reflection finds no messages.
            Assert.True(count > 200, "messages found: " + count);
            Assert.Empty(failed);
        }

        [Fact]
        public void AbsentComponentsStayAbsentAndLaterOnesAreSkipped()
        {
            // Built from plain values, the way LineController builds it; the second number is left out.
            var makeCall = new AsnCtiMakeCallArgument("201", null, 1L);
            var decoded = RoundTrip(makeCall);
            Assert.Equal("201", decoded.u8sFromLinePhoneNumber.mValue);
            Assert.Null(decoded.u8sToPhoneNumber);
            Assert.Equal(1, decoded.iFormatNumber.mValue);

            // A message of a later protocol version, with a component this one does not know.
            var buffer = new Asn1BerEncodeBuffer();
            // The decoder for the contact ID reads the first component of this longer message and
            // skips the rest, so the name survives.
            new AsnAuthenticationSimple("anna", "secret").Encode(buffer, true);
            var contactId = new AsnContactID();
            contactId.Decode(new Asn1BerDecodeBuffer(buffer.MsgCopy));
            Assert.Equal("anna", contactId.u8sContactID.mValue);
        }

        [Fact]
        public void ChoiceKeepsTheOptionSet()
        {
            var authentication = new AsnAuthenticationChoice();
            authentication.Set_simplecrypt(new AsnAuthenticationSimpleCrypt("anna", "crypted"));
            var decoded = RoundTrip(new AsnLogonArgument(1, "1.0", 1, "pc", authentication));

            // The simplecrypt option decodes with choice ID 2 and keeps its encrypted password.
            Assert.Equal(2, decoded.authentication.ChoiceID);
            var simpleCrypt = Assert.IsType<AsnAuthenticationSimpleCrypt>(decoded.authentication.GetElement());
            Assert.Equal("crypted", simpleCrypt.u8sPasswordCrypted.mValue);
            // Encoding a choice with no option set throws.
            Assert.Throws<Asn1InvalidChoiceOptionException>(() => new AsnAuthenticationChoice().Encode(new Asn1BerEncodeBuffer(), true));
        }
    }
}
