/*
 * Handles the settlement side of an invoice held in Inv: payment means and their accounts, payment
 * terms, taxes, allowances and charges, logistics charges, advance payments, billing period,
 * delivery and completion dates, and the monetary totals. The public methods find items by index
 * through the private helpers Means, Terms, Tax, Charge and Advance. When these give null, getters
 * fall back to empty or default values and setters do nothing. Totals are kept as a string array
 * indexed by iXML.SummationType, with a parallel array of currencies. The partial Write… methods
 * turn the same data into CII elements, and ReadSettlement and ReadAccount read it back using the
 * same element names.
 */
using System;
using System.Globalization;
using System.Runtime.InteropServices;
using System.Xml;

namespace AlviNia;

public partial class XML
{
    /// <summary>
    /// A bad Index yields a new PaymentTerms, so every output gets that object's defaults;
    /// PeriodUnit is not given back.
    /// </summary>
    public void TradePaymentTerm(int Index, ref string Description, [Optional, DefaultParameterValue("")] ref string ActualDiscountAmount, [Optional, DefaultParameterValue("")] ref string CalculationPercent, [Optional, DefaultParameterValue("")] ref string DirectDebitMandateID, [Optional, DefaultParameterValue("")] ref string BasisDateTime, [Optional, DefaultParameterValue("")] ref string BasisPeriod, [Optional, DefaultParameterValue("")] ref string DueDate, string DiscountBasisAmount = "")
    {
        // DiscountBasisAmount is an input and cannot carry a value out; the terms object (PaymentTerms.BasisAmount) holds it.
        iXML.PaymentTerms t = Terms(Index) ?? new();
        Description = t.Description;
        ActualDiscountAmount = t.ActualDiscountAmount;
        CalculationPercent = t.CalculationPercent;
        DirectDebitMandateID = t.DirectDebitMandateID;
        // Dates come back as their stored text, without their format.
        BasisDateTime = t.BasisDateTime.DateTimeString;
        BasisPeriod = t.Period;
        DueDate = t.DueDate.DateTimeString;
    }

    // In the order of iXML.SummationType.
    public void WriteTotals(string NettoTotal, string Total, string DuePayable, string TaxableTotal = "0.00", string TaxTotal = "0.00", string DiscountTotal = "0.00", string Prepaid = "0.00", string RoundingAmount = "0.00", string ChargeTotal = "0.00") => Inv.Totals = new[] { NettoTotal, ChargeTotal, DiscountTotal, TaxableTotal, TaxTotal, RoundingAmount, Total, Prepaid, DuePayable };

    /// <summary>
    /// The parameter order differs from the array order: t[0] is the net total and t[8] the amount
    /// due, matching the positions that WriteTotals fills.
    /// </summary>
    public void getTotals(ref string NettoTotal, [Optional, DefaultParameterValue("0.00")] ref string Total, [Optional, DefaultParameterValue("0.00")] ref string DuePayable, [Optional, DefaultParameterValue("0.00")] ref string TaxableTotal, [Optional, DefaultParameterValue("0.00")] ref string TaxTotal, [Optional, DefaultParameterValue("0.00")] ref string DiscountTotal, [Optional, DefaultParameterValue("0.00")] ref string Prepaid, [Optional, DefaultParameterValue("0.00")] ref string RoundingAmount, [Optional, DefaultParameterValue("0.00")] ref string ChargeTotal, [Optional, DefaultParameterValue("")] ref string Currency)
    {
        iXML.ZUGFeRD inv = Inv;
        string[] t = inv.Totals;
        (NettoTotal, ChargeTotal, DiscountTotal, TaxableTotal, TaxTotal, RoundingAmount, Total, Prepaid, DuePayable) = (t[0], t[1], t[2], t[3], t[4], t[5], t[6], t[7], t[8]);
        // Array.Find gives null when no total has a currency, and the invoice currency is then
        // returned. Otherwise the first non-empty total currency is used; for example, currencies
        // "", "EUR", … give "EUR".
        Currency = Array.Find(inv.TotalCurrencies, c => !string.IsNullOrEmpty(c)) ?? inv.Currency;
    }

    /// <summary>
    /// Each double becomes text through Amount, so 1234.5 becomes "1234.50" with no group
    /// separator. Like the string overload, it leaves TotalCurrencies as they were.
    /// </summary>
    public void WriteTotals(double NettoTotal, double Total, double DuePayable, double TaxableTotal = 0.0, double TaxTotal = 0.0, double DiscountTotal = 0.0, double Prepaid = 0.0, double RoundingAmount = 0.0, double ChargeTotal = 0.0) => WriteTotals(Amount(NettoTotal), Amount(Total), Amount(DuePayable), Amount(TaxableTotal), Amount(TaxTotal), Amount(DiscountTotal), Amount(Prepaid), Amount(RoundingAmount), Amount(ChargeTotal));

