/*
 * Builds the list of named objects, each holding the names of its members, that Populate hands
 * back as ContextInfo trees. Every member key is turned into a string through GetString once, when
 * the type is initialized, and kept in one of the Members arrays. Owner and object keys are
 * resolved again on every Populate call. Populate pairs an owner key and an object key with one
 * array and hands them to AddObject. AddObject wraps the pair in a container context, attaches one
 * item per array entry, and appends the container to the list held by the ContextBuffer, which
 * Populate creates first and returns last.
 */
using static StringResolver;

namespace Parser.TSQL.Sybase.Binding;

/// <summary>
/// All members are static, so Populate is called on the type itself. The member arrays are the only
/// state here, and nothing in this class writes to them after initialization, so repeated Populate
/// calls read the same data and build equal results.
/// </summary>
public class BuiltInObjects
{
    /// <summary>
    /// Static field initializers run in declaration order before the type is first used, so every
    /// GetString call in these arrays, Members001 through Members345, happens exactly once. An
    /// exception from GetString at that point surfaces as a TypeInitializationException and leaves
    /// the type unusable. This array holds 29 keys; all of them reappear in the same order inside
    /// Members033, and Members307 repeats this exact sequence.
    /// </summary>
    private static readonly string[] Members001 = new string[]{GetString(-322494227), GetString(-322491668), GetString(-322493444), GetString(-322493460), GetString(-322493671), GetString(-322493692), GetString(-322526083), GetString(-322493643), GetString(-322493655), GetString(-322493614), GetString(-322493632), GetString(-322493587), GetString(-322493799), GetString(-322493817), GetString(-322493771), GetString(-322493791), GetString(-322493747), GetString(-322493711), GetString(-322493930), GetString(-322493890), GetString(-322493912), GetString(-322493872), GetString(-322493832), GetString(-322493851), GetString(-322493035), GetString(-322496415), GetString(-322495611), GetString(-322495582), GetString(-322495548)};

    /// <summary>
    /// Twelve keys that also open Members005, 024, 068, 125, 132, 137, 179, 180, 206, 236, 262,
    /// 275, 312, 316 and 333, while Members194 and Members309 repeat it exactly. AddObject keeps
    /// array order, so every object built from one of these arrays gets the same first twelve items
    /// in the same positions, followed by its own extra keys.
    /// </summary>
    private static readonly string[] Members002 = new string[]{GetString(-322491668), GetString(-322494227), GetString(-322494146), GetString(-322496399), GetString(-322495517), GetString(-322527940), GetString(-322493330), GetString(-322491828), GetString(-322491804), GetString(-322495734), GetString(-322495690), GetString(-322495707)};

    /// <summary>
    /// Twenty-one keys, repeated exactly by Members198 and Members310, so the three objects built
    /// from these arrays receive identical member lists under three different object keys. The last
    /// five keys here, -322495948 through -322495100, are also spliced into Members033 right after
    /// the run it shares with Members001.
    /// </summary>
    private static readonly string[] Members003 = new string[]{GetString(-322494227), GetString(-322491668), GetString(-322495829), GetString(-322493460), GetString(-322493671), GetString(-322493692), GetString(-322526083), GetString(-322493643), GetString(-322495786), GetString(-322495802), GetString(-322495758), GetString(-322493890), GetString(-322495974), GetString(-322493912), GetString(-322495994), GetString(-322493614), GetString(-322495948), GetString(-322495906), GetString(-322495931), GetString(-322495899), GetString(-322495100)};

    /// <summary>
    /// Ten keys. Members271 is this array plus two trailing keys, Members311 is this array without
    /// its final key -322495106, and Members252 keeps only positions one to four and nine. The four
    /// resulting objects therefore overlap heavily but carry 10, 12, 9 and 5 items.
    /// </summary>
    private static readonly string[] Members004 = new string[]{GetString(-322494227), GetString(-322524600), GetString(-322496223), GetString(-322495014), GetString(-322494977), GetString(-322494999), GetString(-322495221), GetString(-322495177), GetString(-322495140), GetString(-322495106)};

    /// <summary>
    /// Members002's twelve keys followed by six more, eighteen in all. Members312 is an exact copy,
    /// and Members333 appends three further keys to the same eighteen, giving 21.
    /// </summary>
    private static readonly string[] Members005 = new string[]{GetString(-322491668), GetString(-322494227), GetString(-322494146), GetString(-322496399), GetString(-322495517), GetString(-322527940), GetString(-322493330), GetString(-322491828), GetString(-322491804), GetString(-322495734), GetString(-322495690), GetString(-322495707), GetString(-322493791), GetString(-322496181), GetString(-322495136), GetString(-322496370), GetString(-322495354), GetString(-322495314)};

    /// <summary>
    /// Eight keys. The adjacent pair -322527940, -322493330 at its second and third positions
    /// recurs in the same order in many arrays, among them Members002, Members020 and Members124,
    /// so those two items sit side by side in all of those objects.
    /// </summary>
    private static readonly string[] Members006 = new string[]{GetString(-322495669), GetString(-322527940), GetString(-322493330), GetString(-322495632), GetString(-322492530), GetString(-322495841), GetString(-322495859), GetString(-322495814)};

    /// <summary>
    /// Ten keys, registered once, under owner key -322507886. Its first two keys, -322491668 and
    /// -322494146, also open Members012, Members060, Members250 and Members274, though each list
    /// differs after that.
    /// </summary>
    private static readonly string[] Members007 = new string[]{GetString(-322491668), GetString(-322494146), GetString(-322495279), GetString(-322495233), GetString(-322495250), GetString(-322495461), GetString(-322495487), GetString(-322491828), GetString(-322491804), GetString(-322495442)};

    /// <summary>
    /// Four keys. Its first key, -322495279, also occurs in Members007, Members009, Members010,
    /// Members011, Members191, Members237 and Members330, so all of those objects carry an item
    /// built from the same key.
    /// </summary>
    private static readonly string[] Members008 = new string[]{GetString(-322495279), GetString(-322491668), GetString(-322495400), GetString(-322495414)};

    /// <summary>
    /// Six keys. Members237 is this array with -322495177 removed, five items, the remaining order
    /// kept.
    /// </summary>
    private static readonly string[] Members009 = new string[]{GetString(-322494227), GetString(-322495279), GetString(-322495364), GetString(-322495383), GetString(-322495177), GetString(-322495140)};

    /// <summary>
    /// Two keys. A short array still yields a complete object: AddObject makes one container and
    /// two items, three ContextInfo constructions, and the list grows by one.
    /// </summary>
    private static readonly string[] Members010 = new string[]{GetString(-322495279), GetString(-322494573)};

    /// <summary>
    /// Six keys, opening with -322495279 and -322495364, which are also the second and third
    /// entries of Members009.
    /// </summary>
    private static readonly string[] Members011 = new string[]{GetString(-322495279), GetString(-322495364), GetString(-322494540), GetString(-322494500), GetString(-322494522), GetString(-322494472)};

    /// <summary>
    /// Sixteen keys. Nine of them (-322491668, -322494146, -322494718, -322494684, -322494835,
    /// -322494845, -322494653, -322494815, -322490913) also occur in Members021, in a different
    /// order; each object keeps its own array's order.
    /// </summary>
    private static readonly string[] Members012 = new string[]{GetString(-322491668), GetString(-322494146), GetString(-322494694), GetString(-322494718), GetString(-322494684), GetString(-322494653), GetString(-322494608), GetString(-322494624), GetString(-322490913), GetString(-322494835), GetString(-322494845), GetString(-322494800), GetString(-322494815), GetString(-322494769), GetString(-322494725), GetString(-322494951)};

    /// <summary>
    /// Three keys. Its first, -322494336, also opens Members015, Members016, Members017 and
    /// Members228.
    /// </summary>
    private static readonly string[] Members013 = new string[]{GetString(-322494336), GetString(-322494924), GetString(-322494342)};

    /// <summary>
    /// Nine keys. Its last two, -322491771 and -322498052, appear as an adjacent pair in many other
    /// arrays, including Members036, Members052 and Members058.
    /// </summary>
    private static readonly string[] Members014 = new string[]{GetString(-322494884), GetString(-322494902), GetString(-322494853), GetString(-322494876), GetString(-322498154), GetString(-322498114), GetString(-322498083), GetString(-322491771), GetString(-322498052)};

    /// <summary>
    /// Seven keys, opening with -322494336 as Members013 does and continuing with -322494884, the
    /// first key of Members014.
    /// </summary>
    private static readonly string[] Members015 = new string[]{GetString(-322494336), GetString(-322494884), GetString(-322498067), GetString(-322498276), GetString(-322498285), GetString(-322498241), GetString(-322498222)};

    /// <summary>
    /// Eight keys that form the exact prefix of Members017. The object built from Members017
    /// therefore carries every item of this one in the same positions, plus sixteen more.
    /// </summary>
    private static readonly string[] Members016 = new string[]{GetString(-322494336), GetString(-322491668), GetString(-322498192), GetString(-322498402), GetString(-322498426), GetString(-322498392), GetString(-322498353), GetString(-322498323)};

    /// <summary>
    /// Twenty-four keys: Members016's eight, then sixteen more. Populate registers the two arrays
    /// one after the other under the same owner key, so their objects are adjacent in the list.
    /// </summary>
    private static readonly string[] Members017 = new string[]{GetString(-322494336), GetString(-322491668), GetString(-322498192), GetString(-322498402), GetString(-322498426), GetString(-322498392), GetString(-322498353), GetString(-322498323), GetString(-322528240), GetString(-322498556), GetString(-322498511), GetString(-322498465), GetString(-322498483), GetString(-322498442), GetString(-322498459), GetString(-322497651), GetString(-322497573), GetString(-322497595), GetString(-322438046), GetString(-322539946), GetString(-322438929), GetString(-322439071), GetString(-322497552), GetString(-322497560)};

    /// <summary>
    /// Three keys. Its first, -322497568, also opens Members019 and occurs inside Members067.
    /// </summary>
    private static readonly string[] Members018 = new string[]{GetString(-322497568), GetString(-322497775), GetString(-322497736)};

    /// <summary>
    /// Twenty-two keys. It contains the pair -322491828, -322491804 side by side, a pair that
    /// recurs in the Members002 family and in many other arrays.
    /// </summary>
    private static readonly string[] Members019 = new string[]{GetString(-322497568), GetString(-322494336), GetString(-322497697), GetString(-322497723), GetString(-322497685), GetString(-322497893), GetString(-322497914), GetString(-322497874), GetString(-322497837), GetString(-322497793), GetString(-322497820), GetString(-322498034), GetString(-322498005), GetString(-322497983), GetString(-322497128), GetString(-322491828), GetString(-322491804), GetString(-322497108), GetString(-322497066), GetString(-322497030), GetString(-322497249), GetString(-322497270)};

    /// <summary>
    /// Four keys: -322491668, then the common pair -322527940, -322493330, then -322494022, which
    /// also occurs in Members052 and Members187.
    /// </summary>
    private static readonly string[] Members020 = new string[]{GetString(-322491668), GetString(-322527940), GetString(-322493330), GetString(-322494022)};

    /// <summary>
    /// Seventeen keys. Its second key, -322497230, also sits near the end of Members058 and
    /// Members256, just before the two keys that close both of them.
    /// </summary>
    private static readonly string[] Members021 = new string[]{GetString(-322491668), GetString(-322497230), GetString(-322494146), GetString(-322494718), GetString(-322494684), GetString(-322497185), GetString(-322497156), GetString(-322497174), GetString(-322494835), GetString(-322494845), GetString(-322497389), GetString(-322497403), GetString(-322497357), GetString(-322494653), GetString(-322494815), GetString(-322497376), GetString(-322490913)};

    /// <summary>
    /// Five keys, opening with -322491849, the same first key as Members053, Members057,
    /// Members063, Members073 and Members100.
    /// </summary>
    private static readonly string[] Members022 = new string[]{GetString(-322491849), GetString(-322497341), GetString(-322497304), GetString(-322497517), GetString(-322497487)};

    private static readonly string[] Members023 = new string[]{GetString(-322494227), GetString(-322497454), GetString(-322497424), GetString(-322496612), GetString(-322496634)};

    /// <summary>
    /// Nineteen keys: Members002's twelve and seven more. Three of the extras, -322492651,
    /// -322496594 and -322496557, also follow the twelve-key run in Members137, which puts two
    /// other keys before them.
    /// </summary>
    private static readonly string[] Members024 = new string[]{GetString(-322491668), GetString(-322494227), GetString(-322494146), GetString(-322496399), GetString(-322495517), GetString(-322527940), GetString(-322493330), GetString(-322491828), GetString(-322491804), GetString(-322495734), GetString(-322495690), GetString(-322495707), GetString(-322492651), GetString(-322496594), GetString(-322496557), GetString(-322496516), GetString(-322524600), GetString(-322494999), GetString(-322496537)};

    /// <summary>
    /// Four keys. Its first and last, -322495899 and -322495931, both occur in Members003, but
    /// there -322495931 comes first, so the two objects order these items the other way round.
    /// </summary>
    private static readonly string[] Members025 = new string[]{GetString(-322495899), GetString(-322496751), GetString(-322496716), GetString(-322495931)};

    /// <summary>
    /// Four keys: -322491668, -322495899, then the common pair -322491828, -322491804.
    /// </summary>
    private static readonly string[] Members026 = new string[]{GetString(-322491668), GetString(-322495899), GetString(-322491828), GetString(-322491804)};

    /// <summary>
    /// Eight keys. Its second key, -322496751, is also the second key of Members025.
    /// </summary>
    private static readonly string[] Members027 = new string[]{GetString(-322491668), GetString(-322496751), GetString(-322491828), GetString(-322491804), GetString(-322496674), GetString(-322496704), GetString(-322496653), GetString(-322496880)};

    /// <summary>
    /// Nine keys. Five of them (-322493012, -322493444, -322528240, -322492950, -322493055) recur
    /// in Members030, which reorders them and adds fourteen more.
    /// </summary>
    private static readonly string[] Members028 = new string[]{GetString(-322493012), GetString(-322493444), GetString(-322492962), GetString(-322528240), GetString(-322527940), GetString(-322492982), GetString(-322492932), GetString(-322492950), GetString(-322493055)};

    /// <summary>
    /// Ten keys. The run -322494227, -322494435, -322493159 here also appears in Members079,
    /// Members178 and Members203, where -322493055 always comes before it.
    /// </summary>
    private static readonly string[] Members029 = new string[]{GetString(-322494227), GetString(-322494435), GetString(-322493159), GetString(-322493184), GetString(-322496975), GetString(-322491771), GetString(-322496937), GetString(-322493061), GetString(-322493080), GetString(-322493289)};

    /// <summary>
    /// Nineteen keys. It opens with -322493055 and -322493012, the reverse of their relative order
    /// in Members028, where -322493012 is first and -322493055 last.
    /// </summary>
    private static readonly string[] Members030 = new string[]{GetString(-322493055), GetString(-322493012), GetString(-322493444), GetString(-322493309), GetString(-322528240), GetString(-322493264), GetString(-322493220), GetString(-322493236), GetString(-322493188), GetString(-322493202), GetString(-322496897), GetString(-322493437), GetString(-322493403), GetString(-322493357), GetString(-322493375), GetString(-322492950), GetString(-322496925), GetString(-322500210), GetString(-322500166)};

    /// <summary>
    /// Three keys. Members196 keeps the same first and last keys but has -322495829 in the middle
    /// instead of -322493444; Members032 and Members197 follow the same pattern with -322493912 as
    /// the last key.
    /// </summary>
    private static readonly string[] Members031 = new string[]{GetString(-322494227), GetString(-322493444), GetString(-322493671)};

    /// <summary>
    /// Differs from Members031 only in its last key, -322493912 instead of -322493671.
    /// </summary>
    private static readonly string[] Members032 = new string[]{GetString(-322494227), GetString(-322493444), GetString(-322493912)};

    /// <summary>
    /// Forty keys: every key of Members001 in its original order, with Members003's last five keys
    /// and five further keys inserted before Members001's final two, and -322497004 at the end.
    /// Members034, Members153 and Members186 all contain this sequence unchanged.
    /// </summary>
    private static readonly string[] Members033 = new string[]{GetString(-322494227), GetString(-322491668), GetString(-322493444), GetString(-322493460), GetString(-322493671), GetString(-322493692), GetString(-322526083), GetString(-322493643), GetString(-322493655), GetString(-322493614), GetString(-322493632), GetString(-322493587), GetString(-322493799), GetString(-322493817), GetString(-322493771), GetString(-322493791), GetString(-322493747), GetString(-322493711), GetString(-322493930), GetString(-322493890), GetString(-322493912), GetString(-322493872), GetString(-322493832), GetString(-322493851), GetString(-322493035), GetString(-322496415), GetString(-322495611), GetString(-322495948), GetString(-322495906), GetString(-322495931), GetString(-322495899), GetString(-322495100), GetString(-322496896), GetString(-322496848), GetString(-322496864), GetString(-322496815), GetString(-322496773), GetString(-322495582), GetString(-322495548), GetString(-322497004)};

    /// <summary>
    /// Members033's forty keys plus three more, forty-three items. Populate registers it right
    /// after Members033 under the same owner key.
    /// </summary>
    private static readonly string[] Members034 = new string[]{GetString(-322494227), GetString(-322491668), GetString(-322493444), GetString(-322493460), GetString(-322493671), GetString(-322493692), GetString(-322526083), GetString(-322493643), GetString(-322493655), GetString(-322493614), GetString(-322493632), GetString(-322493587), GetString(-322493799), GetString(-322493817), GetString(-322493771), GetString(-322493791), GetString(-322493747), GetString(-322493711), GetString(-322493930), GetString(-322493890), GetString(-322493912), GetString(-322493872), GetString(-322493832), GetString(-322493851), GetString(-322493035), GetString(-322496415), GetString(-322495611), GetString(-322495948), GetString(-322495906), GetString(-322495931), GetString(-322495899), GetString(-322495100), GetString(-322496896), GetString(-322496848), GetString(-322496864), GetString(-322496815), GetString(-322496773), GetString(-322495582), GetString(-322495548), GetString(-322497004), GetString(-322524600), GetString(-322494999), GetString(-322500186)};

    /// <summary>
    /// Nine keys. Its first three also open Members065, which then adds two keys of its own.
    /// </summary>
    private static readonly string[] Members035 = new string[]{GetString(-322500139), GetString(-322491668), GetString(-322506442), GetString(-322500100), GetString(-322500114), GetString(-322500128), GetString(-322494089), GetString(-322500337), GetString(-322500292)};

    /// <summary>
    /// Twenty-eight keys. All three keys of Members037 occur here, and Members325 starts and ends
    /// with the same keys as this array, -322500310 and -322491719.
    /// </summary>
    private static readonly string[] Members036 = new string[]{GetString(-322500310), GetString(-322500272), GetString(-322500230), GetString(-322500247), GetString(-322500465), GetString(-322500429), GetString(-322500448), GetString(-322491771), GetString(-322498052), GetString(-322500397), GetString(-322500415), GetString(-322494146), GetString(-322500377), GetString(-322500594), GetString(-322500568), GetString(-322500539), GetString(-322500502), GetString(-322499687), GetString(-322499707), GetString(-322499667), GetString(-322499629), GetString(-322499590), GetString(-322499810), GetString(-322499832), GetString(-322499802), GetString(-322499769), GetString(-322499736), GetString(-322491719)};

