/*
 * Holds one W-2C record for tax year 2021. It covers employer and employee identity and address
 * text, plus paired previous and corrected amounts, box 12 codes, checkboxes and two state/local
 * rows. Every settable string property runs its value through Truncate with a per-field limit on
 * both set and get. State, country, box 12 code and kind-of-payer/employer values are also
 * upper-cased, so the setters store only normalized text. Money and checkbox values are nullable
 * auto-properties with no normalization, the two City_State_Zip_ properties feed the normalized
 * address properties into a CityStateZipCountryFormatter, and StateFilingList returns a copy of
 * StateFiling.
 */
using System;
using System.Collections.Generic;
using FireFormInterfaces;
using FireFormInterfaces.Forms2021;

namespace RalriTo.Forms2021
{
    [FormYear(2021)]
    [FormType("W-2C")]
    [DataObject]
    [DataOperationClass(typeof(W_2C_DatabaseOperations))]
    public partial class W_2C : IW_2C, IId, IFormValidation, IFireFormPayer, IFireFormRecipient
    {
        /// <summary>
        /// Backing fields for the string properties. Those assigned by setters in this class hold
        /// text already passed through Truncate, and through ToUpper where the property applies it.
        /// Each field is named as its property with one extra leading underscore.
        /// </summary>
        private string _Employers_FED_EIN_;
        private string _Employers_name_;
        private string _Employers_address1_;
        private string _Employers_address2_;
        private string _Employers_city_;
        private string _Employers_state_;
        private string _Employers_code_;
        private string _Employers_country_;
        private string _Employers_phone_;
        private string _Employers_email_;
        private string _Employees_SSN_;
        private string _Employees_first_;
        private string _Initiat_;
        private string _Employees_last_;
        private string _Suff_;
        private string _Employees_address1_;
        private string _Employees_address2_;
        private string _Employees_city_;
        private string _Employees_state_;
        private string _Employees_code_;
        private string _Employees_country_;
        private string _Employees_phone_;
        private string _Employees_email_;
        /// <summary>
        /// The box 12 property names already begin with an underscore, so their fields start with
        /// two; the prev/corr pairs hold the previous and corrected code for slots a to d.
        /// </summary>
        private string __12_code_a_prev_;
        private string __12_code_a_corr_;
        private string __12_code_b_prev_;
        private string __12_code_b_corr_;
        private string __12_code_c_prev_;
        private string __12_code_c_corr_;
        private string __12_code_d_prev_;
        private string __12_code_d_corr_;
        private string _Other_prev_a_;
        private string _Other_corr_a_;
        private string _Other_prev_b_;
        private string _Other_corr_b_;
        private string _Other_prev_c_;
        private string _Other_corr_c_;
        /// <summary>
        /// The state/local rows come in two sets, suffixed a and b. Each set has a state, an
        /// employer state ID and a locality name, in previous and corrected forms.
        /// </summary>
        private string _State_prev_a_;
        private string _State_corr_a_;
        private string _Employers_state_ID_prev_no_a_;
        private string _Employers_state_ID_corr_no_a_;
        private string _Locality_name_prev_a_;
        private string _Locality_name_corr_a_;
        private string _State_prev_b_;
        private string _State_corr_b_;
        private string _Employers_state_ID_prev_no_b_;
        private string _Employers_state_ID_corr_no_b_;
        private string _Locality_name_prev_b_;
        private string _Locality_name_corr_b_;
        /// <summary>
        /// These four fields are upper-cased by their setters, unlike the employee-name fields
        /// below them.
        /// </summary>
        private string _Kind_of_Payer_Previous_;
        private string _Kind_of_Payer_Corrected_;
        private string _Kind_of_Employer_Previous_;
        private string _Kind_of_Employer_Corrected_;
        private string _Employees_prev_last_;
        private string _Tax_year_;
        private string _Prev_Initiat_;
        private string _Employees_prev_name_;
        private string _Prev_suff_;
        private string _Employees_prev_SSN_;

        /// <summary>
        /// Returns a fresh List built from StateFiling, so callers can add or remove entries in the
        /// result without changing StateFiling. The List constructor throws ArgumentNullException
        /// if StateFiling is null.
        /// </summary>
        public List<string> StateFilingList()
        {
            return new List<string>(StateFiling);
        }

        /// <summary>
        /// These collections start empty on every new instance; each instance gets its own, so
        /// nothing is shared between records.
        /// </summary>
        private List<ValidatorResult> _formErrors = new List<ValidatorResult>();
        private HashSet<string> _payerFields = new HashSet<string>();
        private HashSet<string> _recipientFields = new HashSet<string>();