    public void GetBillingPeriod(ref string StartDateTime, ref string EndDateTime, [Optional, DefaultParameterValue("102")] ref string DateFormat)
    {
        iXML.BillingPeriod p = Inv.BillingPeriod;
        StartDateTime = p.StartDateTime.DateTimeString;
        EndDateTime = p.EndDateTime.DateTimeString;
        // Both dates are written with one format, but either date may be empty, so the format is
        // taken from the start date when it has one and from the end date otherwise.
        DateFormat = StartDateTime != "" ? p.StartDateTime.Format : p.EndDateTime.Format;
    }

    /// <summary>
    /// Both dates share DateFormat; an empty start or end date is kept as an empty string.
    /// </summary>
    public void WriteBillingPeriod(string StartDateTime, string EndDateTime, string DateFormat = "102") => Inv.BillingPeriod = new() { StartDateTime = Date(StartDateTime, DateFormat), EndDateTime = Date(EndDateTime, DateFormat) };

    public iXML.PaymentMeans get_InvoicePaymentMeans(int Index) => Means(Index);

    /// <summary>
    /// The number parsed by the INT variant is cast to the enum, so a code that cannot be parsed
    /// becomes enum value 0.
    /// </summary>
    public iXML.Payment_Means get_InvoicePaymentMeansCode(int Index) => (iXML.Payment_Means)get_InvoicePaymentMeansCodeINT(Index);

    public int get_InvoicePaymentMeansCodeINT(int Index)
    {
        // TryParse leaves code at 0 for a missing means, an empty code or a non-numeric code; a
        // code of "30" gives 30.
        int.TryParse(Means(Index)?.TypeCode, out int code);
        return code;
    }

    /// <summary>
    /// UseCreditor selects the creditor account and false the debtor account; a missing means or an
    /// absent account gives "".
    /// </summary>
    public string get_InvoicePaymentMeansIBAN(int Index, bool UseCreditor) => Account(Index, UseCreditor)?.IBAN ?? "";

    public string get_InvoicePaymentMeansBIC(int Index, bool UseCreditor) => Account(Index, UseCreditor)?.BIC ?? "";

    public string get_InvoicePaymentMeansBankName(int Index, bool UseCreditor) => Account(Index, UseCreditor)?.BankName ?? "";

    public string get_InvoicePaymentMeansAccountName(int Index, bool UseCreditor) => Account(Index, UseCreditor)?.AccountName ?? "";

    /// <summary>
    /// The integer value of the enum is the index into Totals.
    /// </summary>
    public string GetMonetarySummation(iXML.SummationType SummationType) => Item(Inv.Totals, (int)SummationType, "summation type") ?? "";

    public void AddMonetarySummation(string Amount, iXML.SummationType SummationType, string CurrencyID = "")
    {
        iXML.ZUGFeRD inv = Inv;
        // When Item yields null for that index, both the amount and the currency stay untouched.
        // Otherwise they are stored together, and an empty CurrencyID clears any earlier currency
        // for that slot.
        if (Item(inv.Totals, (int)SummationType, "summation type") == null) return;
        inv.Totals[(int)SummationType] = Amount;
        inv.TotalCurrencies[(int)SummationType] = CurrencyID;
    }

    public string get_PaymentTermsDescription(int Index) => Terms(Index)?.Description ?? "";

    /// <summary>
    /// This null-conditional assignment writes nothing when the term does not exist.
    /// </summary>
    public void set_PaymentTermsDescription(int Index, string value) => Terms(Index)?.Description = value;

    public string get_PaymentTermsDate(int Index) => Terms(Index)?.DueDate.DateTimeString ?? "";

    /// <summary>
    /// Replaces only the date text, so the date keeps the format it already had.
    /// </summary>
    public void set_PaymentTermsDate(int Index, string value) => Terms(Index)?.DueDate.DateTimeString = value;

    public int PaymentTermsCount() => Inv.PaymentTerms.Count;

    /// <summary>
    /// Removes every payment term; Add calls after this start a new list.
    /// </summary>
    public void removeTradePaymentTerms() => Inv.PaymentTerms.Clear();

    /// <summary>
    /// The discount parameters map onto the discount-term fields: DiscountPercent to
    /// CalculationPercent, DiscountAmount to ActualDiscountAmount and BasisOfDiscountAmount to
    /// BasisAmount. No basis date can be set here.
    /// </summary>
    public void AddTradePaymentTerms(string Description, string DueDate = "", string DueDateFormat = "", string DirectDebitMandateID = "", string PeriodUnit = "", string Period = "", string DiscountPercent = "", string DiscountAmount = "", string BasisOfDiscountAmount = "") => Inv.PaymentTerms.Add(new() { Description = Description, DueDate = Date(DueDate, DueDateFormat), DirectDebitMandateID = DirectDebitMandateID, PeriodUnit = PeriodUnit, Period = Period, CalculationPercent = DiscountPercent, ActualDiscountAmount = DiscountAmount, BasisAmount = BasisOfDiscountAmount });

    public int LogisticsServiceChargesCount() => Inv.LogisticsCharges.Count;

