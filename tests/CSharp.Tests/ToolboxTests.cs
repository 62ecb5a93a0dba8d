/*
 * Tests DevEnvironment.RegisterControls and GetEnumDescription against a Moq chain that stands in
 * for the development environment's automation object. The constructor wires the lookup of the
 * toolbox window so that its tab collection is the Tabs mock. That mock enumerates the live
 * TabList, and its Add builds new tabs through Tab. Each tab's item collection mock is kept in
 * Items in creation order, so Items[0] belongs to the first tab made.
 */
using System.Collections.Generic;
using EnvDTE;
using Moq;
using ToolboxInstallAction;
using Xunit;

namespace Dormevo.Tests
{
    /// <summary>DevEnvironment against a mocked automation object (Mono has no COM to make a real one).</summary>
    public class ToolboxTests
    {
        private readonly Mock<DTE> Dte = new Mock<DTE>();
        private readonly Mock<ToolBoxTabs> Tabs = new Mock<ToolBoxTabs>();
        private readonly List<ToolBoxTab> TabList = new List<ToolBoxTab>();
        private readonly List<Mock<ToolBoxItems>> Items = new List<Mock<ToolBoxItems>>();

        public ToolboxTests()
        {
            Mock<ToolBox> toolBox = new Mock<ToolBox>();
            toolBox.Setup(t => t.ToolBoxTabs).Returns(Tabs.Object);
            Mock<Window> window = new Mock<Window>();
            window.Setup(w => w.Object).Returns(toolBox.Object);
            Dte.Setup(d => d.Windows.Item(EnvDTE.Constants.vsWindowKindToolbox)).Returns(window.Object);
            // Returning through a lambda gives every enumeration a fresh enumerator over TabList,
            // including tabs added after setup.
            Tabs.Setup(t => t.GetEnumerator()).Returns(() => TabList.GetEnumerator());
            Tabs.Setup(t => t.Add(It.IsAny<string>())).Returns((string name) => Tab(name));
        }

        private ToolBoxTab Tab(string name)
        {
            Mock<ToolBoxItems> items = new Mock<ToolBoxItems>();
            // Item(1) returns a mock item, not null.
            items.Setup(i => i.Item(1)).Returns(new Mock<ToolBoxItem>().Object);
            Items.Add(items);
            Mock<ToolBoxTab> tab = new Mock<ToolBoxTab>();
            tab.Setup(t => t.Name).Returns(name);
            tab.Setup(t => t.ToolBoxItems).Returns(items.Object);
            TabList.Add(tab.Object);
            return tab.Object;
        }

        [Fact]
        public void AnExistingTabOfAnyCaseTakesTheControlAndAnEditorStartedHereIsQuit()
        {
            Tab("Dormevo Controls");
            // The tab named in two other cases must match the existing tab; the false flag makes
            // the call end by quitting.
            Assert.True(DevEnvironment.RegisterControls(Dte.Object, false, new[] { new VSControl("dormevo controls"), new VSControl("/lib/Schedule.dll", "DORMEVO CONTROLS") }));

            // No tab is added, so the existing tab receives the item.
            Tabs.Verify(t => t.Add(It.IsAny<string>()), Times.Never());
            Items[0].Verify(i => i.Add("MyControls", "/lib/Schedule.dll", vsToolBoxItemFormat.vsToolBoxItemFormatDotNETComponent), Times.Once());
            Dte.Verify(d => d.Quit(), Times.Once());
        }

        [Fact]
        public void AMissingTabIsAddedOnceAndARunningEditorIsLeftOpen()
        {
            // Three controls name the same tab, but Add runs only once, and only the control with
            // a path adds an item.
            Assert.True(DevEnvironment.RegisterControls(Dte.Object, true, new[] { new VSControl("Dormevo"), new VSControl("Dormevo"), new VSControl("/lib/Schedule.dll", "Dormevo") }));

            Tabs.Verify(t => t.Add("Dormevo"), Times.Once());
            Items[0].Verify(i => i.Add("MyControls", "/lib/Schedule.dll", vsToolBoxItemFormat.vsToolBoxItemFormatDotNETComponent), Times.Once());
            Dte.Verify(d => d.Quit(), Times.Never());
        }

        [Fact]
        public void EnumDescriptionIsTheProgIdOrTheMemberName()
        {
            // A member carrying a description returns that text, and a member without one returns
            // its own name.
            Assert.Equal("VisualStudio.DTE.7.1", DevEnvironment.GetEnumDescription(DTEVersion.VS2003));
            Assert.Equal("None", DevEnvironment.GetEnumDescription(DTEVersion.None));
        }
    }
}
