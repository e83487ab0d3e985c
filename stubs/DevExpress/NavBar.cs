// Stand-in for DevExpress.XtraNavBar: a navigation pane that shows its active group's caption above the
// group's control container; clicking the caption collapses the pane to a strip or opens it again.
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.XtraNavBar.ViewInfo;

namespace DevExpress.XtraNavBar
{
    public class NavBarControl : Control, ISupportInitialize
    {
        const int CollapsedWidth = 24;
        readonly Button header = new Button();
        NavBarGroup activeGroup;

        public NavBarControl()
        {
            OptionsNavPane = new NavPaneOptions(this);
            header.Dock = DockStyle.Top;
            header.Height = 24;
            header.TextAlign = ContentAlignment.MiddleLeft;
            header.Click += (s, e) => OptionsNavPane.NavPaneState =
                OptionsNavPane.NavPaneState == NavPaneState.Collapsed ? NavPaneState.Expanded : NavPaneState.Collapsed;
            Controls.Add(header);
        }

        /// <summary>
        /// Only code sets the active group in this stub. DevExpress's navigation pane also shows
        /// each group as a button that the user clicks to switch to it.
        /// </summary>
        public NavBarGroup ActiveGroup
        {
            get { return activeGroup; }
            set
            {
                activeGroup = value;
                PerformLayout();
            }
        }

        public List<NavBarGroup> Groups { get; } = new List<NavBarGroup>();
        public NavPaneOptions OptionsNavPane { get; }
        /// <summary>
        /// This stub stores the view and never reads it, so the control always lays out as this
        /// pane. In DevExpress, the view set here decides how the control paints.
        /// </summary>
        public NavigationPaneViewInfoRegistrator View { get; set; }

        internal void ApplyState()
        {
            if (OptionsNavPane.NavPaneState == NavPaneState.Collapsed)
                Width = CollapsedWidth;
            else if (OptionsNavPane.ExpandedWidth > 0)
                Width = OptionsNavPane.ExpandedWidth;
            PerformLayout();
        }

        protected override void OnLayout(LayoutEventArgs levent)
        {
            bool expanded = OptionsNavPane.NavPaneState != NavPaneState.Collapsed;
            header.Text = expanded && activeGroup != null ? activeGroup.Caption : ">";
            foreach (NavBarGroup g in Groups)
            {
                Control container = g.ControlContainer;
                if (container == null)
                    continue;
                if (container.Parent != this)
                    Controls.Add(container);
                container.Dock = DockStyle.Fill;
                container.Visible = expanded && g == activeGroup && g.Visible;
            }
            header.SendToBack(); // docked first, so the container fills what is left below it
            base.OnLayout(levent);
        }

        void ISupportInitialize.BeginInit()
        {
        }

        void ISupportInitialize.EndInit()
        {
            ApplyState();
        }
    }

    public enum NavPaneState
    {
        Expanded,
        Collapsed
    }

    public class NavPaneOptions
    {
        readonly NavBarControl owner;
        NavPaneState state;

        internal NavPaneOptions(NavBarControl owner)
        {
            this.owner = owner;
        }

        public int ExpandedWidth { get; set; }
        /// <summary>
        /// This stub keeps these three settings but never draws them. DevExpress shows the overflow
        /// panel, its button and the splitter while they are true.
        /// </summary>
        public bool ShowOverflowButton { get; set; } = true;
        public bool ShowOverflowPanel { get; set; } = true;
        public bool ShowSplitter { get; set; } = true;

        public NavPaneState NavPaneState
        {
            get { return state; }
            set
            {
                state = value;
                owner.ApplyState();
            }
        }
    }

    public enum NavBarGroupStyle
    {
        Default,
        ControlContainer
    }

    public class NavBarGroup : Component
    {
        public string Caption { get; set; }
        public NavBarGroupControlContainer ControlContainer { get; set; }
        public bool Expanded { get; set; }
        public int GroupClientHeight { get; set; }
        public NavBarGroupStyle GroupStyle { get; set; }
        public string Name { get; set; }
        public bool Visible { get; set; } = true;
    }

    public class NavBarGroupControlContainer : Panel
    {
    }
}

namespace DevExpress.XtraNavBar.ViewInfo
{
    /// <summary>Names the navigation-pane look; it is the only look there is.</summary>
    public class NavigationPaneViewInfoRegistrator
    {
    }
}
