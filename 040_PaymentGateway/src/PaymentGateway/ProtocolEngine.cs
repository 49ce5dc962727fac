namespace PaymentGateway {
    using System;

    /// <summary>
    /// The offline card check behind Cardvalidator (through PaymentSession): Luhn digit check,
    /// card type from the CardIssuers table, expiry date check and magnetic track 1/2 parsing.
    /// ValidateCard() runs the check; the getters read its results.
    /// </summary>
    internal sealed class ProtocolEngine {

        private string number = "";
        private int expMonth = 1;
        private int expYear = 0;
        private string trackData = "";
        private string nameOnCard = "";
        private int cardType = 0;
        private string cardTypeDescription = "Unknown";
        private int trackType = 0;
        private bool digitCheckPassed = false;
        private bool dateCheckPassed = false;

        /// <summary>Resets the inputs to their defaults and clears the results.</summary>
        public void Reset() {
            number = "";
            expMonth = 1;
            expYear = 0;
            trackData = "";
            ClearResults();
        }

        private void ClearResults() {
            nameOnCard = "";
            cardType = 0;
            cardTypeDescription = "Unknown";
            trackType = 0;
            digitCheckPassed = false;
            dateCheckPassed = false;
        }

        /// <summary>
        /// Validates the card. Track data, when set, supplies the number, expiry and name. All
        /// results are set before the first failure is thrown.
        /// </summary>
        public void ValidateCard() {
            ClearResults();
            if (trackData.Length > 0 && !ParseTrack(trackData.Trim())) {
                throw new CodedException(530, "Invalid track data.");
            }
            string digits = number.Replace(" ", "").Replace("-", "");
            digitCheckPassed = LuhnCheck(digits);
            CardIssuerInfo issuer = FindIssuer(digits);
            if (issuer != null) {
                cardType = issuer.Id;
                cardTypeDescription = issuer.Name;
            }
            dateCheckPassed = IsDateValid(expMonth, expYear, DateTime.Now);
            if (!digitCheckPassed) throw new CodedException(531, "Card number failed the digit check.");
            if (!dateCheckPassed) throw new CodedException(532, "Card is expired or the expiration date is invalid.");
        }

        /// <summary>The Luhn (mod 10) check; only digits pass, and at least two of them.</summary>
        internal static bool LuhnCheck(string digits) {
            if (digits.Length < 2) return false;
            int sum = 0;
            bool doubled = false;
            for (int i = digits.Length - 1; i >= 0; i--) {
                char c = digits[i];
                if (c < '0' || c > '9') return false;
                int d = c - '0';
                if (doubled) {
                    d *= 2;
                    if (d > 9) d -= 9;
                }
                sum += d;
                doubled = !doubled;
            }
            return sum % 10 == 0;
        }

        /// <summary>
        /// The issuer whose prefix the number starts with and whose lengths include the number's;
        /// the longest prefix wins, so sub-brands (Visa Electron, Laser) come before their parents.
        /// </summary>
        internal static CardIssuerInfo FindIssuer(string digits) {
            CardIssuerInfo best = null;
            int bestPrefix = 0;
            foreach (CardIssuerInfo issuer in CardIssuers.Issuers) {
                if (Array.IndexOf(issuer.ValidLengths, digits.Length) < 0) continue;
                foreach (string prefix in issuer.Prefixes) {
                    if (prefix.Length > bestPrefix && digits.StartsWith(prefix, StringComparison.Ordinal)) {
                        best = issuer;
                        bestPrefix = prefix.Length;
                    }
                }
            }
            return best;
        }

        /// <summary>
        /// A card is valid through the last day of its expiry month; two-digit years are taken as
        /// 20YY.
        /// </summary>
        internal static bool IsDateValid(int month, int year, DateTime now) {
            if (month < 1 || month > 12 || year < 0) return false;
            if (year < 100) year += 2000;
            return year > now.Year || (year == now.Year && month >= now.Month);
        }

        /// <summary>
        /// Track 1: [%]B number ^ name ^ YYMM ... [?]; track 2: [;] number = YYMM ... [?].
        /// </summary>
        private bool ParseTrack(string data) {
            if (data.StartsWith("%")) data = data.Substring(1);
            if (data.StartsWith(";")) data = data.Substring(1);
            int end = data.IndexOf('?');
            if (end >= 0) data = data.Substring(0, end);
            string pan, rest;
            int type;
            if (data.Length > 0 && (data[0] == 'B' || data[0] == 'b') && data.IndexOf('^') > 0) {
                string[] fields = data.Substring(1).Split('^');
                if (fields.Length < 3) return false;
                pan = fields[0];
                nameOnCard = fields[1].Trim();
                rest = fields[2];
                type = 1;
            } else if (data.IndexOf('=') > 0) {
                int sep = data.IndexOf('=');
                pan = data.Substring(0, sep);
                rest = data.Substring(sep + 1);
                type = 2;
            } else {
                return false;
            }
            int yy, mm;
            if (pan.Length == 0 || rest.Length < 4
                || !int.TryParse(rest.Substring(0, 2), out yy) || !int.TryParse(rest.Substring(2, 2), out mm)) {
                return false;
            }
            trackType = type;
            number = pan;
            expYear = 2000 + yy;
            expMonth = mm;
            return true;
        }

        public int GetCardType() { return cardType; }
        public string GetCardTypeDescription() { return cardTypeDescription; }
        public bool IsDigitCheckPassed() { return digitCheckPassed; }
        public bool IsDateCheckPassed() { return dateCheckPassed; }
        public int GetTrackType() { return trackType; }
        public string GetCardNumber() { return number; }
        public int GetExpMonth() { return expMonth; }
        public int GetExpYear() { return expYear; }
        public string GetTrackData() { return trackData; }
        public string GetNameOnCard() { return nameOnCard; }
        public void SetCardNumber(string value) { number = value ?? ""; }
        public void SetExpMonth(int value) { expMonth = value; }
        public void SetExpYear(int value) { expYear = value; }
        public void SetTrackData(string value) { trackData = value ?? ""; }
    }
}