        /// <summary>
        /// A new record starts with the tax year set to the same year as the FormYear attribute;
        /// callers may overwrite it after construction.
        /// </summary>
        public W_2C()
        {
            Tax_year_ = "2021";
        }

        /// <summary>
        /// Plain auto-property with no check; it stays 0 until assigned.
        /// </summary>
        public long Id
        {
            get;
            set;
        }

        /// <summary>
        /// Truncate(11) runs in both the setter and the getter, so whatever the field holds is
        /// passed through again on read. Because of the ?. operator, a null input stays null and
        /// Truncate is never called on it. The EIN and the employee SSN share this limit of 11.
        /// </summary>
        public string Employers_FED_EIN_
        {
            get
            {
                return _Employers_FED_EIN_?.Truncate(11);
            }
            set
            {
                _Employers_FED_EIN_ = value?.Truncate(11);
            }
        }

        /// <summary>
        /// Names, address lines and email use the largest limit, 250; the same pattern with only
        /// the number changed repeats for every string property below.
        /// </summary>
        public string Employers_name_
        {
            get
            {
                return _Employers_name_?.Truncate(250);
            }
            set
            {
                _Employers_name_ = value?.Truncate(250);
            }
        }

        public string Employers_address1_
        {
            get
            {
                return _Employers_address1_?.Truncate(250);
            }
            set
            {
                _Employers_address1_ = value?.Truncate(250);
            }
        }

        public string Employers_address2_
        {
            get
            {
                return _Employers_address2_?.Truncate(250);
            }
            set
            {
                _Employers_address2_ = value?.Truncate(250);
            }
        }

        /// <summary>
        /// City is limited to 60, well under the 250 used for address lines; the employee city uses
        /// the same limit.
        /// </summary>
        public string Employers_city_
        {
            get
            {
                return _Employers_city_?.Truncate(60);
            }
            set
            {
                _Employers_city_ = value?.Truncate(60);
            }
        }

        /// <summary>
        /// Truncate runs before ToUpper, so the limit of 25 applies to the caller's text and the
        /// result is then upper-cased; for example "ny" is stored and returned as "NY". ToUpper
        /// uses the current culture. The ?. short-circuits the whole chain, so null stays null and
        /// ToUpper is not reached.
        /// </summary>
        public string Employers_state_
        {
            get
            {
                return _Employers_state_?.Truncate(25).ToUpper();
            }
            set
            {
                _Employers_state_ = value?.Truncate(25).ToUpper();
            }
        }

        /// <summary>
        /// Postal code is limited to 15 and keeps its case as given, unlike state and country.
        /// </summary>
        public string Employers_code_
        {
            get
            {
                return _Employers_code_?.Truncate(15);
            }
            set
            {
                _Employers_code_ = value?.Truncate(15);
            }
        }

        /// <summary>
        /// Country gets the same truncate-then-upper-case treatment as state, with a larger limit
        /// of 100.
        /// </summary>
        public string Employers_country_
        {
            get
            {
                return _Employers_country_?.Truncate(100).ToUpper();
            }
            set
            {
                _Employers_country_ = value?.Truncate(100).ToUpper();
            }
        }

        /// <summary>
        /// Phone is only limited to 25; no format or digit check is made.
        /// </summary>
        public string Employers_phone_
        {
            get
            {
                return _Employers_phone_?.Truncate(25);
            }
            set
            {
                _Employers_phone_ = value?.Truncate(25);
            }
        }

        public string Employers_email_
        {
            get
            {
                return _Employers_email_?.Truncate(250);
            }
            set
            {
                _Employers_email_ = value?.Truncate(250);
            }
        }

        /// <summary>
        /// Employee SSN is treated exactly like the employer EIN: limit 11, case kept, no format
        /// check.
        /// </summary>
        public string Employees_SSN_
        {
            get
            {
                return _Employees_SSN_?.Truncate(11);
            }
            set
            {
                _Employees_SSN_ = value?.Truncate(11);
            }
        }

        public string Employees_first_
        {
            get
            {
                return _Employees_first_?.Truncate(250);
            }
            set
            {
                _Employees_first_ = value?.Truncate(250);
            }
        }

        /// <summary>
        /// The middle-initial property uses the same 250 limit as the name fields around it.
        /// </summary>
        public string Initiat_
        {
            get
            {
                return _Initiat_?.Truncate(250);
            }
            set
            {
                _Initiat_ = value?.Truncate(250);
            }
        }