    /// <summary>
    /// A bad Index yields a new charge, so every output gets that object's defaults.
    /// </summary>
    public void GetLogisticsServiceCharge(int Index, ref string Description, ref string AppliedAmount, ref string AppliedAmountCurrencyID, string TypeCode, ref string CategoryCode, ref string ApplicablePercent)
    {
        // TypeCode is an input of the interface, so the charge's tax type cannot be given back here.
        iXML.LogisticsServiceCharge c = Item(Inv.LogisticsCharges, Index, "logistics service charge") ?? new();
        (Description, AppliedAmount, AppliedAmountCurrencyID, CategoryCode, ApplicablePercent) = (c.Description, c.AppliedAmount, c.AppliedAmountCurrencyID, c.Tax.CategoryCode, c.Tax.RateApplicablePercent);
    }

    /// <summary>
    /// Each logistics charge carries exactly one tax object, which holds the type, the category and
    /// the rate.
    /// </summary>
    public void AddLogisticsServiceCharge(string Description, string AppliedAmount, string AppliedAmountCurrencyID, string TypeCode, string CategoryCode, string ApplicablePercent) => Inv.LogisticsCharges.Add(new() { Description = Description, AppliedAmount = AppliedAmount, AppliedAmountCurrencyID = AppliedAmountCurrencyID, Tax = new() { TypeCode = TypeCode, CategoryCode = CategoryCode, RateApplicablePercent = ApplicablePercent } });

    public void AddTradeAllowanceCharge(bool ChargeIndicator, string BasisAmount, string BasisAmountCurrencyID, string ActualAmount, string ActualAmountCurrencyID, string TypeCode, string CategoryCode, string TAXRateApplicablePercent, string Reason = "", string CalculationPercent = "", string ReasonCode = "", string SequenceNumeric = "")
    {
        // CII writes the basis amount without a currency (EN 16931), so BasisAmountCurrencyID is not kept.
        iXML.TradeAllowanceCharge a = new() { ChargeIndicator = ChargeIndicator, SequenceNumeric = SequenceNumeric, CalculationPercent = CalculationPercent, BasisAmount = BasisAmount, ActualAmount = ActualAmount, Currency = ActualAmountCurrencyID, ReasonCode = ReasonCode, Reason = Reason };
        // A charge added here has one tax entry, which GetTradeAllowanceChargeTax reads back with
        // TaxItem 0.
        a.Taxes.Add(new() { TypeCode = TypeCode, CategoryCode = CategoryCode, RateApplicablePercent = TAXRateApplicablePercent });
        Inv.AllowanceCharges.Add(a);
    }

    /// <summary>
    /// The tax getters and setters all use Tax(Index); for an index with no tax, the getters return
    /// "" and the setters do nothing.
    /// </summary>
    public string get_TradeTaxBasisAmount(long Index) => Tax(Index)?.BasisAmount ?? "";

    public void set_TradeTaxBasisAmount(long Index, string value) => Tax(Index)?.BasisAmount = value;

    public string get_TradeTaxPercent(long Index) => Tax(Index)?.RateApplicablePercent ?? "";

    public void set_TradeTaxPercent(long Index, string value) => Tax(Index)?.RateApplicablePercent = value;

    public string get_TradeTaxType(long Index) => Tax(Index)?.TypeCode ?? "";

    public void set_TradeTaxType(long Index, string value) => Tax(Index)?.TypeCode = value;

    public string get_TradeTaxCategory(long Index) => Tax(Index)?.CategoryCode ?? "";

    public void set_TradeTaxCategory(long Index, string value) => Tax(Index)?.CategoryCode = value;

    public int SpecifiedAdvancePaymentCount() => Inv.AdvancePayments.Count;

    public void GetSpecifiedAdvancePaymentTax(int index, int TaxIndex, ref string CalculatedAmount, [Optional, DefaultParameterValue("")] ref string TypeCode, [Optional, DefaultParameterValue("")] ref string ExemptionReason, [Optional, DefaultParameterValue("")] ref string CategoryCode, [Optional, DefaultParameterValue("")] ref string RateApplicablePercent)
    {
        // Falls back to an empty tax when the advance payment or its tax entry is missing.
        // TypeCode is set to empty explicitly, so a missing tax reports no type.
        iXML.Trade_Tax t = (Advance(index) is iXML.AdvancePayment p ? Item(p.Taxes, TaxIndex, "tax of advance payment " + index) : null) ?? new() { TypeCode = "" };
        (CalculatedAmount, TypeCode, ExemptionReason, CategoryCode, RateApplicablePercent) = (t.CalculatedAmount, t.TypeCode, t.ExemptionReason, t.CategoryCode, t.RateApplicablePercent);
    }

