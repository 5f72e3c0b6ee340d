namespace UCServerConnector.Model
{
    using System;
    using System.Collections.Generic;
    using System.Linq;

    /// <summary>A key and its value, as in custom fields and property bags.</summary>
    public class StringPair : ICloneable
    {
        public string sKey;
        public string sValue;

        public StringPair(string sKey, string sValue)
        {
            this.sKey = sKey;
            this.sValue = sValue;
        }

        public object Clone()
        {
            return new StringPair(sKey, sValue);
        }
    }

    /// <summary>A list of key/value pairs; elements is the list itself.</summary>
    public class StringPairList : List<StringPair>, ICloneable
    {
        public List<StringPair> elements
        {
            get { return this; }
        }

        internal ENetASNLibV4.AsnStringPairList GetAsnObject()
        {
            return new ENetASNLibV4.AsnStringPairList(this.Select(p => new ENetASNLibV4.AsnStringPair(p.sKey, p.sValue)).ToArray());
        }

        public object Clone()
        {
            StringPairList ret = new StringPairList();
            ret.AddRange(this.Select(p => (StringPair)p.Clone()));
            return ret;
        }
    }
}
