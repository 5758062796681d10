/*
 * Declares the fields of one 1099-G record: payer and recipient contact details, the payment
 * boxes, federal withholding, two lettered sets of state data and the checkbox flags.
 */
namespace FireFormInterfaces.Forms2021
{
    /// <summary>
    /// A Form 1099-G record as its database operations class reads and writes it.
    /// </summary>
    public interface I_1099_G
    {
        long Id { get; set; }
        bool? VOID_ { get; set; }
        string PAYERS_city_ { get; set; }
        string PAYERS_state_ { get; set; }
        string PAYERS_country_code_ { get; set; }
        string PAYERS_postal_code_ { get; set; }
        string PAYERS_TIN_ { get; set; }
        string RECIPIENTS_TIN_ { get; set; }
        string RECIPIENTS_name_1_ { get; set; }
        string RECIPIENTS_name_2_ { get; set; }
        string RECIPIENTS_address_1_ { get; set; }
        string RECIPIENTS_city_ { get; set; }
        string RECIPIENTS_state_ { get; set; }
        string RECIPIENTS_country_ { get; set; }
        string RECIPIENTS_postal_code_ { get; set; }
        string Account_number_ { get; set; }
        decimal? Unemployment_compensation_ { get; set; }
        /// <summary>
        /// A whole number that is null when blank, unlike the decimal? amount boxes around it.
        /// </summary>
        int? Box2_amount_taxyear_ { get; set; }
        decimal? Taxable_grants_ { get; set; }
        decimal? RTAA_payments_ { get; set; }
        bool? CORRECTED_ { get; set; }
        decimal? Agriculture_payments_ { get; set; }
        decimal? Market_gain_ { get; set; }
        /// <summary>
        /// State_a1_, State_identification_a_ and State_tax_withheld_a_ form one state row and the
        /// b fields a second; each field may be null on its own.
        /// </summary>
        string State_a1_ { get; set; }
        string State_identification_a_ { get; set; }
        decimal? State_tax_withheld_a_ { get; set; }
        string State_b1_ { get; set; }
        string State_identification_b_ { get; set; }
        decimal? State_tax_withheld_b_ { get; set; }
        string RECIPIENTS_address_2_ { get; set; }
        string PAYERS_telephone_no_ { get; set; }
        string PAYERS_Name1_ { get; set; }
        string PAYERS_address1_ { get; set; }
        string PAYERS_address2_ { get; set; }
        decimal? StateLocal_Tax_RefundsCredits_ { get; set; }
        /// <summary>
        /// A null here answers false to IsGreaterThan and its siblings but counts as 0 when listed
        /// among the others; for example 100 against (null, 40) compares 100 with 40.
        /// </summary>
        decimal? Federal_tax_withheld_ { get; set; }
        /// <summary>
        /// Three states: checked, cleared, or null when untouched.
        /// </summary>
        bool? trade_business_income_ { get; set; }
        bool? _2nd_TIN_not_ { get; set; }
        string PAYERS_email_ { get; set; }
        string RECIPIENTS_email_ { get; set; }
        string RECIPIENTS_phone_ { get; set; }
    }
}
