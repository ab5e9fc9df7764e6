using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;

namespace DRARODOR.GarnoDor.WebApi.Models.Master
{
    /// <summary>
    /// Dependent data of <see cref="Supplier"/>.
    /// </summary>
    public class SupplierContainer
    {
        /// <summary>
        /// Gets or sets the supplier.
        /// </summary>
        /// <value>
        /// The supplier.
        /// </value>
        public Supplier Supplier { get; set; }
    }

    /// <summary>
    /// Supplier master data.
    /// </summary>
    public class Supplier : IPersonRef, IAddressLinesCityPost, IAddressLinesCity2, IPersonBase
    {
        /// <summary>
        /// Gets or sets the identifier.
        /// </summary>
        /// <value>
        /// The identifier.
        /// </value>
        [Key]
        public int Id { get; set; }

        /// <summary>
        /// Gets or sets the type of the contact person.
        /// </summary>
        /// <value>
        /// The type of the contact person.
        /// </value>
        public PersonType ContactPersonType => PersonType.Supplier;

        /// <summary>
        /// Gets or sets the contact person code.
        /// </summary>
        /// <value>
        /// The contact person code.
        /// </value>
        public int? ContactPersonCode { get; set; }

        /// <summary>
        /// Gets or sets the delivery condition code.
        /// </summary>
        /// <value>
        /// The delivery condition code.
        /// </value>
        public int? DeliveryConditionCode { get; set; }

        /// <summary>
        /// Gets or sets the language code.
        /// </summary>
        /// <value>
        /// The language code.
        /// </value>
        [StringLength(3)]
        public string LanguageCode { get; set; }

        /// <summary>
        /// Gets or sets the name of the sort.
        /// </summary>
        /// <value>
        /// The name of the sort.
        /// </value>
        [StringLength(25)]
        public string SortName { get; set; }

        /// <summary>
        /// Gets or sets the name1.
        /// </summary>
        /// <value>
        /// The name1.
        /// </value>
        [StringLength(50)]
        public string Name1 { get; set; }

        /// <summary>
        /// Gets or sets the name2.
        /// </summary>
        /// <value>
        /// The name2.
        /// </value>
        [StringLength(50)]
        public string Name2 { get; set; }

        /// <summary>
        /// Gets or sets the folder no.
        /// </summary>
        /// <value>
        /// The folder no.
        /// </value>
        [StringLength(5)]
        public string FolderNo { get; set; }

        /// <summary>
        /// Gets or sets the street.
        /// </summary>
        /// <value>
        /// The street.
        /// </value>
        [StringLength(100)]
        public string Street { get; set; }

        /// <summary>
        /// Gets or sets the post code1.
        /// </summary>
        /// <value>
        /// The post code1.
        /// </value>
        [StringLength(10)]
        public string PostCode1 { get; set; }

        /// <summary>
        /// Gets or sets the post code2.
        /// </summary>
        /// <value>
        /// The post code2.
        /// </value>
        [StringLength(10)]
        public string PostCode2 { get; set; }

        /// <summary>
        /// Gets or sets the city code1.
        /// </summary>
        /// <value>
        /// The city code1.
        /// </value>
        [StringLength(10)]
        public string CityCode1 { get; set; }

        /// <summary>
        /// Gets or sets the city code2.
        /// </summary>
        /// <value>
        /// The city code2.
        /// </value>
        [StringLength(50)]
        public string CityCode2 { get; set; }

        /// <summary>
        /// Gets or sets the telephone.
        /// </summary>
        /// <value>
        /// The telephone.
        /// </value>
        [StringLength(50)]
        public string Telephone { get; set; }

        /// <summary>
        /// Gets or sets the telex.
        /// </summary>
        /// <value>
        /// The telex.
        /// </value>
        [StringLength(50)]
        public string Telex { get; set; }

