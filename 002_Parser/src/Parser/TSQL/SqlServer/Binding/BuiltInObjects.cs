/*
 * Builds a new list on each call to Populate: one parent context entry per named group, each
 * holding one child entry per string in a static array. Every name comes from GetString. The array
 * entries are resolved once, while the static fields initialise, and the group names are resolved
 * again on every call. Populate passes a one-field struct holding the list to AddRow by reference.
 * AddRow tags the parent Schema and Context, tags each child BuiltIn and Function, and appends the
 * parent only after its children, so rows come out in call order and several arrays back more than
 * one row.
 */
using System.Collections.Generic;
using System.Runtime.InteropServices;

using Meta;

using Parser.Base.Binding;

using Parser.TSQL.SqlServer;

using static Parser.Base.ContextType;
using static Parser.Base.ResolvedKind;
using static StringResolver;

namespace Parser.TSQL.SqlServer.Binding;

/// <summary>
/// Holds only static data and static methods, so an instance carries no state and Populate is
/// reached through the type. The GroupN initialisers run before the first use of these static
/// fields. If GetString throws during that run, the first use fails with a
/// TypeInitializationException, and the type stays unusable for the rest of the process.
/// </summary>
public class BuiltInObjects
{
	/// <summary>
	/// Each GroupN array lists the child names for one or more rows built by Populate. AddRow only
	/// reads these arrays, so the strings resolved here are shared by every call. Group1 has 29
	/// entries and Group307 repeats them entry for entry; Group33, Group34, Group153 and Group186
	/// contain all 29 as well. Each of these is a separate array, so an edit here reaches none of
	/// the others.
	/// </summary>
	private static readonly string[] Group1 = new string[]
	{
		GetString(-322494227), GetString(-322491668), GetString(-322493444), GetString(-322493460), GetString(-322493671), GetString(-322493692), GetString(-322526083), GetString(-322493643), GetString(-322493655), GetString(-322493614), GetString(-322493632), GetString(-322493587), GetString(-322493799), GetString(-322493817), GetString(-322493771), GetString(-322493791), GetString(-322493747), GetString(-322493711), GetString(-322493930), GetString(-322493890), GetString(-322493912), GetString(-322493872), GetString(-322493832), GetString(-322493851), GetString(-322493035), GetString(-322496415), GetString(-322495611), GetString(-322495582), GetString(-322495548)
	};

	/// <summary>
	/// These 12 entries, in this order, are repeated exactly by Group194 and Group309. They also
	/// open Group5, Group24, Group68, Group125, Group132, Group137, Group179, Group180, Group206,
	/// Group236, Group262, Group275, Group312, Group316 and Group333, and Group231 starts with the
	/// first ten of them. Every one of those is its own array, so adding or removing a name here
	/// changes only the row built from Group2.
	/// </summary>
	private static readonly string[] Group2 = new string[]
	{
		GetString(-322491668), GetString(-322494227), GetString(-322494146), GetString(-322496399), GetString(-322495517), GetString(-322527940), GetString(-322493330), GetString(-322491828), GetString(-322491804), GetString(-322495734), GetString(-322495690), GetString(-322495707)
	};

	/// <summary>
	/// 21 entries, repeated entry for entry by Group198 and Group310, so the three rows built from
	/// them get identical children under different second name parts. Group192 reuses the first
	/// eleven entries with GetString(-322648344) inserted in second place.
	/// </summary>
	private static readonly string[] Group3 = new string[]
	{
		GetString(-322494227), GetString(-322491668), GetString(-322495829), GetString(-322493460), GetString(-322493671), GetString(-322493692), GetString(-322526083), GetString(-322493643), GetString(-322495786), GetString(-322495802), GetString(-322495758), GetString(-322493890), GetString(-322495974), GetString(-322493912), GetString(-322495994), GetString(-322493614), GetString(-322495948), GetString(-322495906), GetString(-322495931), GetString(-322495899), GetString(-322495100)
	};

	/// <summary>
	/// 10 entries. Group271 is this list plus two more, Group311 is this list without its last
	/// entry, and Group252 keeps the first four plus GetString(-322495140).
	/// </summary>
	private static readonly string[] Group4 = new string[]
	{
		GetString(-322494227), GetString(-322524600), GetString(-322496223), GetString(-322495014), GetString(-322494977), GetString(-322494999), GetString(-322495221), GetString(-322495177), GetString(-322495140), GetString(-322495106)
	};

	/// <summary>
	/// Group2's 12 entries followed by six more, 18 in all. Group312 holds the same 18 in the same
	/// order, and Group333 is these 18 plus three further entries.
	/// </summary>
	private static readonly string[] Group5 = new string[]
	{
		GetString(-322491668), GetString(-322494227), GetString(-322494146), GetString(-322496399), GetString(-322495517), GetString(-322527940), GetString(-322493330), GetString(-322491828), GetString(-322491804), GetString(-322495734), GetString(-322495690), GetString(-322495707), GetString(-322493791), GetString(-322496181), GetString(-322495136), GetString(-322496370), GetString(-322495354), GetString(-322495314)
	};

	private static readonly string[] Group6 = new string[]
	{
		GetString(-322495669), GetString(-322527940), GetString(-322493330), GetString(-322495632), GetString(-322492530), GetString(-322495841), GetString(-322495859), GetString(-322495814)
	};

	/// <summary>
	/// Group7 to Group11 all contain GetString(-322495279), as do Group191, Group237 and Group330.
	/// Beyond that key the arrays share little, so each is maintained on its own.
	/// </summary>
	private static readonly string[] Group7 = new string[]
	{
		GetString(-322491668), GetString(-322494146), GetString(-322495279), GetString(-322495233), GetString(-322495250), GetString(-322495461), GetString(-322495487), GetString(-322491828), GetString(-322491804), GetString(-322495442)
	};

	private static readonly string[] Group8 = new string[]
	{
		GetString(-322495279), GetString(-322491668), GetString(-322495400), GetString(-322495414)
	};

	/// <summary>
	/// Group237 is this list with GetString(-322495177), the fifth entry, left out; the other five
	/// keep their order.
	/// </summary>
	private static readonly string[] Group9 = new string[]
	{
		GetString(-322494227), GetString(-322495279), GetString(-322495364), GetString(-322495383), GetString(-322495177), GetString(-322495140)
	};

	private static readonly string[] Group10 = new string[]
	{
		GetString(-322495279), GetString(-322494573)
	};

	private static readonly string[] Group11 = new string[]
	{
		GetString(-322495279), GetString(-322495364), GetString(-322494540), GetString(-322494500), GetString(-322494522), GetString(-322494472)
	};

	private static readonly string[] Group12 = new string[]
	{
		GetString(-322491668), GetString(-322494146), GetString(-322494694), GetString(-322494718), GetString(-322494684), GetString(-322494653), GetString(-322494608), GetString(-322494624), GetString(-322490913), GetString(-322494835), GetString(-322494845), GetString(-322494800), GetString(-322494815), GetString(-322494769), GetString(-322494725), GetString(-322494951)
	};

	private static readonly string[] Group13 = new string[]
	{
		GetString(-322494336), GetString(-322494924), GetString(-322494342)
	};

	private static readonly string[] Group14 = new string[]
	{
		GetString(-322494884), GetString(-322494902), GetString(-322494853), GetString(-322494876), GetString(-322498154), GetString(-322498114), GetString(-322498083), GetString(-322491771), GetString(-322498052)
	};

	private static readonly string[] Group15 = new string[]
	{
		GetString(-322494336), GetString(-322494884), GetString(-322498067), GetString(-322498276), GetString(-322498285), GetString(-322498241), GetString(-322498222)
	};

	/// <summary>
	/// These eight entries open Group17 in the same order. The row for Group17 is added right after
	/// this one, so the later row's children include every child of this one.
	/// </summary>
	private static readonly string[] Group16 = new string[]
	{
		GetString(-322494336), GetString(-322491668), GetString(-322498192), GetString(-322498402), GetString(-322498426), GetString(-322498392), GetString(-322498353), GetString(-322498323)
	};

	/// <summary>
	/// Group16's eight entries followed by sixteen more, 24 in all.
	/// </summary>
	private static readonly string[] Group17 = new string[]
	{
		GetString(-322494336), GetString(-322491668), GetString(-322498192), GetString(-322498402), GetString(-322498426), GetString(-322498392), GetString(-322498353), GetString(-322498323), GetString(-322528240), GetString(-322498556), GetString(-322498511), GetString(-322498465), GetString(-322498483), GetString(-322498442), GetString(-322498459), GetString(-322497651), GetString(-322497573), GetString(-322497595), GetString(-322438046), GetString(-322539946), GetString(-322438929), GetString(-322439071), GetString(-322497552), GetString(-322497560)
	};

	/// <summary>
	/// Group18 and Group19 begin with the same key, GetString(-322497568), which also appears
	/// inside Group67; their other entries differ.
	/// </summary>
	private static readonly string[] Group18 = new string[]
	{
		GetString(-322497568), GetString(-322497775), GetString(-322497736)
	};

	private static readonly string[] Group19 = new string[]
	{
		GetString(-322497568), GetString(-322494336), GetString(-322497697), GetString(-322497723), GetString(-322497685), GetString(-322497893), GetString(-322497914), GetString(-322497874), GetString(-322497837), GetString(-322497793), GetString(-322497820), GetString(-322498034), GetString(-322498005), GetString(-322497983), GetString(-322497128), GetString(-322491828), GetString(-322491804), GetString(-322497108), GetString(-322497066), GetString(-322497030), GetString(-322497249), GetString(-322497270)
	};

	private static readonly string[] Group20 = new string[]
	{
		GetString(-322491668), GetString(-322527940), GetString(-322493330), GetString(-322494022)
	};

	/// <summary>
	/// Nine of these 17 entries also occur in Group12, in a different order; the other eight appear
	/// only here of the two.
	/// </summary>
	private static readonly string[] Group21 = new string[]
	{
		GetString(-322491668), GetString(-322497230), GetString(-322494146), GetString(-322494718), GetString(-322494684), GetString(-322497185), GetString(-322497156), GetString(-322497174), GetString(-322494835), GetString(-322494845), GetString(-322497389), GetString(-322497403), GetString(-322497357), GetString(-322494653), GetString(-322494815), GetString(-322497376), GetString(-322490913)
	};

	private static readonly string[] Group22 = new string[]
	{
		GetString(-322491849), GetString(-322497341), GetString(-322497304), GetString(-322497517), GetString(-322497487)
	};

	private static readonly string[] Group23 = new string[]
	{
		GetString(-322494227), GetString(-322497454), GetString(-322497424), GetString(-322496612), GetString(-322496634)
	};

	/// <summary>
	/// Group2's 12 entries followed by seven more, 19 in all. Group68 also extends Group2 with
	/// GetString(-322496516), GetString(-322524600) and GetString(-322496537), all three of which
	/// are among these seven.
	/// </summary>
	private static readonly string[] Group24 = new string[]
	{
		GetString(-322491668), GetString(-322494227), GetString(-322494146), GetString(-322496399), GetString(-322495517), GetString(-322527940), GetString(-322493330), GetString(-322491828), GetString(-322491804), GetString(-322495734), GetString(-322495690), GetString(-322495707), GetString(-322492651), GetString(-322496594), GetString(-322496557), GetString(-322496516), GetString(-322524600), GetString(-322494999), GetString(-322496537)
	};

	private static readonly string[] Group25 = new string[]
	{
		GetString(-322495899), GetString(-322496751), GetString(-322496716), GetString(-322495931)
	};

	private static readonly string[] Group26 = new string[]
	{
		GetString(-322491668), GetString(-322495899), GetString(-322491828), GetString(-322491804)
	};

	private static readonly string[] Group27 = new string[]
	{
		GetString(-322491668), GetString(-322496751), GetString(-322491828), GetString(-322491804), GetString(-322496674), GetString(-322496704), GetString(-322496653), GetString(-322496880)
	};

	private static readonly string[] Group28 = new string[]
	{
		GetString(-322493012), GetString(-322493444), GetString(-322492962), GetString(-322528240), GetString(-322527940), GetString(-322492982), GetString(-322492932), GetString(-322492950), GetString(-322493055)
	};

	private static readonly string[] Group29 = new string[]
	{
		GetString(-322494227), GetString(-322494435), GetString(-322493159), GetString(-322493184), GetString(-322496975), GetString(-322491771), GetString(-322496937), GetString(-322493061), GetString(-322493080), GetString(-322493289)
	};

	private static readonly string[] Group30 = new string[]
	{
		GetString(-322493055), GetString(-322493012), GetString(-322493444), GetString(-322493309), GetString(-322528240), GetString(-322493264), GetString(-322493220), GetString(-322493236), GetString(-322493188), GetString(-322493202), GetString(-322496897), GetString(-322493437), GetString(-322493403), GetString(-322493357), GetString(-322493375), GetString(-322492950), GetString(-322496925), GetString(-322500210), GetString(-322500166)
	};

	/// <summary>
	/// Group31, Group32, Group196 and Group197 each hold three entries starting with
	/// GetString(-322494227). They differ only in the second key, GetString(-322493444) or
	/// GetString(-322495829), and the third, GetString(-322493671) or GetString(-322493912), giving
	/// the four combinations.
	/// </summary>
	private static readonly string[] Group31 = new string[]
	{
		GetString(-322494227), GetString(-322493444), GetString(-322493671)
	};

	private static readonly string[] Group32 = new string[]
	{
		GetString(-322494227), GetString(-322493444), GetString(-322493912)
	};

	/// <summary>
	/// Group1's first 27 entries, then 13 more that include Group1's last two, 40 in all, so every
	/// Group1 entry is also here. Group34 and Group153 start with these same 40 entries, and
	/// Group186 contains all of them too.
	/// </summary>
	private static readonly string[] Group33 = new string[]
	{
		GetString(-322494227), GetString(-322491668), GetString(-322493444), GetString(-322493460), GetString(-322493671), GetString(-322493692), GetString(-322526083), GetString(-322493643), GetString(-322493655), GetString(-322493614), GetString(-322493632), GetString(-322493587), GetString(-322493799), GetString(-322493817), GetString(-322493771), GetString(-322493791), GetString(-322493747), GetString(-322493711), GetString(-322493930), GetString(-322493890), GetString(-322493912), GetString(-322493872), GetString(-322493832), GetString(-322493851), GetString(-322493035), GetString(-322496415), GetString(-322495611), GetString(-322495948), GetString(-322495906), GetString(-322495931), GetString(-322495899), GetString(-322495100), GetString(-322496896), GetString(-322496848), GetString(-322496864), GetString(-322496815), GetString(-322496773), GetString(-322495582), GetString(-322495548), GetString(-322497004)
	};

	/// <summary>
	/// Group33's 40 entries followed by three more, 43 in all.
	/// </summary>
	private static readonly string[] Group34 = new string[]
	{
		GetString(-322494227), GetString(-322491668), GetString(-322493444), GetString(-322493460), GetString(-322493671), GetString(-322493692), GetString(-322526083), GetString(-322493643), GetString(-322493655), GetString(-322493614), GetString(-322493632), GetString(-322493587), GetString(-322493799), GetString(-322493817), GetString(-322493771), GetString(-322493791), GetString(-322493747), GetString(-322493711), GetString(-322493930), GetString(-322493890), GetString(-322493912), GetString(-322493872), GetString(-322493832), GetString(-322493851), GetString(-322493035), GetString(-322496415), GetString(-322495611), GetString(-322495948), GetString(-322495906), GetString(-322495931), GetString(-322495899), GetString(-322495100), GetString(-322496896), GetString(-322496848), GetString(-322496864), GetString(-322496815), GetString(-322496773), GetString(-322495582), GetString(-322495548), GetString(-322497004), GetString(-322524600), GetString(-322494999), GetString(-322500186)
	};

	private static readonly string[] Group35 = new string[]
	{
		GetString(-322500139), GetString(-322491668), GetString(-322506442), GetString(-322500100), GetString(-322500114), GetString(-322500128), GetString(-322494089), GetString(-322500337), GetString(-322500292)
	};

	private static readonly string[] Group36 = new string[]
	{
		GetString(-322500310), GetString(-322500272), GetString(-322500230), GetString(-322500247), GetString(-322500465), GetString(-322500429), GetString(-322500448), GetString(-322491771), GetString(-322498052), GetString(-322500397), GetString(-322500415), GetString(-322494146), GetString(-322500377), GetString(-322500594), GetString(-322500568), GetString(-322500539), GetString(-322500502), GetString(-322499687), GetString(-322499707), GetString(-322499667), GetString(-322499629), GetString(-322499590), GetString(-322499810), GetString(-322499832), GetString(-322499802), GetString(-322499769), GetString(-322499736), GetString(-322491719)
	};

	/// <summary>
	/// All three entries also occur in Group36: the first two as its fifth and sixth entries, the
	/// third near its end.
	/// </summary>
	private static readonly string[] Group37 = new string[]
	{
		GetString(-322500465), GetString(-322500429), GetString(-322499736)
	};

	private static readonly string[] Group38 = new string[]
	{
		GetString(-322499944), GetString(-322491668), GetString(-322500247), GetString(-322499962), GetString(-322499919), GetString(-322491719)
	};

	/// <summary>
	/// Group47 holds the same seven entries in the same order, so the rows for Group39 and Group47
	/// get identical children. Group66 has the same seven plus GetString(-322494146), with the
	/// first two swapped.
	/// </summary>
	private static readonly string[] Group39 = new string[]
	{
		GetString(-322499881), GetString(-322491668), GetString(-322499901), GetString(-322491828), GetString(-322491804), GetString(-322499863), GetString(-322500073)
	};

	/// <summary>
	/// The last four entries are also the last four of Group181. The first three open Group59,
	/// Group249 and Group234 as well, and Group230 holds the first two in reverse order.
	/// </summary>
	private static readonly string[] Group40 = new string[]
	{
		GetString(-322527719), GetString(-322500005), GetString(-322500024), GetString(-322494653), GetString(-322499973), GetString(-322499992), GetString(-322499182)
	};

	private static readonly string[] Group41 = new string[]
	{
		GetString(-322500089), GetString(-322491668), GetString(-322500043), GetString(-322528240), GetString(-322500056), GetString(-322494013)
	};

	/// <summary>
	/// These six entries open Group133 and Group202 in the same order. Group133 adds four more and
	/// Group202 adds GetString(-322648523).
	/// </summary>
	private static readonly string[] Group42 = new string[]
	{
		GetString(-322491668), GetString(-322492530), GetString(-322527940), GetString(-322493330), GetString(-322637608), GetString(-322499736)
	};

	private static readonly string[] Group43 = new string[]
	{
		GetString(-322499137), GetString(-322499105), GetString(-322499127), GetString(-322499087), GetString(-322499099), GetString(-322500024), GetString(-322499309), GetString(-322499326), GetString(-322499287), GetString(-322499246)
	};

	private static readonly string[] Group44 = new string[]
	{
		GetString(-322499259), GetString(-322499137), GetString(-322491828), GetString(-322491804), GetString(-322499208), GetString(-322499223)
	};

