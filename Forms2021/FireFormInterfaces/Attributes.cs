using System;

namespace FireFormInterfaces
{
    /// <summary>
    /// The IRS form type a class serves, such as "W-2C" or "1099-SA".
    /// </summary>
    [AttributeUsage(AttributeTargets.Class | AttributeTargets.Interface, Inherited = false)]
    public class FormTypeAttribute : Attribute
    {
        public FormTypeAttribute(string formType)
        {
            FormType = formType;
        }

        public string FormType { get; }
    }

    /// <summary>
    /// The tax year a class serves.
    /// </summary>
    [AttributeUsage(AttributeTargets.Class | AttributeTargets.Interface, Inherited = false)]
    public class FormYearAttribute : Attribute
    {
        public FormYearAttribute(short year)
        {
            Year = year;
        }

        public short Year { get; }
    }

    /// <summary>
    /// Marks a print class and names the PDF template it fills.
    /// </summary>
    [AttributeUsage(AttributeTargets.Class, Inherited = false)]
    public class PrintAttribute : Attribute
    {
        public PrintAttribute(string fileName)
        {
            FileName = fileName;
        }

        public string FileName { get; }
    }

    /// <summary>
    /// Marks a form's data class.
    /// </summary>
    [AttributeUsage(AttributeTargets.Class, Inherited = false)]
    public class DataObjectAttribute : Attribute
    {
    }

    /// <summary>
    /// Names the database operations class that stores a data class.
    /// </summary>
    [AttributeUsage(AttributeTargets.Class, Inherited = false)]
    public class DataOperationClassAttribute : Attribute
    {
        public DataOperationClassAttribute(Type operationClass)
        {
            OperationClass = operationClass;
        }

        public Type OperationClass { get; }
    }

    /// <summary>
    /// Marks a form's database operations class.
    /// </summary>
    [AttributeUsage(AttributeTargets.Class, Inherited = false)]
    public class DataOperationsAttribute : Attribute
    {
    }

    /// <summary>
    /// Tax years, as FormYearAttribute takes them.
    /// </summary>
    public static class Year
    {
        public const short TY2021 = 2021;
    }

    /// <summary>
    /// Form type names, as FormTypeAttribute takes them.
    /// </summary>
    public static class FormTypesString
    {
        public static class FormTypes
        {
            public const string W_2G = "W-2G";
        }
    }
}
