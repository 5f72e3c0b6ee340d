using System;
using UCServerConnector.Model;

namespace UCServerConnector.EventingArgs
{
    /// <summary>
    /// Defines my Contact Values to provide if any changes occur
    /// </summary>
    public class MyContactChangeArgs : EventArgs
    {
        private MyContactChangeEventType m_EventType;
        private object m_oldValue;
        private object m_newValue;
        private OptionalParameters m_oldParamValues;
        private OptionalParameters m_newParamValues;

        /// <summary>
        /// Both parameter sets default to fresh empty instances here, so the stored old and new
        /// parameter fields are never null through this overload.
        /// </summary>
        internal MyContactChangeArgs(MyContactChangeEventType eventType, object oldValue, object newValue) : this(eventType, oldValue, newValue, new OptionalParameters(), new OptionalParameters())
        {
        }

        /// <summary>
        /// The parameter objects are stored as passed; nothing is copied, so a caller changing them
        /// afterwards changes what this event holds.
        /// </summary>
        internal MyContactChangeArgs(MyContactChangeEventType eventType, object oldValue, object newValue,
                                     OptionalParameters oldParamValues, OptionalParameters newParamValues)
        {
            m_EventType = eventType;
            m_oldValue = oldValue;
            m_newValue = newValue;
            m_oldParamValues = oldParamValues;
            m_newParamValues = newParamValues;
        }

        /// <summary>
        /// Type of Event
        /// </summary>
        public MyContactChangeEventType EventType
        {
            get { return m_EventType; }
        }

        /// <summary>
        /// Old Value
        /// </summary>
        public object oldValue
        {
            get { return m_oldValue; }
        }

        /// <summary>
        /// New Value
        /// </summary>
        public object newValue
        {
            get { return m_newValue; }
        }

        /// <summary>
        /// Overwritten ToString method
        /// Kind of debug function
        /// </summary>
        /// <returns></returns>
        public override String ToString()
        {
            // Only the event type is printed; old and new values are left out because they are
            // untyped objects.
            return String.Format("EventType:{0}", EventType);
        }
    }
}
