/*
 * Holds a list of keyed optional parameters, taken from or turned back into ASN.1
 * AsnOptionalParameters, and exposes it as an IList<OptionalParam> that forwards every call to the
 * inner elements list. Key lookups come in two kinds: Contains(string), Remove(string) and the
 * string indexer match skey exactly, while GetParam, GetParamValue and the TryGetParamValue
 * overloads lower-case both sides before comparing. Each typed TryGetParamValue overload succeeds
 * only when the value's ChoiceID matches the requested type and its element is non-null. Otherwise
 * the out value stays at its default. Clone copies each parameter through its own Clone.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Com.Garlabex.Asn1.Runtime;

namespace UCServerConnector.Model
{
    /// <summary>
    /// Model pro OptionalParameters. 
    /// Pro svoje pouziti se doucujici tridy implementuji IList.
    /// </summary>
    internal class OptionalParameters : ICloneable, IList<OptionalParam>
    {
        /// <summary>
        /// Initialised inline, so every constructor starts with an empty list. The null checks in
        /// later methods matter only if code in this assembly sets this internal field to null.
        /// </summary>
        internal List<OptionalParam> elements = new List<OptionalParam>();



        /// <summary>
        /// konstruktor bez argumentu
        /// </summary>
        internal OptionalParameters()
        {
        }



        /// <summary>
        /// Konstruktor z ASN.1 instance.
        /// </summary>
        /// <param name="asnOptionalParameters"></param>
        internal OptionalParameters(ENetASNLibV4.AsnOptionalParameters asnOptionalParameters)
        {
            // A null ASN.1 object gives an empty list instead of an error.
            if (asnOptionalParameters != null)
            {
                ENetASNLibV4.AsnOptionalParam[] asnOptionalParams = asnOptionalParameters.elements;

                // Parameters keep the order of the ASN.1 sequence.
                foreach (ENetASNLibV4.AsnOptionalParam asnOptionalParam in asnOptionalParams)
                {
                    OptionalParam optionalParam = new OptionalParam(asnOptionalParam);
                    elements.Add(optionalParam);
                }
            }
        }



        /// <summary>
        /// Vraci ASN1 instanci tridy.
        /// </summary>
        /// <returns></returns>
        internal ENetASNLibV4.AsnOptionalParameters GetAsnObject()
        {
            if (this.elements == null)
            {
                return null;
            }



            // The array is filled in list order, so a round trip through the ASN.1 constructor
            // keeps the order. An empty list gives an AsnOptionalParameters with a zero-length
            // array, not null.
            ENetASNLibV4.AsnOptionalParam[] asnOptionalParams = new ENetASNLibV4.AsnOptionalParam[this.elements.Count];

            for (int i = 0; i < elements.Count; i++)
            {
                asnOptionalParams[i] = elements[i].GetAsnObject();
            }

            return new ENetASNLibV4.AsnOptionalParameters(asnOptionalParams);
        }



        #region ICloneable interface

        /// <summary>
        /// Implementace ICloneable interface.
        /// </summary>
        /// <returns></returns>
        public object Clone()
        {
            OptionalParameters optionalParameters = new OptionalParameters();
            optionalParameters.elements = new List<OptionalParam>();

            int i = 0;
            foreach (OptionalParam param in this.elements)
            {
                // The new list holds what OptionalParam.Clone returns, not the original items.
                optionalParameters.elements.Add((OptionalParam)param.Clone());
                i++;
            }

            return optionalParameters;
        }


        #endregion



        #region IList interface

        /// <summary>
        /// Implementace IList interface
        /// </summary>
        /// <returns></returns>
        public IEnumerator<OptionalParam> GetEnumerator()
        {
            return this.elements.GetEnumerator();
        }


        IEnumerator IEnumerable.GetEnumerator()
        {
            return this.elements.GetEnumerator();
        }


        public void Add(OptionalParam item)
        {
            this.elements.Add(item);
        }


        public void Clear()
        {
            this.elements.Clear();
        }


        /// <summary>
        /// List.Contains compares with OptionalParam's Equals, while the string overload below
        /// compares keys.
        /// </summary>
        public bool Contains(OptionalParam item)
        {
            return this.elements.Contains(item);
        }


        /// <summary>
        /// Exact, case-sensitive match on skey. GetParam and the TryGetParamValue overloads instead
        /// ignore case, so "Foo" is found there but not here when the key is stored as "FOO".
        /// </summary>
        public bool Contains(string key)
        {
            return (elements.Where(e => e.skey == key)).Any();
        }


        public void CopyTo(OptionalParam[] array, int arrayIndex)
        {
            this.elements.CopyTo(array, arrayIndex);
        }


        public bool Remove(OptionalParam item)
        {
            return this.elements.Remove(item);
        }


        /// <summary>
        /// Removes only the first parameter with that key and returns false when there is none, so
        /// further duplicates stay in the list.
        /// </summary>
        public bool Remove(string key)
        {
            if (this.Contains(key))
            {
                OptionalParam param = this.elements.Where(e => e.skey == key).FirstOrDefault();
                if (param != null)
                {
                    return elements.Remove(param);
                }
            }
            return false;
        }

        
        public int Count
        {
            get { return this.elements.Count; }
        }


        /// <summary>
        /// The list is always writable through this interface.
        /// </summary>
        public bool IsReadOnly
        {
            get { return false; }
        }


        public int IndexOf(OptionalParam item)
        {
            return this.elements.IndexOf(item);
        }


        public void Insert(int index, OptionalParam item)
        {
            this.elements.Insert(index, item);
        }


        public void RemoveAt(int index)
        {
            this.elements.RemoveAt(index);
        }


        public OptionalParam this[int index]
        {
            get
            {
                return this.elements[index];
            }
            set
            {
                this.elements[index] = value;
            }
        }


        /// <summary>
        /// The getter throws NullReferenceException when the key is missing, and Single throws
        /// InvalidOperationException when the key occurs more than once. The setter does nothing
        /// when the key is missing. When the key is present it removes the old item and appends
        /// value at the end, so the position changes: with keys A, B, C, setting this["A"] leaves
        /// B, C, then the new item. The setter does not check value's own skey against key.
        /// </summary>
        public OptionalParam this[string key]
        {
            get
            {
                if (Contains(key))
                {
                    return elements.Where(e => e.skey == key).Single();
                }
                else
                {
                    throw new NullReferenceException();
                }
            }
            set
            {
                if (Contains(key))
                {
                    OptionalParam param = elements.Where(e => e.skey == key).Single();
                    Remove(param);
                    Add(value);
                }
            }
        }
        #endregion

        /// <summary>
        /// Uses the exact-key lookup and returns null for a missing key. The cast throws
        /// InvalidCastException when the element is a non-null object that is not a byte[].
        /// </summary>
        public byte[] GetByteArrayParam(string sParamName)
        {
            if (elements == null)
            {
                return null;
            }
            
            if (!this.Contains(sParamName))
            {
                return null;
            }

            byte[] byteArray = (byte[])this[sParamName].GetElement();

            return byteArray;
        }



        public OptionalParam GetParam(string sParamName)
        {
            if (elements == null)
            {
                return null;
            }

            // Both sides are lower-cased with the current culture before comparing. A null
            // sParamName, or any element with a null skey reached during the search, throws
            // NullReferenceException.
            string sSearchKey = sParamName.ToLower();
            OptionalParam param = elements.FirstOrDefault
                (item => item.skey.ToLower().Equals(sSearchKey));

            return param;
        }



        /// <summary>
        /// Returns the value of the first case-insensitive match, or null when there is none.
        /// </summary>
        public OptionalParamValue GetParamValue(string sParamName)
        {
            if (elements == null)
            {
                return null;
            }

            string sSearchKey = sParamName.ToLower();
            OptionalParam param = elements.FirstOrDefault
                (item => item.skey.ToLower().Equals(sSearchKey));

            if (param == null)
            {
                return null;
            }

            return param.value;
        }



        /// <summary>
        /// The out value is set to null first, so every false return leaves it null. Only
        /// STRINGDATA values succeed, and the result is the element's ToString().
        /// </summary>
        public bool TryGetParamValue(string sParamName, out string sParamValue)
        {
            sParamValue = null;

            if (elements == null)
            {
                return false;
            }

            string sSearchKey = sParamName.ToLower();
            OptionalParam param = elements.FirstOrDefault
                (item => item.skey.ToLower().Equals(sSearchKey));
            if (param == null)
            {
                return false;
            }

            bool bResult = false;
            OptionalParamValue value = param.value;
            Object element = value.GetElement();
            if (value.ChoiceID == E_OPTIONALPARAMVALUE_TYPE.STRINGDATA)
            {
                if (element != null)
                {
                    sParamValue = element.ToString();
                    bResult = true;
                }
            }
            else
            {
                bResult = false;
            }

            return bResult;
        }



        /// <summary>
        /// Only INTEGERDATA values succeed. The unboxing cast needs the element to be a boxed long,
        /// and the out value stays 0 on every false return.
        /// </summary>
        public bool TryGetParamValue(string sParamName, out long lParamValue)
        {
            lParamValue = 0;

            if (elements == null)
            {
                return false;
            }

            string sSearchKey = sParamName.ToLower();
            OptionalParam param = elements.FirstOrDefault
                (item => item.skey.ToLower().Equals(sSearchKey));
            if (param == null)
            {
                return false;
            }

            bool bResult = false;
            OptionalParamValue value = param.value;
            Object element = value.GetElement();
            if (value.ChoiceID == E_OPTIONALPARAMVALUE_TYPE.INTEGERDATA)
            {
                if (element != null)
                {
                    lParamValue = (long)element;
                    bResult = true;
                }
            }
            else
            {
                bResult = false;
            }

            return bResult;
        }



        /// <summary>
        /// Reads a flag stored as INTEGERDATA: 1 gives true and 0 gives false, both reported as
        /// success. Any other number, for example 2, returns false with the out value false. A
        /// STRINGDATA value such as "true" is not accepted.
        /// </summary>
        public bool TryGetParamValue(string sParamName, out bool bParamValue)
        {
            bParamValue = false;

            if (elements == null)
            {
                return false;
            }

            string sSearchKey = sParamName.ToLower();
            OptionalParam param = elements.FirstOrDefault
                (item => item.skey.ToLower().Equals(sSearchKey));
            if (param == null)
            {
                return false;
            }

            bool bResult = false;
            OptionalParamValue value = param.value;
            Object element = value.GetElement();
            long lBoolNumVal;
            if (value.ChoiceID == E_OPTIONALPARAMVALUE_TYPE.INTEGERDATA)
            {
                if (element != null)
                {
                    lBoolNumVal = (long)element;
                    switch (lBoolNumVal)
                    { 
                        case 1:
                            bResult = true;
                            bParamValue = true;
                            break;
                        case 0:
                            bResult = true;
                            break;
                        default:
                            bResult = false;
                            break;
                    }

                }
            }
            else
            {
                bResult = false;
            }

            return bResult;
        }



        /// <summary>
        /// Only BINARYDATA values succeed. The cast hands back the element's array itself and does
        /// not copy it.
        /// </summary>
        public bool TryGetParamValue(string sParamName, out byte[] bParamValue)
        {
            bParamValue = null;

            if (elements == null)
            {
                return false;
            }
            
            string sSearchKey = sParamName.ToLower();
            OptionalParam param = elements.FirstOrDefault
                (item => item.skey.ToLower().Equals(sSearchKey));
            if (param == null)
            {
                return false;
            }

            bool bResult = false;
            OptionalParamValue value = param.value;
            Object element = value.GetElement();
            if (value.ChoiceID == E_OPTIONALPARAMVALUE_TYPE.BINARYDATA)
            {
                if (element != null)
                {
                    bResult = true;
                    bParamValue = (byte[])element;
                }
            }
            else
            {
                bResult = false;
            }

            return bResult;
        }
    }
}
