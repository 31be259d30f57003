/*
 * Bridges .NET event subscriptions to a COM control's connection-point events. Adding a Changed,
 * ShowHelp or RequestDataSources handler finds the connection point lazily, advises a fresh sink
 * helper for that one handler, and records the helper and its cookie in a shared list. Removing a
 * handler unadvises the first matching sink, and once no sinks remain it releases the connection
 * point and clears both fields so the next add starts over. Every add and remove locks the
 * provider instance because they share the list and the connection point.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;
using System.Threading;
using ComTypes = System.Runtime.InteropServices.ComTypes;

namespace CRDESIGNERCTRLLib11_5
{
	internal sealed partial class _ICRDesignerCtrlEvents_EventProvider : _ICRDesignerCtrlEvents_Event, IDisposable
	{
		/// <summary>
		/// Set once by the constructor; the cast throws if the object passed in does not support
		/// connection points.
		/// </summary>
		private ComTypes.IConnectionPointContainer m_ConnectionPointContainer;
		/// <summary>
		/// Holds one sink helper per added handler, of any of the three kinds; it is null until the
		/// first add and again after the last remove.
		/// </summary>
		private ArrayList m_aEventSinkHelpers;
		/// <summary>
		/// Null before the first add and after the last handler is removed; the add methods test it
		/// to decide whether Init must run.
		/// </summary>
		private ComTypes.IConnectionPoint m_ConnectionPoint;
		
		public _ICRDesignerCtrlEvents_EventProvider (Object container)
		{
			this.m_ConnectionPointContainer = (ComTypes.IConnectionPointContainer) container;
		}
		
		private void Init ()
		{
			Guid eventsGuid = typeof (_ICRDesignerCtrlEvents).GUID;
			// Looks up the connection point for the control's event interface.
			this.m_ConnectionPointContainer.FindConnectionPoint (ref eventsGuid, out this.m_ConnectionPoint);
			// A new empty list is made with each fresh connection point, so no cookies from a
			// released one linger.
			this.m_aEventSinkHelpers = new ArrayList ();
		}
		
		public void add_Changed (_ICRDesignerCtrlEvents_ChangedEventHandler handler)
		{
			Monitor.Enter (this);
			try
			{
				if (this.m_ConnectionPoint == null)
					this.Init ();
				// Each handler gets its own sink and its own Advise call, so adding the same
				// delegate twice yields two sinks and two cookies.
				_ICRDesignerCtrlEvents_SinkHelper sinkHelper = new _ICRDesignerCtrlEvents_SinkHelper ();
				int pdwCookie = 0;
				this.m_ConnectionPoint.Advise (sinkHelper, out pdwCookie);
				// The cookie is kept so that a remove can Unadvise exactly this sink.
				sinkHelper.m_dwCookie = pdwCookie;
				sinkHelper.m_ChangedDelegate = handler;
				this.m_aEventSinkHelpers.Add (sinkHelper);
			}
			finally
			{
				Monitor.Exit (this);
			}
		}

		public void remove_Changed (_ICRDesignerCtrlEvents_ChangedEventHandler handler)
		{
			Monitor.Enter (this);
			try
			{
				// A null list means nothing was added or everything was removed, so there is
				// nothing to unadvise.
				if (this.m_aEventSinkHelpers == null)
					return;
				// Count is read before any removal and covers sinks of all three event kinds.
				int count = this.m_aEventSinkHelpers.Count;
				int index = 0;
				if (0 >= count)
					return;
				do
				{
					_ICRDesignerCtrlEvents_SinkHelper eventSinkHelper = (_ICRDesignerCtrlEvents_SinkHelper) this.m_aEventSinkHelpers[index];
					// Only the first matching sink is removed, so a delegate added twice needs two
					// removes.
					if (eventSinkHelper.m_ChangedDelegate != null
						&& eventSinkHelper.m_ChangedDelegate.Equals (handler))
					{
						this.m_aEventSinkHelpers.RemoveAt (index);
						this.m_ConnectionPoint.Unadvise (eventSinkHelper.m_dwCookie);
						// Count was read before RemoveAt. With a count of 2, one sink still
						// remains and the connection point stays. With a count of 1, the last sink
						// just went, so the connection point is released and Init runs on the next
						// add.
						if (count > 1)
							break;
						Marshal.ReleaseComObject (this.m_ConnectionPoint);
						this.m_ConnectionPoint = null;
						this.m_aEventSinkHelpers = null;
						break;
					}
					// If no sink matches, the loop ends and nothing changes.
					++index;
				}
				while (index < count);
			}
			finally
			{
				Monitor.Exit (this);
			}
		}
		public void add_ShowHelp (_ICRDesignerCtrlEvents_ShowHelpEventHandler handler)
		{
			Monitor.Enter (this);
			try
			{
				if (this.m_ConnectionPoint == null)
					this.Init ();
				_ICRDesignerCtrlEvents_SinkHelper sinkHelper = new _ICRDesignerCtrlEvents_SinkHelper ();
				int pdwCookie = 0;
				this.m_ConnectionPoint.Advise (sinkHelper, out pdwCookie);
				sinkHelper.m_dwCookie = pdwCookie;
				sinkHelper.m_ShowHelpDelegate = handler;
				this.m_aEventSinkHelpers.Add (sinkHelper);
			}
			finally
			{
				Monitor.Exit (this);
			}
		}

		public void remove_ShowHelp (_ICRDesignerCtrlEvents_ShowHelpEventHandler handler)
		{
			Monitor.Enter (this);
			try
			{
				if (this.m_aEventSinkHelpers == null)
					return;
				int count = this.m_aEventSinkHelpers.Count;
				int index = 0;
				if (0 >= count)
					return;
				do
				{
					_ICRDesignerCtrlEvents_SinkHelper eventSinkHelper = (_ICRDesignerCtrlEvents_SinkHelper) this.m_aEventSinkHelpers[index];
					// Matches only on the ShowHelp delegate, so helpers created for the other two
					// events are skipped.
					if (eventSinkHelper.m_ShowHelpDelegate != null
						&& eventSinkHelper.m_ShowHelpDelegate.Equals (handler))
					{
						this.m_aEventSinkHelpers.RemoveAt (index);
						this.m_ConnectionPoint.Unadvise (eventSinkHelper.m_dwCookie);
						if (count > 1)
							break;
						Marshal.ReleaseComObject (this.m_ConnectionPoint);
						this.m_ConnectionPoint = null;
						this.m_aEventSinkHelpers = null;
						break;
					}
					++index;
				}
				while (index < count);
			}
			finally
			{
				Monitor.Exit (this);
			}
		}
		public void add_RequestDataSources (_ICRDesignerCtrlEvents_RequestDataSourcesEventHandler handler)
		{
			Monitor.Enter (this);
			try
			{
				if (this.m_ConnectionPoint == null)
					this.Init ();
				_ICRDesignerCtrlEvents_SinkHelper sinkHelper = new _ICRDesignerCtrlEvents_SinkHelper ();
				int pdwCookie = 0;
				this.m_ConnectionPoint.Advise (sinkHelper, out pdwCookie);
				sinkHelper.m_dwCookie = pdwCookie;
				sinkHelper.m_RequestDataSourcesDelegate = handler;
				this.m_aEventSinkHelpers.Add (sinkHelper);
			}
			finally
			{
				Monitor.Exit (this);
			}
		}

		public void remove_RequestDataSources (_ICRDesignerCtrlEvents_RequestDataSourcesEventHandler handler)
		{
			Monitor.Enter (this);
			try
			{
				if (this.m_aEventSinkHelpers == null)
					return;
				int count = this.m_aEventSinkHelpers.Count;
				int index = 0;
				if (0 >= count)
					return;
				do
				{
					_ICRDesignerCtrlEvents_SinkHelper eventSinkHelper = (_ICRDesignerCtrlEvents_SinkHelper) this.m_aEventSinkHelpers[index];
					// Matches only on the RequestDataSources delegate; if this was the last sink
					// of any kind, the connection point is released as in the other removes.
					if (eventSinkHelper.m_RequestDataSourcesDelegate != null
						&& eventSinkHelper.m_RequestDataSourcesDelegate.Equals (handler))
					{
						this.m_aEventSinkHelpers.RemoveAt (index);
						this.m_ConnectionPoint.Unadvise (eventSinkHelper.m_dwCookie);
						if (count > 1)
							break;
						Marshal.ReleaseComObject (this.m_ConnectionPoint);
						this.m_ConnectionPoint = null;
						this.m_aEventSinkHelpers = null;
						break;
					}
					++index;
				}
				while (index < count);
			}
			finally
			{
				Monitor.Exit (this);
			}
		}


		public void Dispose()
		{
			// Runs the class's Finalize method directly for cleanup, then SuppressFinalize keeps
			// the garbage collector from calling it again for this object.
			Finalize();
			GC.SuppressFinalize(this);
		}
	}
}
