using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;
using System.Runtime.Serialization;
using System.Security.Cryptography.X509Certificates;
using System.Xml;

namespace AlviNia
{
    public partial class XML
    {
        public iXML.TradeItem get_SingleTradeItem(int Trade_Item_ID)
        {
            throw new NotImplementedException();
        }

        public int get_Trade_ItemAllowanceChargeCount(int TradeItem)
        {
            throw new NotImplementedException();
        }

        public iXML.AppliedTradeAllowanceCharge[] get_Trade_ItemAllowanceCharges(int TradeItem)
        {
            throw new NotImplementedException();
        }

        public iXML.TradeItem get_Trade_Item(int Index)
        {
            throw new NotImplementedException();
        }

        public void set_Trade_Item(int Index, iXML.TradeItem value)
        {
            throw new NotImplementedException();
        }

        public iXML.TradeAgreement get_Trade_ItemTradeAgreement(int Index)
        {
            throw new NotImplementedException();
        }

        public void set_Trade_ItemTradeAgreement(int Index, iXML.TradeAgreement value)
        {
            throw new NotImplementedException();
        }

        public void WriteLineItemOriginTradeCountry(int Index, string ID)
        {
            throw new NotImplementedException();
        }

        public void addDesignatedProductClassification(int Index, string ClassCode, string listID, string listVersionID, string ClassName = "")
        {
            throw new NotImplementedException();
        }

        public string get_Trade_ItemTradeDescription(int Index)
        {
            throw new NotImplementedException();
        }

        public void set_Trade_ItemTradeDescription(int Index, string value)
        {
            throw new NotImplementedException();
        }

        public string get_Trade_ItemTradeSellerAssignedID(int Index)
        {
            throw new NotImplementedException();
        }

        public void set_Trade_ItemTradeSellerAssignedID(int Index, string value)
        {
            throw new NotImplementedException();
        }

        public string get_Trade_ItemTradeBuyerAssignedID(int Index)
        {
            throw new NotImplementedException();
        }

        public void set_Trade_ItemTradeBuyerAssignedID(int Index, string value)
        {
            throw new NotImplementedException();
        }

        public string get_Trade_ItemTradeProductName(int Index)
        {
            throw new NotImplementedException();
        }

        public void set_Trade_ItemTradeProductName(int Index, string value)
        {
            throw new NotImplementedException();
        }

        public iXML.TradeDelivery get_Trade_ItemTradeDelivery(int Index)
        {
            throw new NotImplementedException();
        }

        public void set_Trade_ItemTradeDelivery(int Index, iXML.TradeDelivery value)
        {
            throw new NotImplementedException();
        }

        public int getItemSpecifiedTradeAllowanceChargeCount(int ItemIndex)
        {
            throw new NotImplementedException();
        }

        public void getItemSpecifiedTradeAllowanceCharge(int ItemIndex, int ChargeIndex, ref bool isCharge, [Optional, DefaultParameterValue("")] ref string CalculationPercent, [Optional, DefaultParameterValue("")] ref string BasisAmount, [Optional, DefaultParameterValue("")] ref string ActualAmount, [Optional, DefaultParameterValue("")] ref string ReasonCode, [Optional, DefaultParameterValue("")] ref string Reason)
        {
            throw new NotImplementedException();
        }

        public int addItemSpecifiedTradeAllowanceCharge(int ItemIndex, bool isCharge, string CalculationPercent, string BasisAmount, string ActualAmount, string ReasonCode, string Reason)
        {
            throw new NotImplementedException();
        }

        public iXML.TradeItemSettlement get_Trade_ItemTradeSettlement(int Index)
        {
            throw new NotImplementedException();
        }

        public void set_Trade_ItemTradeSettlement(int Index, iXML.TradeItemSettlement value)
        {
            throw new NotImplementedException();
        }

        public iXML.Trade_Tax get_Trade_ItemTradeTax(int Index)
        {
            throw new NotImplementedException();
        }

        public void set_Trade_ItemTradeTax(int Index, iXML.Trade_Tax value)
        {
            throw new NotImplementedException();
        }

        public iXML.AppliedTradeAllowanceCharge get_Trade_ItemAllowance(int ItemIndex, int AllowanceIndex)
        {
            throw new NotImplementedException();
        }

        public void set_Trade_ItemAllowance(int ItemIndex, int AllowanceIndex, iXML.AppliedTradeAllowanceCharge value)
        {
            throw new NotImplementedException();
        }

        public iXML.TradeProduct get_Trade_ItemTradeProduct(int Index)
        {
            throw new NotImplementedException();
        }

        public void set_Trade_ItemTradeProduct(int Index, iXML.TradeProduct value)
        {
            throw new NotImplementedException();
        }

