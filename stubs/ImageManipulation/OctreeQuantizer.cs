// Stand-in for ImageManipulation.OctreeQuantizer (a colour quantizer library that no registry serves), written
// from its callers: new OctreeQuantizer(maxColors, maxColorBits).Quantize(image) gives an 8 bpp indexed bitmap
// (for GIF) whose palette holds at most maxColors colours found by an octree, plus one transparent entry.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.Runtime.InteropServices;

namespace ImageManipulation
{
    public class OctreeQuantizer
    {
        private class Node
        {
            public Node[] Children;
            public bool Leaf;
            public long R, G, B, Count;
            public int Index;
        }

        private readonly int maxColors;
        private readonly int maxColorBits;
        private Node root;
        private List<Node>[] reducible;
        private int leafCount;

        public OctreeQuantizer(int maxColors, int maxColorBits)
        {
            if (maxColors < 1 || maxColors > 255) throw new ArgumentOutOfRangeException("maxColors", maxColors, "between 1 and 255");
            if (maxColorBits < 1 || maxColorBits > 8) throw new ArgumentOutOfRangeException("maxColorBits", maxColorBits, "between 1 and 8");
            this.maxColors = maxColors;
            this.maxColorBits = maxColorBits;
        }

        public Bitmap Quantize(Image source)
        {
            int width = source.Width, height = source.Height;
            int[] argb = new int[width * height];
            using (Bitmap copy = new Bitmap(width, height, PixelFormat.Format32bppArgb))
            {
                using (Graphics g = Graphics.FromImage(copy))
                {
                    g.PageUnit = GraphicsUnit.Pixel;
                    g.DrawImage(source, new Rectangle(0, 0, width, height));
                }
                BitmapData data = copy.LockBits(new Rectangle(0, 0, width, height), ImageLockMode.ReadOnly, PixelFormat.Format32bppArgb);
                try
                {
                    for (int y = 0; y < height; y++)
                        Marshal.Copy(new IntPtr(data.Scan0.ToInt64() + (long)y * data.Stride), argb, y * width, width);
                }
                finally { copy.UnlockBits(data); }
            }

            root = new Node();
            reducible = new List<Node>[maxColorBits];
            for (int i = 0; i < maxColorBits; i++) reducible[i] = new List<Node>();
            leafCount = 0;
            foreach (int c in argb)
            {
                if (((c >> 24) & 0xff) == 0) continue;
                Add(c);
                while (leafCount > maxColors) Reduce();
            }

            List<Color> palette = new List<Color>();
            Number(root, palette);
            // The transparent entry comes right after the colours found, so its index equals the
            // number of leaves; the library always puts it at index maxColors, however many
            // colours the image yields.
            int transparent = palette.Count;

            Bitmap result = new Bitmap(width, height, PixelFormat.Format8bppIndexed);
            ColorPalette pal = result.Palette;
            for (int i = 0; i < pal.Entries.Length; i++)
                pal.Entries[i] = i < palette.Count ? palette[i] : Color.FromArgb(0, 0, 0, 0);
            result.Palette = pal;

            byte[] row = new byte[width];
            BitmapData outData = result.LockBits(new Rectangle(0, 0, width, height), ImageLockMode.WriteOnly, PixelFormat.Format8bppIndexed);
            try
            {
                for (int y = 0; y < height; y++)
                {
                    for (int x = 0; x < width; x++)
                    {
                        int c = argb[y * width + x];
                        row[x] = ((c >> 24) & 0xff) == 0 ? (byte)transparent : (byte)Find(c);
                    }
                    Marshal.Copy(row, 0, new IntPtr(outData.Scan0.ToInt64() + (long)y * outData.Stride), width);
                }
            }
            finally { result.UnlockBits(outData); }
            return result;
        }

        private int ChildIndex(int c, int level)
        {
            int shift = 7 - level;
            return (((c >> (16 + shift)) & 1) << 2) | (((c >> (8 + shift)) & 1) << 1) | ((c >> shift) & 1);
        }

        private void Add(int c)
        {
            Node node = root;
            for (int level = 0; ; level++)
            {
                if (node.Leaf || level == maxColorBits)
                {
                    if (!node.Leaf) { node.Leaf = true; leafCount++; }
                    node.R += (c >> 16) & 0xff; node.G += (c >> 8) & 0xff; node.B += c & 0xff; node.Count++;
                    return;
                }
                if (node.Children == null)
                {
                    node.Children = new Node[8];
                    reducible[level].Add(node);
                }
                int i = ChildIndex(c, level);
                if (node.Children[i] == null) node.Children[i] = new Node();
                node = node.Children[i];
            }
        }

        // Merge the children of the deepest reducible node (all of them leaves) into it.
        private void Reduce()
        {
            int level = maxColorBits - 1;
            while (level > 0 && reducible[level].Count == 0) level--;
            List<Node> list = reducible[level];
            Node node = list[list.Count - 1];
            list.RemoveAt(list.Count - 1);
            foreach (Node child in node.Children)
            {
                if (child == null) continue;
                node.R += child.R; node.G += child.G; node.B += child.B; node.Count += child.Count;
                leafCount--;
            }
            node.Children = null;
            node.Leaf = true;
            leafCount++;
        }

        private void Number(Node node, List<Color> palette)
        {
            if (node.Leaf)
            {
                node.Index = palette.Count;
                long n = Math.Max(1, node.Count);
                palette.Add(Color.FromArgb(255, (int)(node.R / n), (int)(node.G / n), (int)(node.B / n)));
                return;
            }
            if (node.Children != null)
                foreach (Node child in node.Children) if (child != null) Number(child, palette);
        }

        private int Find(int c)
        {
            Node node = root;
            for (int level = 0; !node.Leaf; level++)
            {
                Node next = node.Children == null ? null : node.Children[ChildIndex(c, level)];
                if (next == null) break;
                node = next;
            }
            return node.Leaf ? node.Index : 0;
        }
    }
}