        public string Employees_last_
        {
            get
            {
                return _Employees_last_?.Truncate(250);
            }
            set
            {
                _Employees_last_ = value?.Truncate(250);
            }
        }

        /// <summary>
        /// Suffix is limited to 25, far below the 250 used for first and last names.
        /// </summary>
        public string Suff_
        {
            get
            {
                return _Suff_?.Truncate(25);
            }
            set
            {
                _Suff_ = value?.Truncate(25);
            }
        }

        /// <summary>
        /// The employee address properties mirror the employer ones: 250 for lines and email, 60
        /// for city, 25 for state and phone, 15 for code, 100 for country. State and country are
        /// upper-cased.
        /// </summary>
        public string Employees_address1_
        {
            get
            {
                return _Employees_address1_?.Truncate(250);
            }
            set
            {
                _Employees_address1_ = value?.Truncate(250);
            }
        }

        public string Employees_address2_
        {
            get
            {
                return _Employees_address2_?.Truncate(250);
            }
            set
            {
                _Employees_address2_ = value?.Truncate(250);
            }
        }

        public string Employees_city_
        {
            get
            {
                return _Employees_city_?.Truncate(60);
            }
            set
            {
                _Employees_city_ = value?.Truncate(60);
            }
        }

        public string Employees_state_
        {
            get
            {
                return _Employees_state_?.Truncate(25).ToUpper();
            }
            set
            {
                _Employees_state_ = value?.Truncate(25).ToUpper();
            }
        }

        public string Employees_code_
        {
            get
            {
                return _Employees_code_?.Truncate(15);
            }
            set
            {
                _Employees_code_ = value?.Truncate(15);
            }
        }

        public string Employees_country_
        {
            get
            {
                return _Employees_country_?.Truncate(100).ToUpper();
            }
            set
            {
                _Employees_country_ = value?.Truncate(100).ToUpper();
            }
        }

        public string Employees_phone_
        {
            get
            {
                return _Employees_phone_?.Truncate(25);
            }
            set
            {
                _Employees_phone_ = value?.Truncate(25);
            }
        }

        public string Employees_email_
        {
            get
            {
                return _Employees_email_?.Truncate(250);
            }
            set
            {
                _Employees_email_ = value?.Truncate(250);
            }
        }

        /// <summary>
        /// The amount properties from here on are nullable auto-properties with no rounding, sign
        /// or range check, so null, zero and negative values are all stored as given. Each previous
        /// amount has a corrected partner with the same name ending in corr.
        /// </summary>
        public decimal? Wages_tips_prev_
        {
            get;
            set;
        }

        public decimal? Wages_tips_corr_
        {
            get;
            set;
        }

        public decimal? Federal_tax_withheld_prev_
        {
            get;
            set;
        }

        public decimal? Federal_tax_withheld_corr_
        {
            get;
            set;
        }

        public decimal? Social_security_wages_prev_
        {
            get;
            set;
        }

        public decimal? Social_security_wages_corr_
        {
            get;
            set;
        }

        public decimal? Social_security_withheld_prev_
        {
            get;
            set;
        }

        public decimal? Social_security_withheld_corr_
        {
            get;
            set;
        }

        public decimal? Medicare_wages_prev_
        {
            get;
            set;
        }

        public decimal? Medicare_wages_corr_
        {
            get;
            set;
        }

        public decimal? Medicare_tax_withheld_prev_
        {
            get;
            set;
        }

        public decimal? Medicare_tax_withheld_corr_
        {
            get;
            set;
        }

        public decimal? Social_security_tips_prev_
        {
            get;
            set;
        }

        public decimal? Social_security_tips_corr_
        {
            get;
            set;
        }

        public decimal? Allocated_tips_prev_
        {
            get;
            set;
        }

        public decimal? Allocated_tips_corr_
        {
            get;
            set;
        }

        public decimal? Dependent_care_prev_
        {
            get;
            set;
        }

        public decimal? Dependent_care_corr_
        {
            get;
            set;
        }

        public decimal? Nonqualified_457_prev_
        {
            get;
            set;
        }

        public decimal? Nonqualified_457_corr_
        {
            get;
            set;
        }