	/// <summary>
	/// These four entries, in this order, open Group62, which adds eighteen more. Group46 holds
	/// them after GetString(-322491668) and adds two of its own.
	/// </summary>
	private static readonly string[] Group45 = new string[]
	{
		GetString(-322499440), GetString(-322499396), GetString(-322499419), GetString(-322499376)
	};

	private static readonly string[] Group46 = new string[]
	{
		GetString(-322491668), GetString(-322499440), GetString(-322499396), GetString(-322499419), GetString(-322499376), GetString(-322499336), GetString(-322499347)
	};

	private static readonly string[] Group47 = new string[]
	{
		GetString(-322499881), GetString(-322491668), GetString(-322499901), GetString(-322491828), GetString(-322491804), GetString(-322499863), GetString(-322500073)
	};

	/// <summary>
	/// Group242 holds the same five entries in the same order. Group49 and Group243 both start with
	/// these five.
	/// </summary>
	private static readonly string[] Group48 = new string[]
	{
		GetString(-322499557), GetString(-322491336), GetString(-322491668), GetString(-322526034), GetString(-322526367)
	};

	/// <summary>
	/// Group48's five entries followed by four more, 9 in all. Group243 stops after the first two
	/// of those four, at 7 entries.
	/// </summary>
	private static readonly string[] Group49 = new string[]
	{
		GetString(-322499557), GetString(-322491336), GetString(-322491668), GetString(-322526034), GetString(-322526367), GetString(-322499582), GetString(-322499534), GetString(-322499490), GetString(-322499499)
	};

	/// <summary>
	/// Group244 holds the same four entries in the same order.
	/// </summary>
	private static readonly string[] Group50 = new string[]
	{
		GetString(-322499557), GetString(-322494227), GetString(-322491668), GetString(-322506442)
	};

	/// <summary>
	/// 7 entries. Group245 is the first five, so it drops GetString(-322499490) and
	/// GetString(-322498662).
	/// </summary>
	private static readonly string[] Group51 = new string[]
	{
		GetString(-322499557), GetString(-322500073), GetString(-322491668), GetString(-322526034), GetString(-322526367), GetString(-322499490), GetString(-322498662)
	};

	/// <summary>
	/// Group187 is this whole list with GetString(-322491849) in front and GetString(-322499881) at
	/// the end, 31 entries against these 29.
	/// </summary>
	private static readonly string[] Group52 = new string[]
	{
		GetString(-322495400), GetString(-322498656), GetString(-322527940), GetString(-322493330), GetString(-322492530), GetString(-322491668), GetString(-322494022), GetString(-322491771), GetString(-322498052), GetString(-322498608), GetString(-322498617), GetString(-322498570), GetString(-322498581), GetString(-322498800), GetString(-322493851), GetString(-322498753), GetString(-322498777), GetString(-322498738), GetString(-322498689), GetString(-322498706), GetString(-322498918), GetString(-322498937), GetString(-322498901), GetString(-322498868), GetString(-322498831), GetString(-322499046), GetString(-322499071), GetString(-322499029), GetString(-322498993)
	};

	private static readonly string[] Group53 = new string[]
	{
		GetString(-322491849), GetString(-322498948), GetString(-322498967), GetString(-322502259)
	};

	private static readonly string[] Group54 = new string[]
	{
		GetString(-322502230), GetString(-322502179), GetString(-322502146), GetString(-322502161)
	};

	private static readonly string[] Group55 = new string[]
	{
		GetString(-322521988), GetString(-322502379), GetString(-322502344)
	};

	private static readonly string[] Group56 = new string[]
	{
		GetString(-322502359), GetString(-322502230), GetString(-322502318), GetString(-322502282), GetString(-322502300), GetString(-322502511)
	};

	private static readonly string[] Group57 = new string[]
	{
		GetString(-322491849), GetString(-322502468), GetString(-322502487), GetString(-322502445), GetString(-322502410), GetString(-322502429), GetString(-322502647), GetString(-322502613), GetString(-322502580), GetString(-322502550), GetString(-322501750), GetString(-322501713), GetString(-322501684), GetString(-322501647), GetString(-322501869), GetString(-322501842), GetString(-322501805), GetString(-322501778), GetString(-322501995), GetString(-322501963), GetString(-322501932)
	};

	/// <summary>
	/// Starts with Group121's ten entries and adds eight, 18 in all. Group256 has the same ten with
	/// seven additions, five of which also end this list.
	/// </summary>
	private static readonly string[] Group58 = new string[]
	{
		GetString(-322491668), GetString(-322501900), GetString(-322494146), GetString(-322501918), GetString(-322502123), GetString(-322527940), GetString(-322493330), GetString(-322491771), GetString(-322498052), GetString(-322502143), GetString(-322528805), GetString(-322502103), GetString(-322502055), GetString(-322502019), GetString(-322502041), GetString(-322497230), GetString(-322501238), GetString(-322501199)
	};

	/// <summary>
	/// Group249 holds the same ten entries in the same order.
	/// </summary>
	private static readonly string[] Group59 = new string[]
	{
		GetString(-322527719), GetString(-322500005), GetString(-322500024), GetString(-322499309), GetString(-322501167), GetString(-322501132), GetString(-322527940), GetString(-322501349), GetString(-322491771), GetString(-322498052)
	};

	private static readonly string[] Group60 = new string[]
	{
		GetString(-322491668), GetString(-322494146), GetString(-322527940), GetString(-322493330), GetString(-322501371), GetString(-322491828), GetString(-322491804), GetString(-322501333), GetString(-322494835), GetString(-322501295), GetString(-322501251), GetString(-322501277), GetString(-322501502), GetString(-322501466), GetString(-322501430)
	};

	private static readonly string[] Group61 = new string[]
	{
		GetString(-322501408), GetString(-322501628)
	};

	private static readonly string[] Group62 = new string[]
	{
		GetString(-322499440), GetString(-322499396), GetString(-322499419), GetString(-322499376), GetString(-322501593), GetString(-322501551), GetString(-322501517), GetString(-322500716), GetString(-322500682), GetString(-322500644), GetString(-322500611), GetString(-322500637), GetString(-322500856), GetString(-322500822), GetString(-322500793), GetString(-322500970), GetString(-322500953), GetString(-322500870), GetString(-322501092), GetString(-322501061), GetString(-322501027), GetString(-322501000)
	};

	private static readonly string[] Group63 = new string[]
	{
		GetString(-322491849), GetString(-322635369), GetString(-322635389), GetString(-322635343), GetString(-322635305), GetString(-322635268), GetString(-322635489)
	};

	/// <summary>
	/// Group251 holds the same two entries in the same order.
	/// </summary>
	private static readonly string[] Group64 = new string[]
	{
		GetString(-322635512), GetString(-322635472)
	};

	/// <summary>
	/// Shares its first three entries with Group35, then adds two of its own.
	/// </summary>
	private static readonly string[] Group65 = new string[]
	{
		GetString(-322500139), GetString(-322491668), GetString(-322506442), GetString(-322637685), GetString(-322637647)
	};

	/// <summary>
	/// The seven entries of Group39 plus GetString(-322494146) in third place, with Group39's first
	/// two swapped.
	/// </summary>
	private static readonly string[] Group66 = new string[]
	{
		GetString(-322491668), GetString(-322499881), GetString(-322494146), GetString(-322499901), GetString(-322491828), GetString(-322491804), GetString(-322499863), GetString(-322500073)
	};

	private static readonly string[] Group67 = new string[]
	{
		GetString(-322491668), GetString(-322491849), GetString(-322635434), GetString(-322497685), GetString(-322491828), GetString(-322635393), GetString(-322493655), GetString(-322635419), GetString(-322635629), GetString(-322498800), GetString(-322635590), GetString(-322635611), GetString(-322491771), GetString(-322498052), GetString(-322635571), GetString(-322635527), GetString(-322635745), GetString(-322635719), GetString(-322635688), GetString(-322635660), GetString(-322634864), GetString(-322634819), GetString(-322634845), GetString(-322634808), GetString(-322634774), GetString(-322634996), GetString(-322634974), GetString(-322634940), GetString(-322634912), GetString(-322635134), GetString(-322635091), GetString(-322635054), GetString(-322635016), GetString(-322635037), GetString(-322635201), GetString(-322635170), GetString(-322635200), GetString(-322635165), GetString(-322634306), GetString(-322634336), GetString(-322634298), GetString(-322634258), GetString(-322634474), GetString(-322634441), GetString(-322634417), GetString(-322495690), GetString(-322634377), GetString(-322493711), GetString(-322634397), GetString(-322634612), GetString(-322634574), GetString(-322634536), GetString(-322634560), GetString(-322634515), GetString(-322634733), GetString(-322634700), GetString(-322634719), GetString(-322634676), GetString(-322497568), GetString(-322494924), GetString(-322634646), GetString(-322501466), GetString(-322501502), GetString(-322633835), GetString(-322633810), GetString(-322633781), GetString(-322633745), GetString(-322633971), GetString(-322633935), GetString(-322633889), GetString(-322633914), GetString(-322633888), GetString(-322634103), GetString(-322634069), GetString(-322633992), GetString(-322634209), GetString(-322634184), GetString(-322634154), GetString(-322634134), GetString(-322637425), GetString(-322637395), GetString(-322637362), GetString(-322637327), GetString(-322637561), GetString(-322637535), GetString(-322637442), GetString(-322637668)
	};

	/// <summary>
	/// Group2's 12 entries followed by three more, 15 in all.
	/// </summary>
	private static readonly string[] Group68 = new string[]
	{
		GetString(-322491668), GetString(-322494227), GetString(-322494146), GetString(-322496399), GetString(-322495517), GetString(-322527940), GetString(-322493330), GetString(-322491828), GetString(-322491804), GetString(-322495734), GetString(-322495690), GetString(-322495707), GetString(-322496516), GetString(-322524600), GetString(-322496537)
	};

	private static readonly string[] Group69 = new string[]
	{
		GetString(-322637623), GetString(-322637585), GetString(-322492530)
	};

	private static readonly string[] Group70 = new string[]
	{
		GetString(-322491668), GetString(-322506442)
	};

	private static readonly string[] Group71 = new string[]
	{
		GetString(-322637800), GetString(-322637817), GetString(-322637778), GetString(-322491771), GetString(-322637738), GetString(-322527940), GetString(-322637756), GetString(-322637711)
	};

	private static readonly string[] Group72 = new string[]
	{
		GetString(-322491668), GetString(-322494089), GetString(-322636906), GetString(-322502123)
	};

	private static readonly string[] Group73 = new string[]
	{
		GetString(-322491849), GetString(-322495400), GetString(-322636919), GetString(-322636876), GetString(-322636833), GetString(-322636803), GetString(-322637031), GetString(-322637007), GetString(-322636981), GetString(-322636959), GetString(-322637181), GetString(-322492397), GetString(-322494163)
	};

	private static readonly string[] Group74 = new string[]
	{
		GetString(-322494227), GetString(-322637152), GetString(-322637120), GetString(-322637087)
	};

	private static readonly string[] Group75 = new string[]
	{
		GetString(-322491849), GetString(-322495400), GetString(-322637249), GetString(-322637274), GetString(-322637228), GetString(-322637190), GetString(-322637205), GetString(-322636392), GetString(-322636407), GetString(-322636363), GetString(-322636322)
	};

	private static readonly string[] Group76 = new string[]
	{
		GetString(-322491849), GetString(-322636351), GetString(-322636317), GetString(-322636539), GetString(-322636507)
	};

	private static readonly string[] Group77 = new string[]
	{
		GetString(-322491849), GetString(-322634864), GetString(-322636424), GetString(-322636442), GetString(-322636652), GetString(-322636622), GetString(-322636584), GetString(-322636606), GetString(-322636566), GetString(-322636779), GetString(-322636742), GetString(-322636711), GetString(-322636733), GetString(-322636692), GetString(-322635893), GetString(-322635856), GetString(-322635825), GetString(-322635786), GetString(-322636003)
	};

	private static readonly string[] Group78 = new string[]
	{
		GetString(-322491849), GetString(-322495400), GetString(-322636030), GetString(-322635980), GetString(-322635942), GetString(-322635958), GetString(-322635913), GetString(-322636131), GetString(-322636100), GetString(-322636119), GetString(-322636081), GetString(-322636034), GetString(-322494227), GetString(-322494435), GetString(-322493055), GetString(-322636049), GetString(-322634719), GetString(-322636261), GetString(-322636282), GetString(-322636231), GetString(-322636247), GetString(-322636204), GetString(-322636164), GetString(-322636190), GetString(-322639472), GetString(-322639429), GetString(-322639453), GetString(-322639408), GetString(-322639366), GetString(-322639384), GetString(-322639591), GetString(-322639613), GetString(-322639570), GetString(-322639524), GetString(-322639545), GetString(-322639506), GetString(-322639716), GetString(-322639737), GetString(-322639696), GetString(-322639712), GetString(-322639667), GetString(-322639627), GetString(-322639843), GetString(-322639867), GetString(-322639827), GetString(-322639784), GetString(-322639799), GetString(-322639757), GetString(-322639776), GetString(-322638965), GetString(-322638924), GetString(-322638892)
	};

	private static readonly string[] Group79 = new string[]
	{
		GetString(-322493055), GetString(-322494227), GetString(-322494435), GetString(-322493159), GetString(-322638906), GetString(-322638869), GetString(-322639092), GetString(-322639059), GetString(-322639021), GetString(-322638987), GetString(-322639216), GetString(-322639189), GetString(-322639147), GetString(-322493220), GetString(-322492397), GetString(-322494163)
	};

	/// <summary>
	/// Group81 has the same run of four entries after GetString(-322491849), and both end with
	/// GetString(-322492397). Only this array holds GetString(-322638433), and only Group81 holds
	/// GetString(-322491526) and GetString(-322638418).
	/// </summary>
	private static readonly string[] Group80 = new string[]
	{
		GetString(-322491599), GetString(-322491849), GetString(-322639109), GetString(-322639337), GetString(-322639311), GetString(-322639287), GetString(-322638433), GetString(-322492397)
	};

	private static readonly string[] Group81 = new string[]
	{
		GetString(-322491599), GetString(-322491526), GetString(-322638418), GetString(-322491849), GetString(-322639109), GetString(-322639337), GetString(-322639311), GetString(-322639287), GetString(-322492397)
	};

	private static readonly string[] Group82 = new string[]
	{
		GetString(-322638376), GetString(-322638394), GetString(-322491849), GetString(-322638341), GetString(-322638360), GetString(-322638567), GetString(-322638586), GetString(-322638537), GetString(-322638556), GetString(-322638509), GetString(-322638527), GetString(-322491599), GetString(-322492397)
	};

	private static readonly string[] Group83 = new string[]
	{
		GetString(-322638481), GetString(-322638693), GetString(-322638716), GetString(-322638672), GetString(-322638626), GetString(-322638650), GetString(-322638609), GetString(-322638827), GetString(-322638795), GetString(-322638770), GetString(-322638725), GetString(-322492397)
	};

	/// <summary>
	/// All three entries also occur in Group85, in the same relative order.
	/// </summary>
	private static readonly string[] Group84 = new string[]
	{
		GetString(-322638748), GetString(-322637932), GetString(-322637896)
	};

	private static readonly string[] Group85 = new string[]
	{
		GetString(-322637913), GetString(-322637866), GetString(-322638748), GetString(-322493289), GetString(-322637932), GetString(-322637896), GetString(-322637882), GetString(-322637832), GetString(-322637850), GetString(-322492397)
	};

	private static readonly string[] Group86 = new string[]
	{
		GetString(-322491159), GetString(-322528300), GetString(-322527940), GetString(-322491500), GetString(-322638056), GetString(-322638078), GetString(-322638034), GetString(-322490378), GetString(-322638043), GetString(-322637993)
	};

	private static readonly string[] Group87 = new string[]
	{
		GetString(-322638056), GetString(-322491445), GetString(-322491124), GetString(-322491077), GetString(-322491102), GetString(-322491059), GetString(-322491019), GetString(-322491233), GetString(-322491254), GetString(-322491207), GetString(-322491170), GetString(-322491187), GetString(-322491139), GetString(-322491159), GetString(-322637993)
	};

	private static readonly string[] Group88 = new string[]
	{
		GetString(-322638056), GetString(-322527940), GetString(-322491668), GetString(-322491677)
	};

	private static readonly string[] Group89 = new string[]
	{
		GetString(-322491668), GetString(-322637993), GetString(-322638015)
	};

	private static readonly string[] Group90 = new string[]
	{
		GetString(-322491599), GetString(-322637968), GetString(-322638187), GetString(-322638208), GetString(-322638164), GetString(-322638120), GetString(-322501900), GetString(-322638141), GetString(-322638100), GetString(-322638310), GetString(-322638330), GetString(-322638282), GetString(-322638297), GetString(-322638249), GetString(-322638268), GetString(-322638226), GetString(-322641513), GetString(-322641535), GetString(-322641495), GetString(-322641454), GetString(-322641410), GetString(-322641435), GetString(-322492397)
	};

	/// <summary>
	/// Group92 holds exactly these 41 entries in the same order. The two rows built from them get
	/// the same children and differ only in their second name part.
	/// </summary>
	private static readonly string[] Group91 = new string[]
	{
		GetString(-322496896), GetString(-322641658), GetString(-322491668), GetString(-322493614), GetString(-322493460), GetString(-322641613), GetString(-322493692), GetString(-322526083), GetString(-322493643), GetString(-322493655), GetString(-322493671), GetString(-322641574), GetString(-322641597), GetString(-322641558), GetString(-322641769), GetString(-322493912), GetString(-322641742), GetString(-322641708), GetString(-322641672), GetString(-322493890), GetString(-322641890), GetString(-322641914), GetString(-322641879), GetString(-322641835), GetString(-322641793), GetString(-322641813), GetString(-322641002), GetString(-322641022), GetString(-322640981), GetString(-322640945), GetString(-322640901), GetString(-322640928), GetString(-322641145), GetString(-322641114), GetString(-322641075), GetString(-322641042), GetString(-322641251), GetString(-322641274), GetString(-322641228), GetString(-322641248), GetString(-322641199)
	};

	/// <summary>
	/// Same 41 entries as Group91. Populate adds this array's row first.
	/// </summary>
	private static readonly string[] Group92 = new string[]
	{
		GetString(-322496896), GetString(-322641658), GetString(-322491668), GetString(-322493614), GetString(-322493460), GetString(-322641613), GetString(-322493692), GetString(-322526083), GetString(-322493643), GetString(-322493655), GetString(-322493671), GetString(-322641574), GetString(-322641597), GetString(-322641558), GetString(-322641769), GetString(-322493912), GetString(-322641742), GetString(-322641708), GetString(-322641672), GetString(-322493890), GetString(-322641890), GetString(-322641914), GetString(-322641879), GetString(-322641835), GetString(-322641793), GetString(-322641813), GetString(-322641002), GetString(-322641022), GetString(-322640981), GetString(-322640945), GetString(-322640901), GetString(-322640928), GetString(-322641145), GetString(-322641114), GetString(-322641075), GetString(-322641042), GetString(-322641251), GetString(-322641274), GetString(-322641228), GetString(-322641248), GetString(-322641199)
	};

