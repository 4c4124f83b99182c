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
        public string InvoiceID = "", InvoiceName = "";
        /// <summary>UNTDID 1001 document type: 380 commercial invoice.</summary>
        public string TypeCode = "380";
        public DocumentDate InvoiceDate = new();
        public string LanguageID = "", Currency = "";
        public List<DocumentNote> Notes = new();
        public TradeParty Seller = new();
        public TradeParty Buyer = new();
        public TradeParty Invoicee = new();
        public TradeParty ShipTo = new();
        public TradeParty ShipFrom = new();
        public TradeParty Payee = new();
    }

    /// <summary>A party of the invoice: seller, buyer, invoicee, ship-to, ship-from or payee.</summary>
    public partial class TradeParty
    {
        /// <summary>The party's ID (customer number or location ID), and its global ID with scheme.</summary>
        public string ID = "", GlobalID = "", GlobalIDScheme = "";
        /// <summary>Written as the buyer reference for the buyer in XRechnung, else as a global ID with scheme 0204.</summary>
        public string LeitwegID = "";
        public string Name = "", RoleCode = "", LegalID = "", LegalIDScheme = "";
        public string PersonName = "", DepartmentName = "", Phone = "", Fax = "", Email = "";
        public string PostCode = "", Street1 = "", Street2 = "", Street3 = "", City = "";
        public string Country = "", CountrySubDivision = "";
        /// <summary>The electronic address and its EAS scheme.</summary>
        public string URI = "", URIScheme = "";
        public List<TaxRegistration> TaxRegistrations = new();
    }

    /// <summary>A tax registration; Scheme VA is the VAT ID, FC the tax number.</summary>
    public class TaxRegistration
    {
        public string ID = "", Scheme = "";
    }

    public partial class DocumentDate
    {
        public string DateTimeString = "";
        /// <summary>UNTDID 2379 format: 102 is CCYYMMDD.</summary>
        public string Format = "102";
    }

    public partial class DocumentNote
    {
        public string Content = "", SubjectCode = "", ContentCode = "";
    }

    public partial class TradeItemNote : DocumentNote { }

    /// <summary>A document the invoice or a line refers to (order, contract, delivery note ...).</summary>
    public partial class DeliveryNoteReferencedDocument
    {
        public string IssuerAssignedID = "", LineID = "", TypeCode = "", ReferenceTypeCode = "";
        public DocumentDate IssueDateTime = new();
    }

    /// <summary>A referenced document that may carry a URI, a name and a file.</summary>
    public partial class Attachment : DeliveryNoteReferencedDocument
    {
        public string URIID = "", Name = "", MimeType = "", FileName = "";
        public byte[] Data;
    }

    /// <summary>A tax of a line (ApplicableTradeTax).</summary>
    public partial class Trade_Tax
    {
        public string CalculatedAmount = "", CalculatedAmountCurrencyID = "", TypeCode = "VAT";
        public string ExemptionReason = "", BasisAmount = "", BasisAmountCurrencyID = "";
        public string CategoryCode = "", ExemptionReasonCode = "";
        public DocumentDate TaxPointDate = new();
        public string DueDateTypeCode = "", RateApplicablePercent = "";
    }

    /// <summary>A tax of the document: the same data as a line's tax.</summary>
    public partial class TradeTax : Trade_Tax { }

    /// <summary>An allowance or charge on a price.</summary>
    public partial class AppliedTradeAllowanceCharge
    {
        public bool ChargeIndicator;
        public string SequenceNumeric = "", CalculationPercent = "", BasisAmount = "";
        public string BasisQuantity = "", BasisQuantityUnitCode = "", ActualAmount = "";
        public string Currency = "", ReasonCode = "", Reason = "";
    }

    /// <summary>An allowance or charge of the document or a line, with its taxes.</summary>
    public partial class TradeAllowanceCharge : AppliedTradeAllowanceCharge
    {
        public List<Trade_Tax> Taxes = new();
    }

    public partial class BillingPeriod
    {
        public DocumentDate StartDateTime = new();
        public DocumentDate EndDateTime = new();
    }
}