        /// <summary>
        /// Box 12 codes are limited to 25 and upper-cased like the state fields, so a code set as
        /// "d" reads back as "D". A null code stays null.
        /// </summary>
        public string _12_code_a_prev_
        {
            get
            {
                return __12_code_a_prev_?.Truncate(25).ToUpper();
            }
            set
            {
                __12_code_a_prev_ = value?.Truncate(25).ToUpper();
            }
        }

        public string _12_code_a_corr_
        {
            get
            {
                return __12_code_a_corr_?.Truncate(25).ToUpper();
            }
            set
            {
                __12_code_a_corr_ = value?.Truncate(25).ToUpper();
            }
        }

        /// <summary>
        /// The amount for box 12 slot a; it is stored independently of the code, so an amount can
        /// exist with a null code or the other way round.
        /// </summary>
        public decimal? _12_prev_amt_a_
        {
            get;
            set;
        }

        public decimal? _12_corr_amt_a_
        {
            get;
            set;
        }

        public string _12_code_b_prev_
        {
            get
            {
                return __12_code_b_prev_?.Truncate(25).ToUpper();
            }
            set
            {
                __12_code_b_prev_ = value?.Truncate(25).ToUpper();
            }
        }

        public string _12_code_b_corr_
        {
            get
            {
                return __12_code_b_corr_?.Truncate(25).ToUpper();
            }
            set
            {
                __12_code_b_corr_ = value?.Truncate(25).ToUpper();
            }
        }

        /// <summary>
        /// Slot b repeats the slot a pattern: two upper-cased codes and two nullable amounts.
        /// </summary>
        public decimal? _12_prev_amt_b_
        {
            get;
            set;
        }

        public decimal? _12_corr_amt_b_
        {
            get;
            set;
        }

        public string _12_code_c_prev_
        {
            get
            {
                return __12_code_c_prev_?.Truncate(25).ToUpper();
            }
            set
            {
                __12_code_c_prev_ = value?.Truncate(25).ToUpper();
            }
        }

        public string _12_code_c_corr_
        {
            get
            {
                return __12_code_c_corr_?.Truncate(25).ToUpper();
            }
            set
            {
                __12_code_c_corr_ = value?.Truncate(25).ToUpper();
            }
        }

        public decimal? _12_prev_amt_c_
        {
            get;
            set;
        }

        public decimal? _12_corr_amt_c_
        {
            get;
            set;
        }

        /// <summary>
        /// Slot d is the last of the four box 12 slots, a to d, each with the same code and amount
        /// layout.
        /// </summary>
        public string _12_code_d_prev_
        {
            get
            {
                return __12_code_d_prev_?.Truncate(25).ToUpper();
            }
            set
            {
                __12_code_d_prev_ = value?.Truncate(25).ToUpper();
            }
        }

        public string _12_code_d_corr_
        {
            get
            {
                return __12_code_d_corr_?.Truncate(25).ToUpper();
            }
            set
            {
                __12_code_d_corr_ = value?.Truncate(25).ToUpper();
            }
        }

        public decimal? _12_prev_amt_d_
        {
            get;
            set;
        }

        public decimal? _12_corr_amt_d_
        {
            get;
            set;
        }

        /// <summary>
        /// Checkbox values are bool?, so each has three states: null when never set, true, or
        /// false.
        /// </summary>
        public bool? Statutory_employee_prev_
        {
            get;
            set;
        }

        public bool? Statutory_employee_corr_
        {
            get;
            set;
        }

        public bool? Retirement_plan_prev_
        {
            get;
            set;
        }

        public bool? Retirement_plan_corr_
        {
            get;
            set;
        }

        /// <summary>
        /// The third-party sick pay pair follows the same three-state pattern as the two checkbox
        /// pairs above.
        /// </summary>
        public bool? Thirdparty_sick_pay_prev_
        {
            get;
            set;
        }

        public bool? Thirdparty_sick_pay_corr_
        {
            get;
            set;
        }

        /// <summary>
        /// Other descriptions are limited to 25 like the box 12 codes but are not upper-cased, so
        /// their case is kept as given.
        /// </summary>
        public string Other_prev_a_
        {
            get
            {
                return _Other_prev_a_?.Truncate(25);
            }
            set
            {
                _Other_prev_a_ = value?.Truncate(25);
            }
        }

        public string Other_corr_a_
        {
            get
            {
                return _Other_corr_a_?.Truncate(25);
            }
            set
            {
                _Other_corr_a_ = value?.Truncate(25);
            }
        }

        /// <summary>
        /// Nullable amount paired with the slot a description above; slots b and c repeat the same
        /// layout.
        /// </summary>
        public decimal? Other_amt_prev_a_
        {
            get;
            set;
        }

