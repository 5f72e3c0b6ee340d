using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Xml.Linq;
using System.Globalization;
using System.ComponentModel;

namespace Jallavik.Shared.Common
{
    /// <summary>
    /// Enthält die typischen JALLAVIK Extension Methods
    /// </summary>
    public static class JALLAVIKCommonExtensionMethods
    {
        /// <summary>
        /// Generates a deep copy of the IList
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="listToClone"></param>
        /// <returns></returns>
        public static IList<T> DeepCopy<T>(this IList<T> listToClone) where T : ICloneable
        {
            // The cast requires the list to implement the non-generic ICollection; List<T> and
            // arrays do. Holding SyncRoot keeps other code that locks the same root from changing
            // the list while it is copied.
            lock (((System.Collections.ICollection)listToClone).SyncRoot)     //not cloning while underlying structure is changing is required
            {
                // Each element is copied with its own Clone, so how deep the copy goes depends on
                // T. The result is always a new List<T>.
                return listToClone.Select(item => (T)item.Clone()).ToList();
            }
        }

        /// <summary>
        /// convert stream/filestream to byte array
        /// </summary>
        /// <param name="stream"></param>
        /// <returns></returns>
        public static byte[] ToByteArray(this Stream stream)
        {
            // Holds the caller's position (not a length) so that seekable streams end up where
            // they started.
            Int64 length = 0;

            // Save the current position and reset it (makes the stream be in same state as before)
            if (stream.CanSeek)
            {
                length = stream.Position;
                stream.Position = 0;
            }

            try
            {
                var readBuffer = new byte[4096];
                int totalBytesRead = 0;
                int bytesRead;

                // Reads into the free tail of the buffer until Read returns 0. For non-seekable
                // streams, reading starts at the current position.
                while ((bytesRead =
                    stream.Read(readBuffer, totalBytesRead, readBuffer.Length - totalBytesRead)) > 0)
                {
                    totalBytesRead += bytesRead;
                    if (totalBytesRead == readBuffer.Length)
                    {
                        // A full buffer does not prove the end was reached. Reading one extra byte
                        // tells a real end from more data, and that byte is kept.
                        int nextByte = stream.ReadByte();
                        if (nextByte != -1)
                        {
                            // Doubles capacity (4096, 8192, 16384, ...) and stores the probe byte
                            // right after the bytes already read.
                            var temp = new byte[readBuffer.Length * 2];
                            Buffer.BlockCopy(readBuffer, 0, temp, 0, readBuffer.Length);
                            Buffer.SetByte(temp, totalBytesRead, (byte)nextByte);
                            readBuffer = temp;
                            totalBytesRead++;
                        }
                    }
                }

                var buffer = readBuffer;
                // Trims to the exact length read. An empty stream gives a zero-length array.
                if (readBuffer.Length != totalBytesRead)
                {
                    buffer = new byte[totalBytesRead];
                    Buffer.BlockCopy(readBuffer, 0, buffer, 0, totalBytesRead);
                }
                return buffer;
            }
            finally
            {
                // Runs on success and on exception, so a seekable stream always gets its original
                // position back.
                if (stream.CanSeek)
                {
                    stream.Position = length;
                }
            }
        }

        /// <summary>
        /// convert byte array to XML-Document
        /// </summary>
        /// <param name="bytes">Byte array with XML-Data</param>
        /// <returns>XML-Document or null if an error occurred</returns>
        public static XDocument ToXDocument(this byte[] bytes)
        {
            XDocument doc = null;
            try
            {
                // Null, empty or unparsable input all give null instead of throwing.
                if (bytes != null && bytes.Length > 0)
                {
                    MemoryStream ms = new System.IO.MemoryStream(bytes);
                    doc = XDocument.Load(ms);
                }
            }
            catch (Exception)
            {
                doc = null;
            }
            return doc;
        }

        /// <summary>
        /// convert self (XML-Document) to byte array with encoding. Default is UTF8
        /// </summary>
        /// <param name="xDocument"></param>
        /// <param name="encoding">Default is UTF8</param>
        /// <returns></returns>
        public static byte[] ToByteArray(this XDocument xDocument, Encoding encoding = null)
        {
            byte[] byteArray = null;
            try
            {
                if (encoding == null)
                    encoding = Encoding.UTF8;

                // A null document gives null. No encoding preamble (BOM) is written, and the XML
                // declaration is not part of ToString output.
                if (xDocument != null)
                    byteArray = encoding.GetBytes(xDocument.ToString());
            }
            catch (Exception)
            {
                byteArray = null;
            }
            return byteArray;
        }
        /// <summary>
        /// returns true if parameter = 1, everything else is treated as false
        /// </summary>
        /// <param name="value"></param>
        /// <returns></returns>
        public static bool ToBoolean(this long value)
        {
            // Only exactly 1 is true; other non-zero values such as 2 or -1 are false.
            if (value == 1)
                return true;
            return false;
        }