	/// <summary>
	/// Group93, Group94 and Group95 share the run GetString(-322494107), GetString(-322491159),
	/// GetString(-322490394), GetString(-322494463), GetString(-322491207) in that order. Group99
	/// has the same run without GetString(-322491159).
	/// </summary>
	private static readonly string[] Group93 = new string[]
	{
		GetString(-322641176), GetString(-322641385), GetString(-322494383), GetString(-322641404), GetString(-322641364), GetString(-322494107), GetString(-322491159), GetString(-322490394), GetString(-322494463), GetString(-322491207), GetString(-322493220), GetString(-322493547)
	};

	private static readonly string[] Group94 = new string[]
	{
		GetString(-322641157), GetString(-322641176), GetString(-322494107), GetString(-322491159), GetString(-322490394), GetString(-322494463), GetString(-322491207)
	};

	private static readonly string[] Group95 = new string[]
	{
		GetString(-322641176), GetString(-322641385), GetString(-322638056), GetString(-322494163), GetString(-322494107), GetString(-322491159), GetString(-322490394), GetString(-322494463), GetString(-322491207), GetString(-322493220), GetString(-322638034), GetString(-322493547)
	};

	private static readonly string[] Group96 = new string[]
	{
		GetString(-322641320), GetString(-322638056), GetString(-322494107), GetString(-322637993)
	};

	private static readonly string[] Group97 = new string[]
	{
		GetString(-322641176), GetString(-322641385), GetString(-322641338), GetString(-322638056), GetString(-322494163), GetString(-322527940), GetString(-322494107), GetString(-322641293), GetString(-322640481), GetString(-322493561), GetString(-322490394), GetString(-322494463), GetString(-322491207), GetString(-322640503), GetString(-322640456), GetString(-322640471), GetString(-322640431), GetString(-322640448), GetString(-322491159), GetString(-322640397), GetString(-322640415), GetString(-322493547), GetString(-322637993)
	};

	private static readonly string[] Group98 = new string[]
	{
		GetString(-322641176), GetString(-322641385), GetString(-322640632), GetString(-322640590), GetString(-322640548)
	};

	private static readonly string[] Group99 = new string[]
	{
		GetString(-322641176), GetString(-322641385), GetString(-322641338), GetString(-322638056), GetString(-322527940), GetString(-322640568), GetString(-322640518), GetString(-322640533), GetString(-322640745), GetString(-322640481), GetString(-322530533), GetString(-322494107), GetString(-322490394), GetString(-322494463), GetString(-322491207), GetString(-322637993)
	};

	/// <summary>
	/// Group102 is this list with five keys inserted before the last four. Group114 has the same
	/// shape as Group102, but GetString(-322644327) takes the place of GetString(-322493330) and
	/// GetString(-322492397) is left out.
	/// </summary>
	private static readonly string[] Group100 = new string[]
	{
		GetString(-322491849), GetString(-322494227), GetString(-322527940), GetString(-322493330), GetString(-322641157), GetString(-322637832), GetString(-322640766), GetString(-322640720), GetString(-322640682), GetString(-322640704), GetString(-322640664), GetString(-322640877), GetString(-322640835), GetString(-322640857), GetString(-322640822), GetString(-322640784), GetString(-322639975), GetString(-322639938), GetString(-322639963), GetString(-322639925), GetString(-322639888), GetString(-322640103), GetString(-322640065), GetString(-322640092), GetString(-322640052), GetString(-322491207), GetString(-322640012), GetString(-322640228), GetString(-322640249), GetString(-322640210), GetString(-322640176), GetString(-322640139), GetString(-322640359)
	};

	private static readonly string[] Group101 = new string[]
	{
		GetString(-322491349), GetString(-322506695), GetString(-322640323)
	};

	/// <summary>
	/// The last nine entries, from GetString(-322640342) to the end, are also the last nine of
	/// Group109, in the same order.
	/// </summary>
	private static readonly string[] Group102 = new string[]
	{
		GetString(-322491849), GetString(-322494227), GetString(-322527940), GetString(-322493330), GetString(-322641157), GetString(-322637832), GetString(-322640766), GetString(-322640720), GetString(-322640682), GetString(-322640704), GetString(-322640664), GetString(-322640877), GetString(-322640835), GetString(-322640857), GetString(-322640822), GetString(-322640784), GetString(-322639975), GetString(-322639938), GetString(-322639963), GetString(-322639925), GetString(-322639888), GetString(-322640103), GetString(-322640065), GetString(-322640092), GetString(-322640052), GetString(-322491207), GetString(-322640012), GetString(-322640228), GetString(-322640249), GetString(-322640342), GetString(-322640295), GetString(-322640313), GetString(-322640268), GetString(-322492397), GetString(-322640210), GetString(-322640176), GetString(-322640139), GetString(-322640359)
	};

	private static readonly string[] Group103 = new string[]
	{
		GetString(-322491599), GetString(-322491526), GetString(-322640283), GetString(-322643568), GetString(-322491541), GetString(-322643578), GetString(-322643529), GetString(-322643491), GetString(-322643515), GetString(-322643478), GetString(-322643689), GetString(-322643652), GetString(-322643667), GetString(-322643621), GetString(-322643585), GetString(-322643602), GetString(-322643809), GetString(-322643833), GetString(-322637832), GetString(-322641157), GetString(-322494336), GetString(-322637850), GetString(-322643790), GetString(-322643803), GetString(-322492397), GetString(-322643761), GetString(-322643725), GetString(-322643941), GetString(-322643905)
	};

	private static readonly string[] Group104 = new string[]
	{
		GetString(-322499259), GetString(-322643934), GetString(-322643884), GetString(-322506442), GetString(-322492397)
	};

	private static readonly string[] Group105 = new string[]
	{
		GetString(-322637850), GetString(-322491668), GetString(-322643899), GetString(-322643851), GetString(-322643872), GetString(-322643057), GetString(-322529350), GetString(-322493981)
	};

	private static readonly string[] Group106 = new string[]
	{
		GetString(-322499259), GetString(-322491110), GetString(-322643018), GetString(-322643040), GetString(-322643761), GetString(-322642997), GetString(-322643725)
	};

	private static readonly string[] Group107 = new string[]
	{
		GetString(-322491599), GetString(-322491526), GetString(-322641157), GetString(-322637832), GetString(-322642957), GetString(-322491110), GetString(-322490378), GetString(-322637800), GetString(-322493220), GetString(-322643180), GetString(-322643197), GetString(-322643154), GetString(-322643114), GetString(-322643073), GetString(-322643097), GetString(-322643314), GetString(-322643266), GetString(-322643285), GetString(-322643241), GetString(-322643260), GetString(-322643218), GetString(-322491849), GetString(-322494227), GetString(-322494435), GetString(-322643428), GetString(-322643443), GetString(-322643406), GetString(-322643368), GetString(-322643389), GetString(-322643350), GetString(-322642545), GetString(-322642511), GetString(-322642476), GetString(-322642435), GetString(-322642462), GetString(-322642682)
	};

	private static readonly string[] Group108 = new string[]
	{
		GetString(-322643621), GetString(-322642647), GetString(-322642608), GetString(-322642569), GetString(-322642591), GetString(-322643491), GetString(-322643478), GetString(-322642809), GetString(-322643872), GetString(-322642765), GetString(-322642727), GetString(-322637850), GetString(-322492397)
	};

	/// <summary>
	/// Ends with the same nine entries as Group102. Much of its earlier part also appears, in
	/// order, in Group100.
	/// </summary>
	private static readonly string[] Group109 = new string[]
	{
		GetString(-322641157), GetString(-322642690), GetString(-322642717), GetString(-322642938), GetString(-322637832), GetString(-322642900), GetString(-322640720), GetString(-322640682), GetString(-322640704), GetString(-322640664), GetString(-322640877), GetString(-322640835), GetString(-322640857), GetString(-322640822), GetString(-322640784), GetString(-322639975), GetString(-322639938), GetString(-322639963), GetString(-322639925), GetString(-322639888), GetString(-322640103), GetString(-322640065), GetString(-322640092), GetString(-322640052), GetString(-322642856), GetString(-322642875), GetString(-322642831), GetString(-322642020), GetString(-322491207), GetString(-322640012), GetString(-322640228), GetString(-322640249), GetString(-322642037), GetString(-322641992), GetString(-322493061), GetString(-322642014), GetString(-322641966), GetString(-322641979), GetString(-322641932), GetString(-322642149), GetString(-322642114), GetString(-322642130), GetString(-322642143), GetString(-322642093), GetString(-322642107), GetString(-322642066), GetString(-322642278), GetString(-322642295), GetString(-322642252), GetString(-322642214), GetString(-322642237), GetString(-322642197), GetString(-322642413), GetString(-322642378), GetString(-322642340), GetString(-322642363), GetString(-322642326), GetString(-322645617), GetString(-322645581), GetString(-322645546), GetString(-322645507), GetString(-322645534), GetString(-322645750), GetString(-322645707), GetString(-322645668), GetString(-322645642), GetString(-322645869), GetString(-322645841), GetString(-322645813), GetString(-322645787), GetString(-322645954), GetString(-322645926), GetString(-322640342), GetString(-322640295), GetString(-322640313), GetString(-322640268), GetString(-322492397), GetString(-322640210), GetString(-322640176), GetString(-322640139), GetString(-322640359)
	};

	private static readonly string[] Group110 = new string[]
	{
		GetString(-322491599), GetString(-322491526), GetString(-322490394), GetString(-322494107), GetString(-322493547), GetString(-322641157), GetString(-322642690), GetString(-322642717), GetString(-322637832), GetString(-322491849), GetString(-322645898), GetString(-322641454), GetString(-322645912), GetString(-322645106), GetString(-322494070), GetString(-322645058), GetString(-322645077), GetString(-322645033), GetString(-322645000), GetString(-322502359), GetString(-322645217), GetString(-322490893), GetString(-322645238), GetString(-322640503), GetString(-322491207), GetString(-322640283), GetString(-322637800), GetString(-322525389), GetString(-322645206), GetString(-322645153), GetString(-322645173), GetString(-322527057), GetString(-322645125), GetString(-322645143), GetString(-322645354), GetString(-322645314), GetString(-322645329), GetString(-322645289), GetString(-322645309), GetString(-322645265), GetString(-322645478), GetString(-322645493), GetString(-322645459), GetString(-322645429), GetString(-322645386), GetString(-322493220), GetString(-322644578), GetString(-322644593), GetString(-322644548), GetString(-322644573), GetString(-322494336), GetString(-322642037), GetString(-322641992), GetString(-322641932), GetString(-322642149), GetString(-322643568), GetString(-322644540), GetString(-322644504), GetString(-322644727), GetString(-322644684), GetString(-322644704)
	};

	private static readonly string[] Group111 = new string[]
	{
		GetString(-322491599), GetString(-322644664), GetString(-322644615), GetString(-322644631), GetString(-322644844), GetString(-322644802), GetString(-322644821), GetString(-322644785), GetString(-322644739), GetString(-322644758), GetString(-322644966), GetString(-322494107), GetString(-322645217), GetString(-322640503), GetString(-322644983), GetString(-322644940), GetString(-322491207), GetString(-322501900), GetString(-322644901), GetString(-322644867), GetString(-322525389), GetString(-322645206), GetString(-322645153), GetString(-322644895), GetString(-322645173), GetString(-322527057), GetString(-322645125), GetString(-322645143), GetString(-322645354), GetString(-322645314), GetString(-322645329), GetString(-322645289), GetString(-322645309), GetString(-322645265), GetString(-322645478), GetString(-322645493), GetString(-322645459), GetString(-322645429), GetString(-322645386), GetString(-322493220), GetString(-322644578), GetString(-322644085), GetString(-322644050), GetString(-322644012), GetString(-322643976), GetString(-322644198), GetString(-322494336), GetString(-322491849), GetString(-322644224), GetString(-322645033), GetString(-322492397), GetString(-322644704)
	};

	/// <summary>
	/// Group113 has the same first four entries and differs only in the fifth:
	/// GetString(-322644120) here becomes GetString(-322485784) there.
	/// </summary>
	private static readonly string[] Group112 = new string[]
	{
		GetString(-322644191), GetString(-322644140), GetString(-322644153), GetString(-322644104), GetString(-322485784)
	};

	/// <summary>
	/// Same first four entries as Group112, with a different fifth entry.
	/// </summary>
	private static readonly string[] Group113 = new string[]
	{
		GetString(-322644191), GetString(-322644140), GetString(-322644153), GetString(-322644104), GetString(-322644120)
	};

	/// <summary>
	/// Matches Group102 except for one replaced key in fourth place and the missing
	/// GetString(-322492397), so it has 37 entries against Group102's 38.
	/// </summary>
	private static readonly string[] Group114 = new string[]
	{
		GetString(-322491849), GetString(-322494227), GetString(-322527940), GetString(-322644327), GetString(-322641157), GetString(-322637832), GetString(-322640766), GetString(-322640720), GetString(-322640682), GetString(-322640704), GetString(-322640664), GetString(-322640877), GetString(-322640835), GetString(-322640857), GetString(-322640822), GetString(-322640784), GetString(-322639975), GetString(-322639938), GetString(-322639963), GetString(-322639925), GetString(-322639888), GetString(-322640103), GetString(-322640065), GetString(-322640092), GetString(-322640052), GetString(-322491207), GetString(-322640012), GetString(-322640228), GetString(-322640249), GetString(-322640342), GetString(-322640295), GetString(-322640313), GetString(-322640268), GetString(-322640210), GetString(-322640176), GetString(-322640139), GetString(-322640359)
	};

	private static readonly string[] Group115 = new string[]
	{
		GetString(-322491599), GetString(-322644343), GetString(-322644297), GetString(-322641157), GetString(-322642690), GetString(-322642717), GetString(-322642900), GetString(-322644261), GetString(-322644234), GetString(-322644469), GetString(-322493220), GetString(-322644429)
	};

	private static readonly string[] Group116 = new string[]
	{
		GetString(-322527057), GetString(-322491295), GetString(-322490461)
	};

	private static readonly string[] Group117 = new string[]
	{
		GetString(-322644504), GetString(-322527057), GetString(-322644391), GetString(-322644355)
	};

	private static readonly string[] Group118 = new string[]
	{
		GetString(-322644382), GetString(-322647664), GetString(-322647618), GetString(-322647639), GetString(-322647596), GetString(-322647556)
	};

	private static readonly string[] Group119 = new string[]
	{
		GetString(-322647191), GetString(-322638892), GetString(-322647399), GetString(-322647418), GetString(-322502282), GetString(-322492397)
	};

	private static readonly string[] Group120 = new string[]
	{
		GetString(-322501900), GetString(-322647369), GetString(-322647385), GetString(-322491572), GetString(-322647342), GetString(-322647298), GetString(-322647321), GetString(-322647533)
	};

	/// <summary>
	/// These ten entries, in order, also open Group58, Group152, Group256, Group264 and Group317,
	/// which add 8, 15, 7, 11 and 3 entries respectively.
	/// </summary>
	private static readonly string[] Group121 = new string[]
	{
		GetString(-322491668), GetString(-322501900), GetString(-322494146), GetString(-322501918), GetString(-322502123), GetString(-322527940), GetString(-322493330), GetString(-322491771), GetString(-322498052), GetString(-322502143)
	};

	/// <summary>
	/// Group326 holds the same three entries in the same order.
	/// </summary>
	private static readonly string[] Group122 = new string[]
	{
		GetString(-322527940), GetString(-322522433), GetString(-322647496)
	};

	/// <summary>
	/// Group241 holds the same 11 entries, with the last two in swapped order. Where the row order
	/// matters, this is the only difference between the two rows' children.
	/// </summary>
	private static readonly string[] Group123 = new string[]
	{
		GetString(-322491668), GetString(-322494227), GetString(-322647514), GetString(-322647467), GetString(-322647427), GetString(-322491828), GetString(-322491804), GetString(-322647443), GetString(-322646632), GetString(-322494146), GetString(-322646654)
	};

	/// <summary>
	/// Group247 is this list without its fourth entry, GetString(-322646608). Group253 is this list
	/// plus two entries, and Group327 builds on Group253.
	/// </summary>
	private static readonly string[] Group124 = new string[]
	{
		GetString(-322494227), GetString(-322527940), GetString(-322493330), GetString(-322646608), GetString(-322646565), GetString(-322646590)
	};

	private static readonly string[] Group125 = new string[]
	{
		GetString(-322491668), GetString(-322494227), GetString(-322494146), GetString(-322496399), GetString(-322495517), GetString(-322527940), GetString(-322493330), GetString(-322491828), GetString(-322491804), GetString(-322495734), GetString(-322495690), GetString(-322495707), GetString(-322646554)
	};

	private static readonly string[] Group126 = new string[]
	{
		GetString(-322646759), GetString(-322491668), GetString(-322638015), GetString(-322493330), GetString(-322527940), GetString(-322646782), GetString(-322499881), GetString(-322494342), GetString(-322646750), GetString(-322646705), GetString(-322646668)
	};

	private static readonly string[] Group127 = new string[]
	{
		GetString(-322646681), GetString(-322491668), GetString(-322646896), GetString(-322646850), GetString(-322646871), GetString(-322645125), GetString(-322646832), GetString(-322646789), GetString(-322646810), GetString(-322523971), GetString(-322492777)
	};

	/// <summary>
	/// The last three entries of Group131 appear here in the same relative order. Group128 and
	/// Group129 both start with GetString(-322647021), while Group130 and Group131 start with
	/// GetString(-322646935).
	/// </summary>
	private static readonly string[] Group128 = new string[]
	{
		GetString(-322647021), GetString(-322495414), GetString(-322646986), GetString(-322647002), GetString(-322646951), GetString(-322506695), GetString(-322646971)
	};

	private static readonly string[] Group129 = new string[]
	{
		GetString(-322647021), GetString(-322527057), GetString(-322491828), GetString(-322494146)
	};

	private static readonly string[] Group130 = new string[]
	{
		GetString(-322646935), GetString(-322491668), GetString(-322494146), GetString(-322527057), GetString(-322529031), GetString(-322646129)
	};

	private static readonly string[] Group131 = new string[]
	{
		GetString(-322646935), GetString(-322495414), GetString(-322647002), GetString(-322646951)
	};

	private static readonly string[] Group132 = new string[]
	{
		GetString(-322491668), GetString(-322494227), GetString(-322494146), GetString(-322496399), GetString(-322495517), GetString(-322527940), GetString(-322493330), GetString(-322491828), GetString(-322491804), GetString(-322495734), GetString(-322495690), GetString(-322495707), GetString(-322496240), GetString(-322496223), GetString(-322646759), GetString(-322646681), GetString(-322638015), GetString(-322646084), GetString(-322646102), GetString(-322646055), GetString(-322641404), GetString(-322646017), GetString(-322646041), GetString(-322646260), GetString(-322646219)
	};

	private static readonly string[] Group133 = new string[]
	{
		GetString(-322491668), GetString(-322492530), GetString(-322527940), GetString(-322493330), GetString(-322637608), GetString(-322499736), GetString(-322646182), GetString(-322646201), GetString(-322498800), GetString(-322646162)
	};

