using System.Collections.Generic;
using System.IO;

namespace LanviLor
{
    /// <summary>
    /// A print class of one form: fills its embedded template with the records it can print and
    /// returns the PDF or sends it to the printer.
    /// </summary>
    public interface IPrint
    {
        Stream PrintToPDF(List<object> forms, PrintParameters parameters);

        void Print(List<object> forms, PrintParameters parameters);
    }
}