        public iXML.Attachment get_Trade_ItemTradeReferencedDocument(int Index)
        {
            throw new NotImplementedException();
        }

        public void set_Trade_ItemTradeReferencedDocument(int Index, iXML.Attachment value)
        {
            throw new NotImplementedException();
        }

        public iXML.DeliveryNoteReferencedDocument get_Trade_ItemTradeDeliveryDocument(int Index)
        {
            throw new NotImplementedException();
        }

        public void set_Trade_ItemTradeDeliveryDocument(int Index, iXML.DeliveryNoteReferencedDocument value)
        {
            throw new NotImplementedException();
        }

        public iXML.BillingPeriod get_Trade_ItemTradeBillingPeriod(int Index)
        {
            throw new NotImplementedException();
        }

        public void set_Trade_ItemTradeBillingPeriod(int Index, iXML.BillingPeriod value)
        {
            throw new NotImplementedException();
        }

        public int Add_Trade_ItemTradeNote(int ItemIndex, string Content, string ContentCode = "", string SubjectCode = "")
        {
            throw new NotImplementedException();
        }

        public iXML.TradeItemNote[] get_Trade_ItemTradeNotes(int Index)
        {
            throw new NotImplementedException();
        }

        public void set_Trade_ItemTradeNotes(int Index, iXML.TradeItemNote[] value)
        {
            throw new NotImplementedException();
        }

        public iXML.TradeAgreement get_ItemTradeAgreement(int Index)
        {
            throw new NotImplementedException();
        }

        public iXML.TradeItemSettlement get_ItemTradeItemSettlement(int Index)
        {
            throw new NotImplementedException();
        }

        public iXML.TradeProduct get_TradeItemTradeProduct(int Index)
        {
            throw new NotImplementedException();
        }

        public iXML.Attachment get_TradeItemReferencedDocument(int Index)
        {
            throw new NotImplementedException();
        }

        public iXML.DeliveryNoteReferencedDocument get_TradeItemDeliveryDocument(int Index)
        {
            throw new NotImplementedException();
        }

        public iXML.BillingPeriod get_TradeItemBillingPeriod(int Index)
        {
            throw new NotImplementedException();
        }

        public object GetTradeItemAsObject(int index)
        {
            throw new NotImplementedException();
        }

        public void WriteShipToTradePartyItem(string ItemID, string CompanyName, string PostCode, string City, string Streetline1, string Streetline2 = "", string CountryCode_2Letter_ISO = "", string CustomerNo = "", string VAT_No = "", string Leitweg_ID = "", string Streetline3 = "", string GlobalID = "", string GlobalIDSchemeID = "")
        {
            throw new NotImplementedException();
        }

        public void ItemWriteBillingPeriod(int ItemNo, string StartDateTime, string EndDateTime, string DateFormat = "102")
        {
            throw new NotImplementedException();
        }

        public int AddProduct_Comfort_Quick(string PositionID,
           string ProductName, string ProductDescription, string ProductCode, string ProductNote,
           double BilledQuantity, string QuantityUnit, double GrossPrice_Per_Unit, string CurrencyID,
           double Discount_per_Unit, string DiscountText,
           string TAXPercent = "",
           string TaxTypeCode = "VAT",
           string TaxExemptionReason = "",
           string TAXCategoryCode = "",
           string TotalAmount = "")
        {
            throw new NotImplementedException();
        }

        public int AddProduct_Comfort_Quick(string ProductName, string ProductDescription, string ProductCode, string ProductNote,
           double BilledQuantity, string QuantityUnit, double GrossPrice_Per_Unit, string CurrencyID,
           double Discount_per_Unit, string DiscountText,
           string TAXPercent = "",
           string TaxTypeCode = "VAT",
           string TaxExemptionReason = "",
           string TAXCategoryCode = "",
           string TotalAmount = "")
        {
            throw new NotImplementedException();
        }

        public int AddProduct_Comfort(
                int PositionID,
                string Note,
                string SellerAssignedID,
                string BilledQuantity,
                string QuantityUnit,
                string ProductName,
                string ProductDescription,
                string GrossPrice,
                string GrossPriceCurrency,
                string BasisQuantity,
                string BasisQuantityUnitCode,
                bool AllowanceChargeIndicator,
                string AllowanceAmount,
                string AllowanceAmountCurrencyID,
                string AllowanceReason,
                string NetPrice,
                string NetPriceCurrencyID,
                string NetPriceBasisQuantity,
                string NetPriceBasisQauntityUnit,
                string TaxTypeCode,
                string TAXCategoryCode,
                string TAXPercent,
                string TaxExemptionReason,
                string TotalAmount,
                string TotalAmountCurrencyID,
                string GlobalID = "",
                string GlobalIDScheme = "")
        {
            throw new NotImplementedException();
        }