    /// <summary>
    /// Three keys, each also present in Members036. There the first two are adjacent and the third
    /// sits near the end.
    /// </summary>
    private static readonly string[] Members037 = new string[]{GetString(-322500465), GetString(-322500429), GetString(-322499736)};

    /// <summary>
    /// Six keys. Its last key, -322491719, is also the last of Members036 and Members325.
    /// </summary>
    private static readonly string[] Members038 = new string[]{GetString(-322499944), GetString(-322491668), GetString(-322500247), GetString(-322499962), GetString(-322499919), GetString(-322491719)};

    /// <summary>
    /// Seven keys, repeated exactly by Members047. Members066 holds the same seven with the first
    /// two swapped and -322494146 inserted third, eight in all.
    /// </summary>
    private static readonly string[] Members039 = new string[]{GetString(-322499881), GetString(-322491668), GetString(-322499901), GetString(-322491828), GetString(-322491804), GetString(-322499863), GetString(-322500073)};

    /// <summary>
    /// Seven keys. Its last four are also the last four of Members181. Its first two, -322527719
    /// and -322500005, open Members059, Members234, Members249 and Members268, while Members230
    /// holds the same two in reverse.
    /// </summary>
    private static readonly string[] Members040 = new string[]{GetString(-322527719), GetString(-322500005), GetString(-322500024), GetString(-322494653), GetString(-322499973), GetString(-322499992), GetString(-322499182)};

    private static readonly string[] Members041 = new string[]{GetString(-322500089), GetString(-322491668), GetString(-322500043), GetString(-322528240), GetString(-322500056), GetString(-322494013)};

    /// <summary>
    /// Six keys, the exact prefix of both Members133 (ten keys) and Members202 (seven keys).
    /// </summary>
    private static readonly string[] Members042 = new string[]{GetString(-322491668), GetString(-322492530), GetString(-322527940), GetString(-322493330), GetString(-322637608), GetString(-322499736)};

    /// <summary>
    /// Ten keys. Its last five, -322500024 through -322499246, also close Members238, and its
    /// second and third keys are Members238's second and third as well.
    /// </summary>
    private static readonly string[] Members043 = new string[]{GetString(-322499137), GetString(-322499105), GetString(-322499127), GetString(-322499087), GetString(-322499099), GetString(-322500024), GetString(-322499309), GetString(-322499326), GetString(-322499287), GetString(-322499246)};

    /// <summary>
    /// Six keys. Its first key, -322499259, also opens Members104 and Members106.
    /// </summary>
    private static readonly string[] Members044 = new string[]{GetString(-322499259), GetString(-322499137), GetString(-322491828), GetString(-322491804), GetString(-322499208), GetString(-322499223)};

    /// <summary>
    /// Four keys. They appear in the same order inside Members046, after -322491668, and as the
    /// first four keys of Members062.
    /// </summary>
    private static readonly string[] Members045 = new string[]{GetString(-322499440), GetString(-322499396), GetString(-322499419), GetString(-322499376)};

    private static readonly string[] Members046 = new string[]{GetString(-322491668), GetString(-322499440), GetString(-322499396), GetString(-322499419), GetString(-322499376), GetString(-322499336), GetString(-322499347)};

    /// <summary>
    /// An exact copy of Members039. Each registration iterates its own array, so the two objects
    /// get equal but separate item lists.
    /// </summary>
    private static readonly string[] Members047 = new string[]{GetString(-322499881), GetString(-322491668), GetString(-322499901), GetString(-322491828), GetString(-322491804), GetString(-322499863), GetString(-322500073)};

    /// <summary>
    /// Five keys. Members242 is an exact copy; Members243 extends it to seven keys and Members049
    /// to nine.
    /// </summary>
    private static readonly string[] Members048 = new string[]{GetString(-322499557), GetString(-322491336), GetString(-322491668), GetString(-322526034), GetString(-322526367)};

    /// <summary>
    /// Members243's seven keys plus -322499490 and -322499499, nine in all.
    /// </summary>
    private static readonly string[] Members049 = new string[]{GetString(-322499557), GetString(-322491336), GetString(-322491668), GetString(-322526034), GetString(-322526367), GetString(-322499582), GetString(-322499534), GetString(-322499490), GetString(-322499499)};

    /// <summary>
    /// Four keys, repeated exactly by Members244.
    /// </summary>
    private static readonly string[] Members050 = new string[]{GetString(-322499557), GetString(-322494227), GetString(-322491668), GetString(-322506442)};

    /// <summary>
    /// Seven keys. Its first five make up the whole of Members245.
    /// </summary>
    private static readonly string[] Members051 = new string[]{GetString(-322499557), GetString(-322500073), GetString(-322491668), GetString(-322526034), GetString(-322526367), GetString(-322499490), GetString(-322498662)};

    /// <summary>
    /// Twenty-nine keys, which Members187 repeats in order between a leading -322491849 and a
    /// trailing -322499881, thirty-one in all.
    /// </summary>
    private static readonly string[] Members052 = new string[]{GetString(-322495400), GetString(-322498656), GetString(-322527940), GetString(-322493330), GetString(-322492530), GetString(-322491668), GetString(-322494022), GetString(-322491771), GetString(-322498052), GetString(-322498608), GetString(-322498617), GetString(-322498570), GetString(-322498581), GetString(-322498800), GetString(-322493851), GetString(-322498753), GetString(-322498777), GetString(-322498738), GetString(-322498689), GetString(-322498706), GetString(-322498918), GetString(-322498937), GetString(-322498901), GetString(-322498868), GetString(-322498831), GetString(-322499046), GetString(-322499071), GetString(-322499029), GetString(-322498993)};

    private static readonly string[] Members053 = new string[]{GetString(-322491849), GetString(-322498948), GetString(-322498967), GetString(-322502259)};

    private static readonly string[] Members054 = new string[]{GetString(-322502230), GetString(-322502179), GetString(-322502146), GetString(-322502161)};

    private static readonly string[] Members055 = new string[]{GetString(-322521988), GetString(-322502379), GetString(-322502344)};

    private static readonly string[] Members056 = new string[]{GetString(-322502359), GetString(-322502230), GetString(-322502318), GetString(-322502282), GetString(-322502300), GetString(-322502511)};

    /// <summary>
    /// Twenty-one keys. Although it is declared before Members058, Populate registers it after that
    /// array, so its object comes later in the list.
    /// </summary>
    private static readonly string[] Members057 = new string[]{GetString(-322491849), GetString(-322502468), GetString(-322502487), GetString(-322502445), GetString(-322502410), GetString(-322502429), GetString(-322502647), GetString(-322502613), GetString(-322502580), GetString(-322502550), GetString(-322501750), GetString(-322501713), GetString(-322501684), GetString(-322501647), GetString(-322501869), GetString(-322501842), GetString(-322501805), GetString(-322501778), GetString(-322501995), GetString(-322501963), GetString(-322501932)};

    /// <summary>
    /// Eighteen keys: Members121's ten, then eight more. The last five of those eight also close
    /// Members256.
    /// </summary>
    private static readonly string[] Members058 = new string[]{GetString(-322491668), GetString(-322501900), GetString(-322494146), GetString(-322501918), GetString(-322502123), GetString(-322527940), GetString(-322493330), GetString(-322491771), GetString(-322498052), GetString(-322502143), GetString(-322528805), GetString(-322502103), GetString(-322502055), GetString(-322502019), GetString(-322502041), GetString(-322497230), GetString(-322501238), GetString(-322501199)};

    /// <summary>
    /// Ten keys, repeated exactly by Members249.
    /// </summary>
    private static readonly string[] Members059 = new string[]{GetString(-322527719), GetString(-322500005), GetString(-322500024), GetString(-322499309), GetString(-322501167), GetString(-322501132), GetString(-322527940), GetString(-322501349), GetString(-322491771), GetString(-322498052)};

    /// <summary>
    /// Fifteen keys. Ten of them also occur in Members250, in a different order.
    /// </summary>
    private static readonly string[] Members060 = new string[]{GetString(-322491668), GetString(-322494146), GetString(-322527940), GetString(-322493330), GetString(-322501371), GetString(-322491828), GetString(-322491804), GetString(-322501333), GetString(-322494835), GetString(-322501295), GetString(-322501251), GetString(-322501277), GetString(-322501502), GetString(-322501466), GetString(-322501430)};

    private static readonly string[] Members061 = new string[]{GetString(-322501408), GetString(-322501628)};

    /// <summary>
    /// Twenty-two keys, opening with all four keys of Members045 and then eighteen more.
    /// </summary>
    private static readonly string[] Members062 = new string[]{GetString(-322499440), GetString(-322499396), GetString(-322499419), GetString(-322499376), GetString(-322501593), GetString(-322501551), GetString(-322501517), GetString(-322500716), GetString(-322500682), GetString(-322500644), GetString(-322500611), GetString(-322500637), GetString(-322500856), GetString(-322500822), GetString(-322500793), GetString(-322500970), GetString(-322500953), GetString(-322500870), GetString(-322501092), GetString(-322501061), GetString(-322501027), GetString(-322501000)};

    /// <summary>
    /// Seven keys. Its third key, -322635389, is the second of the two keys in Members188.
    /// </summary>
    private static readonly string[] Members063 = new string[]{GetString(-322491849), GetString(-322635369), GetString(-322635389), GetString(-322635343), GetString(-322635305), GetString(-322635268), GetString(-322635489)};

    /// <summary>
    /// Two keys, repeated exactly by Members251.
    /// </summary>
    private static readonly string[] Members064 = new string[]{GetString(-322635512), GetString(-322635472)};

    private static readonly string[] Members065 = new string[]{GetString(-322500139), GetString(-322491668), GetString(-322506442), GetString(-322637685), GetString(-322637647)};

    /// <summary>
    /// Eight keys: the seven of Members039 with the first two swapped and -322494146 added third.
    /// </summary>
    private static readonly string[] Members066 = new string[]{GetString(-322491668), GetString(-322499881), GetString(-322494146), GetString(-322499901), GetString(-322491828), GetString(-322491804), GetString(-322499863), GetString(-322500073)};

    /// <summary>
    /// Eighty-seven keys, so its object gets 87 items, one AddItem call each. It mixes keys seen
    /// elsewhere, such as -322497568, -322494924 and -322495690, with many that appear only here.
    /// </summary>
    private static readonly string[] Members067 = new string[]{GetString(-322491668), GetString(-322491849), GetString(-322635434), GetString(-322497685), GetString(-322491828), GetString(-322635393), GetString(-322493655), GetString(-322635419), GetString(-322635629), GetString(-322498800), GetString(-322635590), GetString(-322635611), GetString(-322491771), GetString(-322498052), GetString(-322635571), GetString(-322635527), GetString(-322635745), GetString(-322635719), GetString(-322635688), GetString(-322635660), GetString(-322634864), GetString(-322634819), GetString(-322634845), GetString(-322634808), GetString(-322634774), GetString(-322634996), GetString(-322634974), GetString(-322634940), GetString(-322634912), GetString(-322635134), GetString(-322635091), GetString(-322635054), GetString(-322635016), GetString(-322635037), GetString(-322635201), GetString(-322635170), GetString(-322635200), GetString(-322635165), GetString(-322634306), GetString(-322634336), GetString(-322634298), GetString(-322634258), GetString(-322634474), GetString(-322634441), GetString(-322634417), GetString(-322495690), GetString(-322634377), GetString(-322493711), GetString(-322634397), GetString(-322634612), GetString(-322634574), GetString(-322634536), GetString(-322634560), GetString(-322634515), GetString(-322634733), GetString(-322634700), GetString(-322634719), GetString(-322634676), GetString(-322497568), GetString(-322494924), GetString(-322634646), GetString(-322501466), GetString(-322501502), GetString(-322633835), GetString(-322633810), GetString(-322633781), GetString(-322633745), GetString(-322633971), GetString(-322633935), GetString(-322633889), GetString(-322633914), GetString(-322633888), GetString(-322634103), GetString(-322634069), GetString(-322633992), GetString(-322634209), GetString(-322634184), GetString(-322634154), GetString(-322634134), GetString(-322637425), GetString(-322637395), GetString(-322637362), GetString(-322637327), GetString(-322637561), GetString(-322637535), GetString(-322637442), GetString(-322637668)};

    /// <summary>
    /// Members002's twelve keys followed by -322496516, -322524600 and -322496537. Those are the
    /// same three keys that end Members024, except that Members024 puts -322494999 before the last
    /// one.
    /// </summary>
    private static readonly string[] Members068 = new string[]{GetString(-322491668), GetString(-322494227), GetString(-322494146), GetString(-322496399), GetString(-322495517), GetString(-322527940), GetString(-322493330), GetString(-322491828), GetString(-322491804), GetString(-322495734), GetString(-322495690), GetString(-322495707), GetString(-322496516), GetString(-322524600), GetString(-322496537)};

    private static readonly string[] Members069 = new string[]{GetString(-322637623), GetString(-322637585), GetString(-322492530)};

    /// <summary>
    /// Two keys, -322491668 and -322506442. -322491668 also appears in dozens of other arrays, so
    /// many objects carry an item built from it.
    /// </summary>
    private static readonly string[] Members070 = new string[]{GetString(-322491668), GetString(-322506442)};

    private static readonly string[] Members071 = new string[]{GetString(-322637800), GetString(-322637817), GetString(-322637778), GetString(-322491771), GetString(-322637738), GetString(-322527940), GetString(-322637756), GetString(-322637711)};

    private static readonly string[] Members072 = new string[]{GetString(-322491668), GetString(-322494089), GetString(-322636906), GetString(-322502123)};

    /// <summary>
    /// Thirteen keys. It ends with -322492397 and -322494163, the same two keys that end
    /// Members079.
    /// </summary>
    private static readonly string[] Members073 = new string[]{GetString(-322491849), GetString(-322495400), GetString(-322636919), GetString(-322636876), GetString(-322636833), GetString(-322636803), GetString(-322637031), GetString(-322637007), GetString(-322636981), GetString(-322636959), GetString(-322637181), GetString(-322492397), GetString(-322494163)};

    private static readonly string[] Members074 = new string[]{GetString(-322494227), GetString(-322637152), GetString(-322637120), GetString(-322637087)};

    /// <summary>
    /// Eleven keys. It opens with -322491849 and -322495400, the same two keys that open Members073
    /// and Members078.
    /// </summary>
    private static readonly string[] Members075 = new string[]{GetString(-322491849), GetString(-322495400), GetString(-322637249), GetString(-322637274), GetString(-322637228), GetString(-322637190), GetString(-322637205), GetString(-322636392), GetString(-322636407), GetString(-322636363), GetString(-322636322)};

    private static readonly string[] Members076 = new string[]{GetString(-322491849), GetString(-322636351), GetString(-322636317), GetString(-322636539), GetString(-322636507)};

    /// <summary>
    /// Nineteen keys. Its second key, -322634864, also occurs inside Members067.
    /// </summary>
    private static readonly string[] Members077 = new string[]{GetString(-322491849), GetString(-322634864), GetString(-322636424), GetString(-322636442), GetString(-322636652), GetString(-322636622), GetString(-322636584), GetString(-322636606), GetString(-322636566), GetString(-322636779), GetString(-322636742), GetString(-322636711), GetString(-322636733), GetString(-322636692), GetString(-322635893), GetString(-322635856), GetString(-322635825), GetString(-322635786), GetString(-322636003)};

    /// <summary>
    /// A long array that opens with -322491849 and -322495400, like Members073 and Members075.
    /// Further in, it also holds the run -322494227, -322494435, -322493055.
    /// </summary>
    private static readonly string[] Members078 = new string[]{GetString(-322491849), GetString(-322495400), GetString(-322636030), GetString(-322635980), GetString(-322635942), GetString(-322635958), GetString(-322635913), GetString(-322636131), GetString(-322636100), GetString(-322636119), GetString(-322636081), GetString(-322636034), GetString(-322494227), GetString(-322494435), GetString(-322493055), GetString(-322636049), GetString(-322634719), GetString(-322636261), GetString(-322636282), GetString(-322636231), GetString(-322636247), GetString(-322636204), GetString(-322636164), GetString(-322636190), GetString(-322639472), GetString(-322639429), GetString(-322639453), GetString(-322639408), GetString(-322639366), GetString(-322639384), GetString(-322639591), GetString(-322639613), GetString(-322639570), GetString(-322639524), GetString(-322639545), GetString(-322639506), GetString(-322639716), GetString(-322639737), GetString(-322639696), GetString(-322639712), GetString(-322639667), GetString(-322639627), GetString(-322639843), GetString(-322639867), GetString(-322639827), GetString(-322639784), GetString(-322639799), GetString(-322639757), GetString(-322639776), GetString(-322638965), GetString(-322638924), GetString(-322638892)};

    /// <summary>
    /// Sixteen keys. It opens with -322493055, -322494227, -322494435, -322493159, the same four
    /// that open Members178 and Members203.
    /// </summary>
    private static readonly string[] Members079 = new string[]{GetString(-322493055), GetString(-322494227), GetString(-322494435), GetString(-322493159), GetString(-322638906), GetString(-322638869), GetString(-322639092), GetString(-322639059), GetString(-322639021), GetString(-322638987), GetString(-322639216), GetString(-322639189), GetString(-322639147), GetString(-322493220), GetString(-322492397), GetString(-322494163)};

    /// <summary>
    /// Eight keys. Members081 keeps all of them except -322638433 and adds -322491526 and
    /// -322638418 after the first key.
    /// </summary>
    private static readonly string[] Members080 = new string[]{GetString(-322491599), GetString(-322491849), GetString(-322639109), GetString(-322639337), GetString(-322639311), GetString(-322639287), GetString(-322638433), GetString(-322492397)};

    /// <summary>
    /// Nine keys, opening with -322491599 and -322491526 as Members103, Members107 and Members110
    /// do.
    /// </summary>
    private static readonly string[] Members081 = new string[]{GetString(-322491599), GetString(-322491526), GetString(-322638418), GetString(-322491849), GetString(-322639109), GetString(-322639337), GetString(-322639311), GetString(-322639287), GetString(-322492397)};

    /// <summary>
    /// Thirteen keys. Although declared first, it is registered after Members083, so the list holds
    /// the Members083 object before this one.
    /// </summary>
    private static readonly string[] Members082 = new string[]{GetString(-322638376), GetString(-322638394), GetString(-322491849), GetString(-322638341), GetString(-322638360), GetString(-322638567), GetString(-322638586), GetString(-322638537), GetString(-322638556), GetString(-322638509), GetString(-322638527), GetString(-322491599), GetString(-322492397)};

    /// <summary>
    /// Twelve keys. It ends with -322492397, like many arrays in this part of the class.
    /// </summary>
    private static readonly string[] Members083 = new string[]{GetString(-322638481), GetString(-322638693), GetString(-322638716), GetString(-322638672), GetString(-322638626), GetString(-322638650), GetString(-322638609), GetString(-322638827), GetString(-322638795), GetString(-322638770), GetString(-322638725), GetString(-322492397)};

    /// <summary>
    /// Three keys, all of which occur in Members085 at its third, fifth and sixth positions.
    /// </summary>
    private static readonly string[] Members084 = new string[]{GetString(-322638748), GetString(-322637932), GetString(-322637896)};

    private static readonly string[] Members085 = new string[]{GetString(-322637913), GetString(-322637866), GetString(-322638748), GetString(-322493289), GetString(-322637932), GetString(-322637896), GetString(-322637882), GetString(-322637832), GetString(-322637850), GetString(-322492397)};

