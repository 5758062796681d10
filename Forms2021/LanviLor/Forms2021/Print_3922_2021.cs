/*
 * Renders Form 3922 records for tax year 2021 into PDF templates embedded in this assembly, either
 * as an in-memory PDF stream or as generated files sent to a printer. Four IPrint classes share
 * the same logic and differ only in the manifest resource name and in how many form slots one
 * template page holds. Each call filters the input down to IForm3922 items and turns each one into
 * a list of FieldData. It then groups those lists into pages, appending slot numbers to field
 * names that contain '#', and applies each page to a fresh Generate instance. Calls share no state
 * beyond the two constants.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Linq;
using RalriTo.Forms2021;
using FireFormInterfaces;
using FireFormInterfaces.Forms2021;
using System.Drawing.Printing;
using FireFormCode;

namespace LanviLor.Forms2021
{
    #region 3922 Copy B Output

    /// <summary>
    /// Fills a template whose pages hold three form slots; the attributes tag the class with form
    /// code 3922, tax year 2021 and an output file name.
    /// </summary>
    [FormType("3922")]
    [FormYear(Year.TY2021)]
    [Print("3922B_2021-CopyB-OUTPUT.pdf")]
    public class Print_3922B_2021_CopyB_OUTPUT : IPrint
    {
        /// <summary>
        /// Name of the manifest resource holding the PDF template; it must match a resource
        /// embedded in the executing assembly exactly, or GetManifestResourceStream returns null.
        /// </summary>
        public const string RESOURCE_NAME = "c5da78e8-12a6-4656-8675-4e0edc20fa87";
        /// <summary>
        /// Slots per template page, passed to FillFormsData both as the packing size and as the
        /// number of copies in CopyA mode; with 3, seven forms in packing mode give pages of 3, 3
        /// and 1 forms.
        /// </summary>
        public const int FORMS_PER_PAGE = 3;

        /// <summary>
        /// Keeps only objects whose runtime type implements IForm3922, in input order, and silently
        /// drops the rest; every element must be non-null because GetType is called on each one.
        /// </summary>
        public List<IForm3922> ExtractOperableItems(List<object> objects)
        {
            Type forms = typeof(IForm3922);
            return objects.Where(q => forms.IsAssignableFrom(q.GetType())).Select(q => (IForm3922)q).ToList();
        }

        /// <summary>
        /// Builds the PDF in memory; because it throws when filtering leaves nothing, FillFormsData
        /// never receives an empty list from here.
        /// </summary>
        public Stream PrintToPDF(List<object> forms, PrintParameters parameters)
        {
            List<IForm3922> list = ExtractOperableItems(forms);
            if (list.Count == 0)
            {
                throw new Exception("No printable forms found");
            }

            List<List<FieldData>> data = new List<List<FieldData>>();
            foreach (IForm3922 form in list)
            {
                // The as-cast yields null for any IForm3922 that is not the concrete RalriTo
                // Form3922, and the ToFieldData call then throws a NullReferenceException, so
                // callers must pass that class.
                RalriTo.Forms2021.Form3922 form3922 = form as RalriTo.Forms2021.Form3922;
                data.Add(form3922.ToFieldData());
            }

            // The CopyA kind makes FillFormsData repeat each form across every slot of its own
            // page; any other kind packs different forms into consecutive slots.
            var dataToFill = FillFormsData(data, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.CopyA);

            Assembly assembly = System.Reflection.Assembly.GetExecutingAssembly();
            Stream templateStream = assembly.GetManifestResourceStream(RESOURCE_NAME);
            // The third argument is true only when PrintType is Print, so a PDF export requested
            // with any other print type passes false.
            FireFormCode.Generate generator = new Generate(templateStream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.Print);

            // Pages are applied in the order FillFormsData built them, which follows the input
            // order of the forms.
            foreach (var page in dataToFill)
            {
                generator.ApplyDataToPage(page);
            }

            // Path.GetTempFileName creates a uniquely named empty file. The generator writes the
            // PDF to that path, the bytes are read fully into memory, and the file is deleted, so
            // the returned stream no longer depends on the disk.
            string tempFilePath = Path.GetTempFileName();
            generator.Save(tempFilePath);
            MemoryStream pdf = new MemoryStream(File.ReadAllBytes(tempFilePath));
            pdf.Position = 0;
            File.Delete(tempFilePath);
            return pdf;
        }

        /// <summary>
        /// Uses the same preparation as PrintToPDF, but sends the output to the printer instead of
        /// returning a stream.
        /// </summary>
        public void Print(List<object> forms, PrintParameters parameters)
        {
            List<IForm3922> list = ExtractOperableItems(forms);
            if (list.Count == 0)
            {
                throw new Exception("No printable forms found");
            }

            List<List<FieldData>> data = new List<List<FieldData>>();
            foreach (IForm3922 form in list)
            {
                RalriTo.Forms2021.Form3922 form3922 = form as RalriTo.Forms2021.Form3922;
                data.Add(form3922.ToFieldData());
            }

            var dataToFill = FillFormsData(data, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.CopyA);

            Assembly assembly = System.Reflection.Assembly.GetExecutingAssembly();
            Stream templateStream = assembly.GetManifestResourceStream(RESOURCE_NAME);
            FireFormCode.Generate generator = new FireFormCode.Generate(templateStream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.Print);

            foreach (var page in dataToFill)
            {
                generator.ApplyDataToPage(page);
            }

            // SaveToFiles returns file paths, which Render receives together with the pre-printed
            // position and size offsets taken from the parameters.
            List<string> files = generator.SaveToFiles();
            FireFormInterfaces.Render printer = new FireFormInterfaces.Render(files, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);
            printer.PrintPdf();
        }

        /// <summary>
        /// Groups per-form field lists into pages and returns one list of FieldData per page. The
        /// input lists are left untouched because every field is cloned before its name is changed.
        /// </summary>
        private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage, bool sameRecipientPerPage)
        {
            var dataToFill = new List<List<FieldData>>();

            // One page per form, with that form's fields written numberOfFormsPerPage times. For 3
            // slots, a field named "Box#" becomes "Box#1", "Box#2" and "Box#3" on the same page,
            // while a field without '#' is added once per slot under the same unchanged name.
            if (sameRecipientPerPage)
            {
                foreach (var item in data)
                {
                    var page = new List<FieldData>();
                    for (int i = 1; i <= numberOfFormsPerPage; i += 1)
                    {
                        foreach (var field in item)
                        {
                            FieldData newField = field.Clone();
                            if (newField.Name.Contains("#"))
                            {
                                newField.Name += i;
                            }
                            page.Add(newField);
                        }
                    }
                    dataToFill.Add(page);
                }
            }
            else
            {
                // index is the slot the current form occupies, counting from 1 up to
                // numberOfFormsPerPage.
                int index = 1;
                var page = new List<FieldData>();
                foreach (var item in data)
                {
                    foreach (var field in item)
                    {
                        FieldData newField = field.Clone();
                        if (newField.Name.Contains("#"))
                        {
                            newField.Name += index;
                        }
                        page.Add(newField);
                    }
                    // When the last slot is filled, the page is closed and index is set to 0 so
                    // that the increment below starts the next form at slot 1. With 3 slots and 5
                    // forms, forms 1 to 3 get suffixes 1, 2 and 3 and close page one; forms 4 and
                    // 5 get 1 and 2.
                    if (index >= numberOfFormsPerPage)
                    {
                        dataToFill.Add(page);
                        index = 0;
                        page = new List<FieldData>();
                    }
                    index++;
                }
                // A partly filled last page, such as forms 4 and 5 above, is added here. When the
                // form count is an exact multiple of the slot count, the page is empty and is
                // skipped.
                if (page.Count > 0)
                {
                    dataToFill.Add(page);
                }
            }
            return dataToFill;
        }

    }
    #endregion
    #region 3922 Backer

    /// <summary>
    /// Uses the same flow as the Copy B class with its own template, but with zero slots per page,
    /// which changes how FillFormsData groups the forms.
    /// </summary>
    [FormType("3922")]
    [FormYear(Year.TY2021)]
    [Print("3922C_2021-CopyC-Backer.pdf")]
    public class Print_3922C_2021_CopyC_Backer : IPrint
    {
        public const string RESOURCE_NAME = "2f4c5e10-624c-44b8-a7cd-5fc313f26013";
        /// <summary>
        /// With 0, the CopyA branch runs its slot loop zero times, so each form yields an empty
        /// page. In the packing branch, 1 &gt;= 0 closes a page after every form, giving one page
        /// per form with every '#' field suffixed 1.
        /// </summary>
        public const int FORMS_PER_PAGE = 0;

        /// <summary>
        /// Same filter as in every class in this file: it drops non-3922 objects and requires
        /// non-null elements.
        /// </summary>
        public List<IForm3922> ExtractOperableItems(List<object> objects)
        {
            Type forms = typeof(IForm3922);
            return objects.Where(q => forms.IsAssignableFrom(q.GetType())).Select(q => (IForm3922)q).ToList();
        }

        public Stream PrintToPDF(List<object> forms, PrintParameters parameters)
        {
            List<IForm3922> list = ExtractOperableItems(forms);
            if (list.Count == 0)
            {
                throw new Exception("No printable forms found");
            }

            List<List<FieldData>> data = new List<List<FieldData>>();
            foreach (IForm3922 form in list)
            {
                RalriTo.Forms2021.Form3922 form3922 = form as RalriTo.Forms2021.Form3922;
                data.Add(form3922.ToFieldData());
            }

            var dataToFill = FillFormsData(data, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.CopyA);

            Assembly assembly = System.Reflection.Assembly.GetExecutingAssembly();
            Stream templateStream = assembly.GetManifestResourceStream(RESOURCE_NAME);
            FireFormCode.Generate generator = new Generate(templateStream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.Print);

            foreach (var page in dataToFill)
            {
                generator.ApplyDataToPage(page);
            }

            string tempFilePath = Path.GetTempFileName();
            // The generator saves to a path only, so the PDF makes a round trip through a
            // temporary file before it is returned as a MemoryStream.
            generator.Save(tempFilePath);
            MemoryStream pdf = new MemoryStream(File.ReadAllBytes(tempFilePath));
            pdf.Position = 0;
            File.Delete(tempFilePath);
            return pdf;
        }

        public void Print(List<object> forms, PrintParameters parameters)
        {
            List<IForm3922> list = ExtractOperableItems(forms);
            if (list.Count == 0)
            {
                throw new Exception("No printable forms found");
            }

            List<List<FieldData>> data = new List<List<FieldData>>();
            foreach (IForm3922 form in list)
            {
                RalriTo.Forms2021.Form3922 form3922 = form as RalriTo.Forms2021.Form3922;
                data.Add(form3922.ToFieldData());
            }

            // Passes 0 as the slot count, so the page lists depend on the form kind as described
            // at FORMS_PER_PAGE.
            var dataToFill = FillFormsData(data, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.CopyA);

            Assembly assembly = System.Reflection.Assembly.GetExecutingAssembly();
            Stream templateStream = assembly.GetManifestResourceStream(RESOURCE_NAME);
            FireFormCode.Generate generator = new FireFormCode.Generate(templateStream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.Print);

            foreach (var page in dataToFill)
            {
                generator.ApplyDataToPage(page);
            }

            // Render prints the saved files using the pre-printed offsets from the parameters.
            List<string> files = generator.SaveToFiles();
            FireFormInterfaces.Render printer = new FireFormInterfaces.Render(files, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);
            printer.PrintPdf();
        }

        /// <summary>
        /// Always receives 0 slots from this class; the branches below show what that produces.
        /// </summary>
        private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage, bool sameRecipientPerPage)
        {
            var dataToFill = new List<List<FieldData>>();

            if (sameRecipientPerPage)
            {
                foreach (var item in data)
                {
                    var page = new List<FieldData>();
                    // With 0 slots the loop body never runs, so an empty list is added as the page
                    // for each form.
                    for (int i = 1; i <= numberOfFormsPerPage; i += 1)
                    {
                        foreach (var field in item)
                        {
                            FieldData newField = field.Clone();
                            if (newField.Name.Contains("#"))
                            {
                                newField.Name += i;
                            }
                            page.Add(newField);
                        }
                    }
                    dataToFill.Add(page);
                }
            }
            else
            {
                int index = 1;
                var page = new List<FieldData>();
                foreach (var item in data)
                {
                    foreach (var field in item)
                    {
                        FieldData newField = field.Clone();
                        if (newField.Name.Contains("#"))
                        {
                            newField.Name += index;
                        }
                        page.Add(newField);
                    }
                    // Always true here, because index is 1 at every check, so no page ever holds
                    // more than one form.
                    if (index >= numberOfFormsPerPage)
                    {
                        dataToFill.Add(page);
                        index = 0;
                        page = new List<FieldData>();
                    }
                    index++;
                }
                // Never true with 0 slots, since every page is closed inside the loop.
                if (page.Count > 0)
                {
                    dataToFill.Add(page);
                }
            }
            return dataToFill;
        }

    }
    #endregion

    #region 3922 Front View

    /// <summary>
    /// Uses the same flow as the Copy B class, but with a template page that holds a single form.
    /// </summary>
    [FormType("3922")]
    [FormYear(Year.TY2021)]
    [Print("3922C_2021-CopyC-FrVwng.pdf")]
    public class Print_3922C_2021_CopyC_FrVwng : IPrint
    {
        public const string RESOURCE_NAME = "24285bc7-687d-481f-8939-b7603a77a44b";
        /// <summary>
        /// With 1 slot, both branches of FillFormsData produce one page per form with every '#'
        /// field ending in 1, so the CopyA setting does not change the page layout for this
        /// template.
        /// </summary>
        public const int FORMS_PER_PAGE = 1;

        /// <summary>
        /// Filters by the runtime type of each object, so any class implementing IForm3922 passes
        /// here even though the cast below needs the concrete Form3922.
        /// </summary>
        public List<IForm3922> ExtractOperableItems(List<object> objects)
        {
            Type forms = typeof(IForm3922);
            return objects.Where(q => forms.IsAssignableFrom(q.GetType())).Select(q => (IForm3922)q).ToList();
        }

        public Stream PrintToPDF(List<object> forms, PrintParameters parameters)
        {
            List<IForm3922> list = ExtractOperableItems(forms);
            if (list.Count == 0)
            {
                throw new Exception("No printable forms found");
            }

            List<List<FieldData>> data = new List<List<FieldData>>();
            foreach (IForm3922 form in list)
            {
                RalriTo.Forms2021.Form3922 form3922 = form as RalriTo.Forms2021.Form3922;
                data.Add(form3922.ToFieldData());
            }

            // The CopyA flag is still passed, although with one slot it yields the same pages as
            // packing.
            var dataToFill = FillFormsData(data, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.CopyA);

            Assembly assembly = System.Reflection.Assembly.GetExecutingAssembly();
            Stream templateStream = assembly.GetManifestResourceStream(RESOURCE_NAME);
            FireFormCode.Generate generator = new Generate(templateStream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.Print);

            foreach (var page in dataToFill)
            {
                generator.ApplyDataToPage(page);
            }

            string tempFilePath = Path.GetTempFileName();
            generator.Save(tempFilePath);
            // Reads the whole temporary PDF into a byte array before the file is deleted; the
            // caller owns the returned stream.
            MemoryStream pdf = new MemoryStream(File.ReadAllBytes(tempFilePath));
            pdf.Position = 0;
            File.Delete(tempFilePath);
            return pdf;
        }

        public void Print(List<object> forms, PrintParameters parameters)
        {
            List<IForm3922> list = ExtractOperableItems(forms);
            if (list.Count == 0)
            {
                throw new Exception("No printable forms found");
            }

            List<List<FieldData>> data = new List<List<FieldData>>();
            foreach (IForm3922 form in list)
            {
                RalriTo.Forms2021.Form3922 form3922 = form as RalriTo.Forms2021.Form3922;
                data.Add(form3922.ToFieldData());
            }

            var dataToFill = FillFormsData(data, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.CopyA);

            Assembly assembly = System.Reflection.Assembly.GetExecutingAssembly();
            Stream templateStream = assembly.GetManifestResourceStream(RESOURCE_NAME);
            FireFormCode.Generate generator = new FireFormCode.Generate(templateStream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.Print);

            foreach (var page in dataToFill)
            {
                generator.ApplyDataToPage(page);
            }

            // Print uses the generator's own file list rather than a temporary path, so it has no
            // delete step here.
            List<string> files = generator.SaveToFiles();
            FireFormInterfaces.Render printer = new FireFormInterfaces.Render(files, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);
            printer.PrintPdf();
        }

        private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage, bool sameRecipientPerPage)
        {
            var dataToFill = new List<List<FieldData>>();

            if (sameRecipientPerPage)
            {
                foreach (var item in data)
                {
                    var page = new List<FieldData>();
                    for (int i = 1; i <= numberOfFormsPerPage; i += 1)
                    {
                        foreach (var field in item)
                        {
                            FieldData newField = field.Clone();
                            if (newField.Name.Contains("#"))
                            {
                                newField.Name += i;
                            }
                            page.Add(newField);
                        }
                    }
                    dataToFill.Add(page);
                }
            }
            else
            {
                int index = 1;
                var page = new List<FieldData>();
                foreach (var item in data)
                {
                    foreach (var field in item)
                    {
                        FieldData newField = field.Clone();
                        if (newField.Name.Contains("#"))
                        {
                            newField.Name += index;
                        }
                        page.Add(newField);
                    }
                    // With 1 slot this holds after every form, so each page is closed inside the
                    // loop and the final check below never adds a page.
                    if (index >= numberOfFormsPerPage)
                    {
                        dataToFill.Add(page);
                        index = 0;
                        page = new List<FieldData>();
                    }
                    index++;
                }
                if (page.Count > 0)
                {
                    dataToFill.Add(page);
                }
            }
            return dataToFill;
        }

    }
    #endregion
    #region 3922 Copy C Output

    /// <summary>
    /// Has the same flow and the same three slots per page as the Copy B class and differs only in
    /// its embedded template.
    /// </summary>
    [FormType("3922")]
    [FormYear(Year.TY2021)]
    [Print("3922C_2021-CopyC-OUTPUT.pdf")]
    public class Print_3922C_2021_CopyC_OUTPUT : IPrint
    {
        /// <summary>
        /// Manifest resource name of this class's template; it must match an embedded resource
        /// exactly, or no template stream is obtained.
        /// </summary>
        public const string RESOURCE_NAME = "26140a67-756b-45bd-98f5-596f9c4fc96d";
        public const int FORMS_PER_PAGE = 3;

        public List<IForm3922> ExtractOperableItems(List<object> objects)
        {
            Type forms = typeof(IForm3922);
            return objects.Where(q => forms.IsAssignableFrom(q.GetType())).Select(q => (IForm3922)q).ToList();
        }

        public Stream PrintToPDF(List<object> forms, PrintParameters parameters)
        {
            List<IForm3922> list = ExtractOperableItems(forms);
            if (list.Count == 0)
            {
                throw new Exception("No printable forms found");
            }

            List<List<FieldData>> data = new List<List<FieldData>>();
            foreach (IForm3922 form in list)
            {
                RalriTo.Forms2021.Form3922 form3922 = form as RalriTo.Forms2021.Form3922;
                data.Add(form3922.ToFieldData());
            }

            // In CopyA mode with 2 forms this yields 2 pages, each holding three numbered copies
            // of one form's fields.
            var dataToFill = FillFormsData(data, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.CopyA);

            Assembly assembly = System.Reflection.Assembly.GetExecutingAssembly();
            Stream templateStream = assembly.GetManifestResourceStream(RESOURCE_NAME);
            FireFormCode.Generate generator = new Generate(templateStream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.Print);

            foreach (var page in dataToFill)
            {
                generator.ApplyDataToPage(page);
            }

            string tempFilePath = Path.GetTempFileName();
            generator.Save(tempFilePath);
            // A MemoryStream created from a byte array has a fixed length, so callers can read the
            // PDF but cannot append to it.
            MemoryStream pdf = new MemoryStream(File.ReadAllBytes(tempFilePath));
            pdf.Position = 0;
            File.Delete(tempFilePath);
            return pdf;
        }

        public void Print(List<object> forms, PrintParameters parameters)
        {
            List<IForm3922> list = ExtractOperableItems(forms);
            if (list.Count == 0)
            {
                throw new Exception("No printable forms found");
            }

            List<List<FieldData>> data = new List<List<FieldData>>();
            foreach (IForm3922 form in list)
            {
                RalriTo.Forms2021.Form3922 form3922 = form as RalriTo.Forms2021.Form3922;
                data.Add(form3922.ToFieldData());
            }

            // The page grouping matches PrintToPDF exactly, so printed and exported output have
            // the same layout.
            var dataToFill = FillFormsData(data, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.CopyA);

            Assembly assembly = System.Reflection.Assembly.GetExecutingAssembly();
            Stream templateStream = assembly.GetManifestResourceStream(RESOURCE_NAME);
            FireFormCode.Generate generator = new FireFormCode.Generate(templateStream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.Print);

            foreach (var page in dataToFill)
            {
                generator.ApplyDataToPage(page);
            }

            List<string> files = generator.SaveToFiles();
            FireFormInterfaces.Render printer = new FireFormInterfaces.Render(files, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);
            printer.PrintPdf();
        }

        private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage, bool sameRecipientPerPage)
        {
            var dataToFill = new List<List<FieldData>>();

            // Each page repeats one form, so the page count equals the number of forms regardless
            // of the slot count.
            if (sameRecipientPerPage)
            {
                foreach (var item in data)
                {
                    var page = new List<FieldData>();
                    for (int i = 1; i <= numberOfFormsPerPage; i += 1)
                    {
                        foreach (var field in item)
                        {
                            FieldData newField = field.Clone();
                            if (newField.Name.Contains("#"))
                            {
                                newField.Name += i;
                            }
                            page.Add(newField);
                        }
                    }
                    dataToFill.Add(page);
                }
            }
            else
            {
                int index = 1;
                var page = new List<FieldData>();
                foreach (var item in data)
                {
                    foreach (var field in item)
                    {
                        FieldData newField = field.Clone();
                        if (newField.Name.Contains("#"))
                        {
                            newField.Name += index;
                        }
                        page.Add(newField);
                    }
                    // With 3 slots and 6 forms, the sixth form closes the second page here, and
                    // the final check then finds an empty page and adds nothing more.
                    if (index >= numberOfFormsPerPage)
                    {
                        dataToFill.Add(page);
                        index = 0;
                        page = new List<FieldData>();
                    }
                    index++;
                }
                // Adds the trailing page only when it holds at least one form, that is, when the
                // form count is not a multiple of 3.
                if (page.Count > 0)
                {
                    dataToFill.Add(page);
                }
            }
            return dataToFill;
        }

    }
    #endregion
}
