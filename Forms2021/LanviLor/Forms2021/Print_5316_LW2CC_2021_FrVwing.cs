/*
 * Fills an embedded PDF template with W-2C data and produces either a PDF stream or printed
 * output. The input list is narrowed to IW_2C items, each is converted to field data, and
 * FillFormsData arranges the fields into pages, appending a position number to names containing
 * '#'. Every page list is applied in turn to a Generate over the template, whose draft and copy
 * flags come from PrintParameters. With FORMS_PER_PAGE at 1, there is one page per form.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;
using System.Reflection;
using FireFormInterfaces.Forms2021;
using FireFormInterfaces;

namespace LanviLor.Forms2021
{
    [FormType("W-2C"),
     FormYear(2021),
     Print("5316-LW2CC-2021-FrVwing.pdf")]
    public class Print_5316_LW2CC_2021_FrVwing: IPrint
    {
        /// <summary>
        /// Identifier of the embedded PDF template within the executing assembly.
        /// </summary>
        public const string RESOURCE_NAME = "2e345dd8-97d9-4e50-a73a-3da92507acc2";
        /// <summary>
        /// One form per page, so every '#' field name receives the suffix 1.
        /// </summary>
        public const int FORMS_PER_PAGE = 1;
        /// <summary>
        /// Type test on each element's runtime type. Order is kept, and a null element throws.
        /// </summary>
        public List<IW_2C> ExtractOperableItems(List<object> objects)
        {
            var formType = typeof(IW_2C);
            return objects.Where(q => formType.IsAssignableFrom(q.GetType())).Select(q => (IW_2C)q).ToList();
        }
        public Stream PrintToPDF(List<object> forms, PrintParameters parameters)
        {
            var operableForms = ExtractOperableItems(forms);
            if (operableForms.Count == 0)
                throw new Exception("No printable forms found");
            List<List<FieldData>> preparedData = new List<List<FieldData>>();
            // Cast to the concrete W_2C happens in the foreach and throws for any other IW_2C
            // implementation.
            foreach (RalriTo.Forms2021.W_2C form in operableForms)
                preparedData.Add(form.ToFieldData());

            // True only for Copy C, which takes the branch that duplicates a form within its page.
            List<List<FieldData>> data = FillFormsData(preparedData, FORMS_PER_PAGE,(parameters.FormKind == PrintParameters.FormKindEnum.CopyC)?true:false);
            var asm = Assembly.GetExecutingAssembly();
            var stream = asm.GetManifestResourceStream(RESOURCE_NAME); ;
            var generator = new Generate(stream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.Copy);
            foreach (var form in data)
            {
                generator.ApplyDataToPage(form);
            }
            string tempFName = Path.GetTempFileName();
            generator.Save(tempFName);

            // Reading the bytes before File.Delete frees the temp file while the stream keeps the
            // data. Position 0 is where the caller starts reading.
            MemoryStream ms = new MemoryStream(File.ReadAllBytes(tempFName));
            ms.Position = 0;
            File.Delete(tempFName);
            return ms;
        }
        public void Print(List<object> forms, PrintParameters parameters)
        {
            var operableForms = ExtractOperableItems(forms);
            if (operableForms.Count == 0)
                throw new Exception("No printable forms found");
            List<List<FieldData>> preparedData = new List<List<FieldData>>();
            foreach (RalriTo.Forms2021.W_2C form in operableForms)
                preparedData.Add(form.ToFieldData());

            List<List<FieldData>> data = FillFormsData(preparedData, FORMS_PER_PAGE, (parameters.FormKind == PrintParameters.FormKindEnum.CopyC) ? true : false);
            var asm = Assembly.GetExecutingAssembly();
            var stream = asm.GetManifestResourceStream(RESOURCE_NAME); ;
            var generator = new Generate(stream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.Copy);
            foreach (var form in data)
            {
                generator.ApplyDataToPage(form);
            }
            // Saves the pages to separate files, which Render then prints using the pre-printed
            // offsets.
            List<string> filenames = generator.SaveToFiles();

            var fileRenderer = new Render(filenames, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);
            fileRenderer.PrintPdf();
        }
        /// <summary>
        /// Each input form's fields are cloned into page lists. With two forms at 1 per page, the
        /// result holds two pages, each with '#' names ending in 1.
        /// </summary>
        private List<List<FieldData>> FillFormsData(List<List<FieldData>> data,int numberOfFormsPerPage, bool sameRecipientPerPage)
        {
            var generatedData = new List<List<FieldData>>();
            if (sameRecipientPerPage)
            {
                foreach (var form in data)
                {
                    var newFieldData = new List<FieldData>();
                    for (var i = 1; i <= numberOfFormsPerPage; i++)
                    {
                        foreach (var item in form)
                        {
                            var newItem = item.Clone();
                            if (newItem.Name.Contains("#"))
                                newItem.Name = newItem.Name + i;
                            newFieldData.Add(newItem);
                        }
                    }
                    generatedData.Add(newFieldData);
                }
            }
            else
            {
                var cnt = 1;
                var newFieldData = new List<FieldData>();
                foreach (var form in data)
                {
                    foreach (var item in form)
                    {
                        var newItem = item.Clone();
                        if (newItem.Name.Contains("#"))
                            newItem.Name = newItem.Name + cnt;
                        newFieldData.Add(newItem);
                    }
                    // Once cnt reaches the per-page limit, the page is stored and a fresh list
                    // begins. The reset to 0 followed by cnt++ numbers the next form 1.
                    if (cnt >= numberOfFormsPerPage)
                    {
                        generatedData.Add(newFieldData);
                        cnt = 0;
                        newFieldData = new List<FieldData>();
                    }
                    cnt++;
                }
                // A leftover, partly filled page is kept. At 1 per page, nothing is left over.
                if (newFieldData.Count > 0)
                    generatedData.Add(newFieldData);
            }
            return generatedData;
        }
    }
}