    /// <summary>
    /// Ten keys. It ends with -322637993, which also ends Members087, Members096, Members097 and
    /// Members099.
    /// </summary>
    private static readonly string[] Members086 = new string[]{GetString(-322491159), GetString(-322528300), GetString(-322527940), GetString(-322491500), GetString(-322638056), GetString(-322638078), GetString(-322638034), GetString(-322490378), GetString(-322638043), GetString(-322637993)};

    /// <summary>
    /// Fifteen keys, opening with -322638056 as Members088 does.
    /// </summary>
    private static readonly string[] Members087 = new string[]{GetString(-322638056), GetString(-322491445), GetString(-322491124), GetString(-322491077), GetString(-322491102), GetString(-322491059), GetString(-322491019), GetString(-322491233), GetString(-322491254), GetString(-322491207), GetString(-322491170), GetString(-322491187), GetString(-322491139), GetString(-322491159), GetString(-322637993)};

    private static readonly string[] Members088 = new string[]{GetString(-322638056), GetString(-322527940), GetString(-322491668), GetString(-322491677)};

    private static readonly string[] Members089 = new string[]{GetString(-322491668), GetString(-322637993), GetString(-322638015)};

    private static readonly string[] Members090 = new string[]{GetString(-322491599), GetString(-322637968), GetString(-322638187), GetString(-322638208), GetString(-322638164), GetString(-322638120), GetString(-322501900), GetString(-322638141), GetString(-322638100), GetString(-322638310), GetString(-322638330), GetString(-322638282), GetString(-322638297), GetString(-322638249), GetString(-322638268), GetString(-322638226), GetString(-322641513), GetString(-322641535), GetString(-322641495), GetString(-322641454), GetString(-322641410), GetString(-322641435), GetString(-322492397)};

    /// <summary>
    /// Forty-one keys, identical to Members092. Populate registers Members092 first, under a
    /// different object key.
    /// </summary>
    private static readonly string[] Members091 = new string[]{GetString(-322496896), GetString(-322641658), GetString(-322491668), GetString(-322493614), GetString(-322493460), GetString(-322641613), GetString(-322493692), GetString(-322526083), GetString(-322493643), GetString(-322493655), GetString(-322493671), GetString(-322641574), GetString(-322641597), GetString(-322641558), GetString(-322641769), GetString(-322493912), GetString(-322641742), GetString(-322641708), GetString(-322641672), GetString(-322493890), GetString(-322641890), GetString(-322641914), GetString(-322641879), GetString(-322641835), GetString(-322641793), GetString(-322641813), GetString(-322641002), GetString(-322641022), GetString(-322640981), GetString(-322640945), GetString(-322640901), GetString(-322640928), GetString(-322641145), GetString(-322641114), GetString(-322641075), GetString(-322641042), GetString(-322641251), GetString(-322641274), GetString(-322641228), GetString(-322641248), GetString(-322641199)};

    /// <summary>
    /// Copy of Members091. The two objects differ only in their object keys and their places in the
    /// list.
    /// </summary>
    private static readonly string[] Members092 = new string[]{GetString(-322496896), GetString(-322641658), GetString(-322491668), GetString(-322493614), GetString(-322493460), GetString(-322641613), GetString(-322493692), GetString(-322526083), GetString(-322493643), GetString(-322493655), GetString(-322493671), GetString(-322641574), GetString(-322641597), GetString(-322641558), GetString(-322641769), GetString(-322493912), GetString(-322641742), GetString(-322641708), GetString(-322641672), GetString(-322493890), GetString(-322641890), GetString(-322641914), GetString(-322641879), GetString(-322641835), GetString(-322641793), GetString(-322641813), GetString(-322641002), GetString(-322641022), GetString(-322640981), GetString(-322640945), GetString(-322640901), GetString(-322640928), GetString(-322641145), GetString(-322641114), GetString(-322641075), GetString(-322641042), GetString(-322641251), GetString(-322641274), GetString(-322641228), GetString(-322641248), GetString(-322641199)};

    /// <summary>
    /// Twelve keys. The run -322494107, -322491159, -322490394, -322494463, -322491207 appears
    /// consecutively here and in Members094 and Members095 alike.
    /// </summary>
    private static readonly string[] Members093 = new string[]{GetString(-322641176), GetString(-322641385), GetString(-322494383), GetString(-322641404), GetString(-322641364), GetString(-322494107), GetString(-322491159), GetString(-322490394), GetString(-322494463), GetString(-322491207), GetString(-322493220), GetString(-322493547)};

    private static readonly string[] Members094 = new string[]{GetString(-322641157), GetString(-322641176), GetString(-322494107), GetString(-322491159), GetString(-322490394), GetString(-322494463), GetString(-322491207)};

    /// <summary>
    /// Twelve keys sharing its first two and its last key with Members093, plus the same five-key
    /// run, with -322638056, -322494163 and -322638034 added.
    /// </summary>
    private static readonly string[] Members095 = new string[]{GetString(-322641176), GetString(-322641385), GetString(-322638056), GetString(-322494163), GetString(-322494107), GetString(-322491159), GetString(-322490394), GetString(-322494463), GetString(-322491207), GetString(-322493220), GetString(-322638034), GetString(-322493547)};

    private static readonly string[] Members096 = new string[]{GetString(-322641320), GetString(-322638056), GetString(-322494107), GetString(-322637993)};

    /// <summary>
    /// Twenty-three keys. They include -322638056 at the fourth position and end with -322637993,
    /// as Members087 does.
    /// </summary>
    private static readonly string[] Members097 = new string[]{GetString(-322641176), GetString(-322641385), GetString(-322641338), GetString(-322638056), GetString(-322494163), GetString(-322527940), GetString(-322494107), GetString(-322641293), GetString(-322640481), GetString(-322493561), GetString(-322490394), GetString(-322494463), GetString(-322491207), GetString(-322640503), GetString(-322640456), GetString(-322640471), GetString(-322640431), GetString(-322640448), GetString(-322491159), GetString(-322640397), GetString(-322640415), GetString(-322493547), GetString(-322637993)};

    private static readonly string[] Members098 = new string[]{GetString(-322641176), GetString(-322641385), GetString(-322640632), GetString(-322640590), GetString(-322640548)};

    private static readonly string[] Members099 = new string[]{GetString(-322641176), GetString(-322641385), GetString(-322641338), GetString(-322638056), GetString(-322527940), GetString(-322640568), GetString(-322640518), GetString(-322640533), GetString(-322640745), GetString(-322640481), GetString(-322530533), GetString(-322494107), GetString(-322490394), GetString(-322494463), GetString(-322491207), GetString(-322637993)};

    /// <summary>
    /// Thirty-three keys. Members102 keeps its first twenty-nine, then inserts five keys before the
    /// last four, thirty-eight in all.
    /// </summary>
    private static readonly string[] Members100 = new string[]{GetString(-322491849), GetString(-322494227), GetString(-322527940), GetString(-322493330), GetString(-322641157), GetString(-322637832), GetString(-322640766), GetString(-322640720), GetString(-322640682), GetString(-322640704), GetString(-322640664), GetString(-322640877), GetString(-322640835), GetString(-322640857), GetString(-322640822), GetString(-322640784), GetString(-322639975), GetString(-322639938), GetString(-322639963), GetString(-322639925), GetString(-322639888), GetString(-322640103), GetString(-322640065), GetString(-322640092), GetString(-322640052), GetString(-322491207), GetString(-322640012), GetString(-322640228), GetString(-322640249), GetString(-322640210), GetString(-322640176), GetString(-322640139), GetString(-322640359)};

    private static readonly string[] Members101 = new string[]{GetString(-322491349), GetString(-322506695), GetString(-322640323)};

    /// <summary>
    /// Thirty-eight keys: Members100's first twenty-nine, then -322640342, -322640295, -322640313,
    /// -322640268, -322492397, then Members100's last four.
    /// </summary>
    private static readonly string[] Members102 = new string[]{GetString(-322491849), GetString(-322494227), GetString(-322527940), GetString(-322493330), GetString(-322641157), GetString(-322637832), GetString(-322640766), GetString(-322640720), GetString(-322640682), GetString(-322640704), GetString(-322640664), GetString(-322640877), GetString(-322640835), GetString(-322640857), GetString(-322640822), GetString(-322640784), GetString(-322639975), GetString(-322639938), GetString(-322639963), GetString(-322639925), GetString(-322639888), GetString(-322640103), GetString(-322640065), GetString(-322640092), GetString(-322640052), GetString(-322491207), GetString(-322640012), GetString(-322640228), GetString(-322640249), GetString(-322640342), GetString(-322640295), GetString(-322640313), GetString(-322640268), GetString(-322492397), GetString(-322640210), GetString(-322640176), GetString(-322640139), GetString(-322640359)};

    /// <summary>
    /// Twenty-nine keys, opening with -322491599 and -322491526.
    /// </summary>
    private static readonly string[] Members103 = new string[]{GetString(-322491599), GetString(-322491526), GetString(-322640283), GetString(-322643568), GetString(-322491541), GetString(-322643578), GetString(-322643529), GetString(-322643491), GetString(-322643515), GetString(-322643478), GetString(-322643689), GetString(-322643652), GetString(-322643667), GetString(-322643621), GetString(-322643585), GetString(-322643602), GetString(-322643809), GetString(-322643833), GetString(-322637832), GetString(-322641157), GetString(-322494336), GetString(-322637850), GetString(-322643790), GetString(-322643803), GetString(-322492397), GetString(-322643761), GetString(-322643725), GetString(-322643941), GetString(-322643905)};

    private static readonly string[] Members104 = new string[]{GetString(-322499259), GetString(-322643934), GetString(-322643884), GetString(-322506442), GetString(-322492397)};

    private static readonly string[] Members105 = new string[]{GetString(-322637850), GetString(-322491668), GetString(-322643899), GetString(-322643851), GetString(-322643872), GetString(-322643057), GetString(-322529350), GetString(-322493981)};

    private static readonly string[] Members106 = new string[]{GetString(-322499259), GetString(-322491110), GetString(-322643018), GetString(-322643040), GetString(-322643761), GetString(-322642997), GetString(-322643725)};

    private static readonly string[] Members107 = new string[]{GetString(-322491599), GetString(-322491526), GetString(-322641157), GetString(-322637832), GetString(-322642957), GetString(-322491110), GetString(-322490378), GetString(-322637800), GetString(-322493220), GetString(-322643180), GetString(-322643197), GetString(-322643154), GetString(-322643114), GetString(-322643073), GetString(-322643097), GetString(-322643314), GetString(-322643266), GetString(-322643285), GetString(-322643241), GetString(-322643260), GetString(-322643218), GetString(-322491849), GetString(-322494227), GetString(-322494435), GetString(-322643428), GetString(-322643443), GetString(-322643406), GetString(-322643368), GetString(-322643389), GetString(-322643350), GetString(-322642545), GetString(-322642511), GetString(-322642476), GetString(-322642435), GetString(-322642462), GetString(-322642682)};

    private static readonly string[] Members108 = new string[]{GetString(-322643621), GetString(-322642647), GetString(-322642608), GetString(-322642569), GetString(-322642591), GetString(-322643491), GetString(-322643478), GetString(-322642809), GetString(-322643872), GetString(-322642765), GetString(-322642727), GetString(-322637850), GetString(-322492397)};

    /// <summary>
    /// A long array whose middle repeats Members100's run from -322640720 to -322640052. Its last
    /// nine keys are exactly the last nine of Members102.
    /// </summary>
    private static readonly string[] Members109 = new string[]{GetString(-322641157), GetString(-322642690), GetString(-322642717), GetString(-322642938), GetString(-322637832), GetString(-322642900), GetString(-322640720), GetString(-322640682), GetString(-322640704), GetString(-322640664), GetString(-322640877), GetString(-322640835), GetString(-322640857), GetString(-322640822), GetString(-322640784), GetString(-322639975), GetString(-322639938), GetString(-322639963), GetString(-322639925), GetString(-322639888), GetString(-322640103), GetString(-322640065), GetString(-322640092), GetString(-322640052), GetString(-322642856), GetString(-322642875), GetString(-322642831), GetString(-322642020), GetString(-322491207), GetString(-322640012), GetString(-322640228), GetString(-322640249), GetString(-322642037), GetString(-322641992), GetString(-322493061), GetString(-322642014), GetString(-322641966), GetString(-322641979), GetString(-322641932), GetString(-322642149), GetString(-322642114), GetString(-322642130), GetString(-322642143), GetString(-322642093), GetString(-322642107), GetString(-322642066), GetString(-322642278), GetString(-322642295), GetString(-322642252), GetString(-322642214), GetString(-322642237), GetString(-322642197), GetString(-322642413), GetString(-322642378), GetString(-322642340), GetString(-322642363), GetString(-322642326), GetString(-322645617), GetString(-322645581), GetString(-322645546), GetString(-322645507), GetString(-322645534), GetString(-322645750), GetString(-322645707), GetString(-322645668), GetString(-322645642), GetString(-322645869), GetString(-322645841), GetString(-322645813), GetString(-322645787), GetString(-322645954), GetString(-322645926), GetString(-322640342), GetString(-322640295), GetString(-322640313), GetString(-322640268), GetString(-322492397), GetString(-322640210), GetString(-322640176), GetString(-322640139), GetString(-322640359)};

    /// <summary>
    /// A long array that shares with Members111 the thirteen-key run from -322645354 to -322644578.
    /// Both arrays open with -322491599.
    /// </summary>
    private static readonly string[] Members110 = new string[]{GetString(-322491599), GetString(-322491526), GetString(-322490394), GetString(-322494107), GetString(-322493547), GetString(-322641157), GetString(-322642690), GetString(-322642717), GetString(-322637832), GetString(-322491849), GetString(-322645898), GetString(-322641454), GetString(-322645912), GetString(-322645106), GetString(-322494070), GetString(-322645058), GetString(-322645077), GetString(-322645033), GetString(-322645000), GetString(-322502359), GetString(-322645217), GetString(-322490893), GetString(-322645238), GetString(-322640503), GetString(-322491207), GetString(-322640283), GetString(-322637800), GetString(-322525389), GetString(-322645206), GetString(-322645153), GetString(-322645173), GetString(-322527057), GetString(-322645125), GetString(-322645143), GetString(-322645354), GetString(-322645314), GetString(-322645329), GetString(-322645289), GetString(-322645309), GetString(-322645265), GetString(-322645478), GetString(-322645493), GetString(-322645459), GetString(-322645429), GetString(-322645386), GetString(-322493220), GetString(-322644578), GetString(-322644593), GetString(-322644548), GetString(-322644573), GetString(-322494336), GetString(-322642037), GetString(-322641992), GetString(-322641932), GetString(-322642149), GetString(-322643568), GetString(-322644540), GetString(-322644504), GetString(-322644727), GetString(-322644684), GetString(-322644704)};

    private static readonly string[] Members111 = new string[]{GetString(-322491599), GetString(-322644664), GetString(-322644615), GetString(-322644631), GetString(-322644844), GetString(-322644802), GetString(-322644821), GetString(-322644785), GetString(-322644739), GetString(-322644758), GetString(-322644966), GetString(-322494107), GetString(-322645217), GetString(-322640503), GetString(-322644983), GetString(-322644940), GetString(-322491207), GetString(-322501900), GetString(-322644901), GetString(-322644867), GetString(-322525389), GetString(-322645206), GetString(-322645153), GetString(-322644895), GetString(-322645173), GetString(-322527057), GetString(-322645125), GetString(-322645143), GetString(-322645354), GetString(-322645314), GetString(-322645329), GetString(-322645289), GetString(-322645309), GetString(-322645265), GetString(-322645478), GetString(-322645493), GetString(-322645459), GetString(-322645429), GetString(-322645386), GetString(-322493220), GetString(-322644578), GetString(-322644085), GetString(-322644050), GetString(-322644012), GetString(-322643976), GetString(-322644198), GetString(-322494336), GetString(-322491849), GetString(-322644224), GetString(-322645033), GetString(-322492397), GetString(-322644704)};

    /// <summary>
    /// Five keys. Members113 matches it except for the last key, -322644120 there instead of
    /// -322485784.
    /// </summary>
    private static readonly string[] Members112 = new string[]{GetString(-322644191), GetString(-322644140), GetString(-322644153), GetString(-322644104), GetString(-322485784)};

    private static readonly string[] Members113 = new string[]{GetString(-322644191), GetString(-322644140), GetString(-322644153), GetString(-322644104), GetString(-322644120)};

    /// <summary>
    /// Thirty-seven keys, laid out like Members102 but with -322644327 fourth instead of -322493330
    /// and without -322492397.
    /// </summary>
    private static readonly string[] Members114 = new string[]{GetString(-322491849), GetString(-322494227), GetString(-322527940), GetString(-322644327), GetString(-322641157), GetString(-322637832), GetString(-322640766), GetString(-322640720), GetString(-322640682), GetString(-322640704), GetString(-322640664), GetString(-322640877), GetString(-322640835), GetString(-322640857), GetString(-322640822), GetString(-322640784), GetString(-322639975), GetString(-322639938), GetString(-322639963), GetString(-322639925), GetString(-322639888), GetString(-322640103), GetString(-322640065), GetString(-322640092), GetString(-322640052), GetString(-322491207), GetString(-322640012), GetString(-322640228), GetString(-322640249), GetString(-322640342), GetString(-322640295), GetString(-322640313), GetString(-322640268), GetString(-322640210), GetString(-322640176), GetString(-322640139), GetString(-322640359)};

    private static readonly string[] Members115 = new string[]{GetString(-322491599), GetString(-322644343), GetString(-322644297), GetString(-322641157), GetString(-322642690), GetString(-322642717), GetString(-322642900), GetString(-322644261), GetString(-322644234), GetString(-322644469), GetString(-322493220), GetString(-322644429)};

    private static readonly string[] Members116 = new string[]{GetString(-322527057), GetString(-322491295), GetString(-322490461)};

    private static readonly string[] Members117 = new string[]{GetString(-322644504), GetString(-322527057), GetString(-322644391), GetString(-322644355)};

    private static readonly string[] Members118 = new string[]{GetString(-322644382), GetString(-322647664), GetString(-322647618), GetString(-322647639), GetString(-322647596), GetString(-322647556)};

    private static readonly string[] Members119 = new string[]{GetString(-322647191), GetString(-322638892), GetString(-322647399), GetString(-322647418), GetString(-322502282), GetString(-322492397)};

    private static readonly string[] Members120 = new string[]{GetString(-322501900), GetString(-322647369), GetString(-322647385), GetString(-322491572), GetString(-322647342), GetString(-322647298), GetString(-322647321), GetString(-322647533)};

    /// <summary>
    /// The first ten keys of Members058. Members152, Members256, Members264 and Members317 also
    /// start with these ten and then diverge.
    /// </summary>
    private static readonly string[] Members121 = new string[]{GetString(-322491668), GetString(-322501900), GetString(-322494146), GetString(-322501918), GetString(-322502123), GetString(-322527940), GetString(-322493330), GetString(-322491771), GetString(-322498052), GetString(-322502143)};

    /// <summary>
    /// Three keys, repeated exactly by Members326.
    /// </summary>
    private static readonly string[] Members122 = new string[]{GetString(-322527940), GetString(-322522433), GetString(-322647496)};

