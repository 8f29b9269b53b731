/*
 * Example: a caller of both libraries hosts the property sheet, refuses one page and prints the
 * page changes. With no COM here, the stand-in of the control's event source raises the events.
 */
namespace AxMSPROPSHELLLib.Example
{
    using System;
    using System.Windows.Forms;

    class Program
    {
        static void Main()
        {
            AxMSPropShell shell = new AxMSPropShell();
            shell.OnPageChanging += (sender, e) => e.bAllow = e.index != 2;
            shell.OnPageChanged += (sender, e) => Console.WriteLine("OnPageChanged: page " + e.index);

            // The ActiveX host's part: advise the control's multicaster on its event source.
            MSPropShellEventSource control = new MSPropShellEventSource();
            int cookie;
            control.Advise(new AxMSPropShellEventMulticaster(shell), out cookie);

            Console.WriteLine("Switch to page 1: " + (control.SwitchPage(1) ? "switched" : "refused"));
            Console.WriteLine("Switch to page 2: " + (control.SwitchPage(2) ? "switched" : "refused"));

            try
            {
                Console.WriteLine("Pages: " + shell.PageCount);
            }
            catch (AxHost.InvalidActiveXStateException e)
            {
                Console.WriteLine("No ActiveX object attached: " + e);
            }
        }
    }
}