        public string get_TradeProductBuyerAssignedID(int PositionID)
        {
            throw new NotImplementedException();
        }

        public void set_TradeProductBuyerAssignedID(int PositionID, string value)
        {
            throw new NotImplementedException();
        }

        public string get_TradeProductSellerAssignedID(int PositionID)
        {
            throw new NotImplementedException();
        }

        public void set_TradeProductSellerAssignedID(int PositionID, string value)
        {
            throw new NotImplementedException();
        }

        public void WriteItemTradeTax(int ItemIndex, string RateApplicablePercent, string CategoryCode, string Reason = "",
              string ExemptionReasonCode = "", string CalculatedAmount = "", string TypeCode = "VAT")
        {
            throw new NotImplementedException();
        }

        public void GetItemTradeTax(int ItemIndex,
            ref string RateApplicablePercent,
            ref string CategoryCode,
            [Optional, DefaultParameterValue("")] ref string Reason,
            [Optional, DefaultParameterValue("")] ref string ExemptionReasonCode,
            [Optional, DefaultParameterValue("")] ref string CalculatedAmount,
            [Optional, DefaultParameterValue("")] ref string TypeCode)
        {
            throw new NotImplementedException();
        }

        public void AddItemAllowancePercent(int Itemno, string AllowancePercent)
        {
            throw new NotImplementedException();
        }

        public void AddItemAllowanceBasisAmount(int Itemno, string AllowanceBasisAmount)
        {
            throw new NotImplementedException();
        }

        public int AddProduct_Comfort(
           string PositionID,
           string Note,
           string SellerAssignedID,
           string BilledQuantity,
           string QuantityUnit,
           string ProductName,
           string ProductDescription,
           string GrossPrice,
           string GrossPriceCurrency,
           string BasisQuantity,
           string BasisQuantityUnitCode,
           bool AllowanceChargeIndicator,
           string AllowanceAmount,
           string AllowanceAmountCurrencyID,
           string AllowanceReason,
           string NetPrice,
           string NetPriceCurrencyID,
           string NetPriceBasisQuantity,
           string NetPriceBasisQauntityUnit,
           string TaxTypeCode,
           string TAXCategoryCode,
           string TAXPercent,
           string TaxExemptionReason,
           string TotalAmount,
           string TotalAmountCurrencyID,
           string GlobalID = "",
           string GlobalIDScheme = "")
        {
            throw new NotImplementedException();
        }

        public int AddProduct_Basic(
              string BilledQuantity,
              string QuantityUnit,
              string ProductName,
              string ProductDescription = "",
              string GrossPrice = "",
              string NetPrice = "",
              string NetPriceBasisQuantity = "",
              string CurrencyID = "")
        {
            throw new NotImplementedException();
        }

        public string get_TradeItemNoteLine(int TradeItemIndex, [Optional, DefaultParameterValue(0)] int NoteIndex, [Optional, DefaultParameterValue(0)] int NoteLine)
        {
            throw new NotImplementedException();
        }

        public void set_TradeItemNoteLine(int TradeItemIndex, [Optional, DefaultParameterValue(0)] int NoteIndex, [Optional, DefaultParameterValue(0)] int NoteLine, string value)
        {
            throw new NotImplementedException();
        }

        public string[] get_TradeItemNotes(int TradeItemIndex, int NoteIndex = 0)
        {
            throw new NotImplementedException();
        }

        public iXML.TradeItemNote get_TradeItemNoteObject(int TradeItemIndex, int NoteIndex = 0)
        {
            throw new NotImplementedException();
        }

        public int get_TradeItemAllowanceCount(int TradeItemIndex)
        {
            throw new NotImplementedException();
        }

        public iXML.AppliedTradeAllowanceCharge[] get_TradeItemAllowances(int TradeItemIndex)
        {
            throw new NotImplementedException();
        }

        public int get_TradeItemNotesCount(int TradeItemIndex)
        {
            throw new NotImplementedException();
        }

        public void AddItemIncludedTradeTax(int ItemIndex, string CalculatedAmount, string TypeCode, string CategoryCode, string RateApplicablePercent, string ExemptionReason = "", string ExemptionReasonCode = "")
        {
            throw new NotImplementedException();
        }

        public void TradeItemTaxValues(int ItemNo, ref string ApplicablePercent, ref string CalculatedAmount, ref string TypeCode, ref string CategoryCode, ref string Reason)
        {
            throw new NotImplementedException();
        }

        public iXML.Trade_Tax get_TradeItemTax(int ItemNo)
        {
            throw new NotImplementedException();
        }

        public iXML.DocumentDate get_ActualDeliveryDateItem(int Position)
        {
            throw new NotImplementedException();
        }

