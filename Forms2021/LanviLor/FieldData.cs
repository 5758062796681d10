using System;

namespace LanviLor
{
    /// <summary>
    /// One named value of a form, as a data class's ToFieldData() gives it and a PDF template's
    /// field of the same name takes it.
    /// </summary>
    public abstract class FieldData
    {
        public string Name { get; set; }

        /// <summary>
        /// The value as an object, for code that fills a field whatever its type.
        /// </summary>
        public abstract object ObjectValue { get; }

        /// <summary>
        /// A copy of the same type, name and value, so that renaming the copy leaves this one alone.
        /// </summary>
        public FieldData Clone()
        {
            return (FieldData)MemberwiseClone();
        }
    }

    public class FieldDataString : FieldData
    {
        public string Value { get; set; }
        public override object ObjectValue => Value;
    }

    public class FieldDataBool : FieldData
    {
        public bool? Value { get; set; }
        public override object ObjectValue => Value;
    }

    public class FieldDataDecimal : FieldData
    {
        public decimal? Value { get; set; }
        public override object ObjectValue => Value;
    }

    public class FieldDataDate : FieldData
    {
        public DateTime? Value { get; set; }
        public override object ObjectValue => Value;
    }

    public class FieldDataInt : FieldData
    {
        public int? Value { get; set; }
        public override object ObjectValue => Value;
    }
}
