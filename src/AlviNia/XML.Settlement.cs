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
        public void TradePaymentTerm(int Index, ref string Description, [Optional, DefaultParameterValue("")] ref string ActualDiscountAmount, [Optional, DefaultParameterValue("")] ref string CalculationPercent, [Optional, DefaultParameterValue("")] ref string DirectDebitMandateID, [Optional, DefaultParameterValue("")] ref string BasisDateTime, [Optional, DefaultParameterValue("")] ref string BasisPeriod, [Optional, DefaultParameterValue("")] ref string DueDate, string DiscountBasisAmount = "")
        {
            throw new NotImplementedException();
        }

        public void WriteTotals(string NettoTotal, string Total, string DuePayable, string TaxableTotal = "0.00", string TaxTotal = "0.00", string DiscountTotal = "0.00", string Prepaid = "0.00", string RoundingAmount = "0.00", string ChargeTotal = "0.00")
        {
            throw new NotImplementedException();
        }

        public void getTotals(ref string NettoTotal,
            [Optional, System.Runtime.InteropServices.DefaultParameterValue("0.00")]
          ref string Total,
            [Optional, System.Runtime.InteropServices.DefaultParameterValue("0.00")]
          ref string DuePayable,
            [Optional, System.Runtime.InteropServices.DefaultParameterValue("0.00")]
          ref string TaxableTotal,
            [Optional, System.Runtime.InteropServices.DefaultParameterValue("0.00")]
          ref string TaxTotal,
            [Optional, System.Runtime.InteropServices.DefaultParameterValue("0.00")]
          ref string DiscountTotal,
            [Optional, System.Runtime.InteropServices.DefaultParameterValue("0.00")]
          ref string Prepaid,
            [Optional, System.Runtime.InteropServices.DefaultParameterValue("0.00")]
          ref string RoundingAmount, [Optional, DefaultParameterValue("0.00")] ref string ChargeTotal, [Optional, DefaultParameterValue("")] ref string Currency)
        {
            throw new NotImplementedException();
        }

        public void WriteTotals(double NettoTotal, double Total, double DuePayable, double TaxableTotal = (double)0.0, double TaxTotal = (double)0.0, double DiscountTotal = (double)0.0, double Prepaid = (double)0.0, double RoundingAmount = (double)0.0, double ChargeTotal = (double)0.0)
        {
            throw new NotImplementedException();
        }

        public void GetBillingPeriod(ref string StartDateTime, ref string EndDateTime, [Optional, DefaultParameterValue("102")] ref string DateFormat)
        {
            throw new NotImplementedException();
        }

        public void WriteBillingPeriod(string StartDateTime, string EndDateTime, string DateFormat = "102")
        {
            throw new NotImplementedException();
        }

        public iXML.PaymentMeans get_InvoicePaymentMeans(int Index)
        {
            throw new NotImplementedException();
        }

        public iXML.Payment_Means get_InvoicePaymentMeansCode(int Index)
        {
            throw new NotImplementedException();
        }

        public int get_InvoicePaymentMeansCodeINT(int Index)
        {
            throw new NotImplementedException();
        }

        public string get_InvoicePaymentMeansIBAN(int Index, bool UseCreditor)
        {
            throw new NotImplementedException();
        }

        public string get_InvoicePaymentMeansBIC(int Index, bool UseCreditor)
        {
            throw new NotImplementedException();
        }

        public string get_InvoicePaymentMeansBankName(int Index, bool UseCreditor)
        {
            throw new NotImplementedException();
        }

        public string get_InvoicePaymentMeansAccountName(int Index, bool UseCreditor)
        {
            throw new NotImplementedException();
        }

        public string GetMonetarySummation(iXML.SummationType SummationType)
        {
            throw new NotImplementedException();
        }

        public void AddMonetarySummation(string Amount, iXML.SummationType SummationType, string CurrencyID = "")
        {
            throw new NotImplementedException();
        }

        public string get_PaymentTermsDescription(int Index)
        {
            throw new NotImplementedException();
        }

        public void set_PaymentTermsDescription(int Index, string value)
        {
            throw new NotImplementedException();
        }

        public string get_PaymentTermsDate(int Index)
        {
            throw new NotImplementedException();
        }

        public void set_PaymentTermsDate(int Index, string value)
        {
            throw new NotImplementedException();
        }

        public int PaymentTermsCount()
        {
            throw new NotImplementedException();
        }

        public void removeTradePaymentTerms()
        {
            throw new NotImplementedException();
        }

        public void AddTradePaymentTerms(string Description, string DueDate = "", string DueDateFormat = "", string DirectDebitMandateID = "", string PeriodUnit = "", string Period = "", string DiscountPercent = "", string DiscountAmount = "", string BasisOfDiscountAmount = "")
        {
            throw new NotImplementedException();
        }

        public int LogisticsServiceChargesCount()
        {
            throw new NotImplementedException();
        }

        public void GetLogisticsServiceCharge(int Index, ref string Description, ref string AppliedAmount, ref string AppliedAmountCurrencyID, string TypeCode, ref string CategoryCode, ref string ApplicablePercent)
        {
            throw new NotImplementedException();
        }

        public void AddLogisticsServiceCharge(string Description, string AppliedAmount, string AppliedAmountCurrencyID, string TypeCode, string CategoryCode, string ApplicablePercent)
        {
            throw new NotImplementedException();
        }

        public void AddTradeAllowanceCharge(bool ChargeIndicator, string BasisAmount, string BasisAmountCurrencyID, string ActualAmount, string ActualAmountCurrencyID, string TypeCode, string CategoryCode,
              string TAXRateApplicablePercent, string Reason = "", string CalculationPercent = "",
              string ReasonCode = "", string SequenceNumeric = "")
        {
            throw new NotImplementedException();
        }

        public string get_TradeTaxBasisAmount(long Index)
        {
            throw new NotImplementedException();
        }

        public void set_TradeTaxBasisAmount(long Index, string value)
        {
            throw new NotImplementedException();
        }

        public string get_TradeTaxPercent(long Index)
        {
            throw new NotImplementedException();
        }

        public void set_TradeTaxPercent(long Index, string value)
        {
            throw new NotImplementedException();
        }

        public string get_TradeTaxType(long Index)
        {
            throw new NotImplementedException();
        }

        public void set_TradeTaxType(long Index, string value)
        {
            throw new NotImplementedException();
        }

        public string get_TradeTaxCategory(long Index)
        {
            throw new NotImplementedException();
        }

        public void set_TradeTaxCategory(long Index, string value)
        {
            throw new NotImplementedException();
        }

        public int SpecifiedAdvancePaymentCount()
        {
            throw new NotImplementedException();
        }

        public void GetSpecifiedAdvancePaymentTax(int index, int TaxIndex, ref string CalculatedAmount, [Optional, DefaultParameterValue("")] ref string TypeCode, [Optional, DefaultParameterValue("")] ref string ExemptionReason, [Optional, DefaultParameterValue("")] ref string CategoryCode, [Optional, DefaultParameterValue("")] ref string RateApplicablePercent)
        {
            throw new NotImplementedException();
        }

        public void GetSpecifiedAdvancePayment(int index, ref string PaidAmount, [Optional, DefaultParameterValue(0)] ref int TaxCount, [Optional, DefaultParameterValue("")] ref string ReceivedDate, [Optional, DefaultParameterValue("102")] ref string ReceivedDateFormat, [Optional, DefaultParameterValue("")] ref string InvoiceNumber, [Optional, DefaultParameterValue("")] ref string TypeCode, [Optional, DefaultParameterValue("")] ref string InvoiceDate, [Optional, DefaultParameterValue("")] ref string InvoiceDateFormat)
        {
            throw new NotImplementedException();
        }

        public void AddSpecifiedAdvancePayment(string PaidAmount, string CalculatedTAXAmount, string ReceivedDate = "", string ReceivedDateFormat = "102", string TAXRatePercent = "", string TAXExemptionReason = "", string TAXTypeCode = "VAT", string TAXCategoryCode = "S", string InvoiceNumber = "", string TypeCode = "", string InvoiceDate = "", string InvoiceDateFormat = "")
        {
            throw new NotImplementedException();
        }

        public void AddTradeTax(string CalculatedAmount, string CalculatedAmountCurrencyID, string BasisAmount, string BasisAmountCurrencyID, string TypeCode, string CategoryCode, string ApplicablePercent, string ExemptionReason = "", string TaxPointDate = "", string TaxPointDateFormat = "", string DueDateTypeCode = "", string ExemptionReasonCode = "")
        {
            throw new NotImplementedException();
        }

        public void GetTradeAllowanceCharge(int Item, ref bool ChargeIndicator, ref string CalculationPercent, ref string BasisAmount, ref string BasisQuantity, ref string BasisQuantityUnitCode, ref string ActualAmount, ref string Reason, ref string ReasonCode, [Optional, DefaultParameterValue("")] ref string SequenceNumeric, [Optional, DefaultParameterValue("")] ref string Currency, [Optional, DefaultParameterValue(0)] ref int TaxCount)
        {
            throw new NotImplementedException();
        }

        public void GetTradeAllowanceChargeTax(int Item, int TaxItem, ref string TaxRate, ref string CategoryCode, ref string TypeCode, ref string TaxReason, ref string CalculatedAmount)
        {
            throw new NotImplementedException();
        }

        public iXML.TradeAllowanceCharge get_TradeAllowanceChargeItem(int Item)
        {
            throw new NotImplementedException();
        }

        public void set_TradeAllowanceChargeItem(int Item, iXML.TradeAllowanceCharge value)
        {
            throw new NotImplementedException();
        }

        public iXML.TradeTax get_TradeTaxItem(int Item)
        {
            throw new NotImplementedException();
        }

        public void set_TradeTaxItem(int Item, iXML.TradeTax value)
        {
            throw new NotImplementedException();
        }

        public void AddPaymentMeans(iXML.Payment_Means Payment_Type, string Comment, string FinancialAccount_IBANID, string AccountName = "", string FinancialAccount_ProprietaryID = "", string BICID = "", string GermanBankleitzahlID = "", string BankName = "", bool isDirectDebit = false, string DirectDebitID = "", string DirectDebitAgencyID = "")
        {
            throw new NotImplementedException();
        }

        public void AddPaymentMeans(string Payment_Type, string Comment, string FinancialAccount_IBANID, string AccountName = "", string FinancialAccount_ProprietaryID = "", string BICID = "", string GermanBankleitzahlID = "", string BankName = "", bool isDirectDebit = false, string DirectDebitID = "", string DirectDebitAgencyID = "")
        {
            throw new NotImplementedException();
        }

        public void AddPaymentMeansCard(iXML.Payment_Means Payment_Type, string Comment, string CardNumber, string CardholderName)
        {
            throw new NotImplementedException();
        }

        public void AddPaymentMeansCard(string Payment_Type, string Comment, string CardNumber, string CardholderName)
        {
            throw new NotImplementedException();
        }

        public void Set_Actual_DeliveryDate(string DeliveryDate, string DeliveryDateFormat = "102")
        {
            throw new NotImplementedException();
        }

        public void AddReceivableSpecifiedTradeAccountingAccount(string ID, string TypeCode = "")
        {
            throw new NotImplementedException();
        }

        public void SetActualDeliveryDate(string OccurrenceDateTime,
            string Format = "102")
        {
            throw new NotImplementedException();
        }

        public void GetActualDeliveryDate(ref string OccurrenceDateTime,
            [Optional, DefaultParameterValue("102")] ref string Format)
        {
            throw new NotImplementedException();
        }

        public void SetCompleteDate(string CompleteDateTime,
            string Format = "102")
        {
            throw new NotImplementedException();
        }

        public void GetCompleteDate(ref string CompleteDateTime,
            [Optional, DefaultParameterValue("102")] ref string Format)
        {
            throw new NotImplementedException();
        }
    }
}
