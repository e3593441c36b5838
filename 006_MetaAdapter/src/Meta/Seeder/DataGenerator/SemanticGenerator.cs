/*
 * Turns a SemanticKind into a fake string value. GenerateOne sends each kind to its own generator,
 * and each generator draws from the supplied Random, either picking entries from LabelTables or
 * the local lists through Choice or building digits directly. Generate fills a list by calling
 * GenerateOne repeatedly on a single Random, which is either newly seeded or the per-thread
 * default. Every generator takes its draws from that one Random in a fixed order, so the same seed
 * gives the same sequence, apart from DateOfBirth, which also depends on the current date.
 * Changing the number or order of draws in any generator changes every seeded value after it.
 */
using System.Globalization;
using System.Text;

namespace Meta.Seeder.DataGenerator;

/// <summary>
/// Produces realistic synthetic values for a chosen <see cref="SemanticKind"/>.
///
/// The generator uses a thread-static default when no RNG is supplied so each
/// thread has its own sampler.
/// </summary>
public static class SemanticGenerator
{
[ThreadStatic] private static Random? tls;

private static Random DefaultRng()
{
    // The seed mixes the tick count with the thread id, so threads that create their Random in the
    // same tick still get different sequences; one instance is kept per thread because Random is
    // not thread-safe.
    return tls ??= new Random(Environment.TickCount ^ Thread.CurrentThread.ManagedThreadId);
}

/// <summary>
/// Generates <paramref name="count"/> synthetic values of the requested kind.
/// Pass a <paramref name="seed"/> for reproducibility within repeated runs.
/// </summary>
public static IReadOnlyList<string> Generate(SemanticKind kind, int count, int? seed = null)
{
    // A seeded call builds its own Random and never touches the thread default, so seeded runs
    // neither disturb that default nor depend on it.
    Random rng = seed.HasValue ? new Random(seed.Value) : DefaultRng();
    // A negative count makes the List constructor throw ArgumentOutOfRangeException.
    List<string> values = new List<string>(count);

    for (int i = 0; i < count; i++)
    {
        values.Add(GenerateOne(kind, rng));
    }

    return values;
}

public static string GenerateOne(SemanticKind kind)
{
    // Uses the calling thread's shared Random, so repeated calls continue one sequence instead of
    // restarting it.
    return GenerateOne(kind, DefaultRng());
}

/// <summary>
/// Produces a single value of the requested kind using the supplied RNG.
/// Useful inside a per-column generator loop where the caller already holds
/// a shared <see cref="Random"/>.
/// </summary>
public static string GenerateOne(SemanticKind kind, Random rng)
{
    switch (kind)
    {
        case SemanticKind.FirstName:
            return FirstName(rng);

        case SemanticKind.LastName:
            return LastName(rng);

        case SemanticKind.FullName:
            return FullName(rng);

        case SemanticKind.Email:
            return Email(rng);

        case SemanticKind.Address:
            return Address(rng);

        case SemanticKind.City:
            return City(rng);

        case SemanticKind.State:
            return State(rng);

        case SemanticKind.PostalCode:
            return PostalCode(rng);

        case SemanticKind.Country:
            return Country(rng);

        case SemanticKind.Phone:
            return Phone(rng);

        case SemanticKind.Ssn:
            return Ssn(rng);

        case SemanticKind.CreditCard:
            return CreditCard(rng);

        case SemanticKind.Company:
            return Company(rng);

        case SemanticKind.JobTitle:
            return JobTitle(rng);

        case SemanticKind.Url:
            return Url(rng);

        case SemanticKind.IpAddress:
            return IpAddress(rng);

        case SemanticKind.Uuid:
            return Uuid(rng);

        case SemanticKind.MacAddress:
            return MacAddress(rng);

        case SemanticKind.Iban:
            return Iban(rng);

        case SemanticKind.HexColor:
            return HexColor(rng);

        case SemanticKind.Latitude:
            return Latitude(rng);

        case SemanticKind.Longitude:
            return Longitude(rng);

        case SemanticKind.DateOfBirth:
            return DateOfBirth(rng);

        case SemanticKind.TimeZone:
            return TimeZone(rng);

        case SemanticKind.CurrencyCode:
            return CurrencyCode(rng);

        case SemanticKind.IsoLanguageCode:
            return IsoLanguageCode(rng);

        // Any kind without its own case, Unknown included, falls back to a full name.
        default:
            return FullName(rng);
    }
}

// ---------------------------------------------------------------- Locale

private static readonly string[] TimeZones = new[]
{
    StringResolver.GetString(1332281994), StringResolver.GetString(1332264025), StringResolver.GetString(1332264032),
    StringResolver.GetString(1332263950), StringResolver.GetString(1332263963), StringResolver.GetString(1332263997),
    StringResolver.GetString(1332264137), StringResolver.GetString(1332264148), StringResolver.GetString(1332264160),
    StringResolver.GetString(1332264076), StringResolver.GetString(1332264094), StringResolver.GetString(1332264111),
    StringResolver.GetString(1332264123), StringResolver.GetString(1332264262), StringResolver.GetString(1332264279),
};

/// <summary>
/// Twenty fixed ISO 4217 codes, each returned with equal probability.
/// </summary>
private static readonly string[] CurrencyCodes = new[]
{
    "USD", "EUR", "GBP", "JPY", "CNY", "INR", "AUD", "CAD", "CHF", "SEK",
    "NOK", "DKK", "BRL", "MXN", "ZAR", "SGD", "HKD", "KRW", "TRY", "RUB",
};

private static readonly string[] IsoLanguages = new[]
{
    StringResolver.GetString(1332264374), StringResolver.GetString(1332249167), StringResolver.GetString(1332249152),
    StringResolver.GetString(1332249177), StringResolver.GetString(1332249170), StringResolver.GetString(1332249195),
    StringResolver.GetString(1332249212), StringResolver.GetString(1332249205), StringResolver.GetString(1332268558),
    StringResolver.GetString(1332249102), StringResolver.GetString(1332249095), StringResolver.GetString(1332249112),
    StringResolver.GetString(1332249105), StringResolver.GetString(1332249130), StringResolver.GetString(1332249123),
    StringResolver.GetString(1332249140), StringResolver.GetString(1332249293), StringResolver.GetString(1332249286),
    StringResolver.GetString(1332249311), StringResolver.GetString(1332249296), StringResolver.GetString(1332249321),
    StringResolver.GetString(1332249314), StringResolver.GetString(1332249339), StringResolver.GetString(1332249228),
    StringResolver.GetString(1332249221),
};

/// <summary>Samples a time zone name.</summary>
public static string TimeZone(Random rng) => Choice(rng, TimeZones);

/// <summary>Samples an ISO 4217 currency code (e.g. <c>"USD"</c>).</summary>
public static string CurrencyCode(Random rng) => Choice(rng, CurrencyCodes);

/// <summary>Samples a language/locale code.</summary>
public static string IsoLanguageCode(Random rng) => Choice(rng, IsoLanguages);

// ---------------------------------------------------------------- Personas

public static string FirstName(Random rng) => rng.Next(2) == 0 ? Choice(rng, LabelTables.LabelSetOne) : Choice(rng, LabelTables.LabelSetTwo);
public static string LastName(Random rng) => Choice(rng, LabelTables.LabelSetThree);

public static string FullName(Random rng) => $"{FirstName(rng)} {LastName(rng)}";

public static string Email(Random rng)
{
    // The name parts are lower-cased before they are built into the local part of the address.
    string first = FirstName(rng).ToLowerInvariant();
    string last = LastName(rng).ToLowerInvariant();
    string suffix = Choice(rng, LabelTables.LabelSetNine);
    // The three layouts are equally likely; for first ann and last lee they give ann.lee, annlee
    // plus a number from 0 to 99 such as annlee42, or alee.
    int layout = rng.Next(3);
    string local = layout switch
    {
        0 => $"{first}.{last}",
        1 => $"{first}{last}{rng.Next(100)}",
        _ => $"{first[0]}{last}",
    };

    return $"{local}@{suffix}";
}

// ---------------------------------------------------------------- Geography

public static string Address(Random rng)
{
    // The upper bound of Next is exclusive, so house numbers run from 1 to 9998.
    int house = rng.Next(1, 9999);
    string street = Choice(rng, LabelTables.LabelSetFour);
    string suffix = Choice(rng, LabelTables.LabelSetFive);
    return $"{house} {street} {suffix}";
}

public static string City(Random rng) => Choice(rng, LabelTables.LabelSetSix);
public static string State(Random rng) => Choice(rng, LabelTables.LabelSetSeven);
public static string Country(Random rng) => Choice(rng, LabelTables.LabelSetEight);

/// <summary>5-digit US postal code.</summary>
public static string PostalCode(Random rng)
{
    // The range 10000 to 99999 always gives five digits and never a leading zero.
    return rng.Next(10000, 100000).ToString(CultureInfo.InvariantCulture);
}

/// <summary>US-format phone number: <c>(ddd) ddd-dddd</c>.</summary>
public static string Phone(Random rng)
{
    string areaCode = Choice(rng, LabelTables.LabelSetFourteen);
    // The exchange starts with a digit from 2 to 9, and the line number is zero-padded, so 7
    // prints as 0007.
    int exchange = rng.Next(2, 10);
    int middle = rng.Next(10);
    int last = rng.Next(10);
    int line = rng.Next(0, 10000);
    return $"({areaCode}) {exchange}{middle}{last}-{line:0000}";
}

// ---------------------------------------------------------------- Identifiers

/// <summary>US SSN format <c>ddd-dd-dddd</c>.</summary>
public static string Ssn(Random rng)
{
    // Real SSA reserves ranges; we keep it random but in valid syntactic space.
    int first;
    // Redraws until the first group is not 666; once padded, the range gives 001 to 899.
    do
    {
        first = rng.Next(1, 900);
    } while (first == 666);

    // The middle group runs from 01 to 99 and the last from 0001 to 9999, so neither group is ever
    // all zeros.
    int second = rng.Next(1, 100);
    int third = rng.Next(1, 10000);
    return $"{first:000}-{second:00}-{third:0000}";
}

/// <summary>
/// Returns a Luhn-valid card number built from a known prefix and length.
/// Useful for QA on payment-validation logic.
/// </summary>
public static string CreditCard(Random rng)
{
    (string prefix, int numberLength) entry = LabelTables.LabelLengths[rng.Next(LabelTables.LabelLengths.Length)];
    // The chosen entry pairs a prefix with the card's total digit count; each prefix character
    // becomes a digit value by subtracting '0'.
    string prefix = entry.prefix;
    int numberLength = entry.numberLength;

    // Build the leading digits, then choose a Luhn check digit so the PAN is
    // both syntactically valid and passes any frontend Luhn validation.
    List<int> digits = new List<int>(numberLength);
    foreach (char ch in prefix)
    {
        digits.Add(ch - '0');
    }

    // Random digits fill the number to one short of the total so that the check digit completes
    // the length; a two-digit prefix with a total of 16 leaves 13 random digits.
    while (digits.Count < numberLength - 1)
    {
        digits.Add(rng.Next(10));
    }

    int check = LuhnCheckDigit(digits);
    digits.Add(check);

    // 15-digit numbers format as 4-6-5; everyone else in groups of 4.
    return FormatPlastic(digits);
}

/// <summary>
/// Computes the check digit that makes <paramref name="leading"/> a
/// valid Luhn PAN when appended.
/// </summary>
public static int LuhnCheckDigit(IList<int> leading)
{
    int sum = 0;
    bool doubleNext = true; // the rightmost leading digit is doubled because the check goes to the right
    for (int i = leading.Count - 1; i >= 0; i--)
    {
        int digit = leading[i];
        if (doubleNext)
        {
            digit *= 2;
            // Doubling gives at most 18, and subtracting 9 equals adding its two digits, so 8
            // doubled to 16 becomes 7.
            if (digit > 9)
            {
                digit -= 9;
            }
        }

        sum += digit;
        doubleNext = !doubleNext;
    }

    // The outer % 10 turns a remainder of 0 into check digit 0 instead of 10. Example: the leading
    // digits 7992739871 sum to 67 after doubling, so the check digit is (10 - 7) % 10 = 3.
    return (10 - (sum % 10)) % 10;
}

/// <summary>Determines whether <paramref name="digits"/> passes the ISO/IEC 7812 Luhn checksum.</summary>
public static bool IsLuhnValid(string digits)
{
    int sum = 0;
    // Unlike in LuhnCheckDigit, the rightmost digit here is the check digit itself, so it is not
    // doubled.
    bool alternate = false;
    for (int i = digits.Length - 1; i >= 0; i--)
    {
        char ch = digits[i];
        // Separators such as the dashes from FormatPlastic are skipped without flipping the
        // doubling state, so a formatted card number checks the same as a bare one.
        if (!char.IsDigit(ch))
        {
            continue;
        }

        int n = ch - '0';
        if (alternate)
        {
            n *= 2;
            if (n > 9)
            {
                n -= 9;
            }
        }

        sum += n;
        alternate = !alternate;
    }

    // An empty string, or one with no digits, sums to 0 and so counts as valid.
    return sum % 10 == 0;
}

// ---------------------------------------------------------------- Business

public static string Company(Random rng) => $"{Choice(rng, LabelTables.LabelSetEleven)} {Choice(rng, LabelTables.LabelSetTwelve)}";

public static string JobTitle(Random rng) => Choice(rng, LabelTables.LabelSetThirteen);

public static string Url(Random rng)
{
    // One draw in four gives http and the rest give https.
    string proto = rng.Next(4) == 0 ? "http" : "https";
    // The host reuses a LabelSetEleven entry, the same set that supplies the first word of
    // Company, lower-cased.
    string root = Choice(rng, LabelTables.LabelSetEleven).ToLowerInvariant();
    string ext = Choice(rng, LabelTables.LabelSetTen);
    return $"{proto}://{root}.{ext}";
}

// ---------------------------------------------------------------- Network

public static string IpAddress(Random rng)
{
    // First octet stays below the multicast range.
    int a = rng.Next(1, 224);
    int b = rng.Next(0, 256);
    int c = rng.Next(0, 256);
    // The last octet avoids 0 and 255, and the first octet runs from 1 to 223.
    int d = rng.Next(1, 255);
    return $"{a}.{b}.{c}.{d}";
}

public static string Uuid(Random rng)
{
    byte[] bytes = new byte[16];
    rng.NextBytes(bytes);

    // RFC 4122 v4: version nibble = 0100, variant nibble = 10xx.
    bytes[6] = (byte)((bytes[6] & 0x0F) | 0x40);
    // Keeping the top two bits at 10 makes the 17th hex digit 8, 9, a or b.
    bytes[8] = (byte)((bytes[8] & 0x3F) | 0x80);

    StringBuilder sb = new StringBuilder(36);

    for (int i = 0; i < 16; i++)
    {
        // Dashes go before bytes 4, 6, 8 and 10, giving lowercase groups of 8, 4, 4, 4 and 12 hex
        // digits, 36 characters in all.
        if (i is 4 or 6 or 8 or 10)
        {
            sb.Append('-');
        }

        sb.Append(bytes[i].ToString("x2", CultureInfo.InvariantCulture));
    }

    return sb.ToString();
}

public static string MacAddress(Random rng)
{
    byte[] mac = new byte[6];
    rng.NextBytes(mac);

    // Locally-administered unicast: bit 1 of first byte set, bit 0 cleared.
    mac[0] = (byte)((mac[0] & 0xFE) | 0x02);

    // Six uppercase hex pairs joined by colons; the first pair always has bit 1 set and bit 0
    // clear.
    return string.Join(':', mac.Select(b => b.ToString("X2", CultureInfo.InvariantCulture)));
}

public static string Iban(Random rng)
{
    // Synthetic IBAN — the check digits and the account number are random.
    string country = Choice(rng, new[] { "DE", "FR", "IT", "GB", "NL", "ES", "SE" });
    // Fourteen independent random digits form the account part.
    string account = string.Concat(Enumerable.Range(0, 14).Select(_ => rng.Next(10).ToString(CultureInfo.InvariantCulture)));
    int check = rng.Next(10, 100);
    // The result is the resolved prefix string, then two check digits from 10 to 99, then the
    // country code, then the 14 digits.
    return $"{StringResolver.GetString(1332310514)}{check:00}{country}{account}";
}

public static string HexColor(Random rng)
{
    // The exclusive bound 0x1000000 covers 0 to 0xFFFFFF, and X6 pads to six uppercase hex digits,
    // so 255 prints as #0000FF.
    return $"#{rng.Next(0x1000000):X6}";
}

// ---------------------------------------------------------------- Spatial / Time

/// <summary>Decimal latitude in <c>[-90, 90]</c>.</summary>
public static string Latitude(Random rng)
{
    // NextDouble lies in [0, 1), so the raw value is at least -90 and below 90; it is printed with
    // six decimals.
    double raw = (rng.NextDouble() * 180.0) - 90.0;
    return raw.ToString("F6", CultureInfo.InvariantCulture);
}

/// <summary>Decimal longitude in <c>[-180, 180]</c>.</summary>
public static string Longitude(Random rng)
{
    // The same scaling over 360 degrees gives a value of at least -180 and below 180.
    double raw = (rng.NextDouble() * 360.0) - 180.0;
    return raw.ToString("F6", CultureInfo.InvariantCulture);
}

/// <summary>Calendar date between 18 and 90 years ago (ISO 8601 <c>yyyy-MM-dd</c>).</summary>
public static string DateOfBirth(Random rng)
{
    // Depends on today's UTC date, so even a seeded Generate gives different dates on different
    // days.
    DateTime today = DateTime.UtcNow.Date;
    // The years back run from 18 to 89 and up to 364 more days are taken off, so the date falls
    // between 18 and just under 90 years ago.
    DateTime anchor = today.AddYears(-rng.Next(18, 90));
    DateTime dob = anchor.AddDays(-rng.Next(0, 365));
    return dob.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture);
}

// ---------------------------------------------------------------- Internals

private static string Choice(Random rng, string[] list) => list[rng.Next(list.Length)];

/// <summary>
/// Only exactly 15 digits get the 4-6-5 grouping; any other count is split every four digits from
/// the left, so 16 digits become 4-4-4-4 and 19 become 4-4-4-4-3.
/// </summary>
private static string FormatPlastic(List<int> digits)
{
    StringBuilder sb = new StringBuilder();
    if (digits.Count == 15)
    {
        AppendDigits(sb, digits, 0, 4);
        sb.Append('-');
        AppendDigits(sb, digits, 4, 6);
        sb.Append('-');
        AppendDigits(sb, digits, 10, 5);
    }
    else
    {
        for (int i = 0; i < digits.Count; i++)
        {
            if (i > 0 && i % 4 == 0)
            {
                sb.Append('-');
            }

            sb.Append((char)('0' + digits[i]));
        }
    }

    return sb.ToString();
}

private static void AppendDigits(StringBuilder sb, List<int> digits, int start, int count)
{
    for (int i = 0; i < count; i++)
    {
        // Digits are stored as values from 0 to 9 and turned back into characters by adding '0'.
        sb.Append((char)('0' + digits[start + i]));
    }
}
}
