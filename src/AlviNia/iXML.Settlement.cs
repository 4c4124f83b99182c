using System.Collections.Generic;

namespace AlviNia;

/// <summary>
/// The invoice's settlement: payment means and terms, totals, document taxes, allowances and
/// charges, logistics charges, advance payments, the billing period and the delivery date.
/// </summary>
public partial interface iXML
{
    public partial class ZUGFeRD
    {
        public List<PaymentMeans> Payments = new();
        /// <summary>The SEPA creditor identifier of a direct debit, and the agency that gave it.</summary>
        public string CreditorReferenceID = "", CreditorReferenceAgencyID = "";
        public List<TradeTax> Taxes = new();
        public BillingPeriod BillingPeriod = new();
        /// <summary>Written as the billing period's CompleteDateTime.</summary>
        public DocumentDate CompleteDate = new();
        public List<TradeAllowanceCharge> AllowanceCharges = new();
        public List<LogisticsServiceCharge> LogisticsCharges = new();
        public List<PaymentTerms> PaymentTerms = new();
        /// <summary>The monetary summation's amounts and their currencies, by SummationType.</summary>
        public string[] Totals = { "", "", "", "", "", "", "", "", "" };
        public string[] TotalCurrencies = { "", "", "", "", "", "", "", "", "" };
        public List<TradeAccountingAccount> ReceivableAccounts = new();
        public List<AdvancePayment> AdvancePayments = new();
        public DocumentDate DeliveryDate = new();
    }

    /// <summary>A payment means; TypeCode is its UNTDID 4461 code.</summary>
    public partial class PaymentMeans
    {
        public string TypeCode = "", Information = "", CardID = "", CardholderName = "";
        /// <summary>The payee's account (credit transfer) and the payer's (direct debit).</summary>
        public FinancialAccount Creditor = new();
        public FinancialAccount Debtor = new();
    }

    /// <summary>A bank account and its bank.</summary>
    public class FinancialAccount
    {
        public string IBAN = "", AccountName = "", ProprietaryID = "", BIC = "";
        public string GermanBankleitzahlID = "", BankName = "";
    }

    public class PaymentTerms
    {
        public string Description = "";
        public DocumentDate DueDate = new();
        public string DirectDebitMandateID = "";
        /// <summary>The discount terms: basis date, period and its unit, basis amount, percent and amount.</summary>
        public DocumentDate BasisDateTime = new();
        public string Period = "", PeriodUnit = "", BasisAmount = "", CalculationPercent = "";
        public string ActualDiscountAmount = "";
    }

    public class LogisticsServiceCharge
    {
        public string Description = "", AppliedAmount = "", AppliedAmountCurrencyID = "";
        public Trade_Tax Tax = new();
    }

    public class AdvancePayment
    {
        public string PaidAmount = "";
        public DocumentDate ReceivedDate = new();
        public List<Trade_Tax> Taxes = new();
        /// <summary>The invoice the payment was made against.</summary>
        public DeliveryNoteReferencedDocument Invoice = new();
    }

    /// <summary>The buyer's accounting account the invoice or a line is booked to.</summary>
    public class TradeAccountingAccount
    {
        public string ID = "", TypeCode = "";
    }
}
