using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using Com.Garlabex.Asn1.Runtime;

namespace ENetASNLibV4
{
    /// <summary>
    /// The BER codec shared by all message classes of this library. A SEQUENCE writes its public
    /// fields in declaration order, each under the context tag [n] of its position (explicit, so
    /// the value keeps its own tag); null fields are left out as absent optionals. A SEQUENCE OF
    /// writes its elements one after the other; a CHOICE writes its element under the context tag
    /// [choiceID].
    /// </summary>
    internal static class AsnCodec
    {
        private static readonly Dictionary<Type, FieldInfo[]> s_Fields = new Dictionary<Type, FieldInfo[]>();

        /// <summary>The public instance fields of a message class, in declaration order.</summary>
        internal static FieldInfo[] Fields(Type t)
        {
            lock (s_Fields)
            {
                FieldInfo[] f;
                if (!s_Fields.TryGetValue(t, out f))
                {
                    f = t.GetFields(BindingFlags.Public | BindingFlags.Instance)
                         .Where(x => typeof(Asn1Type).IsAssignableFrom(x.FieldType))
                         .OrderBy(x => x.MetadataToken).ToArray();
                    s_Fields[t] = f;
                }
                return f;
            }
        }

        /// <summary>A new, empty value of an ASN.1 type, for decoding into.</summary>
        internal static Asn1Type Create(Type t)
        {
            ConstructorInfo c = t.GetConstructor(Type.EmptyTypes);
            if (c != null)
                return (Asn1Type)c.Invoke(null);
            return (Asn1Type)Activator.CreateInstance(t, new object[] { new object[0] });
        }

        /// <summary>
        /// Turns a constructor argument into the field's ASN.1 type: ASN.1 values are taken as
        /// they are, plain values (string, integer, bool, double, byte[], enum) are wrapped.
        /// </summary>
        internal static object Convert(object v, Type t)
        {
            if (v == null || t.IsInstanceOfType(v))
                return v;
            if (v is Enum)
                v = System.Convert.ToInt64(v);
            if (typeof(Asn1Enumerated).IsAssignableFrom(t))
                v = System.Convert.ToInt32(v);
            else if (typeof(Asn1Integer).IsAssignableFrom(t))
                v = System.Convert.ToInt64(v);
            else if (typeof(Asn1Real).IsAssignableFrom(t))
                v = System.Convert.ToDouble(v);
            return Activator.CreateInstance(t, v);
        }

        internal static void Fill(object target, object[] args)
        {
            if (args == null)
                args = new object[] { null };
            FieldInfo[] f = Fields(target.GetType());
            if (args.Length > f.Length)
                throw new ArgumentException(target.GetType().Name + ": too many values");
            for (int i = 0; i < args.Length; i++)
                f[i].SetValue(target, Convert(args[i], f[i].FieldType));
        }

        /// <summary>Writes value under the context tag [id]; returns the bytes written.</summary>
        internal static int EncodeTagged(Asn1BerEncodeBuffer buffer, int id, Asn1Type value)
        {
            int len = value.Encode(buffer, true);
            return len + buffer.EncodeTagAndLength(Asn1Tag.CTXT, Asn1Tag.CONS, id, len);
        }

        internal static void PrintValue(TextWriter outs, string name, object value, int level)
        {
            Asn1Type t = value as Asn1Type;
            if (t != null)
                t.Print(outs, name, level);
        }
    }

    /// <summary>A SEQUENCE message: its public Asn1Type fields are its components.</summary>
    [Serializable]
    public abstract class AsnSeq : Asn1Type
    {
        /// <summary>Sets the fields in declaration order from the values given.</summary>
        protected AsnSeq(object[] values)
        {
            if (values == null || values.Length > 0)
                AsnCodec.Fill(this, values);
        }

        public override int Encode(Asn1BerEncodeBuffer buffer, bool explicitTagging)
        {
            FieldInfo[] f = AsnCodec.Fields(GetType());
            int len = 0;
            for (int i = f.Length - 1; i >= 0; i--)
            {
                Asn1Type v = (Asn1Type)f[i].GetValue(this);
                if (v != null)
                    len += AsnCodec.EncodeTagged(buffer, i, v);
            }
            return explicitTagging ? len + buffer.EncodeTagAndLength(Asn1Tag.SEQUENCE, len) : len;
        }

        public override void Decode(Asn1BerDecodeBuffer buffer, bool explicitTagging, int implicitLength)
        {
            int len = explicitTagging ? MatchTag(buffer, Asn1Tag.SEQUENCE) : implicitLength;
            Asn1BerDecodeContext context = new Asn1BerDecodeContext(buffer, len);
            IntHolder elemLen = new IntHolder();
            FieldInfo[] f = AsnCodec.Fields(GetType());
            for (int i = 0; i < f.Length; i++)
            {
                Asn1Type v = null;
                if (context.MatchElemTag(Asn1Tag.CTXT, Asn1Tag.CONS, i, elemLen, true))
                {
                    v = AsnCodec.Create(f[i].FieldType);
                    v.Decode(buffer, true, 0);
                }
                f[i].SetValue(this, v);
            }
            // Components of a later protocol version are skipped.
            while (!context.Expired())
                buffer.ReadElement();
            if (explicitTagging && len == Asn1BerDecodeBuffer.INDEFLEN)
                MatchTag(buffer, Asn1Tag.EOC);
        }

