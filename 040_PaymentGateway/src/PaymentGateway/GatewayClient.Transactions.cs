using System;
namespace PaymentGateway {
	internal sealed partial class GatewayClient: GatewayFieldMap {
		public int ProcessSale() {
			int result = 0;
			this.transactionKind(0);
			this.ExecuteTransaction();
			return result;
		}
		public int ProcessVoid(String value) {
			int result = 0;
			this.transactionKind(3);
			this.SetMerchantId(value);
			this.ExecuteTransaction();
			return result;
		}
		public int ProcessAuthorize(String value) {
			int result = 0;
			this.transactionKind(1);
			this.SetMerchantId(value);
			this.ExecuteTransaction();
			return result;
		}
		protected internal void ValidateTransactionType(int type) {
	TextBuffer message = new TextBuffer();
	message.Set("Invalid transaction type for this gateway.");
	if (CompareText(this.ActionNames.Get(type), "NULL")== 0) throw new CodedException(593, message.GetText());
			}
		private bool IsNothingToSend() {
			if (!(this.HasCardOrBillingData() || (this.card.IsPresent() && !this.cardPresent))) return true;
			else return false;
			}
		private bool HasCardOrBillingData() {
			if (!(!(LengthOf(this.card.GetNumber())== 0 && LengthOf(this.card.GetTrackData())== 0) || LengthOf(this.bankAccount.GetCode())<= 0)) return true;
			else return false;
			}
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
		private string FormatBooleanField(bool value) {
			TextBuffer values = new TextBuffer();
			int separator;
			// DateFormats entry 2 holds the "true/false" text pair; when it is "NULL" the default
			// "True/False" is used.
			bool flag= !(CompareText(this.DateFormats.Get(2),"NULL")== 0);
			if (!flag) {
				values.Set("True/False");
				}
			else {
				values.Set(this.DateFormats.Get(2));
				}
			// The pair must contain a '/', so "Y/N" yields "Y" for true and "N" for false; without
			// a slash it throws.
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
				values.SubstringFrom(separator + 1);
				}
			return values.GetText();
			}
	private string FormatExpirationDate(int fieldId) {
		TextBuffer result;
	TextBuffer format;
	int index;
	bool flag = fieldId == 2 || fieldId == 3;
	if (!flag) {
		// Only field 2 (expiration month) and field 3 (expiration year) can be formatted here; any
		// other id is rejected before the format is read.
		throw new CodedException(508, "Invalid FieldID specified for formatting the Expiration Date.");
		}
		result = new TextBuffer();
	format = new TextBuffer();
	format.Set(this.DateFormats.Get(3));
	format.MakeUpper();
	// When field 2 is requested but the expiration format has no 'M', the month is returned as it
	// stands and the format is cleared so the loop below does nothing.
	flag = fieldId != 2 || !(format.IndexOf("M")< 0);
	if (!flag) {
		result.Set(this.GetFieldValue(2));
		format.Clear();
		}
	else {
		// When field 3 is requested and the format has an 'M', every 'M' is dropped so only the
		// year part and its separators are left to drive the loop.
		flag = fieldId != 3 || format.IndexOf("M")< 0;
		if (!flag) {
			while (format.IndexOf('M')>= 0) {
				format.RemoveFirst(1);
				}
			}
		}
	// The loop walks the upper-cased format; "MM" emits the month, "YY" emits the year, and any
	// other character is copied as a separator.
	for (index = 0; index < format.GetLength(); index++) {
		flag = !(format.CharAt(index)== 'M');
		if (!flag) {
			// A month token must be at least two 'M's when formatting field 2, so a single 'M'
			// throws.
			index++;
			flag = format.CharAt(index)== 'M' || !(fieldId == 2);
			if (!flag) {
				throw new CodedException(508, "Invalid Expiration Date Format specified.");
				}
			// Three or more 'M's select the month name, so "MMM" turns 03 into "March"; exactly
			// two keep the zero-padded number.
			flag = !(format.CharAt(index + 1)== 'M');
			if (!flag) result.Append(this.GetMonthName(this.ParseNumber(this.GetFieldValue(2)))); else result.Append(this.GetFieldValue(2));
			flag = CompareText(this.RequestFields.Get(3), "NULL")== 0;
			// When field 3 has its own request field, formatting stops after the month, since the
			// year is sent separately.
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
				// Two 'Y's copy the year as given; four 'Y's prefix "20", so a stored "27" under
				// "YYYY" becomes "2027".
				flag = index + 1 >= format.GetLength() || !(format.CharAt(index + 1)== 'Y');
				if (!flag) {
					index += 2;
					// Exactly three 'Y's is rejected, because the character two past the second
					// 'Y' must also be 'Y'.
					flag = index <= format.GetLength() && format.CharAt(index)== 'Y';
					if (!flag) {
						throw new CodedException(508, "Invalid Expiration Date Format specified.");
						}
					result.Append("20");
					// With a four-digit year and no year value, the whole result is empty instead
					// of a bare "20".
					flag = !(this.LengthOf(this.GetFieldValue(3))== 0);
					if (!flag) return "";
					}
				result.Append(this.GetFieldValue(3));
				}
			else {
				result.AppendChar(format.CharAt(index));
				}
			}
		}
	return result.GetText();
			}
	private string ConvertDateForRequest(String date) {
		// Dates are converted only when DateFormats entry 6 names a gateway format and the date is
		// not empty; otherwise they pass through unchanged.
		if (!(CompareText(this.DateFormats.Get(6), "NULL")!= 0 && !(LengthOf(date)== 0))) return date;
		else {
			try {
				this.ScratchBuffer.Clear();
				DateConverter converter = new DateConverter();
				// The caller's date is parsed with the configured DateFormat and written in the
				// gateway's format, so a parse failure means the input did not match DateFormat.
				converter.Parse(date, this.dateFormat());
				converter.Format(this.ScratchBuffer, this.DateFormats.Get(6));
				}
			catch (Exception) {
				throw new CodedException(676, "The date specified could not be converted.  Please verify the format is correct based on the DateFormat configuration setting.");
				}
			return this.ScratchBuffer.GetText();
			}
		}
	private string ConvertDateFromResponse(String date) {
		// This is the reverse of the request conversion: it reads the gateway's format and writes
		// the configured DateFormat.
		if (!(CompareText(this.DateFormats.Get(6), "NULL")!= 0 && !(LengthOf(date)== 0))) return date;
		else {
			try {
				this.ScratchBuffer.Clear();
				DateConverter converter = new DateConverter();
				converter.Parse(date, this.DateFormats.Get(6));
				converter.Format(this.ScratchBuffer, this.dateFormat());
				}
			catch (Exception) {
				throw new CodedException(676, "The date in the response could not be converted.");
				}
			return this.ScratchBuffer.GetText();
			}
			}
		protected internal string GetFieldName(int fieldId) {
			return RequestFields.Get(fieldId);
			}
		protected internal string GetFieldValue(int fieldId) {
			// ScratchBuffer is shared, so any text returned from it is valid only until the next
			// call that uses the buffer.
			this.ScratchBuffer.Clear();
			Int32 cardTypeIndex;
			// Missing card, customer and ship-to objects are replaced with empty ones, so every
			// field below can be read without null checks.
			bool flag= !(card == null);
			if (!flag) card = new CardData("", -1, -1);
			flag = !(customer == null);
			if (!flag) customer = new CustomerAggregate();
			flag = !(addressFields == null);
			if (!flag) addressFields = new ShipToAddress();
			switch (fieldId) {
				case 0: return this.GetSecretKey();
				case 1: return this.GetTerminalCode();
				case 2: 
					// Expiration month and year are sent only for a present card with a number,
					// and are zero-padded to two digits, so 3 becomes "03".
					flag = card.GetExpMonth()!= -1 && card.IsPresent() && LengthOf(card.GetNumber())!= 0;
					if (!flag) return ""; else {
						this.ScratchBuffer.Clear();
						flag = card.GetExpMonth()>= 10;
						if (!flag) this.ScratchBuffer.Set("0");
						this.ScratchBuffer.AppendNumber(card.GetExpMonth());
						return this.ScratchBuffer.GetText();
						}
				case 3: 
					flag = card.GetExpYear()!= -1 && card.IsPresent() && LengthOf(card.GetNumber())!= 0;
					if (!flag) return ""; else {
						this.ScratchBuffer.Clear();
						flag = card.GetExpYear()>= 10;
						if (!flag) this.ScratchBuffer.Set("0");
						this.ScratchBuffer.AppendNumber(card.GetExpYear());
						return this.ScratchBuffer.GetText();
						};
				case 4: 
					flag = !card.IsPresent();
					if (!flag) return card.GetNumber(); else return "";
				case 5: 
					flag = !card.IsPresent();
					if (!flag) return card.GetCvv(); else return "";
				case 6: 
					flag = !(this.CardPresentCodes.Count()== 0);
					if (!flag) return ""; else {
						flag = !(CompareText(RequestFields.Get(fieldId), "NULL")== 0);
						if (!flag) return ""; else {
							flag = !card.IsPresent();
							if (!flag) return CardPresentCodes.Get(card.GetPresence()); else return "";
							}
						}
				case 7: 
					// When no full name is set, it is built from first and last name, with a space
					// only when both are present, and stored back on the customer.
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
					flag = !(CompareText(RequestFields.Get(8), "NULL")== 0);
					if (!flag) return ""; else {
						// An explicit card type from 1 to 10 is used directly; anything else falls
						// back to detecting the type from the card.
						flag = card.GetCardType()<= 0 || !(card.GetCardType()< 11);
						if (!flag) return CardTypeCodes.Get(card.GetCardType()); else {
							cardTypeIndex = Encoder.DetectCardType(card);
							flag = cardTypeIndex < CardTypeCodes.Count();
							if (!flag) return ""; else {
								// An unsupported detected type is an error only for sale (0) and
								// authorization (1); other transactions just send an empty value.
								flag = CompareText(CardTypeCodes.Get(cardTypeIndex), "NULL")!= 0 || transactionKind()!= 0 && !(transactionKind()== 1);
								if (!flag) {
									throw new CodedException(511, "Invalid credit card type for this Gateway. Please see help file.");
									}
								flag = !(CompareText(CardTypeCodes.Get(cardTypeIndex), "NULL")== 0);
								if (!flag) return ""; else return CardTypeCodes.Get(cardTypeIndex);
								}
							}
						}
				case 9: 
					flag = !(card.GetEntryType()== 0);
					if (!flag) return card.GetTrackData(); else return "";
				case 10: 
					flag = card.GetEntryType()!= 1 && !(card.GetEntryType()== 6);
					if (!flag) return card.GetTrackData(); else return "";
				case 11: return "";
				case 12: return "";
				case 13: 
					flag = !HasCardOrBillingData();
					if (!flag) return bankAccount.GetLabel(); else return "";
				case 14: 
					flag = !HasCardOrBillingData();
					if (!flag) return bankAccount.GetCode(); else return "";
				case 15: 
					flag = !HasCardOrBillingData();
					if (!flag) {
						flag = !(this.OwnershipTypes.Count()== 0);
						if (!flag) return ""; else {
							flag = !(CompareText(this.OwnershipTypes.Get(bankAccount.GetClass()), "NULL")== 0);
							if (!flag) return ""; else return OwnershipTypes.Get(bankAccount.GetClass());
							}
						}
					else return "";
				case 16: 
					flag = !HasCardOrBillingData();
					if (!flag) {
						flag = !(this.AccountTypes.Count()== 0);
						if (!flag) return ""; else {
							flag = !(CompareText(this.AccountTypes.Get(bankAccount.GetType()), "NULL")== 0);
							if (!flag) return ""; else return AccountTypes.Get(bankAccount.GetType());
							}
						}
					else return "";
				case 17: 
					flag = !HasCardOrBillingData();
					if (!flag) return bankAccount.GetReference(); else return "";
				case 18: 
					flag = !HasCardOrBillingData();
					if (!flag) {
						flag = LengthOf(bankAccount.GetName())<= 0;
						if (!flag) return bankAccount.GetName(); else {
							// The account holder name falls back to the customer's full name, then
							// to first and last name, and is empty only when all of these are
							// blank.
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
				case 19: return this.invoiceNumber();
				case 20: return this.description();
				case 21: return this.customerId();
				case 22: return this.address();
				case 23: return this.currencyCode();
				case 24: return customer.GetId();
				case 25: 
					// When the gateway has no last-name field, first and last name are joined into
					// the first-name field.
					flag = !(CompareText(RequestFields.Get(26), "NULL")== 0);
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
					// The ship-to name follows the same rule: with no ship-to last-name field, the
					// two are joined.
					flag = !(CompareText(RequestFields.Get(37), "NULL")== 0);
					if (!flag) {
						this.ScratchBuffer.Set(addressFields.GetFirstName());
						flag = this.ScratchBuffer.GetLength()<= 0 || !(LengthOf(addressFields.GetLastName())> 0);
						if (!flag) this.ScratchBuffer.Append(" ");
						this.ScratchBuffer.Append(addressFields.GetLastName());
						return this.ScratchBuffer.GetText();
						}
					else return addressFields.GetFirstName();
				case 37: return addressFields.GetLastName();
				case 38: return addressFields.GetAddress();
				case 39: return addressFields.GetCity();
				case 40: return addressFields.GetState();
				case 41: return addressFields.GetZip();
				case 42: return addressFields.GetCountry();
				case 43: return addressFields.GetPhone();
				case 44: return addressFields.GetEmail();
				case 45: return addressFields.GetNotes();
				case 51: return this.ConvertDateForRequest(amount.GetApiLogin());
				case 47: 
					flag = !(FrequencyUnits.Count()== 0);
					if (!flag) return amount.GetTransactionKey(); else {
						// The schedule unit accepts "D", "Day" or "Days" and the like, and maps
						// them to the gateway's own words; a "NULL" mapping means this gateway
						// does not support that unit.
						flag = CompareText(amount.GetTransactionKey(), "D")!= 0 && CompareText(amount.GetTransactionKey(), "Day")!= 0 && CompareText(amount.GetTransactionKey(), "Days")!= 0;
						if (!flag) ScratchBuffer.Set(FrequencyUnits.Get(0)); else {
							flag = CompareText(amount.GetTransactionKey(), "W")!= 0 && CompareText(amount.GetTransactionKey(), "Week")!= 0 && CompareText(amount.GetTransactionKey(), "Weeks")!= 0;
							if (!flag) ScratchBuffer.Set(FrequencyUnits.Get(1)); else {
								flag = CompareText(amount.GetTransactionKey(), "M")!= 0 && CompareText(amount.GetTransactionKey(), "Month")!= 0 && CompareText(amount.GetTransactionKey(), "Months")!= 0;
								if (!flag) ScratchBuffer.Set(FrequencyUnits.Get(2)); else {
									flag = CompareText(amount.GetTransactionKey(), "Y")!= 0 && CompareText(amount.GetTransactionKey(), "Year")!= 0 && CompareText(amount.GetTransactionKey(), "Years")!= 0;
									if (!flag) ScratchBuffer.Set(FrequencyUnits.Get(3)); else ScratchBuffer.Set(amount.GetTransactionKey());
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
					flag = !(FrequencyNames.Count()== 0);
					if (!flag) return amount.GetDescription(); else {
						// Frequency names are mapped by position in FrequencyNames; a name that is
						// not listed is sent as given.
						flag = !(CompareText(amount.GetDescription(), "None")== 0);
						if (!flag) ScratchBuffer.Set(FrequencyNames.Get(0)); else {
							flag = !(CompareText(amount.GetDescription(), "Daily")== 0);
							if (!flag) ScratchBuffer.Set(FrequencyNames.Get(1)); else {
								flag = !(CompareText(amount.GetDescription(), "Weekly")== 0);
								if (!flag) ScratchBuffer.Set(FrequencyNames.Get(2)); else {
									flag = !(CompareText(amount.GetDescription(), "BiWeekly")== 0);
									if (!flag) ScratchBuffer.Set(FrequencyNames.Get(3)); else {
										flag = !(CompareText(amount.GetDescription(), "FourWeeks")== 0);
										if (!flag) ScratchBuffer.Set(FrequencyNames.Get(4)); else {
											flag = !(CompareText(amount.GetDescription(), "SemiMonthly")== 0);
											if (!flag) ScratchBuffer.Set(FrequencyNames.Get(5)); else {
												flag = !(CompareText(amount.GetDescription(), "Monthly")== 0);
												if (!flag) ScratchBuffer.Set(FrequencyNames.Get(6)); else {
													flag = !(CompareText(amount.GetDescription(), "BiMonthly")== 0);
													if (!flag) ScratchBuffer.Set(FrequencyNames.Get(7)); else {
														flag = !(CompareText(amount.GetDescription(), "Quarterly")== 0);
														if (!flag) ScratchBuffer.Set(FrequencyNames.Get(8)); else {
															flag = !(CompareText(amount.GetDescription(), "SemiAnnually")== 0);
															if (!flag) ScratchBuffer.Set(FrequencyNames.Get(9)); else {
																flag = !(CompareText(amount.GetDescription(), "Annually")== 0);
																if (!flag) ScratchBuffer.Set(FrequencyNames.Get(10));
																	else ScratchBuffer.Set(amount.GetDescription());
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
				case 46: return amount.GetReference();
				case 50: return this.ConvertDateForRequest(amount.GetComment());
				case 49: 
					// Zero means not set, so an empty value is sent instead of "0".
					flag = !(amount.GetMode()== 0);
					if (!flag) return ""; else {
						this.ScratchBuffer.Clear();
						this.ScratchBuffer.AppendNumber(amount.GetMode());
						return this.ScratchBuffer.GetText();
						}
				case 52: return amount.GetInvoiceNumber();
				case 53: 
					flag = !(amount.GetRetries()== 0);
					if (!flag) return ""; else {
						this.ScratchBuffer.Clear();
						this.ScratchBuffer.AppendNumber(amount.GetRetries());
						return this.ScratchBuffer.GetText();
						}
				case 54: 
					flag = !(CompareText(RequestFields.Get(54), "NULL")== 0);
					if (!flag) return ""; else return ActionNames.Get(this.transactionKind());
				case 55: return this.GetCurrencyCode();
				case 56: return this.apiToken2();
				case 57: return this.signature();
				case 58: return this.transactionKey();
				case 59: return this.password();
				case 60: return this.loginId();
				case 61: return this.FormatBooleanField(false);
				case 62: 
					flag = !(CompareText(RequestFields.Get(62), "NULL")== 0);
					if (!flag) return ""; else {
						flag = !(ValidationFlags.Count()== 0);
						// Entry 1 of ValidationFlags is sent in test mode and entry 0 otherwise.
						if (!flag) return ""; else return ValidationFlags.Get(testMode() ? 1 : 0);
						}
				case 63: 
					flag = !(EntryClasses.Count()== 0);
					if (!flag) return ""; else {
						flag = !(CompareText(EntryClasses.Get(eCheckPaymentType()), "NULL")== 0);
						if (!flag) return ""; else return EntryClasses.Get(eCheckPaymentType());
						}
				case 64: return terminalId();
				case 65: return secretKey();
				default: throw new CodedException(508, "Error Indexing FieldVals.");
				}
			
			}
		protected internal string GetResponseValue3(int fieldId) {
			switch (fieldId) {
				case 2: return response.GetCode();
				case 7: return "";
				case 5: return response.GetName();
				case 0: return response.GetCategory();
				case 4: return response.GetUnit();
				case 9: return response.GetPrice();
				case 10: return response.GetTaxRate();
				case 6: return response.GetDiscount();
				case 8: return response.GetWeight();
				case 1: return response.GetUrl();
				case 3: return response.GetVendor();
				case 12: return response.GetCommodity();
				case 11: return "";

				case 27: return customerInfo2.GetLanguage();
				case 23: return customerInfo2.GetLocale();
				case 24: return customerInfo2.GetRegion();
				case 22: return customerInfo2.GetToken();
				case 26: return customerInfo2.GetSession();
				case 20: return customerInfo2.GetHeader();
				case 21: return customerInfo2.GetFooter();
				case 25: 
					ScratchBuffer.Clear();
					ScratchBuffer.AppendNumber(customerInfo2.GetMask());
					return ScratchBuffer.GetText();
				default: throw new CodedException(508, "Error Indexing ResponseVals.");
				}
			}
		protected internal override int OnFieldParsed(int fieldId, String value) {
			int result = 0;
			TextBuffer text = new TextBuffer();
			text.Set(value);
			// Carriage returns, line feeds and quotes are removed before decoding, so quoted CSV
			// values are stored without their quote marks.
			text.RemoveChar('\r');
			text.RemoveChar('\n');
			text.RemoveChar('"');
			
			Encoder.Decode(text);
			switch (fieldId) {
				case 2: response.SetCode(text.GetText());
					break;
				case 7: break;
				case 5: response.SetName(text.GetText());
					break;
				case 0: response.SetCategory(text.GetText());
					break;
				case 4: response.SetUnit(text.GetText());
					break;
				case 9: response.SetPrice(text.GetText());
					break;
				case 10: response.SetTaxRate(text.GetText());
					break;
				case 6: response.SetDiscount(text.GetText());
					break;
				case 8: response.SetWeight(text.GetText());
					break;
				case 1: response.SetUrl(text.GetText());
					break;
				case 3: response.SetVendor(text.GetText());
					break;
				case 12: response.SetCommodity(text.GetText());
					break;
				case 11: break;
				case 29: customerInfo2.SetMode(text.GetText());
					break;
				case 30: customerInfo2.SetStatus(text.GetText());
					break;
				case 28: customerInfo2.SetCurrency(text.GetText());
					break;
				case 27: customerInfo2.SetLanguage(ConvertDateFromResponse(text.GetText()));
					break;
				case 23: 
					{
						// Gateway unit words are mapped back to "Days", "Weeks", "Months" or
						// "Years"; unknown values are kept as received.
						bool flag = !(FrequencyUnits.Count() == 0);
						if (!flag) customerInfo2.SetLocale(text.GetText()); else {
							flag = !(CompareText(FrequencyUnits.Get(0), text.GetText()) == 0);
							if (!flag) customerInfo2.SetLocale("Days"); else {
								flag = !(CompareText(FrequencyUnits.Get(1), text.GetText()) == 0);
								if (!flag) customerInfo2.SetLocale("Weeks"); else {
									flag = !(CompareText(FrequencyUnits.Get(2), text.GetText()) == 0);
									if (!flag) customerInfo2.SetLocale("Months"); else {
										flag = !(CompareText(FrequencyUnits.Get(3), text.GetText()) == 0);
										if (!flag) customerInfo2.SetLocale("Years"); else customerInfo2.SetLocale(text.GetText());
										}
									}
								}
							}
						}
					break;
				case 24: 
					{
						// Gateway frequency words are mapped back to the schedule names by the
						// same positions used on the request side.
						bool flag = !(FrequencyNames.Count() == 0);
						if (!flag) customerInfo2.SetRegion(text.GetText()); else {
							flag = !(CompareText(FrequencyNames.Get(0), text.GetText()) == 0);
							if (!flag) customerInfo2.SetRegion("None"); else {
								flag = !(CompareText(FrequencyNames.Get(1), text.GetText()) == 0);
								if (!flag) customerInfo2.SetRegion("Daily"); else {
									flag = !(CompareText(FrequencyNames.Get(2), text.GetText()) == 0);
									if (!flag) customerInfo2.SetRegion("Weekly"); else {
										flag = !(CompareText(FrequencyNames.Get(3), text.GetText()) == 0);
										if (!flag) customerInfo2.SetRegion("BiWeekly"); else {
											flag = !(CompareText(FrequencyNames.Get(4), text.GetText()) == 0);
											if (!flag) customerInfo2.SetRegion("FourWeeks"); else {
												flag = !(CompareText(FrequencyNames.Get(5), text.GetText()) == 0);
												if (!flag) customerInfo2.SetRegion("SemiMonthly"); else {
													flag = !(CompareText(FrequencyNames.Get(6), text.GetText()) == 0);
													if (!flag) customerInfo2.SetRegion("Monthly"); else {
														flag = !(CompareText(FrequencyNames.Get(7), text.GetText()) == 0);
														if (!flag) customerInfo2.SetRegion("BiMonthly"); else {
															flag = !(CompareText(FrequencyNames.Get(8), text.GetText()) == 0);
															if (!flag) customerInfo2.SetRegion("Quarterly"); else {
																flag = !(CompareText(FrequencyNames.Get(9), text.GetText()) == 0);
																if (!flag) customerInfo2.SetRegion("SemiAnnually"); else {
																	flag = !(CompareText(FrequencyNames.Get(10), text.GetText()) == 0);
																	if (!flag) customerInfo2.SetRegion("Annually"); else customerInfo2.SetRegion(text.GetText());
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
				case 33: customerInfo2.SetHost(ConvertDateFromResponse(text.GetText()));
					break;
				case 34: customerInfo2.SetPath(ConvertDateFromResponse(text.GetText()));
					break;
				case 22: customerInfo2.SetToken(text.GetText());
					break;
				case 32: customerInfo2.SetIndex(text.GetText());
					break;
				case 26: customerInfo2.SetSession(ConvertDateFromResponse(text.GetText()));
					break;
				case 20: customerInfo2.SetHeader(text.GetText());
					break;
				case 21: customerInfo2.SetFooter(text.GetText());
					break;
				case 31: customerInfo2.SetBody(text.GetText());
					break;
				case 25: customerInfo2.SetMask(text.GetText());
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
		private int MapRequestFields(bool includeEmpty) {
			int result = 0;
			int index = 0;
			while (index < RequestFields.Count()) {
				// Fields 2 and 3 go through the expiration formatter only when an expiration
				// format is configured; otherwise they are sent as plain values.
				bool flag= !(index == 2 || index == 3) || CompareText(this.DateFormats.Get(3), "NULL")== 0;
				if (!flag) {
					// "NULL" and "FILLER" names mark positions this gateway does not send.
					flag = CompareText(this.GetFieldName(index), "NULL")!= 0 && CompareText(GetFieldName(index), "FILLER")!= 0;
					if (!flag) {
					index++;
					continue;
					}
					TextBuffer date = new TextBuffer();
					date.Set(this.FormatExpirationDate(index));
					
					// With includeEmpty set, empty values are still added, so the gateway receives
					// every named field.
					flag = !includeEmpty && !(date.GetLength() > 0);
					if (!flag) {
					this.AddField(GetFieldName(index), date.GetText());
					}
					} else {
				
					flag = !((includeEmpty || LengthOf(this.GetFieldValue(index))> 0) && CompareText(this.GetFieldName(index), "NULL")!= 0) || CompareText(GetFieldName(index), "FILLER")== 0;
					if (!flag) {
					this.AddField(this.GetFieldName(index), this.GetFieldValue(index));
					}
					
					}
				index++;
				}
			
			Int32 keyIndex = 0;
			// Extra response-key pairs are added after the mapped request fields.
			while (keyIndex < this.ResponseKeys.Count()) {
				bool flag = !includeEmpty && !(LengthOf(this.GetResponseValue(keyIndex))> 0);
				if (!flag) {
				this.AddField(((PaymentMessage)this).GetResponseKey(keyIndex), GetResponseValue(keyIndex));
			
				}
			keyIndex++;
			}
			return result;
			}
	private int RunGatewayCall() {
		int result = 0;
		try {
			if (this.RawRequest.GetLength() > 0) {
				this.SetPostData(this.RawRequest.GetBytes());
				}
			this.SetTarget(this.GetMerchantId());
			this.Send(2);
			}
		catch (CodedException ex) {
			// The raw response is saved even when the send fails, so it stays available after the
			// exception.
			response.SetQuantity(this.GetEncodedResponse());
			throw ex;
			}
		response.SetQuantity(this.GetEncodedResponse());
		return result;
		}
		
	private int RunFallbackCall() {
		int result = 0;
		try {
			if (this.RawRequest.GetLength() > 0) {
				this.RunGatewayCall();
				}
			else {
				this.SetTarget(this.GetMerchantId());
				this.Fetch();
				}
			}
		catch (CodedException ex) {
			response.SetQuantity(this.GetEncodedResponse());
			throw ex;
			}
		response.SetQuantity(this.GetEncodedResponse());
		return result;
		}
		private int SetPrimaryField(String value) {
			int result = 0;
			this.ParseFields(ResponseFieldPaths, value);
			this.UpdateOverrideFlag();
			// Transaction kind 3 also parses record fields from offset 20, after the query lists
			// are cleared, so earlier rows do not carry over.
			if (transactionKind() == 3) {
				this.QueryKeys.Clear();
				QueryValues.Clear();
				this.ParseFieldsWithOffset(this.RecordFieldPaths, value, 20);
				}
			return result;
			}
		private int SetDelimitedField(String value, Char delimiter, bool quoted) {
			int result = 0;
			this.SplitFields(ResponseFieldPaths, value, delimiter, quoted);
			this.UpdateOverrideFlag();
			if (transactionKind() == 3) {
				
				this.SplitFields(RecordFieldPaths, value, delimiter, quoted);
				}
			return result;
			}
		private int SetSlashDelimitedField(String value) {
			int result = 0;
			this.ParseXmlFields(ResponseFieldPaths, value, "/");
			this.UpdateOverrideFlag();
			if (transactionKind() == 3) {
				
				ParseXmlFieldsWithOffset(RecordFieldPaths, value, "/", 20);
				}
			return result;
			}
		private int UpdateOverrideFlag() {
			// The response is marked successful only when its category appears in SuccessValues.
			if (!(this.SuccessValues.IndexOf(response.GetCategory()) < 0)) this.response.SetEnabled(true); else this.response.SetEnabled(false);
			return 0;
			}
		private int ValidateAmounts() {
	int result = 0;
	ValidateTransactionType(transactionKind());
	TextBuffer recurAmount;
	bool flag= !this.allowDuplicates();
	if (!flag) {
		this.HasValidCheckDigit(this.bankAccount.GetLabel());
		}
	flag = CompareText(this.RequestFields.Get(47), "NULL")== 0;
	if (!flag) {
		flag = this.Encoder.IsNumeric(amount.GetDescription());
		if (!flag) throw new CodedException(593, "PaymentScheduleFrequency must be an integer value for this gateway.");
		}
	// DateFormats entry 0 set to "True" requires amounts with a decimal point; "False" requires
	// whole pennies with none; any other value skips the check.
	flag = CompareText(this.DateFormats.Get(0), "True")!= 0 || !(accountNumber2.GetLength() > 0);
	if (!flag) {
		flag = !(accountNumber2.IndexOf(".") == -1);
		if (!flag) throw new CodedException(511, "TransactionAmount must be specified with a decimal point.");
		}
	else {
		flag = CompareText(this.DateFormats.Get(0), "False")!= 0 || !(accountNumber2.GetLength() > 0);
		if (!flag) {
			flag = accountNumber2.IndexOf(".") == -1;
			if (!flag) throw new CodedException(511, "TransactionAmount must be formatted as the number of pennies with no decimal point.");
			}
		}
	recurAmount = new TextBuffer();
	recurAmount.Set(amount.GetReference());
	flag = CompareText(this.DateFormats.Get(0), "True")!= 0 || !(recurAmount.GetLength() > 0);
	if (!flag) {
		flag = !(recurAmount.IndexOf(".") == -1);
		if (!flag) throw new CodedException(511, "RecurAmount must be specified with a decimal point.");
		}
	else {
		flag = CompareText(this.DateFormats.Get(0), "False")!= 0 || !(recurAmount.GetLength() > 0);
		if (!flag) {
			flag = recurAmount.IndexOf(".") == -1;
			if (!flag) throw new CodedException(511, "RecurAmount must be formatted as the number of pennies with no decimal point.");
			}
		}
	return result;
			}
		private int ExecuteTransaction() {
			int result = 0;
			TextBuffer savedToken = new TextBuffer();
			savedToken.Set(this.apiToken2());
			TextBuffer savedOption;
			TextBuffer merchantId;
			// When the login and API-token request fields share a name, the token is blanked so
			// the field is not sent twice; it is restored after the call.
			bool flag= LengthOf(this.loginId())<= 0 || !(this.GetGatewayNumber()> 0);
			if (!flag) {
				flag = !(CompareText(RequestFields.Get(60), RequestFields.Get(56))== 0);
				if (!flag) {
					apiToken2("");
					}
				}
			flag = !(GatewayNumber == 0);
			if (!flag) throw new CodedException(510, "Must specify gateway");
			// The card is cleared when bank-account data is used.
			flag = !HasCardOrBillingData();
			if (!flag) card.Reset();
			
			// Validation runs before any state is reset, so an invalid request leaves the previous
			// response untouched.
			this.ValidateAmounts();
			LoadParameters(this.ParameterList);
			savedOption = new TextBuffer();
			merchantId = new TextBuffer();
			this.response.Reset();
			customerInfo2.Reset();
			this.QueryKeys.Clear();
			this.QueryValues.Clear();
			this.FormKeys.Clear();
			// A void clears the customer fields before parsing, except for gateways 61 and 88.
			flag = !(transactionKind() == 3 && this.GetGatewayNumber() != 61) || this.GetGatewayNumber() == 88;
			if (!flag) customer.ClearFields();
			XmlParser.Restart();
			this.SetState(0);
			savedOption.Set(this.GetContentType());
			// The content type is saved around the reset of format, user and timeout, then
			// restored.
			this.SetRequestFormat(2);
			this.SetUser(this.firstName());
			SetTimeout(0);
			SetContentType(savedOption.GetText());
			merchantId.Set(this.GetMerchantId());
			try {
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
				case 97: BuildRecurringRequest2();
					break;
				case 98: BuildRecurringRequest2();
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
				// On every path the merchant id and token are restored and the per-call merchant
				// id is cleared, so the next transaction starts from the caller's settings.
				base.SetMerchantId(merchantId.GetText());
				apiToken2(savedToken.GetText());
				SetMerchantId("");
				throw ex;
				}
			base.SetMerchantId(merchantId.GetText());
			apiToken2(savedToken.GetText());
			SetMerchantId("");
			return result;
		}
	}
}