    /// <summary>
    /// Eleven keys. Members241 holds the same eleven, differing only in the order of the last two.
    /// </summary>
    private static readonly string[] Members123 = new string[]{GetString(-322491668), GetString(-322494227), GetString(-322647514), GetString(-322647467), GetString(-322647427), GetString(-322491828), GetString(-322491804), GetString(-322647443), GetString(-322646632), GetString(-322494146), GetString(-322646654)};

    /// <summary>
    /// Six keys. Members247 drops -322646608, Members253 adds -322658192 and -322658205, and
    /// Members327 repeats Members253 with two keys appended again.
    /// </summary>
    private static readonly string[] Members124 = new string[]{GetString(-322494227), GetString(-322527940), GetString(-322493330), GetString(-322646608), GetString(-322646565), GetString(-322646590)};

    /// <summary>
    /// Members002's twelve keys plus -322646554, thirteen in all.
    /// </summary>
    private static readonly string[] Members125 = new string[]{GetString(-322491668), GetString(-322494227), GetString(-322494146), GetString(-322496399), GetString(-322495517), GetString(-322527940), GetString(-322493330), GetString(-322491828), GetString(-322491804), GetString(-322495734), GetString(-322495690), GetString(-322495707), GetString(-322646554)};

    private static readonly string[] Members126 = new string[]{GetString(-322646759), GetString(-322491668), GetString(-322638015), GetString(-322493330), GetString(-322527940), GetString(-322646782), GetString(-322499881), GetString(-322494342), GetString(-322646750), GetString(-322646705), GetString(-322646668)};

    private static readonly string[] Members127 = new string[]{GetString(-322646681), GetString(-322491668), GetString(-322646896), GetString(-322646850), GetString(-322646871), GetString(-322645125), GetString(-322646832), GetString(-322646789), GetString(-322646810), GetString(-322523971), GetString(-322492777)};

    private static readonly string[] Members128 = new string[]{GetString(-322647021), GetString(-322495414), GetString(-322646986), GetString(-322647002), GetString(-322646951), GetString(-322506695), GetString(-322646971)};

    private static readonly string[] Members129 = new string[]{GetString(-322647021), GetString(-322527057), GetString(-322491828), GetString(-322494146)};

    private static readonly string[] Members130 = new string[]{GetString(-322646935), GetString(-322491668), GetString(-322494146), GetString(-322527057), GetString(-322529031), GetString(-322646129)};

    private static readonly string[] Members131 = new string[]{GetString(-322646935), GetString(-322495414), GetString(-322647002), GetString(-322646951)};

    /// <summary>
    /// Members002's twelve keys and thirteen more, twenty-five in all. Its fifteenth and sixteenth
    /// keys, -322646759 and -322646681, are the first keys of Members126 and Members127.
    /// </summary>
    private static readonly string[] Members132 = new string[]{GetString(-322491668), GetString(-322494227), GetString(-322494146), GetString(-322496399), GetString(-322495517), GetString(-322527940), GetString(-322493330), GetString(-322491828), GetString(-322491804), GetString(-322495734), GetString(-322495690), GetString(-322495707), GetString(-322496240), GetString(-322496223), GetString(-322646759), GetString(-322646681), GetString(-322638015), GetString(-322646084), GetString(-322646102), GetString(-322646055), GetString(-322641404), GetString(-322646017), GetString(-322646041), GetString(-322646260), GetString(-322646219)};

    /// <summary>
    /// Ten keys: all six of Members042 in order, then four more.
    /// </summary>
    private static readonly string[] Members133 = new string[]{GetString(-322491668), GetString(-322492530), GetString(-322527940), GetString(-322493330), GetString(-322637608), GetString(-322499736), GetString(-322646182), GetString(-322646201), GetString(-322498800), GetString(-322646162)};

    /// <summary>
    /// Two keys, -322494227 and -322495517, both taken from the Members002 run.
    /// </summary>
    private static readonly string[] Members134 = new string[]{GetString(-322494227), GetString(-322495517)};

    private static readonly string[] Members135 = new string[]{GetString(-322494227), GetString(-322494013), GetString(-322498948), GetString(-322646382), GetString(-322646346)};

    private static readonly string[] Members136 = new string[]{GetString(-322646312), GetString(-322646273), GetString(-322495517), GetString(-322496516), GetString(-322646302), GetString(-322646519)};

    /// <summary>
    /// Members002's twelve keys followed by ten more, twenty-two in all.
    /// </summary>
    private static readonly string[] Members137 = new string[]{GetString(-322491668), GetString(-322494227), GetString(-322494146), GetString(-322496399), GetString(-322495517), GetString(-322527940), GetString(-322493330), GetString(-322491828), GetString(-322491804), GetString(-322495734), GetString(-322495690), GetString(-322495707), GetString(-322646302), GetString(-322646484), GetString(-322492651), GetString(-322496594), GetString(-322496557), GetString(-322646437), GetString(-322646405), GetString(-322649708), GetString(-322649676), GetString(-322496537)};

    /// <summary>
    /// Nine keys. Its first key, -322649647, is also the last key of Members140 and the third of
    /// Members143.
    /// </summary>
    private static readonly string[] Members138 = new string[]{GetString(-322649647), GetString(-322491668), GetString(-322521988), GetString(-322637608), GetString(-322649609), GetString(-322492530), GetString(-322495400), GetString(-322494146), GetString(-322649834)};

    private static readonly string[] Members139 = new string[]{GetString(-322649851), GetString(-322649807), GetString(-322521988), GetString(-322528240), GetString(-322649824)};

    private static readonly string[] Members140 = new string[]{GetString(-322494227), GetString(-322494435), GetString(-322649647)};

    private static readonly string[] Members141 = new string[]{GetString(-322494227), GetString(-322493444), GetString(-322649777), GetString(-322649736), GetString(-322649754)};

    private static readonly string[] Members142 = new string[]{GetString(-322649209), GetString(-322649162), GetString(-322649121), GetString(-322523056), GetString(-322649139), GetString(-322493220), GetString(-322494107)};

    /// <summary>
    /// Fifteen keys. Near its end is -322650002, which opens Members147 and Members148.
    /// </summary>
    private static readonly string[] Members143 = new string[]{GetString(-322494227), GetString(-322649974), GetString(-322649647), GetString(-322494013), GetString(-322649932), GetString(-322649896), GetString(-322649863), GetString(-322650081), GetString(-322650100), GetString(-322650058), GetString(-322650079), GetString(-322650038), GetString(-322650002), GetString(-322492530), GetString(-322649188)};

    /// <summary>
    /// Two keys, repeated exactly by Members146.
    /// </summary>
    private static readonly string[] Members144 = new string[]{GetString(-322649091), GetString(-322491668)};

    private static readonly string[] Members145 = new string[]{GetString(-322491849), GetString(-322649104), GetString(-322649316), GetString(-322528240)};

    private static readonly string[] Members146 = new string[]{GetString(-322649091), GetString(-322491668)};

    private static readonly string[] Members147 = new string[]{GetString(-322650002), GetString(-322491668), GetString(-322491828), GetString(-322491804), GetString(-322494362)};

    private static readonly string[] Members148 = new string[]{GetString(-322650002), GetString(-322649336), GetString(-322527057), GetString(-322649736)};

    /// <summary>
    /// Two keys, -322649336 and -322649736, both also present in Members148.
    /// </summary>
    private static readonly string[] Members149 = new string[]{GetString(-322649336), GetString(-322649736)};

    private static readonly string[] Members150 = new string[]{GetString(-322494227), GetString(-322649285), GetString(-322493444), GetString(-322649307)};

    /// <summary>
    /// Twenty-three keys. Members156 is this array without its last key, and Members266 and
    /// Members334 start with those twenty-two and add three and six keys.
    /// </summary>
    private static readonly string[] Members151 = new string[]{GetString(-322494227), GetString(-322491668), GetString(-322494435), GetString(-322527940), GetString(-322493330), GetString(-322492514), GetString(-322492530), GetString(-322492486), GetString(-322492505), GetString(-322492464), GetString(-322492425), GetString(-322492443), GetString(-322492651), GetString(-322492669), GetString(-322492627), GetString(-322492585), GetString(-322492546), GetString(-322492561), GetString(-322649263), GetString(-322649223), GetString(-322649447), GetString(-322649468), GetString(-322649438)};

    private static readonly string[] Members152 = new string[]{GetString(-322491668), GetString(-322501900), GetString(-322494146), GetString(-322501918), GetString(-322502123), GetString(-322527940), GetString(-322493330), GetString(-322491771), GetString(-322498052), GetString(-322502143), GetString(-322649391), GetString(-322649404), GetString(-322649353), GetString(-322649573), GetString(-322649592), GetString(-322649554), GetString(-322649567), GetString(-322649532), GetString(-322649496), GetString(-322648691), GetString(-322648660), GetString(-322648621), GetString(-322648592), GetString(-322648810), GetString(-322648771)};

    /// <summary>
    /// Members033's forty keys plus four more, forty-four in all.
    /// </summary>
    private static readonly string[] Members153 = new string[]{GetString(-322494227), GetString(-322491668), GetString(-322493444), GetString(-322493460), GetString(-322493671), GetString(-322493692), GetString(-322526083), GetString(-322493643), GetString(-322493655), GetString(-322493614), GetString(-322493632), GetString(-322493587), GetString(-322493799), GetString(-322493817), GetString(-322493771), GetString(-322493791), GetString(-322493747), GetString(-322493711), GetString(-322493930), GetString(-322493890), GetString(-322493912), GetString(-322493872), GetString(-322493832), GetString(-322493851), GetString(-322493035), GetString(-322496415), GetString(-322495611), GetString(-322495948), GetString(-322495906), GetString(-322495931), GetString(-322495899), GetString(-322495100), GetString(-322496896), GetString(-322496848), GetString(-322496864), GetString(-322496815), GetString(-322496773), GetString(-322495582), GetString(-322495548), GetString(-322497004), GetString(-322648738), GetString(-322648753), GetString(-322437904), GetString(-322496594)};

    private static readonly string[] Members154 = new string[]{GetString(-322494227), GetString(-322494435), GetString(-322648711), GetString(-322493444), GetString(-322648733), GetString(-322648943), GetString(-322648903), GetString(-322648927), GetString(-322648890)};

    private static readonly string[] Members155 = new string[]{GetString(-322494227), GetString(-322494435), GetString(-322491668), GetString(-322647289), GetString(-322648857), GetString(-322493159), GetString(-322491771), GetString(-322498052), GetString(-322490394), GetString(-322649070), GetString(-322649028), GetString(-322490893), GetString(-322649053)};

    private static readonly string[] Members156 = new string[]{GetString(-322494227), GetString(-322491668), GetString(-322494435), GetString(-322527940), GetString(-322493330), GetString(-322492514), GetString(-322492530), GetString(-322492486), GetString(-322492505), GetString(-322492464), GetString(-322492425), GetString(-322492443), GetString(-322492651), GetString(-322492669), GetString(-322492627), GetString(-322492585), GetString(-322492546), GetString(-322492561), GetString(-322649263), GetString(-322649223), GetString(-322649447), GetString(-322649468)};

    /// <summary>
    /// Four keys. Its first three, -322489938, -322489897, -322489857, also open Members163,
    /// Members165, Members167 and Members172.
    /// </summary>
    private static readonly string[] Members157 = new string[]{GetString(-322489938), GetString(-322489897), GetString(-322489857), GetString(-322489879)};

    /// <summary>
    /// Seven keys. The first three are the last three of Members160; the other four, -322490021,
    /// -322490041, -322489998, -322490013, open Members160.
    /// </summary>
    private static readonly string[] Members158 = new string[]{GetString(-322490092), GetString(-322490111), GetString(-322490067), GetString(-322490021), GetString(-322490041), GetString(-322489998), GetString(-322490013)};

    /// <summary>
    /// Eight keys. Members173 is this array without -322490013.
    /// </summary>
    private static readonly string[] Members159 = new string[]{GetString(-322490223), GetString(-322490237), GetString(-322490021), GetString(-322490041), GetString(-322489998), GetString(-322490013), GetString(-322490187), GetString(-322490146)};

    /// <summary>
    /// Twenty-three keys, repeated exactly by Members168, so both objects in the -322666746 group
    /// get the same 23 items.
    /// </summary>
    private static readonly string[] Members160 = new string[]{GetString(-322490021), GetString(-322490041), GetString(-322489998), GetString(-322490013), GetString(-322490163), GetString(-322490124), GetString(-322490143), GetString(-322490353), GetString(-322490305), GetString(-322490274), GetString(-322490301), GetString(-322490261), GetString(-322489459), GetString(-322489415), GetString(-322489378), GetString(-322489406), GetString(-322489367), GetString(-322489586), GetString(-322489546), GetString(-322489567), GetString(-322490092), GetString(-322490111), GetString(-322490067)};

    /// <summary>
    /// Seven keys. Members162 is this array without -322490013, and Members165 holds the same keys
    /// reordered, with -322490163 added.
    /// </summary>
    private static readonly string[] Members161 = new string[]{GetString(-322490021), GetString(-322490041), GetString(-322489998), GetString(-322490013), GetString(-322489938), GetString(-322489897), GetString(-322489857)};

    private static readonly string[] Members162 = new string[]{GetString(-322490021), GetString(-322490041), GetString(-322489998), GetString(-322489938), GetString(-322489897), GetString(-322489857)};

    private static readonly string[] Members163 = new string[]{GetString(-322489938), GetString(-322489897), GetString(-322489857), GetString(-322490092), GetString(-322490111), GetString(-322490067), GetString(-322489526), GetString(-322489482)};

    /// <summary>
    /// Seventeen keys. It opens with the three keys that close Members160 and then reuses many keys
    /// from Members160's middle in a different order.
    /// </summary>
    private static readonly string[] Members164 = new string[]{GetString(-322490092), GetString(-322490111), GetString(-322490067), GetString(-322490353), GetString(-322490305), GetString(-322490274), GetString(-322489586), GetString(-322489546), GetString(-322489567), GetString(-322489378), GetString(-322489406), GetString(-322489367), GetString(-322490301), GetString(-322490261), GetString(-322489459), GetString(-322489415), GetString(-322489697)};

    private static readonly string[] Members165 = new string[]{GetString(-322489938), GetString(-322489897), GetString(-322489857), GetString(-322490021), GetString(-322490041), GetString(-322489998), GetString(-322490013), GetString(-322490163)};

    /// <summary>
    /// Twenty-nine keys, opening with -322489720, -322489677, -322489635 as Members169 does.
    /// </summary>
    private static readonly string[] Members166 = new string[]{GetString(-322489720), GetString(-322489677), GetString(-322489635), GetString(-322490163), GetString(-322489655), GetString(-322489614), GetString(-322489630), GetString(-322489837), GetString(-322490353), GetString(-322490305), GetString(-322490274), GetString(-322489586), GetString(-322489546), GetString(-322489567), GetString(-322489378), GetString(-322489406), GetString(-322489367), GetString(-322490301), GetString(-322490261), GetString(-322489459), GetString(-322489415), GetString(-322489796), GetString(-322489816), GetString(-322489775), GetString(-322489743), GetString(-322488944), GetString(-322488907), GetString(-322488927), GetString(-322488884)};

    private static readonly string[] Members167 = new string[]{GetString(-322489938), GetString(-322489897), GetString(-322489857), GetString(-322488835), GetString(-322489059), GetString(-322489028), GetString(-322489055), GetString(-322489012), GetString(-322488966)};

    private static readonly string[] Members168 = new string[]{GetString(-322490021), GetString(-322490041), GetString(-322489998), GetString(-322490013), GetString(-322490163), GetString(-322490124), GetString(-322490143), GetString(-322490353), GetString(-322490305), GetString(-322490274), GetString(-322490301), GetString(-322490261), GetString(-322489459), GetString(-322489415), GetString(-322489378), GetString(-322489406), GetString(-322489367), GetString(-322489586), GetString(-322489546), GetString(-322489567), GetString(-322490092), GetString(-322490111), GetString(-322490067)};

    private static readonly string[] Members169 = new string[]{GetString(-322489720), GetString(-322489677), GetString(-322489635), GetString(-322488984), GetString(-322489198), GetString(-322489153), GetString(-322489174), GetString(-322489127), GetString(-322489150), GetString(-322489106), GetString(-322489316), GetString(-322489334), GetString(-322489285), GetString(-322490353), GetString(-322490305), GetString(-322490274), GetString(-322489586), GetString(-322489546), GetString(-322489567), GetString(-322489378), GetString(-322489406), GetString(-322489367), GetString(-322490301), GetString(-322490261), GetString(-322489459), GetString(-322489415), GetString(-322489796), GetString(-322489816), GetString(-322489302), GetString(-322489259), GetString(-322489217), GetString(-322488907), GetString(-322488927), GetString(-322488884), GetString(-322489237), GetString(-322488431), GetString(-322488390), GetString(-322488407), GetString(-322488370), GetString(-322488326), GetString(-322488350), GetString(-322488564), GetString(-322488521), GetString(-322488543), GetString(-322488500), GetString(-322488449), GetString(-322488478), GetString(-322488700), GetString(-322488661), GetString(-322488627), GetString(-322488577)};

    private static readonly string[] Members170 = new string[]{GetString(-322488598), GetString(-322443587), GetString(-322488807), GetString(-322488828), GetString(-322488800), GetString(-322488705)};

    /// <summary>
    /// Fifteen keys. Its middle reuses -322490353, -322490301, -322490261, -322489459 from the
    /// Members160 family.
    /// </summary>
    private static readonly string[] Members171 = new string[]{GetString(-322492004), GetString(-322492025), GetString(-322491983), GetString(-322490353), GetString(-322490301), GetString(-322490261), GetString(-322489459), GetString(-322491939), GetString(-322491957), GetString(-322491913), GetString(-322491933), GetString(-322492141), GetString(-322492098), GetString(-322492121), GetString(-322492087)};

    private static readonly string[] Members172 = new string[]{GetString(-322489938), GetString(-322489897), GetString(-322489857), GetString(-322490021), GetString(-322490041), GetString(-322489998), GetString(-322492053), GetString(-322489526), GetString(-322489482)};

    private static readonly string[] Members173 = new string[]{GetString(-322490223), GetString(-322490237), GetString(-322490021), GetString(-322490041), GetString(-322489998), GetString(-322490187), GetString(-322490146)};

    private static readonly string[] Members174 = new string[]{GetString(-322490021), GetString(-322490041), GetString(-322489998), GetString(-322492267)};

    /// <summary>
    /// Seven keys. Members176 is this array without -322490013.
    /// </summary>
    private static readonly string[] Members175 = new string[]{GetString(-322492286), GetString(-322492239), GetString(-322492193), GetString(-322490021), GetString(-322490041), GetString(-322489998), GetString(-322490013)};

    private static readonly string[] Members176 = new string[]{GetString(-322492286), GetString(-322492239), GetString(-322492193), GetString(-322490021), GetString(-322490041), GetString(-322489998)};

    private static readonly string[] Members177 = new string[]{GetString(-322490021), GetString(-322490041), GetString(-322489998), GetString(-322492209), GetString(-322492167), GetString(-322492188)};

    /// <summary>
    /// Twelve keys. The same first four keys open Members079 and Members203.
    /// </summary>
    private static readonly string[] Members178 = new string[]{GetString(-322493055), GetString(-322494227), GetString(-322494435), GetString(-322493159), GetString(-322649008), GetString(-322648969), GetString(-322648169), GetString(-322493012), GetString(-322529099), GetString(-322492777), GetString(-322492738), GetString(-322649468)};

