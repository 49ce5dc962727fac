/*
 * Builds the name/value fields of a recurring-billing request from card, bank account, customer,
 * shipping and payment-schedule data. It hands the request to a gateway-specific builder and maps
 * the reply back into the response, subscription-detail and customer objects. The public
 * subscription methods set a transaction kind and call ExecuteTransaction, which validates
 * amounts, resets the shared request and response state, dispatches on the gateway number, then
 * restores the URL and transaction id it saved. GetFieldValue and GetResponseFieldValue turn
 * numeric field ids into text, and MapRequestFields walks the RequestFields table to add form
 * fields. Per-gateway tables such as RequestFields, DateFormats and FrequencyNames mark
 * unsupported entries with the text "NULL", and most branches then send nothing. Many helpers
 * build their result in the shared ScratchBuffer, so its text must be taken before another helper
 * runs.
 */
using System;
namespace PaymentGateway {
	internal sealed partial class GatewayClient: GatewayFieldMap {
		/// <summary>
		/// Sends transaction kind 0; the return value is always 0, so the outcome must be read from
		/// the response object after the call.
		/// </summary>
		public int CreateSubscription() {
			int result = 0;
			this.SetTransactionKind(0);
			this.ExecuteTransaction();
			return result;
		}
		/// <summary>
		/// Sends kind 3 for the given subscription id; kind 3 is also the kind for which reply
		/// parsing fills subscription-detail fields and ExecuteTransaction clears most customer
		/// fields first.
		/// </summary>
		public int GetSubscriptionStatus(String value) {
			int result = 0;
			this.SetTransactionKind(3);
			this.SetSubscriptionId(value);
			this.ExecuteTransaction();
			return result;
		}
		/// <summary>
		/// Sends kind 1 for the given subscription id; like the other entry points it always
		/// returns 0.
		/// </summary>
		public int UpdateSubscription(String value) {
			int result = 0;
			this.SetTransactionKind(1);
			this.SetSubscriptionId(value);
			this.ExecuteTransaction();
			return result;
		}
		/// <summary>
		/// An ActionNames entry of "NULL" at the kind's index marks an action this gateway does not
		/// support, and it is rejected with code 593.
		/// </summary>
		protected internal void ValidateTransactionType(int type) {
	TextBuffer message = new TextBuffer();
	message.Set("Invalid transaction type for this gateway.");
	if (CompareText(this.ActionNames.GetItemText(type), "NULL")== 0) throw new CodedException(593, message.GetText());
			}
		/// <summary>
		/// Returns false when bank account data is present or a keyed card is used without the
		/// card-present flag, and true in every other case.
		/// </summary>
		private bool IsNothingToSend() {
			if (!(this.HasCardOrBillingData() || (this.card.IsKeyed() && !this.cardPresent))) return true;
			else return false;
			}
		/// <summary>
		/// The negations work out to: true only when card number and magnetic stripe are both empty
		/// and the bank account number is non-empty. Bank fields 13 to 18 in GetFieldValue are
		/// filled only in that case, and ExecuteTransaction clears the card data when it holds.
		/// </summary>
		private bool HasCardOrBillingData() {
			if (!(!(LengthOf(this.card.GetNumber())== 0 && LengthOf(this.card.GetMagneticStripe())== 0) || LengthOf(this.bankAccount.GetAccountNumber())<= 0)) return true;
			else return false;
			}
		/// <summary>
		/// Month 1 gives "January" and 12 gives "December"; 0 and any value outside 1 to 12 give an
		/// empty string.
		/// </summary>
		private string GetMonthName(int month) {
			switch (month) {
				case 0: return "";
				case 1: return "January";
				case 2: return "February";
				case 3: return "March";
				case 4: return "April";
				case 5: return "May";
				case 6: return "June";
				case 7: return "July";
				case 8: return "August";
				case 9: return "September";
				case 10: return "October";
				case 11: return "November";
				case 12: return "December";
				default: return "";
				}
			}
		/// <summary>
		/// DateFormats entry 2 holds the gateway's pair of boolean words separated by a slash,
		/// defaulting to "True/False" when the entry is "NULL". True returns the part before the
		/// first slash and false the part after it, so "Y/N" gives "Y" or "N". A pair without a
		/// slash raises code 508.
		/// </summary>
		private string FormatBooleanField(bool value) {
			TextBuffer values = new TextBuffer();
			int separator;
			bool flag= !(CompareText(this.DateFormats.GetItemText(2),"NULL")== 0);
			if (!flag) {
				values.Set("True/False");
				}
			else {
				values.Set(this.DateFormats.GetItemText(2));
				}
			separator = values.IndexOf("/");
			flag = separator >= 0;
			if (!flag) {
				throw new CodedException(508, "Invalid True/False values specified for Level2 data.");
				}
			flag = !value;
			if (!flag) {
				values.Slice(0, separator);
				}
			else {
				values.RemoveStart(separator + 1);
				}
			return values.GetText();
			}
	/// <summary>
	/// Builds expiration text from the pattern in DateFormats entry 3, upper-cased so "mm/yy" and
	/// "MM/YY" behave alike, and returns what was built in result.
	/// </summary>
	private string FormatExpirationDate(int fieldId) {
		TextBuffer result;
	TextBuffer format;
	int index;
	// Only the month field (2) and the year field (3) can be formatted; any other id raises 508.
	bool flag = fieldId == 2 || fieldId == 3;
	if (!flag) {
		throw new CodedException(508, "Invalid FieldID specified for formatting the Expiration Date.");
		}
		result = new TextBuffer();
	format = new TextBuffer();
	format.Set(this.DateFormats.GetItemText(3));
	format.MakeUpper();
	// When the pattern has no 'M', field 2 gets the plain zero-padded month, and the emptied
	// pattern skips the loop below.
	flag = fieldId != 2 || !(format.IndexOf("M")< 0);
	if (!flag) {
		result.Set(this.GetFieldValue(2));
		format.Clear();
		}
	else {
		// For field 3, leading characters are stripped until no 'M' remains, so "MMYY" becomes
		// "YY" and the loop emits only the year.
		flag = fieldId != 3 || format.IndexOf("M")< 0;
		if (!flag) {
			while (format.IndexOf('M')>= 0) {
				format.RemoveStart(1);
				}
			}
		}
	// Walks the pattern: "MM" emits the month, "MMM" the month name, "YY" the year, "YYYY" the
	// literal "20" followed by the year field, and any other character is copied as a separator.
	for (index = 0; index < format.GetLength(); index++) {
		flag = !(format.CharAt(index)== 'M');
		if (!flag) {
			index++;
			// A lone 'M' that is not part of "MM" is tolerated only when formatting field 3.
			flag = format.CharAt(index)== 'M' || !(fieldId == 2);
			if (!flag) {
				throw new CodedException(508, "Invalid Expiration Date Format specified.");
				}
			flag = !(format.CharAt(index + 1)== 'M');
			if (!flag) result.Append(this.GetMonthName(this.ParseNumber(this.GetFieldValue(2)))); else result.Append(this.GetFieldValue(2));
			// When the gateway has its own year field (RequestFields entry 3 not "NULL"),
			// formatting stops after the month, so field 2 carries the month alone. Otherwise the
			// year follows: month 5, year 27 and pattern "MMYY" give "0527".
			flag = CompareText(this.RequestFields.GetItemText(3), "NULL")== 0;
			if (!flag) index = format.GetLength();
			}
		else {
			flag = !(format.CharAt(index)== 'Y');
			if (!flag) {
				index++;
				flag = format.CharAt(index)== 'Y';
				if (!flag) {
					throw new CodedException(508, "Invalid Expiration Date Format specified.");
					}
				// Checking the length first keeps CharAt inside the pattern when "YY" ends it.
				flag = index + 1 >= format.GetLength() || !(format.CharAt(index + 1)== 'Y');
				if (!flag) {
					// Moves to the fourth 'Y'; with year 27, "YYYY" yields "2027".
					index += 2;
					flag = index <= format.GetLength() && format.CharAt(index)== 'Y';
					if (!flag) {
						throw new CodedException(508, "Invalid Expiration Date Format specified.");
						}
					result.Append("20");
					// An empty year field makes the whole result empty instead of a bare "20".
					flag = !(this.LengthOf(this.GetFieldValue(3))== 0);
					if (!flag) return "";
					}
				result.Append(this.GetFieldValue(3));
				}
			else {
				result.Append(format.CharAt(index));
				}
			}
		}
	return result.GetText();
			}
	/// <summary>
	/// Converts a caller date from the GetDateFormat pattern into the gateway pattern held in
	/// DateFormats entry 6. With no gateway pattern ("NULL") or an empty date, the text passes
	/// through unchanged. Any parse or format failure becomes code 676, and the result is read from
	/// ScratchBuffer.
	/// </summary>
	private string ConvertDateForRequest(String date) {
		if (!(CompareText(this.DateFormats.GetItemText(6), "NULL")!= 0 && !(LengthOf(date)== 0))) return date;
		else {
			try {
				this.ScratchBuffer.Clear();
				DateConverter converter = new DateConverter();
				converter.Parse(date, this.GetDateFormat());
				converter.Format(this.ScratchBuffer, this.DateFormats.GetItemText(6));
				}
			catch (Exception) {
				throw new CodedException(676, "The date specified could not be converted.  Please verify the format is correct based on the DateFormat configuration setting.");
				}
			return this.ScratchBuffer.GetText();
			}
		}
	/// <summary>
	/// Reverse of ConvertDateForRequest: it parses with the gateway pattern and formats with the
	/// caller's pattern, using the same pass-through rule and error code.
	/// </summary>
	private string ConvertDateFromResponse(String date) {
		if (!(CompareText(this.DateFormats.GetItemText(6), "NULL")!= 0 && !(LengthOf(date)== 0))) return date;
		else {
			try {
				this.ScratchBuffer.Clear();
				DateConverter converter = new DateConverter();
				converter.Parse(date, this.DateFormats.GetItemText(6));
				converter.Format(this.ScratchBuffer, this.GetDateFormat());
				}
			catch (Exception) {
				throw new CodedException(676, "The date in the response could not be converted.");
				}
			return this.ScratchBuffer.GetText();
			}
			}
		/// <summary>
		/// Returns the gateway's parameter name for a field id; MapRequestFields skips ids whose
		/// name is "NULL" or "FILLER".
		/// </summary>
		protected internal string GetFieldName(int fieldId) {
			return RequestFields.GetItemText(fieldId);
			}
		/// <summary>
		/// Every id from 0 to 65 has a case; any other id raises 508. Several branches compose
		/// their text in ScratchBuffer and return it, so a caller must keep the returned string
		/// before calling again.
		/// </summary>
		protected internal string GetFieldValue(int fieldId) {
			this.ScratchBuffer.Clear();
			Int32 cardTypeIndex;
			// Missing card, customer or shipping objects are replaced by empty ones, so every
			// branch below can read them without null checks.
			bool flag= !(card == null);
			if (!flag) card = new CardData("", -1, -1);
			flag = !(customer == null);
			if (!flag) customer = new CustomerAggregate();
			flag = !(shippingInfo == null);
			if (!flag) shippingInfo = new ShipToAddress();
			switch (fieldId) {
				case 0: return this.GetMerchantLogin();
				case 1: return this.GetMerchantPassword();
				case 2: 
					// The month is sent only for a keyed card that has a number and a set month.
					// It is zero-padded to two digits, so 5 gives "05" and 11 stays "11".
					flag = card.GetExpMonth()!= -1 && card.IsKeyed() && LengthOf(card.GetNumber())!= 0;
					if (!flag) return ""; else {
						this.ScratchBuffer.Clear();
						flag = card.GetExpMonth()>= 10;
						if (!flag) this.ScratchBuffer.Set("0");
						this.ScratchBuffer.Append(card.GetExpMonth());
						return this.ScratchBuffer.GetText();
						}
				case 3: 
					// The year follows the same rule: 7 gives "07" and 27 stays "27".
					flag = card.GetExpYear()!= -1 && card.IsKeyed() && LengthOf(card.GetNumber())!= 0;
					if (!flag) return ""; else {
						this.ScratchBuffer.Clear();
						flag = card.GetExpYear()>= 10;
						if (!flag) this.ScratchBuffer.Set("0");
						this.ScratchBuffer.Append(card.GetExpYear());
						return this.ScratchBuffer.GetText();
						};
				case 4: 
					flag = !card.IsKeyed();
					if (!flag) return card.GetNumber(); else return "";
				case 5: 
					flag = !card.IsKeyed();
					if (!flag) return card.GetCvvData(); else return "";
				case 6: 
					// The CVV presence code is looked up in CvvPresenceValues by the card's
					// presence value, but only when the table has entries and the gateway names
					// this field.
					flag = !(this.CvvPresenceValues.GetCount()== 0);
					if (!flag) return ""; else {
						flag = !(CompareText(RequestFields.GetItemText(fieldId), "NULL")== 0);
						if (!flag) return ""; else {
							flag = !card.IsKeyed();
							if (!flag) return CvvPresenceValues.GetItemText(card.GetCvvPresence()); else return "";
							}
						}
				case 7: 
					// When no full name is stored, first and last names are joined with one space,
					// and the space is added only when both are non-empty. "Ann" and "Lee" give
					// "Ann Lee", while "" and "Lee" give "Lee". The joined name is also written
					// back into the customer.
					flag = !(LengthOf(customer.GetFullName())== 0);
					if (!flag) {
						this.ScratchBuffer.Set(customer.GetFirstName());
						flag = this.ScratchBuffer.GetLength()<= 0 || !(LengthOf(customer.GetLastName())> 0);
						if (!flag) this.ScratchBuffer.Append(" ");
						this.ScratchBuffer.Append(customer.GetLastName());
						customer.SetFullName(this.ScratchBuffer.GetText());
						}
					return customer.GetFullName();
				case 8: 
					flag = !(CompareText(RequestFields.GetItemText(8), "NULL")== 0);
					if (!flag) return ""; else {
						// A card type from 1 to 10 indexes CardTypeCodes directly; otherwise the
						// type is detected from the card, and a detected index past the end of the
						// table sends nothing.
						flag = card.GetCardType()<= 0 || !(card.GetCardType()< 11);
						if (!flag) return CardTypeCodes.GetItemText(card.GetCardType()); else {
							cardTypeIndex = Encoder.DetectCardType(card);
							flag = cardTypeIndex < CardTypeCodes.GetCount();
							if (!flag) return ""; else {
								// A "NULL" code means the gateway does not take this card type.
								// For kinds 0 and 1 that raises 511; for other kinds the field is
								// left empty.
								flag = CompareText(CardTypeCodes.GetItemText(cardTypeIndex), "NULL")!= 0 || GetTransactionKind()!= 0 && !(GetTransactionKind()== 1);
								if (!flag) {
									throw new CodedException(511, "Invalid credit card type for this Gateway. Please see help file.");
									}
								flag = !(CompareText(CardTypeCodes.GetItemText(cardTypeIndex), "NULL")== 0);
								if (!flag) return ""; else return CardTypeCodes.GetItemText(cardTypeIndex);
								}
							}
						}
				case 9: 
					// Entry source 0 sends the magnetic stripe in this field, while sources 1 and
					// 6 send it as field 10 instead.
					flag = !(card.GetEntryDataSource()== 0);
					if (!flag) return card.GetMagneticStripe(); else return "";
				case 10: 
					flag = card.GetEntryDataSource()!= 1 && !(card.GetEntryDataSource()== 6);
					if (!flag) return card.GetMagneticStripe(); else return "";
				case 11: return "";
				case 12: return "";
				case 13: 
					flag = !HasCardOrBillingData();
					if (!flag) return bankAccount.GetRoutingNumber(); else return "";
				case 14: 
					flag = !HasCardOrBillingData();
					if (!flag) return bankAccount.GetAccountNumber(); else return "";
				case 15: 
					flag = !HasCardOrBillingData();
					if (!flag) {
						// The ownership code is taken from OwnershipTypes by the account class; an
						// empty table or a "NULL" entry sends nothing.
						flag = !(this.OwnershipTypes.GetCount()== 0);
						if (!flag) return ""; else {
							flag = !(CompareText(this.OwnershipTypes.GetItemText(bankAccount.GetAccountClass()), "NULL")== 0);
							if (!flag) return ""; else return OwnershipTypes.GetItemText(bankAccount.GetAccountClass());
							}
						}
					else return "";
				case 16: 
					flag = !HasCardOrBillingData();
					if (!flag) {
						// The account type code comes from AccountTypes by the account type, with
						// the same empty-table and "NULL" rules as field 15.
						flag = !(this.AccountTypes.GetCount()== 0);
						if (!flag) return ""; else {
							flag = !(CompareText(this.AccountTypes.GetItemText(bankAccount.GetAccountType()), "NULL")== 0);
							if (!flag) return ""; else return AccountTypes.GetItemText(bankAccount.GetAccountType());
							}
						}
					else return "";
				case 17: 
					flag = !HasCardOrBillingData();
					if (!flag) return bankAccount.GetBankName(); else return "";
				case 18: 
					flag = !HasCardOrBillingData();
					if (!flag) {
						// The holder name falls back first to the customer's full name, then to
						// first and last names joined as in field 7, and finally to an empty
						// string.
						flag = LengthOf(bankAccount.GetAccountHolderName())<= 0;
						if (!flag) return bankAccount.GetAccountHolderName(); else {
							flag = LengthOf(customer.GetFullName())<= 0 && LengthOf(customer.GetFirstName())<= 0 && !(LengthOf(customer.GetLastName())> 0);
							if (!flag) {
								flag = LengthOf(customer.GetFullName())<= 0;
								if (!flag) return customer.GetFullName(); else {
									this.ScratchBuffer.Clear();
									this.ScratchBuffer.Set(customer.GetFirstName());
									flag = this.ScratchBuffer.GetLength()<= 0 || !(LengthOf(customer.GetLastName())> 0);
									if (!flag) this.ScratchBuffer.Append(" ");
									this.ScratchBuffer.Append(customer.GetLastName());
									return this.ScratchBuffer.GetText();
									}
								}
							else return "";
							}
						}
					else return "";
				case 19: return this.GetLicenseNumber();
				case 20: return this.GetLicenseState();
				case 21: return this.GetLicenseDOB();
				case 22: return this.GetTaxId();
				case 23: return this.GetCompanyName();
				case 24: return customer.GetId();
				case 25: 
					// When the gateway has no last-name field (entry 26 is "NULL"), first and last
					// names are combined into this field so the surname is still sent.
					flag = !(CompareText(RequestFields.GetItemText(26), "NULL")== 0);
					if (!flag) {
						this.ScratchBuffer.Set(customer.GetFirstName());
						flag = this.ScratchBuffer.GetLength()<= 0 || !(LengthOf(customer.GetLastName())> 0);
						if (!flag) this.ScratchBuffer.Append(" ");
						this.ScratchBuffer.Append(customer.GetLastName());
						return this.ScratchBuffer.GetText();
						}
					else return customer.GetFirstName();
				case 26: return customer.GetLastName();
				case 27: return customer.GetAddress();
				case 28: return customer.GetAddress2();
				case 29: return customer.GetCity();
				case 30: return customer.GetState();
				case 31: return customer.GetZip();
				case 32: return customer.GetCountry();
				case 33: return customer.GetEmail();
				case 34: return customer.GetPhone();
				case 35: return customer.GetFax();
				case 36: 
					// The shipping name follows the same combining rule, keyed on whether entry 37
					// is "NULL".
					flag = !(CompareText(RequestFields.GetItemText(37), "NULL")== 0);
					if (!flag) {
						this.ScratchBuffer.Set(shippingInfo.GetFirstName());
						flag = this.ScratchBuffer.GetLength()<= 0 || !(LengthOf(shippingInfo.GetLastName())> 0);
						if (!flag) this.ScratchBuffer.Append(" ");
						this.ScratchBuffer.Append(shippingInfo.GetLastName());
						return this.ScratchBuffer.GetText();
						}
					else return shippingInfo.GetFirstName();
				case 37: return shippingInfo.GetLastName();
				case 38: return shippingInfo.GetAddress();
				case 39: return shippingInfo.GetAddress2();
				case 40: return shippingInfo.GetCity();
				case 41: return shippingInfo.GetState();
				case 42: return shippingInfo.GetZip();
				case 43: return shippingInfo.GetCountry();
				case 44: return shippingInfo.GetEmail();
				case 45: return shippingInfo.GetPhone();
				case 51: return this.ConvertDateForRequest(paymentSchedule.GetEndDate());
				case 47: 
					// Units are normalised: "D", "Day" or "Days" pick FrequencyUnits entry 0, the
					// week forms entry 1, months entry 2 and years entry 3, and any other text
					// passes through. An empty table sends the raw unit, and a result of "NULL"
					// raises 593.
					flag = !(FrequencyUnits.GetCount()== 0);
					if (!flag) return paymentSchedule.GetFrequencyUnit(); else {
						flag = CompareText(paymentSchedule.GetFrequencyUnit(), "D")!= 0 && CompareText(paymentSchedule.GetFrequencyUnit(), "Day")!= 0 && CompareText(paymentSchedule.GetFrequencyUnit(), "Days")!= 0;
						if (!flag) ScratchBuffer.Set(FrequencyUnits.GetItemText(0)); else {
							flag = CompareText(paymentSchedule.GetFrequencyUnit(), "W")!= 0 && CompareText(paymentSchedule.GetFrequencyUnit(), "Week")!= 0 && CompareText(paymentSchedule.GetFrequencyUnit(), "Weeks")!= 0;
							if (!flag) ScratchBuffer.Set(FrequencyUnits.GetItemText(1)); else {
								flag = CompareText(paymentSchedule.GetFrequencyUnit(), "M")!= 0 && CompareText(paymentSchedule.GetFrequencyUnit(), "Month")!= 0 && CompareText(paymentSchedule.GetFrequencyUnit(), "Months")!= 0;
								if (!flag) ScratchBuffer.Set(FrequencyUnits.GetItemText(2)); else {
									flag = CompareText(paymentSchedule.GetFrequencyUnit(), "Y")!= 0 && CompareText(paymentSchedule.GetFrequencyUnit(), "Year")!= 0 && CompareText(paymentSchedule.GetFrequencyUnit(), "Years")!= 0;
									if (!flag) ScratchBuffer.Set(FrequencyUnits.GetItemText(3)); else ScratchBuffer.Set(paymentSchedule.GetFrequencyUnit());
									}
								}
							}
						flag = !ScratchBuffer.EqualsText("NULL");
						if (!flag) {
							throw new CodedException(593, "Invalid PaymentSchedule FrequencyUnit value specified.");
							}
						return ScratchBuffer.GetText();
						}
				case 48: 
					// Each of the eleven frequency words, from "None" to "Annually", picks the
					// FrequencyNames entry at the same position, 0 to 10, and other text passes
					// through. An empty table sends the raw frequency, and a result of "NULL"
					// raises 593.
					flag = !(FrequencyNames.GetCount()== 0);
					if (!flag) return paymentSchedule.GetFrequency(); else {
						flag = !(CompareText(paymentSchedule.GetFrequency(), "None")== 0);
						if (!flag) ScratchBuffer.Set(FrequencyNames.GetItemText(0)); else {
							flag = !(CompareText(paymentSchedule.GetFrequency(), "Daily")== 0);
							if (!flag) ScratchBuffer.Set(FrequencyNames.GetItemText(1)); else {
								flag = !(CompareText(paymentSchedule.GetFrequency(), "Weekly")== 0);
								if (!flag) ScratchBuffer.Set(FrequencyNames.GetItemText(2)); else {
									flag = !(CompareText(paymentSchedule.GetFrequency(), "BiWeekly")== 0);
									if (!flag) ScratchBuffer.Set(FrequencyNames.GetItemText(3)); else {
										flag = !(CompareText(paymentSchedule.GetFrequency(), "FourWeeks")== 0);
										if (!flag) ScratchBuffer.Set(FrequencyNames.GetItemText(4)); else {
											flag = !(CompareText(paymentSchedule.GetFrequency(), "SemiMonthly")== 0);
											if (!flag) ScratchBuffer.Set(FrequencyNames.GetItemText(5)); else {
												flag = !(CompareText(paymentSchedule.GetFrequency(), "Monthly")== 0);
												if (!flag) ScratchBuffer.Set(FrequencyNames.GetItemText(6)); else {
													flag = !(CompareText(paymentSchedule.GetFrequency(), "BiMonthly")== 0);
													if (!flag) ScratchBuffer.Set(FrequencyNames.GetItemText(7)); else {
														flag = !(CompareText(paymentSchedule.GetFrequency(), "Quarterly")== 0);
														if (!flag) ScratchBuffer.Set(FrequencyNames.GetItemText(8)); else {
															flag = !(CompareText(paymentSchedule.GetFrequency(), "SemiAnnually")== 0);
															if (!flag) ScratchBuffer.Set(FrequencyNames.GetItemText(9)); else {
																flag = !(CompareText(paymentSchedule.GetFrequency(), "Annually")== 0);
																if (!flag) ScratchBuffer.Set(FrequencyNames.GetItemText(10));
																	else ScratchBuffer.Set(paymentSchedule.GetFrequency());
																}
															}
														}
													}
												}
											}
										}
									}
								}
							}
						flag = !ScratchBuffer.EqualsText("NULL");
						if (!flag) {
							throw new CodedException(593, "Invalid PaymentSchedule Frequency value specified.");
							}
						return ScratchBuffer.GetText();
						}
				case 46: return paymentSchedule.GetRecurAmount();
				case 50: return this.ConvertDateForRequest(paymentSchedule.GetStartDate());
				case 49: 
					// Zero total payments sends nothing; any other count is rendered as decimal
					// text.
					flag = !(paymentSchedule.GetTotalPayments()== 0);
					if (!flag) return ""; else {
						this.ScratchBuffer.Clear();
						this.ScratchBuffer.Append(paymentSchedule.GetTotalPayments());
						return this.ScratchBuffer.GetText();
						}
				case 52: return paymentSchedule.GetInitialAmount();
				case 53: 
					// Trial payments use the same rule, so zero means no trial count is sent.
					flag = !(paymentSchedule.GetTrialPayments()== 0);
					if (!flag) return ""; else {
						this.ScratchBuffer.Clear();
						this.ScratchBuffer.Append(paymentSchedule.GetTrialPayments());
						return this.ScratchBuffer.GetText();
						}
				case 54: 
					// The action name is taken from ActionNames at the current transaction kind,
					// the same table ValidateTransactionType checks.
					flag = !(CompareText(RequestFields.GetItemText(54), "NULL")== 0);
					if (!flag) return ""; else return ActionNames.GetItemText(this.GetTransactionKind());
				case 55: return this.GetCurrencyCode();
				case 56: return this.GetTransactionId();
				case 57: return this.GetSubscriptionName();
				case 58: return this.GetSubscriptionDesc();
				case 59: return this.GetInvoiceNumber();
				case 60: return this.GetSubscriptionId();
				// This field always sends the false word of the pair from DateFormats entry 2.
				case 61: return this.FormatBooleanField(false);
				case 62: 
					flag = !(CompareText(RequestFields.GetItemText(62), "NULL")== 0);
					if (!flag) return ""; else {
						flag = !(TestModeValues.GetCount()== 0);
						// Entry 1 of TestModeValues is sent in test mode and entry 0 otherwise.
						if (!flag) return ""; else return TestModeValues.GetItemText(GetTestMode() ? 1 : 0);
						}
				case 63: 
					flag = !(EntryClasses.GetCount()== 0);
					if (!flag) return ""; else {
						// The entry class code is indexed by the eCheck payment type; an empty
						// table or a "NULL" entry sends nothing.
						flag = !(CompareText(EntryClasses.GetItemText(GetECheckPaymentType()), "NULL")== 0);
						if (!flag) return ""; else return EntryClasses.GetItemText(GetECheckPaymentType());
						}
				case 64: return GetCustomerUsername();
				case 65: return GetCustomerPassword();
				default: throw new CodedException(508, "Error Indexing FieldVals.");
				}
			
			}
		/// <summary>
		/// Reads back parsed reply values: ids 0 to 12 come from the response and 20 to 27 from the
		/// subscription details. Ids 7 and 11 always give an empty string, and any other id raises
		/// 508.
		/// </summary>
		protected internal string GetResponseFieldValue(int fieldId) {
			switch (fieldId) {
				case 2: return response.GetApprovalCode();
				case 7: return "";
				case 5: return response.GetAvsResult();
				case 0: return response.GetCode();
				case 4: return response.GetCvvResult();
				case 9: return response.GetErrorCode();
				case 10: return response.GetErrorText();
				case 6: return response.GetInvoiceNumber();
				case 8: return response.GetProcessorCode();
				case 1: return response.GetText();
				case 3: return response.GetTransactionId();
				case 12: return response.GetSubscriptionId();
				case 11: return "";

				case 27: return subscriptionDetails.GetLanguage();
				case 23: return subscriptionDetails.GetLocale();
				case 24: return subscriptionDetails.GetRegion();
				case 22: return subscriptionDetails.GetToken();
				case 26: return subscriptionDetails.GetSession();
				case 20: return subscriptionDetails.GetHeader();
				case 21: return subscriptionDetails.GetFooter();
				case 25: 
					ScratchBuffer.Clear();
					ScratchBuffer.Append(subscriptionDetails.GetMask());
					return ScratchBuffer.GetText();
				default: throw new CodedException(508, "Error Indexing ResponseVals.");
				}
			}
		/// <summary>
		/// Stores one parsed reply value after removing carriage returns, line feeds and double
		/// quotes and decoding entities, so "\"OK\"\r\n" is stored as OK. Ids 0 to 12 go to the
		/// response, 20 to 34 to the subscription details and 35 to 47 to the customer. Ids 7 and
		/// 11 are ignored, other ids raise 508, and the method always returns 0.
		/// </summary>
		protected internal override int OnFieldParsed(int fieldId, String value) {
			int result = 0;
			TextBuffer text = new TextBuffer();
			text.Set(value);
			text.RemoveChar('\r');
			text.RemoveChar('\n');
			text.RemoveChar('"');
			
			Encoder.DecodeEntities(text);
			switch (fieldId) {
				case 2: response.SetApprovalCode(text.GetText());
					break;
				case 7: break;
				case 5: response.SetAvsResult(text.GetText());
					break;
				case 0: response.SetCode(text.GetText());
					break;
				case 4: response.SetCvvResult(text.GetText());
					break;
				case 9: response.SetErrorCode(text.GetText());
					break;
				case 10: response.SetErrorText(text.GetText());
					break;
				case 6: response.SetInvoiceNumber(text.GetText());
					break;
				case 8: response.SetProcessorCode(text.GetText());
					break;
				case 1: response.SetText(text.GetText());
					break;
				case 3: response.SetTransactionId(text.GetText());
					break;
				case 12: response.SetSubscriptionId(text.GetText());
					break;
				case 11: break;
				case 29: subscriptionDetails.SetMode(text.GetText());
					break;
				case 30: subscriptionDetails.SetStatus(text.GetText());
					break;
				case 28: subscriptionDetails.SetCurrency(text.GetText());
					break;
				case 27: subscriptionDetails.SetLanguage(ConvertDateFromResponse(text.GetText()));
					break;
				case 23: 
					{
						// Reverses request field 47: a value equal to FrequencyUnits entry 0 to 3
						// is stored as "Days", "Weeks", "Months" or "Years". An unmatched value,
						// or an empty table, keeps the received text.
						bool flag = !(FrequencyUnits.GetCount() == 0);
						if (!flag) subscriptionDetails.SetLocale(text.GetText()); else {
							flag = !(CompareText(FrequencyUnits.GetItemText(0), text.GetText()) == 0);
							if (!flag) subscriptionDetails.SetLocale("Days"); else {
								flag = !(CompareText(FrequencyUnits.GetItemText(1), text.GetText()) == 0);
								if (!flag) subscriptionDetails.SetLocale("Weeks"); else {
									flag = !(CompareText(FrequencyUnits.GetItemText(2), text.GetText()) == 0);
									if (!flag) subscriptionDetails.SetLocale("Months"); else {
										flag = !(CompareText(FrequencyUnits.GetItemText(3), text.GetText()) == 0);
										if (!flag) subscriptionDetails.SetLocale("Years"); else subscriptionDetails.SetLocale(text.GetText());
										}
									}
								}
							}
						}
					break;
				case 24: 
					{
						// Reverses request field 48: a match against FrequencyNames entry 0 to 10
						// is stored as the word at that position, "None" through "Annually", and
						// anything else is kept as received.
						bool flag = !(FrequencyNames.GetCount() == 0);
						if (!flag) subscriptionDetails.SetRegion(text.GetText()); else {
							flag = !(CompareText(FrequencyNames.GetItemText(0), text.GetText()) == 0);
							if (!flag) subscriptionDetails.SetRegion("None"); else {
								flag = !(CompareText(FrequencyNames.GetItemText(1), text.GetText()) == 0);
								if (!flag) subscriptionDetails.SetRegion("Daily"); else {
									flag = !(CompareText(FrequencyNames.GetItemText(2), text.GetText()) == 0);
									if (!flag) subscriptionDetails.SetRegion("Weekly"); else {
										flag = !(CompareText(FrequencyNames.GetItemText(3), text.GetText()) == 0);
										if (!flag) subscriptionDetails.SetRegion("BiWeekly"); else {
											flag = !(CompareText(FrequencyNames.GetItemText(4), text.GetText()) == 0);
											if (!flag) subscriptionDetails.SetRegion("FourWeeks"); else {
												flag = !(CompareText(FrequencyNames.GetItemText(5), text.GetText()) == 0);
												if (!flag) subscriptionDetails.SetRegion("SemiMonthly"); else {
													flag = !(CompareText(FrequencyNames.GetItemText(6), text.GetText()) == 0);
													if (!flag) subscriptionDetails.SetRegion("Monthly"); else {
														flag = !(CompareText(FrequencyNames.GetItemText(7), text.GetText()) == 0);
														if (!flag) subscriptionDetails.SetRegion("BiMonthly"); else {
															flag = !(CompareText(FrequencyNames.GetItemText(8), text.GetText()) == 0);
															if (!flag) subscriptionDetails.SetRegion("Quarterly"); else {
																flag = !(CompareText(FrequencyNames.GetItemText(9), text.GetText()) == 0);
																if (!flag) subscriptionDetails.SetRegion("SemiAnnually"); else {
																	flag = !(CompareText(FrequencyNames.GetItemText(10), text.GetText()) == 0);
																	if (!flag) subscriptionDetails.SetRegion("Annually"); else subscriptionDetails.SetRegion(text.GetText());
																	}
																}
															}
														}
													}
												}
											}
										}
									}
								}
							}
						}
					break;
				case 33: subscriptionDetails.SetHost(ConvertDateFromResponse(text.GetText()));
					break;
				case 34: subscriptionDetails.SetPath(ConvertDateFromResponse(text.GetText()));
					break;
				case 22: subscriptionDetails.SetToken(text.GetText());
					break;
				case 32: subscriptionDetails.SetIndex(text.GetText());
					break;
				case 26: subscriptionDetails.SetSession(ConvertDateFromResponse(text.GetText()));
					break;
				case 20: subscriptionDetails.SetHeader(text.GetText());
					break;
				case 21: subscriptionDetails.SetFooter(text.GetText());
					break;
				case 31: subscriptionDetails.SetBody(text.GetText());
					break;
				case 25: subscriptionDetails.SetMask(text.GetText());
					break;
				case 35: customer.SetId(text.GetText());
					break;
				case 36: customer.SetFullName(text.GetText());
					break;
				case 37: customer.SetFirstName(text.GetText());
					break;
				case 38: customer.SetLastName(text.GetText());
					break;
				case 39: customer.SetAddress(text.GetText());
					break;
				case 40: customer.SetAddress2(text.GetText());
					break;
				case 41: customer.SetCity(text.GetText());
					break;
				case 42: customer.SetState(text.GetText());
					break;
				case 43: customer.SetZip(text.GetText());
					break;
				case 44: customer.SetCountry(text.GetText());
					break;
				case 45: customer.SetEmail(text.GetText());
					break;
				case 46: customer.SetPhone(text.GetText());
					break;
				case 47: customer.SetFax(text.GetText());
					break;
				default: throw new CodedException(508, "Error Indexing ResponseVals.");
				}
			return result;
			}
		/// <summary>
		/// Adds a form field for each RequestFields entry whose name is neither "NULL" nor
		/// "FILLER", then one for each extra field. With includeEmpty false, entries with an empty
		/// value are left out. The method always returns 0.
		/// </summary>
		private int MapRequestFields(bool includeEmpty) {
			int result = 0;
			int index = 0;
			while (index < RequestFields.GetCount()) {
				// When DateFormats entry 3 gives an expiration pattern, ids 2 and 3 are sent as
				// formatted by FormatExpirationDate instead of their raw values.
				bool flag= !(index == 2 || index == 3) || CompareText(this.DateFormats.GetItemText(3), "NULL")== 0;
				if (!flag) {
					flag = CompareText(this.GetFieldName(index), "NULL")!= 0 && CompareText(GetFieldName(index), "FILLER")!= 0;
					if (!flag) {
					index++;
					continue;
					}
					TextBuffer date = new TextBuffer();
					date.Set(this.FormatExpirationDate(index));
					
					flag = !includeEmpty && !(date.GetLength() > 0);
					if (!flag) {
					this.AddFormField(GetFieldName(index), date.GetText());
					}
					} else {
				
					// Other fields are added when the name is usable and either includeEmpty is
					// set or the value is non-empty.
					flag = !((includeEmpty || LengthOf(this.GetFieldValue(index))> 0) && CompareText(this.GetFieldName(index), "NULL")!= 0) || CompareText(GetFieldName(index), "FILLER")== 0;
					if (!flag) {
					this.AddFormField(this.GetFieldName(index), this.GetFieldValue(index));
					}
					
					}
				index++;
				}
			
			Int32 keyIndex = 0;
			// Extra fields are added in table order after all numbered fields and follow the same
			// includeEmpty rule.
			while (keyIndex < this.ExtraFieldNames.GetCount()) {
				bool flag = !includeEmpty && !(LengthOf(this.GetExtraFieldValue(keyIndex))> 0);
				if (!flag) {
				this.AddFormField(GetExtraFieldName(keyIndex), GetExtraFieldValue(keyIndex));
			
				}
			keyIndex++;
			}
			return result;
			}
	/// <summary>
	/// Uses RawRequest as the body when it has content, then posts to the gateway URL. The encoded
	/// reply is stored in the response on success and also before a CodedException is rethrown, so
	/// the reply text stays available after a failure.
	/// </summary>
	private int RunGatewayCall() {
		int result = 0;
		try {
			if (this.RawRequest.GetLength() > 0) {
				this.SetRequestBody(this.RawRequest.GetBytes());
				}
			this.SetUrl(this.GetGatewayUrl());
			this.Send(2);
			}
		catch (CodedException ex) {
			response.SetData(this.GetEncodedResponse());
			throw ex;
			}
		response.SetData(this.GetEncodedResponse());
		return result;
		}
		