	private static readonly string[] Group134 = new string[]
	{
		GetString(-322494227), GetString(-322495517)
	};

	private static readonly string[] Group135 = new string[]
	{
		GetString(-322494227), GetString(-322494013), GetString(-322498948), GetString(-322646382), GetString(-322646346)
	};

	private static readonly string[] Group136 = new string[]
	{
		GetString(-322646312), GetString(-322646273), GetString(-322495517), GetString(-322496516), GetString(-322646302), GetString(-322646519)
	};

	private static readonly string[] Group137 = new string[]
	{
		GetString(-322491668), GetString(-322494227), GetString(-322494146), GetString(-322496399), GetString(-322495517), GetString(-322527940), GetString(-322493330), GetString(-322491828), GetString(-322491804), GetString(-322495734), GetString(-322495690), GetString(-322495707), GetString(-322646302), GetString(-322646484), GetString(-322492651), GetString(-322496594), GetString(-322496557), GetString(-322646437), GetString(-322646405), GetString(-322649708), GetString(-322649676), GetString(-322496537)
	};

	private static readonly string[] Group138 = new string[]
	{
		GetString(-322649647), GetString(-322491668), GetString(-322521988), GetString(-322637608), GetString(-322649609), GetString(-322492530), GetString(-322495400), GetString(-322494146), GetString(-322649834)
	};

	private static readonly string[] Group139 = new string[]
	{
		GetString(-322649851), GetString(-322649807), GetString(-322521988), GetString(-322528240), GetString(-322649824)
	};

	private static readonly string[] Group140 = new string[]
	{
		GetString(-322494227), GetString(-322494435), GetString(-322649647)
	};

	private static readonly string[] Group141 = new string[]
	{
		GetString(-322494227), GetString(-322493444), GetString(-322649777), GetString(-322649736), GetString(-322649754)
	};

	private static readonly string[] Group142 = new string[]
	{
		GetString(-322649209), GetString(-322649162), GetString(-322649121), GetString(-322523056), GetString(-322649139), GetString(-322493220), GetString(-322494107)
	};

	private static readonly string[] Group143 = new string[]
	{
		GetString(-322494227), GetString(-322649974), GetString(-322649647), GetString(-322494013), GetString(-322649932), GetString(-322649896), GetString(-322649863), GetString(-322650081), GetString(-322650100), GetString(-322650058), GetString(-322650079), GetString(-322650038), GetString(-322650002), GetString(-322492530), GetString(-322649188)
	};

	/// <summary>
	/// Group146 holds the same two entries in the same order.
	/// </summary>
	private static readonly string[] Group144 = new string[]
	{
		GetString(-322649091), GetString(-322491668)
	};

	private static readonly string[] Group145 = new string[]
	{
		GetString(-322491849), GetString(-322649104), GetString(-322649316), GetString(-322528240)
	};

	/// <summary>
	/// Same two entries as Group144.
	/// </summary>
	private static readonly string[] Group146 = new string[]
	{
		GetString(-322649091), GetString(-322491668)
	};

	private static readonly string[] Group147 = new string[]
	{
		GetString(-322650002), GetString(-322491668), GetString(-322491828), GetString(-322491804), GetString(-322494362)
	};

	/// <summary>
	/// Both entries of Group149 are here, in the same relative order. Group147 shares the first
	/// key, GetString(-322650002).
	/// </summary>
	private static readonly string[] Group148 = new string[]
	{
		GetString(-322650002), GetString(-322649336), GetString(-322527057), GetString(-322649736)
	};

	private static readonly string[] Group149 = new string[]
	{
		GetString(-322649336), GetString(-322649736)
	};

	private static readonly string[] Group150 = new string[]
	{
		GetString(-322494227), GetString(-322649285), GetString(-322493444), GetString(-322649307)
	};

	/// <summary>
	/// Group156's 22 entries followed by GetString(-322649438), 23 in all.
	/// </summary>
	private static readonly string[] Group151 = new string[]
	{
		GetString(-322494227), GetString(-322491668), GetString(-322494435), GetString(-322527940), GetString(-322493330), GetString(-322492514), GetString(-322492530), GetString(-322492486), GetString(-322492505), GetString(-322492464), GetString(-322492425), GetString(-322492443), GetString(-322492651), GetString(-322492669), GetString(-322492627), GetString(-322492585), GetString(-322492546), GetString(-322492561), GetString(-322649263), GetString(-322649223), GetString(-322649447), GetString(-322649468), GetString(-322649438)
	};

	private static readonly string[] Group152 = new string[]
	{
		GetString(-322491668), GetString(-322501900), GetString(-322494146), GetString(-322501918), GetString(-322502123), GetString(-322527940), GetString(-322493330), GetString(-322491771), GetString(-322498052), GetString(-322502143), GetString(-322649391), GetString(-322649404), GetString(-322649353), GetString(-322649573), GetString(-322649592), GetString(-322649554), GetString(-322649567), GetString(-322649532), GetString(-322649496), GetString(-322648691), GetString(-322648660), GetString(-322648621), GetString(-322648592), GetString(-322648810), GetString(-322648771)
	};

	/// <summary>
	/// Group33's 40 entries followed by four more, 44 in all.
	/// </summary>
	private static readonly string[] Group153 = new string[]
	{
		GetString(-322494227), GetString(-322491668), GetString(-322493444), GetString(-322493460), GetString(-322493671), GetString(-322493692), GetString(-322526083), GetString(-322493643), GetString(-322493655), GetString(-322493614), GetString(-322493632), GetString(-322493587), GetString(-322493799), GetString(-322493817), GetString(-322493771), GetString(-322493791), GetString(-322493747), GetString(-322493711), GetString(-322493930), GetString(-322493890), GetString(-322493912), GetString(-322493872), GetString(-322493832), GetString(-322493851), GetString(-322493035), GetString(-322496415), GetString(-322495611), GetString(-322495948), GetString(-322495906), GetString(-322495931), GetString(-322495899), GetString(-322495100), GetString(-322496896), GetString(-322496848), GetString(-322496864), GetString(-322496815), GetString(-322496773), GetString(-322495582), GetString(-322495548), GetString(-322497004), GetString(-322648738), GetString(-322648753), GetString(-322437904), GetString(-322496594)
	};

	private static readonly string[] Group154 = new string[]
	{
		GetString(-322494227), GetString(-322494435), GetString(-322648711), GetString(-322493444), GetString(-322648733), GetString(-322648943), GetString(-322648903), GetString(-322648927), GetString(-322648890)
	};

	private static readonly string[] Group155 = new string[]
	{
		GetString(-322494227), GetString(-322494435), GetString(-322491668), GetString(-322647289), GetString(-322648857), GetString(-322493159), GetString(-322491771), GetString(-322498052), GetString(-322490394), GetString(-322649070), GetString(-322649028), GetString(-322490893), GetString(-322649053)
	};

	/// <summary>
	/// These 22 entries open Group151, Group266 and Group334 in the same order, followed by 1, 3
	/// and 6 further entries respectively.
	/// </summary>
	private static readonly string[] Group156 = new string[]
	{
		GetString(-322494227), GetString(-322491668), GetString(-322494435), GetString(-322527940), GetString(-322493330), GetString(-322492514), GetString(-322492530), GetString(-322492486), GetString(-322492505), GetString(-322492464), GetString(-322492425), GetString(-322492443), GetString(-322492651), GetString(-322492669), GetString(-322492627), GetString(-322492585), GetString(-322492546), GetString(-322492561), GetString(-322649263), GetString(-322649223), GetString(-322649447), GetString(-322649468)
	};

	/// <summary>
	/// Group157 to Group177 are used only by the rows filed under GetString(-322666746) and by no
	/// other row. Their keys overlap heavily; for example, GetString(-322489938),
	/// GetString(-322489897) and GetString(-322489857) open this array and also Group163, Group165,
	/// Group167 and Group172.
	/// </summary>
	private static readonly string[] Group157 = new string[]
	{
		GetString(-322489938), GetString(-322489897), GetString(-322489857), GetString(-322489879)
	};

	/// <summary>
	/// The first three entries also open Group164 and end Group160 and Group168. The last four open
	/// Group161.
	/// </summary>
	private static readonly string[] Group158 = new string[]
	{
		GetString(-322490092), GetString(-322490111), GetString(-322490067), GetString(-322490021), GetString(-322490041), GetString(-322489998), GetString(-322490013)
	};

	/// <summary>
	/// Group173 is this list without GetString(-322490013), the sixth entry.
	/// </summary>
	private static readonly string[] Group159 = new string[]
	{
		GetString(-322490223), GetString(-322490237), GetString(-322490021), GetString(-322490041), GetString(-322489998), GetString(-322490013), GetString(-322490187), GetString(-322490146)
	};

	/// <summary>
	/// Group168 holds exactly these 23 entries in the same order, so the rows for the two get
	/// identical children under different second name parts.
	/// </summary>
	private static readonly string[] Group160 = new string[]
	{
		GetString(-322490021), GetString(-322490041), GetString(-322489998), GetString(-322490013), GetString(-322490163), GetString(-322490124), GetString(-322490143), GetString(-322490353), GetString(-322490305), GetString(-322490274), GetString(-322490301), GetString(-322490261), GetString(-322489459), GetString(-322489415), GetString(-322489378), GetString(-322489406), GetString(-322489367), GetString(-322489586), GetString(-322489546), GetString(-322489567), GetString(-322490092), GetString(-322490111), GetString(-322490067)
	};

	/// <summary>
	/// Group162 is this list without GetString(-322490013). Group165 holds all seven entries, in a
	/// different order, and adds GetString(-322490163).
	/// </summary>
	private static readonly string[] Group161 = new string[]
	{
		GetString(-322490021), GetString(-322490041), GetString(-322489998), GetString(-322490013), GetString(-322489938), GetString(-322489897), GetString(-322489857)
	};

	/// <summary>
	/// Group161 with its fourth entry, GetString(-322490013), removed.
	/// </summary>
	private static readonly string[] Group162 = new string[]
	{
		GetString(-322490021), GetString(-322490041), GetString(-322489998), GetString(-322489938), GetString(-322489897), GetString(-322489857)
	};

	private static readonly string[] Group163 = new string[]
	{
		GetString(-322489938), GetString(-322489897), GetString(-322489857), GetString(-322490092), GetString(-322490111), GetString(-322490067), GetString(-322489526), GetString(-322489482)
	};

	private static readonly string[] Group164 = new string[]
	{
		GetString(-322490092), GetString(-322490111), GetString(-322490067), GetString(-322490353), GetString(-322490305), GetString(-322490274), GetString(-322489586), GetString(-322489546), GetString(-322489567), GetString(-322489378), GetString(-322489406), GetString(-322489367), GetString(-322490301), GetString(-322490261), GetString(-322489459), GetString(-322489415), GetString(-322489697)
	};

	/// <summary>
	/// Holds every entry of Group161, with the last three moved to the front, plus
	/// GetString(-322490163) at the end.
	/// </summary>
	private static readonly string[] Group165 = new string[]
	{
		GetString(-322489938), GetString(-322489897), GetString(-322489857), GetString(-322490021), GetString(-322490041), GetString(-322489998), GetString(-322490013), GetString(-322490163)
	};

	/// <summary>
	/// Group169 starts with the same three keys. After them, both arrays contain the same twelve
	/// keys in the same order, taken from the run shared with Group164.
	/// </summary>
	private static readonly string[] Group166 = new string[]
	{
		GetString(-322489720), GetString(-322489677), GetString(-322489635), GetString(-322490163), GetString(-322489655), GetString(-322489614), GetString(-322489630), GetString(-322489837), GetString(-322490353), GetString(-322490305), GetString(-322490274), GetString(-322489586), GetString(-322489546), GetString(-322489567), GetString(-322489378), GetString(-322489406), GetString(-322489367), GetString(-322490301), GetString(-322490261), GetString(-322489459), GetString(-322489415), GetString(-322489796), GetString(-322489816), GetString(-322489775), GetString(-322489743), GetString(-322488944), GetString(-322488907), GetString(-322488927), GetString(-322488884)
	};

	private static readonly string[] Group167 = new string[]
	{
		GetString(-322489938), GetString(-322489897), GetString(-322489857), GetString(-322488835), GetString(-322489059), GetString(-322489028), GetString(-322489055), GetString(-322489012), GetString(-322488966)
	};

	/// <summary>
	/// Same 23 entries as Group160.
	/// </summary>
	private static readonly string[] Group168 = new string[]
	{
		GetString(-322490021), GetString(-322490041), GetString(-322489998), GetString(-322490013), GetString(-322490163), GetString(-322490124), GetString(-322490143), GetString(-322490353), GetString(-322490305), GetString(-322490274), GetString(-322490301), GetString(-322490261), GetString(-322489459), GetString(-322489415), GetString(-322489378), GetString(-322489406), GetString(-322489367), GetString(-322489586), GetString(-322489546), GetString(-322489567), GetString(-322490092), GetString(-322490111), GetString(-322490067)
	};

	private static readonly string[] Group169 = new string[]
	{
		GetString(-322489720), GetString(-322489677), GetString(-322489635), GetString(-322488984), GetString(-322489198), GetString(-322489153), GetString(-322489174), GetString(-322489127), GetString(-322489150), GetString(-322489106), GetString(-322489316), GetString(-322489334), GetString(-322489285), GetString(-322490353), GetString(-322490305), GetString(-322490274), GetString(-322489586), GetString(-322489546), GetString(-322489567), GetString(-322489378), GetString(-322489406), GetString(-322489367), GetString(-322490301), GetString(-322490261), GetString(-322489459), GetString(-322489415), GetString(-322489796), GetString(-322489816), GetString(-322489302), GetString(-322489259), GetString(-322489217), GetString(-322488907), GetString(-322488927), GetString(-322488884), GetString(-322489237), GetString(-322488431), GetString(-322488390), GetString(-322488407), GetString(-322488370), GetString(-322488326), GetString(-322488350), GetString(-322488564), GetString(-322488521), GetString(-322488543), GetString(-322488500), GetString(-322488449), GetString(-322488478), GetString(-322488700), GetString(-322488661), GetString(-322488627), GetString(-322488577)
	};

	private static readonly string[] Group170 = new string[]
	{
		GetString(-322488598), GetString(-322443587), GetString(-322488807), GetString(-322488828), GetString(-322488800), GetString(-322488705)
	};

	private static readonly string[] Group171 = new string[]
	{
		GetString(-322492004), GetString(-322492025), GetString(-322491983), GetString(-322490353), GetString(-322490301), GetString(-322490261), GetString(-322489459), GetString(-322491939), GetString(-322491957), GetString(-322491913), GetString(-322491933), GetString(-322492141), GetString(-322492098), GetString(-322492121), GetString(-322492087)
	};

	private static readonly string[] Group172 = new string[]
	{
		GetString(-322489938), GetString(-322489897), GetString(-322489857), GetString(-322490021), GetString(-322490041), GetString(-322489998), GetString(-322492053), GetString(-322489526), GetString(-322489482)
	};

	/// <summary>
	/// Group159 without GetString(-322490013).
	/// </summary>
	private static readonly string[] Group173 = new string[]
	{
		GetString(-322490223), GetString(-322490237), GetString(-322490021), GetString(-322490041), GetString(-322489998), GetString(-322490187), GetString(-322490146)
	};

	private static readonly string[] Group174 = new string[]
	{
		GetString(-322490021), GetString(-322490041), GetString(-322489998), GetString(-322492267)
	};

	private static readonly string[] Group175 = new string[]
	{
		GetString(-322492286), GetString(-322492239), GetString(-322492193), GetString(-322490021), GetString(-322490041), GetString(-322489998), GetString(-322490013)
	};

	/// <summary>
	/// Group175 without its last entry, GetString(-322490013).
	/// </summary>
	private static readonly string[] Group176 = new string[]
	{
		GetString(-322492286), GetString(-322492239), GetString(-322492193), GetString(-322490021), GetString(-322490041), GetString(-322489998)
	};

	private static readonly string[] Group177 = new string[]
	{
		GetString(-322490021), GetString(-322490041), GetString(-322489998), GetString(-322492209), GetString(-322492167), GetString(-322492188)
	};

	/// <summary>
	/// Contains every entry of Group203 except GetString(-322648476), in the same relative order.
	/// Its first four entries also open Group79.
	/// </summary>
	private static readonly string[] Group178 = new string[]
	{
		GetString(-322493055), GetString(-322494227), GetString(-322494435), GetString(-322493159), GetString(-322649008), GetString(-322648969), GetString(-322648169), GetString(-322493012), GetString(-322529099), GetString(-322492777), GetString(-322492738), GetString(-322649468)
	};

	private static readonly string[] Group179 = new string[]
	{
		GetString(-322491668), GetString(-322494227), GetString(-322494146), GetString(-322496399), GetString(-322495517), GetString(-322527940), GetString(-322493330), GetString(-322491828), GetString(-322491804), GetString(-322495734), GetString(-322495690), GetString(-322495707), GetString(-322648190), GetString(-322648146), GetString(-322647427), GetString(-322648105), GetString(-322496055), GetString(-322496015)
	};

	private static readonly string[] Group180 = new string[]
	{
		GetString(-322491668), GetString(-322494227), GetString(-322494146), GetString(-322496399), GetString(-322495517), GetString(-322527940), GetString(-322493330), GetString(-322491828), GetString(-322491804), GetString(-322495734), GetString(-322495690), GetString(-322495707), GetString(-322649974), GetString(-322496537)
	};

	/// <summary>
	/// The last four entries are also the last four of Group40.
	/// </summary>
	private static readonly string[] Group181 = new string[]
	{
		GetString(-322648127), GetString(-322494653), GetString(-322499973), GetString(-322499992), GetString(-322499182)
	};

	private static readonly string[] Group182 = new string[]
	{
		GetString(-322494227), GetString(-322493444), GetString(-322648078), GetString(-322494383), GetString(-322648096), GetString(-322502359), GetString(-322497573)
	};

	/// <summary>
	/// The last four entries are also the last four of Group182, in the same order.
	/// </summary>
	private static readonly string[] Group183 = new string[]
	{
		GetString(-322494227), GetString(-322648314), GetString(-322523003), GetString(-322648268), GetString(-322648234), GetString(-322494383), GetString(-322648096), GetString(-322502359), GetString(-322497573)
	};

	/// <summary>
	/// Group223 holds four of these five entries, without GetString(-322648426) and with the second
	/// and third keys in a different order.
	/// </summary>
	private static readonly string[] Group184 = new string[]
	{
		GetString(-322648255), GetString(-322648207), GetString(-322648426), GetString(-322648387), GetString(-322491804)
	};

	/// <summary>
	/// Group332 holds the same five entries in the same order.
	/// </summary>
	private static readonly string[] Group185 = new string[]
	{
		GetString(-322494146), GetString(-322494835), GetString(-322491668), GetString(-322527940), GetString(-322528104)
	};