    /// <summary>
    /// Members002's twelve keys and six more, eighteen in all.
    /// </summary>
    private static readonly string[] Members179 = new string[]{GetString(-322491668), GetString(-322494227), GetString(-322494146), GetString(-322496399), GetString(-322495517), GetString(-322527940), GetString(-322493330), GetString(-322491828), GetString(-322491804), GetString(-322495734), GetString(-322495690), GetString(-322495707), GetString(-322648190), GetString(-322648146), GetString(-322647427), GetString(-322648105), GetString(-322496055), GetString(-322496015)};

    /// <summary>
    /// Members002's twelve keys plus -322649974 and -322496537.
    /// </summary>
    private static readonly string[] Members180 = new string[]{GetString(-322491668), GetString(-322494227), GetString(-322494146), GetString(-322496399), GetString(-322495517), GetString(-322527940), GetString(-322493330), GetString(-322491828), GetString(-322491804), GetString(-322495734), GetString(-322495690), GetString(-322495707), GetString(-322649974), GetString(-322496537)};

    private static readonly string[] Members181 = new string[]{GetString(-322648127), GetString(-322494653), GetString(-322499973), GetString(-322499992), GetString(-322499182)};

    /// <summary>
    /// Seven keys. Its last four, -322494383, -322648096, -322502359, -322497573, also end
    /// Members183.
    /// </summary>
    private static readonly string[] Members182 = new string[]{GetString(-322494227), GetString(-322493444), GetString(-322648078), GetString(-322494383), GetString(-322648096), GetString(-322502359), GetString(-322497573)};

    private static readonly string[] Members183 = new string[]{GetString(-322494227), GetString(-322648314), GetString(-322523003), GetString(-322648268), GetString(-322648234), GetString(-322494383), GetString(-322648096), GetString(-322502359), GetString(-322497573)};

    /// <summary>
    /// Five keys. Members223 keeps four of them, without -322648426 and with -322648387 moved
    /// before -322648207.
    /// </summary>
    private static readonly string[] Members184 = new string[]{GetString(-322648255), GetString(-322648207), GetString(-322648426), GetString(-322648387), GetString(-322491804)};

    /// <summary>
    /// Five keys, repeated exactly by Members332.
    /// </summary>
    private static readonly string[] Members185 = new string[]{GetString(-322494146), GetString(-322494835), GetString(-322491668), GetString(-322527940), GetString(-322528104)};

    /// <summary>
    /// Forty-six entries: Members033's first three keys, then all forty keys of Members033, then
    /// -322496848, -322648405 and -322496415. Five keys thus occur twice, and AddObject passes each
    /// of the 46 entries to AddItem in turn, so any merging of repeats is left to ContextInfo.
    /// </summary>
    private static readonly string[] Members186 = new string[]{GetString(-322494227), GetString(-322491668), GetString(-322493444), GetString(-322494227), GetString(-322491668), GetString(-322493444), GetString(-322493460), GetString(-322493671), GetString(-322493692), GetString(-322526083), GetString(-322493643), GetString(-322493655), GetString(-322493614), GetString(-322493632), GetString(-322493587), GetString(-322493799), GetString(-322493817), GetString(-322493771), GetString(-322493791), GetString(-322493747), GetString(-322493711), GetString(-322493930), GetString(-322493890), GetString(-322493912), GetString(-322493872), GetString(-322493832), GetString(-322493851), GetString(-322493035), GetString(-322496415), GetString(-322495611), GetString(-322495948), GetString(-322495906), GetString(-322495931), GetString(-322495899), GetString(-322495100), GetString(-322496896), GetString(-322496848), GetString(-322496864), GetString(-322496815), GetString(-322496773), GetString(-322495582), GetString(-322495548), GetString(-322497004), GetString(-322496848), GetString(-322648405), GetString(-322496415)};

    /// <summary>
    /// Thirty-one keys: -322491849, Members052's twenty-nine keys in order, then -322499881.
    /// </summary>
    private static readonly string[] Members187 = new string[]{GetString(-322491849), GetString(-322495400), GetString(-322498656), GetString(-322527940), GetString(-322493330), GetString(-322492530), GetString(-322491668), GetString(-322494022), GetString(-322491771), GetString(-322498052), GetString(-322498608), GetString(-322498617), GetString(-322498570), GetString(-322498581), GetString(-322498800), GetString(-322493851), GetString(-322498753), GetString(-322498777), GetString(-322498738), GetString(-322498689), GetString(-322498706), GetString(-322498918), GetString(-322498937), GetString(-322498901), GetString(-322498868), GetString(-322498831), GetString(-322499046), GetString(-322499071), GetString(-322499029), GetString(-322498993), GetString(-322499881)};

    private static readonly string[] Members188 = new string[]{GetString(-322499881), GetString(-322635389)};

    private static readonly string[] Members189 = new string[]{GetString(-322494227), GetString(-322648366), GetString(-322527940), GetString(-322493330), GetString(-322499309)};

    private static readonly string[] Members190 = new string[]{GetString(-322648322), GetString(-322493912)};

    /// <summary>
    /// Two keys. Members330 ends with the same key, -322495279.
    /// </summary>
    private static readonly string[] Members191 = new string[]{GetString(-322494227), GetString(-322495279)};

    /// <summary>
    /// Eleven keys: Members003's first ten with -322648344 inserted second. Members193 opens with
    /// the same two keys.
    /// </summary>
    private static readonly string[] Members192 = new string[]{GetString(-322494227), GetString(-322648344), GetString(-322491668), GetString(-322495829), GetString(-322493460), GetString(-322493671), GetString(-322493692), GetString(-322526083), GetString(-322493643), GetString(-322495786), GetString(-322495802)};

    private static readonly string[] Members193 = new string[]{GetString(-322494227), GetString(-322648344), GetString(-322524600)};

    /// <summary>
    /// Exact copy of Members002.
    /// </summary>
    private static readonly string[] Members194 = new string[]{GetString(-322491668), GetString(-322494227), GetString(-322494146), GetString(-322496399), GetString(-322495517), GetString(-322527940), GetString(-322493330), GetString(-322491828), GetString(-322491804), GetString(-322495734), GetString(-322495690), GetString(-322495707)};

    private static readonly string[] Members195 = new string[]{GetString(-322491849), GetString(-322494342), GetString(-322648127), GetString(-322648557), GetString(-322648574), GetString(-322491003), GetString(-322494107)};

    private static readonly string[] Members196 = new string[]{GetString(-322494227), GetString(-322495829), GetString(-322493671)};

    private static readonly string[] Members197 = new string[]{GetString(-322494227), GetString(-322495829), GetString(-322493912)};

    /// <summary>
    /// Exact copy of Members003.
    /// </summary>
    private static readonly string[] Members198 = new string[]{GetString(-322494227), GetString(-322491668), GetString(-322495829), GetString(-322493460), GetString(-322493671), GetString(-322493692), GetString(-322526083), GetString(-322493643), GetString(-322495786), GetString(-322495802), GetString(-322495758), GetString(-322493890), GetString(-322495974), GetString(-322493912), GetString(-322495994), GetString(-322493614), GetString(-322495948), GetString(-322495906), GetString(-322495931), GetString(-322495899), GetString(-322495100)};

    /// <summary>
    /// Nine keys. Its second key, -322648523, also opens Members200 and Members201 and ends
    /// Members202.
    /// </summary>
    private static readonly string[] Members199 = new string[]{GetString(-322491668), GetString(-322648523), GetString(-322527940), GetString(-322493330), GetString(-322648541), GetString(-322648492), GetString(-322499736), GetString(-322491828), GetString(-322491804)};

    private static readonly string[] Members200 = new string[]{GetString(-322648523), GetString(-322495829), GetString(-322493460), GetString(-322493692), GetString(-322526083), GetString(-322493643), GetString(-322493655), GetString(-322493671)};

    private static readonly string[] Members201 = new string[]{GetString(-322648523), GetString(-322648458), GetString(-322495829), GetString(-322506442)};

    /// <summary>
    /// Members042's six keys plus -322648523.
    /// </summary>
    private static readonly string[] Members202 = new string[]{GetString(-322491668), GetString(-322492530), GetString(-322527940), GetString(-322493330), GetString(-322637608), GetString(-322499736), GetString(-322648523)};

    /// <summary>
    /// Nine keys, sharing its first four with Members079 and Members178.
    /// </summary>
    private static readonly string[] Members203 = new string[]{GetString(-322493055), GetString(-322494227), GetString(-322494435), GetString(-322493159), GetString(-322493012), GetString(-322529099), GetString(-322648476), GetString(-322492777), GetString(-322492738)};

    private static readonly string[] Members204 = new string[]{GetString(-322491668), GetString(-322651731), GetString(-322651685), GetString(-322494227), GetString(-322651710), GetString(-322651668)};

    private static readonly string[] Members205 = new string[]{GetString(-322651880), GetString(-322491668), GetString(-322491828), GetString(-322491804), GetString(-322492651), GetString(-322651900), GetString(-322651851), GetString(-322651870), GetString(-322651828), GetString(-322651786), GetString(-322506695), GetString(-322651804)};

    /// <summary>
    /// Members002's twelve keys and four more, sixteen in all.
    /// </summary>
    private static readonly string[] Members206 = new string[]{GetString(-322491668), GetString(-322494227), GetString(-322494146), GetString(-322496399), GetString(-322495517), GetString(-322527940), GetString(-322493330), GetString(-322491828), GetString(-322491804), GetString(-322495734), GetString(-322495690), GetString(-322495707), GetString(-322652008), GetString(-322652029), GetString(-322651995), GetString(-322651963)};

    private static readonly string[] Members207 = new string[]{GetString(-322651930), GetString(-322652148), GetString(-322649736), GetString(-322645125), GetString(-322645143), GetString(-322494107), GetString(-322652102), GetString(-322652068), GetString(-322652036), GetString(-322652060), GetString(-322651252), GetString(-322497595)};

    /// <summary>
    /// Twenty-seven keys. It shares -322651396, -322651619, -322640720 and -322651437, -322651585,
    /// -322651614 with Members211.
    /// </summary>
    private static readonly string[] Members208 = new string[]{GetString(-322651218), GetString(-322651232), GetString(-322651181), GetString(-322651137), GetString(-322635393), GetString(-322641992), GetString(-322644120), GetString(-322651160), GetString(-322651377), GetString(-322651335), GetString(-322651360), GetString(-322651315), GetString(-322651280), GetString(-322651498), GetString(-322651466), GetString(-322651437), GetString(-322651396), GetString(-322651619), GetString(-322640720), GetString(-322651585), GetString(-322651614), GetString(-322651578), GetString(-322651538), GetString(-322650733), GetString(-322650701), GetString(-322650680), GetString(-322650632)};

    private static readonly string[] Members209 = new string[]{GetString(-322650651), GetString(-322651218), GetString(-322650868), GetString(-322650819), GetString(-322650840), GetString(-322491771), GetString(-322498052), GetString(-322491500), GetString(-322650796)};

    private static readonly string[] Members210 = new string[]{GetString(-322650756), GetString(-322651232), GetString(-322651218), GetString(-322650977)};

    /// <summary>
    /// Thirty keys. Populate registers it between Members214 and Members215 rather than in
    /// declaration order.
    /// </summary>
    private static readonly string[] Members211 = new string[]{GetString(-322651232), GetString(-322651002), GetString(-322651930), GetString(-322494227), GetString(-322650958), GetString(-322642037), GetString(-322650915), GetString(-322650939), GetString(-322650909), GetString(-322651396), GetString(-322651619), GetString(-322640720), GetString(-322651078), GetString(-322651050), GetString(-322651024), GetString(-322651437), GetString(-322651585), GetString(-322651614), GetString(-322650228), GetString(-322650188), GetString(-322650147), GetString(-322650171), GetString(-322650134), GetString(-322650354), GetString(-322650317), GetString(-322650281), GetString(-322650248), GetString(-322650468), GetString(-322650495), GetString(-322650459)};

    private static readonly string[] Members212 = new string[]{GetString(-322650427), GetString(-322651232), GetString(-322650383), GetString(-322650597), GetString(-322650572), GetString(-322650550), GetString(-322528300), GetString(-322650515), GetString(-322524821), GetString(-322653797)};

    private static readonly string[] Members213 = new string[]{GetString(-322651002), GetString(-322653822), GetString(-322641932), GetString(-322653777), GetString(-322653747)};

    private static readonly string[] Members214 = new string[]{GetString(-322653709), GetString(-322653932), GetString(-322653890)};

    private static readonly string[] Members215 = new string[]{GetString(-322650977), GetString(-322653913), GetString(-322653863)};

    /// <summary>
    /// A long array that mixes keys of its own with several from Members109, such as -322642875 and
    /// -322642831. It ends with -322650977, like Members210 and Members218.
    /// </summary>
    private static readonly string[] Members216 = new string[]{GetString(-322653884), GetString(-322651218), GetString(-322653841), GetString(-322654065), GetString(-322654024), GetString(-322653986), GetString(-322640720), GetString(-322654011), GetString(-322653972), GetString(-322654181), GetString(-322654201), GetString(-322654158), GetString(-322654175), GetString(-322654134), GetString(-322654087), GetString(-322654107), GetString(-322653296), GetString(-322653249), GetString(-322653272), GetString(-322653233), GetString(-322653197), GetString(-322653418), GetString(-322653379), GetString(-322653346), GetString(-322653374), GetString(-322653337), GetString(-322653557), GetString(-322653521), GetString(-322653487), GetString(-322653451), GetString(-322653674), GetString(-322653638), GetString(-322653602), GetString(-322653632), GetString(-322642875), GetString(-322642831), GetString(-322642020), GetString(-322653585), GetString(-322652776), GetString(-322642130), GetString(-322642143), GetString(-322642093), GetString(-322652790), GetString(-322652742), GetString(-322652710), GetString(-322652677), GetString(-322652901), GetString(-322652869), GetString(-322652839), GetString(-322652860), GetString(-322652816), GetString(-322653025), GetString(-322653046), GetString(-322653001), GetString(-322652969), GetString(-322652940), GetString(-322653164), GetString(-322653132), GetString(-322653091), GetString(-322653117), GetString(-322653080), GetString(-322652271), GetString(-322652236), GetString(-322652200), GetString(-322652163), GetString(-322652191), GetString(-322652411), GetString(-322652377), GetString(-322652346), GetString(-322652314), GetString(-322652535), GetString(-322652504), GetString(-322650977)};

    private static readonly string[] Members217 = new string[]{GetString(-322653841), GetString(-322490394), GetString(-322494463), GetString(-322524821)};

    private static readonly string[] Members218 = new string[]{GetString(-322652471), GetString(-322651218), GetString(-322653841), GetString(-322652427), GetString(-322652447), GetString(-322654065), GetString(-322654024), GetString(-322652666), GetString(-322652631), GetString(-322652598), GetString(-322652564), GetString(-322655855), GetString(-322655822), GetString(-322650977)};

    private static readonly string[] Members219 = new string[]{GetString(-322649188), GetString(-322655787), GetString(-322655747), GetString(-322493993), GetString(-322655769), GetString(-322491518)};

    private static readonly string[] Members220 = new string[]{GetString(-322649188), GetString(-322491668), GetString(-322491828), GetString(-322491804), GetString(-322494146)};

    private static readonly string[] Members221 = new string[]{GetString(-322655990), GetString(-322655949), GetString(-322646759)};

    private static readonly string[] Members222 = new string[]{GetString(-322494227), GetString(-322655990), GetString(-322655914), GetString(-322655874), GetString(-322655895), GetString(-322656113), GetString(-322656082), GetString(-322656044)};

    private static readonly string[] Members223 = new string[]{GetString(-322648255), GetString(-322648387), GetString(-322648207), GetString(-322491804)};

    private static readonly string[] Members224 = new string[]{GetString(-322491668), GetString(-322656064), GetString(-322494146), GetString(-322499919), GetString(-322500247), GetString(-322656032), GetString(-322656250)};

    private static readonly string[] Members225 = new string[]{GetString(-322656208), GetString(-322494013), GetString(-322656171)};

    private static readonly string[] Members226 = new string[]{GetString(-322656143), GetString(-322491668), GetString(-322655336), GetString(-322655358), GetString(-322655317), GetString(-322528240)};

    private static readonly string[] Members227 = new string[]{GetString(-322637850), GetString(-322491668), GetString(-322655273), GetString(-322655336), GetString(-322655295), GetString(-322655358), GetString(-322655258), GetString(-322655472), GetString(-322655434)};

    private static readonly string[] Members228 = new string[]{GetString(-322494336), GetString(-322491668), GetString(-322647911), GetString(-322655396), GetString(-322655369), GetString(-322655594), GetString(-322642093), GetString(-322655567), GetString(-322637850), GetString(-322656143), GetString(-322655530)};

    private static readonly string[] Members229 = new string[]{GetString(-322491668), GetString(-322655511), GetString(-322494146), GetString(-322499919), GetString(-322646632), GetString(-322500448), GetString(-322491677), GetString(-322655720)};

    /// <summary>
    /// Two keys, -322500005 and -322527719: the first two keys of Members040, in reverse.
    /// </summary>
    private static readonly string[] Members230 = new string[]{GetString(-322500005), GetString(-322527719)};

    /// <summary>
    /// Fourteen keys: Members002's first ten, then -322494013, -322496594, -322494999 and
    /// -322655739.
    /// </summary>
    private static readonly string[] Members231 = new string[]{GetString(-322491668), GetString(-322494227), GetString(-322494146), GetString(-322496399), GetString(-322495517), GetString(-322527940), GetString(-322493330), GetString(-322491828), GetString(-322491804), GetString(-322495734), GetString(-322494013), GetString(-322496594), GetString(-322494999), GetString(-322655739)};

    private static readonly string[] Members232 = new string[]{GetString(-322494227), GetString(-322655708), GetString(-322655672), GetString(-322655629), GetString(-322654826), GetString(-322654845), GetString(-322654807), GetString(-322654759)};

    /// <summary>
    /// Twenty keys. Its third key, -322654782, also ends Members334, and its eighth, -322654959,
    /// opens Members335 and the arrays after it.
    /// </summary>
    private static readonly string[] Members233 = new string[]{GetString(-322494227), GetString(-322494435), GetString(-322654782), GetString(-322521988), GetString(-322491668), GetString(-322654732), GetString(-322654748), GetString(-322654959), GetString(-322654920), GetString(-322654886), GetString(-322654852), GetString(-322654876), GetString(-322655104), GetString(-322493460), GetString(-322493671), GetString(-322493692), GetString(-322526083), GetString(-322493643), GetString(-322493655), GetString(-322655054)};

    /// <summary>
    /// Ten keys, opening with the same four as Members059.
    /// </summary>
    private static readonly string[] Members234 = new string[]{GetString(-322527719), GetString(-322500005), GetString(-322500024), GetString(-322499309), GetString(-322527045), GetString(-322655071), GetString(-322655024), GetString(-322654981), GetString(-322525431), GetString(-322655007)};

    /// <summary>
    /// Three keys from the Members002 run, with -322496399 placed before -322494146 instead of
    /// after it.
    /// </summary>
    private static readonly string[] Members235 = new string[]{GetString(-322491668), GetString(-322496399), GetString(-322494146)};