	/// <summary>
	/// With a raw request this defers to RunGatewayCall; otherwise it submits the collected form
	/// fields to the gateway URL. The encoded reply is stored on both success and failure.
	/// </summary>
	private int RunFallbackCall() {
		int result = 0;
		try {
			if (this.RawRequest.GetLength() > 0) {
				this.RunGatewayCall();
				}
			else {
				this.SetUrl(this.GetGatewayUrl());
				this.SubmitForm();
				}
			}
		catch (CodedException ex) {
			response.SetData(this.GetEncodedResponse());
			throw ex;
			}
		response.SetData(this.GetEncodedResponse());
		return result;
		}
		/// <summary>
		/// Parses the reply into response fields and then sets the approved flag. For kind 3 it
		/// clears the query collections and parses record fields with offset 20, which matches the
		/// first subscription-detail id handled by OnFieldParsed.
		/// </summary>
		private int SetPrimaryField(String value) {
			int result = 0;
			this.ParseFields(ResponseFieldPaths, value);
			this.UpdateOverrideFlag();
			if (GetTransactionKind() == 3) {
				this.QueryKeys.Clear();
				QueryValues.Clear();
				this.ParseFieldsWithOffset(this.RecordFieldPaths, value, 20);
				}
			return result;
			}
		/// <summary>
		/// Runs the same sequence for a delimited reply, splitting on the given delimiter, with
		/// quoting honoured when quoted is true.
		/// </summary>
		private int SetDelimitedField(String value, Char delimiter, bool quoted) {
			int result = 0;
			this.SplitFields(ResponseFieldPaths, value, delimiter, quoted);
			this.UpdateOverrideFlag();
			if (GetTransactionKind() == 3) {
				
				this.SplitFields(RecordFieldPaths, value, delimiter, quoted);
				}
			return result;
			}
		/// <summary>
		/// Runs the same sequence for a reply read through "/"-separated field paths.
		/// </summary>
		private int SetSlashDelimitedField(String value) {
			int result = 0;
			this.ParseXmlFields(ResponseFieldPaths, value, "/");
			this.UpdateOverrideFlag();
			if (GetTransactionKind() == 3) {
				
				ParseXmlFieldsWithOffset(RecordFieldPaths, value, "/", 20);
				}
			return result;
			}
		/// <summary>
		/// Marks the response approved exactly when its code appears in SuccessValues. It must run
		/// after parsing, because it reads the code that parsing set.
		/// </summary>
		private int UpdateOverrideFlag() {
			if (!(this.SuccessValues.IndexOfItem(response.GetCode()) < 0)) this.response.SetApproved(true); else this.response.SetApproved(false);
			return 0;
			}
		/// <summary>
		/// Checks request data before anything is built: the kind must be supported, the routing
		/// number is checked when enabled, and the frequency must be numeric when RequestFields
		/// entry 47 is named.
		/// </summary>
		private int ValidateAmounts() {
	int result = 0;
	ValidateTransactionType(GetTransactionKind());
	TextBuffer recurAmount;
	bool flag= !this.GetCheckRoutingNumber();
	if (!flag) {
		this.HasValidCheckDigit(this.bankAccount.GetRoutingNumber());
		}
	flag = CompareText(this.RequestFields.GetItemText(47), "NULL")== 0;
	if (!flag) {
		flag = this.Encoder.IsNumeric(paymentSchedule.GetFrequency());
		if (!flag) throw new CodedException(593, "PaymentScheduleFrequency must be an integer value for this gateway.");
		}
	// DateFormats entry 0 sets the amount style. "True" requires a decimal point, so "12.50"
	// passes; "False" requires whole pennies, so "1250" passes. Any other setting, or an empty
	// amount, skips the check.
	flag = CompareText(this.DateFormats.GetItemText(0), "True")!= 0 || !(transactionAmount.GetLength() > 0);
	if (!flag) {
		flag = !(transactionAmount.IndexOf(".") == -1);
		if (!flag) throw new CodedException(511, "TransactionAmount must be specified with a decimal point.");
		}
	else {
		flag = CompareText(this.DateFormats.GetItemText(0), "False")!= 0 || !(transactionAmount.GetLength() > 0);
		if (!flag) {
			flag = transactionAmount.IndexOf(".") == -1;
			if (!flag) throw new CodedException(511, "TransactionAmount must be formatted as the number of pennies with no decimal point.");
			}
		}
	recurAmount = new TextBuffer();
	recurAmount.Set(paymentSchedule.GetRecurAmount());
	// The recurring amount is checked by the same rule, independently of the transaction amount.
	flag = CompareText(this.DateFormats.GetItemText(0), "True")!= 0 || !(recurAmount.GetLength() > 0);
	if (!flag) {
		flag = !(recurAmount.IndexOf(".") == -1);
		if (!flag) throw new CodedException(511, "RecurAmount must be specified with a decimal point.");
		}
	else {
		flag = CompareText(this.DateFormats.GetItemText(0), "False")!= 0 || !(recurAmount.GetLength() > 0);
		if (!flag) {
			flag = recurAmount.IndexOf(".") == -1;
			if (!flag) throw new CodedException(511, "RecurAmount must be formatted as the number of pennies with no decimal point.");
			}
		}
	return result;
			}
		/// <summary>
		/// Runs one transaction for the current kind. Validation happens before any state is reset,
		/// so a rejected request leaves the previous response untouched.
		/// </summary>
		private int ExecuteTransaction() {
			int result = 0;
			TextBuffer savedToken = new TextBuffer();
			savedToken.Set(this.GetTransactionId());
			TextBuffer savedOption;
			TextBuffer merchantId;
			// When a subscription id is set and the gateway sends ids 60 and 56 under the same
			// name, the transaction id is blanked for this call. Field 56 then adds nothing under
			// that shared name unless empty fields are included, and the saved id is restored at
			// the end.
			bool flag= LengthOf(this.GetSubscriptionId())<= 0 || !(this.GetGatewayNumber()> 0);
			if (!flag) {
				flag = !(CompareText(RequestFields.GetItemText(60), RequestFields.GetItemText(56))== 0);
				if (!flag) {
					SetTransactionId("");
					}
				}
			flag = !(GatewayNumber == 0);
			// Gateway number 0 is rejected with 510.
			if (!flag) throw new CodedException(510, "Must specify gateway");
			flag = !HasCardOrBillingData();
			if (!flag) card.Clear();
			
			this.ValidateAmounts();
			LoadExtraFields(this.SpecialFields);
			savedOption = new TextBuffer();
			merchantId = new TextBuffer();
			// Response, subscription details, query and form collections are cleared so nothing
			// from an earlier call carries over.
			this.response.Reset();
			subscriptionDetails.Reset();
			this.QueryKeys.Clear();
			this.QueryValues.Clear();
			this.FormKeys.Clear();
			// Status queries (kind 3) clear the customer fields so the reply can refill them,
			// except on gateways 61 and 88.
			flag = !(GetTransactionKind() == 3 && this.GetGatewayNumber() != 61) || this.GetGatewayNumber() == 88;
			if (!flag) customer.ClearFields();
			XmlParser.Restart();
			this.ClearLastExchange(0);
			// The content type is saved across ResetRequest(2) and set back afterwards.
			savedOption.Set(this.GetContentType());
			this.ResetRequest(2);
			this.SetExtraHeaders(this.GetConfiguredOtherHeaders());
			SetTimeout(0);
			SetRequestContentType(savedOption.GetText());
			// The gateway URL is saved here and restored on both the failure and the success path
			// below.
			merchantId.Set(this.GetGatewayUrl());
			try {
			// Each gateway number selects its own builder; a number with no case sends nothing and
			// returns normally.
			switch (this.GetGatewayNumber()) {
				case 1: this.BuildArbSubscriptionRequest();
					break;
				case 2: this.SubmitTransaction();
					break;
				case 4: this.SetRecurringCosts();
					break;
				case 6: this.BuildNameValueRequest();
					break;
				case 7: this.ApplyUmSecurityHash();
					break;
				case 8: this.StoreResponseFields();
					break;
				case 9: BuildRecurringRequest();
					break;
				case 15: this.BuildServiceUrl();
					break;
				case 16: this.ConfigureLibraryEntryPoint();
					break;
				case 21: BuildEngineDocRequest();
					break;
				case 23: BuildProfileRequest();
					break;
				case 24: this.SubmitOrder();
					break;
				case 25: BuildCardRequest();
					break;
				case 28: this.ResetConnection();
					break;
				case 30: this.BuildServiceUrl();
					break;
				case 31: BuildInterfaceDriverRequest();
					break;
				case 33: this.SubmitOrder();
					break;
				case 34: this.SubmitOrder();
					break;
				case 35: this.BuildPostRequest();
					break;
				case 36: BuildPostRequest();
					break;
				case 37: this.SubmitSubscription();
					break;
				case 38: this.BuildRebillRequest();
					break;
				case 41: SubmitOrder();
					break;
				case 42: SetRecurringCosts();
					break;
				case 44: this.BuildServiceUrl();
					break;
				case 49: ExecuteSimpleRequest();
					break;
				case 52: BuildCardRequest();
					break;
				case 53: this.SubmitBeanstreamTransaction();
					break;
				case 54: this.ResetConnection();
					break;
				case 61: BuildQbmsXmlRequest();
					break;
				case 63: BuildSubscriptionRequest();
					break;
				case 66: BuildEngineDocRequest();
					break;
				case 85: BuildCustomerProfileRequest();
					break;
				case 88: ExecuteSoapCall();
					break;
				case 93: ExecuteSimpleRequest();
					break;
				case 83: ResetConnection();
					break;
				case 70: BuildPayloadParameters();
					break;
				case 97: BuildPhoeniXGateRequest();
					break;
				case 98: BuildPhoeniXGateRequest();
					break;
				case 74: ResetConnection();
					break;
				case 87: BuildInterfaceDriverRequest();
					break;
				case 73: BuildGoToBillingEnvelope();
					break;
				case 90: BuildPaymentEnvelope();
					break;
				}
			}
			catch (CodedException ex) {
				// On failure the saved URL and transaction id are restored and the subscription id
				// is cleared before rethrowing, the same as on the success path.
				base.SetGatewayUrl(merchantId.GetText());
				SetTransactionId(savedToken.GetText());
				SetSubscriptionId("");
				throw ex;
				}
			base.SetGatewayUrl(merchantId.GetText());
			SetTransactionId(savedToken.GetText());
			// The subscription id does not outlive a call, so it must be set again before the next
			// one.
			SetSubscriptionId("");
			return result;
		}
	}
}