	/// <summary>
	/// 46 entries but only 41 distinct keys. The first three keys appear again immediately after
	/// themselves, and GetString(-322496848) and GetString(-322496415) each appear a second time
	/// near the end. All 40 entries of Group33 are here. AddRow does not filter, so every repeat is
	/// passed to AddItem again, and how many children the row ends with depends on how AddItem
	/// treats a name it already holds.
	/// </summary>
	private static readonly string[] Group186 = new string[]
	{
		GetString(-322494227), GetString(-322491668), GetString(-322493444), GetString(-322494227), GetString(-322491668), GetString(-322493444), GetString(-322493460), GetString(-322493671), GetString(-322493692), GetString(-322526083), GetString(-322493643), GetString(-322493655), GetString(-322493614), GetString(-322493632), GetString(-322493587), GetString(-322493799), GetString(-322493817), GetString(-322493771), GetString(-322493791), GetString(-322493747), GetString(-322493711), GetString(-322493930), GetString(-322493890), GetString(-322493912), GetString(-322493872), GetString(-322493832), GetString(-322493851), GetString(-322493035), GetString(-322496415), GetString(-322495611), GetString(-322495948), GetString(-322495906), GetString(-322495931), GetString(-322495899), GetString(-322495100), GetString(-322496896), GetString(-322496848), GetString(-322496864), GetString(-322496815), GetString(-322496773), GetString(-322495582), GetString(-322495548), GetString(-322497004), GetString(-322496848), GetString(-322648405), GetString(-322496415)
	};

	/// <summary>
	/// Group52's 29 entries with GetString(-322491849) in front and GetString(-322499881) at the
	/// end.
	/// </summary>
	private static readonly string[] Group187 = new string[]
	{
		GetString(-322491849), GetString(-322495400), GetString(-322498656), GetString(-322527940), GetString(-322493330), GetString(-322492530), GetString(-322491668), GetString(-322494022), GetString(-322491771), GetString(-322498052), GetString(-322498608), GetString(-322498617), GetString(-322498570), GetString(-322498581), GetString(-322498800), GetString(-322493851), GetString(-322498753), GetString(-322498777), GetString(-322498738), GetString(-322498689), GetString(-322498706), GetString(-322498918), GetString(-322498937), GetString(-322498901), GetString(-322498868), GetString(-322498831), GetString(-322499046), GetString(-322499071), GetString(-322499029), GetString(-322498993), GetString(-322499881)
	};

	private static readonly string[] Group188 = new string[]
	{
		GetString(-322499881), GetString(-322635389)
	};

	private static readonly string[] Group189 = new string[]
	{
		GetString(-322494227), GetString(-322648366), GetString(-322527940), GetString(-322493330), GetString(-322499309)
	};

	private static readonly string[] Group190 = new string[]
	{
		GetString(-322648322), GetString(-322493912)
	};

	private static readonly string[] Group191 = new string[]
	{
		GetString(-322494227), GetString(-322495279)
	};

	/// <summary>
	/// Group3's first eleven entries with GetString(-322648344) inserted second, 11 entries plus
	/// one.
	/// </summary>
	private static readonly string[] Group192 = new string[]
	{
		GetString(-322494227), GetString(-322648344), GetString(-322491668), GetString(-322495829), GetString(-322493460), GetString(-322493671), GetString(-322493692), GetString(-322526083), GetString(-322493643), GetString(-322495786), GetString(-322495802)
	};

	private static readonly string[] Group193 = new string[]
	{
		GetString(-322494227), GetString(-322648344), GetString(-322524600)
	};

	/// <summary>
	/// Identical to Group2 and Group309: the same 12 entries in the same order.
	/// </summary>
	private static readonly string[] Group194 = new string[]
	{
		GetString(-322491668), GetString(-322494227), GetString(-322494146), GetString(-322496399), GetString(-322495517), GetString(-322527940), GetString(-322493330), GetString(-322491828), GetString(-322491804), GetString(-322495734), GetString(-322495690), GetString(-322495707)
	};

	private static readonly string[] Group195 = new string[]
	{
		GetString(-322491849), GetString(-322494342), GetString(-322648127), GetString(-322648557), GetString(-322648574), GetString(-322491003), GetString(-322494107)
	};

	private static readonly string[] Group196 = new string[]
	{
		GetString(-322494227), GetString(-322495829), GetString(-322493671)
	};

	private static readonly string[] Group197 = new string[]
	{
		GetString(-322494227), GetString(-322495829), GetString(-322493912)
	};

	/// <summary>
	/// Identical to Group3 and Group310.
	/// </summary>
	private static readonly string[] Group198 = new string[]
	{
		GetString(-322494227), GetString(-322491668), GetString(-322495829), GetString(-322493460), GetString(-322493671), GetString(-322493692), GetString(-322526083), GetString(-322493643), GetString(-322495786), GetString(-322495802), GetString(-322495758), GetString(-322493890), GetString(-322495974), GetString(-322493912), GetString(-322495994), GetString(-322493614), GetString(-322495948), GetString(-322495906), GetString(-322495931), GetString(-322495899), GetString(-322495100)
	};

	private static readonly string[] Group199 = new string[]
	{
		GetString(-322491668), GetString(-322648523), GetString(-322527940), GetString(-322493330), GetString(-322648541), GetString(-322648492), GetString(-322499736), GetString(-322491828), GetString(-322491804)
	};

	private static readonly string[] Group200 = new string[]
	{
		GetString(-322648523), GetString(-322495829), GetString(-322493460), GetString(-322493692), GetString(-322526083), GetString(-322493643), GetString(-322493655), GetString(-322493671)
	};

	private static readonly string[] Group201 = new string[]
	{
		GetString(-322648523), GetString(-322648458), GetString(-322495829), GetString(-322506442)
	};

	private static readonly string[] Group202 = new string[]
	{
		GetString(-322491668), GetString(-322492530), GetString(-322527940), GetString(-322493330), GetString(-322637608), GetString(-322499736), GetString(-322648523)
	};

	/// <summary>
	/// All but one of these nine entries, GetString(-322648476), also occur in Group178 in the same
	/// relative order.
	/// </summary>
	private static readonly string[] Group203 = new string[]
	{
		GetString(-322493055), GetString(-322494227), GetString(-322494435), GetString(-322493159), GetString(-322493012), GetString(-322529099), GetString(-322648476), GetString(-322492777), GetString(-322492738)
	};

	private static readonly string[] Group204 = new string[]
	{
		GetString(-322491668), GetString(-322651731), GetString(-322651685), GetString(-322494227), GetString(-322651710), GetString(-322651668)
	};

	private static readonly string[] Group205 = new string[]
	{
		GetString(-322651880), GetString(-322491668), GetString(-322491828), GetString(-322491804), GetString(-322492651), GetString(-322651900), GetString(-322651851), GetString(-322651870), GetString(-322651828), GetString(-322651786), GetString(-322506695), GetString(-322651804)
	};

	private static readonly string[] Group206 = new string[]
	{
		GetString(-322491668), GetString(-322494227), GetString(-322494146), GetString(-322496399), GetString(-322495517), GetString(-322527940), GetString(-322493330), GetString(-322491828), GetString(-322491804), GetString(-322495734), GetString(-322495690), GetString(-322495707), GetString(-322652008), GetString(-322652029), GetString(-322651995), GetString(-322651963)
	};

	private static readonly string[] Group207 = new string[]
	{
		GetString(-322651930), GetString(-322652148), GetString(-322649736), GetString(-322645125), GetString(-322645143), GetString(-322494107), GetString(-322652102), GetString(-322652068), GetString(-322652036), GetString(-322652060), GetString(-322651252), GetString(-322497595)
	};

	private static readonly string[] Group208 = new string[]
	{
		GetString(-322651218), GetString(-322651232), GetString(-322651181), GetString(-322651137), GetString(-322635393), GetString(-322641992), GetString(-322644120), GetString(-322651160), GetString(-322651377), GetString(-322651335), GetString(-322651360), GetString(-322651315), GetString(-322651280), GetString(-322651498), GetString(-322651466), GetString(-322651437), GetString(-322651396), GetString(-322651619), GetString(-322640720), GetString(-322651585), GetString(-322651614), GetString(-322651578), GetString(-322651538), GetString(-322650733), GetString(-322650701), GetString(-322650680), GetString(-322650632)
	};

	private static readonly string[] Group209 = new string[]
	{
		GetString(-322650651), GetString(-322651218), GetString(-322650868), GetString(-322650819), GetString(-322650840), GetString(-322491771), GetString(-322498052), GetString(-322491500), GetString(-322650796)
	};

	private static readonly string[] Group210 = new string[]
	{
		GetString(-322650756), GetString(-322651232), GetString(-322651218), GetString(-322650977)
	};

	private static readonly string[] Group211 = new string[]
	{
		GetString(-322651232), GetString(-322651002), GetString(-322651930), GetString(-322494227), GetString(-322650958), GetString(-322642037), GetString(-322650915), GetString(-322650939), GetString(-322650909), GetString(-322651396), GetString(-322651619), GetString(-322640720), GetString(-322651078), GetString(-322651050), GetString(-322651024), GetString(-322651437), GetString(-322651585), GetString(-322651614), GetString(-322650228), GetString(-322650188), GetString(-322650147), GetString(-322650171), GetString(-322650134), GetString(-322650354), GetString(-322650317), GetString(-322650281), GetString(-322650248), GetString(-322650468), GetString(-322650495), GetString(-322650459)
	};

	private static readonly string[] Group212 = new string[]
	{
		GetString(-322650427), GetString(-322651232), GetString(-322650383), GetString(-322650597), GetString(-322650572), GetString(-322650550), GetString(-322528300), GetString(-322650515), GetString(-322524821), GetString(-322653797)
	};

	private static readonly string[] Group213 = new string[]
	{
		GetString(-322651002), GetString(-322653822), GetString(-322641932), GetString(-322653777), GetString(-322653747)
	};

	private static readonly string[] Group214 = new string[]
	{
		GetString(-322653709), GetString(-322653932), GetString(-322653890)
	};

	private static readonly string[] Group215 = new string[]
	{
		GetString(-322650977), GetString(-322653913), GetString(-322653863)
	};

	private static readonly string[] Group216 = new string[]
	{
		GetString(-322653884), GetString(-322651218), GetString(-322653841), GetString(-322654065), GetString(-322654024), GetString(-322653986), GetString(-322640720), GetString(-322654011), GetString(-322653972), GetString(-322654181), GetString(-322654201), GetString(-322654158), GetString(-322654175), GetString(-322654134), GetString(-322654087), GetString(-322654107), GetString(-322653296), GetString(-322653249), GetString(-322653272), GetString(-322653233), GetString(-322653197), GetString(-322653418), GetString(-322653379), GetString(-322653346), GetString(-322653374), GetString(-322653337), GetString(-322653557), GetString(-322653521), GetString(-322653487), GetString(-322653451), GetString(-322653674), GetString(-322653638), GetString(-322653602), GetString(-322653632), GetString(-322642875), GetString(-322642831), GetString(-322642020), GetString(-322653585), GetString(-322652776), GetString(-322642130), GetString(-322642143), GetString(-322642093), GetString(-322652790), GetString(-322652742), GetString(-322652710), GetString(-322652677), GetString(-322652901), GetString(-322652869), GetString(-322652839), GetString(-322652860), GetString(-322652816), GetString(-322653025), GetString(-322653046), GetString(-322653001), GetString(-322652969), GetString(-322652940), GetString(-322653164), GetString(-322653132), GetString(-322653091), GetString(-322653117), GetString(-322653080), GetString(-322652271), GetString(-322652236), GetString(-322652200), GetString(-322652163), GetString(-322652191), GetString(-322652411), GetString(-322652377), GetString(-322652346), GetString(-322652314), GetString(-322652535), GetString(-322652504), GetString(-322650977)
	};

	private static readonly string[] Group217 = new string[]
	{
		GetString(-322653841), GetString(-322490394), GetString(-322494463), GetString(-322524821)
	};

	private static readonly string[] Group218 = new string[]
	{
		GetString(-322652471), GetString(-322651218), GetString(-322653841), GetString(-322652427), GetString(-322652447), GetString(-322654065), GetString(-322654024), GetString(-322652666), GetString(-322652631), GetString(-322652598), GetString(-322652564), GetString(-322655855), GetString(-322655822), GetString(-322650977)
	};

	private static readonly string[] Group219 = new string[]
	{
		GetString(-322649188), GetString(-322655787), GetString(-322655747), GetString(-322493993), GetString(-322655769), GetString(-322491518)
	};

	private static readonly string[] Group220 = new string[]
	{
		GetString(-322649188), GetString(-322491668), GetString(-322491828), GetString(-322491804), GetString(-322494146)
	};

	private static readonly string[] Group221 = new string[]
	{
		GetString(-322655990), GetString(-322655949), GetString(-322646759)
	};

	private static readonly string[] Group222 = new string[]
	{
		GetString(-322494227), GetString(-322655990), GetString(-322655914), GetString(-322655874), GetString(-322655895), GetString(-322656113), GetString(-322656082), GetString(-322656044)
	};

	private static readonly string[] Group223 = new string[]
	{
		GetString(-322648255), GetString(-322648387), GetString(-322648207), GetString(-322491804)
	};

	private static readonly string[] Group224 = new string[]
	{
		GetString(-322491668), GetString(-322656064), GetString(-322494146), GetString(-322499919), GetString(-322500247), GetString(-322656032), GetString(-322656250)
	};

	private static readonly string[] Group225 = new string[]
	{
		GetString(-322656208), GetString(-322494013), GetString(-322656171)
	};

	private static readonly string[] Group226 = new string[]
	{
		GetString(-322656143), GetString(-322491668), GetString(-322655336), GetString(-322655358), GetString(-322655317), GetString(-322528240)
	};

	private static readonly string[] Group227 = new string[]
	{
		GetString(-322637850), GetString(-322491668), GetString(-322655273), GetString(-322655336), GetString(-322655295), GetString(-322655358), GetString(-322655258), GetString(-322655472), GetString(-322655434)
	};

	private static readonly string[] Group228 = new string[]
	{
		GetString(-322494336), GetString(-322491668), GetString(-322647911), GetString(-322655396), GetString(-322655369), GetString(-322655594), GetString(-322642093), GetString(-322655567), GetString(-322637850), GetString(-322656143), GetString(-322655530)
	};

	private static readonly string[] Group229 = new string[]
	{
		GetString(-322491668), GetString(-322655511), GetString(-322494146), GetString(-322499919), GetString(-322646632), GetString(-322500448), GetString(-322491677), GetString(-322655720)
	};

	/// <summary>
	/// The same two keys that open Group40, Group59, Group234 and Group249, here in reverse order.
	/// </summary>
	private static readonly string[] Group230 = new string[]
	{
		GetString(-322500005), GetString(-322527719)
	};

	/// <summary>
	/// Follows Group2 for its first ten entries, then diverges: its eleventh entry is
	/// GetString(-322494013) where Group2 has GetString(-322495690).
	/// </summary>
	private static readonly string[] Group231 = new string[]
	{
		GetString(-322491668), GetString(-322494227), GetString(-322494146), GetString(-322496399), GetString(-322495517), GetString(-322527940), GetString(-322493330), GetString(-322491828), GetString(-322491804), GetString(-322495734), GetString(-322494013), GetString(-322496594), GetString(-322494999), GetString(-322655739)
	};

	private static readonly string[] Group232 = new string[]
	{
		GetString(-322494227), GetString(-322655708), GetString(-322655672), GetString(-322655629), GetString(-322654826), GetString(-322654845), GetString(-322654807), GetString(-322654759)
	};

	private static readonly string[] Group233 = new string[]
	{
		GetString(-322494227), GetString(-322494435), GetString(-322654782), GetString(-322521988), GetString(-322491668), GetString(-322654732), GetString(-322654748), GetString(-322654959), GetString(-322654920), GetString(-322654886), GetString(-322654852), GetString(-322654876), GetString(-322655104), GetString(-322493460), GetString(-322493671), GetString(-322493692), GetString(-322526083), GetString(-322493643), GetString(-322493655), GetString(-322655054)
	};

	private static readonly string[] Group234 = new string[]
	{
		GetString(-322527719), GetString(-322500005), GetString(-322500024), GetString(-322499309), GetString(-322527045), GetString(-322655071), GetString(-322655024), GetString(-322654981), GetString(-322525431), GetString(-322655007)
	};

	private static readonly string[] Group235 = new string[]
	{
		GetString(-322491668), GetString(-322496399), GetString(-322494146)
	};

	private static readonly string[] Group236 = new string[]
	{
		GetString(-322491668), GetString(-322494227), GetString(-322494146), GetString(-322496399), GetString(-322495517), GetString(-322527940), GetString(-322493330), GetString(-322491828), GetString(-322491804), GetString(-322495734), GetString(-322495690), GetString(-322495707), GetString(-322655215), GetString(-322523523), GetString(-322655169), GetString(-322655189), GetString(-322655145), GetString(-322655164), GetString(-322655116), GetString(-322493460), GetString(-322493671), GetString(-322526083), GetString(-322493643), GetString(-322465021), GetString(-322655131), GetString(-322654320)
	};

	/// <summary>
	/// Group9 without GetString(-322495177).
	/// </summary>
	private static readonly string[] Group237 = new string[]
	{
		GetString(-322494227), GetString(-322495279), GetString(-322495364), GetString(-322495383), GetString(-322495140)
	};

	private static readonly string[] Group238 = new string[]
	{
		GetString(-322654222), GetString(-322499105), GetString(-322499127), GetString(-322527719), GetString(-322500005), GetString(-322500024), GetString(-322499309), GetString(-322499326), GetString(-322499287), GetString(-322499246)
	};

	private static readonly string[] Group239 = new string[]
	{
		GetString(-322491668), GetString(-322654222), GetString(-322491828), GetString(-322654444), GetString(-322499223), GetString(-322654464)
	};

	/// <summary>
	/// These 13 entries, in order, open Group248, which adds six more.
	/// </summary>
	private static readonly string[] Group240 = new string[]
	{
		GetString(-322654278), GetString(-322491668), GetString(-322499208), GetString(-322491828), GetString(-322491804), GetString(-322494146), GetString(-322527940), GetString(-322493330), GetString(-322654291), GetString(-322654246), GetString(-322499223), GetString(-322654268), GetString(-322499582)
	};

	private static readonly string[] Group241 = new string[]
	{
		GetString(-322491668), GetString(-322494227), GetString(-322647514), GetString(-322647467), GetString(-322647427), GetString(-322491828), GetString(-322491804), GetString(-322647443), GetString(-322646632), GetString(-322646654), GetString(-322494146)
	};

	/// <summary>
	/// Identical to Group48.
	/// </summary>
	private static readonly string[] Group242 = new string[]
	{
		GetString(-322499557), GetString(-322491336), GetString(-322491668), GetString(-322526034), GetString(-322526367)
	};

	/// <summary>
	/// Group49's first seven entries, without its final GetString(-322499490) and
	/// GetString(-322499499).
	/// </summary>
	private static readonly string[] Group243 = new string[]
	{
		GetString(-322499557), GetString(-322491336), GetString(-322491668), GetString(-322526034), GetString(-322526367), GetString(-322499582), GetString(-322499534)
	};