        /// <summary>
        /// true: true,yes,ja,1
        /// false:everything else
        /// </summary>
        /// <param name="value"></param>
        /// <returns></returns>
        public static bool ToBoolean(this string value)
        {
            if (value == null)
                return false;
            // The comparison ignores case and outer whitespace, so " YES " and "Ja" are true.
            // Every other value, including "false", is false.
            string temp = value.ToLower().Trim();
            switch (temp)
            {
                case "true":
                case "yes":
                case "ja":
                case "1":
                    return true;
                default:
                    return false;
            }
        }

        /// <summary>
        /// "true" für 1 ansonsten "false"
        /// </summary>
        /// <param name="value"></param>
        /// <returns></returns>
        public static string ToBooleanString(this long value)
        {
            if (value == 1)
                return "true";
            return "false";
        }

        /// <summary>
        /// "true" für true ansonsten "false"
        /// </summary>
        /// <param name="value"></param>
        /// <returns></returns>
        public static string ToBooleanString(this bool value)
        {
            if (value == true)
                return "true";
            return "false";
        }

        /// <summary>
        /// Erzeugt einen nach ISO 8601 Formatierten Zeitsstring nach beschreibung ist laut ISO die Ziffer T nötig soll aber in Deutschland offiziell nicht verwendet werden
        /// yyyy/MM/ddTHH:mm:ss
        /// </summary>
        /// <param name="dateTime"></param>
        /// <param name="setNullIfMinValue">falls true wird ein "" bzw NUll zurückgegeben wenn das MinValue vorliegt</param>
        /// <returns>ein String oder NUll nach ISO 8601:2000 Standard</returns>
        public static string ToISO8601DateTimeString(this DateTime dateTime, bool setNullIfMinValue = false)
        {
            // In a custom format string, "/" and ":" are replaced by the format's separators. With
            // the "-" set below, the result looks like 2016-05-13T11:21:20.
            return ToJallavikString(dateTime, "yyyy/MM/ddTHH:mm:ss", setNullIfMinValue);
        }

        /// <summary>
        /// Erzeugt einen nach ISO 8601 Formatierten Zeitsstring nach beschreibung ist laut ISO die Ziffer T nötig soll aber in Deutschland offiziell nicht verwendet werden
        /// yyyy/MM/ddTHH:mm:ss.ffffZ
        /// </summary>
        /// <param name="dateTime"></param>
        /// <param name="setNullIfMinValue">optional falls true wird ein "" bzw NUll zurückgegeben wenn das MinValue vorliegt</param>
        /// <returns>ein String oder NUll nach ISO 8601:2000 Standard</returns>
        public static string ToISO8601DateTimeMsString(this DateTime dateTime, bool setNullIfMinValue = false)
        {
            // Gives four fractional digits; the trailing Z is literal text, and dateTime is not
            // converted to UTC.
            return ToJallavikString(dateTime, "yyyy/MM/ddTHH:mm:ss.ffffZ", setNullIfMinValue);
        }

        /// <summary>
        /// ToJallavikString
        /// </summary>
        /// <param name="dateTime"></param>
        /// <param name="formatter"></param>
        /// <param name="setNullIfMinValue">optional</param>
        /// <returns></returns>
        public static string ToJallavikString(this DateTime dateTime, string formatter, bool setNullIfMinValue)
        {
            // MinValue stands for "no date": it gives null when setNullIfMinValue is set,
            // otherwise an empty string.
            if (dateTime == DateTime.MinValue)
            {
                if (setNullIfMinValue)
                {
                    return null;
                }
                return String.Empty;
            }
            // A new culture object is created on every call so the separators can be changed
            // without affecting any shared culture instance.
            CultureInfo ci = CultureInfo.CreateSpecificCulture("de-DE");
            DateTimeFormatInfo formatInfo = ci.DateTimeFormat;
            formatInfo.DateSeparator = "-";
            formatInfo.TimeSeparator = ":";
            //2016-05-13T11:21:20
            string tempString = dateTime.ToString(formatter, formatInfo);

            return tempString;
        }

