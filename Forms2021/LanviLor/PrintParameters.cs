using System.Drawing;

namespace LanviLor
{
    /// <summary>
    /// How the print classes lay out, mark and print their forms.
    /// </summary>
    public class PrintParameters
    {
        /// <summary>
        /// Whether records share a page (one record a slot) or each record fills every slot of a
        /// page of its own. The print classes test for the second under many names; all of them
        /// are the one value RecipientPerPage.
        /// </summary>
        public enum FormKindEnum
        {
            RecipientsSharePage = 0,
            RecipientPerPage = 1,
            AsPages = RecipientPerPage,
            CORRECTION = RecipientPerPage,
            ConformedPrinted = RecipientPerPage,
            Copy = RecipientPerPage,
            Copy1OnlyPerRecipient = RecipientPerPage,
            CopyA = RecipientPerPage,
            CopyC = RecipientPerPage,
            Copy_A = RecipientPerPage,
            EachPerPage = RecipientPerPage,
            ForCopy = RecipientPerPage,
            IrsCopies = RecipientPerPage,
            MultiPerPagePerRecipient = RecipientPerPage,
            Multiple = RecipientPerPage,
            ONE_PER_RECIPIENT = RecipientPerPage,
            OneRecipientPerPage = RecipientPerPage,
            Original = RecipientPerPage,
            Plain = RecipientPerPage,
            PrintPerRecipient = RecipientPerPage,
            Recipient = RecipientPerPage,
            RecipientCopy = RecipientPerPage,
            SINGLE_RECIPIENT = RecipientPerPage,
            SameInformationPerPage = RecipientPerPage,
            SameRecipient = RecipientPerPage,
            SameRecipientPerPage = RecipientPerPage,
            Single = RecipientPerPage,
            Standard = RecipientPerPage,
            YES = RecipientPerPage,
        }

        /// <summary>
        /// Whether the fields stay editable or are flattened into the page. The print classes pass
        /// the test for flattening under many names; all of them are the one value Flatten.
        /// </summary>
        public enum PrintTypeEnum
        {
            Fillable = 0,
            Flatten = 1,
            AllForms = Flatten,
            AllInOne = Flatten,
            BLANK = Flatten,
            Browser = Flatten,
            Copy = Flatten,
            DETAIL = Flatten,
            English = Flatten,
            Flat = Flatten,
            Ink = Flatten,
            Landscape = Flatten,
            Normal = Flatten,
            OnlyFillable = Flatten,
            Original = Flatten,
            Overlap = Flatten,
            OverlayOnPreprintedForm = Flatten,
            PDF = Flatten,
            PDFOnServer = Flatten,
            Pdf = Flatten,
            PrePrinted = Flatten,
            Print = Flatten,
            PrinterReady = Flatten,
            TEST = Flatten,
            TestPrint = Flatten,
            Testing = Flatten,
            Txt = Flatten,
            Unnecessary = Flatten,
            VOID = Flatten,
            View = Flatten,
            Voidn = Flatten,
            With_Background = Flatten,
        }

        /// <summary>Marks every page as a draft.</summary>
        public bool IsDraft { get; set; }

        public FormKindEnum FormKind { get; set; }

        public PrintTypeEnum PrintType { get; set; }

        /// <summary>Shift of the printed page, in hundredths of an inch, to meet pre-printed paper.</summary>
        public Point PrePrintedOffset { get; set; }

        /// <summary>Growth (or, negative, shrinking) of the printed page, in hundredths of an inch.</summary>
        public Size PrePrintedSizeOffset { get; set; }
    }
}
