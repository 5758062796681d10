/*
 * Tests the 1099-CAP print class end to end by printing sample records and then reading the
 * resulting PDF back. Records builds the input and PrintToPdf runs the print class. PageFields
 * reads each page's form fields by name, and PageText reads the first page's visible text. The
 * field checks expect three records per page, with each field name carrying its slot number. The
 * last test sends real pages to the default printer and then watches the folder the printer writes
 * to.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using Docnet.Core;
using Docnet.Core.Models;
using LanviLor;
using LanviLor.Forms2021;
using PdfSharp.Pdf;
using PdfSharp.Pdf.Advanced;
using PdfSharp.Pdf.IO;
using RalriTo.Forms2021;
using Xunit;

namespace Forms2021.Tests.Printing
{
    /// <summary>
    /// The print classes through the PDF engine: a 1099-CAP class with three slots a page.
    /// </summary>
    public class PrintTests
    {
        /// <summary>
        /// Record i is named "Holder i", with amount 1000.5 × i and a sale date of 3 March plus i −
        /// 1 days; only record 2 is marked void. For i = 2 this gives 2001.00 and 03/02/2021. A
        /// count above 31 throws, because March has no 32nd day.
        /// </summary>
        private static List<object> Records(int count)
        {
            return Enumerable.Range(1, count).Select(i => (object)new _1099_CAP
            {
                SHAREHOLDERS_Name1_ = "Holder " + i,
                Aggregate_amount_ = 1000.5m * i,
                Date_sale_exchange_ = new DateTime(2021, 3, i),
                VOID_ = i == 2,
            }).ToList();
        }

        private static byte[] PrintToPdf(List<object> records, PrintParameters parameters)
        {
            // The cast assumes PrintToPDF returns a MemoryStream; ToArray then copies the whole
            // buffer, wherever the stream's position is.
            var stream = new Print_5198_LCAPB_1099CAP_2021_OUTPUT().PrintToPDF(records, parameters);
            return ((MemoryStream)stream).ToArray();
        }

        /// <summary>Field name to value of every field on each page.</summary>
        internal static List<Dictionary<string, string>> PageFields(Stream pdf)
        {
            using (PdfDocument doc = PdfReader.Open(pdf, PdfDocumentOpenMode.Import))
            {
                // Each widget is keyed by its /T name, and a page without /Annots yields an empty
                // dictionary. A repeated name on one page would make ToDictionary throw. Values
                // keep their PDF written form, a string in parentheses or a name with a slash,
                // which is why the assertions expect "(Holder 1)" and "/Yes". A missing /V becomes
                // "".
                return doc.Pages.Cast<PdfPage>().Select(page =>
                    (page.Elements.GetArray("/Annots")?.Elements ?? Enumerable.Empty<PdfItem>())
                        .Select(item => (PdfDictionary)((PdfReference)item).Value)
                        .ToDictionary(widget => widget.Elements.GetString("/T"), widget => widget.Elements["/V"]?.ToString() ?? "")).ToList();
            }
        }

        private static string PageText(byte[] pdf)
        {
            // Only the first page's text is read, so the text checks below look at page 0 alone.
            using (var reader = DocLib.Instance.GetDocReader(pdf, new PageDimensions(1)))
            using (var page = reader.GetPageReader(0))
                return page.GetText();
        }

        [Fact]
        public void Records_share_pages_three_to_a_page_with_slot_numbered_fields()
        {
            var pages = PageFields(new MemoryStream(PrintToPdf(Records(4), new PrintParameters())));

            // Four records at three per page fill page 1 and put the fourth record in slot 1 of
            // page 2.
            Assert.Equal(2, pages.Count);
            Assert.Equal("(Holder 1)", pages[0]["SHAREHOLDERS_Name1_#1"]);
            Assert.Equal("(Holder 2)", pages[0]["SHAREHOLDERS_Name1_#2"]);
            Assert.Equal("(Holder 3)", pages[0]["SHAREHOLDERS_Name1_#3"]);
            Assert.Equal("(2001.00)", pages[0]["Aggregate_amount_#2"]);
            Assert.Equal("(03/02/2021)", pages[0]["Date_sale_exchange_#2"]);
            Assert.Equal("/Off", pages[0]["VOID_#1"]);
            Assert.Equal("/Yes", pages[0]["VOID_#2"]);
            Assert.Equal("(Holder 4)", pages[1]["SHAREHOLDERS_Name1_#1"]);
            // The empty slot 2 on page 2 still has its field, holding no value.
            Assert.Equal("", pages[1]["SHAREHOLDERS_Name1_#2"]);
        }

        [Fact]
        public void Recipient_per_page_repeats_each_record_on_a_page_of_its_own()
        {
            var parameters = new PrintParameters { FormKind = PrintParameters.FormKindEnum.SameRecipientPerPage };

            var pages = PageFields(new MemoryStream(PrintToPdf(Records(4), parameters)));

            Assert.Equal(4, pages.Count);
            // In this mode, page 4 holds only the fourth record, in all three slots.
            Assert.All(new[] { "#1", "#2", "#3" }, slot => Assert.Equal("(Holder 4)", pages[3]["SHAREHOLDERS_Name1_" + slot]));
        }

        [Fact]
        public void A_draft_is_marked_on_the_page()
        {
            byte[] draft = PrintToPdf(Records(1), new PrintParameters { IsDraft = true });

            Assert.Contains("DRAFT", PageText(draft));
            Assert.DoesNotContain("DRAFT", PageText(PrintToPdf(Records(1), new PrintParameters())));
        }

        [Fact]
        public void Flattening_leaves_no_fields_and_keeps_the_values_visible()
        {
            byte[] flat = PrintToPdf(Records(4), new PrintParameters { PrintType = PrintParameters.PrintTypeEnum.Flatten });

            // After flattening there are no widgets on any page and no /AcroForm in the catalog,
            // yet the values remain as page text.
            Assert.All(PageFields(new MemoryStream(flat)), fields => Assert.Empty(fields));
            using (PdfDocument doc = PdfReader.Open(new MemoryStream(flat), PdfDocumentOpenMode.Import))
                Assert.False(doc.Internals.Catalog.Elements.ContainsKey("/AcroForm"));
            Assert.Contains("Holder 3", PageText(flat));
            // The template says which value is which box.
            Assert.Contains("SHAREHOLDERS Name1", PageText(flat));
        }

        [Fact]
        public void A_list_with_nothing_of_the_form_throws()
        {
            var print = new Print_5198_LCAPB_1099CAP_2021_OUTPUT();

            Assert.Equal("No printable forms found", Assert.Throws<Exception>(() => print.PrintToPDF(new List<object>(), new PrintParameters())).Message);
            // The error is raised both for an empty list and for a list holding only another
            // form's data class.
            Assert.Equal("No printable forms found", Assert.Throws<Exception>(() => print.Print(new List<object> { new _5498_ESA() }, new PrintParameters())).Message);
        }

        /// <summary>Needs CUPS running with the cups-pdf queue as the default printer (.ci/run
        /// starts it); printed pages land as PDF files in ~/PDF.</summary>
        [Fact]
        public void Print_sends_every_page_to_the_default_printer()
        {
            string folder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "PDF");
            Directory.CreateDirectory(folder);
            // cups-pdf may write each job under the same name: a file is new when it is newer.
            var before = Directory.GetFiles(folder).ToDictionary(f => f, File.GetLastWriteTimeUtc);
            // Temporary PDFs that existed before the call are recorded, so that only files left
            // behind by Print count as leftovers.
            var temporary = new HashSet<string>(Directory.GetFiles(Path.GetTempPath(), "*.pdf"));

            new Print_5198_LCAPB_1099CAP_2021_OUTPUT().Print(Records(4), new PrintParameters());

            // The page files that were printed are gone.
            Assert.Empty(Directory.GetFiles(Path.GetTempPath(), "*.pdf").Where(f => !temporary.Contains(f)));

            int pages = 0;
            // Polls once a second for up to 60 seconds, adding up the pages of every new or
            // rewritten file. A file that cannot be opened yet resets the count and ends this pass
            // early.
            for (int wait = 0; wait < 60 && pages < 2; wait++)
            {
                Thread.Sleep(1000);
                pages = 0;
                foreach (string file in Directory.GetFiles(folder).Where(f => !before.ContainsKey(f) || File.GetLastWriteTimeUtc(f) != before[f]))
                {
                    try { using (PdfDocument doc = PdfReader.Open(file, PdfDocumentOpenMode.Import)) pages += doc.PageCount; }
                    catch (Exception) { pages = 0; break; } // still being written
                }
            }
            // Four records at three per page make two pages.
            Assert.Equal(2, pages);
        }
    }
}