    public void GetSpecifiedAdvancePayment(int index, ref string PaidAmount, [Optional, DefaultParameterValue(0)] ref int TaxCount, [Optional, DefaultParameterValue("")] ref string ReceivedDate, [Optional, DefaultParameterValue("102")] ref string ReceivedDateFormat, [Optional, DefaultParameterValue("")] ref string InvoiceNumber, [Optional, DefaultParameterValue("")] ref string TypeCode, [Optional, DefaultParameterValue("")] ref string InvoiceDate, [Optional, DefaultParameterValue("")] ref string InvoiceDateFormat)
    {
        // A missing advance payment yields a new one, which gives TaxCount 0 and that object's
        // default values.
        iXML.AdvancePayment p = Advance(index) ?? new();
        PaidAmount = p.PaidAmount;
        TaxCount = p.Taxes.Count;
        ReceivedDate = p.ReceivedDate.DateTimeString;
        // Formats are returned even when the date is empty, unlike the referenced-document
        // getters, which blank them.
        ReceivedDateFormat = p.ReceivedDate.Format;
        InvoiceNumber = p.Invoice.IssuerAssignedID;
        TypeCode = p.Invoice.TypeCode;
        InvoiceDate = p.Invoice.IssueDateTime.DateTimeString;
        InvoiceDateFormat = p.Invoice.IssueDateTime.Format;
    }

    public void AddSpecifiedAdvancePayment(string PaidAmount, string CalculatedTAXAmount, string ReceivedDate = "", string ReceivedDateFormat = "102", string TAXRatePercent = "", string TAXExemptionReason = "", string TAXTypeCode = "VAT", string TAXCategoryCode = "S", string InvoiceNumber = "", string TypeCode = "", string InvoiceDate = "", string InvoiceDateFormat = "")
    {
        // Each call adds one advance payment with one included tax. The tax type defaults to "VAT"
        // and the category to "S".
        iXML.AdvancePayment p = new() { PaidAmount = PaidAmount, ReceivedDate = Date(ReceivedDate, ReceivedDateFormat), Invoice = new() { IssuerAssignedID = InvoiceNumber, TypeCode = TypeCode, IssueDateTime = Date(InvoiceDate, InvoiceDateFormat) } };
        p.Taxes.Add(new() { CalculatedAmount = CalculatedTAXAmount, TypeCode = TAXTypeCode, ExemptionReason = TAXExemptionReason, CategoryCode = TAXCategoryCode, RateApplicablePercent = TAXRatePercent });
        Inv.AdvancePayments.Add(p);
    }

    /// <summary>
    /// Each call appends one header tax entry; Date gives the tax point date the format "102" when
    /// none is given.
    /// </summary>
    public void AddTradeTax(string CalculatedAmount, string CalculatedAmountCurrencyID, string BasisAmount, string BasisAmountCurrencyID, string TypeCode, string CategoryCode, string ApplicablePercent, string ExemptionReason = "", string TaxPointDate = "", string TaxPointDateFormat = "", string DueDateTypeCode = "", string ExemptionReasonCode = "") => Inv.Taxes.Add(new() { CalculatedAmount = CalculatedAmount, CalculatedAmountCurrencyID = CalculatedAmountCurrencyID, TypeCode = TypeCode, ExemptionReason = ExemptionReason, BasisAmount = BasisAmount, BasisAmountCurrencyID = BasisAmountCurrencyID, CategoryCode = CategoryCode, ExemptionReasonCode = ExemptionReasonCode, TaxPointDate = Date(TaxPointDate, TaxPointDateFormat), DueDateTypeCode = DueDateTypeCode, RateApplicablePercent = ApplicablePercent });

    public void GetTradeAllowanceCharge(int Item, ref bool ChargeIndicator, ref string CalculationPercent, ref string BasisAmount, ref string BasisQuantity, ref string BasisQuantityUnitCode, ref string ActualAmount, ref string Reason, ref string ReasonCode, [Optional, DefaultParameterValue("")] ref string SequenceNumeric, [Optional, DefaultParameterValue("")] ref string Currency, [Optional, DefaultParameterValue(0)] ref int TaxCount)
    {
        // Item is a parameter name here, so Charge receives the index; a missing charge yields a
        // new one with its defaults.
        iXML.TradeAllowanceCharge a = Charge(Item) ?? new();
        ChargeIndicator = a.ChargeIndicator;
        CalculationPercent = a.CalculationPercent;
        BasisAmount = a.BasisAmount;
        BasisQuantity = a.BasisQuantity;
        BasisQuantityUnitCode = a.BasisQuantityUnitCode;
        ActualAmount = a.ActualAmount;
        Reason = a.Reason;
        ReasonCode = a.ReasonCode;
        SequenceNumeric = a.SequenceNumeric;
        Currency = a.Currency;
        TaxCount = a.Taxes.Count;
    }

    public void GetTradeAllowanceChargeTax(int Item, int TaxItem, ref string TaxRate, ref string CategoryCode, ref string TypeCode, ref string TaxReason, ref string CalculatedAmount)
    {
        // this.Item names the lookup method, because the parameter Item hides it inside this
        // method.
        iXML.Trade_Tax t = (Charge(Item) is iXML.TradeAllowanceCharge a ? this.Item(a.Taxes, TaxItem, "tax of allowance or charge " + Item) : null) ?? new() { TypeCode = "" };
        (TaxRate, CategoryCode, TypeCode, TaxReason, CalculatedAmount) = (t.RateApplicablePercent, t.CategoryCode, t.TypeCode, t.ExemptionReason, t.CalculatedAmount);
    }

