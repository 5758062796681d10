/*
 * Declares the fields of one W-3C transmittal: the employer and contact details, the kinds of
 * payer and employer, and each wage and tax box as a pair of nullable amounts, one as previously
 * reported and one as corrected. Kind_of_Payer_ and Kind_of_Employer_ hold the one-letter codes
 * that IsSupportedPayerKind and IsSupportedEmployerKind accept.
 */
namespace FireFormInterfaces.Forms2021
{
    /// <summary>
    /// A Form W-3C record (transmittal of corrected wage and tax statements): the boxes of the form,
    /// each amount box as previously reported (_prev_) and correct information (_corr_).
    /// </summary>
    public interface IW_3C
    {
        long Id { get; set; }
        string Tax_year_ { get; set; }
        string Form_corrected_ { get; set; }
        string Employers_name_ { get; set; }
        string Employers_address1_ { get; set; }
        string Employers_address2_ { get; set; }
        string Employers_city_ { get; set; }
        string Employers_state_ { get; set; }
        string Employers_code_ { get; set; }
        string Employers_country_ { get; set; }
        string Employers_phone_ { get; set; }
        string Employers_email_ { get; set; }
        /// <summary>
        /// IsSupportedPayerKind accepts a blank value or exactly one of A, H, M, Q, X, F or R,
        /// compared case-sensitively, so "r" or " R" fails.
        /// </summary>
        string Kind_of_Payer_ { get; set; }
        /// <summary>
        /// IsSupportedEmployerKind accepts a blank value or one of F, S, T, Y or N; F is also a
        /// payer code, so each kind must be tested with its own check.
        /// </summary>
        string Kind_of_Employer_ { get; set; }
        bool? Thirdparty_sick_pay_ { get; set; }
        /// <summary>
        /// Null when no count was entered, which is distinct from 0.
        /// </summary>
        int? Number_of_W2c_ { get; set; }
        string Employers_FED_EIN_ { get; set; }
        string Establishment_number_ { get; set; }
        string Employers_incorrect_FED_EIN_ { get; set; }
        string Employers_state_ID_ { get; set; }
        string Incorrect_establishment_number_ { get; set; }
        /// <summary>
        /// Each _prev_/_corr_ pair holds the same box before and after correction; either half may
        /// be null on its own, and a null half counts as 0 only when it is passed as one of the
        /// others to the sum-based comparisons.
        /// </summary>
        decimal? Wages_tips_prev_ { get; set; }
        decimal? Wages_tips_corr_ { get; set; }
        decimal? Federal_tax_withheld_prev_ { get; set; }
        decimal? Federal_tax_withheld_corr_ { get; set; }
        decimal? Social_security_wages_prev_ { get; set; }
        decimal? Social_security_wages_corr_ { get; set; }
        decimal? Social_security_withheld_prev_ { get; set; }
        decimal? Social_security_withheld_corr_ { get; set; }
        decimal? Medicare_wages_prev_ { get; set; }
        decimal? Medicare_wages_corr_ { get; set; }
        decimal? Medicare_tax_withheld_prev_ { get; set; }
        decimal? Medicare_tax_withheld_corr_ { get; set; }
        decimal? Social_security_tips_prev_ { get; set; }
        decimal? Social_security_tips_corr_ { get; set; }
        decimal? Allocated_tips_prev_ { get; set; }
        decimal? Allocated_tips_corr_ { get; set; }
        decimal? Dependent_care_prev_ { get; set; }
        decimal? Dependent_care_corr_ { get; set; }
        decimal? Nonqualified_457_prev_ { get; set; }
        decimal? Nonqualified_457_corr_ { get; set; }
        decimal? Deferred_compensation_prev_ { get; set; }
        decimal? Deferred_compensation_corr_ { get; set; }
        decimal? Sick_pay_tax_withheld_prev_ { get; set; }
        decimal? Sick_pay_tax_withheld_corr_ { get; set; }
        decimal? State_wages_tips_prev_ { get; set; }
        decimal? State_wages_tips_corr_ { get; set; }
        decimal? State_income_tax_prev_ { get; set; }
        decimal? State_income_tax_corr_ { get; set; }
        decimal? Local_wages_tips_prev_ { get; set; }
        decimal? Local_wages_tips_corr_ { get; set; }
        decimal? Local_income_tax_prev_ { get; set; }
        decimal? Local_income_tax_corr_ { get; set; }
        string Explain_decreases_ { get; set; }
        bool? Adjustment_made_ { get; set; }
        System.DateTime? Date_return_filed_ { get; set; }
        string Contact_person_ { get; set; }
        string Contact_phone_ { get; set; }
        string Contact_email_ { get; set; }
        string Contact_fax_ { get; set; }
    }
}
