/*
 * Declares the fields of one 1099-A record: lender and borrower contact details, the acquisition
 * date, the outstanding principal, the fair market value, the personal liability box and a
 * property description.
 */
namespace FireFormInterfaces.Forms2021
{
    /// <summary>
    /// A Form 1099-A record (acquisition or abandonment of secured property, 2021): the boxes of the form.
    /// </summary>
    public interface I_1099_A
    {
        long Id { get; set; }
        bool? VOID_ { get; set; }
        bool? CORRECTED_ { get; set; }
        string LENDERS_name1_ { get; set; }
        string LENDERS_name2_ { get; set; }
        string LENDERS_street_address1_ { get; set; }
        string LENDERS_street_address2_ { get; set; }
        string LENDERS_city_ { get; set; }
        string LENDERS_state_ { get; set; }
        string LENDERS_country_ { get; set; }
        string LENDERS_postal_code_ { get; set; }
        string LENDERS_telephone_number_ { get; set; }
        string LENDERS_email_ { get; set; }
        string LENDERS_TIN_ { get; set; }
        string BORROWERS_TIN_ { get; set; }
        string BORROWERS_name1_ { get; set; }
        string BORROWERS_name2_ { get; set; }
        string BORROWERS_address1_ { get; set; }
        string BORROWERS_address2_ { get; set; }
        string BORROWERS_city_ { get; set; }
        string BORROWERS_state_ { get; set; }
        string BORROWERS_country_ { get; set; }
        string BORROWERS_ZIP_ { get; set; }
        string BORROWERS_email_ { get; set; }
        string BORROWERS_phone_ { get; set; }
        string Account_number_ { get; set; }
        /// <summary>
        /// Null when no date was entered.
        /// </summary>
        System.DateTime? Date_lenders_acquisition_ { get; set; }
        /// <summary>
        /// Null when blank; a comparison such as
        /// Balance_principal_outstanding_.IsLessThan(Fair_market_value_) answers false whenever the
        /// balance is null, and counts a null value on the right as 0.
        /// </summary>
        decimal? Balance_principal_outstanding_ { get; set; }
        decimal? Fair_market_value_ { get; set; }
        /// <summary>
        /// True, false, or null when the box was left untouched.
        /// </summary>
        bool? Borrower_personally_liable_ { get; set; }
        string Description_property_ { get; set; }
    }
}