        public override void Print(TextWriter outs, string varName, int level)
        {
            Indent(outs, level);
            outs.WriteLine(varName + " {");
            foreach (FieldInfo f in AsnCodec.Fields(GetType()))
                AsnCodec.PrintValue(outs, f.Name, f.GetValue(this), level + 1);
            Indent(outs, level);
            outs.WriteLine("}");
        }
    }

    /// <summary>
    /// A SEQUENCE OF T. Built from nothing, from a count (elements then holds that many empty
    /// slots) or from an array of T.
    /// </summary>
    [Serializable]
    public abstract class AsnList<T> : Asn1Type where T : Asn1Type
    {
        public T[] elements;

        protected AsnList(object[] values)
        {
            if (values is T[])
                elements = (T[])values;
            else if (values != null && values.Length == 1 && values[0] is int)
                elements = new T[(int)values[0]];
            else if (values != null && values.Length == 1 && values[0] is T[])
                elements = (T[])values[0];
            else if (values == null || values.Length == 0 || (values.Length == 1 && values[0] == null))
                elements = new T[0];
            else
                elements = values.Cast<T>().ToArray();
        }

        public override int Encode(Asn1BerEncodeBuffer buffer, bool explicitTagging)
        {
            int len = 0;
            T[] e = elements ?? new T[0];
            for (int i = e.Length - 1; i >= 0; i--)
                len += e[i].Encode(buffer, true);
            return explicitTagging ? len + buffer.EncodeTagAndLength(Asn1Tag.SEQUENCE, len) : len;
        }

        public override void Decode(Asn1BerDecodeBuffer buffer, bool explicitTagging, int implicitLength)
        {
            int len = explicitTagging ? MatchTag(buffer, Asn1Tag.SEQUENCE) : implicitLength;
            Asn1BerDecodeContext context = new Asn1BerDecodeContext(buffer, len);
            List<T> list = new List<T>();
            while (!context.Expired())
            {
                T v = (T)AsnCodec.Create(typeof(T));
                v.Decode(buffer, true, 0);
                list.Add(v);
            }
            elements = list.ToArray();
            if (explicitTagging && len == Asn1BerDecodeBuffer.INDEFLEN)
                MatchTag(buffer, Asn1Tag.EOC);
        }

        public override void Print(TextWriter outs, string varName, int level)
        {
            Indent(outs, level);
            outs.WriteLine(varName + " {");
            if (elements != null)
                for (int i = 0; i < elements.Length; i++)
                    AsnCodec.PrintValue(outs, "[" + i + "]", elements[i], level + 1);
            Indent(outs, level);
            outs.WriteLine("}");
        }
    }

    /// <summary>
    /// A CHOICE whose options (numbered from 1) are the types in Alternatives.
    /// </summary>
    [Serializable]
    public abstract class AsnChoiceBase : Asn1Choice
    {
        protected abstract Type[] Alternatives { get; }

        protected AsnChoiceBase() { }

        protected AsnChoiceBase(byte choiceId, Asn1Type element)
        {
            SetElement(choiceId, element);
        }

        public override string ElemName
        {
            get { return choiceID > 0 && choiceID <= Alternatives.Length ? Alternatives[choiceID - 1].Name : "UNDEFINED"; }
        }

        public override int Encode(Asn1BerEncodeBuffer buffer, bool explicitTagging)
        {
            if (element == null || choiceID < 1 || choiceID > Alternatives.Length)
                throw new Asn1InvalidChoiceOptionException();
            return AsnCodec.EncodeTagged(buffer, choiceID, element);
        }

        public override void Decode(Asn1BerDecodeBuffer buffer, bool explicitTagging, int implicitLength)
        {
            Asn1Tag tag = new Asn1Tag();
            buffer.DecodeTagAndLength(tag);
            int id = tag.mIDCode;
            if (tag.mClass != Asn1Tag.CTXT || id < 1 || id > Alternatives.Length)
                throw new Asn1InvalidChoiceOptionException(buffer, tag);
            Asn1Type v = AsnCodec.Create(Alternatives[id - 1]);
            v.Decode(buffer, true, 0);
            SetElement(id, v);
        }
    }

    /// <summary>A BIT STRING of flags, carried as the octets of its bits (first bit = 0x80).</summary>
    [Serializable]
    public abstract class AsnBits : Asn1OctetString
    {
        protected AsnBits() { }

        protected AsnBits(BitArray bits)
        {
            mValue = new byte[(bits.Length + 7) / 8];
            for (int i = 0; i < bits.Length; i++)
                if (bits[i])
                    mValue[i / 8] |= (byte)(0x80 >> (i % 8));
        }

        public bool Get(int bit)
        {
            return mValue != null && bit / 8 < mValue.Length && (mValue[bit / 8] & (0x80 >> (bit % 8))) != 0;
        }
    }
}
