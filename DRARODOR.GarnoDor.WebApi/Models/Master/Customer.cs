/*
 * Defines the customer record as two partial parts: one holds the stored fields, with length
 * limits and display hints from data annotations, and the other exposes some of those fields
 * through shared person and address interfaces. The interface members are explicit
 * implementations, so they are reachable only through an interface reference and each simply reads
 * a stored property. No copy is kept, so any property change shows at once through the interface
 * view. GetTurnovers turns the five turnover properties into year-keyed pairs. The type holds no
 * other shared state, and its members can be called in any order.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;

namespace DRARODOR.GarnoDor.WebApi.Models.Master
{
    #region Proj-Eigenschaften

    public partial class Customer : IPersonRef, IAddressLinesCityPost, IAddressLinesCity2, IPersonBase
    {
        /// <summary>
        /// The person type is a fixed Customer value that does not depend on any field. The
        /// explicit IPersonRef.PersonType member routes through this method, so both give the same
        /// answer.
        /// </summary>
        public PersonType GetPersonType() { return PersonType.Customer; }

        /// <summary>
        /// This is an explicit interface member, so callers holding a Customer reference must cast
        /// to IPersonRef to read it, or call GetPersonType directly.
        /// </summary>
        PersonType IPersonRef.PersonType => GetPersonType();
        /// <summary>
        /// The person code is the entity key Id itself. A customer that has not been stored yet,
        /// with Id 0, reports code 0.
        /// </summary>
        int IPersonRef.PersonCode => Id;

        #region Adresszeilen

        /// <summary>
        /// The postbox pair is read from PostCode1 and PostCode2, while the city-line code is read
        /// from CityCode1 further down.
        /// </summary>
        string IAddressLinesCityPost.PostboxCode => PostCode1;
        string IAddressLinesCityPost.Postbox => PostCode2;
        /// <summary>
        /// The four address lines come in a fixed order: first name line, second name line, contact
        /// person, street. Null or empty properties pass through unchanged, because nothing here
        /// filters or skips them.
        /// </summary>
        string IAddressLinesCity2.Line1 => Name1;
        string IAddressLinesCity2.Line2 => Name2;
        string IAddressLinesCity2.Line3 => ContactPersonName;
        string IAddressLinesCity2.Line4 => Street;
        /// <summary>
        /// CityCode reads CityCode1, limited to 10 characters, and City reads CityCode2, limited to
        /// 50, so the longer field carries the city name.
        /// </summary>
        string IAddressLinesCity2.CityCode => CityCode1;
        string IAddressLinesCity2.City => CityCode2;

        #endregion

        #region Umsätze

        /// <summary>
        /// This is an iterator, so nothing runs until the caller enumerates it, and the properties
        /// are read at that moment, not when the method is called. It yields five pairs, newest
        /// first, with year keys counting back from the argument. For currentYear = N the keys are
        /// N, N-1, N-2, N-3 and N-4, and the values are TurnoverCurrentYear, then
        /// TurnoverPreviousYear1 through TurnoverPreviousYear4. The year is not checked, so any int
        /// is accepted.
        /// </summary>
        public IEnumerable<KeyValuePair<int,double>> GetTurnovers(int currentYear)
        {
            yield return new KeyValuePair<int,double>(currentYear,TurnoverCurrentYear);
            yield return new KeyValuePair<int,double>(currentYear-1,TurnoverPreviousYear1);
            yield return new KeyValuePair<int,double>(currentYear-2,TurnoverPreviousYear2);
            yield return new KeyValuePair<int,double>(currentYear-3,TurnoverPreviousYear3);
            yield return new KeyValuePair<int,double>(currentYear-4,TurnoverPreviousYear4);
        }
        /// <summary>
        /// These five non-nullable values are the only source for GetTurnovers and start at 0 on a
        /// new instance. Index k in the name stands for k years before the current one.
        /// </summary>
        public double TurnoverCurrentYear { get; set; }
        public double TurnoverPreviousYear1 { get; set; }
        public double TurnoverPreviousYear2 { get; set; }
        public double TurnoverPreviousYear3 { get; set; }
        public double TurnoverPreviousYear4 { get; set; }

        #endregion
    }

    #endregion

    #region orig. Eigenschaften

    public partial class Customer
    {
        #region Beh. Code 15611
        /// <summary>
        /// The repository treats Id &lt;= 0 as "not stored". GetById and Delete answer NotFound,
        /// Update answers Invalid, and Create forces the Id to 0 before posting.
        /// </summary>
        [Key]
        public int Id { get; set; } // Int! ... statt "BehCode15611", hier auch tatsächlich vom Typ: Int32!

        /// <summary>
        /// Each StringLength value is the maximum length accepted by annotation validation. For
        /// example, a four-character LanguageCode fails the check.
        /// </summary>
        [StringLength(3)]
        public string LanguageCode { get; set; }

        /// <summary>
        /// CustomerId is separate from the key Id and may be null, and the interface members above
        /// never read it.
        /// </summary>
        public int? CustomerId { get; set; }

        [StringLength(25)]
        public string SortName { get; set; }

        [StringLength(50)]
        public string Name1 { get; set; }

        [StringLength(50)]
        public string Name2 { get; set; }

        [StringLength(10)]
        public string PostCode1 { get; set; }

        [StringLength(10)]
        public string PostCode2 { get; set; }

        [StringLength(10)]
        public string CityCode1 { get; set; }

        [StringLength(50)]
        public string CityCode2 { get; set; }

        /// <summary>
        /// DataType only marks the kind of text for display and editors. Unlike StringLength, it
        /// does not itself reject a malformed address or number.
        /// </summary>
        [StringLength(255), DataType (DataType.EmailAddress)]
        public string Email { get; set; }

        [StringLength(50), DataType (DataType.PhoneNumber)]
        public string Fax { get; set; }

        [StringLength(100)]
        public string Street { get; set; }

        [StringLength(50)]
        public string Telex { get; set; }

        [StringLength(50), DataType (DataType.PhoneNumber)]
        public string Telephone { get; set; }

        [StringLength(100)]
        public string Catalog { get; set; }

        [StringLength(80)]
        public string ContactPersonName { get; set; }

        [StringLength(10)]
        public string SupplierCode { get; set; }

        /// <summary>
        /// DateOfCreation and CreationDate are non-nullable, so an unset value is DateTime.MinValue
        /// rather than null.
        /// </summary>
        public DateTime DateOfCreation { get; set; }

        [StringLength(20)]
        public string DatevNo { get; set; }

        [StringLength(100)]
        public string DeliveryInfo { get; set; }

        public int? DeliveryAddressNo { get; set; }

        [StringLength(250)]
        public string DeliveryCondition { get; set; }

        [StringLength(80)]
        public string DiscountInfo { get; set; }

        /// <summary>
        /// The format prints the stored number with two decimals and a percent sign, without
        /// scaling it. A value of 12.5 shows as "12.50 %", with the decimal and group separators
        /// depending on the current culture. A value of 0.125 would show as "0.13 %".
        /// </summary>
        [DisplayFormat(DataFormatString = "{0:N2} %")]
        public double? DiscountRate { get; set; }

        [StringLength(250)]
        public string DeliveryArt { get; set; }

        public int? InvoiceAddressNo { get; set; }

        [StringLength(250)]
        public string PaymentCondition { get; set; }

        [StringLength(255), DataType(DataType.MultilineText)]
        public string Remarks { get; set; }

        [StringLength(20)]
        public string VatId { get; set; }

        [StringLength(25)]
        public string BankCode { get; set; }

        [StringLength(25)]
        public string BankAccountNo { get; set; }

        [StringLength(50)]
        public string ReportFileNameDoc { get; set; }

        [StringLength(50)]
        public string ReportFileNameTxt { get; set; }

        [StringLength(100)]
        public string ReportFilePath { get; set; }

        [StringLength(255)]
        public string ImageFilePath { get; set; }

        [StringLength(10)]
        public string BranchCode { get; set; }

        [StringLength(1)]
        public string ClassificationType { get; set; }

        [StringLength(4)]
        public string ClassificationCode { get; set; }

        [StringLength(1)]
        public string CurrencyNo { get; set; }

        [StringLength(3)]
        public string RepresentativeCode { get; set; }

        public DateTime CreationDate { get; set; }

        public int ContactPersonCode { get; set; }

        [StringLength(3)]
        public string ReserveFieldAlpha1 { get; set; }

        [StringLength(3)]
        public string ReserveFieldAlpha2 { get; set; }

        [StringLength(3)]
        public string ReserveFieldAlpha3 { get; set; }

        [StringLength(255), DataType(DataType.Url)]
        public string Internet { get; set; }

        [StringLength(50)]
        public string ReserveFieldAlpha6 { get; set; }

        public DateTime? ReserveFieldDate { get; set; }

        /// <summary>
        /// The copy count is a double, so whole-number use depends on the callers that read it.
        /// </summary>
        public double AddInvoiceCopyCount { get; set; }

        [StringLength(50)]
        public string CmReserveFieldAlpha7 { get; set; }

        [StringLength(50)]
        public string CmReserveFieldAlpha8 { get; set; }

        [StringLength(30)]
        public string SwiftCode { get; set; }

        [StringLength(50)]
        public string IbanCode { get; set; }

        [StringLength(50)]
        public string Bankname { get; set; }

        [StringLength(3)]
        public string WexCode { get; set; }

        [StringLength(200)]
        public string ExcellFileName1 { get; set; }

        [StringLength(200)]
        public string ExcellFileName2 { get; set; }

        [StringLength(200)]
        public string PhotoFileName { get; set; }

        [StringLength(3)]
        public string CmResFldAlpha9 { get; set; }

        [StringLength(50)]
        public string CmResFldAlpha10 { get; set; }

        [StringLength(1)]
        public string CmResFldAlpha11 { get; set; }

        [StringLength(1)]
        public string CmResFldAlpha12 { get; set; }

        /// <summary>
        /// InvoicePerEmail is a plain bool and starts false. OrderConfirmationPerEmail further down
        /// is nullable and starts null, so "not set" and "no" are different states there.
        /// </summary>
        public bool InvoicePerEmail { get; set; }

        /// <summary>
        /// The coordinates and LocationDate are nullable and stay null until a location is
        /// recorded.
        /// </summary>
        public double? Latitude { get; set; }

        public double? Longitude { get; set; }

        public DateTime? LocationDate { get; set; }

        /// <summary>
        /// LastUpdateDate can never be null. RecordUpdateDatetime below can be.
        /// </summary>
        public DateTime LastUpdateDate { get; set; }

        [StringLength(255), DataType(DataType.EmailAddress)]
        public string EmailOrderConfirmation { get; set; }

        public bool? OrderConfirmationPerEmail { get; set; }

        [StringLength(255), DataType(DataType.EmailAddress)]
        public string EmailInvoice { get; set; }

        public int? Day1 { get; set; }

        public int? Day2 { get; set; }

        public int? Day3 { get; set; }

        public int? Tax2 { get; set; }

        public DateTime? RecordUpdateDatetime { get; set; }

        public double? CrefoTurnover { get; set; }

        public int? CrefoEmployeeCount { get; set; }

        public double? CrefoLimit { get; set; }

        public double? CrefoCreditLimit { get; set; }

        public DateTime? CreditRatingValidToDate { get; set; }

        /// <summary>
        /// NewsletterCode is a bool. The separate Newsletter field further down is a nullable int
        /// that starts at 0.
        /// </summary>
        public bool NewsletterCode { get; set; }

        public DateTime? ExtOpenInvEffectiveDate { get; set; }

        public DateTime? ExtOpenInvLastChange { get; set; }

        public DateTime? ExtOpenInvLastChange2 { get; set; }

        public DateTime? ExtOpenInvEffDateTop { get; set; }

        public DateTime? ExtOpenInvEffectiveDateSaal { get; set; }

        public DateTime? ExtOpenInvLastChangeSaal { get; set; }

        public bool CmResNum8 { get; set; }

        public bool CmResNum9 { get; set; }

        public DateTime? CmReserveDate1 { get; set; }

        public DateTime? CmReserveDate2 { get; set; }

        public DateTime? MandatDate { get; set; }

        public DateTime? LastdirectdebitDate { get; set; }

        public DateTime? LastdirectdebitDateOld { get; set; }

        public DateTime? LastresFldDate { get; set; }

        public DateTime? InvAddNewDt { get; set; }

        public DateTime? InvAddChDt { get; set; }

        public DateTime? ReserveFieldDate3 { get; set; }

        public DateTime? ReserveFieldDate4 { get; set; }

        public DateTime? ReserveFieldDate5 { get; set; }

        public DateTime? ReserveFieldDate6 { get; set; }

        public DateTime? CpResDate1 { get; set; }

        public DateTime? CpResDate2 { get; set; }

        #endregion

        #region Direkt anderes NULLABLE !!!
        /// <summary>
        /// Every property in this group has a nullable or reference type but is given an initial
        /// value of 0, "", false or Office. A freshly constructed customer therefore starts with
        /// these values instead of null, while the types still allow null to be assigned later.
        /// </summary>
        public double? CmTurnoverYr1 { get; set; } = 0;
        public double? CmTurnoverYr2 { get; set; } = 0;
        public double? CmTurnoverYr3 { get; set; } = 0;
        public double? TurnoverLastYearSaal { get; set; } = 0;
        public double? TurnoverLastYear1Saal { get; set; } = 0;
        public double? TurnoverLastYear2Saal { get; set; } = 0;
        public double? CumulativeSalesValue { get; set; } = 0;
        public Indicator Indicator { get; set; } = Indicator.Office; // Normalerweise 0! Es handelt sich aber dabei um eine enum, deren default = Office!
        public double? PriceGroup { get; set; } = 0;
        public double? ReserveFieldNumber3 { get; set; } = 0;
        public double? CmResFldNum4 { get; set; } = 0;
        public double? CmResFldNum5 { get; set; } = 0;
        public int? CmResFldNum6 { get; set; } = 0;
        public double? CmResFldNum7 { get; set; } = 0;
        [StringLength(100)]
        public string CmResFldAlpha17 { get; set; } = "";
        [StringLength(255)]
        public string FolderName { get; set; } = "";
        [StringLength(3)]
        public string FirstContactClassification { get; set; } = "";
        public int? Newsletter { get; set; } = 0;
        [StringLength(20)]
        public string CrefoNumber { get; set; } = "";
        [StringLength(20)]
        public string CrefoCreditRating { get; set; } = "";
        public double? TurnoverFromOldSystem1 { get; set; } = 0; // Hierüber ist nichts bekannt!
        public double? TurnoverFromOldSystem2 { get; set; } = 0; // Hierüber ist nichts bekannt!
        public double? TurnoverFromOldSystem3 { get; set; } = 0; // Hierüber ist nichts bekannt!
        public double? TurnoverFromOldSystem4 { get; set; } = 0; // Hierüber ist nichts bekannt!
        [StringLength(3)]
        public string CatalogInformation { get; set; } = "";
        /// <summary>
        /// The flat-rate flag starts false rather than null. The two flat-rate charges below start
        /// at 0.
        /// </summary>
        public bool? Flatratepayment { get; set; } = false;
        public double? FreightChargeFlatrate { get; set; } = 0;
        public double? PackingChargeFlatrate { get; set; } = 0;
        [StringLength(3)]
        public string FibuexportFlag { get; set; } = "";
        [StringLength(100)]
        public string SkypeId { get; set; } = "";
        public double? ExtOpenInvAmount { get; set; } = 0;
        [StringLength(30)]
        public string ExtOpenInvReminderStepNo { get; set; } = "";
        public double? ExtOpenInvAmountTop { get; set; } = 0;
        [StringLength(30)]
        public string ExtOpenInvRemStepNoTop { get; set; } = "";
        public double? ExtOpenInvAmountSaal { get; set; } = 0;
        [StringLength(10)]
        public string ExtOpenInvReminderStepNoSaal { get; set; } = "";
        [StringLength(255)]
        public string CmOutlookFolder { get; set; } = "";
        [StringLength(10)]
        public string CmResFldAlpha21 { get; set; } = "";
        [StringLength(10)]
        public string CmResFldAlpha22 { get; set; } = "";
        public int? VersionNo { get; set; } = 0;
        public int? CompanyNo { get; set; } = 0;
        public int? MasterCustomerCode { get; set; } = 0;
        [StringLength(35)]
        public string GinId { get; set; } = "";
        [StringLength(35)]
        public string GinIdOld { get; set; } = "";
        [StringLength(70)]
        public string GinName { get; set; } = "";
        [StringLength(70)]
        public string GinNameOld { get; set; } = "";
        [StringLength(35)]
        public string MandatId { get; set; } = "";
        [StringLength(35)]
        public string MandatIdOld { get; set; } = "";
        [StringLength(35)]
        public string MandatIdOld2 { get; set; } = "";
        [StringLength(50)]
        public string IbanCodeOld { get; set; } = "";
        [StringLength(50)]
        public string IbanCodeOld2 { get; set; } = "";
        [StringLength(10)]
        public string StateLastschrift { get; set; } = "";
        [StringLength(10)]
        public string StateChanged { get; set; } = "";
        [StringLength(50)]
        public string LastresFldAlpha { get; set; } = "";
        [StringLength(20)]
        public string TaxGroupCode { get; set; } = "";
        /// <summary>
        /// BuergelInfo is the only string here without a StringLength attribute, so annotation
        /// validation puts no length limit on it.
        /// </summary>
        public string BuergelInfo { get; set; } = "";
        public double? CreditLimit { get; set; } = 0;
        [StringLength(255)]
        public string CmResFldAlpha23 { get; set; } = "";
        [StringLength(255)]
        public string CmResFldAlpha24 { get; set; } = "";
        [StringLength(255)]
        public string CmResFldAlpha25 { get; set; } = "";
        /// <summary>
        /// DeliveryNotice and DpdPredic are nullable ints that start at 0 like the reserve numbers
        /// around them.
        /// </summary>
        public int? DeliveryNotice { get; set; } = 0;
        public int? CmResFldLong2 { get; set; } = 0;
        public int? CmResFldLong3 { get; set; } = 0;
        public double? CmResFldDbl1 { get; set; } = 0;
        public double? CmResFldDbl2 { get; set; } = 0;
        public double? CmResFldDbl3 { get; set; } = 0;
        public int? DpdPredic { get; set; } = 0;
        [StringLength(100)]
        public string CmResFldAlpha26 { get; set; } = "";
        [StringLength(100)]
        public string CmResFldAlpha27 { get; set; } = "";
        [StringLength(100)]
        public string CmResFldAlpha28 { get; set; } = "";
        [StringLength(100)]
        public string CmResFldAlpha29 { get; set; } = "";
        [StringLength(100)]
        public string CmResFldAlpha30 { get; set; } = "";
        public int? CmResFldLong4 { get; set; } = 0;
        public int? CmResFldLong5 { get; set; } = 0;
        public double? CmResFldDbl4 { get; set; } = 0;
        public double? CmResFldDbl5 { get; set; } = 0;
        public int? ProvisionCustomerCode { get; set; } = 0;
        public double? ProvisionRate { get; set; } = 0;
        public int? IndustryPrice { get; set; } = 0;
        public double? RevenueReduction { get; set; } = 0;
        [StringLength(255)]
        public string GlnNo { get; set; } = "";
        public int? EdiDel { get; set; } = 0;
        public int? EdiInv { get; set; } = 0;
        public int? InvoiceAddNoEdi { get; set; } = 0;
        /// <summary>
        /// DiscountRate2 and DiscountRate3 start at 0, while DiscountRate above starts null and
        /// carries the percent display format.
        /// </summary>
        public double? DiscountRate2 { get; set; } = 0;
        public double? DiscountRate3 { get; set; } = 0;
        [StringLength(255)]
        public string DiscountDesc { get; set; } = "";
        [StringLength(255)]
        public string DiscountDesc2 { get; set; } = "";
        [StringLength(255)]
        public string DiscountDesc3 { get; set; } = "";
        public int? ArticlePriceCustomerCode { get; set; } = 0;
        public double? RepresentativeProvisionRate1 { get; set; } = 0;
        public double? RepresentativeProvisionRate2 { get; set; } = 0;
        #endregion
    }

    #endregion
}
