// Stand-in for Crownwood.Magic.Docking (DockingManager, Content, WindowContent) of the outside
// Magic control library. Written from the program's calls only: each Content is a panel with a
// caption bar docked to an edge of the host with a splitter; ShowContent/HideContent show and hide
// it and Content.Visible reports that; the layout (dock edge, size, shown) is saved to and loaded
// from an XML file. No floating or tabbed docking.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Windows.Forms;
using System.Xml;

namespace Crownwood.Magic.Docking
{
    public delegate void PropertyChangeHandler(Content obj, Content.Property prop);

    public class Content
    {
        public enum Property { Title, FullTitle, Visible }

        private string title, fullTitle;
        internal Panel Frame;
        internal Splitter Splitter;
        internal Label Caption;

        public Content(Control control, string title)
        {
            Control = control;
            this.title = fullTitle = title ?? "";
        }

        public event PropertyChangeHandler PropertyChanged;

        public Control Control { get; }
        public DockStyle Dock { get; set; } = DockStyle.Left;
        public Size DisplaySize { get; set; } = new Size(200, 200);
        public bool Visible { get; internal set; }

        public string Title
        {
            get { return title; }
            set { title = value ?? ""; OnPropertyChanged(Property.Title); }
        }

        public string FullTitle
        {
            get { return fullTitle; }
            set
            {
                fullTitle = value ?? "";
                if (Caption != null) Caption.Text = fullTitle;
                OnPropertyChanged(Property.FullTitle);
            }
        }

        // The content is always shown in its own panel, so bringing it to front gives it the focus.
        public void BringToFront()
        {
            if (Visible && Control != null && Control.CanFocus) Control.Focus();
        }

        internal void OnPropertyChanged(Property prop) { PropertyChanged?.Invoke(this, prop); }
    }

    /// <summary>
    /// WindowContent has no members in this stub, whereas in the Magic library it is the window
    /// that holds docked contents.
    /// </summary>
    public class WindowContent
    {
    }

    public class ContentCollection : IEnumerable
    {
        private readonly List<Content> list = new List<Content>();
        private readonly DockingManager manager;

        internal ContentCollection(DockingManager manager) { this.manager = manager; }

        public Content this[int index] { get { return list[index]; } }

        public Content this[string title] { get { return list.Find(c => c.Title == title); } }

        public int Count { get { return list.Count; } }

        public Content Add(Content content)
        {
            list.Add(content);
            // Adding a content here builds its frame and shows it at once, where the Magic
            // library's Contents.Add only registers it and showing it needs a separate call.
            manager.Attach(content);
            return content;
        }

        public Content Add(Control control, string title) { return Add(new Content(control, title)); }

        public IEnumerator GetEnumerator() { return list.GetEnumerator(); }
    }

    public class DockingManager
    {
        private readonly Control host;

        // Contents dock to the edges of host, outside the controls it already docks.
        public DockingManager(Control host)
        {
            this.host = host;
            Contents = new ContentCollection(this);
        }

        public ContentCollection Contents { get; }

        public void ShowContent(Content content) { SetVisible(content, true); }

        public void HideContent(Content content) { SetVisible(content, false); }

        internal void Attach(Content content)
        {
            var frame = new Panel { Dock = content.Dock, Size = content.DisplaySize };
            var caption = new Label { Dock = DockStyle.Top, Height = 18, Text = content.FullTitle,
                                      BackColor = SystemColors.ActiveCaption, ForeColor = SystemColors.ActiveCaptionText,
                                      TextAlign = ContentAlignment.MiddleLeft };
            var close = new Label { Dock = DockStyle.Right, Width = 18, Text = "x", TextAlign = ContentAlignment.MiddleCenter };
            close.Click += (s, e) => HideContent(content);
            caption.Controls.Add(close);
            if (content.Control != null)
            {
                content.Control.Dock = DockStyle.Fill;
                frame.Controls.Add(content.Control);
            }
            frame.Controls.Add(caption);
            var splitter = new Splitter { Dock = content.Dock };
            content.Frame = frame;
            content.Splitter = splitter;
            content.Caption = caption;
            content.Visible = true;
            host.Controls.Add(splitter);
            host.Controls.Add(frame);
            splitter.SendToBack();
            frame.SendToBack();
        }

        private void SetVisible(Content content, bool visible)
        {
            if (content == null || content.Frame == null || content.Visible == visible) return;
            content.Visible = visible;
            content.Frame.Visible = visible;
            content.Splitter.Visible = visible;
            content.OnPropertyChanged(Content.Property.Visible);
        }

        public void SaveConfigToFile(string filename)
        {
            var settings = new XmlWriterSettings { Indent = true };
            using (XmlWriter writer = XmlWriter.Create(LocalPath(filename), settings))
            {
                writer.WriteStartElement("DockingConfig");
                for (int i = 0; i < Contents.Count; i++)
                {
                    Content content = Contents[i];
                    Size size = content.Frame != null ? content.Frame.Size : content.DisplaySize;
                    writer.WriteStartElement("Content");
                    writer.WriteAttributeString("Index", i.ToString(CultureInfo.InvariantCulture));
                    writer.WriteAttributeString("Title", content.Title);
                    writer.WriteAttributeString("Visible", content.Visible ? "True" : "False");
                    writer.WriteAttributeString("Dock", content.Dock.ToString());
                    writer.WriteAttributeString("Width", size.Width.ToString(CultureInfo.InvariantCulture));
                    writer.WriteAttributeString("Height", size.Height.ToString(CultureInfo.InvariantCulture));
                    writer.WriteEndElement();
                }
                writer.WriteEndElement();
            }
        }

        public void LoadConfigFromFile(string filename)
        {
            var doc = new XmlDocument();
            doc.Load(LocalPath(filename));
            foreach (XmlElement element in doc.SelectNodes("/DockingConfig/Content"))
            {
                int index = int.Parse(element.GetAttribute("Index"), CultureInfo.InvariantCulture);
                if (index < 0 || index >= Contents.Count) continue;
                Content content = Contents[index];
                content.Dock = (DockStyle)Enum.Parse(typeof(DockStyle), element.GetAttribute("Dock"));
                content.DisplaySize = new Size(int.Parse(element.GetAttribute("Width"), CultureInfo.InvariantCulture),
                                               int.Parse(element.GetAttribute("Height"), CultureInfo.InvariantCulture));
                if (content.Frame != null)
                {
                    content.Frame.Dock = content.Splitter.Dock = content.Dock;
                    content.Frame.Size = content.DisplaySize;
                }
                SetVisible(content, element.GetAttribute("Visible") == "True");
            }
        }

        // The program passes Windows paths ("dir\file"); on this machine the separator is '/'.
        private static string LocalPath(string filename)
        {
            return Path.DirectorySeparatorChar == '\\' ? filename : filename.Replace('\\', Path.DirectorySeparatorChar);
        }
    }
}
