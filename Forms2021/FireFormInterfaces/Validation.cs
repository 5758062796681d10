namespace FireFormInterfaces
{
    /// <summary>
    /// A form record that checks itself before it is filed.
    /// </summary>
    public interface IFormValidation
    {
        ValidationResult Validate();
    }

    /// <summary>
    /// The result of a record's Validate(): its Id, whether it passed, and the errors by field.
    /// </summary>
    public class ValidationResult
    {
        public ValidationResult(long id, bool isValid, string errors)
        {
            Id = id;
            IsValid = isValid;
            Errors = errors;
        }

        public long Id { get; }
        public bool IsValid { get; }
        public string Errors { get; }
    }

    /// <summary>
    /// The outcome of one check of one field.
    /// </summary>
    public class ValidatorResult
    {
        public ValidatorResult(bool isValid, string message, string field)
        {
            IsValid = isValid;
            Message = message;
            Field = field;
        }

        public bool IsValid { get; }
        public string Message { get; }
        public string Field { get; }
    }

    /// <summary>
    /// The payer (employer, trustee, issuer...) part of a form.
    /// </summary>
    public interface IFireFormPayer
    {
        string TinNumber { get; set; }
        string Name { get; set; }
        string StreetAddress { get; set; }
        string StreetAddress2 { get; set; }
        string City { get; set; }
        string State { get; set; }
        string PostalCode { get; set; }
        string Country { get; set; }
        string PhoneNumber { get; set; }
        string Email { get; set; }
    }

    /// <summary>
    /// The recipient (employee, participant, borrower...) part of a form.
    /// </summary>
    public interface IFireFormRecipient
    {
        string TinNumber { get; set; }
        string FirstName { get; set; }
        string MiddleName { get; set; }
        string LastName { get; set; }
        string Suffix { get; set; }
        string StreetAddress1 { get; set; }
        string StreetAddress2 { get; set; }
        string City { get; set; }
        string State { get; set; }
        string PostalCode { get; set; }
        string Country { get; set; }
        string PhoneNumber { get; set; }
        string Email { get; set; }
    }
}