    public iXML.TradeAllowanceCharge get_TradeAllowanceChargeItem(int Item) => Charge(Item);

    public void set_TradeAllowanceChargeItem(int Item, iXML.TradeAllowanceCharge value)
    {
        // The Charge lookup serves as the range check, so a bad index leaves the list unchanged.
        if (Charge(Item) != null) Inv.AllowanceCharges[Item] = value;
    }

    public iXML.TradeTax get_TradeTaxItem(int Item) => Tax(Item);

    public void set_TradeTaxItem(int Item, iXML.TradeTax value)
    {
        // Like the allowance setter, replaces only an existing entry; Tax is the range check.
        if (Tax(Item) != null) Inv.Taxes[Item] = value;
    }

    /// <summary>
    /// Converts the enum to its integer as text, so a member with value 30 is stored as "30", then
    /// uses the string overload.
    /// </summary>
    public void AddPaymentMeans(iXML.Payment_Means Payment_Type, string Comment, string FinancialAccount_IBANID, string AccountName = "", string FinancialAccount_ProprietaryID = "", string BICID = "", string GermanBankleitzahlID = "", string BankName = "", bool isDirectDebit = false, string DirectDebitID = "", string DirectDebitAgencyID = "") => AddPaymentMeans(((int)Payment_Type).ToString(), Comment, FinancialAccount_IBANID, AccountName, FinancialAccount_ProprietaryID, BICID, GermanBankleitzahlID, BankName, isDirectDebit, DirectDebitID, DirectDebitAgencyID);

    public void AddPaymentMeans(string Payment_Type, string Comment, string FinancialAccount_IBANID, string AccountName = "", string FinancialAccount_ProprietaryID = "", string BICID = "", string GermanBankleitzahlID = "", string BankName = "", bool isDirectDebit = false, string DirectDebitID = "", string DirectDebitAgencyID = "")
    {
        // A direct debit draws from the payer's (debtor's) account; DirectDebitID is the creditor identifier.
        iXML.ZUGFeRD inv = Inv;
        iXML.PaymentMeans m = new() { TypeCode = Payment_Type, Information = Comment };
        iXML.FinancialAccount a = new() { IBAN = FinancialAccount_IBANID, AccountName = AccountName, ProprietaryID = FinancialAccount_ProprietaryID, BIC = BICID, GermanBankleitzahlID = GermanBankleitzahlID, BankName = BankName };
        // Each means carries one account from this call: it goes to Debtor for a direct debit and
        // to Creditor otherwise, and the other side keeps whatever the new PaymentMeans starts
        // with.
        if (isDirectDebit) m.Debtor = a;
        else m.Creditor = a;
        inv.Payments.Add(m);
        // The creditor reference belongs to the whole invoice, not to one means: a later call with
        // a non-empty DirectDebitID overwrites it, and an empty one leaves it as it was.
        if (string.IsNullOrEmpty(DirectDebitID)) return;
        inv.CreditorReferenceID = DirectDebitID;
        inv.CreditorReferenceAgencyID = DirectDebitAgencyID;
    }

    public void AddPaymentMeansCard(iXML.Payment_Means Payment_Type, string Comment, string CardNumber, string CardholderName) => AddPaymentMeansCard(((int)Payment_Type).ToString(), Comment, CardNumber, CardholderName);

    /// <summary>
    /// A card means stores no account; WriteSettlement writes the number and holder as the
    /// ApplicableTradeSettlementFinancialCard group.
    /// </summary>
    public void AddPaymentMeansCard(string Payment_Type, string Comment, string CardNumber, string CardholderName) => Inv.Payments.Add(new() { TypeCode = Payment_Type, Information = Comment, CardID = CardNumber, CardholderName = CardholderName });

    public void Set_Actual_DeliveryDate(string DeliveryDate, string DeliveryDateFormat = "102") => Inv.DeliveryDate = Date(DeliveryDate, DeliveryDateFormat);

    public void AddReceivableSpecifiedTradeAccountingAccount(string ID, string TypeCode = "") => Inv.ReceivableAccounts.Add(new() { ID = ID, TypeCode = TypeCode });

    /// <summary>
    /// Another name for Set_Actual_DeliveryDate, with the same default format.
    /// </summary>
    public void SetActualDeliveryDate(string OccurrenceDateTime, string Format = "102") => Set_Actual_DeliveryDate(OccurrenceDateTime, Format);

    /// <summary>
    /// Returns the stored format even when no date is set.
    /// </summary>
    public void GetActualDeliveryDate(ref string OccurrenceDateTime, [Optional, DefaultParameterValue("102")] ref string Format) => (OccurrenceDateTime, Format) = (Inv.DeliveryDate.DateTimeString, Inv.DeliveryDate.Format);

    /// <summary>
    /// WriteSettlement writes the completion date inside the billing period element.
    /// </summary>
    public void SetCompleteDate(string CompleteDateTime, string Format = "102") => Inv.CompleteDate = Date(CompleteDateTime, Format);

