/*
 * Bridges COM event interfaces to .NET delegates. Each sealed class implements one event
 * interface, and each incoming event method passes its arguments unchanged to a matching public
 * delegate field. When that field is null, the method returns without doing anything, so events
 * can arrive before any handler is attached. All five classes follow this pattern and differ only
 * in the interface and in the number and types of arguments. Each also carries an integer cookie
 * field that starts at 0 and that none of these classes read.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace TALVAVAN
{
	/// <summary>
	/// ClassInterfaceType.None stops COM from generating a class interface, so callers reach this
	/// object only through the event interface it implements. FHidden marks the type as hidden in
	/// the type library.
	/// </summary>
	[ClassInterface(ClassInterfaceType.None)]
	[TypeLibType(TypeLibTypeFlags.FHidden)]
	public sealed class IHistoricEvents_SinkHelper : IHistoricEvents
	{
		/// <summary>
		/// Public so code outside the class can assign or clear it; while it is null, this event is
		/// dropped.
		/// </summary>
		public IHistoricEvents_OnHistoNewItemEventHandler m_OnHistoNewItemDelegate;

		public IHistoricEvents_OnHistoChangeItemEventHandler m_OnHistoChangeItemDelegate;

		public IHistoricEvents_OnHistoDeleteItemEventHandler m_OnHistoDeleteItemDelegate;

		public IHistoricEvents_OnRequestStatusEventHandler m_OnRequestStatusDelegate;

		/// <summary>
		/// Set to 0 in the constructor; no method of this class reads or changes it.
		/// </summary>
		public int m_dwCookie;

		public void OnHistoNewItem([MarshalAs(UnmanagedType.Interface)] [In] HistoricItem a)
		{
			// The field is read once into a local. If another thread sets the public field to null
			// after the check, the call still uses the non-null delegate already read instead of
			// throwing NullReferenceException.
			IHistoricEvents_OnHistoNewItemEventHandler handler = this.m_OnHistoNewItemDelegate;
			if (handler != null)
			{
				handler(a);
			}
		}

		public void OnHistoChangeItem([MarshalAs(UnmanagedType.Interface)] [In] HistoricItem a)
		{
			IHistoricEvents_OnHistoChangeItemEventHandler handler = this.m_OnHistoChangeItemDelegate;
			if (handler != null)
			{
				handler(a);
			}
		}

		/// <summary>
		/// Both integers go to the handler in the order they arrive, with no check on their values.
		/// </summary>
		public void OnHistoDeleteItem(int a, int b)
		{
			IHistoricEvents_OnHistoDeleteItemEventHandler handler = this.m_OnHistoDeleteItemDelegate;
			if (handler != null)
			{
				handler(a, b);
			}
		}

		public void OnRequestStatus(int a, [In] TServerErrorTypes b)
		{
			IHistoricEvents_OnRequestStatusEventHandler handler = this.m_OnRequestStatusDelegate;
			if (handler != null)
			{
				handler(a, b);
			}
		}

		/// <summary>
		/// Internal, so only code in this assembly can create a sink. The explicit zero and null
		/// assignments match the defaults the runtime already gives these fields.
		/// </summary>
		internal IHistoricEvents_SinkHelper()
		{
			this.m_dwCookie = 0;
			this.m_OnHistoNewItemDelegate = null;
			this.m_OnHistoChangeItemDelegate = null;
			this.m_OnHistoDeleteItemDelegate = null;
			this.m_OnRequestStatusDelegate = null;
		}
	}

	/// <summary>
	/// Same forwarding pattern for four events; OnQuit passes no arguments to its handler.
	/// </summary>
	[TypeLibType(TypeLibTypeFlags.FHidden)]
	[ClassInterface(ClassInterfaceType.None)]
	public sealed class ICCAOleServEvents_SinkHelper : ICCAOleServEvents
	{
		public ICCAOleServEvents_OnQuitEventHandler m_OnQuitDelegate;

		public ICCAOleServEvents_OnVisibleEventHandler m_OnVisibleDelegate;

		public ICCAOleServEvents_OnServersStatusEventHandler m_OnServersStatusDelegate;

		public ICCAOleServEvents_OnXDelayEventHandler m_OnXDelayDelegate;

		public int m_dwCookie;

		public void OnQuit()
		{
			ICCAOleServEvents_OnQuitEventHandler handler = this.m_OnQuitDelegate;
			if (handler != null)
			{
				handler();
			}
		}

		public void OnVisible([In] short a)
		{
			ICCAOleServEvents_OnVisibleEventHandler handler = this.m_OnVisibleDelegate;
			if (handler != null)
			{
				handler(a);
			}
		}

		public void OnServersStatus([In] short a)
		{
			ICCAOleServEvents_OnServersStatusEventHandler handler = this.m_OnServersStatusDelegate;
			if (handler != null)
			{
				handler(a);
			}
		}

		public void OnXDelay(int a)
		{
			ICCAOleServEvents_OnXDelayEventHandler handler = this.m_OnXDelayDelegate;
			if (handler != null)
			{
				handler(a);
			}
		}

		internal ICCAOleServEvents_SinkHelper()
		{
			this.m_dwCookie = 0;
			this.m_OnQuitDelegate = null;
			this.m_OnVisibleDelegate = null;
			this.m_OnServersStatusDelegate = null;
			this.m_OnXDelayDelegate = null;
		}
	}

	[ClassInterface(ClassInterfaceType.None)]
	[TypeLibType(TypeLibTypeFlags.FHidden)]
	public sealed class IStatisticsEvents_SinkHelper : IStatisticsEvents
	{
		public IStatisticsEvents_OnPropertyChangesEventHandler m_OnPropertyChangesDelegate;

		public int m_dwCookie;

		/// <summary>
		/// Enum arguments pass through unconverted, so a value outside the declared members reaches
		/// the handler as it is.
		/// </summary>
		public void OnPropertyChanges([In] PCAgentErrorTypes a, [In] AgentLineStateChanges b)
		{
			IStatisticsEvents_OnPropertyChangesEventHandler handler = this.m_OnPropertyChangesDelegate;
			if (handler != null)
			{
				handler(a, b);
			}
		}

		internal IStatisticsEvents_SinkHelper()
		{
			this.m_dwCookie = 0;
			this.m_OnPropertyChangesDelegate = null;
		}
	}

	[ClassInterface(ClassInterfaceType.None)]
	[TypeLibType(TypeLibTypeFlags.FHidden)]
	public sealed class ITeamStatisticsEvents_SinkHelper : ITeamStatisticsEvents
	{
		public ITeamStatisticsEvents_OnPropertyChangesEventHandler m_OnPropertyChangesDelegate;

		public int m_dwCookie;

		public void OnPropertyChanges([In] PCAgentErrorTypes a, [In] ACDTeamStateChanges b)
		{
			ITeamStatisticsEvents_OnPropertyChangesEventHandler handler = this.m_OnPropertyChangesDelegate;
			if (handler != null)
			{
				handler(a, b);
			}
		}

		internal ITeamStatisticsEvents_SinkHelper()
		{
			this.m_dwCookie = 0;
			this.m_OnPropertyChangesDelegate = null;
		}
	}

	[ClassInterface(ClassInterfaceType.None)]
	[TypeLibType(TypeLibTypeFlags.FHidden)]
	public sealed class IAgentStatisticsEvents_SinkHelper : IAgentStatisticsEvents
	{
		public IAgentStatisticsEvents_OnStatisticsEventHandler m_OnStatisticsDelegate;

		public int m_dwCookie;

		/// <summary>
		/// With no handler set, the integer argument is discarded.
		/// </summary>
		public void OnStatistics(int a)
		{
			IAgentStatisticsEvents_OnStatisticsEventHandler handler = this.m_OnStatisticsDelegate;
			if (handler != null)
			{
				handler(a);
			}
		}

		internal IAgentStatisticsEvents_SinkHelper()
		{
			this.m_dwCookie = 0;
			this.m_OnStatisticsDelegate = null;
		}
	}
}
