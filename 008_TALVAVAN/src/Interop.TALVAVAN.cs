/*
 * Adapts incoming calls on two event interfaces to .NET delegates. Each sealed class implements
 * one interface, and every interface method checks whether its matching public delegate field is
 * set and, if so, invokes it with the same argument, so a call with no handler attached does
 * nothing. Handlers are assigned directly to the public fields, and each class also holds a public
 * int cookie field. The attributes mark each class hidden in the type library and give it no
 * generated class interface, so it is reached only through the interface it implements.
 */
using System.Runtime.InteropServices;

namespace TALVAVAN
{
    [System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FHidden)]
    public sealed class IApplicationEvents_SinkHelper : IApplicationEvents
    {

        /// IApplicationEvents_OnQuitEventHandler
        public IApplicationEvents_OnQuitEventHandler m_OnQuitDelegate;

        /// IApplicationEvents_OnServerStatusEventHandler
        public IApplicationEvents_OnServerStatusEventHandler m_OnServerStatusDelegate;

        /// IApplicationEvents_OnVisibleEventHandler
        public IApplicationEvents_OnVisibleEventHandler m_OnVisibleDelegate;

        /// IApplicationEvents_OnNewLanguageSetEventHandler
        public IApplicationEvents_OnNewLanguageSetEventHandler m_OnNewLanguageSetDelegate;

        /// int
        public int m_dwCookie;

        public void OnQuit()
        {
            // The null test matters, because invoking an unset delegate field would throw a
            // NullReferenceException back to whoever called OnQuit.
            if ((this.m_OnQuitDelegate != null))
            {
                this.m_OnQuitDelegate();
            }
        }

        public void OnServerStatus(ServerStatus a)
        {
            if ((this.m_OnServerStatusDelegate != null))
            {
                // The ServerStatus argument is passed on to the handler unchanged.
                this.m_OnServerStatusDelegate(a);
            }
        }

        public void OnVisible(VisibleStatus a)
        {
            if ((this.m_OnVisibleDelegate != null))
            {
                this.m_OnVisibleDelegate(a);
            }
        }

        public void OnNewLanguageSet(Language a)
        {
            if ((this.m_OnNewLanguageSetDelegate != null))
            {
                this.m_OnNewLanguageSetDelegate(a);
            }
        }

        /// <summary>
        /// The constructor is internal, so only code in this assembly can create instances; every
        /// field starts at zero or null, so no handler runs until one is assigned.
        /// </summary>
        internal IApplicationEvents_SinkHelper()
        {
            this.m_dwCookie = 0;
            this.m_OnQuitDelegate = null;
            this.m_OnServerStatusDelegate = null;
            this.m_OnVisibleDelegate = null;
            this.m_OnNewLanguageSetDelegate = null;
        }
    }

    [System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FHidden)]
    public sealed class INiceRecorderEvents_SinkHelper : INiceRecorderEvents
    {

        /// INiceRecorderEvents_OnNiceStartRecordPossibleEventHandler
        public INiceRecorderEvents_OnNiceStartRecordPossibleEventHandler m_OnNiceStartRecordPossibleDelegate;

        /// INiceRecorderEvents_OnNiceStopRecordPossibleEventHandler
        public INiceRecorderEvents_OnNiceStopRecordPossibleEventHandler m_OnNiceStopRecordPossibleDelegate;

        /// int
        public int m_dwCookie;

        public void OnNiceStartRecordPossible(int a)
        {
            // Both recorder events carry a single int, which is passed on unchanged; each delegate
            // is checked on its own, so one can be wired without the other.
            if ((this.m_OnNiceStartRecordPossibleDelegate != null))
            {
                this.m_OnNiceStartRecordPossibleDelegate(a);
            }
        }

        public void OnNiceStopRecordPossible(int a)
        {
            if ((this.m_OnNiceStopRecordPossibleDelegate != null))
            {
                this.m_OnNiceStopRecordPossibleDelegate(a);
            }
        }

        internal INiceRecorderEvents_SinkHelper()
        {
            this.m_dwCookie = 0;
            this.m_OnNiceStartRecordPossibleDelegate = null;
            this.m_OnNiceStopRecordPossibleDelegate = null;
        }
    }
}
