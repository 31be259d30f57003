/*
 * Tests the ActiveX wrapper for the designer control and its COM event plumbing. The multicaster
 * forwards COM-side calls to the wrapper's .NET events and copies a by-ref result back to the
 * caller. A wrapper with no live control throws on any property or method. The event provider,
 * driven against the managed `Control` fake, looks up the connection point once, advises one sink
 * per added handler and unadvises a sink on removal or on dispose.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using AxCRDESIGNERCTRLLib11_5;
using CRDESIGNERCTRLLib11_5;
using Xunit;
using ComTypes = System.Runtime.InteropServices.ComTypes;

public class DesignerTests {
	[Fact]
	public void TheMulticasterRaisesTheWrappersEventsAndCopiesTheResultBack() {
		AxCRDesignerCtrl11_5 designer = new AxCRDesignerCtrl11_5();
		List<string> seen = new List<string>();
		// The comparison checks that the multicaster raises the event with the wrapper itself as
		// sender.
		designer.Changed += (s, e) => seen.Add("changed by " + (s == designer));
		designer.ShowHelp += (s, e) => seen.Add("help " + e.keyword);
		// Records the incoming by-ref value, then overwrites it so the test can see whether the
		// change reaches the caller's variable.
		designer.RequestDataSources += (s, e) => { seen.Add("sources " + e.type + " " + e.result); e.result = "data set"; };
		AxCRDesignerCtrl11_5EventMulticaster multicaster = new AxCRDesignerCtrl11_5EventMulticaster(designer);
		multicaster.Changed();
		multicaster.ShowHelp("formula");
		object result = "none";
		multicaster.RequestDataSources(CRDataSourceType.DataADODotNet, ref result);
		// Order matches the call order, and "none" shows the handler saw the caller's original
		// value.
		Assert.Equal(new[] { "changed by True", "help formula", "sources DataADODotNet none" }, seen);
		Assert.Equal("data set", result);
	}

	[Fact]
	public void WithNoControlAttachedPropertiesAndMethodsThrow() {
		AxCRDesignerCtrl11_5 designer = new AxCRDesignerCtrl11_5();
		// The wrapper was never sited or given a handle, so no ActiveX instance backs these calls.
		Assert.Throws<AxHost.InvalidActiveXStateException>(() => designer.ReportObject);
		Assert.Throws<AxHost.InvalidActiveXStateException>(() => designer.DisplayToolbar = true);
		Assert.Throws<AxHost.InvalidActiveXStateException>(() => designer.SaveReport("x.rpt"));
	}

	/// <summary>The control's side: one connection point that records advises.</summary>
	class Control : ComTypes.IConnectionPointContainer, ComTypes.IConnectionPoint {
		/// <summary>
		/// Maps each issued cookie to the sink object the provider passed in.
		/// </summary>
		public readonly Dictionary<int, object> Sinks = new Dictionary<int, object>();
		public readonly List<int> Unadvised = new List<int>();
		/// <summary>
		/// Found counts connection-point lookups; next is the last cookie issued, so cookies run 1,
		/// 2, ... in advise order.
		/// </summary>
		public int Found, next;
		public void FindConnectionPoint(ref Guid riid, out ComTypes.IConnectionPoint ppCP) {
			// Fails the test if the provider asks for any interface other than the designer's
			// event interface.
			Assert.Equal(typeof(_ICRDesignerCtrlEvents).GUID, riid);
			Found++;
			ppCP = this;
		}
		public void Advise(object pUnkSink, out int pdwCookie) { pdwCookie = ++next; Sinks[next] = pUnkSink; }
		public void Unadvise(int dwCookie) { Unadvised.Add(dwCookie); Sinks.Remove(dwCookie); }
		/// <summary>
		/// The remaining members are never called by these tests.
		/// </summary>
		public void EnumConnectionPoints(out ComTypes.IEnumConnectionPoints ppEnum) { throw new NotImplementedException(); }
		public void GetConnectionInterface(out Guid pIID) { throw new NotImplementedException(); }
		public void GetConnectionPointContainer(out ComTypes.IConnectionPointContainer ppCPC) { throw new NotImplementedException(); }
		public void EnumConnections(out ComTypes.IEnumConnections ppEnum) { throw new NotImplementedException(); }
	}

	[Fact]
	public void EachHandlerAdvisesASinkAndRemovingUnadvisesIt() {
		Control control = new Control();
		_ICRDesignerCtrlEvents_Event events = new _ICRDesignerCtrlEvents_EventProvider(control);
		List<string> seen = new List<string>();
		_ICRDesignerCtrlEvents_ChangedEventHandler changed = () => seen.Add("changed");
		CRDESIGNERCTRLLib11_5._ICRDesignerCtrlEvents_RequestDataSourcesEventHandler sources = (CRDataSourceType t, ref object r) => r = "rows";
		events.Changed += changed;
		events.RequestDataSources += sources;
		// Both handlers share the one point found on the first add.
		Assert.Equal(1, control.Found);
		Assert.Equal(2, control.Sinks.Count);
		// Every sink receives Changed, yet only one entry appears, so the RequestDataSources sink
		// ignores it.
		foreach(_ICRDesignerCtrlEvents sink in control.Sinks.Values) sink.Changed();
		object result = null;
		((_ICRDesignerCtrlEvents)control.Sinks[2]).RequestDataSources(CRDataSourceType.DataWebSphere, ref result);
		Assert.Equal(new[] { "changed" }, seen);
		Assert.Equal("rows", result);

		events.Changed -= changed;
		// Removing the Changed handler unadvises only its cookie, 1.
		Assert.Equal(new[] { 1 }, control.Unadvised);
		// The last handler's removal releases the shared point: a managed stand-in is no COM
		// object, so the release itself is refused.
		ArgumentException release = Assert.Throws<ArgumentException>(() => { events.RequestDataSources -= sources; });
		Assert.Equal("o", release.ParamName);
		// The second sink was unadvised before the release failed.
		Assert.Equal(new[] { 1, 2 }, control.Unadvised);
	}

	[Fact]
	public void DisposeUnadvisesEverySink() {
		Control control = new Control();
		_ICRDesignerCtrlEvents_EventProvider provider = new _ICRDesignerCtrlEvents_EventProvider(control);
		_ICRDesignerCtrlEvents_Event events = provider;
		events.ShowHelp += keyword => { };
		events.Changed += () => { };
		// Dispose unadvises cookies 1 and 2 in advise order and leaves no sink behind.
		provider.Dispose();
		Assert.Equal(new[] { 1, 2 }, control.Unadvised);
		Assert.Empty(control.Sinks);
	}
}