        public decimal? Other_amt_corr_a_
        {
            get;
            set;
        }

        public string Other_prev_b_
        {
            get
            {
                return _Other_prev_b_?.Truncate(25);
            }
            set
            {
                _Other_prev_b_ = value?.Truncate(25);
            }
        }

        public string Other_corr_b_
        {
            get
            {
                return _Other_corr_b_?.Truncate(25);
            }
            set
            {
                _Other_corr_b_ = value?.Truncate(25);
            }
        }

        public decimal? Other_amt_prev_b_
        {
            get;
            set;
        }

        public decimal? Other_amt_corr_b_
        {
            get;
            set;
        }

        public string Other_prev_c_
        {
            get
            {
                return _Other_prev_c_?.Truncate(25);
            }
            set
            {
                _Other_prev_c_ = value?.Truncate(25);
            }
        }

        public string Other_corr_c_
        {
            get
            {
                return _Other_corr_c_?.Truncate(25);
            }
            set
            {
                _Other_corr_c_ = value?.Truncate(25);
            }
        }

        public decimal? Other_amt_prev_c_
        {
            get;
            set;
        }

        public decimal? Other_amt_corr_c_
        {
            get;
            set;
        }

        /// <summary>
        /// The state for row a is upper-cased and limited to 25, the same treatment as the employer
        /// and employee state fields.
        /// </summary>
        public string State_prev_a_
        {
            get
            {
                return _State_prev_a_?.Truncate(25).ToUpper();
            }
            set
            {
                _State_prev_a_ = value?.Truncate(25).ToUpper();
            }
        }

        public string State_corr_a_
        {
            get
            {
                return _State_corr_a_?.Truncate(25).ToUpper();
            }
            set
            {
                _State_corr_a_ = value?.Truncate(25).ToUpper();
            }
        }

        /// <summary>
        /// Employer state ID is limited to 15 and keeps its case.
        /// </summary>
        public string Employers_state_ID_prev_no_a_
        {
            get
            {
                return _Employers_state_ID_prev_no_a_?.Truncate(15);
            }
            set
            {
                _Employers_state_ID_prev_no_a_ = value?.Truncate(15);
            }
        }

        public string Employers_state_ID_corr_no_a_
        {
            get
            {
                return _Employers_state_ID_corr_no_a_?.Truncate(15);
            }
            set
            {
                _Employers_state_ID_corr_no_a_ = value?.Truncate(15);
            }
        }

        /// <summary>
        /// State and local amounts for row a, stored as given with no check against the federal
        /// amounts.
        /// </summary>
        public decimal? State_wages_tips_prev_a_
        {
            get;
            set;
        }

        public decimal? State_wages_tips_corr_a_
        {
            get;
            set;
        }

        public decimal? State_income_tax_prev_a_
        {
            get;
            set;
        }

        public decimal? State_income_tax_corr_a_
        {
            get;
            set;
        }

        public decimal? Local_wages_tips_prev_a_
        {
            get;
            set;
        }

        public decimal? Local_wages_tips_corr_a_
        {
            get;
            set;
        }

        public decimal? Local_income_tax_prev_a_
        {
            get;
            set;
        }

        public decimal? Local_income_tax_corr_a_
        {
            get;
            set;
        }

        /// <summary>
        /// Locality name is limited to 15, the same limit as the state ID, and keeps its case.
        /// </summary>
        public string Locality_name_prev_a_
        {
            get
            {
                return _Locality_name_prev_a_?.Truncate(15);
            }
            set
            {
                _Locality_name_prev_a_ = value?.Truncate(15);
            }
        }

        public string Locality_name_corr_a_
        {
            get
            {
                return _Locality_name_corr_a_?.Truncate(15);
            }
            set
            {
                _Locality_name_corr_a_ = value?.Truncate(15);
            }
        }

        /// <summary>
        /// Row b mirrors row a exactly: upper-cased state limited to 25, state ID and locality
        /// limited to 15, and nullable amounts.
        /// </summary>
        public string State_prev_b_
        {
            get
            {
                return _State_prev_b_?.Truncate(25).ToUpper();
            }
            set
            {
                _State_prev_b_ = value?.Truncate(25).ToUpper();
            }
        }

        public string State_corr_b_
        {
            get
            {
                return _State_corr_b_?.Truncate(25).ToUpper();
            }
            set
            {
                _State_corr_b_ = value?.Truncate(25).ToUpper();
            }
        }