    /// <summary>
    /// Members002's twelve keys and fourteen more, twenty-six in all.
    /// </summary>
    private static readonly string[] Members236 = new string[]{GetString(-322491668), GetString(-322494227), GetString(-322494146), GetString(-322496399), GetString(-322495517), GetString(-322527940), GetString(-322493330), GetString(-322491828), GetString(-322491804), GetString(-322495734), GetString(-322495690), GetString(-322495707), GetString(-322655215), GetString(-322523523), GetString(-322655169), GetString(-322655189), GetString(-322655145), GetString(-322655164), GetString(-322655116), GetString(-322493460), GetString(-322493671), GetString(-322526083), GetString(-322493643), GetString(-322465021), GetString(-322655131), GetString(-322654320)};

    private static readonly string[] Members237 = new string[]{GetString(-322494227), GetString(-322495279), GetString(-322495364), GetString(-322495383), GetString(-322495140)};

    /// <summary>
    /// Ten keys. Its second and third and its last five match those of Members043.
    /// </summary>
    private static readonly string[] Members238 = new string[]{GetString(-322654222), GetString(-322499105), GetString(-322499127), GetString(-322527719), GetString(-322500005), GetString(-322500024), GetString(-322499309), GetString(-322499326), GetString(-322499287), GetString(-322499246)};

    private static readonly string[] Members239 = new string[]{GetString(-322491668), GetString(-322654222), GetString(-322491828), GetString(-322654444), GetString(-322499223), GetString(-322654464)};

    /// <summary>
    /// Thirteen keys, the exact prefix of Members248, which adds six more.
    /// </summary>
    private static readonly string[] Members240 = new string[]{GetString(-322654278), GetString(-322491668), GetString(-322499208), GetString(-322491828), GetString(-322491804), GetString(-322494146), GetString(-322527940), GetString(-322493330), GetString(-322654291), GetString(-322654246), GetString(-322499223), GetString(-322654268), GetString(-322499582)};

    private static readonly string[] Members241 = new string[]{GetString(-322491668), GetString(-322494227), GetString(-322647514), GetString(-322647467), GetString(-322647427), GetString(-322491828), GetString(-322491804), GetString(-322647443), GetString(-322646632), GetString(-322646654), GetString(-322494146)};

    /// <summary>
    /// Exact copy of Members048.
    /// </summary>
    private static readonly string[] Members242 = new string[]{GetString(-322499557), GetString(-322491336), GetString(-322491668), GetString(-322526034), GetString(-322526367)};

    private static readonly string[] Members243 = new string[]{GetString(-322499557), GetString(-322491336), GetString(-322491668), GetString(-322526034), GetString(-322526367), GetString(-322499582), GetString(-322499534)};

    /// <summary>
    /// Exact copy of Members050.
    /// </summary>
    private static readonly string[] Members244 = new string[]{GetString(-322499557), GetString(-322494227), GetString(-322491668), GetString(-322506442)};

    private static readonly string[] Members245 = new string[]{GetString(-322499557), GetString(-322500073), GetString(-322491668), GetString(-322526034), GetString(-322526367)};

    private static readonly string[] Members246 = new string[]{GetString(-322499557), GetString(-322491668), GetString(-322654415), GetString(-322654380), GetString(-322654348), GetString(-322654565), GetString(-322654584), GetString(-322654539), GetString(-322654503), GetString(-322654474), GetString(-322654496)};

    private static readonly string[] Members247 = new string[]{GetString(-322494227), GetString(-322527940), GetString(-322493330), GetString(-322646565), GetString(-322646590)};

    /// <summary>
    /// Members240's thirteen keys plus six more, nineteen in all.
    /// </summary>
    private static readonly string[] Members248 = new string[]{GetString(-322654278), GetString(-322491668), GetString(-322499208), GetString(-322491828), GetString(-322491804), GetString(-322494146), GetString(-322527940), GetString(-322493330), GetString(-322654291), GetString(-322654246), GetString(-322499223), GetString(-322654268), GetString(-322499582), GetString(-322654708), GetString(-322654664), GetString(-322654687), GetString(-322654639), GetString(-322654601), GetString(-322654621)};

    /// <summary>
    /// Exact copy of Members059.
    /// </summary>
    private static readonly string[] Members249 = new string[]{GetString(-322527719), GetString(-322500005), GetString(-322500024), GetString(-322499309), GetString(-322501167), GetString(-322501132), GetString(-322527940), GetString(-322501349), GetString(-322491771), GetString(-322498052)};

    /// <summary>
    /// Thirteen keys, the exact prefix of Members270, which appends three.
    /// </summary>
    private static readonly string[] Members250 = new string[]{GetString(-322491668), GetString(-322494146), GetString(-322494835), GetString(-322527940), GetString(-322493330), GetString(-322492651), GetString(-322491828), GetString(-322491804), GetString(-322657905), GetString(-322501502), GetString(-322499881), GetString(-322501333), GetString(-322501295)};

    /// <summary>
    /// Exact copy of Members064.
    /// </summary>
    private static readonly string[] Members251 = new string[]{GetString(-322635512), GetString(-322635472)};

    private static readonly string[] Members252 = new string[]{GetString(-322494227), GetString(-322524600), GetString(-322496223), GetString(-322495014), GetString(-322495140)};

    private static readonly string[] Members253 = new string[]{GetString(-322494227), GetString(-322527940), GetString(-322493330), GetString(-322646608), GetString(-322646565), GetString(-322646590), GetString(-322658192), GetString(-322658205)};

    private static readonly string[] Members254 = new string[]{GetString(-322491668), GetString(-322494227), GetString(-322647514), GetString(-322647467), GetString(-322647427), GetString(-322527940), GetString(-322493330), GetString(-322491828), GetString(-322491804), GetString(-322495734), GetString(-322492651)};

    /// <summary>
    /// Twenty-six keys, opening with -322648255 as Members184 and Members223 do.
    /// </summary>
    private static readonly string[] Members255 = new string[]{GetString(-322648255), GetString(-322491668), GetString(-322657869), GetString(-322657883), GetString(-322657836), GetString(-322638015), GetString(-322657854), GetString(-322657812), GetString(-322658018), GetString(-322658040), GetString(-322657996), GetString(-322658012), GetString(-322657978), GetString(-322657937), GetString(-322658160), GetString(-322658126), GetString(-322493655), GetString(-322658090), GetString(-322499736), GetString(-322658053), GetString(-322658074), GetString(-322634397), GetString(-322658286), GetString(-322658247), GetString(-322491804), GetString(-322658236)};

    /// <summary>
    /// Seventeen keys: Members121's ten, then seven more, whose last five also end Members058.
    /// </summary>
    private static readonly string[] Members256 = new string[]{GetString(-322491668), GetString(-322501900), GetString(-322494146), GetString(-322501918), GetString(-322502123), GetString(-322527940), GetString(-322493330), GetString(-322491771), GetString(-322498052), GetString(-322502143), GetString(-322657387), GetString(-322657359), GetString(-322502019), GetString(-322502041), GetString(-322497230), GetString(-322501238), GetString(-322501199)};

    private static readonly string[] Members257 = new string[]{GetString(-322500247), GetString(-322648322), GetString(-322657325), GetString(-322657290)};

    private static readonly string[] Members258 = new string[]{GetString(-322500429), GetString(-322500247)};

    private static readonly string[] Members259 = new string[]{GetString(-322491668), GetString(-322500247), GetString(-322494146)};

    private static readonly string[] Members260 = new string[]{GetString(-322491668), GetString(-322648322), GetString(-322494146), GetString(-322657506), GetString(-322657521), GetString(-322493912)};

    private static readonly string[] Members261 = new string[]{GetString(-322500429), GetString(-322657544)};

    /// <summary>
    /// Members002's twelve keys and eight more, twenty entries.
    /// </summary>
    private static readonly string[] Members262 = new string[]{GetString(-322491668), GetString(-322494227), GetString(-322494146), GetString(-322496399), GetString(-322495517), GetString(-322527940), GetString(-322493330), GetString(-322491828), GetString(-322491804), GetString(-322495734), GetString(-322495690), GetString(-322495707), GetString(-322657479), GetString(-322657497), GetString(-322495140), GetString(-322657462), GetString(-322657426), GetString(-322657641), GetString(-322657604), GetString(-322657629)};

    private static readonly string[] Members263 = new string[]{GetString(-322491668), GetString(-322500429), GetString(-322494146), GetString(-322657544)};

    /// <summary>
    /// Members121's ten keys and eleven more, twenty-one in all.
    /// </summary>
    private static readonly string[] Members264 = new string[]{GetString(-322491668), GetString(-322501900), GetString(-322494146), GetString(-322501918), GetString(-322502123), GetString(-322527940), GetString(-322493330), GetString(-322491771), GetString(-322498052), GetString(-322502143), GetString(-322657565), GetString(-322657787), GetString(-322657756), GetString(-322657713), GetString(-322657673), GetString(-322656869), GetString(-322656840), GetString(-322656806), GetString(-322497820), GetString(-322656829), GetString(-322656784)};

    private static readonly string[] Members265 = new string[]{GetString(-322494227), GetString(-322494435), GetString(-322656986), GetString(-322656948), GetString(-322656908), GetString(-322657124), GetString(-322657148), GetString(-322657108), GetString(-322657061), GetString(-322657085), GetString(-322657042), GetString(-322657258), GetString(-322657275), GetString(-322657235), GetString(-322657192), GetString(-322657216)};

    /// <summary>
    /// Members156's twenty-two keys followed by three more, twenty-five in all.
    /// </summary>
    private static readonly string[] Members266 = new string[]{GetString(-322494227), GetString(-322491668), GetString(-322494435), GetString(-322527940), GetString(-322493330), GetString(-322492514), GetString(-322492530), GetString(-322492486), GetString(-322492505), GetString(-322492464), GetString(-322492425), GetString(-322492443), GetString(-322492651), GetString(-322492669), GetString(-322492627), GetString(-322492585), GetString(-322492546), GetString(-322492561), GetString(-322649263), GetString(-322649223), GetString(-322649447), GetString(-322649468), GetString(-322656993), GetString(-322657020), GetString(-322656986)};

    private static readonly string[] Members267 = new string[]{GetString(-322657173), GetString(-322656370), GetString(-322656325), GetString(-322656299), GetString(-322656257), GetString(-322656279)};

    private static readonly string[] Members268 = new string[]{GetString(-322527719), GetString(-322500005), GetString(-322494227), GetString(-322493444), GetString(-322656502), GetString(-322656464), GetString(-322656426), GetString(-322656444), GetString(-322656395)};

    /// <summary>
    /// Thirty-four entries but only twenty-seven distinct keys: -322659867 appears twice,
    /// -322660089 three times and -322660076 five times. AddObject still makes 34 AddItem calls for
    /// it.
    /// </summary>
    private static readonly string[] Members269 = new string[]{GetString(-322656415), GetString(-322656630), GetString(-322656591), GetString(-322656551), GetString(-322656518), GetString(-322656742), GetString(-322656763), GetString(-322656727), GetString(-322656694), GetString(-322656659), GetString(-322659954), GetString(-322659917), GetString(-322656464), GetString(-322659873), GetString(-322659899), GetString(-322659856), GetString(-322508067), GetString(-322508079), GetString(-322659867), GetString(-322659867), GetString(-322660076), GetString(-322660089), GetString(-322660076), GetString(-322660089), GetString(-322660089), GetString(-322660076), GetString(-322660076), GetString(-322660076), GetString(-322660035), GetString(-322660052), GetString(-322508263), GetString(-322507368), GetString(-322534370), GetString(-322660064)};

    /// <summary>
    /// Members250's thirteen keys plus -322660016, -322659976 and -322660196.
    /// </summary>
    private static readonly string[] Members270 = new string[]{GetString(-322491668), GetString(-322494146), GetString(-322494835), GetString(-322527940), GetString(-322493330), GetString(-322492651), GetString(-322491828), GetString(-322491804), GetString(-322657905), GetString(-322501502), GetString(-322499881), GetString(-322501333), GetString(-322501295), GetString(-322660016), GetString(-322659976), GetString(-322660196)};

    /// <summary>
    /// Members004's ten keys plus two more, twelve in all.
    /// </summary>
    private static readonly string[] Members271 = new string[]{GetString(-322494227), GetString(-322524600), GetString(-322496223), GetString(-322495014), GetString(-322494977), GetString(-322494999), GetString(-322495221), GetString(-322495177), GetString(-322495140), GetString(-322495106), GetString(-322660216), GetString(-322660172)};

    private static readonly string[] Members272 = new string[]{GetString(-322494227), GetString(-322491668), GetString(-322660190), GetString(-322649447), GetString(-322660139), GetString(-322660160), GetString(-322492546), GetString(-322492561), GetString(-322660113), GetString(-322660326), GetString(-322660345), GetString(-322660310), GetString(-322660276), GetString(-322660245)};

    private static readonly string[] Members273 = new string[]{GetString(-322494227), GetString(-322660190), GetString(-322659429), GetString(-322493444)};

    private static readonly string[] Members274 = new string[]{GetString(-322491668), GetString(-322494146), GetString(-322659451), GetString(-322490913), GetString(-322490957), GetString(-322494624), GetString(-322491828), GetString(-322491804), GetString(-322648574), GetString(-322659412), GetString(-322494769), GetString(-322494725), GetString(-322494951)};

    private static readonly string[] Members275 = new string[]{GetString(-322491668), GetString(-322494227), GetString(-322494146), GetString(-322496399), GetString(-322495517), GetString(-322527940), GetString(-322493330), GetString(-322491828), GetString(-322491804), GetString(-322495734), GetString(-322495690), GetString(-322495707), GetString(-322659367)};

    /// <summary>
    /// Ten keys. Members288 matches it except that -322644191 is left out, nine keys.
    /// </summary>
    private static readonly string[] Members276 = new string[]{GetString(-322659392), GetString(-322659339), GetString(-322498608), GetString(-322659353), GetString(-322498570), GetString(-322494107), GetString(-322659559), GetString(-322644191), GetString(-322491668), GetString(-322659572)};

    /// <summary>
    /// Twenty-one keys. Five of them (-322637913, -322637896, -322637882, -322637866, -322638748)
    /// also occur in Members085.
    /// </summary>
    private static readonly string[] Members277 = new string[]{GetString(-322637913), GetString(-322637896), GetString(-322637882), GetString(-322659521), GetString(-322644191), GetString(-322659533), GetString(-322492714), GetString(-322637866), GetString(-322638748), GetString(-322659550), GetString(-322659502), GetString(-322659516), GetString(-322659463), GetString(-322494107), GetString(-322659482), GetString(-322659687), GetString(-322659705), GetString(-322659659), GetString(-322659675), GetString(-322659630), GetString(-322528281)};

    private static readonly string[] Members278 = new string[]{GetString(-322527940), GetString(-322531264), GetString(-322659643), GetString(-322494107), GetString(-322491668), GetString(-322494089), GetString(-322659592), GetString(-322524600)};

    private static readonly string[] Members279 = new string[]{GetString(-322491668), GetString(-322531264), GetString(-322492766), GetString(-322659613), GetString(-322659822), GetString(-322530533), GetString(-322659838), GetString(-322659786), GetString(-322659797), GetString(-322659745), GetString(-322659759), GetString(-322659774), GetString(-322659723), GetString(-322659737), GetString(-322658922), GetString(-322644153), GetString(-322658933), GetString(-322658886), GetString(-322525701), GetString(-322658900), GetString(-322494107), GetString(-322527940), GetString(-322658854), GetString(-322658867), GetString(-322658820), GetString(-322493643), GetString(-322658829), GetString(-322658848), GetString(-322659055), GetString(-322659010)};

    private static readonly string[] Members280 = new string[]{GetString(-322531264), GetString(-322644153), GetString(-322659797), GetString(-322494107), GetString(-322659026), GetString(-322659038), GetString(-322527057), GetString(-322644104), GetString(-322658987), GetString(-322485784)};

    /// <summary>
    /// Four keys, repeated exactly by Members283; both arrays are registered under two owner keys,
    /// so four objects end up with this item list.
    /// </summary>
    private static readonly string[] Members281 = new string[]{GetString(-322506442), GetString(-322659006), GetString(-322524821), GetString(-322494107)};

    private static readonly string[] Members282 = new string[]{GetString(-322658953), GetString(-322531264), GetString(-322659797), GetString(-322658967), GetString(-322494107), GetString(-322659174), GetString(-322659188)};

    private static readonly string[] Members283 = new string[]{GetString(-322506442), GetString(-322659006), GetString(-322524821), GetString(-322494107)};

    private static readonly string[] Members284 = new string[]{GetString(-322491668), GetString(-322644191), GetString(-322494835), GetString(-322526341), GetString(-322494107), GetString(-322659200), GetString(-322492915), GetString(-322659774), GetString(-322496042), GetString(-322659150), GetString(-322659572), GetString(-322528240)};

    private static readonly string[] Members285 = new string[]{GetString(-322531264), GetString(-322659166), GetString(-322644153), GetString(-322659114), GetString(-322494107), GetString(-322659130), GetString(-322659080), GetString(-322659094), GetString(-322659302), GetString(-322659313), GetString(-322659265)};

    private static readonly string[] Members286 = new string[]{GetString(-322491668), GetString(-322498608), GetString(-322530660), GetString(-322531285), GetString(-322494107), GetString(-322659279), GetString(-322659295)};

    private static readonly string[] Members287 = new string[]{GetString(-322659339), GetString(-322659245), GetString(-322494107), GetString(-322659263)};

    private static readonly string[] Members288 = new string[]{GetString(-322659392), GetString(-322659339), GetString(-322498608), GetString(-322659353), GetString(-322498570), GetString(-322494107), GetString(-322659559), GetString(-322491668), GetString(-322659572)};

    /// <summary>
    /// Six keys. Its first three open Members304, and its last key also ends Members292.
    /// </summary>
    private static readonly string[] Members289 = new string[]{GetString(-322658953), GetString(-322659215), GetString(-322659230), GetString(-322658409), GetString(-322658422), GetString(-322658431)};

    private static readonly string[] Members290 = new string[]{GetString(-322492866), GetString(-322491668), GetString(-322494107), GetString(-322521988)};

    private static readonly string[] Members291 = new string[]{GetString(-322531264), GetString(-322494107), GetString(-322531297), GetString(-322658379), GetString(-322658391), GetString(-322658340), GetString(-322658351), GetString(-322659339), GetString(-322658366), GetString(-322659774), GetString(-322658313), GetString(-322658326), GetString(-322658529), GetString(-322658545), GetString(-322658497), GetString(-322658513), GetString(-322658527), GetString(-322658477), GetString(-322658436), GetString(-322658454), GetString(-322658662), GetString(-322658675), GetString(-322658687), GetString(-322658639), GetString(-322530332), GetString(-322491668), GetString(-322658656), GetString(-322658605), GetString(-322529099)};

    private static readonly string[] Members292 = new string[]{GetString(-322531264), GetString(-322658379), GetString(-322659797), GetString(-322658431)};

    private static readonly string[] Members293 = new string[]{GetString(-322659516), GetString(-322659463), GetString(-322658620), GetString(-322658572), GetString(-322491668), GetString(-322521302), GetString(-322526574), GetString(-322658586), GetString(-322520627), GetString(-322649091), GetString(-322658796)};

