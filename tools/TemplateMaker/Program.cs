using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using FireFormInterfaces;
using LanviLor;

namespace TemplateMaker
{
    /// <summary>
    /// Writes Forms2021/Templates/&lt;RESOURCE_NAME&gt;.pdf for every print class (IPrint) of the
    /// library whose data class is in: a page titled with the form, holding a field for each name
    /// the data class's ToFieldData() gives, in FORMS_PER_PAGE slots. Templates that exist are
    /// kept unless --force is given.
    /// Run from the project root: dotnet build tools/TemplateMaker, then
    /// mono &lt;output&gt;/TemplateMaker.exe [Forms2021/Templates] [--force]
    /// </summary>
    public static class Program
    {
        public static int Main(string[] args)
        {
            string folder = args.FirstOrDefault(a => !a.StartsWith("--")) ?? Path.Combine("Forms2021", "Templates");
            bool force = args.Contains("--force");
            Directory.CreateDirectory(folder);
            FireFormCode.Generate.FontResolver.Register();

            Assembly library = typeof(IPrint).Assembly;
            Type[] types = library.GetTypes();
            int written = 0;
            foreach (Type print in types.Where(t => t.IsClass && !t.IsAbstract && typeof(IPrint).IsAssignableFrom(t)).OrderBy(t => t.Name))
            {
                var resource = (string)print.GetField("RESOURCE_NAME")?.GetValue(null);
                var slots = (int?)print.GetField("FORMS_PER_PAGE")?.GetValue(null);
                Type dataInterface = print.GetMethod("ExtractOperableItems")?.ReturnType.GetGenericArguments().FirstOrDefault();
                Type data = types.FirstOrDefault(t => t.IsClass && !t.IsAbstract && dataInterface != null && dataInterface.IsAssignableFrom(t) && t.GetMethod("ToFieldData") != null);
                if (resource == null || slots == null || data == null)
                {
                    Console.WriteLine("skipped " + print.Name + ": no RESOURCE_NAME, FORMS_PER_PAGE or data class");
                    continue;
                }
                string path = Path.Combine(folder, resource + ".pdf");
                if (File.Exists(path) && !force)
                    continue;

                var names = new List<KeyValuePair<string, bool>>();
                foreach (FieldData field in (List<FieldData>)data.GetMethod("ToFieldData").Invoke(Activator.CreateInstance(data), null))
                    names.Add(new KeyValuePair<string, bool>(field.Name, field is FieldDataBool));
                string title = "Form " + print.GetCustomAttribute<FormTypeAttribute>()?.FormType + " (2021)   "
                    + Path.GetFileNameWithoutExtension(print.GetCustomAttribute<PrintAttribute>()?.FileName);
                TemplateWriter.Write(path, title, names, slots.Value);
                Console.WriteLine("wrote " + path + " for " + print.Name + " (" + data.Name + ", " + slots + " a page)");
                written++;
            }
            Console.WriteLine(written + " templates written");
            return 0;
        }
    }
}
