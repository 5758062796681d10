/*
 * Prints 2021 1099-SA records onto PDF templates embedded in this assembly, through two IPrint
 * classes that differ only in their template resource and in how many forms share a page (1 in the
 * first class, 3 in the second). Each entry point keeps the inputs assignable to I_1099_SA, turns
 * each into a FieldData list, groups those lists into pages with FillFormsData, and applies the
 * pages in order to a Generate built from the template stream. PrintToPDF returns the result as an
 * in-memory stream, while Print saves it to files and hands them to Render.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using MuPDF.NET;
using Color = System.Drawing.Color;
using Document = MuPDF.NET.Document;
using System.IO;
using FireFormInterfaces.Forms2021;
using RalriTo.Forms2021;
using System.Reflection;
using FireFormInterfaces;
using Formatter = Forms2021_SharedCode.Formatter;
using Forms2021_SharedCode;

namespace LanviLor.Forms2021
{
	/// <summary>
	/// One-form-per-page printer; its attributes tie it to form type 1099-SA, year 2021 and the
	/// named PDF.
	/// </summary>
	[FormType("1099-SA")]
    [FormYear(2021)]
    [Print("5124_LSAA_B-1099SA-2021-Backer-FrVwng.pdf")]
    public class Print_5124_LSAA_B_1099SA_2021_Backer_FrVwng : IPrint
    {
        
	/// <summary>
	/// Name of the manifest resource the template stream is loaded from; it has to match a resource
	/// embedded in this assembly.
	/// </summary>
	public const string RESOURCE_NAME = "fc476640-69f4-4b86-903b-7e7bc29b1f21";
		public const int FORMS_PER_PAGE = 1;
		/// <summary>
		/// Keeps, in input order, every object whose runtime type implements I_1099_SA and drops
		/// the rest, so a list of mixed form types can be passed in.
		/// </summary>
		public List<I_1099_SA> ExtractOperableItems(List<object> objects)
		{
			var formType = typeof(I_1099_SA);
			return objects.Where(q => formType.IsAssignableFrom(q.GetType())).Select(q=> (I_1099_SA)q).ToList();
		}

        public Stream PrintToPDF(List<object> forms, PrintParameters parameters)
		{
			var formsQueue = ExtractOperableItems(forms);
			if (formsQueue.Count == 0)
			{
				throw new System.Exception("No printable forms found");
			}

			var data = new List<List<FieldData>>();
			foreach (var form in formsQueue)
			{
				var f = form as _1099_SA;
				data.Add(f.ToFieldData());
			}
			// IrsCopies selects the mode where each record gets a page of its own, repeated
			// numberOfFormsPerPage times; any other kind packs consecutive records onto shared
			// pages.
			var document = FillFormsData(data,FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.IrsCopies);
			var assembly = Assembly.GetExecutingAssembly();
			var stream = assembly.GetManifestResourceStream(RESOURCE_NAME);
			// The last two arguments come from IsDraft and from whether the print type is English;
			// pages are applied in the order FillFormsData returned them.
			Generate gen = new Generate(stream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.English);
			foreach (var item in document)
			{
					gen.ApplyDataToPage(item);
			}
			
			// Generate saves to a path, so the PDF goes through a temp file: its bytes are read
			// into a MemoryStream, rewound to position 0 for the caller, and the file is deleted
			// before returning.
			string tempFile = Path.GetTempFileName();
			gen.Save(tempFile);
			var _ret = new MemoryStream(File.ReadAllBytes(tempFile));
			_ret.Position = 0;
			File.Delete(tempFile);
			return _ret;
		}
		
		public void Print(List<object> forms, PrintParameters parameters)
		{
		    var formsQueue = ExtractOperableItems(forms);
			if (formsQueue.Count == 0)
			{
				throw new System.Exception("No printable forms found");
			}

			var data = new List<List<FieldData>>();
			foreach (var form in formsQueue)
			{
				var f = form as _1099_SA;
				data.Add(f.ToFieldData());
			}
			var document = FillFormsData(data,FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.IrsCopies);
			var assembly = Assembly.GetExecutingAssembly();
			var stream = assembly.GetManifestResourceStream(RESOURCE_NAME);
			Generate gen = new Generate(stream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.English);
			foreach (var item in document)
			{
					gen.ApplyDataToPage(item);
			}
			// The output stays in the files SaveToFiles returns, which Render receives together
			// with the pre-printed offset and size offset.
			var filesToLoad = gen.SaveToFiles();
			
			Render render = new Render(filesToLoad,parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);
			render.PrintPdf();
        }

		/// <summary>
		/// Turns one field list per record into one field list per page. Names containing '#' get a
		/// slot number appended so that forms sharing a page fill separate template fields; other
		/// names are kept as they are. Empty data yields no pages.
		/// </summary>
		private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage, bool sameRecipientPerPage)
		{
			var result = new List<List<FieldData>>();
			if (sameRecipientPerPage)
			{
				foreach (var rec in data)
				{
					var perPage = new List<FieldData>();
					for (int i = 1; i <= numberOfFormsPerPage; i++)
					{
						foreach (var field in rec)
						{
							var newField = field.Clone();
							if (newField.Name.Contains("#")) newField.Name = newField.Name + i;
							perPage.Add(newField);
						}
					}
					result.Add(perPage);
				}
			}
			else
			{
				// curCount is the slot the next record takes, from 1 to numberOfFormsPerPage; it
				// is set to 0 when a page closes so that the increment below brings it back to 1.
				var curCount = 1;
				var perPage = new List<FieldData>();
				foreach (var rec in data)
				{
					foreach (var field in rec)
					{
						var newField = field.Clone();
						if (newField.Name.Contains("#")) newField.Name = newField.Name + curCount;
						perPage.Add(newField);
					}

					if (curCount == numberOfFormsPerPage)
					{
						result.Add(perPage);
						curCount = 0;
						perPage = new List<FieldData>();
					}

					curCount++;
				}
				
				// Adds the last, partly filled page; when the record count is an exact multiple of
				// the page size, this list is empty and is skipped.
				if(perPage.Count > 0) result.Add(perPage);
			}

			return result;
		}
    }
	
    /// <summary>
    /// Three-forms-per-page printer; apart from its resource and FORMS_PER_PAGE, it runs the same
    /// steps as the class above.
    /// </summary>
    [FormType("1099-SA")]
    [FormYear(2021)]
    [Print("5124_LSAA_B-1099SA-2021-OUTPUT.pdf")]
    public class Print_5124_LSAA_B_1099SA_2021_OUTPUT : IPrint
    {
        
	public const string RESOURCE_NAME = "db03c807-694c-4ce6-8198-11e0951efff0";
		public const int FORMS_PER_PAGE = 3;
		public List<I_1099_SA> ExtractOperableItems(List<object> objects)
		{
			var formType = typeof(I_1099_SA);
			return objects.Where(q => formType.IsAssignableFrom(q.GetType())).Select(q=> (I_1099_SA)q).ToList();
		}
		
		public Stream PrintToPDF(List<object> forms, PrintParameters parameters)
		{
			var formsQueue = ExtractOperableItems(forms);
			if (formsQueue.Count == 0)
			{
				throw new System.Exception("No printable forms found");
			}

			var data = new List<List<FieldData>>();
			foreach (var form in formsQueue)
			{
				var f = form as _1099_SA;
				data.Add(f.ToFieldData());
			}
			// With 3 per page, IrsCopies gives each record a page of three numbered copies, so a
			// field named 'X#' is filled as 'X#1', 'X#2' and 'X#3'; otherwise records share pages
			// three at a time.
			var document = FillFormsData(data,FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.IrsCopies);
			var assembly = Assembly.GetExecutingAssembly();
			var stream = assembly.GetManifestResourceStream(RESOURCE_NAME);
			Generate gen = new Generate(stream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.English);
			foreach (var item in document)
			{
					gen.ApplyDataToPage(item);
			}
			
			string tempFile = Path.GetTempFileName();
			gen.Save(tempFile);
			var _ret = new MemoryStream(File.ReadAllBytes(tempFile));
			_ret.Position = 0;
			File.Delete(tempFile);
			return _ret;
		}
		
		public void Print(List<object> forms, PrintParameters parameters)
		{
		    var formsQueue = ExtractOperableItems(forms);
			if (formsQueue.Count == 0)
			{
				throw new System.Exception("No printable forms found");
			}

			var data = new List<List<FieldData>>();
			foreach (var form in formsQueue)
			{
				var f = form as _1099_SA;
				data.Add(f.ToFieldData());
			}
			var document = FillFormsData(data,FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.IrsCopies);
			var assembly = Assembly.GetExecutingAssembly();
			var stream = assembly.GetManifestResourceStream(RESOURCE_NAME);
			Generate gen = new Generate(stream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.English);
			foreach (var item in document)
			{
					gen.ApplyDataToPage(item);
			}
			var filesToLoad = gen.SaveToFiles();
			
			Render render = new Render(filesToLoad,parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);
			render.PrintPdf();
        }

		private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage, bool sameRecipientPerPage)
		{
			var result = new List<List<FieldData>>();
			if (sameRecipientPerPage)
			{
				foreach (var rec in data)
				{
					var perPage = new List<FieldData>();
					for (int i = 1; i <= numberOfFormsPerPage; i++)
					{
						foreach (var field in rec)
						{
							var newField = field.Clone();
							if (newField.Name.Contains("#")) newField.Name = newField.Name + i;
							perPage.Add(newField);
						}
					}
					result.Add(perPage);
				}
			}
			else
			{
				var curCount = 1;
				var perPage = new List<FieldData>();
				foreach (var rec in data)
				{
					foreach (var field in rec)
					{
						var newField = field.Clone();
						if (newField.Name.Contains("#")) newField.Name = newField.Name + curCount;
						perPage.Add(newField);
					}

					// With 5 records in packing mode, records 1 to 3 take slots 1, 2 and 3 and
					// close the first page here, and records 4 and 5 take slots 1 and 2 and are
					// added after the loop.
					if (curCount == numberOfFormsPerPage)
					{
						result.Add(perPage);
						curCount = 0;
						perPage = new List<FieldData>();
					}

					curCount++;
				}
				
				if(perPage.Count > 0) result.Add(perPage);
			}

			return result;
		}
    }
}