        /// <summary>
        /// Gets or sets the fax.
        /// </summary>
        /// <value>
        /// The fax.
        /// </value>
        [StringLength(50)]
        [DataType(DataType.PhoneNumber)]
        public string Fax { get; set; }

        /// <summary>
        /// Gets or sets the birthday date.
        /// </summary>
        /// <value>
        /// The birthday date.
        /// </value>
        public DateTime? BirthdayDate { get; set; }

        /// <summary>
        /// Gets or sets the email.
        /// </summary>
        /// <value>
        /// The email.
        /// </value>
        [StringLength(255)]
        [DataType(DataType.EmailAddress)]
        public string Email { get; set; }

        /// <summary>
        /// Gets or sets the name of the contact person.
        /// </summary>
        /// <value>
        /// The name of the contact person.
        /// </value>
        [StringLength(80)]
        public string ContactPersonName { get; set; }

        /// <summary>
        /// Gets or sets the bank code.
        /// </summary>
        /// <value>
        /// The bank code.
        /// </value>
        [StringLength(25)]
        public string BankCode { get; set; }

        /// <summary>
        /// Gets or sets the bank account no.
        /// </summary>
        /// <value>
        /// The bank account no.
        /// </value>
        [StringLength(25)]
        public string BankAccountNo { get; set; }

        /// <summary>
        /// Gets or sets the article information.
        /// </summary>
        /// <value>
        /// The article information.
        /// </value>
        [StringLength(100)]
        public string ArticleInformation { get; set; }

        /// <summary>
        /// Gets or sets the date of creation.
        /// </summary>
        /// <value>
        /// The date of creation.
        /// </value>
        public DateTime DateOfCreation { get; set; }

        /// <summary>
        /// Gets or sets the DATEV no.
        /// </summary>
        /// <value>
        /// The DATEV no.
        /// </value>
        [StringLength(20)]
        public string DatevNo { get; set; }

        /// <summary>
        /// Gets or sets the delivery condition.
        /// </summary>
        /// <value>
        /// The delivery condition.
        /// </value>
        [StringLength(100)]
        public string DeliveryCondition { get; set; }

        /// <summary>
        /// Gets or sets the discount information1.
        /// </summary>
        /// <value>
        /// The discount information1.
        /// </value>
        [StringLength(255)]
        public string DiscountInformation1 { get; set; }

        /// <summary>
        /// Gets or sets the discount information2.
        /// </summary>
        /// <value>
        /// The discount information2.
        /// </value>
        [StringLength(255)]
        public string DiscountInformation2 { get; set; }

        /// <summary>
        /// Gets or sets the discount information3.
        /// </summary>
        /// <value>
        /// The discount information3.
        /// </value>
        [StringLength(255)]
        public string DiscountInformation3 { get; set; }

        /// <summary>
        /// Gets or sets the discount information4.
        /// </summary>
        /// <value>
        /// The discount information4.
        /// </value>
        [StringLength(255)]
        public string DiscountInformation4 { get; set; }

