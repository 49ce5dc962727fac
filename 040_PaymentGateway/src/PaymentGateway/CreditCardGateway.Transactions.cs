/*
 * Builds a payment gateway request from card, billing, shipping, level 2 and line-item data, sends
 * it, and maps the reply into the shared response object. Each Submit method sets a transaction
 * type code, plus any original transaction id, amount or auth code it needs, and then calls
 * RunTransaction. RunTransaction validates the type and amount, resets request and response state,
 * and dispatches on the gateway number to one builder. Builders collect form fields through
 * AddRequestFields, AddLevel2Fields and the line-item loops, send them through ExecuteOrSend, and
 * parse the stored reply with one of the Add* parser helpers, which fill response fields through
 * OnFieldParsed and then set the approved flag. ScratchBuffer and requestXml are shared buffers
 * that several methods overwrite.
 */
using System;
using System.Runtime.InteropServices;
using System.Collections;
using System.Drawing.Design;
using System.Windows.Forms;
namespace PaymentGateway {
#pragma warning disable 1591, 1573

  internal partial class CreditCardGateway : GatewayFieldConfigurator {
    /// <summary>
    /// Transaction type codes used here: 0 sale, 1 auth only, 2 capture, 3 refund, 4 credit, 5 void,
    /// 6 force, 7 AVS only.
    /// </summary>
    public int SubmitAvsOnly() {
      // The return value is always 0; failures reach the caller as a CodedException thrown from
      // RunTransaction or the builder it runs.
      int ret = 0;
      SetTransactionType(7);
      RunTransaction();
      return ret;
    }
    /// <summary>
    /// The original transaction id and amount must be set before RunTransaction, which clears the
    /// original id afterwards, so each capture has to pass it again.
    /// </summary>
    public int SubmitPriorAuthCapture(string transactionId, string amount) {
      int ret = 0;
      SetTransactionType(2);
      SetOriginalTransactionId(transactionId);
      SetTransactionAmount(amount);
      RunTransaction();
      return ret;
    }
    public int SubmitCredit() {
      int ret = 0;
      SetTransactionType(4);
      RunTransaction();
      return ret;
    }
    public int SubmitForceSale(string authCode) {
      int ret = 0;
      // The check runs before any state is changed, so a rejected force call leaves the type and
      // auth code as they were.
      if (LengthOf(authCode) == 0) throw new CodedException(593, "Force transactions require an AuthCode.");
      SetTransactionType(6);
      // RunTransaction clears this auth code after any type 6 run, on both success and failure, so
      // it never carries into the next transaction.
      SetAuthCode(authCode);
      RunTransaction();
      return ret;
    }
    public int SubmitRefund(string transactionId, string amount) {
      int ret = 0;
      // For the builder that adds a DbCr field, type 3 is the only type sent as "C"; every other
      // type is sent as "D".
      SetTransactionType(3);
      SetOriginalTransactionId(transactionId);
      SetTransactionAmount(amount);
      RunTransaction();
      return ret;
    }
    public int SubmitSale() {
      int ret = 0;
      SetTransactionType(0);
      RunTransaction();
      return ret;
    }
    /// <summary>
    /// A void sends no amount; only the original transaction id identifies what to cancel.
    /// </summary>
    public int SubmitVoid(string transactionId) {
      int ret = 0;
      SetTransactionType(5);
      SetOriginalTransactionId(transactionId);
      RunTransaction();
      return ret;
    }
    /// <summary>
    /// Turns the stored AVS result into separate street and zip verdicts of Pass, Fail or
    /// NotAvailable, then writes an XML record of the card input and the gateway result into
    /// requestXml and returns it. Because requestXml is cleared first, any request text already
    /// held there is replaced.
    /// </summary>
    public string BuildCreditCardXml() {
      TextBuffer streetResult = new TextBuffer();
      TextBuffer zipResult = new TextBuffer();
      TextBuffer avsCode = new TextBuffer();
      avsCode.Set(response.GetAvsResult());
      // For gateway 43 the AVS code must be exactly four characters, with the zip verdict in the
      // second character and the street verdict in the third: '0' or '1' gives NotAvailable, '2'
      // or '8' gives Pass, and anything else stays Fail. For example, "0210" gives zip Pass and
      // street NotAvailable. A code of any other length leaves both verdicts empty.
      if (GetGatewayNumber() == 43) {
        if (avsCode.GetLength() == 4) {
          zipResult.Set("Fail"); streetResult.Set("Fail");
          if (avsCode.CharAt(1) == '0' || avsCode.CharAt(1) == '1') zipResult.Set("NotAvailable");
          if (avsCode.CharAt(1) == '2' || avsCode.CharAt(1) == '8') zipResult.Set("Pass");
          if (avsCode.CharAt(2) == '0' || avsCode.CharAt(2) == '1') streetResult.Set("NotAvailable");
          if (avsCode.CharAt(2) == '2' || avsCode.CharAt(2) == '8') streetResult.Set("Pass");
        }
      }
      else {
        // Every other gateway uses only the first letter. E, P, R, S and U give NotAvailable for
        // both verdicts, A passes only the street, W and Z pass only the zip, X and Y pass both,
        // and N or any unlisted character fails both.
        switch (avsCode.CharAt(0)) {
          case 'A' :
            streetResult.Set("Pass");
            zipResult.Set("Fail");
            break;
          case 'E' :
            streetResult.Set("NotAvailable");
            zipResult.Set("NotAvailable");
            break;
          case 'N' :
            streetResult.Set("Fail");
            zipResult.Set("Fail");
            break;
          case 'P' :
            streetResult.Set("NotAvailable");
            zipResult.Set("NotAvailable");
            break;
          case 'R' :
            streetResult.Set("NotAvailable");
            zipResult.Set("NotAvailable");
            break;
          case 'S' :
            streetResult.Set("NotAvailable");
            zipResult.Set("NotAvailable");
            break;
          case 'U' :
            streetResult.Set("NotAvailable");
            zipResult.Set("NotAvailable");
            break;
          case 'W' :
            streetResult.Set("Fail");
            zipResult.Set("Pass");
            break;
          case 'X' :
          case 'Y' :
            streetResult.Set("Pass");
            zipResult.Set("Pass");
            break;
          case 'Z' :
            streetResult.Set("Fail");
            zipResult.Set("Pass");
            break;
          default :
            streetResult.Set("Fail");
            zipResult.Set("Fail");
            break;
        }
      }
      requestXml.Clear();
      requestXml.Append("<CreditCardTxnInfo><CreditCardTxnInputInfo>");
      // The card number comes straight from CardData, but the expiration month comes from field 2,
      // which is empty unless the card was keyed.
      Encoder.WriteElement(requestXml, "CreditCardNumber", CardData.GetNumber(), true);
      Encoder.WriteElement(requestXml, "ExpirationMonth", GetFieldValue(2), true);
      // avsCode is no longer needed and is reused to build a four-digit year: "20" followed by the
      // zero-padded field 3, so a stored year of 25 becomes "2025".
      avsCode.Clear();
      avsCode.Set("20");
      avsCode.Append(GetFieldValue(3));
      Encoder.WriteElement(requestXml, "ExpirationYear", avsCode.GetText(), true);
      Encoder.WriteElement(requestXml, "NameOnCard", GetFieldValue(7), true);
      Encoder.WriteElement(requestXml, "CreditCardAddress", BillingAddressData.GetAddress(), true);
      Encoder.WriteElement(requestXml, "CreditCardPostalCode", BillingAddressData.GetZip(), true);
      // CommercialCardCode, ReconBatchId, PaymentGroupingCode and both authorization time elements
      // are always written empty, so the XML keeps a fixed set of elements.
      Encoder.WriteElement(requestXml, "CommercialCardCode", "", true);
      requestXml.Append("</CreditCardTxnInputInfo><CreditCardTxnResultInfo>");
      Encoder.WriteElement(requestXml, "ResultCode", response.GetCode(), true);
      Encoder.WriteElement(requestXml, "ResultMessage", response.GetText(), true);
      Encoder.WriteElement(requestXml, "CreditCardTransId", response.GetTransactionId(), true);
      Encoder.WriteElement(requestXml, "MerchantAccountNumber", GetMerchantLogin(), true);
      Encoder.WriteElement(requestXml, "AuthorizationCode", response.GetApprovalCode(), true);
      Encoder.WriteElement(requestXml, "AVSStreet", streetResult.GetText(), true);
      Encoder.WriteElement(requestXml, "AVSZip", zipResult.GetText(), true);
      Encoder.WriteElement(requestXml, "ReconBatchId", "", true);
      Encoder.WriteElement(requestXml, "PaymentGroupingCode", "", true);
      // PaymentStatus is "Completed" only when SetApprovedFlag marked the response approved; every
      // other outcome is reported as "Unknown".
      Encoder.WriteElement(requestXml, "PaymentStatus", (response.IsApproved()) ? "Completed" : "Unknown", true);
      Encoder.WriteElement(requestXml, "TxnAuthorizationTime", "", true);
      Encoder.WriteElement(requestXml, "TxnAuthorizationStamp", "", true);
      requestXml.Append("</CreditCardTxnResultInfo></CreditCardTxnInfo>");
      return requestXml.GetText();
    }
    protected internal void ValidateTransactionType(int TransactionType) {
      TextBuffer message = new TextBuffer();
      message.Set("Invalid transaction type for this gateway.");
      // The range check only throws when gateway 6 is selected outside inquiry mode and not in
      // upload mode. For other gateways, an out-of-range type passes this test and goes on to the
      // lookup below.
      if (!(TransactionType >= 0 && TransactionType < OperationNames.GetCount()) && (GetGatewayNumber() == 6 && ! inquiryMode) && !payFlowProUpload) {
        throw new CodedException(593, message.GetText());
      }
      // An OperationNames entry of "NULL" is the placeholder for a type this gateway does not
      // offer, so selecting that type fails with 593.
      if (CompareOrdinal(OperationNames.GetItemText(TransactionType), "NULL") == 0) {
        throw new CodedException(593, message.GetText());
      }
    }
    /// <summary>
    /// Maps 1 to 12 to English month names and any other number, including 0, to an empty string.
    /// FormatExpirationDate uses this when the date format holds "MMM".
    /// </summary>
    private string GetMonthName(int expirationMonth) {
      switch (expirationMonth) {
        case 0:
          return "";
        case 1:
          return "January";
        case 2:
          return "February";
        case 3:
          return "March";
        case 4:
          return "April";
        case 5:
          return "May";
        case 6:
          return "June";
        case 7:
          return "July";
        case 8:
          return "August";
        case 9:
          return "September";
        case 10:
          return "October";
        case 11:
          return "November";
        case 12:
          return "December";
        default:
          return "";
      }
    }
    /// <summary>
    /// Accepts only the exact, case-sensitive strings "True" and "False", converts them to the
    /// gateway's own flag spelling through BuildLevel2Flag, and rejects anything else with 508.
    /// </summary>
    private string ConvertBoolFlag(string trueOrFalse) {
      if (CompareOrdinal(trueOrFalse, "True") == 0) {
        return BuildLevel2Flag(true);
      }
      if (CompareOrdinal(trueOrFalse, "False") == 0) {
        return BuildLevel2Flag(false);
      }
      throw new CodedException(508, "Invalid True/False value specified.");
    }
    /// <summary>
    /// FieldFormats entry 2 holds the gateway's true and false words separated by "/", and "NULL"
    /// falls back to "True/False". With "Y/N", the separator is at 1, so true keeps the text before
    /// it ("Y") and false removes everything through it ("N"). A format without a slash throws 508.
    /// Partial auth, tax exempt and line-item taxable flags all go through this method.
    /// </summary>
    private string BuildLevel2Flag(bool trueValue) {
      TextBuffer values = new TextBuffer();
      if (CompareOrdinal(FieldFormats.GetItemText(2), "NULL") == 0) {
        values.Set("True/False");
      }
      else values.Set(FieldFormats.GetItemText(2));
      int separator = values.IndexOf("/");
      if (separator < 0) {
        throw new CodedException(508, "Invalid True/False values specified for Level2 data.");
      }
      if (trueValue) {
        values.Slice(0, separator);
      }
      else values.RemoveStart(separator + 1);
      return values.GetText();
    }
    /// <summary>
    /// Renders the expiration month (field 2) or year (field 3) by walking the upper-cased pattern
    /// in FieldFormats entry 3. M runs emit the month, Y runs emit the year, and any other
    /// character is copied as it stands. Any other FieldID is rejected with 508.
    /// </summary>
    private string FormatExpirationDate(int FieldID) {
      TextBuffer result, format;
      int i;
      if ((FieldID != 2) && (FieldID != 3)) {
        throw new CodedException(508, "Invalid FieldID specified for formatting the Expiration Date.");
      }
      result = new TextBuffer();
      format = new TextBuffer();
      format.Set(FieldFormats.GetItemText(3));
      format.MakeUpper();
      // With no M in the pattern, the month is returned unformatted, and clearing the pattern
      // skips the loop entirely.
      if ((FieldID == 2) && (format.IndexOf("M") < 0)) {
        result.Set(GetFieldValue(2));
        format.Clear();
      }
      else if ((FieldID == 3) && (format.IndexOf("M") >= 0)) {
        while (format.IndexOf('M') >= 0) format.RemoveStart(1);
      }
      // Trace for field 2 with "MMYY" and month 7: the two M's append "07". If request field 3 has
      // its own name, the loop stops there and the result is "07". Otherwise the loop continues
      // through "YY", appends the year 25, and returns "0725".
      for (i = 0; i < format.GetLength(); i++) {
        if (format.CharAt(i) == 'M') {
          i++;
          if ((format.CharAt(i) != 'M') && (FieldID == 2)) { // Month validation is only done on field 2
            throw new CodedException(508, "Invalid Expiration Date Format specified.");
          }
          // A third M means the month is written by name, so "MMM" with month 3 gives "March",
          // while "MM" gives the padded number.
          if (format.CharAt(i + 1) == 'M') result.Append(GetMonthName(ParseNumber(GetFieldValue(2)))); else result.Append(GetFieldValue(2));
          // When the year has its own mapped request field, scanning stops after the month so the
          // year is not repeated inside the month value.
          if (CompareOrdinal(RequestFieldMap.GetItemText(3), "NULL") != 0) i = format.GetLength();
        }
        else if (format.CharAt(i) == 'Y') {
          i++;
          if (format.CharAt(i) != 'Y') {
            throw new CodedException(508, "Invalid Expiration Date Format specified.");
          }
          // "YYYY" needs four consecutive Ys; the index jumps past the third and the fourth is
          // checked before "20" is prefixed, so year 25 renders as "2025". If there is no year,
          // the whole result is empty rather than a bare "20".
          if ((i + 1 < format.GetLength()) && (format.CharAt(i + 1) == 'Y')) {
            i = i + 2;
            if ((i > format.GetLength()) || format.CharAt(i) != 'Y') {
              throw new CodedException(508, "Invalid Expiration Date Format specified.");
            }
            result.Append("20");
            if (LengthOf(GetFieldValue(3)) == 0) return "";
          }
          result.Append(GetFieldValue(3));
        }
        else {
          // Any other character, such as a "/" separator, is copied into the output unchanged.
          result.Append(format.CharAt(i));
        }
      }
      return result.GetText();
    }
    /// <summary>
    /// A name of "NULL" marks a field this gateway does not send; AddRequestFields also skips names
    /// of "FILLER".
    /// </summary>
    protected internal string GetFieldName(int DataID) {
      return RequestFieldMap.GetItemText(DataID);
    }
    /// <summary>
    /// Central lookup that turns a request field ID (0 to 47) into its string value. Missing card,
    /// billing or shipping objects are created empty first, so every branch can read them without
    /// null checks. Any other ID throws 508. Several branches return an empty string when the
    /// gateway map names the field "NULL", or when the card was not keyed.
    /// </summary>
    protected internal string GetFieldValue(int FieldID) {
      ScratchBuffer.Clear();
      int CardTypeID;
      // An empty card has month and year of -1, which makes fields 2 and 3 return empty.
      if (CardData == null) CardData = new CardData("", -1, -1);
      if (BillingAddressData == null) BillingAddressData = new CustomerAggregate();
      if (shippingInfo == null) shippingInfo = new ShipToAddress();
      switch (FieldID) {
        case 0 :
          return GetMerchantLogin();
        case 1 :
          return GetApplePayData();
        case 2 :
          // The month is zero-padded to two digits, so 7 becomes "07" and 12 stays "12". Cards
          // that were not keyed give an empty value.
          if ((CardData.GetExpMonth() == -1) || (! CardData.IsKeyed())) return "";
          ScratchBuffer.Clear();
          if (CardData.GetExpMonth() < 10) ScratchBuffer.Set("0");
          ScratchBuffer.Append(CardData.GetExpMonth());
          return ScratchBuffer.GetText();
        case 3 :
          if ((CardData.GetExpYear() == -1) || (! CardData.IsKeyed())) return "";
          ScratchBuffer.Clear();
          // The year gets the same padding, so a stored year of 5 gives "05"; a larger stored year
          // is appended as it stands.
          if (CardData.GetExpYear() < 10) ScratchBuffer.Set("0");
          ScratchBuffer.Append(CardData.GetExpYear());
          return ScratchBuffer.GetText();
        case 4 :
          if (CardData.IsKeyed()) return CardData.GetNumber();
          return "";
        case 5 :
          if (CardData.IsKeyed()) return CardData.GetCvvData();
          return "";
        case 6 :
          // Field 6 indexes the CVV presence code table with the card's presence value, but only
          // when the gateway has such a table and maps the field.
          if (CvvPresenceCodes.GetCount() == 0) return "";
          if (CompareOrdinal(RequestFieldMap.GetItemText(FieldID), "NULL") == 0) return "";
          if (CardData.IsKeyed()) return CvvPresenceCodes.GetItemText(CardData.GetCvvPresence());
          return "";
        case 7 :
          // When no full name is set, one is built from first and last name and written back into
          // BillingAddressData, so later calls return that stored value. For example, "Ann" and
          // "Lee" give "Ann Lee", and a last name alone gives "Lee" with no leading space.
          if (LengthOf(BillingAddressData.GetFullName()) == 0) {
            ScratchBuffer.Set(BillingAddressData.GetFirstName());
            if ((ScratchBuffer.GetLength() > 0) && (LengthOf(BillingAddressData.GetLastName()) > 0)) ScratchBuffer.Append(" ");
            ScratchBuffer.Append(BillingAddressData.GetLastName());
            BillingAddressData.SetFullName(ScratchBuffer.GetText());
          }
          return BillingAddressData.GetFullName();
        case 8 :
          if (CompareOrdinal(RequestFieldMap.GetItemText(8), "NULL") == 0) return "";
          // An explicit card type from 1 to 10 is used directly. Otherwise the type is detected
          // from the card data, and a detected index past the end of the table gives an empty
          // value.
          if ((CardData.GetCardType() > 0) && (CardData.GetCardType() < 11)) return CardTypeNames.GetItemText(CardData.GetCardType());
          CardTypeID = Encoder.DetectCardType(CardData);
          if (CardTypeID >= CardTypeNames.GetCount()) return "";
          // A detected type that this gateway lists as "NULL" throws 511 only for sale, auth-only
          // and credit (types 0, 1 and 4); for other types the field is left empty.
          if ((CompareOrdinal(CardTypeNames.GetItemText(CardTypeID), "NULL") == 0) && ((GetTransactionType() == 0) || (GetTransactionType() == 1) || (GetTransactionType() == 4))) {
            throw new CodedException(511, "Invalid credit card type for this Gateway. Please see help file.");
          }
          if (CompareOrdinal(CardTypeNames.GetItemText(CardTypeID), "NULL") == 0) return "";
          return CardTypeNames.GetItemText(CardTypeID);
        case 9 :
          // Fields 9 and 10 return the same stripe text; only the track that is present decides
          // which field name carries it.
          if (CardData.HasTrack1()) return CardData.GetMagneticStripe();
          return "";
        case 10 :
          if (CardData.HasTrack2()) return CardData.GetMagneticStripe();
          return "";
        case 11 :
          return GetDebitPIN();
        case 12 :
          return GetDebitKSN();
        case 13 :
          return BillingAddressData.GetId();
        case 14 :
          // When the gateway has no last-name field (map entry 15 is "NULL"), the first-name field
          // carries "First Last" so the last name is not lost.
          if (CompareOrdinal(RequestFieldMap.GetItemText(15), "NULL") == 0) {
            ScratchBuffer.Set(BillingAddressData.GetFirstName());
            if ((ScratchBuffer.GetLength() > 0) && (LengthOf(BillingAddressData.GetLastName()) > 0)) ScratchBuffer.Append(" ");
            ScratchBuffer.Append(BillingAddressData.GetLastName());
            return ScratchBuffer.GetText();
          }
          return BillingAddressData.GetFirstName();
        case 15 :
          return BillingAddressData.GetLastName();
        case 16 :
          return BillingAddressData.GetAddress();
        case 17 :
          return BillingAddressData.GetAddress2();
        case 18 :
          return BillingAddressData.GetCity();
        case 19 :
          return BillingAddressData.GetState();
        case 20 :
          return BillingAddressData.GetZip();
        case 21 :
          return BillingAddressData.GetCountry();
        case 22 :
          return BillingAddressData.GetEmail();
        case 23 :
          return BillingAddressData.GetPhone();
        case 24 :
          return BillingAddressData.GetFax();
        case 25 :
          // Shipping follows the same rule: with no mapped last-name field (entry 26), the
          // first-name field carries the combined name.
          if (CompareOrdinal(RequestFieldMap.GetItemText(26), "NULL") == 0) {
            ScratchBuffer.Set(shippingInfo.GetFirstName());
            if ((ScratchBuffer.GetLength() > 0) && (LengthOf(shippingInfo.GetLastName()) > 0)) ScratchBuffer.Append(" ");
            ScratchBuffer.Append(shippingInfo.GetLastName());
            return ScratchBuffer.GetText();
          }
          return shippingInfo.GetFirstName();
        case 26 :
          return shippingInfo.GetLastName();
        case 27 :
          return shippingInfo.GetAddress();
        case 28 :
          return shippingInfo.GetAddress2();
        case 29 :
          return shippingInfo.GetCity();
        case 30 :
          return shippingInfo.GetState();
        case 31 :
          return shippingInfo.GetZip();
        case 32 :
          return shippingInfo.GetCountry();
        case 33 :
          return shippingInfo.GetEmail();
        case 34 :
          return shippingInfo.GetPhone();
        case 35 :
          // Sends the gateway's own name for the current transaction type, taken from
          // OperationNames.
          if (CompareOrdinal(RequestFieldMap.GetItemText(35), "NULL") == 0) return "";
          return OperationNames.GetItemText(GetTransactionType());
        case 36 :
          return GetTransactionAmount();
        case 37 :
          return GetCurrencyCode();
        case 38 :
          return GetTransactionId();
        case 39 :
          return GetTransactionDesc();
        case 40 :
          return GetInvoiceNumber();
        case 41 :
          return authCode.GetText();
        case 42 :
          return GetOriginalTransactionId();
        case 43 :
          if (CompareOrdinal(RequestFieldMap.GetItemText(43), "NULL") == 0) return "";
          // The partial-authorization setting is rendered in the gateway's true and false words
          // from FieldFormats entry 2.
          return BuildLevel2Flag(allowPartialAuth);
        case 44 :
          if (CompareOrdinal(RequestFieldMap.GetItemText(44), "NULL") == 0) return "";
          if (TestModeCodes.GetCount() == 0) return "";
          // Picks entry 1 when GetTestMode() is true, otherwise entry 0.
          return TestModeCodes.GetItemText(GetTestMode() ? 1 : 0);
        case 45 :
          return GetCAVV();
        case 46 :
          return GetXID();
        case 47 :
          return GetECI();
        default:
          throw new CodedException(508, "Error Indexing FieldVals.");
      }
    }
    private string GetLevel2FieldName(int DataID) {
      return Level2Fields.GetItemText(DataID);
    }
    private string GetLevel2FieldValue(int FieldID) {
      string Result;
      // A "NULL" name in Level2Fields leaves the value empty; otherwise the value is read from
      // level2Data, which AddLevel2Fields fills before calling this.
      if (FieldID < 0 || FieldID > Level2Fields.GetCount()) {
        throw new CodedException(508, "Error Indexing Level2 FieldVals.");
      }
      if (CompareOrdinal(GetLevel2FieldName(FieldID), "NULL") == 0) Result = ""; else switch (FieldID) {
        case 0 :
          Result = level2Data.GetPoNumber();
          break;
        case 1 :
          Result = level2Data.GetTaxAmount();
          break;
        case 2 :
          // Tax exempt has three states: 1 sends the true word, 2 sends the false word, and any
          // other value leaves the field empty so it is skipped when not forced.
          if (level2Data.GetTaxExempt() == 1) Result = BuildLevel2Flag(true);
          else if (level2Data.GetTaxExempt() == 2) Result = BuildLevel2Flag(false);
          else Result = "";
          break;
        case 3 :
          Result = level2Data.GetShipFromZip();
          break;
        case 4 :
          Result = level2Data.GetShipToZip();
          break;
        case 5 :
          Result = level2Data.GetDutyAmount();
          break;
        case 6 :
          Result = level2Data.GetFreightAmount();
          break;
        default:
          throw new CodedException(508, "Error Indexing Level2 FieldVals.");
      }
      return Result;
    }
    private string GetLevel3FieldName(int DataID) {
      return LineItemFieldMap.GetItemText(DataID);
    }
    private string GetLevel3FieldValue(int ItemIndex, int FieldID) {
      string Result;
      // Reads one line-item field for the item at ItemIndex, using LineItemFieldMap IDs 0 to 13. A
      // "NULL" name gives an empty value.
      if (ItemIndex < 0 || ItemIndex > lineItems.GetLineItemCount() || FieldID < 0 || FieldID > LineItemFieldMap.GetCount()) {
        throw new CodedException(508, "Error Indexing Level3 FieldVals.");
      }
      if (CompareOrdinal(GetLevel3FieldName(FieldID), "NULL") == 0) Result = ""; else {
        ScratchBuffer.Clear();
        switch (FieldID) {
          case 1 :
            Result = lineItems.GetCommodityCode(ItemIndex);
            break;
          case 3 :
            Result = lineItems.GetDescription(ItemIndex);
            break;
          case 7 :
            Result = lineItems.GetDiscountAmount(ItemIndex);
            break;
          case 8 :
            Result = lineItems.GetDiscountRate(ItemIndex);
            break;
          case 2 :
            Result = lineItems.GetName(ItemIndex);
            break;
          case 6 :
            Result = lineItems.GetProductCode(ItemIndex);
            break;
          // Quantity is turned into text through the shared ScratchBuffer, so the returned text
          // comes from the same buffer GetFieldValue uses.
          case 0 :
            ScratchBuffer.Clear();
            ScratchBuffer.Append(lineItems.GetQuantity(ItemIndex));
            Result = ScratchBuffer.GetText();
            break;
          case 10 :
            // Taxable is rendered with the same true and false words as the level 2 flags.
            Result = BuildLevel2Flag(lineItems.IsTaxable(ItemIndex));
            break;
          case 11 :
            Result = lineItems.GetTaxAmount(ItemIndex);
            break;
          case 12 :
            Result = lineItems.GetTaxRate(ItemIndex);
            break;
          case 13 :
            Result = lineItems.GetTaxType(ItemIndex);
            break;
          case 9 :
            Result = lineItems.GetTotal(ItemIndex);
            break;
          case 5 :
            Result = lineItems.GetUnitCost(ItemIndex);
            break;
          case 4 :
            Result = lineItems.GetUnits(ItemIndex);
            break;
          default:
            throw new CodedException(508, "Error Indexing Level3 FieldVals.");
        }
      }
      return Result;
    }
    /// <summary>
    /// Uses the same response field IDs as OnFieldParsed, so a value stored under ID N by the
    /// parser is read back under ID N; for example, 0 is the result code and 3 is the transaction
    /// id. Any other ID throws 508.
    /// </summary>
    protected internal string GetResponseValue2(int FieldID) {
      switch (FieldID) {
        case 2 :
          return response.GetApprovalCode();
        case 7 :
          return response.GetApprovedAmount();
        case 5 :
          return response.GetAvsResult();
        case 0 :
          return response.GetCode();
        case 4 :
          return response.GetCvvResult();
        case 9 :
          return response.GetErrorCode();
        case 10 :
          return response.GetErrorText();
        case 6 :
          return response.GetInvoiceNumber();
        case 8 :
          return response.GetProcessorCode();
        case 1 :
          return response.GetText();
        case 3 :
          return response.GetTransactionId();
        case 11 :
          return GetCAVVResponse();
        default:
          throw new CodedException(508, "Error Indexing ResponseVals.");
      }
    }
    /// <summary>
    /// Parser callback for each mapped reply field. It strips every CR, LF and double quote from
    /// the value, decodes entities, and stores the result in the matching response property. For
    /// example, "\"APPROVED\"\r\n" is stored as "APPROVED". Quotes are removed before decoding, so
    /// a quote that only appears after decoding is kept.
    /// </summary>
    protected internal override int OnFieldParsed(int FieldID, string Value) {
      int Result = 0;
      TextBuffer cleaned = new TextBuffer();
      cleaned.Set(Value);
      cleaned.RemoveChar('\r'); // CR
      cleaned.RemoveChar('\n'); // LF
      cleaned.RemoveChar('"');
      Encoder.DecodeEntities(cleaned);
      switch (FieldID) {
        case 2 :
          response.SetApprovalCode(cleaned.GetText());
          break;
        case 7 :
          response.SetApprovedAmount(cleaned.GetText());
          break;
        case 5 :
          response.SetAvsResult(cleaned.GetText());
          break;
        case 0 :
          response.SetCode(cleaned.GetText());
          break;
        case 4 :
          response.SetCvvResult(cleaned.GetText());
          break;
        case 9 :
          response.SetErrorCode(cleaned.GetText());
          break;
        case 10 :
          response.SetErrorText(cleaned.GetText());
          break;
        case 6 :
          response.SetInvoiceNumber(cleaned.GetText());
          break;
        case 8 :
          response.SetProcessorCode(cleaned.GetText());
          break;
        case 1 :
          response.SetText(cleaned.GetText());
          break;
        case 3 :
          response.SetTransactionId(cleaned.GetText());
          break;
        case 11 :
          SetCAVVResponse(cleaned.GetText());
          break;
        default:
          throw new CodedException(508, "Error Indexing ResponseVals.");
      }
      return Result;
    }
    /// <summary>
    /// Adds every mapped request field in map order, followed by the extra fields. With useDefVal
    /// false, only fields with a non-empty value are added; with true, every mapped field is added,
    /// even when empty. Names "NULL" and "FILLER" are never added.
    /// </summary>
    private int AddRequestFields(bool useDefVal) {
      int Result = 0;
      int i;
      // All fields
      for (i = 0; i < RequestFieldMap.GetCount(); i++) {
        // When an expiration date format is configured, fields 2 and 3 are added through
        // FormatExpirationDate instead of their raw padded values.
        if ((i == 2 || i == 3) && (CompareOrdinal(FieldFormats.GetItemText(3), "NULL") != 0)) {
          if (CompareOrdinal(GetFieldName(i), "NULL") == 0 || CompareOrdinal(GetFieldName(i), "FILLER") == 0) continue;
          TextBuffer formatted = new TextBuffer();
          formatted.Set(FormatExpirationDate(i));
          if (! useDefVal && formatted.GetLength() <= 0) continue;
          AddFormField(GetFieldName(i), formatted.GetText());
        }
        else if ((useDefVal || LengthOf(GetFieldValue(i)) > 0) && CompareOrdinal(GetFieldName(i), "NULL") != 0 && CompareOrdinal(GetFieldName(i), "FILLER") != 0) {
          AddFormField(GetFieldName(i), GetFieldValue(i));
        }
      }
      // Optional stuff
      for (i = 0; i < ExtraFieldNames.GetCount(); i++) {
        if (useDefVal || LengthOf(GetExtraFieldValue(i)) > 0) {
          AddFormField(GetExtraFieldName(i), GetExtraFieldValue(i));
        }
      }
      return Result;
    }
    /// <summary>
    /// Runs only when there is level 2 XML to read, or when empty defaults are forced. It parses
    /// that XML into level2Data first, because GetLevel2FieldValue reads from it.
    /// </summary>
    private int AddLevel2Fields(bool useDefVal) {
      int Result = 0;
      int i;
      if (LengthOf(GetLevel2Aggregate()) > 0 || useDefVal) {
        level2Data.ReadXml(GetLevel2Aggregate());
        for (i = 0; i < Level2Fields.GetCount(); i++) {
          // When the level 2 ship-to zip uses the same field name as request field 31, it is added
          // only if field 31 is empty, so that name is not posted twice.
          if (i == 4 && (CompareOrdinal(GetLevel2FieldName(4), GetFieldName(31)) == 0)) {
            if ((LengthOf(GetFieldValue(31)) == 0) && ((useDefVal || LengthOf(GetLevel2FieldValue(4)) > 0) && (CompareOrdinal(GetLevel2FieldName(4), "NULL") != 0) && CompareOrdinal(GetFieldName(4), "FILLER") != 0)) {
              AddFormField(GetLevel2FieldName(4), GetLevel2FieldValue(4));
            }
          }
          else if ((useDefVal || LengthOf(GetLevel2FieldValue(i)) > 0) && (CompareOrdinal(GetLevel2FieldName(i), "NULL") != 0) && CompareOrdinal(GetLevel2FieldName(i), "FILLER") != 0) {
            AddFormField(GetLevel2FieldName(i), GetLevel2FieldValue(i));
          }
        }
        // The special name and value pairs from the level 2 data are added as they are, even when
        // a value is empty.
        for (i = 0; i < level2Data.GetSpecialCount(); i++) {
          AddFormField(level2Data.GetSpecialName(i), level2Data.GetSpecialValue(i));
        }
      }
      return Result;
    }
    /// <summary>
    /// Adds an "UPPERCASENAME=contentid" entry to t_Info for every form part, then insertion-sorts
    /// the whole list without regard to case. For example, ["B=2", "a=1"] becomes ["A=1", "B=2"].
    /// The list is not cleared first, so entries already in it are sorted together with the new
    /// ones. Only strictly greater entries are shifted, so equal keys keep their order.
    /// </summary>
    private int SortNameValues(ValueList t_Info) {
      int Result = 0;
      TextBuffer entry = new TextBuffer();
      int i = 0;
      while (i < GetFormPartCount()) {
        FormDataPart part = GetFormPart(i);
        entry.Set(part.GetDispositionName());
        entry.MakeUpper();
        t_Info.AddString(entry.GetText());
        t_Info.AppendToLast("=");
        t_Info.AppendToLast(part.GetContentId());
        i++;
      }
      entry.Clear();
      int n = 1;
      while (n < t_Info.GetCount()) {
        entry.Set(t_Info.GetItemText(n));
        i = n - 1;
        while (i >= 0 && CompareIgnoreCase(t_Info.GetItemText(i), entry.GetText()) > 0) {
          t_Info.SetItem(i + 1, t_Info.GetItemText(i));
          i--;
        }
        t_Info.SetItem(i + 1, entry.GetText());
        n++;
      }
      return Result;
    }
    /// <summary>
    /// Sends RawRequest as the body when one is set, posting to the URL from GetCardIssueNumber.
    /// The encoded reply is stored in the response before a CodedException is rethrown, so callers
    /// can still inspect what came back on a failure.
    /// </summary>
    private int ExecuteRequest() {
      int ret = 0;
      try {
        if (RawRequest.GetLength() > 0) {
          SetRequestBody(RawRequest.GetText());
        }
        SetUrl(GetCardIssueNumber());
        Send(2);
      }
      catch (CodedException ex) {
        response.SetData(GetEncodedResponse());
        throw ex;
      }
      response.SetData(GetEncodedResponse());
      return ret;
    }
    /// <summary>
    /// A raw request body takes precedence; otherwise the collected form fields are submitted.
    /// Either way, the reply is stored before any error is rethrown.
    /// </summary>
    private int ExecuteOrSend() {
      int ret = 0;
      try {
        if (RawRequest.GetLength() > 0) {
          ExecuteRequest();
        }
        else {
          SetUrl(GetCardIssueNumber());
          SubmitForm();
        }
      }
      catch (CodedException ex) {
        response.SetData(GetEncodedResponse());
        throw ex;
      }
      response.SetData(GetEncodedResponse());
      return ret;
    }
    /// <summary>
    /// All four parser helpers fill the response through ResponseFieldMap and then set the approved
    /// flag. This means the flag depends on the gateway mapping its result code to response field
    /// 0.
    /// </summary>
    private int AddNameValue(string Method) {
      int Result = 0;
      ParseFields(ResponseFieldMap, Method);
      SetApprovedFlag();
      return Result;
    }
    private int AddCharField(string Method, char delimiter, bool ShouldUrlEncode) {
      int Result = 0;
      SplitFields(ResponseFieldMap, Method, delimiter, ShouldUrlEncode);
      SetApprovedFlag();
      return Result;
    }
    private int AddPathSegment(string Action) {
      int Result = 0;
      // XML replies are parsed from the "/" root path, while JSON replies below are read under
      // "/json/".
      ParseXmlFields(ResponseFieldMap, Action, "/");
      SetApprovedFlag();
      return Result;
    }
    private int AddJsonPath(string Action) {
      int Result = 0;
      ParseJsonFields(ResponseFieldMap, Action, "/json/");
      SetApprovedFlag();
      return Result;
    }
    private int SetApprovedFlag() {
      // Approval is decided by an exact lookup of the result code in SuccessCodes. For example,
      // with SuccessCodes holding "1", a code of "1" approves, while "01" or an empty code does
      // not.
      if (SuccessCodes.IndexOfItem(response.GetCode()) >= 0) response.SetApproved(true); else response.SetApproved(false);
      return 0;
    }
    private int ValidateAmount() {
      int Result = 0;
      ValidateTransactionType(GetTransactionType());
      // FieldFormats entry 0 sets the amount style. "True" requires a decimal point, so "10.00"
      // passes and "1000" throws 511; gateway 6 in inquiry mode is exempt. "False" requires whole
      // pennies, so "1000" passes and "10.00" throws. Any other setting, or an empty amount, is
      // not checked.
      if (CompareOrdinal(FieldFormats.GetItemText(0), "True") == 0 && transactionAmount.GetLength() > 0) {
        if (GetGatewayNumber() == 6 && inquiryMode) {
        }
        else if (transactionAmount.IndexOf(".") == -1) {
          throw new CodedException(511, "TransactionAmount must be specified with a decimal point.");
        }
      }
      else if (CompareOrdinal(FieldFormats.GetItemText(0), "False") == 0 && transactionAmount.GetLength() > 0) {
        if (transactionAmount.IndexOf(".") != -1) {
          throw new CodedException(511, "TransactionAmount must be formatted as the number of pennies with no decimal point.");
        }
      }
      return Result;
    }
    /// <summary>
    /// Saves the value from GetTransactionId() and the merchant ID before the gateway builder runs, and restores
    /// them on both the success and the exception path. Without this, per-call changes would carry
    /// into the next transaction.
    /// </summary>
    private int RunTransaction() {
      int Result = 0;
      TextBuffer savedValue = new TextBuffer();
      savedValue.Set(GetTransactionId());
      // When the original id and the current id map to the same request field name, the current id
      // is cleared so that field carries only the original id. It is restored from savedValue
      // after the builder runs.
      if (LengthOf(GetOriginalTransactionId()) > 0 && GetGatewayNumber() > 0) {
        if (CompareOrdinal(RequestFieldMap.GetItemText(42), RequestFieldMap.GetItemText(38)) == 0) {
          SetTransactionId("");
        }
      }
      // A gateway must be selected before anything is sent; 0 throws 510.
      if (GatewayNumber == 0) throw new CodedException(510, "Must specify gateway");
      ValidateAmount();
      LoadExtraFields(SpecialFields);
      TextBuffer requestText = new TextBuffer();
      TextBuffer savedMerchantId = new TextBuffer();
      // Clears the response, the query and form collections, both parsers and the last exchange,
      // so nothing from a previous transaction is mixed into this one.
      response.Reset(); QueryKeys.Clear(); QueryValues.Clear(); FormKeys.Clear(); XmlParser.Restart(); JsonParser.Restart(); ClearLastExchange(0);
      // The content type is read before ResetRequest and applied again after it, together with the
      // custom headers and the timeout setting.
      requestText.Set(GetContentType());
      ResetRequest(2);
      SetExtraHeaders(GetCustomHeaders());
      SetTimeoutSeconds(0);
      SetRequestContentType(requestText.GetText());
      // The value from GetCardIssueNumber is the URL that ExecuteRequest and ExecuteOrSend post
      // to. It is saved here and written back through base.SetGatewayUrl afterwards, so any change
      // a builder makes lasts only for this call.
      savedMerchantId.Set(GetCardIssueNumber());
      try {
        // Each gateway number runs exactly one builder, and several numbers share the same
        // builder. A number with no case runs nothing, still gets the cleanup below, and returns
        // 0.
        switch (GetGatewayNumber()) {
          case 18 :
            BuildLevel3Request();
            break;
          case 86 :
            BuildDetailedRequest();
            break;
          case 78 :
            VerifyCardCode();
            break;
          case 35 :
            SendFormEncodedRequest();
            break;
          case 68 :
            BuildSoapEnvelope();
            break;
          case 1 :
            PrepareHashedRequest();
            break;
          case 85 :
            CreateCustomerProfileTransaction();
            break;
          case 96 :
            BuildCreateTransactionRequest();
            break;
          case 13 :
            ProcessGiftCard();
            break;
          case 69 :
            SendOgoneRequest();
            break;
          case 53 :
            SubmitCapture();
            break;
          case 82 :
            SubmitCardTender();
            break;
          case 67 :
            ProcessDebit();
            break;
          case 64 :
            SubmitTaxExemptTransaction();
            break;
          case 41 :
            BuildOrderXml2();
            break;
          case 93 :
            MissingRequestFormat();
            break;
          case 72 :
            ExecuteWithCallback();
            break;
          case 32 :
            ParseHtmlResponse();
            break;
          case 37 :
            BuildSoapRequest();
            break;
          case 77 :
            BuildXmlRequest2();
            break;
          case 12 :
            PrepareHashedRequest();
            break;
          case 2 :
            ParseResponse();
            break;
          case 38 :
            BuildEwayRequest();
            break;
          case 91 :
            BuildExPayRequest();
            break;
          case 27 :
            BuildCardUpdateRequest();
            break;
          case 81 :
            BuildFacAuthorizeRequest();
            break;
          case 33 :
            BuildOrderXml2();
            break;
          case 80 :
            ProcessGiftCard();
            break;
          case 90 :
            MissingRequestFormat();
            break;
          case 79 :
            MissingRequestFormat();
            break;
          case 99 :
            MissingRequestFormat();
            break;
          case 39 :
            MissingRequestFormat();
            break;
          case 73 :
            MissingRequestFormat();
            break;
          case 62 :
            MissingRequestFormat();
            break;
          case 66 :
            BuildOrderFormXml();
            break;
          case 14 :
            MissingRequestFormat();
            break;
          case 3 :
            MissingRequestFormat();
            break;
          case 17 :
            MissingRequestFormat();
            break;
          case 4 :
            MissingRequestFormat();
            break;
          case 65 :
            MissingRequestFormat();
            break;
          case 24 :
            BuildOrderXml2();
            break;
          case 63 :
            MissingRequestFormat();
            break;
          case 15 :
            BuildCreditCardRequest();
            break;
          case 56 :
            MissingRequestFormat();
            break;
          case 31 :
            BuildInterfaceDriverRequest();
            break;
          case 76 :
            MissingRequestFormat();
            break;
          case 25 :
            MissingRequestFormat();
            break;
          case 52 :
            MissingRequestFormat();
            break;
          case 95 :
            MissingRequestFormat();
            break;
          case 10 :
            PrepareHashedRequest();
            break;
          case 49 :
            MissingRequestFormat();
            break;
          case 75 :
            BuildNetbanxRequest();
            break;
          case 5 :
            BuildCardUpdateRequest();
            break;
          case 28 :
            BuildLevel3Request2();
            break;
          case 42 :
            MissingRequestFormat();
            break;
          case 29 :
            SendOgoneRequest();
            break;
          case 23 :
            BuildOrbitalRequest();
            break;
          case 84 :
            ProcessSettlement();
            break;
          case 94 :
            ProcessGiftCard();
            break;
          case 22 :
            ParseHtmlResponse();
            break;
          case 6 :
            BuildVpsRequest();
            break;
          case 21 :
            BuildOrderFormXml();
            break;
          case 46 :
            UpdateTransaction();
            break;
          case 57 :
            SendInvoiceRequest();
            break;
          case 48 :
            SendIssueRequest();
            break;
          case 36 :
            SendFormEncodedRequest();
            break;
          case 88 :
            SendSoapRequest();
            break;
          case 58 :
            SendXmlRequest();
            break;
          case 83 :
            BuildLevel3Request2();
            break;
          case 70 :
            SendParmListRequest();
            break;
          case 92 :
            BuildSoapEnvelope2();
            break;
          case 97 :
          case 98 :
            BuildWebServiceRequest();
            break;
          case 9 :
            BuildXmlRequest();
            break;
          case 8 :
            BuildPlugNPayRequest();
            break;
          case 30 :
            BuildCreditCardRequest();
            break;
          case 60 :
            BuildXmlTransRequest();
            break;
          case 20 :
            ProcessRedirect();
            break;
          case 89 :
            BuildOrderXml();
            break;
          case 61 :
            BuildSignonRequest();
            break;
          case 11 :
            PrepareHashedRequest();
            break;
          case 55 :
            BuildSagePayRequest();
            break;
          case 50 :
            ParseFieldResponse();
            break;
          case 47 :
            SendXmlRequest();
            break;
          case 51 :
            ParseCommaResponse();
            break;
          case 16 :
            BuildSkipJackRequest();
            break;
          case 45 :
            BuildSterlingRequest();
            break;
          case 44 :
            BuildCreditCardRequest();
            break;
          case 40 :
            BuildTransFirstRequest();
            break;
          case 74 :
            BuildLevel3Request2();
            break;
          case 19 :
            BuildTransactionParameters();
            break;
          case 7 :
            SendAuthorisation();
            break;
          case 26 :
            ProcessStatusResponse();
            break;
          case 54 :
            BuildLevel3Request2();
            break;
          case 43 :
            ProcessCsvResponse();
            break;
          case 87 :
            BuildInterfaceDriverRequest();
            break;
          case 59 :
            SendPaymentXml();
            break;
          case 71 :
            ProcessLineResponse();
            break;
          case 34 :
            BuildOrderXml2();
            break;
        }
      }
      catch (CodedException ex) {
        // The failure path performs the same cleanup as the success path before rethrowing: it
        // restores the URL and transaction id, clears the original id, and clears the auth code
        // after a force.
        base.SetGatewayUrl(savedMerchantId.GetText());
        SetTransactionId(savedValue.GetText());
        SetOriginalTransactionId("");
        if (GetTransactionType() == 6) SetAuthCode("");
        throw ex;
      }
      base.SetGatewayUrl(savedMerchantId.GetText());
      SetTransactionId(savedValue.GetText());
      SetOriginalTransactionId("");
      if (GetTransactionType() == 6) SetAuthCode("");
      return Result;
    }
    protected internal int BuildLevel3Request() {
      int Result = 0;
      TextBuffer fieldName;
      int i;
      int n;
      // DbCr is added first: "C" for a refund and "D" for every other type.
      if (GetTransactionType() == 3) {
        AddFormField("DbCr", "C");
      }
      else {
        AddFormField("DbCr", "D");
      }
      // Only non-empty mapped and level 2 fields are sent, so the gateway never receives empty
      // placeholders from this builder.
      AddRequestFields(false);
      AddLevel2Fields(false);
      // Line-item field names get a 1-based item number appended; for example, a mapped name "Qty"
      // becomes "Qty1" for the first item. NumberOfItems states the count, or "0" when there is no
      // line-item XML.
      if (level3Aggregate.GetLength() > 0) {
        fieldName = new TextBuffer();
        
        lineItems.LoadLevel3Xml(level3Aggregate.GetText());
        fieldName.Append(lineItems.GetLineItemCount());
        AddFormField("NumberOfItems", fieldName.GetText());
        i = 0;
        while (i < lineItems.GetLineItemCount()) {
          n = 0;
          while (n < LineItemFieldMap.GetCount()) {
            if (LengthOf(GetLevel3FieldValue(i, n)) > 0) {
              fieldName.Set(GetLevel3FieldName(n));
              fieldName.Append(i + 1);
              AddFormField(fieldName.GetText(), GetLevel3FieldValue(i, n));
            }
            n++;
          }
          i++;
        }
      }
      else {
        AddFormField("NumberOfItems", "0");
      }
      // The reply is parsed as XML from the root path, which also sets the approved flag.
      ExecuteOrSend();
      AddPathSegment(response.GetData());
      return Result;
    }
    protected internal int BuildDetailedRequest() {
      int Result = 0;
      TextBuffer savedValue;
      HashBuilder hash;
      TextBuffer fieldName;
      int i;
      int n;
      int j;
      // A refund or void clears the card, billing and shipping data, so none of it is sent and
      // only the transaction reference identifies the payment.
      if (GetTransactionType() == 3 || GetTransactionType() == 5) {
        CardData.Clear();
        BillingAddressData.ClearFields();
        shippingInfo.Reset();
      }
      savedValue = new TextBuffer();
      // The stripe is sent hex-encoded under field 9's name and then blanked, so AddRequestFields
      // does not add the raw text under the track fields. It is restored before sending, so
      // CardData still holds it afterwards.
      if (LengthOf(CardData.GetMagneticStripe()) > 0) {
        savedValue.Set(CardData.GetMagneticStripe());
        hash = new HashBuilder();
        hash.SetText(CardData.GetMagneticStripe());
        hash.EncodeHex();
        AddFormField(GetFieldName(9), hash.GetText());
        CardData.SetMagneticStripe("");
      }
      AddRequestFields(false);
      AddLevel2Fields(false);
      // Unlike BuildLevel3Request, no NumberOfItems field is sent, and the line-item special
      // fields are added after all items.
      if (level3Aggregate.GetLength() > 0) {
        fieldName = new TextBuffer();
        
        lineItems.LoadLevel3Xml(level3Aggregate.GetText());
        i = 0;
        while (i < lineItems.GetLineItemCount()) {
          n = 0;
          while (n < LineItemFieldMap.GetCount()) {
            if (LengthOf(GetLevel3FieldValue(i, n)) > 0) {
              fieldName.Set(GetLevel3FieldName(n));
              fieldName.Append(i + 1);
              AddFormField(fieldName.GetText(), GetLevel3FieldValue(i, n));
            }
            n++;
          }
          i++;
        }
        j = 0;
        while (j < lineItems.GetSpecialFieldCount()) {
          AddFormField(lineItems.GetSpecialFieldName(j), lineItems.GetSpecialFieldValue(j));
          j++;
        }
      }
      CardData.SetMagneticStripe(savedValue.GetText());
      ExecuteOrSend();
      // The reply is parsed as name and value pairs, and the parsed response fields are then
      // written out through WriteFields.
      AddNameValue(response.GetData());
      response.WriteFields();
      return Result;
    }
  }

#pragma warning restore 1591, 1573
}
