using System;
using System.Runtime.InteropServices;
using System.Threading;

namespace CRDESIGNERCTRLLib11_5
{
	internal sealed partial class _ICRDesignerCtrlEvents_EventProvider
	{
		event _ICRDesignerCtrlEvents_ChangedEventHandler _ICRDesignerCtrlEvents_Event.Changed
		{
			add { add_Changed (value); }
			remove { remove_Changed (value); }
		}

		event _ICRDesignerCtrlEvents_ShowHelpEventHandler _ICRDesignerCtrlEvents_Event.ShowHelp
		{
			add { add_ShowHelp (value); }
			remove { remove_ShowHelp (value); }
		}

		event _ICRDesignerCtrlEvents_RequestDataSourcesEventHandler _ICRDesignerCtrlEvents_Event.RequestDataSources
		{
			add { add_RequestDataSources (value); }
			remove { remove_RequestDataSources (value); }
		}

		/// <summary>
		/// Unadvises every sink still advised and releases the shared connection point. Dispose
		/// calls it by name, so it is a plain method rather than a destructor.
		/// </summary>
		public void Finalize ()
		{
			Monitor.Enter (this);
			try
			{
				if (this.m_ConnectionPoint == null)
					return;
				foreach (_ICRDesignerCtrlEvents_SinkHelper sinkHelper in this.m_aEventSinkHelpers)
					this.m_ConnectionPoint.Unadvise (sinkHelper.m_dwCookie);
				Marshal.ReleaseComObject (this.m_ConnectionPoint);
				this.m_ConnectionPoint = null;
				this.m_aEventSinkHelpers = null;
			}
			catch (Exception)
			{
			}
			finally
			{
				Monitor.Exit (this);
			}
		}
	}
}