        /// <summary>
        /// Gets or sets the payment condition.
        /// </summary>
        /// <value>
        /// The payment condition.
        /// </value>
        [StringLength(100)]
        public string PaymentCondition { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether [prices in order].
        /// </summary>
        /// <value>
        ///   <c>true</c> if [prices in order]; otherwise, <c>false</c>.
        /// </value>
        public bool PricesInOrder { get; set; }

        /// <summary>
        /// Gets or sets the customer no.
        /// </summary>
        /// <value>
        /// The customer no.
        /// </value>
        [StringLength(20)]
        public string CustomerNo { get; set; }

        /// <summary>
        /// Gets or sets the image file path.
        /// </summary>
        /// <value>
        /// The image file path.
        /// </value>
        [StringLength(100)]
        public string ImageFilePath { get; set; }

        /// <summary>
        /// Gets or sets the report name of the file.
        /// </summary>
        /// <value>
        /// The name of the report file.
        /// </value>
        [StringLength(50)]
        public string ReportFileNameDoc { get; set; }

        /// <summary>
        /// Gets or sets the name of the report file text.
        /// </summary>
        /// <value>
        /// The name of the report file text.
        /// </value>
        [StringLength(50)]
        public string ReportFileNameTxt { get; set; }

        /// <summary>
        /// Gets or sets the report file path.
        /// </summary>
        /// <value>
        /// The report file path.
        /// </value>
        [StringLength(100)]
        public string ReportFilePath { get; set; }

        /// <summary>
        /// Gets or sets the turnover current year.
        /// </summary>
        /// <value>
        /// The turnover current year.
        /// </value>
        public double TurnoverCurrentYear { get; set; }

        /// <summary>
        /// Gets or sets the turnover previous year1.
        /// </summary>
        /// <value>
        /// The turnover previous year1.
        /// </value>
        public double TurnoverPreviousYear1 { get; set; }

        /// <summary>
        /// Gets or sets the turnover previous year2.
        /// </summary>
        /// <value>
        /// The turnover previous year2.
        /// </value>
        public double TurnoverPreviousYear2 { get; set; }

        /// <summary>
        /// Gets or sets the turnover previous year3.
        /// </summary>
        /// <value>
        /// The turnover previous year3.
        /// </value>
        public double TurnoverPreviousYear3 { get; set; }

        /// <summary>
        /// Gets or sets the turnover previous year4.
        /// </summary>
        /// <value>
        /// The turnover previous year4.
        /// </value>
        public double TurnoverPreviousYear4 { get; set; }

        /// <summary>
        /// Gets the turnovers by year.
        /// </summary>
        /// <param name="currentYear">The current year.</param>
        /// <returns></returns>
        public IEnumerable<KeyValuePair<int, double>> GetTurnovers(int currentYear)
        {
            // Yields exactly five entries, newest first, each keyed by the year it covers.
            yield return new KeyValuePair<int, double>(currentYear, TurnoverCurrentYear);
            // Each previous-year slot is offset by its number, so with currentYear 2020 the keys
            // run 2020, 2019, 2018, 2017, 2016.
            yield return new KeyValuePair<int, double>(currentYear - 1, TurnoverPreviousYear1);
            yield return new KeyValuePair<int, double>(currentYear - 2, TurnoverPreviousYear2);
            yield return new KeyValuePair<int, double>(currentYear - 3, TurnoverPreviousYear3);
            // Values are computed lazily, so the properties are read during enumeration, not when
            // the method is called.
            yield return new KeyValuePair<int, double>(currentYear - 4, TurnoverPreviousYear4);
        }

        /// <summary>
        /// Gets or sets the indicator for the person.
        /// </summary>
        /// <value>
        /// The indicator.
        /// </value>
        public Indicator Indicator { get; set; } = Indicator.Office;

        /// <summary>
        /// Gets or sets the type of the classification.
        /// </summary>
        /// <value>
        /// The type of the classification.
        /// </value>
        public PersonType ClassificationType => PersonType.Supplier;

        /// <summary>
        /// Gets or sets the classification code.
        /// </summary>
        /// <value>
        /// The classification code.
        /// </value>
        [StringLength(4)]
        public string ClassificationCode { get; set; }

        /// <summary>
        /// Gets or sets the currency no.
        /// </summary>
        /// <value>
        /// The currency no.
        /// </value>
        [StringLength(1)]
        public string CurrencyNo { get; set; }

        /// <summary>
        /// Gets or sets the folder for search.
        /// </summary>
        /// <value>
        /// The folder for search.
        /// </value>
        [StringLength(6)]
        public string FolderForSearch { get; set; }

        /// <summary>
        /// Gets or sets the reserve field alpha1.
        /// </summary>
        /// <value>
        /// The reserve field alpha1.
        /// </value>
        [StringLength(3)]
        public string ReserveFieldAlpha1 { get; set; }

        /// <summary>
        /// Gets or sets the reserve field alpha2.
        /// </summary>
        /// <value>
        /// The reserve field alpha2.
        /// </value>
        [StringLength(3)]
        public string ReserveFieldAlpha2 { get; set; }

        /// <summary>
        /// Gets or sets the reserve field alpha3.
        /// </summary>
        /// <value>
        /// The reserve field alpha3.
        /// </value>
        [StringLength(3)]
        public string ReserveFieldAlpha3 { get; set; }

        /// <summary>
        /// Gets or sets the internet address.
        /// </summary>
        /// <value>
        /// The internet address.
        /// </value>
        [StringLength(255)]
        [DataType(DataType.Url)]
        public string Internet { get; set; }

        /// <summary>
        /// Gets or sets the reserve field alpha6.
        /// </summary>
        /// <value>
        /// The reserve field alpha6.
        /// </value>
        [StringLength(50)]
        public string ReserveFieldAlpha6 { get; set; }

        /// <summary>
        /// Gets or sets the reserve field date.
        /// </summary>
        /// <value>
        /// The reserve field date.
        /// </value>
        public DateTime? ReserveFieldDate { get; set; }

        /// <summary>
        /// Gets or sets the sm turnover yr1.
        /// </summary>
        /// <value>
        /// The sm turnover yr1.
        /// </value>
        public double? SmTurnoverYr1 { get; set; } = 0;

        /// <summary>
        /// Gets or sets the sm turnover yr2.
        /// </summary>
        /// <value>
        /// The sm turnover yr2.
        /// </value>
        public double? SmTurnoverYr2 { get; set; } = 0;

        /// <summary>
        /// Gets or sets the sm turnover yr3.
        /// </summary>
        /// <value>
        /// The sm turnover yr3.
        /// </value>
        public double? SmTurnoverYr3 { get; set; } = 0;

        /// <summary>
        /// Gets or sets the special kz1.
        /// </summary>
        /// <value>
        /// The special kz1.
        /// </value>
        [StringLength(4)]
        public string SpecialKz1 { get; set; }

        /// <summary>
        /// Gets or sets the special kz2.
        /// </summary>
        /// <value>
        /// The special kz2.
        /// </value>
        [StringLength(4)]
        public string SpecialKz2 { get; set; }

        /// <summary>
        /// Gets or sets the special kz3.
        /// </summary>
        /// <value>
        /// The special kz3.
        /// </value>
        [StringLength(4)]
        public string SpecialKz3 { get; set; }

        /// <summary>
        /// Gets or sets the special kz4.
        /// </summary>
        /// <value>
        /// The special kz4.
        /// </value>
        [StringLength(4)]
        public string SpecialKz4 { get; set; }

        /// <summary>
        /// Gets or sets the special kz5.
        /// </summary>
        /// <value>
        /// The special kz5.
        /// </value>
        [StringLength(4)]
        public string SpecialKz5 { get; set; }

        /// <summary>
        /// Gets or sets the special kz6.
        /// </summary>
        /// <value>
        /// The special kz6.
        /// </value>
        [StringLength(4)]
        public string SpecialKz6 { get; set; }

        /// <summary>
        /// Gets or sets the special kz7.
        /// </summary>
        /// <value>
        /// The special kz7.
        /// </value>
        [StringLength(4)]
        public string SpecialKz7 { get; set; }

        /// <summary>
        /// Gets or sets the special kz8.
        /// </summary>
        /// <value>
        /// The special kz8.
        /// </value>
        [StringLength(4)]
        public string SpecialKz8 { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether [XML supplier].
        /// </summary>
        /// <value>
        ///   <c>true</c> if [XML supplier]; otherwise, <c>false</c>.
        /// </value>
        public bool XmlSupplier { get; set; }

        /// <summary>
        /// Gets or sets the type of the with.
        /// </summary>
        /// <value>
        /// The type of the with.
        /// </value>
        [StringLength(1)]
        public string WithDoc { get; set; }

        /// <summary>
        /// Gets or sets the vat id.
        /// </summary>
        /// <value>
        /// The vat id.
        /// </value>
        [StringLength(20)]
        public string VatId { get; set; }

        /// <summary>
        /// Gets or sets the swift code.
        /// </summary>
        /// <value>
        /// The swift code.
        /// </value>
        [StringLength(30)]
        public string SwiftCode { get; set; }

        /// <summary>
        /// Gets or sets the iban code.
        /// </summary>
        /// <value>
        /// The iban code.
        /// </value>
        [StringLength(50)]
        public string IbanCode { get; set; }

        /// <summary>
        /// Gets or sets the bankname.
        /// </summary>
        /// <value>
        /// The bankname.
        /// </value>
        [StringLength(50)]
        public string Bankname { get; set; }

        /// <summary>
        /// Gets or sets the wex code.
        /// </summary>
        /// <value>
        /// The wex code.
        /// </value>
        [StringLength(3)]
        public string WexCode { get; set; }

        /// <summary>
        /// Gets or sets the last update date.
        /// </summary>
        /// <value>
        /// The last update date.
        /// </value>
        public DateTime LastUpdateDate { get; set; }

        /// <summary>
        /// Gets or sets the name of the excel file 1.
        /// </summary>
        /// <value>
        /// The name of the excel file 1.
        /// </value>
        [StringLength(200)]
        public string ExcelFileName1 { get; set; }

        /// <summary>
        /// Gets or sets the name of the excel file 2.
        /// </summary>
        /// <value>
        /// The name of the excel file 2.
        /// </value>
        [StringLength(200)]
        public string ExcelFileName2 { get; set; }

        /// <summary>
        /// Gets or sets the name of the photo file.
        /// </summary>
        /// <value>
        /// The name of the photo file.
        /// </value>
        [StringLength(200)]
        public string PhotoFileName { get; set; }

        /// <summary>
        /// Gets or sets the reserve field alpha7.
        /// </summary>
        /// <value>
        /// The reserve field alpha7.
        /// </value>
        [StringLength(3)]
        public string ReserveFieldAlpha7 { get; set; }

        /// <summary>
        /// Gets or sets the reserve field alpha8.
        /// </summary>
        /// <value>
        /// The reserve field alpha8.
        /// </value>
        [StringLength(50)]
        public string ReserveFieldAlpha8 { get; set; }

        /// <summary>
        /// Gets or sets the reserve field alpha9.
        /// </summary>
        /// <value>
        /// The reserve field alpha9.
        /// </value>
        [StringLength(1)]
        public string ReserveFieldAlpha9 { get; set; }

        /// <summary>
        /// Gets or sets the reserve field alpha10.
        /// </summary>
        /// <value>
        /// The reserve field alpha10.
        /// </value>
        [StringLength(1)]
        public string ReserveFieldAlpha10 { get; set; }

        /// <summary>
        /// Gets or sets the reserve field alpha11.
        /// </summary>
        /// <value>
        /// The reserve field alpha11.
        /// </value>
        [StringLength(3)]
        public string ReserveFieldAlpha11 { get; set; }

        /// <summary>
        /// Gets or sets the reserve field alpha12.
        /// </summary>
        /// <value>
        /// The reserve field alpha12.
        /// </value>
        [StringLength(100)]
        public string ReserveFieldAlpha12 { get; set; }

        /// <summary>
        /// Gets or sets the date of the location.
        /// </summary>
        /// <value>
        /// The date of the location.
        /// </value>
        public DateTime? LocationDate { get; set; }

        /// <summary>
        /// Gets or sets the latitude.
        /// </summary>
        /// <value>
        /// The latitude.
        /// </value>
        public double? Latitude { get; set; }

        /// <summary>
        /// Gets or sets the longitude.
        /// </summary>
        /// <value>
        /// The longitude.
        /// </value>
        public double? Longitude { get; set; }

        /// <summary>
        /// Gets or sets the exit date.
        /// </summary>
        /// <value>
        /// The exit date.
        /// </value>
        public DateTime? ExitDate { get; set; }

        /// <summary>
        /// Gets or sets the entry date.
        /// </summary>
        /// <value>
        /// The entry date.
        /// </value>
        public DateTime? EntryDate { get; set; }

        /// <summary>
        /// Gets or sets the maximum earnings.
        /// </summary>
        /// <value>
        /// The maximum earnings.
        /// </value>
        public double? MaxEarnings { get; set; }

        /// <summary>
        /// Gets or sets the reserve field number1.
        /// </summary>
        /// <value>
        /// The reserve field number1.
        /// </value>
        public double? ReserveFieldNumber1 { get; set; } = 0;

        /// <summary>
        /// Gets or sets the reserve field number2.
        /// </summary>
        /// <value>
        /// The reserve field number2.
        /// </value>
        public double? ReserveFieldNumber2 { get; set; } = 0;

        /// <summary>
        /// Gets or sets the reserve field number3.
        /// </summary>
        /// <value>
        /// The reserve field number3.
        /// </value>
        public double? ReserveFieldNumber3 { get; set; } = 0;

        /// <summary>
        /// Gets or sets the reserve field num4.
        /// </summary>
        /// <value>
        /// The reserve field num4.
        /// </value>
        public double? ReserveFieldNum4 { get; set; } = 0;

        /// <summary>
        /// Gets or sets the reserve field num5.
        /// </summary>
        /// <value>
        /// The reserve field num5.
        /// </value>
        public double? ReserveFieldNum5 { get; set; } = 0;

        /// <summary>
        /// Gets or sets the reserve field num6.
        /// </summary>
        /// <value>
        /// The reserve field num6.
        /// </value>
        public double? ReserveFieldNum6 { get; set; } = 0;

        /// <summary>
        /// Gets or sets the reserve field num7.
        /// </summary>
        /// <value>
        /// The reserve field num7.
        /// </value>
        public int? ReserveFieldNum7 { get; set; } = 0;

        /// <summary>
        /// Gets or sets the reserve field alpha16.
        /// </summary>
        /// <value>
        /// The reserve field alpha16.
        /// </value>
        [StringLength(100)]
        public string ReserveFieldAlpha16 { get; set; } = "";

        /// <summary>
        /// Gets or sets the name of the folder.
        /// </summary>
        /// <value>
        /// The name of the folder.
        /// </value>
        [StringLength(255)]
        public string FolderName { get; set; } = "";

        /// <summary>
        /// Gets or sets the ek discount.
        /// </summary>
        /// <value>
        /// The ek discount.
        /// </value>
        public double? EkDiscount { get; set; } = 0;

        /// <summary>
        /// Gets or sets the fibuexport flag.
        /// </summary>
        /// <value>
        /// The fibuexport flag.
        /// </value>
        [StringLength(3)]
        public string FibuexportFlag { get; set; } = "";

        /// <summary>
        /// Gets or sets the print text be.
        /// </summary>
        /// <value>
        /// The print text be.
        /// </value>
        public string PrintTextBe { get; set; } = "";

        /// <summary>
        /// Gets or sets the skype identifier.
        /// </summary>
        /// <value>
        /// The skype identifier.
        /// </value>
        [StringLength(100)]
        public string SkypeId { get; set; } = "";

        /// <summary>
        /// Gets or sets the charge number.
        /// </summary>
        /// <value>
        /// The charge number.
        /// </value>
        [StringLength(50)]
        public string ChargeNumber { get; set; } = "";

        /// <summary>
        /// Gets or sets the sm outlook folder.
        /// </summary>
        /// <value>
        /// The sm outlook folder.
        /// </value>
        [StringLength(255)]
        public string SmOutlookFolder { get; set; } = "";

        /// <summary>
        /// Gets or sets the may get more.
        /// </summary>
        /// <value>
        /// The may get more.
        /// </value>
        public int? MayGetMore { get; set; } = 0;

        /// <summary>
        /// Gets or sets the home price category.
        /// </summary>
        /// <value>
        /// The home price category.
        /// </value>
        public int? HomePriceCategory { get; set; } = 0;

        /// <summary>
        /// Gets or sets the control number.
        /// </summary>
        /// <value>
        /// The control number.
        /// </value>
        [StringLength(20)]
        public string ControlNumber { get; set; } = "";

        /// <summary>
        /// Gets or sets the social security number.
        /// </summary>
        /// <value>
        /// The social security number.
        /// </value>
        [StringLength(50)]
        public string SocialSecurityNumber { get; set; } = "";

        /// <summary>
        /// Gets or sets the splitting.
        /// </summary>
        /// <value>
        /// The splitting.
        /// </value>
        [StringLength(255)]
        public string Splitting { get; set; } = "";

        /// <summary>
        /// Gets or sets the quick dialing.
        /// </summary>
        /// <value>
        /// The quick dialing.
        /// </value>
        [StringLength(50)]
        public string QuickDialing { get; set; } = "";

        /// <summary>
        /// Gets or sets the tax liable.
        /// </summary>
        /// <value>
        /// The tax liable.
        /// </value>
        public int? TaxLiable { get; set; } = 0;

        /// <summary>
        /// Gets or sets the mobile phone.
        /// </summary>
        /// <value>
        /// The mobile phone.
        /// </value>
        [StringLength(50)]
        public string MobilePhone { get; set; } = "";

        /// <summary>
        /// Gets or sets the version no.
        /// </summary>
        /// <value>
        /// The version no.
        /// </value>
        public int? VersionNo { get; set; } = 0;

        /// <summary>
        /// Gets or sets the reserve field alpha17.
        /// </summary>
        /// <value>
        /// The reserve field alpha17.
        /// </value>
        [StringLength(255)]
        public string ReserveFieldAlpha17 { get; set; } = "";

        /// <summary>
        /// Gets or sets the reserve field alpha18.
        /// </summary>
        /// <value>
        /// The reserve field alpha18.
        /// </value>
        [StringLength(255)]
        public string ReserveFieldAlpha18 { get; set; } = "";

        /// <summary>
        /// Gets or sets the reserve field alpha19.
        /// </summary>
        /// <value>
        /// The reserve field alpha19.
        /// </value>
        [StringLength(255)]
        public string ReserveFieldAlpha19 { get; set; } = "";

        /// <summary>
        /// Gets or sets the reserve field long1.
        /// </summary>
        /// <value>
        /// The reserve field long1.
        /// </value>
        public int? ReserveFieldLong1 { get; set; } = 0;

        /// <summary>
        /// Gets or sets the reserve field long2.
        /// </summary>
        /// <value>
        /// The reserve field long2.
        /// </value>
        public int? ReserveFieldLong2 { get; set; } = 0;

        /// <summary>
        /// Gets or sets the reserve field long3.
        /// </summary>
        /// <value>
        /// The reserve field long3.
        /// </value>
        public int? ReserveFieldLong3 { get; set; } = 0;

        /// <summary>
        /// Gets or sets the reserve field DBL1.
        /// </summary>
        /// <value>
        /// The reserve field DBL1.
        /// </value>
        public double? ReserveFieldDbl1 { get; set; } = 0;

        /// <summary>
        /// Gets or sets the reserve field DBL2.
        /// </summary>
        /// <value>
        /// The reserve field DBL2.
        /// </value>
        public double? ReserveFieldDbl2 { get; set; } = 0;

        /// <summary>
        /// Gets or sets the reserve field DBL3.
        /// </summary>
        /// <value>
        /// The reserve field DBL3.
        /// </value>
        public double? ReserveFieldDbl3 { get; set; } = 0;

        /// <summary>
        /// Gets or sets the minimum ord value.
        /// </summary>
        /// <value>
        /// The minimum ord value.
        /// </value>
        public double? MinOrdValue { get; set; } = 0;

        /// <summary>
        /// Gets or sets the reserve field alpha20.
        /// </summary>
        /// <value>
        /// The reserve field alpha20.
        /// </value>
        [StringLength(100)]
        public string ReserveFieldAlpha20 { get; set; } = "";

        /// <summary>
        /// Gets or sets the reserve field alpha21.
        /// </summary>
        /// <value>
        /// The reserve field alpha21.
        /// </value>
        [StringLength(100)]
        public string ReserveFieldAlpha21 { get; set; } = "";

        /// <summary>
        /// Gets or sets the reserve field alpha22.
        /// </summary>
        /// <value>
        /// The reserve field alpha22.
        /// </value>
        [StringLength(100)]
        public string ReserveFieldAlpha22 { get; set; } = "";

        /// <summary>
        /// Gets or sets the reserve field alpha23.
        /// </summary>
        /// <value>
        /// The reserve field alpha23.
        /// </value>
        [StringLength(100)]
        public string ReserveFieldAlpha23 { get; set; } = "";

        /// <summary>
        /// Gets or sets the reserve field long4.
        /// </summary>
        /// <value>
        /// The reserve field long4.
        /// </value>
        public int? ReserveFieldLong4 { get; set; } = 0;

        /// <summary>
        /// Gets or sets the reserve field long5.
        /// </summary>
        /// <value>
        /// The reserve field long5.
        /// </value>
        public int? ReserveFieldLong5 { get; set; } = 0;

        /// <summary>
        /// Gets or sets the reserve field DBL4.
        /// </summary>
        /// <value>
        /// The reserve field DBL4.
        /// </value>
        public double? ReserveFieldDbl4 { get; set; } = 0;

        /// <summary>
        /// Gets or sets the reserve field DBL5.
        /// </summary>
        /// <value>
        /// The reserve field DBL5.
        /// </value>
        public double? ReserveFieldDbl5 { get; set; } = 0;

        /// <summary>
        /// Gets the type of the person.
        /// </summary>
        /// <returns></returns>
        public PersonType GetPersonType()
        {
            // Always Supplier, matching ContactPersonType and ClassificationType, because this
            // class holds only supplier records.
            return PersonType.Supplier;
        }

        #region IPersonRef Members

        /// <summary>
        /// Explicit implementation keeps PersonType off the public surface of Supplier while still
        /// letting it act as a person reference.
        /// </summary>
        PersonType IPersonRef.PersonType => this.GetPersonType();

        /// <summary>
        /// The database key doubles as the person code, so a reference to a supplier is valid only
        /// once Id has been assigned.
        /// </summary>
        int IPersonRef.PersonCode => this.Id;

        #endregion IPersonRef Members

        #region IAddressLinesCityPost Members

        /// <summary>
        /// The postbox pair is served from the two post code fields, with PostCode1 as the postbox
        /// code and PostCode2 as the postbox.
        /// </summary>
        string IAddressLinesCityPost.PostboxCode => this.PostCode1;

        string IAddressLinesCityPost.Postbox => this.PostCode2;

        #endregion IAddressLinesCityPost Members

        #region IAddressLinesCity2 Members

        /// <summary>
        /// Address lines are fixed in this order: Name1, Name2, contact person name, then street.
        /// </summary>
        string IAddressLinesCity2.Line1 => this.Name1;

        string IAddressLinesCity2.Line2 => this.Name2;

        string IAddressLinesCity2.Line3 => this.ContactPersonName;

        string IAddressLinesCity2.Line4 => this.Street;

        /// <summary>
        /// The city code and city name come from CityCode1 and CityCode2 respectively.
        /// </summary>
        string IAddressLinesCity2.CityCode => this.CityCode1;

        string IAddressLinesCity2.City => this.CityCode2;

        #endregion IAddressLinesCity2 Members
    }
}
