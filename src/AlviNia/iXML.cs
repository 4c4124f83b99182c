using System;
using System.Runtime.InteropServices;

namespace AlviNia;

/// <summary>
/// The types of the invoice model that the COM interface names. The interface holds no
/// members; each iXML.*.cs file adds the fields of its types in a partial declaration of its own.
/// </summary>
[ComVisible(true)]
public partial interface iXML
{
    public enum ZUGFeRDVersion
    {
        /// <summary>ZUGFeRD 2 / Factur-X, EN 16931 profile.</summary>
        Version2 = 2,
        /// <summary>XRechnung (CIUS of EN 16931).</summary>
        xInvoice = 3
    }

    /// <summary>UNTDID 4461 payment means; the value is the code.</summary>
    public enum Payment_Means
    {
        NotDefined = 1,
        Cash = 10,
        Cheque = 20,
        CreditTransfer = 30,
        DebitTransfer = 31,
        PaymentToBankAccount = 42,
        BankCard = 48,
        DirectDebit = 49,
        CreditCard = 54,
        DebitCard = 55,
        StandingAgreement = 57,
        SEPACreditTransfer = 58,
        SEPADirectDebit = 59,
        OnlinePaymentService = 68,
        ClearingBetweenPartners = 97
    }

    public enum SummationType
    {
        LineTotalAmount,
        ChargeTotalAmount,
        AllowanceTotalAmount,
        TaxBasisTotalAmount,
        TaxTotalAmount,
        RoundingAmount,
        GrandTotalAmount,
        TotalPrepaidAmount,
        DuePayableAmount
    }

    /// <summary>ISO 6523 ICD schemes; the value is the code.</summary>
    public enum GlobalIDSchemas
    {
        Unknown = 0,
        SIRET = 9,
        SWIFT = 21,
        DUNS = 60,
        GLN = 88,
        ODETTE = 177,
        LeitwegID = 204
    }

    /// <summary>EAS code list (CEF) for electronic addresses.</summary>
    public enum ElectronicAddressSchemes
    {
        Unknown,
        EM,
        GLN_0088,
        DUNS_0060,
        LeitwegID_0204,
        DE_VAT_9930,
        AT_VAT_9914,
        FR_VAT_9957,
        IT_VAT_9906,
        NL_VAT_9944,
        NO_ORG_0192,
        IBAN_9918
    }

    /// <summary>VATEX codes of the CEF list.</summary>
    public enum TaxExemptionReasonCodes
    {
        VATEX_EU_79_C,
        VATEX_EU_132,
        VATEX_EU_143,
        VATEX_EU_148,
        VATEX_EU_151,
        VATEX_EU_309,
        VATEX_EU_AE,
        VATEX_EU_D,
        VATEX_EU_F,
        VATEX_EU_G,
        VATEX_EU_I,
        VATEX_EU_IC,
        VATEX_EU_O,
        VATEX_EU_J
    }

    public enum WhichReferencedFile
    {
        AdditionalReferencedDocument,
        LineItemReferencedDocument
    }

    public enum WhichReferencedDocument
    {
        BuyerOrderReferencedDocument,
        ContractReferencedDocument,
        DeliveryNoteReferencedDocument,
        DespatchAdviceReferencedDocument,
        ReceivingAdviceReferencedDocument,
        InvoiceReferencedDocument
    }

    /// <summary>UNTDID 5305 duty or tax category.</summary>
    public enum VAT_Category
    {
        StandardRate,       // S
        ZeroRated,          // Z
        Exempt,             // E
        ReverseCharge,      // AE
        IntraCommunity,     // K
        Export,             // G
        NotSubject,         // O
        CanaryIslands,      // L
        CeutaMelilla,       // M
        Unknown = -1        // no UNTDID 5305 code
    }

    public partial class TradeItem { }
    public partial class TradeAgreement { }
    public partial class TradeDelivery { }
    public partial class TradeItemSettlement { }
    public partial class Trade_Tax { }
    public partial class TradeTax { }
    public partial class TradeProduct { }
    public partial class Attachment { }
    public partial class DeliveryNoteReferencedDocument { }
    public partial class BillingPeriod { }
    public partial class TradeItemNote { }
    public partial class AppliedTradeAllowanceCharge { }
    public partial class TradeAllowanceCharge { }
    public partial class PaymentMeans { }
    public partial class DocumentDate { }
    public partial class DocumentNote { }
    public partial class PDFAttachment { }
    public partial class ZUGFeRD { }
}

/// <summary>
/// A line item under its second name: it is the same object as the invoice's
/// iXML.TradeItem, with no copy of its own.
/// </summary>
public class InvoiceTradeItems
{
    public class InvoiceTradeItem : iXML.TradeItem
    {
        /// <summary>The line itself, or when it is a plain TradeItem a line sharing all its parts.</summary>
        internal static InvoiceTradeItem Of(iXML.TradeItem t) => t as InvoiceTradeItem ?? new InvoiceTradeItem { LineID = t.LineID, Notes = t.Notes, Product = t.Product, Agreement = t.Agreement, Delivery = t.Delivery, Settlement = t.Settlement };
    }
}
