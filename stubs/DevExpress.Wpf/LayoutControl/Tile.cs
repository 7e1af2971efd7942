// Stand-in for DevExpress.Xpf.LayoutControl (not served): a tile is a plain ContentControl with a size,
// the tile layout a WrapPanel that saves and restores the order of its named children as XML.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Xml;
using DevExpress.Xpf.Core;

namespace DevExpress.Xpf.LayoutControl
{
    /// <summary>
    /// Tile takes its Width and Height from Size only when Size changes, so a tile left at the
    /// default Large is not sized to 310 by 150 here as it is in DevExpress. The XML holds only the
    /// order of named children. On reading, unknown IDs are skipped and unlisted children end up
    /// after the listed ones.
    /// </summary>
    public enum TileSize { ExtraSmall, Small, Large, ExtraLarge }

    public class Tile : ContentControl
    {
        public static readonly DependencyProperty SizeProperty =
            DependencyProperty.Register("Size", typeof(TileSize), typeof(Tile), new PropertyMetadata(TileSize.Large, OnSizeChanged));

        public TileSize Size
        {
            get { return (TileSize)GetValue(SizeProperty); }
            set { SetValue(SizeProperty, value); }
        }

        public static readonly DependencyProperty HeaderProperty =
            DependencyProperty.Register("Header", typeof(object), typeof(Tile), new PropertyMetadata(null));

        public object Header
        {
            get { return GetValue(HeaderProperty); }
            set { SetValue(HeaderProperty, value); }
        }

        private static void OnSizeChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var tile = (Tile)d;
            switch ((TileSize)e.NewValue)
            {
                case TileSize.ExtraSmall: tile.Width = 70; tile.Height = 70; break;
                case TileSize.Small: tile.Width = 150; tile.Height = 150; break;
                case TileSize.Large: tile.Width = 310; tile.Height = 150; break;
                case TileSize.ExtraLarge: tile.Width = 310; tile.Height = 310; break;
            }
        }
    }

    public class TileLayoutControl : WrapPanel
    {
        // Raised by the real control when the user drags a tile; this stand-in has no dragging.
#pragma warning disable CS0067
        public event EventHandler<ValueChangedEventArgs<int>> ItemPositionChanged;
#pragma warning restore CS0067

        public void WriteToXML(XmlWriter writer)
        {
            writer.WriteStartElement("TileLayoutControl");
            foreach (FrameworkElement child in Children.OfType<FrameworkElement>().Where(c => !string.IsNullOrEmpty(c.Name)))
            {
                writer.WriteStartElement("Element");
                writer.WriteAttributeString("ID", child.Name);
                writer.WriteEndElement();
            }
            writer.WriteEndElement();
            writer.Flush();
        }

        public void ReadFromXML(XmlReader reader)
        {
            var order = new List<string>();
            while (reader.Read())
            {
                if (reader.NodeType == XmlNodeType.Element && reader.Name == "Element" && reader.GetAttribute("ID") != null)
                    order.Add(reader.GetAttribute("ID"));
            }
            int position = 0;
            foreach (string id in order)
            {
                var child = Children.OfType<FrameworkElement>().FirstOrDefault(c => c.Name == id);
                if (child == null)
                    continue;
                int oldPosition = Children.IndexOf(child);
                if (oldPosition != position)
                {
                    Children.RemoveAt(oldPosition);
                    Children.Insert(position, child);
                }
                position++;
            }
        }
    }
}