    public void GetCompleteDate(ref string CompleteDateTime, [Optional, DefaultParameterValue("102")] ref string Format) => (CompleteDateTime, Format) = (Inv.CompleteDate.DateTimeString, Inv.CompleteDate.Format);

    // ---------------------------------------------------------------- items and values

    iXML.PaymentMeans Means(int Index) => Item(Inv.Payments, Index, "payment means");

    /// <summary>
    /// Null when the means is missing or when the chosen side has no account.
    /// </summary>
    iXML.FinancialAccount Account(int Index, bool UseCreditor) => Means(Index) is iXML.PaymentMeans m ? (UseCreditor ? m.Creditor : m.Debtor) : null;

    iXML.PaymentTerms Terms(int Index) => Item(Inv.PaymentTerms, Index, "payment term");

    /// <summary>
    /// Takes a long because the TradeTax accessors take long indexes.
    /// </summary>
    iXML.TradeTax Tax(long Index) => Item(Inv.Taxes, Index, "tax");

    iXML.TradeAllowanceCharge Charge(int Index) => Item(Inv.AllowanceCharges, Index, "allowance or charge");

    iXML.AdvancePayment Advance(int Index) => Item(Inv.AdvancePayments, Index, "advance payment");

    /// <summary>A date as set; a date without a format gets "102" (CCYYMMDD), the interface's default.</summary>
    internal static iXML.DocumentDate Date(string value, string format) => new() { DateTimeString = value ?? "", Format = string.IsNullOrEmpty(format) ? "102" : format };

    /// <summary>An amount as text: invariant culture, two decimals.</summary>
    internal static string Amount(double value) => value.ToString("0.00", CultureInfo.InvariantCulture);

    // ---------------------------------------------------------------- CII

    /// <summary>The element of a payment means that holds the creditor's or debtor's account or bank.</summary>
    static string AccountElement(bool creditor, bool bank) => "ram:" + (creditor ? "Payee" : "Payer") + (bank ? "Specified" : "Party") + (creditor ? "Creditor" : "Debtor") + (bank ? "FinancialInstitution" : "FinancialAccount");

    /// <summary>
    /// Writes the invoice-wide creditor reference set by AddPaymentMeans, with its agency as the
    /// schemeAgencyID attribute.
    /// </summary>
    partial void WritePaymentReferences(XmlElement settlement, iXML.ZUGFeRD inv) => Val(settlement, "ram:CreditorReferenceID", inv.CreditorReferenceID, "schemeAgencyID", inv.CreditorReferenceAgencyID);

    partial void WriteDeliveryEvents(XmlElement delivery, iXML.ZUGFeRD inv)
    {
        // No delivery event element is written when the date is empty.
        if (inv.DeliveryDate.DateTimeString != "") AddDate(Add(delivery, "ram:ActualDeliverySupplyChainEvent"), "ram:OccurrenceDateTime", inv.DeliveryDate);
    }

