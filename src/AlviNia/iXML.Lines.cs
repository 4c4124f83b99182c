using System.Collections.Generic;

namespace AlviNia;

/// <summary>
/// The invoice lines (IncludedSupplyChainTradeLineItem) and what a line carries: its notes,
/// product, agreement (prices, referenced documents), delivery and settlement. Values are kept
/// as text exactly as set.
/// </summary>
public partial interface iXML
{
    public partial class ZUGFeRD
    {
        /// <summary>The lines; the members store them as InvoiceTradeItems.InvoiceTradeItem.</summary>
        public List<TradeItem> TradeItems = new();
    }

    public partial class TradeItem
    {
        /// <summary>The position ID (AssociatedDocumentLineDocument/LineID).</summary>
        public string LineID = "";
        public List<TradeItemNote> Notes = new();
        public TradeProduct Product = new();
        public TradeAgreement Agreement = new();
        public TradeDelivery Delivery = new();
        public TradeItemSettlement Settlement = new();
    }

    public partial class TradeProduct
    {
        public string GlobalID = "", GlobalIDScheme = "", SellerAssignedID = "";
        public string BuyerAssignedID = "", Name = "", Description = "";
        public List<ProductCharacteristic> Characteristics = new();
        public List<ProductClassification> Classifications = new();
        /// <summary>ISO 3166 code of the country of origin.</summary>
        public string OriginCountry = "";
    }

    public class ProductCharacteristic
    {
        public string TypeCode = "", Description = "", ValueMeasure = "", ValueMeasureUnitCode = "";
        public string Value = "";
    }

    public class ProductClassification
    {
        public string ClassCode = "", ListID = "", ListVersionID = "", ClassName = "";
    }

    /// <summary>A price of a line: its amount per basis quantity, and allowances or charges on it.</summary>
    public class TradePrice
    {
        public string ChargeAmount = "", Currency = "", BasisQuantity = "";
        public string BasisQuantityUnitCode = "";
        public List<AppliedTradeAllowanceCharge> AllowanceCharges = new();
    }

    public partial class TradeAgreement
    {
        /// <summary>The buyer's order and its line (LineID) this line answers.</summary>
        public DeliveryNoteReferencedDocument BuyerOrderReferencedDocument = new();
        /// <summary>The line's referenced document (AdditionalReferencedDocument of the line's agreement), with URI, name and file.</summary>
        public Attachment ReferencedDocument = new();
        /// <summary>The gross price; its allowances and charges lead to the net price.</summary>
        public TradePrice GrossPrice = new();
        public TradePrice NetPrice = new();
    }

    public partial class TradeDelivery
    {
        public string BilledQuantity = "", BilledQuantityUnitCode = "";
        public TradeParty ShipTo = new();
        public DocumentDate ActualDeliveryDate = new();
        public DeliveryNoteReferencedDocument DeliveryNoteReferencedDocument = new();
    }

    public partial class TradeItemSettlement
    {
        /// <summary>The line's taxes (ApplicableTradeTax); the first is the line's tax.</summary>
        public List<Trade_Tax> Taxes = new();
        public BillingPeriod BillingPeriod = new();
        /// <summary>The line's allowances and charges (TradeAllowanceCharge objects).</summary>
        public List<AppliedTradeAllowanceCharge> AllowanceCharges = new();
        public string LineTotalAmount = "", LineTotalAmountCurrency = "";
        /// <summary>The earlier invoice (and its line) this line corrects.</summary>
        public DeliveryNoteReferencedDocument InvoiceReferencedDocument = new();
        /// <summary>Further documents of the line, e.g. TypeCode 130: the invoiced object.</summary>
        public List<DeliveryNoteReferencedDocument> AdditionalReferencedDocuments = new();
        public List<TradeAccountingAccount> ReceivableAccounts = new();
    }
}