    private static readonly string[] Members294 = new string[]{GetString(-322658812), GetString(-322658761), GetString(-322658775), GetString(-322658730), GetString(-322658743), GetString(-322658695), GetString(-322658711), GetString(-322661992), GetString(-322662005), GetString(-322661958), GetString(-322661973), GetString(-322661928), GetString(-322661948), GetString(-322661901), GetString(-322661918), GetString(-322662123), GetString(-322662143), GetString(-322662103)};

    private static readonly string[] Members295 = new string[]{GetString(-322494835), GetString(-322494107), GetString(-322662066), GetString(-322662017), GetString(-322662036), GetString(-322662242), GetString(-322662253), GetString(-322662265), GetString(-322662220), GetString(-322662236), GetString(-322491668), GetString(-322662190), GetString(-322526155), GetString(-322527057), GetString(-322662201), GetString(-322662153), GetString(-322662169), GetString(-322662378), GetString(-322662394), GetString(-322662343), GetString(-322662360), GetString(-322662316), GetString(-322662334), GetString(-322662285), GetString(-322661474), GetString(-322661490), GetString(-322661442), GetString(-322661458)};

    private static readonly string[] Members296 = new string[]{GetString(-322661410), GetString(-322661426)};

    private static readonly string[] Members297 = new string[]{GetString(-322659188), GetString(-322494140), GetString(-322661439), GetString(-322494089), GetString(-322658796)};

    /// <summary>
    /// Twenty-five keys. It includes -322492866, the first key of Members290.
    /// </summary>
    private static readonly string[] Members298 = new string[]{GetString(-322491668), GetString(-322531264), GetString(-322492766), GetString(-322492714), GetString(-322492724), GetString(-322494107), GetString(-322492733), GetString(-322492691), GetString(-322492900), GetString(-322492915), GetString(-322492866), GetString(-322492880), GetString(-322492895), GetString(-322527940), GetString(-322492856), GetString(-322492805), GetString(-322492819), GetString(-322496100), GetString(-322528240), GetString(-322496114), GetString(-322496128), GetString(-322496078), GetString(-322496092), GetString(-322496042), GetString(-322524775)};

    private static readonly string[] Members299 = new string[]{GetString(-322661390), GetString(-322661403), GetString(-322661613), GetString(-322661631), GetString(-322494107), GetString(-322661584)};

    private static readonly string[] Members300 = new string[]{GetString(-322491572), GetString(-322491295), GetString(-322490441), GetString(-322661599), GetString(-322661554)};

    private static readonly string[] Members301 = new string[]{GetString(-322531264), GetString(-322661506), GetString(-322661520), GetString(-322661534), GetString(-322661737), GetString(-322661752), GetString(-322661699), GetString(-322661714), GetString(-322661725), GetString(-322661676), GetString(-322661687)};

    private static readonly string[] Members302 = new string[]{GetString(-322638034), GetString(-322661638), GetString(-322661647), GetString(-322661661), GetString(-322661870), GetString(-322661883), GetString(-322661840), GetString(-322644191), GetString(-322492714), GetString(-322647279), GetString(-322661793), GetString(-322661811), GetString(-322644664), GetString(-322661764), GetString(-322661779), GetString(-322661792), GetString(-322494107), GetString(-322494835), GetString(-322660976), GetString(-322644631), GetString(-322660989), GetString(-322660943), GetString(-322644758), GetString(-322660953), GetString(-322660907), GetString(-322660925), GetString(-322660879), GetString(-322645217), GetString(-322641157), GetString(-322660896), GetString(-322661103), GetString(-322491526), GetString(-322644684)};

    private static readonly string[] Members303 = new string[]{GetString(-322531264), GetString(-322492714), GetString(-322527262), GetString(-322661120), GetString(-322527676), GetString(-322661520)};

    /// <summary>
    /// Forty-one keys. Its first three are also the first three of Members289.
    /// </summary>
    private static readonly string[] Members304 = new string[]{GetString(-322658953), GetString(-322659215), GetString(-322659230), GetString(-322661074), GetString(-322658351), GetString(-322661026), GetString(-322661040), GetString(-322661054), GetString(-322661003), GetString(-322661020), GetString(-322661224), GetString(-322661236), GetString(-322661248), GetString(-322661196), GetString(-322661208), GetString(-322661156), GetString(-322661168), GetString(-322661180), GetString(-322661128), GetString(-322661139), GetString(-322661346), GetString(-322661357), GetString(-322661372), GetString(-322661319), GetString(-322661334), GetString(-322661281), GetString(-322661293), GetString(-322661305), GetString(-322661253), GetString(-322661265), GetString(-322661277), GetString(-322660457), GetString(-322660469), GetString(-322660417), GetString(-322660429), GetString(-322660444), GetString(-322660391), GetString(-322660406), GetString(-322660353), GetString(-322660368), GetString(-322660379)};

    private static readonly string[] Members305 = new string[]{GetString(-322660586), GetString(-322660605), GetString(-322494107), GetString(-322494835), GetString(-322661584)};

    private static readonly string[] Members306 = new string[]{GetString(-322660564), GetString(-322660576), GetString(-322660528), GetString(-322660542), GetString(-322660493), GetString(-322660706), GetString(-322638015), GetString(-322660721), GetString(-322660680), GetString(-322660695), GetString(-322660647), GetString(-322657812), GetString(-322660663), GetString(-322660620), GetString(-322660639), GetString(-322660852), GetString(-322660803), GetString(-322660820), GetString(-322660830), GetString(-322530234), GetString(-322660776), GetString(-322660785), GetString(-322660798), GetString(-322660745), GetString(-322660764), GetString(-322528690), GetString(-322664054), GetString(-322664013), GetString(-322659010), GetString(-322663978)};

    /// <summary>
    /// Exact copy of Members001.
    /// </summary>
    private static readonly string[] Members307 = new string[]{GetString(-322494227), GetString(-322491668), GetString(-322493444), GetString(-322493460), GetString(-322493671), GetString(-322493692), GetString(-322526083), GetString(-322493643), GetString(-322493655), GetString(-322493614), GetString(-322493632), GetString(-322493587), GetString(-322493799), GetString(-322493817), GetString(-322493771), GetString(-322493791), GetString(-322493747), GetString(-322493711), GetString(-322493930), GetString(-322493890), GetString(-322493912), GetString(-322493872), GetString(-322493832), GetString(-322493851), GetString(-322493035), GetString(-322496415), GetString(-322495611), GetString(-322495582), GetString(-322495548)};

    private static readonly string[] Members308 = new string[]{GetString(-322494251), GetString(-322494342), GetString(-322648314), GetString(-322491572), GetString(-322491771), GetString(-322527940), GetString(-322493330)};

    /// <summary>
    /// Exact copy of Members002.
    /// </summary>
    private static readonly string[] Members309 = new string[]{GetString(-322491668), GetString(-322494227), GetString(-322494146), GetString(-322496399), GetString(-322495517), GetString(-322527940), GetString(-322493330), GetString(-322491828), GetString(-322491804), GetString(-322495734), GetString(-322495690), GetString(-322495707)};

    /// <summary>
    /// Exact copy of Members003.
    /// </summary>
    private static readonly string[] Members310 = new string[]{GetString(-322494227), GetString(-322491668), GetString(-322495829), GetString(-322493460), GetString(-322493671), GetString(-322493692), GetString(-322526083), GetString(-322493643), GetString(-322495786), GetString(-322495802), GetString(-322495758), GetString(-322493890), GetString(-322495974), GetString(-322493912), GetString(-322495994), GetString(-322493614), GetString(-322495948), GetString(-322495906), GetString(-322495931), GetString(-322495899), GetString(-322495100)};

    /// <summary>
    /// Members004 without its last key, nine entries.
    /// </summary>
    private static readonly string[] Members311 = new string[]{GetString(-322494227), GetString(-322524600), GetString(-322496223), GetString(-322495014), GetString(-322494977), GetString(-322494999), GetString(-322495221), GetString(-322495177), GetString(-322495140)};

    /// <summary>
    /// Exact copy of Members005.
    /// </summary>
    private static readonly string[] Members312 = new string[]{GetString(-322491668), GetString(-322494227), GetString(-322494146), GetString(-322496399), GetString(-322495517), GetString(-322527940), GetString(-322493330), GetString(-322491828), GetString(-322491804), GetString(-322495734), GetString(-322495690), GetString(-322495707), GetString(-322493791), GetString(-322496181), GetString(-322495136), GetString(-322496370), GetString(-322495354), GetString(-322495314)};

    private static readonly string[] Members313 = new string[]{GetString(-322491668), GetString(-322492766), GetString(-322494107), GetString(-322659822), GetString(-322530533), GetString(-322659838), GetString(-322659786), GetString(-322663994), GetString(-322658922), GetString(-322492714), GetString(-322659774), GetString(-322658900), GetString(-322658854), GetString(-322528058), GetString(-322663943), GetString(-322527940), GetString(-322658867), GetString(-322658820), GetString(-322493643), GetString(-322659010)};

    private static readonly string[] Members314 = new string[]{GetString(-322492714), GetString(-322494107), GetString(-322491668), GetString(-322494835), GetString(-322663962), GetString(-322662066), GetString(-322662017), GetString(-322664166), GetString(-322526155), GetString(-322664177), GetString(-322664187), GetString(-322664137), GetString(-322664155), GetString(-322662169), GetString(-322662378), GetString(-322662394), GetString(-322664105), GetString(-322664121), GetString(-322664073), GetString(-322664089)};

    /// <summary>
    /// Members331's fifteen keys plus -322663638 and -322664227.
    /// </summary>
    private static readonly string[] Members315 = new string[]{GetString(-322491668), GetString(-322493460), GetString(-322493671), GetString(-322496399), GetString(-322494146), GetString(-322493692), GetString(-322526083), GetString(-322493643), GetString(-322493655), GetString(-322493614), GetString(-322495442), GetString(-322663657), GetString(-322493872), GetString(-322493832), GetString(-322663618), GetString(-322663638), GetString(-322664227)};

    private static readonly string[] Members316 = new string[]{GetString(-322491668), GetString(-322494227), GetString(-322494146), GetString(-322496399), GetString(-322495517), GetString(-322527940), GetString(-322493330), GetString(-322491828), GetString(-322491804), GetString(-322495734), GetString(-322495690), GetString(-322495707), GetString(-322496055), GetString(-322496015), GetString(-322496240), GetString(-322496199), GetString(-322496223), GetString(-322493791), GetString(-322496181), GetString(-322493711), GetString(-322496148), GetString(-322496370), GetString(-322496340), GetString(-322496300), GetString(-322496269), GetString(-322496485), GetString(-322496507), GetString(-322664297), GetString(-322664318), GetString(-322664269), GetString(-322664227), GetString(-322664253), GetString(-322664209), GetString(-322664428), GetString(-322634209), GetString(-322664385), GetString(-322664403), GetString(-322664372), GetString(-322664344), GetString(-322655104), GetString(-322663551), GetString(-322663501), GetString(-322663519), GetString(-322663480), GetString(-322663435)};

    private static readonly string[] Members317 = new string[]{GetString(-322491668), GetString(-322501900), GetString(-322494146), GetString(-322501918), GetString(-322502123), GetString(-322527940), GetString(-322493330), GetString(-322491771), GetString(-322498052), GetString(-322502143), GetString(-322498276), GetString(-322663599), GetString(-322494902)};

    private static readonly string[] Members318 = new string[]{GetString(-322491668), GetString(-322663557), GetString(-322663584)};

    private static readonly string[] Members319 = new string[]{GetString(-322663797), GetString(-322491668), GetString(-322527940)};

    private static readonly string[] Members320 = new string[]{GetString(-322663751), GetString(-322491668), GetString(-322522433), GetString(-322498617), GetString(-322663773), GetString(-322663729), GetString(-322663685)};

    /// <summary>
    /// Two keys. Members323 starts with the same two and appends two more; Members322 shares only
    /// the first.
    /// </summary>
    private static readonly string[] Members321 = new string[]{GetString(-322663710), GetString(-322663751)};

    private static readonly string[] Members322 = new string[]{GetString(-322663710), GetString(-322663797), GetString(-322491668)};

    private static readonly string[] Members323 = new string[]{GetString(-322663710), GetString(-322663751), GetString(-322662916), GetString(-322662936)};

    private static readonly string[] Members324 = new string[]{GetString(-322531264), GetString(-322494107), GetString(-322521988), GetString(-322498617), GetString(-322663921), GetString(-322654687), GetString(-322663873), GetString(-322663889), GetString(-322663843), GetString(-322637608), GetString(-322663861), GetString(-322663818), GetString(-322663836), GetString(-322663024), GetString(-322490394), GetString(-322662978), GetString(-322663000), GetString(-322662954)};

    private static readonly string[] Members325 = new string[]{GetString(-322500310), GetString(-322663147), GetString(-322663105), GetString(-322663132), GetString(-322663092), GetString(-322663056), GetString(-322663265), GetString(-322663295), GetString(-322663255), GetString(-322663219), GetString(-322663180), GetString(-322663197), GetString(-322491719)};

    private static readonly string[] Members326 = new string[]{GetString(-322527940), GetString(-322522433), GetString(-322647496)};

    /// <summary>
    /// Ten entries: Members253's eight keys, then -322646565 and -322646590 again. Both of those
    /// already appear in the first eight, so the object gets two items for each.
    /// </summary>
    private static readonly string[] Members327 = new string[]{GetString(-322494227), GetString(-322527940), GetString(-322493330), GetString(-322646608), GetString(-322646565), GetString(-322646590), GetString(-322658192), GetString(-322658205), GetString(-322646565), GetString(-322646590)};

    /// <summary>
    /// Members254's eleven keys plus -322496594 and -322663415.
    /// </summary>
    private static readonly string[] Members328 = new string[]{GetString(-322491668), GetString(-322494227), GetString(-322647514), GetString(-322647467), GetString(-322647427), GetString(-322527940), GetString(-322493330), GetString(-322491828), GetString(-322491804), GetString(-322495734), GetString(-322492651), GetString(-322496594), GetString(-322663415)};

    private static readonly string[] Members329 = new string[]{GetString(-322520173), GetString(-322494089), GetString(-322491828), GetString(-322663379)};

    /// <summary>
    /// Two keys. It shares -322495279 with Members191 and -322493671 with Members031.
    /// </summary>
    private static readonly string[] Members330 = new string[]{GetString(-322493671), GetString(-322495279)};

    /// <summary>
    /// Fifteen keys, the exact prefix of Members315.
    /// </summary>
    private static readonly string[] Members331 = new string[]{GetString(-322491668), GetString(-322493460), GetString(-322493671), GetString(-322496399), GetString(-322494146), GetString(-322493692), GetString(-322526083), GetString(-322493643), GetString(-322493655), GetString(-322493614), GetString(-322495442), GetString(-322663657), GetString(-322493872), GetString(-322493832), GetString(-322663618)};

    /// <summary>
    /// Exact copy of Members185.
    /// </summary>
    private static readonly string[] Members332 = new string[]{GetString(-322494146), GetString(-322494835), GetString(-322491668), GetString(-322527940), GetString(-322528104)};

    /// <summary>
    /// Members005's eighteen keys plus three, twenty-one in all.
    /// </summary>
    private static readonly string[] Members333 = new string[]{GetString(-322491668), GetString(-322494227), GetString(-322494146), GetString(-322496399), GetString(-322495517), GetString(-322527940), GetString(-322493330), GetString(-322491828), GetString(-322491804), GetString(-322495734), GetString(-322495690), GetString(-322495707), GetString(-322493791), GetString(-322496181), GetString(-322495136), GetString(-322496370), GetString(-322495354), GetString(-322495314), GetString(-322663334), GetString(-322663355), GetString(-322663319)};

    /// <summary>
    /// Members156's twenty-two keys followed by six more, ending with -322654782.
    /// </summary>
    private static readonly string[] Members334 = new string[]{GetString(-322494227), GetString(-322491668), GetString(-322494435), GetString(-322527940), GetString(-322493330), GetString(-322492514), GetString(-322492530), GetString(-322492486), GetString(-322492505), GetString(-322492464), GetString(-322492425), GetString(-322492443), GetString(-322492651), GetString(-322492669), GetString(-322492627), GetString(-322492585), GetString(-322492546), GetString(-322492561), GetString(-322649263), GetString(-322649223), GetString(-322649447), GetString(-322649468), GetString(-322662518), GetString(-322662477), GetString(-322662436), GetString(-322662462), GetString(-322662417), GetString(-322654782)};

    /// <summary>
    /// Members338's thirteen keys plus -322662662, -322662683 and -322495974.
    /// </summary>
    private static readonly string[] Members335 = new string[]{GetString(-322654959), GetString(-322493912), GetString(-322662644), GetString(-322662601), GetString(-322491668), GetString(-322662622), GetString(-322662575), GetString(-322662535), GetString(-322662548), GetString(-322662756), GetString(-322662771), GetString(-322662729), GetString(-322662693), GetString(-322662662), GetString(-322662683), GetString(-322495974)};

    private static readonly string[] Members336 = new string[]{GetString(-322493912), GetString(-322496399), GetString(-322494146), GetString(-322491668), GetString(-322491828), GetString(-322491804)};

    private static readonly string[] Members337 = new string[]{GetString(-322654959), GetString(-322662899), GetString(-322662856), GetString(-322662662), GetString(-322662822), GetString(-322662844), GetString(-322495974)};

    /// <summary>
    /// Thirteen keys that form the opening run of Members335, Members339, Members341, Members343
    /// and Members345.
    /// </summary>
    private static readonly string[] Members338 = new string[]{GetString(-322654959), GetString(-322493912), GetString(-322662644), GetString(-322662601), GetString(-322491668), GetString(-322662622), GetString(-322662575), GetString(-322662535), GetString(-322662548), GetString(-322662756), GetString(-322662771), GetString(-322662729), GetString(-322662693)};

    /// <summary>
    /// Members338's thirteen keys and ten more, twenty-three in all, ending with -322495974.
    /// </summary>
    private static readonly string[] Members339 = new string[]{GetString(-322654959), GetString(-322493912), GetString(-322662644), GetString(-322662601), GetString(-322491668), GetString(-322662622), GetString(-322662575), GetString(-322662535), GetString(-322662548), GetString(-322662756), GetString(-322662771), GetString(-322662729), GetString(-322662693), GetString(-322662662), GetString(-322662802), GetString(-322666084), GetString(-322662683), GetString(-322666102), GetString(-322666063), GetString(-322666030), GetString(-322665996), GetString(-322666211), GetString(-322495974)};

    private static readonly string[] Members340 = new string[]{GetString(-322654959), GetString(-322666240), GetString(-322662535), GetString(-322662548), GetString(-322666189), GetString(-322506442)};

    private static readonly string[] Members341 = new string[]{GetString(-322654959), GetString(-322493912), GetString(-322662644), GetString(-322662601), GetString(-322491668), GetString(-322662622), GetString(-322662575), GetString(-322662535), GetString(-322662548), GetString(-322662756), GetString(-322662771), GetString(-322662729), GetString(-322662693), GetString(-322666206), GetString(-322666157)};

    private static readonly string[] Members342 = new string[]{GetString(-322493912), GetString(-322491668), GetString(-322662644)};

    /// <summary>
    /// Members338's thirteen keys and eight more, twenty-one in all.
    /// </summary>
    private static readonly string[] Members343 = new string[]{GetString(-322654959), GetString(-322493912), GetString(-322662644), GetString(-322662601), GetString(-322491668), GetString(-322662622), GetString(-322662575), GetString(-322662535), GetString(-322662548), GetString(-322662756), GetString(-322662771), GetString(-322662729), GetString(-322662693), GetString(-322662802), GetString(-322666115), GetString(-322666102), GetString(-322666063), GetString(-322665996), GetString(-322666211), GetString(-322666144), GetString(-322666361)};