        public void set_ActualDeliveryDateItem(int Position, iXML.DocumentDate value)
        {
            throw new NotImplementedException();
        }

        public void setActualDeliveryDateItem(int Position, string DeliveryDateTimeString, string DeliveryDateFormat = "102")
        {
            throw new NotImplementedException();
        }

        public InvoiceTradeItems.InvoiceTradeItem get_Invoice_TradeItem(int Index)
        {
            throw new NotImplementedException();
        }

        public void set_Invoice_TradeItem(int Index, InvoiceTradeItems.InvoiceTradeItem value)
        {
            throw new NotImplementedException();
        }

        public string get_ItemBuyerID(int ItemNo)
        {
            throw new NotImplementedException();
        }

        public void set_ItemBuyerID(int ItemNo, string value)
        {
            throw new NotImplementedException();
        }

        public string get_ItemSellerID(int ItemNo)
        {
            throw new NotImplementedException();
        }

        public void set_ItemSellerID(int ItemNo, string value)
        {
            throw new NotImplementedException();
        }

        public int get_ApplicableProductCharacteristicsCount(int ProductIndex)
        {
            throw new NotImplementedException();
        }

        public void getApplicableProductCharacteristics(int ProductIndex, int CharacteristicsIndex, ref string Description, ref string Value, [Optional, DefaultParameterValue("")] ref string TypeCode, [Optional, DefaultParameterValue("")] ref string ValueMeasure, [Optional, DefaultParameterValue("")] ref string ValueMeasureUnitCode)
        {
            throw new NotImplementedException();
        }

        public int addApplicableProductCharacteristics(int ProductIndex, string Description, string Value, string TypeCode = "", string ValueMeasure = "", string ValueMeasureUnitCode = "")
        {
            throw new NotImplementedException();
        }

        public bool Add_SpecifiedLineTradeSettlement_InvoiceReferencedDocument(int PositionNO,
           string IssuerAssignedID,
            string TypeCode,
            string IssueDateTime = "",
           string Document_DateFormat = "")
        {
            throw new NotImplementedException();
        }

        public void get_SpecifiedLineTradeSettlement_InvoiceReferencedDocument(int PositionNO,
            ref string IssuerAssignedID,
            ref string TypeCode,
            [Optional, DefaultParameterValue("")] ref string IssueDateTime,
            [Optional, DefaultParameterValue("")] ref string Document_DateFormat)
        {
            throw new NotImplementedException();
        }

        public void get_SpecifiedLineTradeSettlement_AdditionalReferencedDocument(int PositionNO,
                  int ID,
                        ref string TypeCode,
                        [Optional, DefaultParameterValue("")] ref string IssuerAssignedID,
                        [Optional, DefaultParameterValue("")] ref string ReferenceTypeCode)
        {
            throw new NotImplementedException();
        }

        public void Get_SpecifiedLineTradeSettlement_ReceivableSpecifiedTradeAccountingAccount(int PositionNO,
               int ItemNo,
               ref string ID,
               [Optional, DefaultParameterValue("")] ref string TypeCode)
        {
            throw new NotImplementedException();
        }

        public bool Add_SpecifiedLineTradeSettlement_ReceivableSpecifiedTradeAccountingAccount(int PositionNO,
           string ID,
           string TypeCode = "")
        {
            throw new NotImplementedException();
        }

        public bool Add_SpecifiedLineTradeSettlement_AdditionalReferencedDocument(int PositionNO,
            string TypeCode,
            string IssuerAssignedID = "",
            string ReferenceTypeCode = "")
        {
            throw new NotImplementedException();
        }

        public XmlElement get_SpecifiedTradeProduct(
          XmlDocument xmlDoc,
          iXML.TradeItem TradeItem)
        {
            throw new NotImplementedException();
        }

        public XmlElement get_SpecifiedSupplyChainTradeSettlement(XmlDocument xmlDoc, iXML.TradeItem TradeItem)
        {
            throw new NotImplementedException();
        }

        public XmlElement get_SpecifiedSupplyChainTradeDelivery(
          XmlDocument xmlDoc,
          iXML.TradeItem TradeItem,
          [Optional, DefaultParameterValue(-1)] int ItemNo)
        {
            throw new NotImplementedException();
        }

        public XmlElement get_SpecifiedSupplyChainTradeAgreement(
          XmlDocument xmlDoc,
          iXML.TradeItem TradeItem,
          [Optional, DefaultParameterValue(-1L)] long ItemNo)
        {
            throw new NotImplementedException();
        }

        public XmlElement get_AssociatedDocumentLineDocument(
            XmlDocument xmlDoc, iXML.TradeItem TradeItem)
        {
            throw new NotImplementedException();
        }
    }
}
