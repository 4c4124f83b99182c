using System.Collections.Generic;

namespace AlviNia;

/// <summary>The documents the invoice as a whole refers to, and the files it carries.</summary>
public partial interface iXML
{
    public partial class ZUGFeRD
    {
        public DeliveryNoteReferencedDocument SellerOrderReferencedDocument = new(), BuyerOrderReferencedDocument = new(), ContractReferencedDocument = new(),
            DespatchAdviceReferencedDocument = new(), ReceivingAdviceReferencedDocument = new(), DeliveryNoteReferencedDocument = new();
        /// <summary>Further documents (TypeCode 916, 50 tender, 130 invoiced object), some with a file.</summary>
        public List<Attachment> AdditionalReferencedDocuments = new();
        /// <summary>The preceding invoices.</summary>
        public List<DeliveryNoteReferencedDocument> InvoiceReferencedDocuments = new();
        public string ProcuringProjectID = "", ProcuringProjectName = "";
    }
}