	/// <summary>
	/// Identical to Group50.
	/// </summary>
	private static readonly string[] Group244 = new string[]
	{
		GetString(-322499557), GetString(-322494227), GetString(-322491668), GetString(-322506442)
	};

	/// <summary>
	/// Group51's first five entries.
	/// </summary>
	private static readonly string[] Group245 = new string[]
	{
		GetString(-322499557), GetString(-322500073), GetString(-322491668), GetString(-322526034), GetString(-322526367)
	};

	/// <summary>
	/// Starts with GetString(-322499557), like Group48 to Group51 and Group242 to Group245, but
	/// shares only GetString(-322491668) with them after that.
	/// </summary>
	private static readonly string[] Group246 = new string[]
	{
		GetString(-322499557), GetString(-322491668), GetString(-322654415), GetString(-322654380), GetString(-322654348), GetString(-322654565), GetString(-322654584), GetString(-322654539), GetString(-322654503), GetString(-322654474), GetString(-322654496)
	};

	private static readonly string[] Group247 = new string[]
	{
		GetString(-322494227), GetString(-322527940), GetString(-322493330), GetString(-322646565), GetString(-322646590)
	};

	/// <summary>
	/// Group240's 13 entries followed by six more, 19 in all.
	/// </summary>
	private static readonly string[] Group248 = new string[]
	{
		GetString(-322654278), GetString(-322491668), GetString(-322499208), GetString(-322491828), GetString(-322491804), GetString(-322494146), GetString(-322527940), GetString(-322493330), GetString(-322654291), GetString(-322654246), GetString(-322499223), GetString(-322654268), GetString(-322499582), GetString(-322654708), GetString(-322654664), GetString(-322654687), GetString(-322654639), GetString(-322654601), GetString(-322654621)
	};

	/// <summary>
	/// Identical to Group59.
	/// </summary>
	private static readonly string[] Group249 = new string[]
	{
		GetString(-322527719), GetString(-322500005), GetString(-322500024), GetString(-322499309), GetString(-322501167), GetString(-322501132), GetString(-322527940), GetString(-322501349), GetString(-322491771), GetString(-322498052)
	};

	/// <summary>
	/// These 13 entries, in order, open Group270, which adds three more.
	/// </summary>
	private static readonly string[] Group250 = new string[]
	{
		GetString(-322491668), GetString(-322494146), GetString(-322494835), GetString(-322527940), GetString(-322493330), GetString(-322492651), GetString(-322491828), GetString(-322491804), GetString(-322657905), GetString(-322501502), GetString(-322499881), GetString(-322501333), GetString(-322501295)
	};

	/// <summary>
	/// Identical to Group64.
	/// </summary>
	private static readonly string[] Group251 = new string[]
	{
		GetString(-322635512), GetString(-322635472)
	};

	/// <summary>
	/// Group4's first four entries followed by GetString(-322495140), which is Group4's ninth.
	/// </summary>
	private static readonly string[] Group252 = new string[]
	{
		GetString(-322494227), GetString(-322524600), GetString(-322496223), GetString(-322495014), GetString(-322495140)
	};

	/// <summary>
	/// Group124's six entries plus two more. Group327 repeats all eight and then two of them again.
	/// </summary>
	private static readonly string[] Group253 = new string[]
	{
		GetString(-322494227), GetString(-322527940), GetString(-322493330), GetString(-322646608), GetString(-322646565), GetString(-322646590), GetString(-322658192), GetString(-322658205)
	};

	/// <summary>
	/// These 11 entries open Group328, which adds GetString(-322496594) and GetString(-322663415).
	/// </summary>
	private static readonly string[] Group254 = new string[]
	{
		GetString(-322491668), GetString(-322494227), GetString(-322647514), GetString(-322647467), GetString(-322647427), GetString(-322527940), GetString(-322493330), GetString(-322491828), GetString(-322491804), GetString(-322495734), GetString(-322492651)
	};

	private static readonly string[] Group255 = new string[]
	{
		GetString(-322648255), GetString(-322491668), GetString(-322657869), GetString(-322657883), GetString(-322657836), GetString(-322638015), GetString(-322657854), GetString(-322657812), GetString(-322658018), GetString(-322658040), GetString(-322657996), GetString(-322658012), GetString(-322657978), GetString(-322657937), GetString(-322658160), GetString(-322658126), GetString(-322493655), GetString(-322658090), GetString(-322499736), GetString(-322658053), GetString(-322658074), GetString(-322634397), GetString(-322658286), GetString(-322658247), GetString(-322491804), GetString(-322658236)
	};

	private static readonly string[] Group256 = new string[]
	{
		GetString(-322491668), GetString(-322501900), GetString(-322494146), GetString(-322501918), GetString(-322502123), GetString(-322527940), GetString(-322493330), GetString(-322491771), GetString(-322498052), GetString(-322502143), GetString(-322657387), GetString(-322657359), GetString(-322502019), GetString(-322502041), GetString(-322497230), GetString(-322501238), GetString(-322501199)
	};

	private static readonly string[] Group257 = new string[]
	{
		GetString(-322500247), GetString(-322648322), GetString(-322657325), GetString(-322657290)
	};

	/// <summary>
	/// Group258, Group261 and Group263 all contain GetString(-322500429). Group263 holds both keys
	/// of Group261 plus GetString(-322491668) and GetString(-322494146).
	/// </summary>
	private static readonly string[] Group258 = new string[]
	{
		GetString(-322500429), GetString(-322500247)
	};

	private static readonly string[] Group259 = new string[]
	{
		GetString(-322491668), GetString(-322500247), GetString(-322494146)
	};

	private static readonly string[] Group260 = new string[]
	{
		GetString(-322491668), GetString(-322648322), GetString(-322494146), GetString(-322657506), GetString(-322657521), GetString(-322493912)
	};

	private static readonly string[] Group261 = new string[]
	{
		GetString(-322500429), GetString(-322657544)
	};

	private static readonly string[] Group262 = new string[]
	{
		GetString(-322491668), GetString(-322494227), GetString(-322494146), GetString(-322496399), GetString(-322495517), GetString(-322527940), GetString(-322493330), GetString(-322491828), GetString(-322491804), GetString(-322495734), GetString(-322495690), GetString(-322495707), GetString(-322657479), GetString(-322657497), GetString(-322495140), GetString(-322657462), GetString(-322657426), GetString(-322657641), GetString(-322657604), GetString(-322657629)
	};

	private static readonly string[] Group263 = new string[]
	{
		GetString(-322491668), GetString(-322500429), GetString(-322494146), GetString(-322657544)
	};

	private static readonly string[] Group264 = new string[]
	{
		GetString(-322491668), GetString(-322501900), GetString(-322494146), GetString(-322501918), GetString(-322502123), GetString(-322527940), GetString(-322493330), GetString(-322491771), GetString(-322498052), GetString(-322502143), GetString(-322657565), GetString(-322657787), GetString(-322657756), GetString(-322657713), GetString(-322657673), GetString(-322656869), GetString(-322656840), GetString(-322656806), GetString(-322497820), GetString(-322656829), GetString(-322656784)
	};

	private static readonly string[] Group265 = new string[]
	{
		GetString(-322494227), GetString(-322494435), GetString(-322656986), GetString(-322656948), GetString(-322656908), GetString(-322657124), GetString(-322657148), GetString(-322657108), GetString(-322657061), GetString(-322657085), GetString(-322657042), GetString(-322657258), GetString(-322657275), GetString(-322657235), GetString(-322657192), GetString(-322657216)
	};

	/// <summary>
	/// Group156's 22 entries followed by three more.
	/// </summary>
	private static readonly string[] Group266 = new string[]
	{
		GetString(-322494227), GetString(-322491668), GetString(-322494435), GetString(-322527940), GetString(-322493330), GetString(-322492514), GetString(-322492530), GetString(-322492486), GetString(-322492505), GetString(-322492464), GetString(-322492425), GetString(-322492443), GetString(-322492651), GetString(-322492669), GetString(-322492627), GetString(-322492585), GetString(-322492546), GetString(-322492561), GetString(-322649263), GetString(-322649223), GetString(-322649447), GetString(-322649468), GetString(-322656993), GetString(-322657020), GetString(-322656986)
	};

	private static readonly string[] Group267 = new string[]
	{
		GetString(-322657173), GetString(-322656370), GetString(-322656325), GetString(-322656299), GetString(-322656257), GetString(-322656279)
	};

	private static readonly string[] Group268 = new string[]
	{
		GetString(-322527719), GetString(-322500005), GetString(-322494227), GetString(-322493444), GetString(-322656502), GetString(-322656464), GetString(-322656426), GetString(-322656444), GetString(-322656395)
	};

	/// <summary>
	/// 34 entries but 27 distinct keys. GetString(-322659867) appears twice in a row, then
	/// GetString(-322660076) five times and GetString(-322660089) three times, interleaved. AddRow
	/// passes each of them to AddItem, so the number of children the row ends with depends on how
	/// AddItem treats a name it already holds.
	/// </summary>
	private static readonly string[] Group269 = new string[]
	{
		GetString(-322656415), GetString(-322656630), GetString(-322656591), GetString(-322656551), GetString(-322656518), GetString(-322656742), GetString(-322656763), GetString(-322656727), GetString(-322656694), GetString(-322656659), GetString(-322659954), GetString(-322659917), GetString(-322656464), GetString(-322659873), GetString(-322659899), GetString(-322659856), GetString(-322508067), GetString(-322508079), GetString(-322659867), GetString(-322659867), GetString(-322660076), GetString(-322660089), GetString(-322660076), GetString(-322660089), GetString(-322660089), GetString(-322660076), GetString(-322660076), GetString(-322660076), GetString(-322660035), GetString(-322660052), GetString(-322508263), GetString(-322507368), GetString(-322534370), GetString(-322660064)
	};

	private static readonly string[] Group270 = new string[]
	{
		GetString(-322491668), GetString(-322494146), GetString(-322494835), GetString(-322527940), GetString(-322493330), GetString(-322492651), GetString(-322491828), GetString(-322491804), GetString(-322657905), GetString(-322501502), GetString(-322499881), GetString(-322501333), GetString(-322501295), GetString(-322660016), GetString(-322659976), GetString(-322660196)
	};

	/// <summary>
	/// Group4's ten entries followed by two more.
	/// </summary>
	private static readonly string[] Group271 = new string[]
	{
		GetString(-322494227), GetString(-322524600), GetString(-322496223), GetString(-322495014), GetString(-322494977), GetString(-322494999), GetString(-322495221), GetString(-322495177), GetString(-322495140), GetString(-322495106), GetString(-322660216), GetString(-322660172)
	};

	private static readonly string[] Group272 = new string[]
	{
		GetString(-322494227), GetString(-322491668), GetString(-322660190), GetString(-322649447), GetString(-322660139), GetString(-322660160), GetString(-322492546), GetString(-322492561), GetString(-322660113), GetString(-322660326), GetString(-322660345), GetString(-322660310), GetString(-322660276), GetString(-322660245)
	};

	private static readonly string[] Group273 = new string[]
	{
		GetString(-322494227), GetString(-322660190), GetString(-322659429), GetString(-322493444)
	};

	private static readonly string[] Group274 = new string[]
	{
		GetString(-322491668), GetString(-322494146), GetString(-322659451), GetString(-322490913), GetString(-322490957), GetString(-322494624), GetString(-322491828), GetString(-322491804), GetString(-322648574), GetString(-322659412), GetString(-322494769), GetString(-322494725), GetString(-322494951)
	};

	private static readonly string[] Group275 = new string[]
	{
		GetString(-322491668), GetString(-322494227), GetString(-322494146), GetString(-322496399), GetString(-322495517), GetString(-322527940), GetString(-322493330), GetString(-322491828), GetString(-322491804), GetString(-322495734), GetString(-322495690), GetString(-322495707), GetString(-322659367)
	};

	/// <summary>
	/// Group288 is this list without GetString(-322644191), the eighth entry. Both arrays back two
	/// rows each, one under GetString(-322566374) and one under GetString(-322507886).
	/// </summary>
	private static readonly string[] Group276 = new string[]
	{
		GetString(-322659392), GetString(-322659339), GetString(-322498608), GetString(-322659353), GetString(-322498570), GetString(-322494107), GetString(-322659559), GetString(-322644191), GetString(-322491668), GetString(-322659572)
	};

	private static readonly string[] Group277 = new string[]
	{
		GetString(-322637913), GetString(-322637896), GetString(-322637882), GetString(-322659521), GetString(-322644191), GetString(-322659533), GetString(-322492714), GetString(-322637866), GetString(-322638748), GetString(-322659550), GetString(-322659502), GetString(-322659516), GetString(-322659463), GetString(-322494107), GetString(-322659482), GetString(-322659687), GetString(-322659705), GetString(-322659659), GetString(-322659675), GetString(-322659630), GetString(-322528281)
	};

	private static readonly string[] Group278 = new string[]
	{
		GetString(-322527940), GetString(-322531264), GetString(-322659643), GetString(-322494107), GetString(-322491668), GetString(-322494089), GetString(-322659592), GetString(-322524600)
	};

	private static readonly string[] Group279 = new string[]
	{
		GetString(-322491668), GetString(-322531264), GetString(-322492766), GetString(-322659613), GetString(-322659822), GetString(-322530533), GetString(-322659838), GetString(-322659786), GetString(-322659797), GetString(-322659745), GetString(-322659759), GetString(-322659774), GetString(-322659723), GetString(-322659737), GetString(-322658922), GetString(-322644153), GetString(-322658933), GetString(-322658886), GetString(-322525701), GetString(-322658900), GetString(-322494107), GetString(-322527940), GetString(-322658854), GetString(-322658867), GetString(-322658820), GetString(-322493643), GetString(-322658829), GetString(-322658848), GetString(-322659055), GetString(-322659010)
	};

	private static readonly string[] Group280 = new string[]
	{
		GetString(-322531264), GetString(-322644153), GetString(-322659797), GetString(-322494107), GetString(-322659026), GetString(-322659038), GetString(-322527057), GetString(-322644104), GetString(-322658987), GetString(-322485784)
	};

	/// <summary>
	/// Group283 holds the same four entries in the same order. Each of the two arrays backs two
	/// rows, so four rows get these children.
	/// </summary>
	private static readonly string[] Group281 = new string[]
	{
		GetString(-322506442), GetString(-322659006), GetString(-322524821), GetString(-322494107)
	};

	private static readonly string[] Group282 = new string[]
	{
		GetString(-322658953), GetString(-322531264), GetString(-322659797), GetString(-322658967), GetString(-322494107), GetString(-322659174), GetString(-322659188)
	};

	/// <summary>
	/// Identical to Group281.
	/// </summary>
	private static readonly string[] Group283 = new string[]
	{
		GetString(-322506442), GetString(-322659006), GetString(-322524821), GetString(-322494107)
	};

	private static readonly string[] Group284 = new string[]
	{
		GetString(-322491668), GetString(-322644191), GetString(-322494835), GetString(-322526341), GetString(-322494107), GetString(-322659200), GetString(-322492915), GetString(-322659774), GetString(-322496042), GetString(-322659150), GetString(-322659572), GetString(-322528240)
	};

	private static readonly string[] Group285 = new string[]
	{
		GetString(-322531264), GetString(-322659166), GetString(-322644153), GetString(-322659114), GetString(-322494107), GetString(-322659130), GetString(-322659080), GetString(-322659094), GetString(-322659302), GetString(-322659313), GetString(-322659265)
	};

	private static readonly string[] Group286 = new string[]
	{
		GetString(-322491668), GetString(-322498608), GetString(-322530660), GetString(-322531285), GetString(-322494107), GetString(-322659279), GetString(-322659295)
	};

	private static readonly string[] Group287 = new string[]
	{
		GetString(-322659339), GetString(-322659245), GetString(-322494107), GetString(-322659263)
	};

	/// <summary>
	/// Group276 without GetString(-322644191).
	/// </summary>
	private static readonly string[] Group288 = new string[]
	{
		GetString(-322659392), GetString(-322659339), GetString(-322498608), GetString(-322659353), GetString(-322498570), GetString(-322494107), GetString(-322659559), GetString(-322491668), GetString(-322659572)
	};

	/// <summary>
	/// Shares its first three entries with Group304.
	/// </summary>
	private static readonly string[] Group289 = new string[]
	{
		GetString(-322658953), GetString(-322659215), GetString(-322659230), GetString(-322658409), GetString(-322658422), GetString(-322658431)
	};

	private static readonly string[] Group290 = new string[]
	{
		GetString(-322492866), GetString(-322491668), GetString(-322494107), GetString(-322521988)
	};

	private static readonly string[] Group291 = new string[]
	{
		GetString(-322531264), GetString(-322494107), GetString(-322531297), GetString(-322658379), GetString(-322658391), GetString(-322658340), GetString(-322658351), GetString(-322659339), GetString(-322658366), GetString(-322659774), GetString(-322658313), GetString(-322658326), GetString(-322658529), GetString(-322658545), GetString(-322658497), GetString(-322658513), GetString(-322658527), GetString(-322658477), GetString(-322658436), GetString(-322658454), GetString(-322658662), GetString(-322658675), GetString(-322658687), GetString(-322658639), GetString(-322530332), GetString(-322491668), GetString(-322658656), GetString(-322658605), GetString(-322529099)
	};

	private static readonly string[] Group292 = new string[]
	{
		GetString(-322531264), GetString(-322658379), GetString(-322659797), GetString(-322658431)
	};

	private static readonly string[] Group293 = new string[]
	{
		GetString(-322659516), GetString(-322659463), GetString(-322658620), GetString(-322658572), GetString(-322491668), GetString(-322521302), GetString(-322526574), GetString(-322658586), GetString(-322520627), GetString(-322649091), GetString(-322658796)
	};

	private static readonly string[] Group294 = new string[]
	{
		GetString(-322658812), GetString(-322658761), GetString(-322658775), GetString(-322658730), GetString(-322658743), GetString(-322658695), GetString(-322658711), GetString(-322661992), GetString(-322662005), GetString(-322661958), GetString(-322661973), GetString(-322661928), GetString(-322661948), GetString(-322661901), GetString(-322661918), GetString(-322662123), GetString(-322662143), GetString(-322662103)
	};

	private static readonly string[] Group295 = new string[]
	{
		GetString(-322494835), GetString(-322494107), GetString(-322662066), GetString(-322662017), GetString(-322662036), GetString(-322662242), GetString(-322662253), GetString(-322662265), GetString(-322662220), GetString(-322662236), GetString(-322491668), GetString(-322662190), GetString(-322526155), GetString(-322527057), GetString(-322662201), GetString(-322662153), GetString(-322662169), GetString(-322662378), GetString(-322662394), GetString(-322662343), GetString(-322662360), GetString(-322662316), GetString(-322662334), GetString(-322662285), GetString(-322661474), GetString(-322661490), GetString(-322661442), GetString(-322661458)
	};

	private static readonly string[] Group296 = new string[]
	{
		GetString(-322661410), GetString(-322661426)
	};

