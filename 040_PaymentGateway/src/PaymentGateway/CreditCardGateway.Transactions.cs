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
      int ret = 0;
      tV(7);
      RunTransaction();
      return ret;
    }
    public int SubmitPriorAuthCapture(string transactionId, string amount) {
      int ret = 0;
      tV(2);
      l(transactionId);
      SetCurrencyCode(amount);
      RunTransaction();
      return ret;
    }
    public int SubmitCredit() {
      int ret = 0;
      tV(4);
      RunTransaction();
      return ret;
    }
    public int SubmitForceSale(string authCode) {
      int ret = 0;
      // A force sale without an AuthCode is rejected before any request is built.
      if (x(authCode) == 0) throw new CodedException(593, "Force transactions require an AuthCode.");
      tV(6);
      b(authCode);
      RunTransaction();
      return ret;
    }
    public int SubmitRefund(string transactionId, string amount) {
      int ret = 0;
      tV(3);
      l(transactionId);
      SetCurrencyCode(amount);
      RunTransaction();
      return ret;
    }
    public int SubmitSale() {
      int ret = 0;
      tV(0);
      RunTransaction();
      return ret;
    }
    public int SubmitVoid(string transactionId) {
      int ret = 0;
      tV(5);
      l(transactionId);
      RunTransaction();
      return ret;
    }
    /// <summary>
    /// Maps the reply's address-check code to Pass, Fail or NotAvailable for street and zip, then
    /// writes card and result data as XML.
    /// </summary>
    public string BuildCreditCardXml() {
      TextBuffer streetResult = new TextBuffer();
      TextBuffer zipResult = new TextBuffer();
      TextBuffer avsCode = new TextBuffer();
      avsCode.w(response.GetCardholderName());
      // Gateway 43 returns a four-character code. Character 1 is the zip result and character 2
      // the street result. '0' or '1' gives NotAvailable, '2' or '8' gives Pass, anything else
      // stays Fail. A code of any other length leaves both results empty.
      if (GetGatewayNumber() == 43) {
        if (avsCode.F() == 4) {
          zipResult.w("Fail"); streetResult.w("Fail");
          if (avsCode.ti(1) == '0' || avsCode.ti(1) == '1') zipResult.w("NotAvailable");
          if (avsCode.ti(1) == '2' || avsCode.ti(1) == '8') zipResult.w("Pass");
          if (avsCode.ti(2) == '0' || avsCode.ti(2) == '1') streetResult.w("NotAvailable");
          if (avsCode.ti(2) == '2' || avsCode.ti(2) == '8') streetResult.w("Pass");
        }
      }
      else {
        // Other gateways use one letter. Any letter not listed, including an empty code, maps to
        // Fail for both.
        switch (avsCode.ti(0)) {
          case 'A' :
            streetResult.w("Pass");
            zipResult.w("Fail");
            break;
          case 'E' :
            streetResult.w("NotAvailable");
            zipResult.w("NotAvailable");
            break;
          case 'N' :
            streetResult.w("Fail");
            zipResult.w("Fail");
            break;
          case 'P' :
            streetResult.w("NotAvailable");
            zipResult.w("NotAvailable");
            break;
          case 'R' :
            streetResult.w("NotAvailable");
            zipResult.w("NotAvailable");
            break;
          case 'S' :
            streetResult.w("NotAvailable");
            zipResult.w("NotAvailable");
            break;
          case 'U' :
            streetResult.w("NotAvailable");
            zipResult.w("NotAvailable");
            break;
          case 'W' :
            streetResult.w("Fail");
            zipResult.w("Pass");
            break;
          case 'X' :
          case 'Y' :
            streetResult.w("Pass");
            zipResult.w("Pass");
            break;
          case 'Z' :
            streetResult.w("Fail");
            zipResult.w("Pass");
            break;
          default :
            streetResult.w("Fail");
            zipResult.w("Fail");
            break;
        }
      }
      requestXml.s();
      requestXml.E("<CreditCardTxnInfo><CreditCardTxnInputInfo>");
      Encoder.V(requestXml, "CreditCardNumber", CardData.b(), true);
      Encoder.V(requestXml, "ExpirationMonth", GetFieldValue(2), true);
      // The same buffer is reused to build the four-digit year. For example, year "27" becomes
      // "2027".
      avsCode.s();
      avsCode.w("20");
      avsCode.E(GetFieldValue(3));
      Encoder.V(requestXml, "ExpirationYear", avsCode.N(), true);
      Encoder.V(requestXml, "NameOnCard", GetFieldValue(7), true);
      Encoder.V(requestXml, "CreditCardAddress", BillingAddressData.GetAddress(), true);
      Encoder.V(requestXml, "CreditCardPostalCode", BillingAddressData.GetZip(), true);
      Encoder.V(requestXml, "CommercialCardCode", "", true);
      requestXml.E("</CreditCardTxnInputInfo><CreditCardTxnResultInfo>");
      Encoder.V(requestXml, "ResultCode", response.GetCardCode(), true);
      Encoder.V(requestXml, "ResultMessage", response.GetRoutingNumber(), true);
      Encoder.V(requestXml, "CreditCardTransId", response.GetAccountNumber(), true);
      Encoder.V(requestXml, "MerchantAccountNumber", GetSecretKey(), true);
      Encoder.V(requestXml, "AuthorizationCode", response.GetCardNumber(), true);
      Encoder.V(requestXml, "AVSStreet", streetResult.N(), true);
      Encoder.V(requestXml, "AVSZip", zipResult.N(), true);
      Encoder.V(requestXml, "ReconBatchId", "", true);
      Encoder.V(requestXml, "PaymentGroupingCode", "", true);
      // The swiped flag set by SetApprovedFlag marks an approved reply here.
      Encoder.V(requestXml, "PaymentStatus", (response.IsSwiped()) ? "Completed" : "Unknown", true);
      Encoder.V(requestXml, "TxnAuthorizationTime", "", true);
      Encoder.V(requestXml, "TxnAuthorizationStamp", "", true);
      requestXml.E("</CreditCardTxnResultInfo></CreditCardTxnInfo>");
      return requestXml.N();
    }
    protected internal void ValidateTransactionType(int TransactionType) {
      TextBuffer message = new TextBuffer();
      message.w("Invalid transaction type for this gateway.");
      // A type is rejected when the gateway's table marks it "NULL". Only gateway 6 outside
      // inquiry and authorized-only mode also checks the range.
      if (!(TransactionType >= 0 && TransactionType < Delayed.GetCount()) && (GetGatewayNumber() == 6 && ! inquiryMode) && !isAuthorizedOnly) {
        throw new CodedException(593, message.N());
      }
      // A "NULL" entry for this transaction type means the gateway does not support it.
      if (b(Delayed.GetItemText(TransactionType), "NULL") == 0) {
        throw new CodedException(593, message.N());
      }
    }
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
    /// Accepts only the exact strings "True" and "False"; anything else throws 508.
    /// </summary>
    private string ConvertBoolFlag(string trueOrFalse) {
      if (b(trueOrFalse, "True") == 0) {
        return BuildLevel2Flag(true);
      }
      if (b(trueOrFalse, "False") == 0) {
        return BuildLevel2Flag(false);
      }
      throw new CodedException(508, "Invalid True/False value specified.");
    }
    /// <summary>
    /// Splits the gateway's configured true/false pair at the first '/'. The text before it is the
    /// true value and the text after it is the false value. For example, "Y/N" gives "Y" or "N".
    /// </summary>
    private string BuildLevel2Flag(bool trueValue) {
      TextBuffer values = new TextBuffer();
      // With no configured pair, the literal words "True" and "False" are sent.
      if (b(Backlog.GetItemText(2), "NULL") == 0) {
        values.w("True/False");
      }
      else values.w(Backlog.GetItemText(2));
      int separator = values.z("/");
      // A pair without '/' cannot be split, so it is a configuration error.
      if (separator < 0) {
        throw new CodedException(508, "Invalid True/False values specified for Level2 data.");
      }
      if (trueValue) {
        values.a(0, separator);
      }
      else values.s(separator + 1);
      return values.N();
    }
    /// <summary>
    /// Renders the expiry month (field 2) or year (field 3) using the gateway's format string. For
    /// example, "MM/YY" with month 3 and year 27 gives "03/27".
    /// </summary>
    private string FormatExpirationDate(int FieldID) {
      TextBuffer result, format;
      int i;
      if ((FieldID != 2) && (FieldID != 3)) {
        throw new CodedException(508, "Invalid FieldID specified for formatting the Expiration Date.");
      }
      result = new TextBuffer();
      format = new TextBuffer();
      format.w(Backlog.GetItemText(3));
      format.Y();
      // With no 'M' in the format, field 2 returns the plain two-digit month and the format is
      // emptied so the loop adds nothing.
      if ((FieldID == 2) && (format.z("M") < 0)) {
        result.w(GetFieldValue(2));
        format.s();
      }
      else if ((FieldID == 3) && (format.z("M") >= 0)) {
        while (format.tE('M') >= 0) format.tY(1);
      }
      for (i = 0; i < format.F(); i++) {
        if (format.ti(i) == 'M') {
          i++;
          if ((format.ti(i) != 'M') && (FieldID == 2)) { // Month validation is only done on field 2
            throw new CodedException(508, "Invalid Expiration Date Format specified.");
          }
          // "MMM" gives the month name and "MM" the two-digit month.
          if (format.ti(i + 1) == 'M') result.E(GetMonthName(H(GetFieldValue(2)))); else result.E(GetFieldValue(2));
          // When field 3 is mapped, the month field ends at the month, so rendering stops here.
          if (b(Pending.GetItemText(3), "NULL") != 0) i = format.F();
        }
        else if (format.ti(i) == 'Y') {
          i++;
          if (format.ti(i) != 'Y') {
            throw new CodedException(508, "Invalid Expiration Date Format specified.");
          }
          // "YYYY" gives "20" plus the two-digit year. If no year is set, the whole result is
          // empty rather than a bare "20".
          if ((i + 1 < format.F()) && (format.ti(i + 1) == 'Y')) {
            i = i + 2;
            if ((i > format.F()) || format.ti(i) != 'Y') {
              throw new CodedException(508, "Invalid Expiration Date Format specified.");
            }
            result.E("20");
            if (x(GetFieldValue(3)) == 0) return "";
          }
          result.E(GetFieldValue(3));
        }
        else {
          // Any other format character, such as '/', is copied as is.
          result.r(format.ti(i));
        }
      }
      return result.N();
    }
    protected internal string GetFieldName(int DataID) {
      return Pending.GetItemText(DataID);
    }
    /// <summary>
    /// Returns the text value of a request field by ID. Missing card, billing and shipping holders
    /// are created empty first, so every field reads as "" rather than failing.
    /// </summary>
    protected internal string GetFieldValue(int FieldID) {
      ScratchBuffer.s();
      int CardTypeID;
      if (CardData == null) CardData = new CardData("", -1, -1);
      if (BillingAddressData == null) BillingAddressData = new CustomerAggregate();
      if (Config == null) Config = new ShipToAddress();
      switch (FieldID) {
        case 0 :
          return GetSecretKey();
        case 1 :
          return GetTerminalCode();
        case 2 :
          // -1 means no month is set. Single digits are zero-padded, so 3 becomes "03".
          if ((CardData.s() == -1) || (! ((CardCore)CardData).J())) return "";
          ScratchBuffer.s();
          if (CardData.s() < 10) ScratchBuffer.w("0");
          ScratchBuffer.p(CardData.s());
          return ScratchBuffer.N();
        case 3 :
          if ((CardData.y() == -1) || (! ((CardCore)CardData).J())) return "";
          ScratchBuffer.s();
          if (CardData.y() < 10) ScratchBuffer.w("0");
          ScratchBuffer.p(CardData.y());
          return ScratchBuffer.N();
        case 4 :
          if (((CardCore)CardData).J()) return CardData.b();
          return "";
        case 5 :
          if (((CardCore)CardData).J()) return CardData.E();
          return "";
        case 6 :
          if (Modified.GetCount() == 0) return "";
          if (b(Pending.GetItemText(FieldID), "NULL") == 0) return "";
          if (((CardCore)CardData).J()) return Modified.GetItemText(CardData.l());
          return "";
        case 7 :
          // With no full name set, it is built from first and last name, such as "Ann" and "Lee"
          // giving "Ann Lee", and stored back on the billing data.
          if (x(BillingAddressData.GetFullName()) == 0) {
            ScratchBuffer.w(BillingAddressData.GetFirstName());
            if ((ScratchBuffer.F() > 0) && (x(BillingAddressData.GetLastName()) > 0)) ScratchBuffer.E(" ");
            ScratchBuffer.E(BillingAddressData.GetLastName());
            BillingAddressData.SetFullName(ScratchBuffer.N());
          }
          return BillingAddressData.GetFullName();
        case 8 :
          if (b(Pending.GetItemText(8), "NULL") == 0) return "";
          // An explicit card type from 1 to 10 is used directly. Otherwise the type is worked out
          // from the card data.
          if ((CardData.i() > 0) && (CardData.i() < 11)) return Input.GetItemText(CardData.i());
          CardTypeID = Encoder.d(CardData);
          if (CardTypeID >= Input.GetCount()) return "";
          // An unsupported card type throws only for transaction types 0, 1 and 4. For other types
          // the field is simply left empty.
          if ((b(Input.GetItemText(CardTypeID), "NULL") == 0) && ((ab() == 0) || (ab() == 1) || (ab() == 4))) {
            throw new CodedException(511, "Invalid credit card type for this Gateway. Please see help file.");
          }
          if (b(Input.GetItemText(CardTypeID), "NULL") == 0) return "";
          return Input.GetItemText(CardTypeID);
        case 9 :
          if (CardData.lE()) return CardData.p();
          return "";
        case 10 :
          if (CardData.ll()) return CardData.p();
          return "";
        case 11 :
          return NQ();
        case 12 :
          return NI();
        case 13 :
          return BillingAddressData.GetId();
        case 14 :
          // When the gateway has no last-name field, the full name goes in the first-name field.
          if (b(Pending.GetItemText(15), "NULL") == 0) {
            ScratchBuffer.w(BillingAddressData.GetFirstName());
            if ((ScratchBuffer.F() > 0) && (x(BillingAddressData.GetLastName()) > 0)) ScratchBuffer.E(" ");
            ScratchBuffer.E(BillingAddressData.GetLastName());
            return ScratchBuffer.N();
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
          // Same rule for the ship-to name.
          if (b(Pending.GetItemText(26), "NULL") == 0) {
            ScratchBuffer.w(Config.GetFirstName());
            if ((ScratchBuffer.F() > 0) && (x(Config.GetLastName()) > 0)) ScratchBuffer.E(" ");
            ScratchBuffer.E(Config.GetLastName());
            return ScratchBuffer.N();
          }
          return Config.GetFirstName();
        case 26 :
          return Config.GetLastName();
        case 27 :
          return Config.GetAddress();
        case 28 :
          return Config.GetCity();
        case 29 :
          return Config.GetState();
        case 30 :
          return Config.GetZip();
        case 31 :
          return Config.GetCountry();
        case 32 :
          return Config.GetPhone();
        case 33 :
          return Config.GetEmail();
        case 34 :
          return Config.GetNotes();
        case 35 :
          if (b(Pending.GetItemText(35), "NULL") == 0) return "";
          return Delayed.GetItemText(ab());
        case 36 :
          return Q();
        case 37 :
          return GetCurrencyCode();
        case 38 :
          return G();
        case 39 :
          return W();
        case 40 :
          return s();
        case 41 :
          return OrderStatus.N();
        case 42 :
          return ResetState2();
        case 43 :
          if (b(Pending.GetItemText(43), "NULL") == 0) return "";
          return BuildLevel2Flag(allowPartialAuth);
        case 44 :
          if (b(Pending.GetItemText(44), "NULL") == 0) return "";
          if (Output.GetCount() == 0) return "";
          // Picks entry 1 when Teardown() is true, otherwise entry 0.
          return Output.GetItemText(Teardown() ? 1 : 0);
        case 45 :
          return NK();
        case 46 :
          return Nx();
        case 47 :
          return NG();
        default:
          throw new CodedException(508, "Error Indexing FieldVals.");
      }
    }
    private string GetLevel2FieldName(int DataID) {
      return Errors.GetItemText(DataID);
    }
    private string GetLevel2FieldValue(int FieldID) {
      string Result;
      if (FieldID < 0 || FieldID > Errors.GetCount()) {
        throw new CodedException(508, "Error Indexing Level2 FieldVals.");
      }
      if (b(GetLevel2FieldName(FieldID), "NULL") == 0) Result = ""; else switch (FieldID) {
        case 0 :
          Result = Level3Data.GetPoNumber();
          break;
        case 1 :
          Result = Level3Data.GetTaxAmount();
          break;
        case 2 :
          // Tax-exempt value 1 means true and 2 means false. Any other value sends nothing.
          if (Level3Data.GetTaxExempt() == 1) Result = BuildLevel2Flag(true);
          else if (Level3Data.GetTaxExempt() == 2) Result = BuildLevel2Flag(false);
          else Result = "";
          break;
        case 3 :
          Result = Level3Data.GetShipFromZip();
          break;
        case 4 :
          Result = Level3Data.GetShipToZip();
          break;
        case 5 :
          Result = Level3Data.GetDutyAmount();
          break;
        case 6 :
          Result = Level3Data.GetFreightAmount();
          break;
        default:
          throw new CodedException(508, "Error Indexing Level2 FieldVals.");
      }
      return Result;
    }
    private string GetLevel3FieldName(int DataID) {
      return History.GetItemText(DataID);
    }
    private string GetLevel3FieldValue(int ItemIndex, int FieldID) {
      string Result;
      if (ItemIndex < 0 || ItemIndex > lineItems.GetLineItemCount() || FieldID < 0 || FieldID > History.GetCount()) {
        throw new CodedException(508, "Error Indexing Level3 FieldVals.");
      }
      if (b(GetLevel3FieldName(FieldID), "NULL") == 0) Result = ""; else {
        ScratchBuffer.s();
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
          case 0 :
            ScratchBuffer.s();
            // Quantity is numeric, so it is turned into text here.
            ScratchBuffer.p(lineItems.GetQuantity(ItemIndex));
            Result = ScratchBuffer.N();
            break;
          case 10 :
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
    protected internal string GetResponseValue2(int FieldID) {
      switch (FieldID) {
        case 2 :
          return response.GetCardNumber();
        case 7 :
          return response.GetExpirationDate();
        case 5 :
          return response.GetCardholderName();
        case 0 :
          return response.GetCardCode();
        case 4 :
          return response.GetZipCode();
        case 9 :
          return response.GetTrack2();
        case 10 :
          return response.GetPin();
        case 6 :
          return response.GetCvv();
        case 8 :
          return response.GetBank();
        case 1 :
          return response.GetRoutingNumber();
        case 3 :
          return response.GetAccountNumber();
        case 11 :
          return NJ();
        default:
          throw new CodedException(508, "Error Indexing ResponseVals.");
      }
    }
    /// <summary>
    /// Stores one parsed reply field. CR, LF and double quotes are removed first so stored values
    /// are single-line and unquoted.
    /// </summary>
    protected internal override int OnFieldParsed(int FieldID, string Value) {
      int Result = 0;
      TextBuffer cleaned = new TextBuffer();
      cleaned.w(Value);
      cleaned.tp('\r'); // CR
      cleaned.tp('\n'); // LF
      cleaned.tp('"');
      Encoder.H(cleaned);
      switch (FieldID) {
        case 2 :
          response.SetCardNumber(cleaned.N());
          break;
        case 7 :
          response.SetExpirationDate(cleaned.N());
          break;
        case 5 :
          response.SetCardholderName(cleaned.N());
          break;
        case 0 :
          response.SetCardCode(cleaned.N());
          break;
        case 4 :
          response.SetZipCode(cleaned.N());
          break;
        case 9 :
          response.SetTrack2(cleaned.N());
          break;
        case 10 :
          response.SetPin(cleaned.N());
          break;
        case 6 :
          response.SetCvv(cleaned.N());
          break;
        case 8 :
          response.SetBank(cleaned.N());
          break;
        case 1 :
          response.SetRoutingNumber(cleaned.N());
          break;
        case 3 :
          response.SetAccountNumber(cleaned.N());
          break;
        case 11 :
          CC(cleaned.N());
          break;
        default:
          throw new CodedException(508, "Error Indexing ResponseVals.");
      }
      return Result;
    }
    /// <summary>
    /// Adds all mapped request fields, then optional response keys. Names marked "NULL" or "FILLER"
    /// are never sent. Unless useDefVal is true, empty values are skipped.
    /// </summary>
    private int AddRequestFields(bool useDefVal) {
      int Result = 0;
      int i;
      // All fields
      for (i = 0; i < Pending.GetCount(); i++) {
        // When the gateway defines an expiry format, month and year are sent formatted instead of
        // raw.
        if ((i == 2 || i == 3) && (b(Backlog.GetItemText(3), "NULL") != 0)) {
          if (b(GetFieldName(i), "NULL") == 0 || b(GetFieldName(i), "FILLER") == 0) continue;
          TextBuffer formatted = new TextBuffer();
          formatted.w(FormatExpirationDate(i));
          if (! useDefVal && formatted.F() <= 0) continue;
          u(GetFieldName(i), formatted.N());
        }
        else if ((useDefVal || x(GetFieldValue(i)) > 0) && b(GetFieldName(i), "NULL") != 0 && b(GetFieldName(i), "FILLER") != 0) {
          u(GetFieldName(i), GetFieldValue(i));
        }
      }
      // Optional stuff
      for (i = 0; i < ResponseKeys.GetCount(); i++) {
        if (useDefVal || x(GetResponseValue(i)) > 0) {
          u(GetResponseKey(i), GetResponseValue(i));
        }
      }
      return Result;
    }
    private int AddLevel2Fields(bool useDefVal) {
      int Result = 0;
      int i;
      if (x(F()) > 0 || useDefVal) {
        Level3Data.ReadXml(F());
        for (i = 0; i < Errors.GetCount(); i++) {
          // Level 2 field 4 can share its parameter name with request field 31. It is then sent
          // only when field 31 is empty, so the name is not added twice.
          if (i == 4 && (b(GetLevel2FieldName(4), GetFieldName(31)) == 0)) {
            if ((x(GetFieldValue(31)) == 0) && ((useDefVal || x(GetLevel2FieldValue(4)) > 0) && (b(GetLevel2FieldName(4), "NULL") != 0) && b(GetFieldName(4), "FILLER") != 0)) {
              u(GetLevel2FieldName(4), GetLevel2FieldValue(4));
            }
          }
          else if ((useDefVal || x(GetLevel2FieldValue(i)) > 0) && (b(GetLevel2FieldName(i), "NULL") != 0) && b(GetLevel2FieldName(i), "FILLER") != 0) {
            u(GetLevel2FieldName(i), GetLevel2FieldValue(i));
          }
        }
        // Extra name/value pairs from the level 2 data are always added as given.
        for (i = 0; i < Level3Data.GetSpecialCount(); i++) {
          u(Level3Data.GetSpecialName(i), Level3Data.GetSpecialValue(i));
        }
      }
      return Result;
    }
    /// <summary>
    /// Builds "name=value" strings from the form parts and sorts them with an insertion sort. Equal
    /// entries keep their original order.
    /// </summary>
    private int SortNameValues(ValueList t_Info) {
      int Result = 0;
      TextBuffer entry = new TextBuffer();
      int i = 0;
      while (i < M()) {
        FormDataPart part = b(i);
        entry.w(part.GetDispositionName());
        entry.Y();
        t_Info.AddString(entry.N());
        t_Info.AppendToLast("=");
        t_Info.AppendToLast(part.GetContentId());
        i++;
      }
      entry.s();
      int n = 1;
      while (n < t_Info.GetCount()) {
        entry.w(t_Info.GetItemText(n));
        i = n - 1;
        while (i >= 0 && E(t_Info.GetItemText(i), entry.N()) > 0) {
          t_Info.SetItem(i + 1, t_Info.GetItemText(i));
          i--;
        }
        t_Info.SetItem(i + 1, entry.N());
        n++;
      }
      return Result;
    }
    /// <summary>
    /// The reply is stored before the exception is rethrown, so a failed call still leaves the raw
    /// reply readable.
    /// </summary>
    private int ExecuteRequest() {
      int ret = 0;
      try {
        if (RawRequest.F() > 0) {
          xU(RawRequest.M());
        }
        xS(GetMerchantId());
        xP(2);
      }
      catch (CodedException ex) {
        response.SetData(GetEncodedResponse());
        throw ex;
      }
      response.SetData(GetEncodedResponse());
      return ret;
    }
    /// <summary>
    /// Uses the raw request when one is set; otherwise sends the built fields.
    /// </summary>
    private int ExecuteOrSend() {
      int ret = 0;
      try {
        if (RawRequest.F() > 0) {
          ExecuteRequest();
        }
        else {
          xS(GetMerchantId());
          b();
        }
      }
      catch (CodedException ex) {
        response.SetData(GetEncodedResponse());
        throw ex;
      }
      response.SetData(GetEncodedResponse());
      return ret;
    }
    private int AddNameValue(string Method) {
      int Result = 0;
      ParseFields(Queue, Method);
      SetApprovedFlag();
      return Result;
    }
    private int AddCharField(string Method, char delimiter, bool ShouldUrlEncode) {
      int Result = 0;
      SplitFields(Queue, Method, delimiter, ShouldUrlEncode);
      SetApprovedFlag();
      return Result;
    }
    private int AddPathSegment(string Action) {
      int Result = 0;
      ParseXmlFields(Queue, Action, "/");
      SetApprovedFlag();
      return Result;
    }
    private int AddJsonPath(string Action) {
      int Result = 0;
      ParseJsonFields(Queue, Action, "/json/");
      SetApprovedFlag();
      return Result;
    }
    /// <summary>
    /// A reply counts as approved only when its code is in the gateway's approved-code list.
    /// </summary>
    private int SetApprovedFlag() {
      if (Retries.IndexOfItem(response.GetCardCode()) >= 0) response.SetSwiped(true); else response.SetSwiped(false);
      return 0;
    }
    private int ValidateAmount() {
      int Result = 0;
      ValidateTransactionType(ab());
      // "True" means the amount must contain a decimal point, such as "10.00". "False" means whole
      // pennies with no point, such as "1000". Gateway 6 in inquiry mode is exempt from the first
      // rule.
      if (b(Backlog.GetItemText(0), "True") == 0 && transactionAmount.F() > 0) {
        if (GetGatewayNumber() == 6 && inquiryMode) {
        }
        else if (transactionAmount.z(".") == -1) {
          throw new CodedException(511, "TransactionAmount must be specified with a decimal point.");
        }
      }
      else if (b(Backlog.GetItemText(0), "False") == 0 && transactionAmount.F() > 0) {
        if (transactionAmount.z(".") != -1) {
          throw new CodedException(511, "TransactionAmount must be formatted as the number of pennies with no decimal point.");
        }
      }
      return Result;
    }
    /// <summary>
    /// Saves the value from G() and the merchant ID before the gateway builder runs, and restores
    /// them on both the success and the exception path. Without this, per-call changes would carry
    /// into the next transaction.
    /// </summary>
    private int RunTransaction() {
      int Result = 0;
      TextBuffer savedValue = new TextBuffer();
      savedValue.w(G());
      // When fields 42 and 38 map to the same gateway parameter name, the exponent is cleared so
      // that parameter is not sent twice.
      if (x(ResetState2()) > 0 && GetGatewayNumber() > 0) {
        if (b(Pending.GetItemText(42), Pending.GetItemText(38)) == 0) {
          SetCurrencyExponent("");
        }
      }
      // Gateway 0 means no gateway was chosen, so nothing can be built.
      if (GatewayNumber == 0) throw new CodedException(510, "Must specify gateway");
      // Runs before any request state is reset, so an invalid type or badly formatted amount fails
      // without touching the previous response.
      ValidateAmount();
      LoadParameters(ParameterList);
      TextBuffer requestText = new TextBuffer();
      TextBuffer savedMerchantId = new TextBuffer();
      // Clears the previous reply and all request collections so fields from an earlier
      // transaction cannot leak into this one.
      response.Reset(); QueryKeys.Clear(); QueryValues.Clear(); FormKeys.Clear(); XmlParser.Restart(); JsonParser.Restart(); s(0);
      requestText.w(nz());
      d(2);
      RI(Nl());
      A(0);
      Rn(requestText.N());
      savedMerchantId.w(GetMerchantId());
      try {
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
            Jv();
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
            KI();
            break;
          case 79 :
            KQ();
            break;
          case 99 :
            KW();
            break;
          case 39 :
            KG();
            break;
          case 73 :
            KP();
            break;
          case 62 :
            Kl();
            break;
          case 66 :
            BuildOrderFormXml();
            break;
          case 14 :
            KH();
            break;
          case 3 :
            Kx();
            break;
          case 17 :
            KO();
            break;
          case 4 :
            KC();
            break;
          case 65 :
            Kr();
            break;
          case 24 :
            BuildOrderXml2();
            break;
          case 63 :
            KD();
            break;
          case 15 :
            BuildCreditCardRequest();
            break;
          case 56 :
            KU();
            break;
          case 31 :
            BuildInterfaceDriverRequest();
            break;
          case 76 :
            Kb();
            break;
          case 25 :
            Kt();
            break;
          case 52 :
            Kt();
            break;
          case 95 :
            KZ();
            break;
          case 10 :
            PrepareHashedRequest();
            break;
          case 49 :
            Jv();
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
            KC();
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
        base.SetMerchantId(savedMerchantId.N());
        SetCurrencyExponent(savedValue.N());
        // The card or transaction value passed to a Submit method applies to one call only. It is
        // cleared here and again after success.
        l("");
        // A force sale's AuthCode is also cleared per call, so a later transaction does not send
        // it again.
        if (ab() == 6) b("");
        throw ex;
      }
      // Same restore as the exception path; both paths must stay in step.
      base.SetMerchantId(savedMerchantId.N());
      SetCurrencyExponent(savedValue.N());
      l("");
      if (ab() == 6) b("");
      return Result;
    }
    protected internal int BuildLevel3Request() {
      int Result = 0;
      TextBuffer fieldName;
      int i;
      int n;
      // Type 3 is sent as "C" and every other type as "D".
      if (ab() == 3) {
        u("DbCr", "C");
      }
      else {
        u("DbCr", "D");
      }
      AddRequestFields(false);
      AddLevel2Fields(false);
      if (itemsBuffer.F() > 0) {
        fieldName = new TextBuffer();
        
        lineItems.LoadLevel3Xml(itemsBuffer.N());
        // Level 3 item field names get a 1-based item number, so "Name" for the first item becomes
        // "Name1".
        fieldName.p(lineItems.GetLineItemCount());
        u("NumberOfItems", fieldName.N());
        i = 0;
        while (i < lineItems.GetLineItemCount()) {
          n = 0;
          while (n < History.GetCount()) {
            if (x(GetLevel3FieldValue(i, n)) > 0) {
              fieldName.w(GetLevel3FieldName(n));
              fieldName.p(i + 1);
              u(fieldName.N(), GetLevel3FieldValue(i, n));
            }
            n++;
          }
          i++;
        }
      }
      else {
        // The item count is always sent, even when there are no items.
        u("NumberOfItems", "0");
      }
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
      // Types 3 and 5 send no card, billing or shipping data, so those are cleared first.
      if (ab() == 3 || ab() == 5) {
        CardData.J();
        BillingAddressData.ClearFields();
        Config.Reset();
      }
      savedValue = new TextBuffer();
      // Field 9 is sent hashed under its own name. The raw value is cleared so AddRequestFields
      // cannot also send it in plain text, then restored after the fields are built.
      if (x(CardData.p()) > 0) {
        savedValue.w(CardData.p());
        hash = new HashBuilder();
        hash.w(CardData.p());
        hash.T();
        u(GetFieldName(9), hash.N());
        CardData.p("");
      }
      AddRequestFields(false);
      AddLevel2Fields(false);
      if (itemsBuffer.F() > 0) {
        fieldName = new TextBuffer();
        
        lineItems.LoadLevel3Xml(itemsBuffer.N());
        i = 0;
        while (i < lineItems.GetLineItemCount()) {
          n = 0;
          while (n < History.GetCount()) {
            if (x(GetLevel3FieldValue(i, n)) > 0) {
              fieldName.w(GetLevel3FieldName(n));
              fieldName.p(i + 1);
              u(fieldName.N(), GetLevel3FieldValue(i, n));
            }
            n++;
          }
          i++;
        }
        j = 0;
        while (j < lineItems.GetSpecialFieldCount()) {
          u(lineItems.GetSpecialFieldName(j), lineItems.GetSpecialFieldValue(j));
          j++;
        }
      }
      CardData.p(savedValue.N());
      ExecuteOrSend();
      AddNameValue(response.GetData());
      response.WriteFields();
      return Result;
    }
  }

#pragma warning restore 1591, 1573
}
