/*
 * Turns 1099-SA form objects into named field values, groups them into pages and fills an embedded
 * PDF template with one page per group. Both entry points run the same steps in order: filter with
 * ExtractOperableItems, convert with ToFieldData, batch through FillFormsData, load the template,
 * then apply each batch with ApplyDataToPage. PrintToPDF returns a stream, while Print saves page
 * files and passes them to Render.
 */
using FireFormInterfaces;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;

namespace LanviLor.Forms2021
{
    [PrintAttribute("5125_LSAC-1099SA-2021-Backer.pdf"), FormTypeAttribute("1099-SA"), FormYearAttribute((Int16)2021)]
    public class Print_5125_LSAC_1099SA_2021_Backer : IPrint
    {
        /// <summary>
        /// Manifest resource name of the template in the executing assembly; it must match an
        /// embedded resource exactly.
        /// </summary>
        public const string RESOURCE_NAME = "399592cd-518b-4db7-8bb7-dbaaace71045";
        /// <summary>
        /// Zero slots per page. With ConformedPrinted the copy loop never runs, so each form yields
        /// an empty page list. Otherwise the batch check passes after every form, which gives one
        /// form per page in slot 1.
        /// </summary>
        public const int FORMS_PER_PAGE = 0;

        /// <summary>
        /// Keeps, in input order, each object whose runtime type implements I_1099_SA; a null entry
        /// throws at GetType.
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
                // Each kept item must be the concrete RalriTo.Forms2021._1099_SA, because the
                // as-cast gives null otherwise and ToFieldData then throws.
                var currentForm = form as RalriTo.Forms2021._1099_SA;
                formsDataSource.Add(currentForm.ToFieldData());
            }

            // ConformedPrinted selects the repeat-per-recipient branch of FillFormsData; any other
            // kind selects batching.
            List<List<FieldData>> equalizedData = FillFormsData(formsDataSource, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.ConformedPrinted);

            var assembly = Assembly.GetExecutingAssembly();
            var stream = assembly.GetManifestResourceStream(RESOURCE_NAME);
            
            Generate gen = new Generate(stream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.VOID);

            foreach (List<FieldData> fData in equalizedData)
            {                
                gen.ApplyDataToPage(fData);
            }

           
            // Generate saves to a path, so the output is read back from a temporary file into
            // memory and the file is deleted.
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

            // Pages are saved as files whose paths go to Render with the pre-printed offsets.
            List<string> outputFiles = gen.SaveToFiles();
            Render render = new Render(outputFiles, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);

            render.PrintPdf();
        }

        /// <summary>
        /// Builds one field list per page. Fields whose name contains '#' get the slot number
        /// appended, and cloning keeps the renaming out of the source lists.
        /// </summary>
        private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage, Boolean sameRecipientPerPage)
        {
            var filled = new List<List<FieldData>>();
            if (sameRecipientPerPage)
            {
                foreach (var formData in data)
                {
                    var fillForm = new List<FieldData>();
                    // With 0 slots, 1 <= 0 is false at once, so no field is copied and the page
                    // list stays empty.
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

                    // With 0 slots, 1 >= 0 holds after every form, so each form becomes its own
                    // page with its '#' fields suffixed 1; i is reset to 0 and then incremented
                    // back to 1.
                    if (i >= numberOfFormsPerPage)
                    {
                        filled.Add(fillForm);
                        i = 0;
                        fillForm = new List<FieldData>();
                    }
                    i++;
                }

                // With 0 slots every form is emitted inside the loop, so this list is empty here
                // and nothing more is added.
                if (fillForm.Count > 0)
                {
                    filled.Add(fillForm);
                }
            }

            return filled;
        }
    }        
}