        /// <summary>
        /// Gibt Wahr zurück falls das Datum zu gültig ist bzw wenn die beiden Daten größer oder gleich sind, bzw wenn
        /// der Endzeitpunkt auf DateTime.MinValue gesetzt ist (Wert DateTime.MinValue => Endlos)
        /// </summary>
        /// <param name="from">Der Startzeitpunkt</param>
        /// <param name="to">Der Endzeitpunkt</param>
        /// <returns></returns>
        public static bool IsValidTimePeriod(this DateTime from, DateTime to)
        {
            // A MinValue end means open-ended, so any start is valid. Otherwise equal start and
            // end also count as valid.
            if (to.Equals(DateTime.MinValue)) return true;

            return from <= to;
        }

        /// <summary>
        /// entfernt alle Eventhandlerzuweisungen zum übergebenen Objekt
        /// </summary>
        /// <typeparam name="T">Typ der abzukoppelnden Events</typeparam>
        /// <param name="obj">Das zu entkoppelnde Objekt</param>
        public static void RemoveAllEventHandlers<T>(this T obj) where T : class
        {
            if (obj == null)
            {
                return;
            }

            // An empty name means "all events" in RemoveEventHandler.
            obj.RemoveEventHandler("");
        }

        /// <summary>
        /// entfernt alle bzw ein einzelner Eventhandlerzuweisung zum übergebenen Objekt
        /// </summary>
        /// <typeparam name="T">Typ der abzukoppelnden Events</typeparam>
        /// <param name="obj">Das zu entkoppelnde Objekt</param>
        /// <param name="eventName">der Event der entkoppelt werden soll, dem String-leer oder not set, werden alle anknüpfungspunkte gelöscht</param>
        public static void RemoveEventHandler<T>(this T obj, string eventName) where T : class
        {
            if (obj == null)
            {
                return;
            }
            Type type = obj.GetType();

            List<FieldInfo> eventFields = new List<FieldInfo>();

            BindingFlags bFlags = BindingFlags.IgnoreCase | BindingFlags.Instance |
                                  BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic;
            // Only events whose backing field has the same name as the event, such as field-like
            // events, are found. Events stored elsewhere get no FieldInfo and are skipped.
            foreach (EventInfo evInfo in type.GetEvents(bFlags))
            {
                Type eventType = evInfo.DeclaringType;

                if (eventType == null)
                {
                    continue;
                }
                // The field is looked up on the declaring type, because private fields of base
                // classes are not visible through the runtime type.
                FieldInfo fieldInfo = eventType.GetField(evInfo.Name, bFlags);

                if (fieldInfo != null)
                {
                    eventFields.Add(fieldInfo);
                }
            }

            //
            // http://stackoverflow.com/questions/91778/how-to-remove-all-event-handlers-from-an-event
            //
            MethodInfo getMethod = type.GetMethod("get_Events", bFlags);

            EventHandlerList eHandlerList = null;
            if (getMethod != null)
            {
                eHandlerList = (EventHandlerList)getMethod.Invoke(obj, new object[] { });
            }

            foreach (FieldInfo fieldInfo in eventFields)
            {
                // The event name must match exactly here, even though the binding flags ignore
                // case.
                if (String.IsNullOrWhiteSpace(eventName) || fieldInfo.Name.Equals(eventName))
                {

                    EventInfo evInfo = type.GetEvent(fieldInfo.Name, bFlags);

                    if (evInfo != null)
                    {
                        object obField = fieldInfo.GetValue(obj);
                        Delegate eventHandler = null;

                        // A static field is treated as a key into the EventHandlerList; an
                        // instance field is taken to hold the delegate itself.
                        if (fieldInfo.IsStatic)
                        {
                            if (eHandlerList != null)
                            {
                                eventHandler = eHandlerList[obField];
                            }
                        }
                        else
                        {
                            eventHandler = obField as Delegate;
                        }

                        if (eventHandler != null)
                        {
                            // Each subscriber is removed through the event's own remove accessor,
                            // so any logic in that accessor still runs.
                            Delegate[] dels = eventHandler.GetInvocationList();

                            foreach (Delegate del in dels)
                            {
                                evInfo.RemoveEventHandler(obj, del);
                            }
                        }
                    }
                }
            }
        }
    }
}