	private static readonly string[] Group297 = new string[]
	{
		GetString(-322659188), GetString(-322494140), GetString(-322661439), GetString(-322494089), GetString(-322658796)
	};

	private static readonly string[] Group298 = new string[]
	{
		GetString(-322491668), GetString(-322531264), GetString(-322492766), GetString(-322492714), GetString(-322492724), GetString(-322494107), GetString(-322492733), GetString(-322492691), GetString(-322492900), GetString(-322492915), GetString(-322492866), GetString(-322492880), GetString(-322492895), GetString(-322527940), GetString(-322492856), GetString(-322492805), GetString(-322492819), GetString(-322496100), GetString(-322528240), GetString(-322496114), GetString(-322496128), GetString(-322496078), GetString(-322496092), GetString(-322496042), GetString(-322524775)
	};

	private static readonly string[] Group299 = new string[]
	{
		GetString(-322661390), GetString(-322661403), GetString(-322661613), GetString(-322661631), GetString(-322494107), GetString(-322661584)
	};

	private static readonly string[] Group300 = new string[]
	{
		GetString(-322491572), GetString(-322491295), GetString(-322490441), GetString(-322661599), GetString(-322661554)
	};

	private static readonly string[] Group301 = new string[]
	{
		GetString(-322531264), GetString(-322661506), GetString(-322661520), GetString(-322661534), GetString(-322661737), GetString(-322661752), GetString(-322661699), GetString(-322661714), GetString(-322661725), GetString(-322661676), GetString(-322661687)
	};

	private static readonly string[] Group302 = new string[]
	{
		GetString(-322638034), GetString(-322661638), GetString(-322661647), GetString(-322661661), GetString(-322661870), GetString(-322661883), GetString(-322661840), GetString(-322644191), GetString(-322492714), GetString(-322647279), GetString(-322661793), GetString(-322661811), GetString(-322644664), GetString(-322661764), GetString(-322661779), GetString(-322661792), GetString(-322494107), GetString(-322494835), GetString(-322660976), GetString(-322644631), GetString(-322660989), GetString(-322660943), GetString(-322644758), GetString(-322660953), GetString(-322660907), GetString(-322660925), GetString(-322660879), GetString(-322645217), GetString(-322641157), GetString(-322660896), GetString(-322661103), GetString(-322491526), GetString(-322644684)
	};

	private static readonly string[] Group303 = new string[]
	{
		GetString(-322531264), GetString(-322492714), GetString(-322527262), GetString(-322661120), GetString(-322527676), GetString(-322661520)
	};

	private static readonly string[] Group304 = new string[]
	{
		GetString(-322658953), GetString(-322659215), GetString(-322659230), GetString(-322661074), GetString(-322658351), GetString(-322661026), GetString(-322661040), GetString(-322661054), GetString(-322661003), GetString(-322661020), GetString(-322661224), GetString(-322661236), GetString(-322661248), GetString(-322661196), GetString(-322661208), GetString(-322661156), GetString(-322661168), GetString(-322661180), GetString(-322661128), GetString(-322661139), GetString(-322661346), GetString(-322661357), GetString(-322661372), GetString(-322661319), GetString(-322661334), GetString(-322661281), GetString(-322661293), GetString(-322661305), GetString(-322661253), GetString(-322661265), GetString(-322661277), GetString(-322660457), GetString(-322660469), GetString(-322660417), GetString(-322660429), GetString(-322660444), GetString(-322660391), GetString(-322660406), GetString(-322660353), GetString(-322660368), GetString(-322660379)
	};

	private static readonly string[] Group305 = new string[]
	{
		GetString(-322660586), GetString(-322660605), GetString(-322494107), GetString(-322494835), GetString(-322661584)
	};

	private static readonly string[] Group306 = new string[]
	{
		GetString(-322660564), GetString(-322660576), GetString(-322660528), GetString(-322660542), GetString(-322660493), GetString(-322660706), GetString(-322638015), GetString(-322660721), GetString(-322660680), GetString(-322660695), GetString(-322660647), GetString(-322657812), GetString(-322660663), GetString(-322660620), GetString(-322660639), GetString(-322660852), GetString(-322660803), GetString(-322660820), GetString(-322660830), GetString(-322530234), GetString(-322660776), GetString(-322660785), GetString(-322660798), GetString(-322660745), GetString(-322660764), GetString(-322528690), GetString(-322664054), GetString(-322664013), GetString(-322659010), GetString(-322663978)
	};

	/// <summary>
	/// Identical to Group1: the same 29 entries in the same order. This row exists only under
	/// GetString(-322507886).
	/// </summary>
	private static readonly string[] Group307 = new string[]
	{
		GetString(-322494227), GetString(-322491668), GetString(-322493444), GetString(-322493460), GetString(-322493671), GetString(-322493692), GetString(-322526083), GetString(-322493643), GetString(-322493655), GetString(-322493614), GetString(-322493632), GetString(-322493587), GetString(-322493799), GetString(-322493817), GetString(-322493771), GetString(-322493791), GetString(-322493747), GetString(-322493711), GetString(-322493930), GetString(-322493890), GetString(-322493912), GetString(-322493872), GetString(-322493832), GetString(-322493851), GetString(-322493035), GetString(-322496415), GetString(-322495611), GetString(-322495582), GetString(-322495548)
	};

	private static readonly string[] Group308 = new string[]
	{
		GetString(-322494251), GetString(-322494342), GetString(-322648314), GetString(-322491572), GetString(-322491771), GetString(-322527940), GetString(-322493330)
	};

	/// <summary>
	/// Identical to Group2 and Group194.
	/// </summary>
	private static readonly string[] Group309 = new string[]
	{
		GetString(-322491668), GetString(-322494227), GetString(-322494146), GetString(-322496399), GetString(-322495517), GetString(-322527940), GetString(-322493330), GetString(-322491828), GetString(-322491804), GetString(-322495734), GetString(-322495690), GetString(-322495707)
	};

	/// <summary>
	/// Identical to Group3 and Group198.
	/// </summary>
	private static readonly string[] Group310 = new string[]
	{
		GetString(-322494227), GetString(-322491668), GetString(-322495829), GetString(-322493460), GetString(-322493671), GetString(-322493692), GetString(-322526083), GetString(-322493643), GetString(-322495786), GetString(-322495802), GetString(-322495758), GetString(-322493890), GetString(-322495974), GetString(-322493912), GetString(-322495994), GetString(-322493614), GetString(-322495948), GetString(-322495906), GetString(-322495931), GetString(-322495899), GetString(-322495100)
	};

	/// <summary>
	/// Group4 without its last entry, GetString(-322495106).
	/// </summary>
	private static readonly string[] Group311 = new string[]
	{
		GetString(-322494227), GetString(-322524600), GetString(-322496223), GetString(-322495014), GetString(-322494977), GetString(-322494999), GetString(-322495221), GetString(-322495177), GetString(-322495140)
	};

	/// <summary>
	/// Identical to Group5.
	/// </summary>
	private static readonly string[] Group312 = new string[]
	{
		GetString(-322491668), GetString(-322494227), GetString(-322494146), GetString(-322496399), GetString(-322495517), GetString(-322527940), GetString(-322493330), GetString(-322491828), GetString(-322491804), GetString(-322495734), GetString(-322495690), GetString(-322495707), GetString(-322493791), GetString(-322496181), GetString(-322495136), GetString(-322496370), GetString(-322495354), GetString(-322495314)
	};

	private static readonly string[] Group313 = new string[]
	{
		GetString(-322491668), GetString(-322492766), GetString(-322494107), GetString(-322659822), GetString(-322530533), GetString(-322659838), GetString(-322659786), GetString(-322663994), GetString(-322658922), GetString(-322492714), GetString(-322659774), GetString(-322658900), GetString(-322658854), GetString(-322528058), GetString(-322663943), GetString(-322527940), GetString(-322658867), GetString(-322658820), GetString(-322493643), GetString(-322659010)
	};

	private static readonly string[] Group314 = new string[]
	{
		GetString(-322492714), GetString(-322494107), GetString(-322491668), GetString(-322494835), GetString(-322663962), GetString(-322662066), GetString(-322662017), GetString(-322664166), GetString(-322526155), GetString(-322664177), GetString(-322664187), GetString(-322664137), GetString(-322664155), GetString(-322662169), GetString(-322662378), GetString(-322662394), GetString(-322664105), GetString(-322664121), GetString(-322664073), GetString(-322664089)
	};

	/// <summary>
	/// Group331's 15 entries followed by GetString(-322663638) and GetString(-322664227).
	/// </summary>
	private static readonly string[] Group315 = new string[]
	{
		GetString(-322491668), GetString(-322493460), GetString(-322493671), GetString(-322496399), GetString(-322494146), GetString(-322493692), GetString(-322526083), GetString(-322493643), GetString(-322493655), GetString(-322493614), GetString(-322495442), GetString(-322663657), GetString(-322493872), GetString(-322493832), GetString(-322663618), GetString(-322663638), GetString(-322664227)
	};

	/// <summary>
	/// Group2's 12 entries followed by 33 more, 45 in all.
	/// </summary>
	private static readonly string[] Group316 = new string[]
	{
		GetString(-322491668), GetString(-322494227), GetString(-322494146), GetString(-322496399), GetString(-322495517), GetString(-322527940), GetString(-322493330), GetString(-322491828), GetString(-322491804), GetString(-322495734), GetString(-322495690), GetString(-322495707), GetString(-322496055), GetString(-322496015), GetString(-322496240), GetString(-322496199), GetString(-322496223), GetString(-322493791), GetString(-322496181), GetString(-322493711), GetString(-322496148), GetString(-322496370), GetString(-322496340), GetString(-322496300), GetString(-322496269), GetString(-322496485), GetString(-322496507), GetString(-322664297), GetString(-322664318), GetString(-322664269), GetString(-322664227), GetString(-322664253), GetString(-322664209), GetString(-322664428), GetString(-322634209), GetString(-322664385), GetString(-322664403), GetString(-322664372), GetString(-322664344), GetString(-322655104), GetString(-322663551), GetString(-322663501), GetString(-322663519), GetString(-322663480), GetString(-322663435)
	};

	/// <summary>
	/// Group121's ten entries followed by three more.
	/// </summary>
	private static readonly string[] Group317 = new string[]
	{
		GetString(-322491668), GetString(-322501900), GetString(-322494146), GetString(-322501918), GetString(-322502123), GetString(-322527940), GetString(-322493330), GetString(-322491771), GetString(-322498052), GetString(-322502143), GetString(-322498276), GetString(-322663599), GetString(-322494902)
	};

	private static readonly string[] Group318 = new string[]
	{
		GetString(-322491668), GetString(-322663557), GetString(-322663584)
	};

	private static readonly string[] Group319 = new string[]
	{
		GetString(-322663797), GetString(-322491668), GetString(-322527940)
	};

	/// <summary>
	/// Contains GetString(-322663751), which Group321 and Group323 also hold after
	/// GetString(-322663710).
	/// </summary>
	private static readonly string[] Group320 = new string[]
	{
		GetString(-322663751), GetString(-322491668), GetString(-322522433), GetString(-322498617), GetString(-322663773), GetString(-322663729), GetString(-322663685)
	};

	/// <summary>
	/// These two entries open Group323, which adds two more.
	/// </summary>
	private static readonly string[] Group321 = new string[]
	{
		GetString(-322663710), GetString(-322663751)
	};

	/// <summary>
	/// GetString(-322663710) followed by the first two entries of Group319.
	/// </summary>
	private static readonly string[] Group322 = new string[]
	{
		GetString(-322663710), GetString(-322663797), GetString(-322491668)
	};

	/// <summary>
	/// Group321 plus two entries.
	/// </summary>
	private static readonly string[] Group323 = new string[]
	{
		GetString(-322663710), GetString(-322663751), GetString(-322662916), GetString(-322662936)
	};

	private static readonly string[] Group324 = new string[]
	{
		GetString(-322531264), GetString(-322494107), GetString(-322521988), GetString(-322498617), GetString(-322663921), GetString(-322654687), GetString(-322663873), GetString(-322663889), GetString(-322663843), GetString(-322637608), GetString(-322663861), GetString(-322663818), GetString(-322663836), GetString(-322663024), GetString(-322490394), GetString(-322662978), GetString(-322663000), GetString(-322662954)
	};

	private static readonly string[] Group325 = new string[]
	{
		GetString(-322500310), GetString(-322663147), GetString(-322663105), GetString(-322663132), GetString(-322663092), GetString(-322663056), GetString(-322663265), GetString(-322663295), GetString(-322663255), GetString(-322663219), GetString(-322663180), GetString(-322663197), GetString(-322491719)
	};

	/// <summary>
	/// Identical to Group122.
	/// </summary>
	private static readonly string[] Group326 = new string[]
	{
		GetString(-322527940), GetString(-322522433), GetString(-322647496)
	};

	/// <summary>
	/// Group253's eight entries followed by GetString(-322646565) and GetString(-322646590) again,
	/// so 10 entries cover 8 distinct keys. Both repeats reach AddItem a second time.
	/// </summary>
	private static readonly string[] Group327 = new string[]
	{
		GetString(-322494227), GetString(-322527940), GetString(-322493330), GetString(-322646608), GetString(-322646565), GetString(-322646590), GetString(-322658192), GetString(-322658205), GetString(-322646565), GetString(-322646590)
	};

	/// <summary>
	/// Group254's 11 entries followed by two more.
	/// </summary>
	private static readonly string[] Group328 = new string[]
	{
		GetString(-322491668), GetString(-322494227), GetString(-322647514), GetString(-322647467), GetString(-322647427), GetString(-322527940), GetString(-322493330), GetString(-322491828), GetString(-322491804), GetString(-322495734), GetString(-322492651), GetString(-322496594), GetString(-322663415)
	};

	private static readonly string[] Group329 = new string[]
	{
		GetString(-322520173), GetString(-322494089), GetString(-322491828), GetString(-322663379)
	};

	private static readonly string[] Group330 = new string[]
	{
		GetString(-322493671), GetString(-322495279)
	};

	/// <summary>
	/// These 15 entries open Group315 in the same order.
	/// </summary>
	private static readonly string[] Group331 = new string[]
	{
		GetString(-322491668), GetString(-322493460), GetString(-322493671), GetString(-322496399), GetString(-322494146), GetString(-322493692), GetString(-322526083), GetString(-322493643), GetString(-322493655), GetString(-322493614), GetString(-322495442), GetString(-322663657), GetString(-322493872), GetString(-322493832), GetString(-322663618)
	};

	/// <summary>
	/// Identical to Group185.
	/// </summary>
	private static readonly string[] Group332 = new string[]
	{
		GetString(-322494146), GetString(-322494835), GetString(-322491668), GetString(-322527940), GetString(-322528104)
	};

	/// <summary>
	/// Group5's 18 entries followed by three more, 21 in all.
	/// </summary>
	private static readonly string[] Group333 = new string[]
	{
		GetString(-322491668), GetString(-322494227), GetString(-322494146), GetString(-322496399), GetString(-322495517), GetString(-322527940), GetString(-322493330), GetString(-322491828), GetString(-322491804), GetString(-322495734), GetString(-322495690), GetString(-322495707), GetString(-322493791), GetString(-322496181), GetString(-322495136), GetString(-322496370), GetString(-322495354), GetString(-322495314), GetString(-322663334), GetString(-322663355), GetString(-322663319)
	};

	/// <summary>
	/// Group156's 22 entries followed by six more.
	/// </summary>
	private static readonly string[] Group334 = new string[]
	{
		GetString(-322494227), GetString(-322491668), GetString(-322494435), GetString(-322527940), GetString(-322493330), GetString(-322492514), GetString(-322492530), GetString(-322492486), GetString(-322492505), GetString(-322492464), GetString(-322492425), GetString(-322492443), GetString(-322492651), GetString(-322492669), GetString(-322492627), GetString(-322492585), GetString(-322492546), GetString(-322492561), GetString(-322649263), GetString(-322649223), GetString(-322649447), GetString(-322649468), GetString(-322662518), GetString(-322662477), GetString(-322662436), GetString(-322662462), GetString(-322662417), GetString(-322654782)
	};

	/// <summary>
	/// Group338's 13 entries followed by three more. Group335, Group337 to Group341 and Group343 to
	/// Group345 all start with GetString(-322654959); Group336 and Group342 do not.
	/// </summary>
	private static readonly string[] Group335 = new string[]
	{
		GetString(-322654959), GetString(-322493912), GetString(-322662644), GetString(-322662601), GetString(-322491668), GetString(-322662622), GetString(-322662575), GetString(-322662535), GetString(-322662548), GetString(-322662756), GetString(-322662771), GetString(-322662729), GetString(-322662693), GetString(-322662662), GetString(-322662683), GetString(-322495974)
	};

	private static readonly string[] Group336 = new string[]
	{
		GetString(-322493912), GetString(-322496399), GetString(-322494146), GetString(-322491668), GetString(-322491828), GetString(-322491804)
	};

	private static readonly string[] Group337 = new string[]
	{
		GetString(-322654959), GetString(-322662899), GetString(-322662856), GetString(-322662662), GetString(-322662822), GetString(-322662844), GetString(-322495974)
	};

	/// <summary>
	/// These 13 entries, in order, open Group335, Group339, Group341, Group343 and Group345, which
	/// add 3, 10, 2, 8 and 3 entries respectively.
	/// </summary>
	private static readonly string[] Group338 = new string[]
	{
		GetString(-322654959), GetString(-322493912), GetString(-322662644), GetString(-322662601), GetString(-322491668), GetString(-322662622), GetString(-322662575), GetString(-322662535), GetString(-322662548), GetString(-322662756), GetString(-322662771), GetString(-322662729), GetString(-322662693)
	};

	private static readonly string[] Group339 = new string[]
	{
		GetString(-322654959), GetString(-322493912), GetString(-322662644), GetString(-322662601), GetString(-322491668), GetString(-322662622), GetString(-322662575), GetString(-322662535), GetString(-322662548), GetString(-322662756), GetString(-322662771), GetString(-322662729), GetString(-322662693), GetString(-322662662), GetString(-322662802), GetString(-322666084), GetString(-322662683), GetString(-322666102), GetString(-322666063), GetString(-322666030), GetString(-322665996), GetString(-322666211), GetString(-322495974)
	};

	private static readonly string[] Group340 = new string[]
	{
		GetString(-322654959), GetString(-322666240), GetString(-322662535), GetString(-322662548), GetString(-322666189), GetString(-322506442)
	};

	private static readonly string[] Group341 = new string[]
	{
		GetString(-322654959), GetString(-322493912), GetString(-322662644), GetString(-322662601), GetString(-322491668), GetString(-322662622), GetString(-322662575), GetString(-322662535), GetString(-322662548), GetString(-322662756), GetString(-322662771), GetString(-322662729), GetString(-322662693), GetString(-322666206), GetString(-322666157)
	};

	/// <summary>
	/// All three entries also occur among the first five of Group338, in a different order.
	/// </summary>
	private static readonly string[] Group342 = new string[]
	{
		GetString(-322493912), GetString(-322491668), GetString(-322662644)
	};