    private static readonly string[] Members344 = new string[]{GetString(-322654959), GetString(-322647369)};

    /// <summary>
    /// Members338's thirteen keys plus three more, sixteen in all.
    /// </summary>
    private static readonly string[] Members345 = new string[]{GetString(-322654959), GetString(-322493912), GetString(-322662644), GetString(-322662601), GetString(-322491668), GetString(-322662622), GetString(-322662575), GetString(-322662535), GetString(-322662548), GetString(-322662756), GetString(-322662771), GetString(-322662729), GetString(-322662693), GetString(-322666325), GetString(-322666283), GetString(-322666248)};

    /// <summary>
    /// Builds a new list on every call and caches nothing, so each caller gets its own ContextInfo
    /// objects: 378 containers, in the order of the calls below. Owner and object keys go through
    /// GetString on each call, while the member keys were resolved once into the static arrays. The
    /// list is returned as an IReadOnlyCollection, so callers get a count and enumeration in
    /// registration order.
    /// </summary>
    public static System.Collections.Generic.IReadOnlyCollection<Parser.Base.Binding.ContextInfo> Populate()
    {
        // default leaves Contexts null, so the next statement must run before any AddObject call;
        // otherwise buffer.Contexts.Add inside AddObject would throw NullReferenceException.
        BuiltInObjects.ContextBuffer buffer = default(BuiltInObjects.ContextBuffer);
        // The one list every call below appends to. ContextBuffer holds only this reference, so
        // each AddObject adds to the same list that is returned at the end.
        buffer.Contexts = new System.Collections.Generic.List<Parser.Base.Binding.ContextInfo>();
        // First of 33 calls with owner key -322566374. They register Members276 through Members306
        // and then Members313 and Members314. The same 33 arrays are registered again later, with
        // the same object keys, under owner -322507886, so each of those objects appears twice in
        // the list as two separate ContextInfo trees.
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322566374), GetString(-322667044)), Members276, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322566374), GetString(-322667062)), Members277, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322566374), GetString(-322667020)), Members278, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322566374), GetString(-322667038)), Members279, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322566374), GetString(-322667245)), Members280, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322566374), GetString(-322667263)), Members281, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322566374), GetString(-322667219)), Members282, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322566374), GetString(-322667178)), Members283, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322566374), GetString(-322667198)), Members284, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322566374), GetString(-322667151)), Members285, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322566374), GetString(-322667362)), Members286, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322566374), GetString(-322667377)), Members287, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322566374), GetString(-322667333)), Members288, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322566374), GetString(-322667350)), Members289, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322566374), GetString(-322667305)), Members290, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322566374), GetString(-322667267)), Members291, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322566374), GetString(-322667286)), Members292, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322566374), GetString(-322667495)), Members293, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322566374), GetString(-322667516)), Members294, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322566374), GetString(-322667470)), Members295, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322566374), GetString(-322667486)), Members296, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322566374), GetString(-322667437)), Members297, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322566374), GetString(-322464285)), Members298, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322566374), GetString(-322667455)), Members299, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322566374), GetString(-322667411)), Members300, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322566374), GetString(-322666597)), Members301, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322566374), GetString(-322666620)), Members302, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322566374), GetString(-322666573)), Members303, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322566374), GetString(-322666591)), Members304, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322566374), GetString(-322666547)), Members305, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322566374), GetString(-322666505)), Members306, ref buffer);
        // Jumps from Members306 to Members313; Members307 to Members312 are registered only under
        // owner -322507886.
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322566374), GetString(-322666524)), Members313, ref buffer);
        // Last call for owner -322566374; the list now holds 33 containers.
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322566374), GetString(-322666729)), Members314, ref buffer);
        // First of 21 calls for owner -322666746, registering Members157 through Members177 in
        // declaration order. Object key -322666705 is passed again with owner -322507886 and
        // Members024, so each owner gets an object under that key but with different members: 4
        // items here, 19 there.
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322666746), GetString(-322666705)), Members157, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322666746), GetString(-322666665)), Members158, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322666746), GetString(-322666627)), Members159, ref buffer);
        // Object key -322527676 also names the Members033 object under owner -322507886; here it
        // gets Members160's 23 keys, there 40.
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322666746), GetString(-322527676)), Members160, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322666746), GetString(-322666651)), Members161, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322666746), GetString(-322666873)), Members162, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322666746), GetString(-322666840)), Members163, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322666746), GetString(-322666799)), Members164, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322666746), GetString(-322666813)), Members165, ref buffer);
        // Object key -322506695 reappears under owner -322507886 with Members198. It is also an
        // entry in Members101, Members128 and Members205, so the same key names an object in one
        // place and a member item in others.
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322666746), GetString(-322506695)), Members166, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322666746), GetString(-322666774)), Members167, ref buffer);
        // Members168 is an exact copy of Members160, so this object and the one under key
        // -322527676 get identical 23-item lists.
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322666746), GetString(-322666996)), Members168, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322666746), GetString(-322666954)), Members169, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322666746), GetString(-322666967)), Members170, ref buffer);
        // Object key -322666920 is reused for Members236 under owner -322507886, with 26 members
        // against the 15 here.
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322666746), GetString(-322666920)), Members171, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322666746), GetString(-322666936)), Members172, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322666746), GetString(-322666896)), Members173, ref buffer);
        // Object key -322670181 is reused with Members316 under owner -322507886: 4 items here, 45
        // there.
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322666746), GetString(-322670181)), Members174, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322666746), GetString(-322670196)), Members175, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322666746), GetString(-322670156)), Members176, ref buffer);
        // Last call for owner -322666746, which brings the list to 33 + 21 = 54 containers. Object
        // key -322670113 is reused with Members333 under owner -322507886.
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322666746), GetString(-322670113)), Members177, ref buffer);
        // First of 324 calls for owner -322507886. They cover Members001 to Members345 except
        // Members157 to Members177 and repeat the 33 arrays already registered under -322566374.
        // Where the call order differs from declaration order, the list follows the calls, not the
        // field numbers.
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322670125)), Members001, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322670143)), Members002, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322670097)), Members003, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322670312)), Members004, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322670334)), Members005, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322670286)), Members006, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322670243)), Members007, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322670262)), Members008, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322670217)), Members009, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322670434)), Members010, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322670460)), Members011, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322670415)), Members012, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322670373)), Members013, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322670348)), Members014, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322670585)), Members015, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322670558)), Members016, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322670528)), Members017, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322670490)), Members018, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322669635)), Members019, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322669663)), Members020, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322669622)), Members021, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322669575)), Members022, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322669799)), Members023, ref buffer);
        // Same object key as the Members157 registration under owner -322666746.
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322666705)), Members024, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322669766)), Members025, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322669735)), Members026, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322669702)), Members027, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322669725)), Members028, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322669949)), Members029, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322669915)), Members030, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322669879)), Members031, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322669842)), Members032, ref buffer);
        // Same object key as the Members160 registration under owner -322666746; here the object
        // gets Members033's forty keys.
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322527676)), Members033, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322670076)), Members034, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322670033)), Members035, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322669992)), Members036, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322669955)), Members037, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322669981)), Members038, ref buffer);
        // Members039 and Members047 hold the same seven keys, so this object and the one for key
        // -322669426 get identical member lists.
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322669179)), Members039, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322669133)), Members040, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322669094)), Members041, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322669060)), Members042, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322669078)), Members043, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322669311)), Members044, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322669219)), Members045, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322669194)), Members046, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322669426)), Members047, ref buffer);
        // Members242 repeats this array exactly; its object, under key -322674860, carries the
        // same five items.
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322669387)), Members048, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322669362)), Members049, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322669334)), Members050, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322669562)), Members051, ref buffer);
        // These 29 keys come back inside Members187, registered under key -322674105 with one
        // extra key on each side.
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322669533)), Members052, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322669492)), Members053, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322669462)), Members054, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322668657)), Members055, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322668634)), Members056, ref buffer);
        // Members058 is registered before Members057, so in the returned list the object for key
        // -322668603 comes before the one for -322668576.
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322668603)), Members058, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322668576)), Members057, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322668791)), Members059, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322668756)), Members060, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322668718)), Members061, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322668696)), Members062, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322668921)), Members063, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322668890)), Members064, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322668854)), Members065, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322668825)), Members066, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322669051)), Members067, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322669003)), Members068, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322668965)), Members069, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322668931)), Members070, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322668955)), Members071, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322672240)), Members072, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322672201)), Members073, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322672168)), Members074, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322672139)), Members075, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322672354)), Members076, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322672382)), Members077, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322672340)), Members078, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322672298)), Members079, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322672262)), Members080, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322672486)), Members081, ref buffer);
        // Members083 comes before Members082 here, the reverse of their declaration order.
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322672449)), Members083, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322672428)), Members082, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322672397)), Members084, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322672633)), Members085, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322672598)), Members086, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322672568)), Members087, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322672538)), Members088, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322671734)), Members089, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322671698)), Members090, ref buffer);
        // Members092 is registered before Members091. The two arrays are identical, so the objects
        // for keys -322671660 and -322671645 get the same 41 items, in that list order.
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322671660)), Members092, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322671645)), Members091, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322671813)), Members093, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322671789)), Members094, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322671762)), Members095, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322671991)), Members096, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322671956)), Members097, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322671918)), Members098, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322671888)), Members099, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322672108)), Members100, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322672071)), Members101, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322672036)), Members102, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322672002)), Members103, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322671204)), Members104, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322671173)), Members105, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322671155)), Members106, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322671130)), Members107, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322671349)), Members108, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322671325)), Members109, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322671287)), Members110, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322671248)), Members111, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322671461)), Members112, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322671486)), Members113, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322671452)), Members114, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322671416)), Members115, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322671378)), Members116, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322671609)), Members117, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322671579)), Members118, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322670913)), Members119, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322670942)), Members120, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322670904)), Members121, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322670856)), Members122, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322671083)), Members123, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322671045)), Members124, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322671060)), Members125, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322671022)), Members126, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322670986)), Members127, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322674278)), Members128, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322674244)), Members129, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322674267)), Members130, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322674230)), Members131, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322674193)), Members132, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322674407)), Members133, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322674426)), Members134, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322674399)), Members135, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322674354)), Members136, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322674316)), Members137, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322674333)), Members138, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322674549)), Members139, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322674515)), Members140, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322674487)), Members141, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322674454)), Members142, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322674675)), Members143, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322674636)), Members144, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322674595)), Members145, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322674586)), Members146, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322673788)), Members147, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322673747)), Members148, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322673710)), Members149, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322673678)), Members150, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322673897)), Members151, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322673918)), Members152, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322673873)), Members153, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322673834)), Members154, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322673854)), Members155, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322673821)), Members156, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322674027)), Members178, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322673989)), Members179, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322674011)), Members180, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322673969)), Members181, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322673927)), Members182, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322674147)), Members183, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322674176)), Members184, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322674132)), Members185, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322674086)), Members186, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322674105)), Members187, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322674062)), Members188, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322673255)), Members189, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322673241)), Members190, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322673161)), Members191, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322673384)), Members192, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322673356)), Members193, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322673318)), Members194, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322673332)), Members195, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322673281)), Members196, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322673309)), Members197, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322506695)), Members198, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322673484)), Members199, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322673446)), Members200, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322673471)), Members201, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322673438)), Members202, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322526204)), Members203, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322676480)), Members204, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322676430)), Members205, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322676448)), Members206, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322676399)), Members207, ref buffer);
        // From here to the Members216 call the order differs from declaration: Members209, 210,
        // 208, then 212, 213, 214, 211, 215, 217 and 216. Each array is still registered exactly
        // once under this owner.
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322676366)), Members209, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322676590)), Members210, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322676565)), Members208, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322676526)), Members212, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322676492)), Members213, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322676711)), Members214, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322676679)), Members211, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322676703)), Members215, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322676668)), Members217, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322675811)), Members216, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322675779)), Members218, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322675746)), Members219, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322675715)), Members220, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322675948)), Members221, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322675920)), Members222, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322675887)), Members223, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322675843)), Members224, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322676065)), Members225, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322676039)), Members226, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322676023)), Members227, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322676000)), Members228, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322676168)), Members229, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322675650)), Members230, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322675674)), Members231, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322675634)), Members232, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322675596)), Members233, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322674796)), Members234, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322676179)), Members235, ref buffer);
        // Same object key as the Members171 registration under owner -322666746.
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322666920)), Members236, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322674766)), Members237, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322674732)), Members238, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322674707)), Members239, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322674933)), Members240, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322674889)), Members241, ref buffer);
        // Members242 repeats Members048 exactly, so this object matches the one for key -322669387
        // item for item.
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322674860)), Members242, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322674829)), Members243, ref buffer);
        // Members244 repeats Members050, registered under key -322669334.
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322675055)), Members244, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322675025)), Members245, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322674998)), Members246, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322674962)), Members247, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322675174)), Members248, ref buffer);
        // Members249 repeats Members059, registered under key -322668791.
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322675197)), Members249, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322675160)), Members250, ref buffer);
        // Members251 repeats Members064, registered under key -322668890.
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322675120)), Members251, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322675082)), Members252, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322678369)), Members253, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322678397)), Members254, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322678355)), Members255, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322678305)), Members256, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322678274)), Members257, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322678504)), Members258, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322678470)), Members259, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322678494)), Members260, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322678458)), Members261, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322678419)), Members262, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322678634)), Members263, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322678647)), Members264, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322678606)), Members265, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322678576)), Members266, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322678534)), Members267, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322678758)), Members268, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322678779)), Members269, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322678749)), Members270, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322678704)), Members271, ref buffer);
        // Members273 is registered before Members272, the reverse of declaration order.
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322678658)), Members273, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322678678)), Members272, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322677858)), Members274, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322677877)), Members275, ref buffer);
        // Start of a 31-call run that repeats, key for key, the -322566374 calls for Members276 to
        // Members306, now under owner -322507886. AddObject builds new ContextInfo objects on each
        // call, so nothing is shared between the two owners' trees even though the arrays are.
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322667044)), Members276, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322667062)), Members277, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322667020)), Members278, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322667038)), Members279, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322667245)), Members280, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322667263)), Members281, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322667219)), Members282, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322667178)), Members283, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322667198)), Members284, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322667151)), Members285, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322667362)), Members286, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322667377)), Members287, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322667333)), Members288, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322667350)), Members289, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322667305)), Members290, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322667267)), Members291, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322667286)), Members292, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322667495)), Members293, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322667516)), Members294, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322667470)), Members295, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322667486)), Members296, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322667437)), Members297, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322464285)), Members298, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322667455)), Members299, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322667411)), Members300, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322666597)), Members301, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322666620)), Members302, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322666573)), Members303, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322666591)), Members304, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322666547)), Members305, ref buffer);
        // End of the repeated run. Members307 to Members312 follow, and they appear only under
        // this owner.
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322666505)), Members306, ref buffer);
        // Members307 repeats Members001 exactly, so this object and the one for key -322670125
        // carry the same 29 items.
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322677830)), Members307, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322677849)), Members308, ref buffer);
        // Members309 equals Members002 and Members194, so three objects under this owner, with
        // keys -322670143, -322673318 and -322677774, share the same twelve items.
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322677774)), Members309, ref buffer);
        // Members310 equals Members003 and Members198; the matching objects are those for keys
        // -322670097 and -322506695.
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322677985)), Members310, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322678009)), Members311, ref buffer);
        // Members312 equals Members005, registered under key -322670334.
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322677972)), Members312, ref buffer);
        // Repeats the Members313 and Members314 registrations made under owner -322566374, with
        // the same object keys.
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322666524)), Members313, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322666729)), Members314, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322677925)), Members315, ref buffer);
        // Same object key as the Members174 registration under owner -322666746.
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322670181)), Members316, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322677943)), Members317, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322677899)), Members318, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322678114)), Members319, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322678135)), Members320, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322678091)), Members321, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322678056)), Members322, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322678073)), Members323, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322678037)), Members324, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322678244)), Members325, ref buffer);
        // Members326 repeats Members122, registered under key -322670856.
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322678267)), Members326, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322678229)), Members327, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322529328)), Members328, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322678188)), Members329, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322678147)), Members330, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322678176)), Members331, ref buffer);
        // Members332 repeats Members185, registered under key -322674132.
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322677356)), Members332, ref buffer);
        // Same object key as the Members177 registration under owner -322666746.
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322670113)), Members333, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322677371)), Members334, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322677325)), Members335, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322677289)), Members336, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322677256)), Members337, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322677486)), Members338, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322677450)), Members339, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322677412)), Members340, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322677436)), Members341, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322677402)), Members342, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322677622)), Members343, ref buffer);
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322677579)), Members344, ref buffer);
        // Last registration; the list now holds 33 + 21 + 324 = 378 containers.
        BuiltInObjects.AddObject(new Meta.FullyQualifiedName(GetString(-322507886), GetString(-322677554)), Members345, ref buffer);
        // Returns the List itself, typed as IReadOnlyCollection. The buffer struct is dropped and
        // this class keeps no reference to the list.
        return buffer.Contexts;
    }

    /// <summary>
    /// Turns one name and its member keys into a container context and appends it to
    /// buffer.Contexts. The container is added only after all its items are attached, so if AddItem
    /// throws partway, nothing from this object reaches the list. A null members array makes
    /// foreach throw NullReferenceException before anything is added. An empty array adds a
    /// container with no items. For Members010, one container and two items are built and the list
    /// grows by one.
    /// </summary>
    private static void AddObject(Meta.FullyQualifiedName name, string[] members, ref BuiltInObjects.ContextBuffer buffer)
    {
        // Containers get ResolvedKind.UdtType and ContextType.Instantiated; the last argument is
        // null here and for every item below.
        Parser.Base.Binding.ContextInfo contextInfo = new Parser.Base.Binding.ContextInfo(name, Parser.Base.ResolvedKind.UdtType, Parser.Base.ContextType.Instantiated, null);
        // Walks the array in index order, so items attach in array order. The array is only read,
        // which lets one array back several registrations, as with Members276 under two owners.
        foreach (string text in members)
        {
            // Each member key becomes its own FullyQualifiedName, built from the key and false,
            // typed ResolvedKind.ScalarType with ContextType.Value. Every member gets the same
            // kind, whatever its key.
            Parser.Base.Binding.ContextInfo item = new Parser.Base.Binding.ContextInfo(new Meta.FullyQualifiedName(text, false), Parser.Base.ResolvedKind.ScalarType, Parser.Base.ContextType.Value, null);
            // Called once per entry, repeats included: Members269's 34 entries make 34 calls
            // though only 27 keys are distinct.
            contextInfo.AddItem(item);
        }
        // Appended last, so the list follows the order of the Populate calls.
        buffer.Contexts.Add(contextInfo);
    }

    /// <summary>
    /// Holds only the list reference, so a copy of the struct still points at the same List.
    /// Populate passes it by ref, which also keeps any reassignment of Contexts inside AddObject
    /// visible to Populate.
    /// </summary>
    private struct ContextBuffer
    {
        /// <summary>
        /// Null in a default instance until Populate assigns a new list.
        /// </summary>
        public System.Collections.Generic.List<Parser.Base.Binding.ContextInfo> Contexts;
    }
}
