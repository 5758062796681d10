/*
 * Turns 1099-SA form objects into named field values, groups them into pages and fills an embedded
 * PDF template with one page per group. Both entry points run the same steps in order: filter with
 * ExtractOperableItems, convert each form with ToFieldData, batch through FillFormsData, load the
 * template, then apply each batch with ApplyDataToPage. PrintToPDF returns the result as a stream,
 * while Print saves page files and hands them to Render. No state is kept between calls.
 */
using FireFormInterfaces;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;

namespace LanviLor.Forms2021
{
    [PrintAttribute("5123_LSAA-1099SA-2021-OUTPUT.pdf"), FormTypeAttribute("1099-SA"), FormYearAttribute((Int16)2021)]
    public class Print_5123_LSAA_1099SA_2021_OUTPUT : IPrint
    {
        /// <summary>
        /// Manifest resource name of the template, looked up in the executing assembly, so it must
        /// match an embedded resource exactly.
        /// </summary>
        public const string RESOURCE_NAME = "6075d09e-55bd-435f-9dbf-2834841662aa";
        /// <summary>
        /// Form slots per template page, which FillFormsData uses either as the copy count for one
        /// recipient or as the batch size.
        /// </summary>
        public const int FORMS_PER_PAGE = 3;

        /// <summary>
        /// Keeps, in input order, each object whose runtime type implements I_1099_SA and skips the
        /// rest; a null entry throws when GetType is called on it.
        /// </summary>
        public List<FireFormInterfaces.Forms2021.I_1099_SA> ExtractOperableItems(List<Object> objects)
        {
            Type formType = typeof(FireFormInterfaces.Forms2021.I_1099_SA);

            List<FireFormInterfaces.Forms2021.I_1099_SA> formsToOperate = objects.Where(q => formType.IsAssignableFrom(q.GetType())).Select(q => (FireFormInterfaces.Forms2021.I_1099_SA)q).ToList();

            return formsToOperate;
        }

        public Stream PrintToPDF(List<Object> forms, PrintParameters parameters)
        {
            List<FireFormInterfaces.Forms2021.I_1099_SA> formsToOperate = ExtractOperableItems(forms);

            // Input with no matching form fails here, before the template is opened.
            if (formsToOperate.Count == 0)
            {
                throw new Exception("No printable forms found");

            }

            var formsDataSource = new List<List<FieldData>>();

            foreach (FireFormInterfaces.Forms2021.I_1099_SA form in formsToOperate)
            {
                // Each kept item must be the concrete RalriTo.Forms2021._1099_SA: the as-cast
                // gives null for any other implementation, and the ToFieldData call then throws.
                var currentForm = form as RalriTo.Forms2021._1099_SA;
                formsDataSource.Add(currentForm.ToFieldData());
            }

            // ConformedPrinted repeats each form in all three slots of its own page; other kinds
            // pack successive forms three per page.
            List<List<FieldData>> equalizedData = FillFormsData(formsDataSource, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.ConformedPrinted);

            var assembly = Assembly.GetExecutingAssembly();
            var stream = assembly.GetManifestResourceStream(RESOURCE_NAME);
            
            Generate gen = new Generate(stream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.VOID);

            foreach (List<FieldData> fData in equalizedData)
            {                
                gen.ApplyDataToPage(fData);
            }

           
            // Generate saves to a path, so the output passes through a temporary file that is read
            // into memory and then deleted.
            string tempOutput = Path.GetTempFileName();

            gen.Save(tempOutput);

            var memoryStream = new MemoryStream(File.ReadAllBytes(tempOutput));
            // The caller reads the returned stream from its start.
            memoryStream.Position = 0;

            File.Delete(tempOutput);

            return memoryStream;
        }

        public void Print(List<Object> forms, PrintParameters parameters)
        {
            List<FireFormInterfaces.Forms2021.I_1099_SA> formsToOperate = ExtractOperableItems(forms);

            if (formsToOperate.Count == 0)
            {
                throw new Exception("No printable forms found");

            }

            var formsDataSource = new List<List<FieldData>>();

            foreach (FireFormInterfaces.Forms2021.I_1099_SA form in formsToOperate)
            {
                var currentForm = form as RalriTo.Forms2021._1099_SA;
                formsDataSource.Add(currentForm.ToFieldData());
            }

            List<List<FieldData>> equalizedData = FillFormsData(formsDataSource, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.ConformedPrinted);

            var assembly = Assembly.GetExecutingAssembly();
            var stream = assembly.GetManifestResourceStream(RESOURCE_NAME);
            
            Generate gen = new Generate(stream, parameters.IsDraft, parameters.PrintType== PrintParameters.PrintTypeEnum.VOID);

            foreach (List<FieldData> fData in equalizedData)
            {                
                gen.ApplyDataToPage(fData);
            }

            // Pages are saved as files whose paths go to Render together with the pre-printed
            // position and size offsets.
            List<string> outputFiles = gen.SaveToFiles();
            Render render = new Render(outputFiles, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);

            render.PrintPdf();
        }

        /// <summary>
        /// Builds one field list per page. Fields whose name contains '#' get the slot number
        /// appended, so each copy or form fills its own template field, while other names stay as
        /// they are. Cloning leaves the source lists unchanged.
        /// </summary>
        private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage, Boolean sameRecipientPerPage)
        {
            var filled = new List<List<FieldData>>();
            if (sameRecipientPerPage)
            {
                foreach (var formData in data)
                {
                    var fillForm = new List<FieldData>();
                    // With 3 slots, a field 'Amount#' becomes 'Amount#1', 'Amount#2' and
                    // 'Amount#3' on one page, and every field of the form is cloned three times.
                    for (int i = 1; i <= numberOfFormsPerPage; i++)
                    {
                        foreach (var f in formData)
                        {
                            var field = f.Clone();
                            if (field.Name.Contains("#"))
                                field.Name = field.Name + i;

                            fillForm.Add(field);
                        }
                    }

                    filled.Add(fillForm);
                }
            }
            else
            {
                int i = 1;
                var fillForm = new List<FieldData>();
                foreach (var formData in data)
                {
                    foreach (var f in formData)
                    {
                        var field = f.Clone();
                        if (field.Name.Contains("#"))
                            field.Name = field.Name + i;

                        fillForm.Add(field);
                    }

                    // With 7 forms and 3 slots, pages hold forms 1-3, then 4-6, then form 7 alone
                    // in slot 1; resetting to 0 before the increment restarts numbering at 1.
                    if (i >= numberOfFormsPerPage)
                    {
                        filled.Add(fillForm);
                        i = 0;
                        fillForm = new List<FieldData>();
                    }
                    i++;
                }

                // A partly filled last page is kept, but an empty list is never added.
                if (fillForm.Count > 0)
                {
                    filled.Add(fillForm);
                }
            }

            return filled;
        }
    }        
}
