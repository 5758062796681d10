using System.Collections.Generic;
using System.Drawing;
using System.IO;

namespace LanviLor
{
    /// <summary>The PDF generator under the name the print classes use.</summary>
    public class Generate : FireFormCode.Generate
    {
        public Generate(Stream template, bool isDraft, bool flatten) : base(template, isDraft, flatten)
        {
        }
    }

    /// <summary>The printer under the name the print classes use.</summary>
    public class Render : FireFormCode.Render
    {
        public Render(List<string> files, Point offset, Size sizeOffset) : base(files, offset, sizeOffset)
        {
        }
    }
}
