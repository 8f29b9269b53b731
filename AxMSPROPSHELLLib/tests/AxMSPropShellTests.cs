/*
 * Checks the AxMSPropShell wrapper with no ActiveX object attached. Its members must throw
 * InvalidActiveXStateException, and page events from the event source must still reach its
 * handlers once a multicaster over the wrapper is advised on that source. xUnit builds a new class
 * instance per test, so each test gets a fresh shell and control.
 */
namespace AxMSPROPSHELLLib.Tests
{
    using System;
    using System.Collections.Generic;
    using System.Windows.Forms;
    using Xunit;

    public class AxMSPropShellTests
    {
        private readonly AxMSPropShell shell = new AxMSPropShell();
        private readonly MSPropShellEventSource control = new MSPropShellEventSource();

        // What AxHost.ConnectionPointCookie does in CreateSink on Windows.
        private void AdviseMulticaster()
        {
            // The cookie is never used to unadvise, so the sink stays advised for the rest of the
            // test.
            int cookie;
            control.Advise(new AxMSPropShellEventMulticaster(shell), out cookie);
        }

        [Fact]
        public void MembersThrowWhileNoActiveXObjectIsAttached()
        {
            var cases = new Dictionary<string, Action>
            {
                { "PageCount PropertyGet", () => { int count = shell.PageCount; } },
                { "TabWidth PropertySet", () => shell.TabWidth = 80 },
                { "get_PageTitle Invoke", () => shell.get_PageTitle(0) },
            };
            foreach (var c in cases)
            {
                var e = Assert.Throws<AxHost.InvalidActiveXStateException>(c.Value);
                // Each key names the member and its access kind, for example "PageCount" and
                // "PropertyGet", and both words must appear in the exception text.
                foreach (string word in c.Key.Split(' '))
                    Assert.Contains(word, e.ToString());
            }
        }

        [Fact]
        public void PageEventsReachTheHandlersAndAVetoStopsTheSwitch()
        {
            AdviseMulticaster();
            var changed = new List<int>();
            shell.OnPageChanged += (sender, e) => changed.Add(e.index);
            shell.OnPageChanging += (sender, e) => e.bAllow = e.index != 2;

            Assert.True(control.SwitchPage(1));
            // The changing handler sets bAllow false for index 2, so OnPageChanged is not raised
            // and changed keeps only 1.
            Assert.False(control.SwitchPage(2));
            Assert.Equal(new[] { 1 }, changed);
        }

        [Fact]
        public void LastChangingHandlerToWriteBAllowDecides()
        {
            AdviseMulticaster();
            shell.OnPageChanging += (sender, e) => e.bAllow = false;
            // The switch succeeds only if this later handler's true replaces the earlier false.
            shell.OnPageChanging += (sender, e) => e.bAllow = true;

            Assert.True(control.SwitchPage(1));
        }
    }
}
