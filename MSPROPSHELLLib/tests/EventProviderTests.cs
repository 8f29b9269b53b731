namespace MSPROPSHELLLib.Tests
{
    using System.Collections.Generic;
    using Xunit;

    // The provider is created over the stand-in as the runtime does over the COM control. Each test
    // that adds a handler keeps a sink advised to its end: the release of the last sink's connection
    // point (Marshal.ReleaseComObject) refuses a managed object on Mono.
    public class EventProviderTests
    {
        private readonly MSPropShellEventSource control = new MSPropShellEventSource();
        private readonly _IMSPropShellEvents_Event events;
        private readonly List<string> calls = new List<string>();

        public EventProviderTests()
        {
            events = new _IMSPropShellEvents_EventProvider(control);
        }

        private void Changed(int index) { calls.Add("changed " + index); }

        [Fact]
        public void ChangingHandlerAllowsOrRefusesThePageSwitch()
        {
            events.OnPageChanging += (int index, ref bool allow) => allow = index != 2;
            events.OnPageChanged += Changed;

            Assert.False(control.SwitchPage(2));
            Assert.Empty(calls);
            Assert.True(control.SwitchPage(3));
            Assert.Equal(new[] { "changed 3" }, calls);
        }

        [Fact]
        public void RemovingChangedHandlerUnadvisesOnlyItsOwnSink()
        {
            events.OnPageChanged += Changed;
            events.OnPageChanging += (int index, ref bool allow) => calls.Add("changing " + index);

            events.OnPageChanged -= Changed;

            Assert.True(control.SwitchPage(1));
            Assert.Equal(new[] { "changing 1" }, calls);
        }

        [Fact]
        public void RemovingAHandlerBeforeAnyWasAddedDoesNothing()
        {
            events.OnPageChanged -= Changed;
            events.OnPageChanging -= (int index, ref bool allow) => { };
        }

        [Fact]
        public void DelegateAddedTwiceNeedsTwoRemovals()
        {
            events.OnPageChanging += (int index, ref bool allow) => { };
            events.OnPageChanged += Changed;
            events.OnPageChanged += Changed;

            events.OnPageChanged -= Changed;
            control.SwitchPage(1);
            events.OnPageChanged -= Changed;
            control.SwitchPage(2);

            Assert.Equal(new[] { "changed 1" }, calls);
        }
    }
}