        public string Employers_state_ID_prev_no_b_
        {
            get
            {
                return _Employers_state_ID_prev_no_b_?.Truncate(15);
            }
            set
            {
                _Employers_state_ID_prev_no_b_ = value?.Truncate(15);
            }
        }

        public string Employers_state_ID_corr_no_b_
        {
            get
            {
                return _Employers_state_ID_corr_no_b_?.Truncate(15);
            }
            set
            {
                _Employers_state_ID_corr_no_b_ = value?.Truncate(15);
            }
        }

        /// <summary>
        /// Row b amounts, stored as given like their row a counterparts.
        /// </summary>
        public decimal? State_wages_tips_prev_b_
        {
            get;
            set;
        }

        public decimal? State_wages_tips_corr_b_
        {
            get;
            set;
        }

        public decimal? State_income_tax_prev_b_
        {
            get;
            set;
        }

        public decimal? State_income_tax_corr_b_
        {
            get;
            set;
        }

        public decimal? Local_wages_tips_prev_b_
        {
            get;
            set;
        }

        public decimal? Local_wages_tips_corr_b_
        {
            get;
            set;
        }

        public decimal? Local_income_tax_prev_b_
        {
            get;
            set;
        }

        public decimal? Local_income_tax_corr_b_
        {
            get;
            set;
        }

        public string Locality_name_prev_b_
        {
            get
            {
                return _Locality_name_prev_b_?.Truncate(15);
            }
            set
            {
                _Locality_name_prev_b_ = value?.Truncate(15);
            }
        }

        public string Locality_name_corr_b_
        {
            get
            {
                return _Locality_name_corr_b_?.Truncate(15);
            }
            set
            {
                _Locality_name_corr_b_ = value?.Truncate(15);
            }
        }

        /// <summary>
        /// The kind-of-payer and kind-of-employer values are limited to 25 and upper-cased, so a
        /// lower-case value reads back in upper case.
        /// </summary>
        public string Kind_of_Payer_Previous_
        {
            get
            {
                return _Kind_of_Payer_Previous_?.Truncate(25).ToUpper();
            }
            set
            {
                _Kind_of_Payer_Previous_ = value?.Truncate(25).ToUpper();
            }
        }

        public string Kind_of_Payer_Corrected_
        {
            get
            {
                return _Kind_of_Payer_Corrected_?.Truncate(25).ToUpper();
            }
            set
            {
                _Kind_of_Payer_Corrected_ = value?.Truncate(25).ToUpper();
            }
        }

        public string Kind_of_Employer_Previous_
        {
            get
            {
                return _Kind_of_Employer_Previous_?.Truncate(25).ToUpper();
            }
            set
            {
                _Kind_of_Employer_Previous_ = value?.Truncate(25).ToUpper();
            }
        }

        public string Kind_of_Employer_Corrected_
        {
            get
            {
                return _Kind_of_Employer_Corrected_?.Truncate(25).ToUpper();
            }
            set
            {
                _Kind_of_Employer_Corrected_ = value?.Truncate(25).ToUpper();
            }
        }

        /// <summary>
        /// A read-only line built on each read from a new formatter, so nothing is cached and later
        /// changes to city, state, code or country show on the next read. It reads the properties
        /// rather than the fields, so the formatter gets truncated and upper-cased values.
        /// </summary>
        public string Employers_City_State_Zip_
        {
            get
            {
                var formatter = new CityStateZipCountryFormatter();
                formatter.City = this.Employers_city_;
                formatter.State = this.Employers_state_;
                formatter.Zip = this.Employers_code_;
                formatter.Country = this.Employers_country_;
                return formatter.Format();
            }
        }

        /// <summary>
        /// Same as the employer line, but fed from the employee address properties.
        /// </summary>
        public string Employees_City_State_Zip_
        {
            get
            {
                var formatter = new CityStateZipCountryFormatter();
                formatter.City = this.Employees_city_;
                formatter.State = this.Employees_state_;
                formatter.Zip = this.Employees_code_;
                formatter.Country = this.Employees_country_;
                return formatter.Format();
            }
        }

        /// <summary>
        /// The previous last name uses the same 250 limit as the current last name and keeps its
        /// case.
        /// </summary>
        public string Employees_prev_last_
        {
            get
            {
                return _Employees_prev_last_?.Truncate(250);
            }
            set
            {
                _Employees_prev_last_ = value?.Truncate(250);
            }
        }
    }
}
