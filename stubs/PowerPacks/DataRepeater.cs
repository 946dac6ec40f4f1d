// Stand-in for the PowerPacks DataRepeater: shows each row of its DataSource as a copy of its ItemTemplate.
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;

namespace Microsoft.VisualBasic.PowerPacks
{
    public class DataRepeaterItem : Panel
    {
        public int ItemIndex { get; internal set; } = -1;
    }

    public class DataRepeaterItemEventArgs : EventArgs
    {
        public DataRepeaterItemEventArgs(DataRepeaterItem item) { DataRepeaterItem = item; }
        public DataRepeaterItem DataRepeaterItem { get; }
    }

    public delegate void DataRepeaterItemEventHandler(object sender, DataRepeaterItemEventArgs e);

    public class DataRepeater : Panel
    {
        static readonly string[] CopiedProperties = { "Dock", "Anchor", "AutoSize", "Location", "Size", "Text", "TabIndex", "BackColor", "ForeColor", "Font",
            "SizeMode", "WaitOnLoad", "BorderStyle", "TextAlign", "GripStyle", "RenderMode", "ImageScalingSize", "Margin", "Padding",
            "DisplayStyle", "Image", "ImageTransparentColor", "ToolTipText", "BorderColor", "CornerRadius" };
        static readonly PropertyInfo EventsProperty = typeof(Component).GetProperty("Events", BindingFlags.Instance | BindingFlags.NonPublic);
        static readonly PropertyInfo DoubleBufferedProperty = typeof(Control).GetProperty("DoubleBuffered", BindingFlags.Instance | BindingFlags.NonPublic);
        object dataSource;
        int currentItemIndex = -1;

        public DataRepeater() { AutoScroll = true; }

        public event DataRepeaterItemEventHandler DrawItem;
        public DataRepeaterItem ItemTemplate { get; } = new DataRepeaterItem();
        public bool AllowUserToAddItems { get; set; }
        public bool AllowUserToDeleteItems { get; set; }
        public bool ItemHeaderVisible { get; set; }
        public bool VirtualMode { get; set; }

        public int CurrentItemIndex
        {
            get { return currentItemIndex; }
            set { currentItemIndex = value; }
        }

        public object DataSource
        {
            get { return dataSource; }
            set { dataSource = value; ShowItems(); }
        }

        void ShowItems()
        {
            SuspendLayout();
            while (Controls.Count > 0) { var old = Controls[0]; Controls.RemoveAt(0); old.Dispose(); }
            IList rows = dataSource is IListSource source ? source.GetList() : dataSource as IList;
            int count = rows == null ? 0 : rows.Count;
            currentItemIndex = count > 0 ? 0 : -1;
            for (int i = 0; i < count; i++)
            {
                var item = (DataRepeaterItem)Copy(ItemTemplate, i);
                item.ItemIndex = i;
                item.Location = new Point(0, i * ItemTemplate.Height - VerticalScroll.Value);
                Controls.Add(item);
                DrawItem?.Invoke(this, new DataRepeaterItemEventArgs(item));
            }
            ResumeLayout();
        }

        // Copies a template control with its children, tool strip items, shapes and event handlers;
        // acting on any part of the copy first makes its row the current item, then runs the template's handlers.
        Control Copy(Control template, int index)
        {
            var copy = (Control)Activator.CreateInstance(template.GetType());
            copy.MouseDown += (s, e) => currentItemIndex = index;
            copy.Enter += (s, e) => currentItemIndex = index;
            CopyProperties(template, copy);
            copy.Visible = template.Visible;
            // Under Mono, a double-buffered PictureBox showing an image at the image's own size stays blank
            // until it is covered and uncovered, so the copies paint straight to the screen.
            if (copy is PictureBox) DoubleBufferedProperty.SetValue(copy, false);
            foreach (Control child in template.Controls) copy.Controls.Add(Copy(child, index));
            if (template is ToolStrip strip)
                foreach (ToolStripItem button in strip.Items)
                {
                    var newButton = (ToolStripItem)Activator.CreateInstance(button.GetType());
                    newButton.Click += (s, e) => currentItemIndex = index;
                    CopyProperties(button, newButton);
                    newButton.Available = button.Available;
                    ((ToolStrip)copy).Items.Add(newButton);
                }
            if (template is ShapeContainer shapes)
                foreach (Shape shape in shapes.Shapes)
                {
                    var newShape = (Shape)Activator.CreateInstance(shape.GetType());
                    CopyProperties(shape, newShape);
                    ((ShapeContainer)copy).Shapes.Add(newShape);
                }
            return copy;
        }

        static void CopyProperties(Component template, Component copy)
        {
            foreach (var name in CopiedProperties)
            {
                var property = template.GetType().GetProperty(name);
                if (property != null && property.CanWrite && property.GetIndexParameters().Length == 0)
                    property.SetValue(copy, property.GetValue(template));
            }
            if (template is Control control) ((Control)copy).Name = control.Name;
            if (template is ToolStripItem item) ((ToolStripItem)copy).Name = item.Name;
            if (template is Shape shape) ((Shape)copy).Name = shape.Name;
            ((EventHandlerList)EventsProperty.GetValue(copy)).AddHandlers((EventHandlerList)EventsProperty.GetValue(template));
        }
    }
}