	private static readonly string[] Group343 = new string[]
	{
		GetString(-322654959), GetString(-322493912), GetString(-322662644), GetString(-322662601), GetString(-322491668), GetString(-322662622), GetString(-322662575), GetString(-322662535), GetString(-322662548), GetString(-322662756), GetString(-322662771), GetString(-322662729), GetString(-322662693), GetString(-322662802), GetString(-322666115), GetString(-322666102), GetString(-322666063), GetString(-322665996), GetString(-322666211), GetString(-322666144), GetString(-322666361)
	};

	private static readonly string[] Group344 = new string[]
	{
		GetString(-322654959), GetString(-322647369)
	};

	private static readonly string[] Group345 = new string[]
	{
		GetString(-322654959), GetString(-322493912), GetString(-322662644), GetString(-322662601), GetString(-322491668), GetString(-322662622), GetString(-322662575), GetString(-322662535), GetString(-322662548), GetString(-322662756), GetString(-322662771), GetString(-322662729), GetString(-322662693), GetString(-322666325), GetString(-322666283), GetString(-322666248)
	};

	/// <summary>
	/// Does no work: every table and method is static, so creating an instance neither builds nor
	/// caches anything.
	/// </summary>
	public BuiltInObjects()
	{
	}

	/// <summary>
	/// Each call returns 378 new parent rows: 33 under GetString(-322566374), 21 under
	/// GetString(-322666746) and 324 under GetString(-322507886). The 345 arrays yield 378 rows
	/// because the 33 arrays of the first block are used again in the last. Each call resolves
	/// every row's two name parts anew and allocates new entries. The child strings come from the
	/// shared static arrays, and the order of the result is exactly the order of the AddRow calls
	/// below.
	/// </summary>
	public static IReadOnlyCollection<ContextInfo> Populate()
	{
		// Declared without an initialiser. A struct local counts as definitely assigned once every
		// field is set, so assigning Contexts on the next line is what lets bag be passed by ref.
		// Adding a field to ContextBag would require assigning it here before the first AddRow
		// call would compile.
		ContextBag bag;
		// A new list on every call, so rows built by one call never appear in another call's
		// result. This is the list AddRow fills and Populate returns.
		bag.Contexts = new List<ContextInfo>();
		// The rows from here through the Group314 row use first part GetString(-322566374):
		// Group276 to Group306 in order, then Group313 and Group314, 33 rows in all. Every pair of
		// second part and array in this block is added again under GetString(-322507886) further
		// down.
		AddRow(new FullyQualifiedName(GetString(-322566374), GetString(-322667044)), Group276, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322566374), GetString(-322667062)), Group277, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322566374), GetString(-322667020)), Group278, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322566374), GetString(-322667038)), Group279, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322566374), GetString(-322667245)), Group280, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322566374), GetString(-322667263)), Group281, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322566374), GetString(-322667219)), Group282, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322566374), GetString(-322667178)), Group283, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322566374), GetString(-322667198)), Group284, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322566374), GetString(-322667151)), Group285, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322566374), GetString(-322667362)), Group286, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322566374), GetString(-322667377)), Group287, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322566374), GetString(-322667333)), Group288, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322566374), GetString(-322667350)), Group289, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322566374), GetString(-322667305)), Group290, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322566374), GetString(-322667267)), Group291, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322566374), GetString(-322667286)), Group292, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322566374), GetString(-322667495)), Group293, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322566374), GetString(-322667516)), Group294, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322566374), GetString(-322667470)), Group295, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322566374), GetString(-322667486)), Group296, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322566374), GetString(-322667437)), Group297, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322566374), GetString(-322464285)), Group298, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322566374), GetString(-322667455)), Group299, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322566374), GetString(-322667411)), Group300, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322566374), GetString(-322666597)), Group301, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322566374), GetString(-322666620)), Group302, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322566374), GetString(-322666573)), Group303, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322566374), GetString(-322666591)), Group304, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322566374), GetString(-322666547)), Group305, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322566374), GetString(-322666505)), Group306, ref bag);
		// Group307 to Group312 are left out of this block and get rows only under
		// GetString(-322507886). The last two rows here, for Group313 and Group314, reappear in
		// that block with the same second parts.
		AddRow(new FullyQualifiedName(GetString(-322566374), GetString(-322666524)), Group313, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322566374), GetString(-322666729)), Group314, ref bag);
		// The rows from here through the Group177 row use first part GetString(-322666746),
		// covering Group157 to Group177 in order, 21 rows. The second part here,
		// GetString(-322666705), is also used under GetString(-322507886) for Group24, so those
		// two rows share a second part but differ in first part and in children.
		AddRow(new FullyQualifiedName(GetString(-322666746), GetString(-322666705)), Group157, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322666746), GetString(-322666665)), Group158, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322666746), GetString(-322666627)), Group159, ref bag);
		// The second part GetString(-322527676) is also used under GetString(-322507886) for
		// Group33, and the same key appears as an entry inside Group303.
		AddRow(new FullyQualifiedName(GetString(-322666746), GetString(-322527676)), Group160, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322666746), GetString(-322666651)), Group161, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322666746), GetString(-322666873)), Group162, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322666746), GetString(-322666840)), Group163, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322666746), GetString(-322666799)), Group164, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322666746), GetString(-322666813)), Group165, ref bag);
		// The second part GetString(-322506695) is also used under GetString(-322507886) for
		// Group198, and the same key appears as an entry in Group101, Group128 and Group205.
		AddRow(new FullyQualifiedName(GetString(-322666746), GetString(-322506695)), Group166, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322666746), GetString(-322666774)), Group167, ref bag);
		// Group168 equals Group160, so this row gets the same children as the
		// GetString(-322527676) row above it; only the second name part differs.
		AddRow(new FullyQualifiedName(GetString(-322666746), GetString(-322666996)), Group168, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322666746), GetString(-322666954)), Group169, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322666746), GetString(-322666967)), Group170, ref bag);
		// The second part GetString(-322666920) is also used under GetString(-322507886) for
		// Group236.
		AddRow(new FullyQualifiedName(GetString(-322666746), GetString(-322666920)), Group171, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322666746), GetString(-322666936)), Group172, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322666746), GetString(-322666896)), Group173, ref bag);
		// The second part GetString(-322670181) is also used under GetString(-322507886) for
		// Group316.
		AddRow(new FullyQualifiedName(GetString(-322666746), GetString(-322670181)), Group174, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322666746), GetString(-322670196)), Group175, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322666746), GetString(-322670156)), Group176, ref bag);
		// The second part GetString(-322670113) is also used under GetString(-322507886) for
		// Group333.
		AddRow(new FullyQualifiedName(GetString(-322666746), GetString(-322670113)), Group177, ref bag);
		// Every remaining row uses first part GetString(-322507886), 324 rows in all. They cover
		// Group1 to Group156 and Group178 to Group345 and skip Group157 to Group177. A few pairs
		// are called out of numeric order, which fixes their position in the result.
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322670125)), Group1, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322670143)), Group2, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322670097)), Group3, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322670312)), Group4, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322670334)), Group5, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322670286)), Group6, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322670243)), Group7, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322670262)), Group8, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322670217)), Group9, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322670434)), Group10, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322670460)), Group11, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322670415)), Group12, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322670373)), Group13, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322670348)), Group14, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322670585)), Group15, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322670558)), Group16, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322670528)), Group17, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322670490)), Group18, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322669635)), Group19, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322669663)), Group20, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322669622)), Group21, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322669575)), Group22, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322669799)), Group23, ref bag);
		// Shares its second part with the Group157 row under GetString(-322666746).
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322666705)), Group24, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322669766)), Group25, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322669735)), Group26, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322669702)), Group27, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322669725)), Group28, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322669949)), Group29, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322669915)), Group30, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322669879)), Group31, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322669842)), Group32, ref bag);
		// Shares its second part with the Group160 row under GetString(-322666746).
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322527676)), Group33, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322670076)), Group34, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322670033)), Group35, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322669992)), Group36, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322669955)), Group37, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322669981)), Group38, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322669179)), Group39, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322669133)), Group40, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322669094)), Group41, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322669060)), Group42, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322669078)), Group43, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322669311)), Group44, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322669219)), Group45, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322669194)), Group46, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322669426)), Group47, ref bag);
		// The rows for Group48 to Group51 here and for Group242 to Group245 later come in matching
		// order. Group242 and Group244 equal Group48 and Group50, while Group243 and Group245 are
		// shortened copies of Group49 and Group51.
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322669387)), Group48, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322669362)), Group49, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322669334)), Group50, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322669562)), Group51, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322669533)), Group52, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322669492)), Group53, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322669462)), Group54, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322668657)), Group55, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322668634)), Group56, ref bag);
		// Group58 is added before Group57. Swapping these two calls would swap the positions of
		// their rows in the returned list.
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322668603)), Group58, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322668576)), Group57, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322668791)), Group59, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322668756)), Group60, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322668718)), Group61, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322668696)), Group62, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322668921)), Group63, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322668890)), Group64, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322668854)), Group65, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322668825)), Group66, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322669051)), Group67, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322669003)), Group68, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322668965)), Group69, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322668931)), Group70, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322668955)), Group71, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322672240)), Group72, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322672201)), Group73, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322672168)), Group74, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322672139)), Group75, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322672354)), Group76, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322672382)), Group77, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322672340)), Group78, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322672298)), Group79, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322672262)), Group80, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322672486)), Group81, ref bag);
		// Group83 is added before Group82, so the row for GetString(-322672449) precedes the row
		// for GetString(-322672428).
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322672449)), Group83, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322672428)), Group82, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322672397)), Group84, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322672633)), Group85, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322672598)), Group86, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322672568)), Group87, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322672538)), Group88, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322671734)), Group89, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322671698)), Group90, ref bag);
		// Group92 is added before Group91. The two arrays hold the same entries, so these adjacent
		// rows get identical children under different second parts.
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322671660)), Group92, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322671645)), Group91, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322671813)), Group93, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322671789)), Group94, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322671762)), Group95, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322671991)), Group96, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322671956)), Group97, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322671918)), Group98, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322671888)), Group99, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322672108)), Group100, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322672071)), Group101, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322672036)), Group102, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322672002)), Group103, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322671204)), Group104, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322671173)), Group105, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322671155)), Group106, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322671130)), Group107, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322671349)), Group108, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322671325)), Group109, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322671287)), Group110, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322671248)), Group111, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322671461)), Group112, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322671486)), Group113, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322671452)), Group114, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322671416)), Group115, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322671378)), Group116, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322671609)), Group117, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322671579)), Group118, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322670913)), Group119, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322670942)), Group120, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322670904)), Group121, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322670856)), Group122, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322671083)), Group123, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322671045)), Group124, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322671060)), Group125, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322671022)), Group126, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322670986)), Group127, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322674278)), Group128, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322674244)), Group129, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322674267)), Group130, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322674230)), Group131, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322674193)), Group132, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322674407)), Group133, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322674426)), Group134, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322674399)), Group135, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322674354)), Group136, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322674316)), Group137, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322674333)), Group138, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322674549)), Group139, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322674515)), Group140, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322674487)), Group141, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322674454)), Group142, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322674675)), Group143, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322674636)), Group144, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322674595)), Group145, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322674586)), Group146, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322673788)), Group147, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322673747)), Group148, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322673710)), Group149, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322673678)), Group150, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322673897)), Group151, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322673918)), Group152, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322673873)), Group153, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322673834)), Group154, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322673854)), Group155, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322673821)), Group156, ref bag);
		// The row after Group156 uses Group178: Group157 to Group177 appear only under
		// GetString(-322666746).
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322674027)), Group178, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322673989)), Group179, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322674011)), Group180, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322673969)), Group181, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322673927)), Group182, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322674147)), Group183, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322674176)), Group184, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322674132)), Group185, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322674086)), Group186, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322674105)), Group187, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322674062)), Group188, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322673255)), Group189, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322673241)), Group190, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322673161)), Group191, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322673384)), Group192, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322673356)), Group193, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322673318)), Group194, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322673332)), Group195, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322673281)), Group196, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322673309)), Group197, ref bag);
		// Group198 equals Group3. This row's second part, GetString(-322506695), is also the
		// second part of the Group166 row under GetString(-322666746).
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322506695)), Group198, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322673484)), Group199, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322673446)), Group200, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322673471)), Group201, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322673438)), Group202, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322526204)), Group203, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322676480)), Group204, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322676430)), Group205, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322676448)), Group206, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322676399)), Group207, ref bag);
		// From here through the Group216 row the arrays are used in the order 209, 210, 208, 212,
		// 213, 214, 211, 215, 217, 216, which fixes where their rows sit in the result.
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322676366)), Group209, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322676590)), Group210, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322676565)), Group208, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322676526)), Group212, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322676492)), Group213, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322676711)), Group214, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322676679)), Group211, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322676703)), Group215, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322676668)), Group217, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322675811)), Group216, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322675779)), Group218, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322675746)), Group219, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322675715)), Group220, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322675948)), Group221, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322675920)), Group222, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322675887)), Group223, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322675843)), Group224, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322676065)), Group225, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322676039)), Group226, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322676023)), Group227, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322676000)), Group228, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322676168)), Group229, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322675650)), Group230, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322675674)), Group231, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322675634)), Group232, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322675596)), Group233, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322674796)), Group234, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322676179)), Group235, ref bag);
		// Shares its second part GetString(-322666920) with the Group171 row under
		// GetString(-322666746).
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322666920)), Group236, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322674766)), Group237, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322674732)), Group238, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322674707)), Group239, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322674933)), Group240, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322674889)), Group241, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322674860)), Group242, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322674829)), Group243, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322675055)), Group244, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322675025)), Group245, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322674998)), Group246, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322674962)), Group247, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322675174)), Group248, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322675197)), Group249, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322675160)), Group250, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322675120)), Group251, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322675082)), Group252, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322678369)), Group253, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322678397)), Group254, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322678355)), Group255, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322678305)), Group256, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322678274)), Group257, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322678504)), Group258, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322678470)), Group259, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322678494)), Group260, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322678458)), Group261, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322678419)), Group262, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322678634)), Group263, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322678647)), Group264, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322678606)), Group265, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322678576)), Group266, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322678534)), Group267, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322678758)), Group268, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322678779)), Group269, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322678749)), Group270, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322678704)), Group271, ref bag);
		// Group273 is added before Group272.
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322678658)), Group273, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322678678)), Group272, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322677858)), Group274, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322677877)), Group275, ref bag);
		// The rows from here through the Group306 row repeat the first 31 rows of this method with
		// first part GetString(-322507886). They use the same second parts and pass the very same
		// arrays, so each pair of rows gets children built from identical strings.
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322667044)), Group276, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322667062)), Group277, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322667020)), Group278, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322667038)), Group279, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322667245)), Group280, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322667263)), Group281, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322667219)), Group282, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322667178)), Group283, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322667198)), Group284, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322667151)), Group285, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322667362)), Group286, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322667377)), Group287, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322667333)), Group288, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322667350)), Group289, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322667305)), Group290, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322667267)), Group291, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322667286)), Group292, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322667495)), Group293, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322667516)), Group294, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322667470)), Group295, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322667486)), Group296, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322667437)), Group297, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322464285)), Group298, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322667455)), Group299, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322667411)), Group300, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322666597)), Group301, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322666620)), Group302, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322666573)), Group303, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322666591)), Group304, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322666547)), Group305, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322666505)), Group306, ref bag);
		// Group307 to Group312 are used only here. Group307, Group309, Group310 and Group312 equal
		// Group1, Group2, Group3 and Group5, so their rows repeat those rows' children under other
		// second parts.
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322677830)), Group307, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322677849)), Group308, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322677774)), Group309, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322677985)), Group310, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322678009)), Group311, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322677972)), Group312, ref bag);
		// Together with the next call, this repeats the last two rows of the GetString(-322566374)
		// block, for Group313 and Group314, with the same second parts.
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322666524)), Group313, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322666729)), Group314, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322677925)), Group315, ref bag);
		// Shares its second part GetString(-322670181) with the Group174 row under
		// GetString(-322666746).
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322670181)), Group316, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322677943)), Group317, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322677899)), Group318, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322678114)), Group319, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322678135)), Group320, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322678091)), Group321, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322678056)), Group322, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322678073)), Group323, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322678037)), Group324, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322678244)), Group325, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322678267)), Group326, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322678229)), Group327, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322529328)), Group328, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322678188)), Group329, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322678147)), Group330, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322678176)), Group331, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322677356)), Group332, ref bag);
		// Shares its second part GetString(-322670113) with the Group177 row under
		// GetString(-322666746).
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322670113)), Group333, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322677371)), Group334, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322677325)), Group335, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322677289)), Group336, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322677256)), Group337, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322677486)), Group338, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322677450)), Group339, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322677412)), Group340, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322677436)), Group341, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322677402)), Group342, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322677622)), Group343, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322677579)), Group344, ref bag);
		AddRow(new FullyQualifiedName(GetString(-322507886), GetString(-322677554)), Group345, ref bag);
		// Returns the list built here as a read-only collection interface, holding the 378 rows in
		// call order.
		return bag.Contexts;
	}

	/// <summary>
	/// Builds one parent row and appends it to the list carried by builtInObjects. It walks strings
	/// in array order, wraps each entry in its own child and passes it to AddItem, and only then
	/// adds the parent to Contexts. A zero-length array still yields a parent with no children. A
	/// null array makes the foreach throw a NullReferenceException, and a null Contexts makes the
	/// final Add throw.
	/// </summary>
	private static void AddRow(FullyQualifiedName builtInGroup, string[] strings, ref ContextBag builtInObjects)
	{
		// The group name goes in unchanged and is tagged as a built-in schema. The fourth argument
		// is null for parents and children alike.
		ContextInfo contextInfo = new ContextInfo(builtInGroup, ResolvedKind.BuiltIn, ContextType.Schema, null);
		// No filtering or de-duplication happens here, so a key that repeats within an array, as
		// in Group186, Group269 and Group327, is offered to AddItem once per occurrence.
		foreach (string name in strings)
		{
			// Each entry becomes a fresh single-part name with false as the second argument and is
			// tagged BuiltIn and Function. The arrays carry no per-entry kind, so every child in
			// every row gets this same pair.
			ContextInfo item = new ContextInfo(new FullyQualifiedName(name, false), ResolvedKind.BuiltIn, ContextType.Function, null);
			contextInfo.AddItem(item);
		}
		// Runs only after every child has been attached. If AddItem throws, this row is never
		// appended and the exception leaves Populate, so its caller receives no list at all.
		builtInObjects.Contexts.Add(contextInfo);
	}

	/// <summary>
	/// Auto layout lets the runtime order the fields. The struct only carries the list from
	/// Populate to AddRow. Because its single field is a reference, AddRow's Add calls land in the
	/// list Populate returns, and passing the struct by ref avoids copying it on each of the 378
	/// calls.
	/// </summary>
	[StructLayout(LayoutKind.Auto)]
	private struct ContextBag
	{
		/// <summary>
		/// Assigned once in Populate and never reassigned; AddRow only calls Add on it.
		/// </summary>
		public List<ContextInfo> Contexts;
	}
}
