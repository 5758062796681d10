/*
 * Puts 5498-ESA forms three to a page on the embedded resource, returning a PDF stream or passing
 * saved files to Render. Matching objects are converted to FieldData lists. FillFormsData lays
 * them into pages by appending a slot number from 1 to 3 to "#" fields, and Generate applies each
 * page list in order. The Multiple form kind repeats one recipient in all three slots instead of
 * placing different forms side by side.
 */
using FireFormInterfaces;
using FireFormInterfaces.Forms2021;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;

using System.Linq;
using FireFormCode;
using RalriTo.Forms2021;

namespace LanviLor.Forms2021
{
  [FormType("5498-ESA")]
  [FormYear(2021)]
  [Print("5127_L58ESAB-5498ESA-2021-OUTPUT.pdf")]
  public class Print_5127_L58ESAB_5498ESA_2021_OUTPUT : IPrint
  {
    public const string RESOURCE_NAME = "e262b8e2-0e03-4fdf-850d-8ecbee5914c8";
    /// <summary>
    /// Three slots per page: page lists hold fields for slots 1, 2 and 3, so any "#" field name
    /// gains one of those digits.
    /// </summary>
    public const int FORMS_PER_PAGE = 3;

    /// <summary>
    /// Filters by runtime type, keeping order; objects not implementing I_5498_ESA are skipped
    /// silently.
    /// </summary>
    public List<I_5498_ESA> ExtractOperableItems(List<object> objects)
    {
      var myType = typeof(I_5498_ESA);
      var filtereditems = objects.Where(q => myType.IsAssignableFrom(q.GetType()));
      var results = filtereditems.Select(q => (I_5498_ESA)q).ToList();

      return results;
    }

    public Stream PrintToPDF(List<object> forms, PrintParameters parameters)
    {
      var safeItems = ExtractOperableItems(forms);
      if (safeItems.Count == 0)
      {
        throw new Exception("No printable forms found");
      }

      List<List<FieldData>> data = new List<List<FieldData>>();

      foreach (var item in safeItems)
      {
        RalriTo.Forms2021._5498_ESA frm = item as RalriTo.Forms2021._5498_ESA;
        data.Add(frm.ToFieldData());
      }

      // Multiple turns on repeat mode, where one form per page is copied into all three slots;
      // otherwise forms are packed three per page.
      var dataWithAddedInfo = FillFormsData(data, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.Multiple);


      var assembly = Assembly.GetExecutingAssembly();
      var stream = assembly.GetManifestResourceStream(RESOURCE_NAME);

      Generate generator = new Generate(stream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.Normal);
      foreach (var item in dataWithAddedInfo)
      {
        generator.ApplyDataToPage(item);
      }
      var tempFileName = Path.GetTempFileName();
      generator.Save(tempFileName);


      // The saved temp file's bytes back a MemoryStream rewound to 0 so the caller reads from the
      // start, and the file is then removed.
      var outputStream = new MemoryStream(File.ReadAllBytes(tempFileName));
      outputStream.Position = 0;

      File.Delete(tempFileName);

      return outputStream;
    }

    public void Print(List<object> forms, PrintParameters parameters)
    {
      var safeItems = ExtractOperableItems(forms);
      if (safeItems.Count == 0)
      {
        throw new Exception("No printable forms found");
      }

      List<List<FieldData>> data = new List<List<FieldData>>();

      foreach (var item in safeItems)
      {
        RalriTo.Forms2021._5498_ESA frm = item as RalriTo.Forms2021._5498_ESA;
        data.Add(frm.ToFieldData());
      }

      var dataWithAddedInfo = FillFormsData(data, FORMS_PER_PAGE, parameters.FormKind == PrintParameters.FormKindEnum.Multiple);


      var assembly = Assembly.GetExecutingAssembly();
      var stream = assembly.GetManifestResourceStream(RESOURCE_NAME);

      Generate generator = new Generate(stream, parameters.IsDraft, parameters.PrintType == PrintParameters.PrintTypeEnum.Normal);
      foreach (var item in dataWithAddedInfo)
      {
        generator.ApplyDataToPage(item);
      }
      var pdfList = generator.SaveToFiles();

      Render renderer = new Render(pdfList, parameters.PrePrintedOffset, parameters.PrePrintedSizeOffset);
      renderer.PrintPdf();
    }

    private List<List<FieldData>> FillFormsData(List<List<FieldData>> data, int numberOfFormsPerPage, bool sameRecipientPerPage)
    {
      List<List<FieldData>> result = new List<List<FieldData>>();

      if (sameRecipientPerPage == true)
      {
        foreach (var item in data)
        {
          List<FieldData> tmp = new List<FieldData>();

          // Repeat mode example: a form with fields "Name#" and "Year" yields a page list of
          // Name#1, Year, Name#2, Year, Name#3, Year; fields without "#" are repeated unchanged.
          for (int pos = 1; pos <= numberOfFormsPerPage; pos++)
          {
            foreach (var fld in item)
            {
              FieldData fl = fld.Clone();
              if (fl.Name.Contains("#"))
              {
                fl.Name = fl.Name + pos;
              }
              tmp.Add(fl);
            }
          }
          result.Add(tmp);
        }
      }
      else
      {
        int cr = 1;
        List<FieldData> tmp = new List<FieldData>();
        foreach (var item in data)
        {
          foreach (var fld in item)
          {
            FieldData fl = fld.Clone();
            if (fl.Name.Contains("#"))
            {
              fl.Name = fl.Name + cr;
            }
            tmp.Add(fl);
          }
          // Pack mode example: 4 forms fill slots 1, 2 and 3 on page one, then form 4 takes slot 1
          // and is still in tmp when the loop ends.
          if (cr >= numberOfFormsPerPage)
          {
            result.Add(tmp);
            cr = 0;
            tmp = new List<FieldData>();
          }
          cr++;
        }
        // Adds that unfinished last page, so 4 forms make two pages, the second holding only slot
        // 1.
        if (tmp.Count > 0)
        {
          result.Add(tmp);
        }
      }


      return result;
    }

  }
}
