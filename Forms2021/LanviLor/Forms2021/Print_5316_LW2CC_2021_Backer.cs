/*
 * Renders W-2C forms onto an embedded PDF template, either as a returned PDF stream or as files
 * sent to a renderer. Input objects are filtered to IW_2C, converted to field lists, and grouped
 * by FillFormsData into page lists whose '#' field names carry a position number. Each page list
 * is applied in order to a Generate built over the template. FORMS_PER_PAGE is 0 here, which
 * changes how the Copy C branch of FillFormsData behaves.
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
     Print("5316_LW2CC-2021-Backer.pdf")]
    public class Print_5316_LW2CC_2021_Backer: IPrint
    {
        /// <summary>
        /// Manifest resource name of the template, read from the executing assembly.
        /// </summary>
        public const string RESOURCE_NAME = "23d1be9c-9e56-459a-975d-23ce41b87269";
        /// <summary>
        /// At 0, the Copy C branch of FillFormsData runs its copy loop zero times and gives one
        /// empty field list per form. The other branch still closes a page after each form, because
        /// cnt starts at 1, which is already &gt;= 0.
        /// </summary>
        public const int FORMS_PER_PAGE = 0;
        /// <summary>
        /// Filters by runtime type, so derived classes and implementers of IW_2C pass, and order is
        /// kept. A null entry throws NullReferenceException.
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
            // The explicit cast in the foreach requires each item to be a RalriTo W_2C, whose
            // ToFieldData supplies the fields.
            foreach (RalriTo.Forms2021.W_2C form in operableForms)
                preparedData.Add(form.ToFieldData());

            List<List<FieldData>> data = FillFormsData(preparedData, FORMS_PER_PAGE,(parameters.FormKind == PrintParameters.FormKindEnum.CopyC)?true:false);
            var asm = Assembly.GetExecutingAssembly();
            var stream = asm.GetManifestResourceStream(RESOURCE_NAME); ;
            // The last argument is true only for the Copy print type, and IsDraft is passed
            // through unchanged.
            var generator = new Generate(stream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.Copy);
            foreach (var form in data)
            {
                generator.ApplyDataToPage(form);
            }
            string tempFName = Path.GetTempFileName();
            generator.Save(tempFName);

            // Copies the saved temp file into memory and deletes the file, so the caller owns only
            // the stream, which is positioned at its start.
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
            // Pages are written to files rather than to one PDF, and Render then prints them using
            // the pre-printed offsets.
            List<string> filenames = generator.SaveToFiles();

            var fileRenderer = new Render(filenames, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);
            fileRenderer.PrintPdf();
        }
        /// <summary>
        /// Clones every field, so the caller's lists keep their original names. A '#' name such as
        /// Box# becomes Box#1 for the first form on a page, Box#2 for the second, and so on.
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
                    if (cnt >= numberOfFormsPerPage)
                    {
                        generatedData.Add(newFieldData);
                        cnt = 0;
                        newFieldData = new List<FieldData>();
                    }
                    cnt++;
                }
                // Keeps a last, partly filled page. With FORMS_PER_PAGE at 0, the list is always
                // empty here.
                if (newFieldData.Count > 0)
                    generatedData.Add(newFieldData);
            }
            return generatedData;
        }
    }
}
