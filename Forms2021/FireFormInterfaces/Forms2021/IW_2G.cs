/*
 * Declares the fields of one W-2G winnings record, from payer and winner contact details to the
 * wager, the winnings and the federal, state and local tax withheld. Amounts and the win date are
 * nullable, so a blank box stays distinct from zero. The string fields count as blank when they
 * are null, empty or only spaces, which is how IsEmpty(string) tests them.
 */
using System;

namespace FireFormInterfaces.Forms2021
{
    /// <summary>
    /// A Form W-2G record as its database operations class reads and writes it.
    /// </summary>
    public interface IW_2G
    {
        long Id { get; set; }
        bool? VOID_ { get; set; }
        /// <summary>
        /// The year is held as text, not a number.
        /// </summary>
        string For_calendar_year_ { get; set; }
        bool? CORRECTED_ { get; set; }
        string Payer_phone_ { get; set; }
        string WINNERS_name1_ { get; set; }
        string Recipient_phone_ { get; set; }
        string WINNERS_name2_ { get; set; }
        string WINNERS_city_ { get; set; }
        string WINNERS_state_ { get; set; }
        string Payer_email_ { get; set; }
        string WINNERS_country_ { get; set; }
        string Recipient_email_ { get; set; }
        string WINNERS_ZIP_ { get; set; }
        string WINNERS_street_address1_ { get; set; }
        string Type_of_wager_ { get; set; }
        string WINNERS_street_address2_ { get; set; }
        /// <summary>
        /// A null here answers false to IsGreaterThan, IsLessThan and IsGreaterThanOrEqualTo, yet
        /// counts as 0 when passed among the others; for example 50 against (null, 30) compares 50
        /// with 30.
        /// </summary>
        decimal? Federal_income_tax_withheld_ { get; set; }
        string Race_ { get; set; }
        string Transaction_ { get; set; }
        string Winners_TIN_ { get; set; }
        string Cashier_ { get; set; }
        string Window_ { get; set; }
        string Second_ID_ { get; set; }
        string First_ID_ { get; set; }
        decimal? Winnings_identical_wagers_ { get; set; }
        decimal? State_winnings_ { get; set; }
        decimal? Local_winnings_ { get; set; }
        string Name_of_Locality_ { get; set; }
        decimal? State_income_tax_withheld_ { get; set; }
        decimal? Local_income_tax_withheld_ { get; set; }
        decimal? Reportable_winnings_ { get; set; }
        /// <summary>
        /// Null when the date box is blank.
        /// </summary>
        DateTime? Date_won_ { get; set; }
        string PAYERS_Federal_TIN_ { get; set; }
        string PAYERS_Telephone_number_ { get; set; }
        string WINNERS_street_address_ { get; set; }
        string PAYERS_name1_ { get; set; }
        string PAYERS_city_ { get; set; }
        string PAYERS_state_ { get; set; }
        string PAYERS_country_ { get; set; }
        string PAYERS_postal_code_ { get; set; }
        string State_ { get; set; }
        string State_identification_no_ { get; set; }
        string PAYERS_street_address1_ { get; set; }
        string PAYERS_street_address2_ { get; set; }
        string PAYERS_email_ { get; set; }
        string WINNERS_email_ { get; set; }
        string WINNERS_phone_ { get; set; }
    }
}
