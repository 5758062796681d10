using FireFormInterfaces;
using FireFormValidations;

namespace FireFormCode
{
    /// <summary>
    /// Checks that give a ValidatorResult for one field, valid or not.
    /// </summary>
    public static class Validators
    {
        /// <summary>
        /// Valid when a value was entered; otherwise the message "Required" against the field.
        /// </summary>
        public static ValidatorResult IsRequired(string value, string fieldName)
        {
            bool isValid = !value.IsEmpty();
            return new ValidatorResult(isValid, isValid ? "" : "Required", fieldName);
        }
    }
}
