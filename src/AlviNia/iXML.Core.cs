using System.Collections.Generic;

namespace AlviNia;

/// <summary>
/// The invoice model's core: the invoice itself, its parties, notes and dates, and the parts
/// that the header and the lines share (referenced documents, taxes, allowances and charges,
/// periods). Values are kept as text exactly as set.
/// </summary>
public partial interface iXML
{
    public partial class ZUGFeRD
    {
        public string InvoiceID = "";
        public string InvoiceName = "";
        /// <summary>UNTDID 1001 document type: 380 commercial invoice.</summary>
        public string TypeCode = "380";
        public DocumentDate InvoiceDate = new DocumentDate();
        public string LanguageID = "";
        public string Currency = "";
        public List<DocumentNote> Notes = new List<DocumentNote>();
        public TradeParty Seller = new TradeParty();
        public TradeParty Buyer = new TradeParty();
        public TradeParty Invoicee = new TradeParty();
        public TradeParty ShipTo = new TradeParty();
        public TradeParty ShipFrom = new TradeParty();
        public TradeParty Payee = new TradeParty();
    }

    /// <summary>A party of the invoice: seller, buyer, invoicee, ship-to, ship-from or payee.</summary>
    public partial class TradeParty
    {
        /// <summary>The party's ID: customer number or location ID.</summary>
        public string ID = "";
        public string GlobalID = "";
        public string GlobalIDScheme = "";
        /// <summary>Written as the buyer reference for the buyer, as a global ID with scheme 0204 for the others.</summary>
        public string LeitwegID = "";
        public string Name = "";
        public string RoleCode = "";
        public string LegalID = "";
        public string LegalIDScheme = "";
        public string PersonName = "";
        public string DepartmentName = "";
        public string Phone = "";
        public string Fax = "";
        public string Email = "";
        public string PostCode = "";
        public string Street1 = "";
        public string Street2 = "";
        public string Street3 = "";
        public string City = "";
        public string Country = "";
        public string CountrySubDivision = "";
        /// <summary>The electronic address and its EAS scheme.</summary>
        public string URI = "";
        public string URIScheme = "";
        public List<TaxRegistration> TaxRegistrations = new List<TaxRegistration>();
    }

    /// <summary>A tax registration; Scheme VA is the VAT ID, FC the tax number.</summary>
    public class TaxRegistration
    {
        public string ID = "";
        public string Scheme = "";
    }

    public partial class DocumentDate
    {
        public string DateTimeString = "";
        /// <summary>UNTDID 2379 format: 102 is CCYYMMDD.</summary>
        public string Format = "102";
    }

    public partial class DocumentNote
    {
        public string Content = "";
        public string SubjectCode = "";
        public string ContentCode = "";
    }

    public partial class TradeItemNote : DocumentNote { }

    /// <summary>A document the invoice or a line refers to (order, contract, delivery note ...).</summary>
    public partial class DeliveryNoteReferencedDocument
    {
        public string IssuerAssignedID = "";
        public string LineID = "";
        public string TypeCode = "";
        public string ReferenceTypeCode = "";
        public DocumentDate IssueDateTime = new DocumentDate();
    }

    /// <summary>A referenced document that may carry a URI, a name and a file.</summary>
    public partial class Attachment : DeliveryNoteReferencedDocument
    {
        public string URIID = "";
        public string Name = "";
        public string MimeType = "";
        public string FileName = "";
        public byte[] Data;
    }

    /// <summary>A tax of a line (ApplicableTradeTax).</summary>
    public partial class Trade_Tax
    {
        public string CalculatedAmount = "";
        public string CalculatedAmountCurrencyID = "";
        public string TypeCode = "VAT";
        public string ExemptionReason = "";
        public string BasisAmount = "";
        public string BasisAmountCurrencyID = "";
        public string CategoryCode = "";
        public string ExemptionReasonCode = "";
        public DocumentDate TaxPointDate = new DocumentDate();
        public string DueDateTypeCode = "";
        public string RateApplicablePercent = "";
    }

    /// <summary>A tax of the document: the same data as a line's tax.</summary>
    public partial class TradeTax : Trade_Tax { }

    /// <summary>An allowance or charge on a price.</summary>
    public partial class AppliedTradeAllowanceCharge
    {
        public bool ChargeIndicator;
        public string SequenceNumeric = "";
        public string CalculationPercent = "";
        public string BasisAmount = "";
        public string BasisQuantity = "";
        public string BasisQuantityUnitCode = "";
        public string ActualAmount = "";
        public string Currency = "";
        public string ReasonCode = "";
        public string Reason = "";
    }

    /// <summary>An allowance or charge of the document or a line, with its taxes.</summary>
    public partial class TradeAllowanceCharge : AppliedTradeAllowanceCharge
    {
        public List<Trade_Tax> Taxes = new List<Trade_Tax>();
    }

    public partial class BillingPeriod
    {
        public DocumentDate StartDateTime = new DocumentDate();
        public DocumentDate EndDateTime = new DocumentDate();
    }
}