    /// <summary>
    /// The order of the calls is the order of the settlement elements: payment means, taxes,
    /// billing period with completion date, allowances and charges, logistics charges, payment
    /// terms, then totals.
    /// </summary>
    partial void WriteSettlement(XmlElement settlement, iXML.ZUGFeRD inv)
    {
        foreach (iXML.PaymentMeans m in inv.Payments)
        {
            XmlElement e = Add(settlement, "ram:SpecifiedTradeSettlementPaymentMeans");
            Val(e, "ram:TypeCode", m.TypeCode);
            Val(e, "ram:Information", m.Information);
            AddGroup(e, "ram:ApplicableTradeSettlementFinancialCard", "ram:ID", m.CardID, "ram:CardholderName", m.CardholderName);
            // The accounts (debtor's, creditor's), then their banks.
            foreach (bool bank in new[] { false, true })
                foreach (iXML.FinancialAccount a in new[] { m.Debtor, m.Creditor })
                {
                    // Whether an account is the creditor's is tested by reference, so the debtor
                    // account gets Payer names and the creditor account Payee names. For example,
                    // the creditor account gives "ram:PayeePartyCreditorFinancialAccount" and the
                    // debtor's bank gives "ram:PayerSpecifiedDebtorFinancialInstitution".
                    string name = AccountElement(a == m.Creditor, bank);
                    if (bank) AddGroup(e, name, "ram:BICID", a.BIC, "ram:GermanBankleitzahlID", a.GermanBankleitzahlID, "ram:Name", a.BankName);
                    else AddGroup(e, name, "ram:IBANID", a.IBAN, "ram:AccountName", a.AccountName, "ram:ProprietaryID", a.ProprietaryID);
                }
        }
        foreach (iXML.TradeTax t in inv.Taxes) AddTax(settlement, "ram:ApplicableTradeTax", t);
        AddPeriod(settlement, "ram:BillingSpecifiedPeriod", inv.BillingPeriod);
        if (inv.CompleteDate.DateTimeString != "")
        {
            // CompleteDateTime goes into the billing period that AddPeriod just wrote when that
            // element is the last child. With no billing period written, a new one holding only
            // the completion date is added.
            XmlNode period = settlement.LastChild?.LocalName == "BillingSpecifiedPeriod" ? settlement.LastChild : Add(settlement, "ram:BillingSpecifiedPeriod");
            AddDate(period, "ram:CompleteDateTime", inv.CompleteDate);
        }
        foreach (iXML.TradeAllowanceCharge a in inv.AllowanceCharges) AddAllowanceCharge(settlement, "ram:SpecifiedTradeAllowanceCharge", a);
        foreach (iXML.LogisticsServiceCharge c in inv.LogisticsCharges)
        {
            XmlElement e = Add(settlement, "ram:SpecifiedLogisticsServiceCharge");
            Val(e, "ram:Description", c.Description);
            Val(e, "ram:AppliedAmount", c.AppliedAmount, "currencyID", c.AppliedAmountCurrencyID);
            AddTax(e, "ram:AppliedTradeTax", c.Tax);
        }
        foreach (iXML.PaymentTerms t in inv.PaymentTerms)
        {
            XmlElement e = Add(settlement, "ram:SpecifiedTradePaymentTerms");
            Val(e, "ram:Description", t.Description);
            AddDate(e, "ram:DueDateDateTime", t.DueDate);
            Val(e, "ram:DirectDebitMandateID", t.DirectDebitMandateID);
            // The discount group is skipped when all five discount values are empty; PeriodUnit
            // alone does not add it, since it is only the unit attribute.
            if (t.BasisDateTime.DateTimeString + t.Period + t.BasisAmount + t.CalculationPercent + t.ActualDiscountAmount == "") continue;
            XmlElement d = Add(e, "ram:ApplicableTradePaymentDiscountTerms");
            AddDate(d, "ram:BasisDateTime", t.BasisDateTime);
            Val(d, "ram:BasisPeriodMeasure", t.Period, "unitCode", t.PeriodUnit);
            Val(d, "ram:BasisAmount", t.BasisAmount);
            Val(d, "ram:CalculationPercent", t.CalculationPercent);
            Val(d, "ram:ActualDiscountAmount", t.ActualDiscountAmount);
        }
        // The element names are those of iXML.SummationType; the tax total needs a currency, the invoice's when none was given.
        XmlElement sum = Add(settlement, "ram:SpecifiedTradeSettlementHeaderMonetarySummation");
        // i is both the Totals slot and the SummationType value whose name forms the element, so
        // the slot of TaxTotalAmount is written as "ram:TaxTotalAmount".
        for (int i = 0; i < inv.Totals.Length; i++)
        {
            string currency = inv.TotalCurrencies[i];
            // Only the tax total falls back to a currency; the other totals keep their own, which
            // may be empty.
            if (i == (int)iXML.SummationType.TaxTotalAmount && string.IsNullOrEmpty(currency)) currency = inv.Currency;
            Val(sum, "ram:" + (iXML.SummationType)i, inv.Totals[i], "currencyID", currency);
        }
    }

    partial void WriteSettlementAccounts(XmlElement settlement, iXML.ZUGFeRD inv)
    {
        // Receivable accounts are written before advance payments.
        foreach (iXML.TradeAccountingAccount a in inv.ReceivableAccounts)
            AddGroup(settlement, "ram:ReceivableSpecifiedTradeAccountingAccount", "ram:ID", a.ID, "ram:TypeCode", a.TypeCode);
        foreach (iXML.AdvancePayment p in inv.AdvancePayments)
        {
            XmlElement e = Add(settlement, "ram:SpecifiedAdvancePayment");
            Val(e, "ram:PaidAmount", p.PaidAmount);
            // The received date is written with qdt:DateTimeString as its inner element name.
            AddDate(e, "ram:FormattedReceivedDateTime", p.ReceivedDate, "qdt:DateTimeString");
            foreach (iXML.Trade_Tax t in p.Taxes) AddTax(e, "ram:IncludedTradeTax", t);
            // Each advance payment's invoice reference follows its taxes.
            AddDocument(e, "ram:InvoiceSpecifiedReferencedDocument", p.Invoice);
        }
    }

    iXML.FinancialAccount ReadAccount(XmlNode means, bool creditor)
    {
        // Uses the same AccountElement names as WriteSettlement, so reading and writing agree. A
        // new account object is always returned, even when the means has no such elements.
        string account = AccountElement(creditor, false) + "/ram:", bank = AccountElement(creditor, true) + "/ram:";
        return new() { IBAN = Text(means, account + "IBANID"), AccountName = Text(means, account + "AccountName"), ProprietaryID = Text(means, account + "ProprietaryID"), BIC = Text(means, bank + "BICID"), GermanBankleitzahlID = Text(means, bank + "GermanBankleitzahlID"), BankName = Text(means, bank + "Name") };
    }

