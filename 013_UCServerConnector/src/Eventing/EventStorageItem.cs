using System;

namespace UCServerConnector.Eventing
{
    /// <summary>
    /// EventStorageItem for each event in the queue
    /// </summary>
    public class EventStorageItem
    {
        private System.DateTime m_dateEventTime;
        private System.EventArgs m_EventArgument;
        private object m_EventObject;
        private E_UCEVENTSTORE_ARG_TYPE m_eventArgType;
        private Guid m_Id;

        #region Properties

        /// <summary>
        /// Gets recieved time
        /// </summary>
        public DateTime dateEventTime
        {
            get { return m_dateEventTime; }
            private set { m_dateEventTime = value; }
        }

        /// <summary>
        /// Gets EventArgument
        /// </summary>
        public EventArgs EventArgument
        {
            get { return m_EventArgument; }
            private set { m_EventArgument = value; }
        }

        /// <summary>
        /// Gets EventObject
        /// </summary>
        public object EventObject
        {
            get { return m_EventObject; }
            private set { m_EventObject = value; }
        }

        /// <summary>
        /// Gets EventTyp
        /// </summary>
        public E_UCEVENTSTORE_ARG_TYPE EventArgType
        {
            get { return m_eventArgType; }
            private set { m_eventArgType = value; }
        }

        /// <summary>
        /// Gets Id of Event
        /// </summary>
        public Guid Id
        {
            get { return m_Id; }
            private set { m_Id = value; }
        }
        #endregion

        /// <summary>
        /// Initializes a new instance of the StorageItem class
        /// </summary>
        /// <param name="EventObjectIN">EventObjectParam</param>
        /// <param name="EventArgumentIN">EventArgument</param>
        /// <param name="typeIN">Type of event</param>
        internal EventStorageItem(object EventObjectIN, System.EventArgs EventArgumentIN, E_UCEVENTSTORE_ARG_TYPE typeIN)
        {
            // Time is stored in UTC; the Z in the formatted output relies on this.
            dateEventTime = System.DateTime.UtcNow;
            // Each item gets a new random Id, so two items with equal content still differ.
            Id = System.Guid.NewGuid();
            this.EventArgType = typeIN;
            this.EventArgument = EventArgumentIN;
            this.EventObject = EventObjectIN;
        }

        /// <summary>
        /// ToString
        /// </summary>
        /// <returns>StorageItem as string</returns>
        public override string ToString()
        {
            return String.Format("evId={0}, evTyp={1}, evArg={2}, evTs={3}",
                this.Id, this.EventArgType.ToString(), this.EventArgument, dateEventTime.ToString("yyyy/MM/ddTHH:mm:ss.ffffZ"));
        }          
    }
}
