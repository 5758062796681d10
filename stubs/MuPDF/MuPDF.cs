// Stands in for MuPDF (the MuPDF.NET library): some print classes import its namespaces and
// alias its Document type, but none of them calls it. PDF work is done by PDFsharp and Docnet.Core.

namespace MuPDF.NET
{
    public class Document
    {
    }
}
