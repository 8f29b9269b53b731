/*
 * Stand-in of the COM property-sheet control's event source, for machines with no COM. It is not
 * the control: it holds one connection point for _IMSPropShellEvents, whose Advise gives each sink
 * a fresh cookie and whose Unadvise drops the sink of that cookie, and a page switch that asks every
 * advised sink OnPageChanging and, when allow is still true, calls OnPageChanged on each.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using MSPROPSHELLLib;

#pragma warning disable 618 // the event provider takes the UCOMI interfaces

public class MSPropShellEventSource : UCOMIConnectionPointContainer, UCOMIConnectionPoint
{
    // Sinks by cookie, so that they are called in the order they were advised.
    private readonly SortedDictionary<int, _IMSPropShellEvents> sinks = new SortedDictionary<int, _IMSPropShellEvents>();
    private int lastCookie;

    public void FindConnectionPoint(ref Guid riid, out UCOMIConnectionPoint ppCP)
    {
        if (riid != typeof(_IMSPropShellEvents).GUID)
            throw new COMException("No connection point for " + riid, unchecked((int)0x80040200)); // CONNECT_E_NOCONNECTION
        ppCP = this;
    }

    public void Advise(object pUnkSink, out int pdwCookie)
    {
        pdwCookie = ++lastCookie;
        sinks.Add(pdwCookie, (_IMSPropShellEvents)pUnkSink);
    }

    public void Unadvise(int dwCookie)
    {
        sinks.Remove(dwCookie);
    }

    /// <summary>
    /// Switches to the page at index unless a sink refuses it; returns whether it switched.
    /// </summary>
    public bool SwitchPage(int index)
    {
        bool allow = true;
        foreach (_IMSPropShellEvents sink in new List<_IMSPropShellEvents>(sinks.Values))
            sink.OnPageChanging(index, ref allow);
        if (allow)
            foreach (_IMSPropShellEvents sink in new List<_IMSPropShellEvents>(sinks.Values))
                sink.OnPageChanged(index);
        return allow;
    }

    public void EnumConnectionPoints(out UCOMIEnumConnectionPoints ppEnum) { throw new NotImplementedException(); }
    public void GetConnectionInterface(out Guid pIID) { throw new NotImplementedException(); }
    public void GetConnectionPointContainer(out UCOMIConnectionPointContainer ppCPC) { throw new NotImplementedException(); }
    public void EnumConnections(out UCOMIEnumConnections ppEnum) { throw new NotImplementedException(); }
}
