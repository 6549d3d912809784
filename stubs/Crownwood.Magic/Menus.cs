// Stand-in for Crownwood.Magic.Menus (MenuCommand, PopupMenu, MenuControl) of the outside Magic
// control library. Written from the program's calls only, on ToolStrip menus: commands in nested
// collections addressed by index; Update raised on each command just before it is shown; Click
// raised with the command as sender; PopupMenu.TrackPopup blocks until the menu closes, raises the
// picked command's Click, and returns that command.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Threading;
using System.Windows.Forms;

namespace Crownwood.Magic.Menus
{
    public class MenuCommand
    {
        private string text;
        private bool enabled = true, isChecked, visible = true;
        private Image image;

        public MenuCommand() : this("") { }

        public MenuCommand(string text)
        {
            this.text = text ?? "";
            MenuCommands = new MenuCommandCollection();
        }

        public MenuCommand(string text, EventHandler clickHandler) : this(text)
        {
            if (clickHandler != null) Click += clickHandler;
        }

        public event EventHandler Click;
        public event EventHandler Update;
        internal event EventHandler Changed;

        public MenuCommandCollection MenuCommands { get; }
        public object Tag { get; set; }
        public Shortcut Shortcut { get; set; }

        public string Text { get { return text; } set { text = value ?? ""; OnChanged(); } }
        public bool Enabled { get { return enabled; } set { enabled = value; OnChanged(); } }
        public bool Checked { get { return isChecked; } set { isChecked = value; OnChanged(); } }
        public bool Visible { get { return visible; } set { visible = value; OnChanged(); } }
        public Image Image { get { return image; } set { image = value; OnChanged(); } }

        public virtual void OnClick(EventArgs e) { Click?.Invoke(this, e); }
        public virtual void OnUpdate(EventArgs e) { Update?.Invoke(this, e); }
        private void OnChanged() { Changed?.Invoke(this, EventArgs.Empty); }
    }

    public class MenuCommandCollection : IEnumerable
    {
        private readonly List<MenuCommand> list = new List<MenuCommand>();

        // Raised when a command is added or removed, or a command of this level changes.
        internal event EventHandler Changed;

        public MenuCommand this[int index] { get { return list[index]; } }

        public int Count { get { return list.Count; } }

        public MenuCommand Add(MenuCommand command)
        {
            list.Add(command);
            command.Changed += OnChanged;
            OnChanged(this, EventArgs.Empty);
            return command;
        }

        public void RemoveAt(int index)
        {
            list[index].Changed -= OnChanged;
            list.RemoveAt(index);
            OnChanged(this, EventArgs.Empty);
        }

        public IEnumerator GetEnumerator() { return list.GetEnumerator(); }

        private void OnChanged(object sender, EventArgs e) { Changed?.Invoke(this, e); }
    }

    internal static class MenuBuilder
    {
        // Fills a ToolStrip item list from commands: invisible commands are left out, "-" is a
        // separator, a command with children opens a submenu, and a leaf calls picked.
        internal static void Fill(ToolStripItemCollection target, MenuCommandCollection commands,
                                  Action<MenuCommand> picked, bool raiseUpdate)
        {
            target.Clear();
            foreach (MenuCommand command in commands)
            {
                if (raiseUpdate) command.OnUpdate(EventArgs.Empty);
                if (!command.Visible) continue;
                if (command.Text == "-") { target.Add(new ToolStripSeparator()); continue; }
                var item = new ToolStripMenuItem(command.Text, command.Image)
                {
                    Enabled = command.Enabled,
                    Checked = command.Checked
                };
                Keys keys = (Keys)command.Shortcut;
                if (keys != Keys.None && ToolStripManager.IsValidShortcut(keys)) item.ShortcutKeys = keys;
                if (command.MenuCommands.Count > 0)
                    Fill(item.DropDownItems, command.MenuCommands, picked, raiseUpdate);
                else
                    item.Click += (s, e) => picked(command);
                target.Add(item);
            }
        }
    }

    // A context menu shown at a screen point.
    public class PopupMenu
    {
        public MenuCommandCollection MenuCommands { get; } = new MenuCommandCollection();

        public MenuCommand TrackPopup(Point screenPos)
        {
            MenuCommand picked = null;
            using (var strip = new Strip())
            {
                MenuBuilder.Fill(strip.Items, MenuCommands, c => picked = c, true);
                if (strip.Items.Count == 0) return null;
                bool closed = false;
                strip.Closed += (s, e) => closed = true;
                // The menu takes the mouse: a control whose MouseUp opened it keeps the capture under
                // Mono until MouseUp returns, and would take the first click on the menu.
                foreach (Form form in Application.OpenForms) ReleaseCapture(form);
                strip.Show(screenPos);
                while (!closed)
                {
                    Application.DoEvents();
                    // A click outside the menu dismisses it with no pick (Mono doesn't close it).
                    if (!closed && Control.MouseButtons != MouseButtons.None && !strip.Bounds.Contains(Control.MousePosition))
                        break;
                    if (!closed) Thread.Sleep(10);
                }
                // Closed, not only hidden: Mono keeps the menu as the keyboard's owner until it is dismissed.
                strip.Dismiss();
                Application.DoEvents();
            }
            if (picked != null && picked.Enabled) picked.OnClick(EventArgs.Empty);
            return picked;
        }

        private static void ReleaseCapture(Control control)
        {
            control.Capture = false;
            foreach (Control child in control.Controls) ReleaseCapture(child);
        }

        // Escape closes the menu as the user's key does, and ends Mono's keyboard capture by it.
        private class Strip : ContextMenuStrip
        {
            internal void Dismiss() { ProcessDialogKey(Keys.Escape); }
        }
    }

    // The main menu bar: top-level commands with their submenus.
    public class MenuControl : MenuStrip
    {
        private bool pending = true;

        public MenuControl()
        {
            Dock = DockStyle.Top;
            MenuCommands.Changed += (s, e) => Schedule();
        }

        public MenuCommandCollection MenuCommands { get; } = new MenuCommandCollection();

        protected override void OnHandleCreated(EventArgs e)
        {
            base.OnHandleCreated(e);
            if (pending) Rebuild();
        }

        private void Schedule()
        {
            if (pending) return;
            pending = true;
            if (IsHandleCreated) BeginInvoke((MethodInvoker)Rebuild);
        }

        private void Rebuild()
        {
            pending = false;
            Items.Clear();
            foreach (MenuCommand command in MenuCommands)
            {
                if (!command.Visible) continue;
                MenuCommand top = command;
                var item = new ToolStripMenuItem(top.Text, top.Image) { Enabled = top.Enabled };
                MenuBuilder.Fill(item.DropDownItems, top.MenuCommands, Pick, false);
                item.DropDownOpening += (s, e) => MenuBuilder.Fill(item.DropDownItems, top.MenuCommands, Pick, true);
                if (top.MenuCommands.Count == 0) item.Click += (s, e) => Pick(top);
                Items.Add(item);
            }
        }

        // The command runs once the menu has closed and let go of the mouse, so a popup that it
        // opens gets the first click.
        private void Pick(MenuCommand command)
        {
            if (command.Enabled) BeginInvoke((MethodInvoker)(() => command.OnClick(EventArgs.Empty)));
        }
    }
}