    partial void ReadSettlement(XmlNode transaction, iXML.ZUGFeRD inv)
    {
        // The delivery date comes from the delivery part of the transaction, not from the
        // settlement part.
        inv.DeliveryDate = ReadDate(transaction, "ram:ApplicableHeaderTradeDelivery/ram:ActualDeliverySupplyChainEvent/ram:OccurrenceDateTime");
        // s is the header settlement, and every remaining path is relative to it.
        XmlNode s = transaction?.SelectSingleNode("ram:ApplicableHeaderTradeSettlement", ns);
        inv.CreditorReferenceID = Text(s, "ram:CreditorReferenceID");
        inv.CreditorReferenceAgencyID = Attr(s, "ram:CreditorReferenceID", "schemeAgencyID");
        // Both the debtor and the creditor are read for every means, so neither is null after
        // reading; WriteSettlement's account loop dereferences both.
        foreach (XmlNode m in Nodes(s, "ram:SpecifiedTradeSettlementPaymentMeans"))
            inv.Payments.Add(new() { TypeCode = Text(m, "ram:TypeCode"), Information = Text(m, "ram:Information"), CardID = Text(m, "ram:ApplicableTradeSettlementFinancialCard/ram:ID"), CardholderName = Text(m, "ram:ApplicableTradeSettlementFinancialCard/ram:CardholderName"), Debtor = ReadAccount(m, false), Creditor = ReadAccount(m, true) });
        foreach (XmlNode t in Nodes(s, "ram:ApplicableTradeTax")) inv.Taxes.Add(ReadTax<iXML.TradeTax>(t));
        inv.BillingPeriod = ReadPeriod(s, "ram:BillingSpecifiedPeriod");
        // The completion date is read from inside the billing period, where WriteSettlement puts
        // it.
        inv.CompleteDate = ReadDate(s, "ram:BillingSpecifiedPeriod/ram:CompleteDateTime");
        foreach (XmlNode a in Nodes(s, "ram:SpecifiedTradeAllowanceCharge")) inv.AllowanceCharges.Add(ReadAllowanceCharge<iXML.TradeAllowanceCharge>(a));
        foreach (XmlNode c in Nodes(s, "ram:SpecifiedLogisticsServiceCharge"))
            inv.LogisticsCharges.Add(new() { Description = Text(c, "ram:Description"), AppliedAmount = Text(c, "ram:AppliedAmount"), AppliedAmountCurrencyID = Attr(c, "ram:AppliedAmount", "currencyID"), Tax = ReadTax<iXML.Trade_Tax>(c.SelectSingleNode("ram:AppliedTradeTax", ns)) });
        // Shared path prefix for the discount terms, the group that WriteSettlement writes only
        // when one of its values is set.
        const string D = "ram:ApplicableTradePaymentDiscountTerms/ram:";
        foreach (XmlNode t in Nodes(s, "ram:SpecifiedTradePaymentTerms"))
            inv.PaymentTerms.Add(new() { Description = Text(t, "ram:Description"), DueDate = ReadDate(t, "ram:DueDateDateTime"), DirectDebitMandateID = Text(t, "ram:DirectDebitMandateID"), BasisDateTime = ReadDate(t, D + "BasisDateTime"), Period = Text(t, D + "BasisPeriodMeasure"), PeriodUnit = Attr(t, D + "BasisPeriodMeasure", "unitCode"), BasisAmount = Text(t, D + "BasisAmount"), CalculationPercent = Text(t, D + "CalculationPercent"), ActualDiscountAmount = Text(t, D + "ActualDiscountAmount") });
        // Mirrors the summation writer: each total is read by its SummationType name, together
        // with its currencyID, into the same index. The slots are overwritten in place, so both
        // arrays must already exist and be at least as long as Totals.
        for (int i = 0; i < inv.Totals.Length; i++)
        {
            string total = "ram:SpecifiedTradeSettlementHeaderMonetarySummation/ram:" + (iXML.SummationType)i;
            inv.Totals[i] = Text(s, total);
            inv.TotalCurrencies[i] = Attr(s, total, "currencyID");
        }
        foreach (XmlNode a in Nodes(s, "ram:ReceivableSpecifiedTradeAccountingAccount"))
            inv.ReceivableAccounts.Add(new() { ID = Text(a, "ram:ID"), TypeCode = Text(a, "ram:TypeCode") });
        foreach (XmlNode e in Nodes(s, "ram:SpecifiedAdvancePayment"))
        {
            // A missing invoice reference becomes an empty document, so GetSpecifiedAdvancePayment
            // can read its fields.
            iXML.AdvancePayment p = new() { PaidAmount = Text(e, "ram:PaidAmount"), ReceivedDate = ReadDate(e, "ram:FormattedReceivedDateTime"), Invoice = ReadDocument<iXML.DeliveryNoteReferencedDocument>(e, "ram:InvoiceSpecifiedReferencedDocument") ?? new() };
            foreach (XmlNode t in Nodes(e, "ram:IncludedTradeTax")) p.Taxes.Add(ReadTax<iXML.Trade_Tax>(t));
            inv.AdvancePayments.Add(p);
        }
    }
}
