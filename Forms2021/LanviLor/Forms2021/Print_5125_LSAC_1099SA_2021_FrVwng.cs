/*
 * Supplies two IPrint printers for 2021 1099-SA records, one for the front template and one for
 * the backer template, each loading its own embedded resource and placing one form per page. Both
 * run the same pipeline: filter the inputs to I_1099_SA, convert each record to FieldData, group
 * the records into pages, fill the template through Generate, then either return an in-memory PDF
 * stream or render saved files. The classes share no state, and each call builds a fresh Generate.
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
	/// Front-layout printer; the attribute values name the form type, tax year and PDF it handles.
	/// </summary>
	[FormType("1099-SA")]
    [FormYear(2021)]
    [Print("5125_LSAC-1099SA-2021-FrVwng.pdf")]
    public class Print_5125_LSAC_1099SA_2021_FrVwng : IPrint
    {
        
	/// <summary>
	/// Looked up with GetManifestResourceStream on the executing assembly, so the template must be
	/// embedded here under exactly this name.
	/// </summary>
	public const string RESOURCE_NAME = "b51d8c81-a6f2-4f61-9b79-300d8f85053c";
		/// <summary>
		/// Because this is 1, both FillFormsData modes give the same pages: one per record, with
		/// every '#' field suffixed by 1.
		/// </summary>
		public const int FORMS_PER_PAGE = 1;
		public List<I_1099_SA> ExtractOperableItems(List<object> objects)
		{
			var formType = typeof(I_1099_SA);
			// IsAssignableFrom on the runtime type accepts any implementer of the interface,
			// including subclasses, not only exact matches.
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
				// Each kept form is cast to the concrete _1099_SA to reach ToFieldData; data keeps
				// the input order, which becomes the page order.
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
			
			// The stream returned below wraps the byte array read from this file, so the file can
			// be deleted without affecting the caller.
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
			// Print differs from PrintToPDF from here on: the output goes to files, which Render
			// gets along with the parameters' pre-printed offset and size offset before PrintPdf.
			var filesToLoad = gen.SaveToFiles();
			
			Render render = new Render(filesToLoad,parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);
			render.PrintPdf();
        }

		/// <summary>
		/// The grouping is the same as in the other printers; at one form per page, a record with
		/// fields 'A#' and 'B' yields a page holding 'A#1' and 'B' in either mode.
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
				// For one record at page size 1, the record fills slot 1, the check below closes
				// the page at once, curCount drops to 0, and the increment restores 1 for the next
				// record.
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
				
				// At page size 1 this list is always empty here, since every record closes its own
				// page.
				if(perPage.Count > 0) result.Add(perPage);
			}

			return result;
		}
    }
	
    /// <summary>
    /// Backer-layout printer; it matches the front printer except for its PDF name and resource.
    /// </summary>
    [FormType("1099-SA")]
    [FormYear(2021)]
    [Print("5125_LSAC-1099SA-2021-Backer-FrVwng.pdf")]
    public class Print_5125_LSAC_1099SA_2021_Backer_FrVwng : IPrint
    {
        
	public const string RESOURCE_NAME = "f5ac609d-d771-4e63-837f-70c3305be924";
		public const int FORMS_PER_PAGE = 1;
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
			// IrsCopies picks the page-per-record mode, but at one form per page that mode returns
			// the same pages as packing, so the flag leaves this class's output unchanged.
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
			// The draft and English settings are fixed when Generate is constructed, before any
			// page is applied.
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
					// This loop runs once, so each record's fields appear once on its page.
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

					if (curCount == numberOfFormsPerPage)
					{
						result.Add(perPage);
						curCount = 0;
						perPage = new List<FieldData>();
					}

					curCount++;
				}
				
				// As in the front printer, this never adds a page at page size 1.
				if(perPage.Count > 0) result.Add(perPage);
			}

			return result;
		}
    }
}
