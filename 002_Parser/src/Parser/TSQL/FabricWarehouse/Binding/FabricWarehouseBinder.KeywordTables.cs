/*
 * Builds the static tables of FabricWarehouseBinder once, when the class first initializes: 379
 * keyword arrays, statement-name lists, a name-rewrite map, per-type messages and two name indexes
 * over DataType. Every text comes from StringResolver.GetString called with a negative integer
 * key, so lists relate to each other only through shared keys. Static initializers in this
 * declaration run in textual order, which matters wherever one field is derived from another. Two
 * Lazy fields put off building the master context and the frozen context collection until first
 * use, and each runs its factory once across threads. An exception from any initializer surfaces
 * as TypeInitializationException and makes the class unusable for the rest of the process.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using Parser.Base;
using Parser.Base.Binding;
using Parser.TSQL.Base;

namespace Parser.TSQL.FabricWarehouse.Binding;

public partial class FabricWarehouseBinder : BaseBinder
{
    /// <summary>
    /// CreateMasterContext does not run until Value is first read. ExecutionAndPublication lets
    /// only one thread run the factory while the others wait for it, and every later read returns
    /// that same instance. If CreateMasterContext throws, this Lazy caches the exception and
    /// rethrows it on every later Value read instead of retrying, so one failure lasts for the life
    /// of the process.
    /// </summary>
    private static readonly Lazy<FabricWarehouseContextManager> s_contextDefinitions =
        new(CreateMasterContext, LazyThreadSafetyMode.ExecutionAndPublication);

    /// <summary>
    /// Four resolver keys, each resolved by its own GetString call while the type initializes, in
    /// the order written. The readonly modifier fixes only the array reference, so any code holding
    /// the array can still replace its elements. The first three keys reappear as a block in
    /// s_keywordList005, 006, 007, 009, 011 and 016.
    /// </summary>
    private static readonly string[] s_keywordList001 = { StringResolver.GetString(-322489938), StringResolver.GetString(-322489897), StringResolver.GetString(-322489857), StringResolver.GetString(-322489879) };
    /// <summary>
    /// Seven keys. The first three, -322490092, -322490111 and -322490067, also open
    /// s_keywordList008 and close s_keywordList004 and 012. The last four are the keys that open
    /// s_keywordList004, 005 and 012.
    /// </summary>
    private static readonly string[] s_keywordList002 = { StringResolver.GetString(-322490092), StringResolver.GetString(-322490111), StringResolver.GetString(-322490067), StringResolver.GetString(-322490021), StringResolver.GetString(-322490041), StringResolver.GetString(-322489998), StringResolver.GetString(-322490013) };
    /// <summary>
    /// Eight keys. It equals s_keywordList017 plus -322490013 in sixth place, so the two arrays
    /// differ by exactly one entry, and a change meant for both has to be made in each.
    /// </summary>
    private static readonly string[] s_keywordList003 = { StringResolver.GetString(-322490223), StringResolver.GetString(-322490237), StringResolver.GetString(-322490021), StringResolver.GetString(-322490041), StringResolver.GetString(-322489998), StringResolver.GetString(-322490013), StringResolver.GetString(-322490187), StringResolver.GetString(-322490146) };
    /// <summary>
    /// Twenty-three keys, identical in content and order to s_keywordList012. It opens with the
    /// same four keys as s_keywordList005 and ends with the three keys that open s_keywordList002.
    /// </summary>
    private static readonly string[] s_keywordList004 = { StringResolver.GetString(-322490021), StringResolver.GetString(-322490041), StringResolver.GetString(-322489998), StringResolver.GetString(-322490013), StringResolver.GetString(-322490163), StringResolver.GetString(-322490124), StringResolver.GetString(-322490143), StringResolver.GetString(-322490353), StringResolver.GetString(-322490305), StringResolver.GetString(-322490274), StringResolver.GetString(-322490301), StringResolver.GetString(-322490261), StringResolver.GetString(-322489459), StringResolver.GetString(-322489415), StringResolver.GetString(-322489378), StringResolver.GetString(-322489406), StringResolver.GetString(-322489367), StringResolver.GetString(-322489586), StringResolver.GetString(-322489546), StringResolver.GetString(-322489567), StringResolver.GetString(-322490092), StringResolver.GetString(-322490111), StringResolver.GetString(-322490067) };
    /// <summary>
    /// Seven keys: the four that open s_keywordList004, then the three that open s_keywordList001.
    /// It therefore holds every entry of s_keywordList006 plus -322490013.
    /// </summary>
    private static readonly string[] s_keywordList005 = { StringResolver.GetString(-322490021), StringResolver.GetString(-322490041), StringResolver.GetString(-322489998), StringResolver.GetString(-322490013), StringResolver.GetString(-322489938), StringResolver.GetString(-322489897), StringResolver.GetString(-322489857) };
    /// <summary>
    /// Six keys: s_keywordList005 without its fourth key, -322490013. The same one-key gap
    /// separates s_keywordList020 from 019 and s_keywordList017 from 003.
    /// </summary>
    private static readonly string[] s_keywordList006 = { StringResolver.GetString(-322490021), StringResolver.GetString(-322490041), StringResolver.GetString(-322489998), StringResolver.GetString(-322489938), StringResolver.GetString(-322489897), StringResolver.GetString(-322489857) };
    /// <summary>
    /// Eight keys: the opening block of s_keywordList001, the three keys that start
    /// s_keywordList002, then -322489526 and -322489482, a pair that also closes s_keywordList016.
    /// </summary>
    private static readonly string[] s_keywordList007 = { StringResolver.GetString(-322489938), StringResolver.GetString(-322489897), StringResolver.GetString(-322489857), StringResolver.GetString(-322490092), StringResolver.GetString(-322490111), StringResolver.GetString(-322490067), StringResolver.GetString(-322489526), StringResolver.GetString(-322489482) };
    /// <summary>
    /// Seventeen keys. All but the last, -322489697, also appear in s_keywordList004, in a
    /// different order.
    /// </summary>
    private static readonly string[] s_keywordList008 = { StringResolver.GetString(-322490092), StringResolver.GetString(-322490111), StringResolver.GetString(-322490067), StringResolver.GetString(-322490353), StringResolver.GetString(-322490305), StringResolver.GetString(-322490274), StringResolver.GetString(-322489586), StringResolver.GetString(-322489546), StringResolver.GetString(-322489567), StringResolver.GetString(-322489378), StringResolver.GetString(-322489406), StringResolver.GetString(-322489367), StringResolver.GetString(-322490301), StringResolver.GetString(-322490261), StringResolver.GetString(-322489459), StringResolver.GetString(-322489415), StringResolver.GetString(-322489697) };
    /// <summary>
    /// Eight keys: s_keywordList001's first three, the four that open s_keywordList005, then
    /// -322490163, which is also the fifth key of s_keywordList004 and 012.
    /// </summary>
    private static readonly string[] s_keywordList009 = { StringResolver.GetString(-322489938), StringResolver.GetString(-322489897), StringResolver.GetString(-322489857), StringResolver.GetString(-322490021), StringResolver.GetString(-322490041), StringResolver.GetString(-322489998), StringResolver.GetString(-322490013), StringResolver.GetString(-322490163) };
    /// <summary>
    /// Twenty-nine keys. It opens with -322489720, -322489677 and -322489635, the same start as
    /// s_keywordList013. Its ninth to twenty-first keys are the same thirteen keys, in the same
    /// order, that fill positions four to sixteen of s_keywordList008.
    /// </summary>
    private static readonly string[] s_keywordList010 = { StringResolver.GetString(-322489720), StringResolver.GetString(-322489677), StringResolver.GetString(-322489635), StringResolver.GetString(-322490163), StringResolver.GetString(-322489655), StringResolver.GetString(-322489614), StringResolver.GetString(-322489630), StringResolver.GetString(-322489837), StringResolver.GetString(-322490353), StringResolver.GetString(-322490305), StringResolver.GetString(-322490274), StringResolver.GetString(-322489586), StringResolver.GetString(-322489546), StringResolver.GetString(-322489567), StringResolver.GetString(-322489378), StringResolver.GetString(-322489406), StringResolver.GetString(-322489367), StringResolver.GetString(-322490301), StringResolver.GetString(-322490261), StringResolver.GetString(-322489459), StringResolver.GetString(-322489415), StringResolver.GetString(-322489796), StringResolver.GetString(-322489816), StringResolver.GetString(-322489775), StringResolver.GetString(-322489743), StringResolver.GetString(-322488944), StringResolver.GetString(-322488907), StringResolver.GetString(-322488927), StringResolver.GetString(-322488884) };
    /// <summary>
    /// Nine keys: the opening block of s_keywordList001 followed by six further keys.
    /// </summary>
    private static readonly string[] s_keywordList011 = { StringResolver.GetString(-322489938), StringResolver.GetString(-322489897), StringResolver.GetString(-322489857), StringResolver.GetString(-322488835), StringResolver.GetString(-322489059), StringResolver.GetString(-322489028), StringResolver.GetString(-322489055), StringResolver.GetString(-322489012), StringResolver.GetString(-322488966) };
    /// <summary>
    /// Twenty-three keys, the same sequence as s_keywordList004. The two match by value only,
    /// because each initializer builds its own array and makes its own GetString calls.
    /// </summary>
    private static readonly string[] s_keywordList012 = { StringResolver.GetString(-322490021), StringResolver.GetString(-322490041), StringResolver.GetString(-322489998), StringResolver.GetString(-322490013), StringResolver.GetString(-322490163), StringResolver.GetString(-322490124), StringResolver.GetString(-322490143), StringResolver.GetString(-322490353), StringResolver.GetString(-322490305), StringResolver.GetString(-322490274), StringResolver.GetString(-322490301), StringResolver.GetString(-322490261), StringResolver.GetString(-322489459), StringResolver.GetString(-322489415), StringResolver.GetString(-322489378), StringResolver.GetString(-322489406), StringResolver.GetString(-322489367), StringResolver.GetString(-322489586), StringResolver.GetString(-322489546), StringResolver.GetString(-322489567), StringResolver.GetString(-322490092), StringResolver.GetString(-322490111), StringResolver.GetString(-322490067) };
    /// <summary>
    /// Fifty-two keys, each one GetString call at type initialization. Entries fourteen to
    /// twenty-six repeat the thirteen-key block also found in s_keywordList008 and 010. Entries
    /// twenty-seven and twenty-eight match the two keys that follow that block in s_keywordList010.
    /// </summary>
    private static readonly string[] s_keywordList013 = { StringResolver.GetString(-322489720), StringResolver.GetString(-322489677), StringResolver.GetString(-322489635), StringResolver.GetString(-322488984), StringResolver.GetString(-322489198), StringResolver.GetString(-322489153), StringResolver.GetString(-322489174), StringResolver.GetString(-322489127), StringResolver.GetString(-322489150), StringResolver.GetString(-322489106), StringResolver.GetString(-322489316), StringResolver.GetString(-322489334), StringResolver.GetString(-322489285), StringResolver.GetString(-322490353), StringResolver.GetString(-322490305), StringResolver.GetString(-322490274), StringResolver.GetString(-322489586), StringResolver.GetString(-322489546), StringResolver.GetString(-322489567), StringResolver.GetString(-322489378), StringResolver.GetString(-322489406), StringResolver.GetString(-322489367), StringResolver.GetString(-322490301), StringResolver.GetString(-322490261), StringResolver.GetString(-322489459), StringResolver.GetString(-322489415), StringResolver.GetString(-322489796), StringResolver.GetString(-322489816), StringResolver.GetString(-322489302), StringResolver.GetString(-322489259), StringResolver.GetString(-322489217), StringResolver.GetString(-322488907), StringResolver.GetString(-322488927), StringResolver.GetString(-322488884), StringResolver.GetString(-322489237), StringResolver.GetString(-322488431), StringResolver.GetString(-322488390), StringResolver.GetString(-322488407), StringResolver.GetString(-322488370), StringResolver.GetString(-322488326), StringResolver.GetString(-322488350), StringResolver.GetString(-322488564), StringResolver.GetString(-322488521), StringResolver.GetString(-322488543), StringResolver.GetString(-322488500), StringResolver.GetString(-322488449), StringResolver.GetString(-322488478), StringResolver.GetString(-322488700), StringResolver.GetString(-322488661), StringResolver.GetString(-322488627), StringResolver.GetString(-322488577) };
    /// <summary>
    /// Six keys, none of them shared with s_keywordList001 through 013.
    /// </summary>
    private static readonly string[] s_keywordList014 = { StringResolver.GetString(-322488598), StringResolver.GetString(-322443587), StringResolver.GetString(-322488807), StringResolver.GetString(-322488828), StringResolver.GetString(-322488800), StringResolver.GetString(-322488705) };
    /// <summary>
    /// Fifteen keys. Its fourth to seventh keys, -322490353, -322490301, -322490261 and -322489459,
    /// also occur in s_keywordList004 and 008. The other eleven keys are in neither of those lists.
    /// </summary>
    private static readonly string[] s_keywordList015 = { StringResolver.GetString(-322492004), StringResolver.GetString(-322492025), StringResolver.GetString(-322491983), StringResolver.GetString(-322490353), StringResolver.GetString(-322490301), StringResolver.GetString(-322490261), StringResolver.GetString(-322489459), StringResolver.GetString(-322491939), StringResolver.GetString(-322491957), StringResolver.GetString(-322491913), StringResolver.GetString(-322491933), StringResolver.GetString(-322492141), StringResolver.GetString(-322492098), StringResolver.GetString(-322492121), StringResolver.GetString(-322492087) };
    /// <summary>
    /// Nine keys: s_keywordList001's opening three, the three-key block shared with
    /// s_keywordList006, then -322492053 and the closing pair of s_keywordList007.
    /// </summary>
    private static readonly string[] s_keywordList016 = { StringResolver.GetString(-322489938), StringResolver.GetString(-322489897), StringResolver.GetString(-322489857), StringResolver.GetString(-322490021), StringResolver.GetString(-322490041), StringResolver.GetString(-322489998), StringResolver.GetString(-322492053), StringResolver.GetString(-322489526), StringResolver.GetString(-322489482) };
    /// <summary>
    /// Seven keys: s_keywordList003 without -322490013. The two are separate arrays, so they have
    /// to be kept in step by hand if both must change.
    /// </summary>
    private static readonly string[] s_keywordList017 = { StringResolver.GetString(-322490223), StringResolver.GetString(-322490237), StringResolver.GetString(-322490021), StringResolver.GetString(-322490041), StringResolver.GetString(-322489998), StringResolver.GetString(-322490187), StringResolver.GetString(-322490146) };
    /// <summary>
    /// Four keys: the block -322490021, -322490041, -322489998 that most of the lists above share,
    /// plus -322492267.
    /// </summary>
    private static readonly string[] s_keywordList018 = { StringResolver.GetString(-322490021), StringResolver.GetString(-322490041), StringResolver.GetString(-322489998), StringResolver.GetString(-322492267) };
    /// <summary>
    /// Seven keys: three keys that open this list, then the four keys that open s_keywordList005.
    /// </summary>
    private static readonly string[] s_keywordList019 = { StringResolver.GetString(-322492286), StringResolver.GetString(-322492239), StringResolver.GetString(-322492193), StringResolver.GetString(-322490021), StringResolver.GetString(-322490041), StringResolver.GetString(-322489998), StringResolver.GetString(-322490013) };
    /// <summary>
    /// Six keys: s_keywordList019 without its last key, -322490013.
    /// </summary>
    private static readonly string[] s_keywordList020 = { StringResolver.GetString(-322492286), StringResolver.GetString(-322492239), StringResolver.GetString(-322492193), StringResolver.GetString(-322490021), StringResolver.GetString(-322490041), StringResolver.GetString(-322489998) };
    /// <summary>
    /// Six keys: the common three-key block first, then -322492209, -322492167 and -322492188.
    /// </summary>
    private static readonly string[] s_keywordList021 = { StringResolver.GetString(-322490021), StringResolver.GetString(-322490041), StringResolver.GetString(-322489998), StringResolver.GetString(-322492209), StringResolver.GetString(-322492167), StringResolver.GetString(-322492188) };
    /// <summary>
    /// Eight keys opening with -322492397, which also opens s_keywordList023, 024, 025, 027, 028,
    /// 030, 031, 032, 033 and 037.
    /// </summary>
    private static readonly string[] s_keywordList022 = { StringResolver.GetString(-322492397), StringResolver.GetString(-322492415), StringResolver.GetString(-322492372), StringResolver.GetString(-322492336), StringResolver.GetString(-322492349), StringResolver.GetString(-322465021), StringResolver.GetString(-322492309), StringResolver.GetString(-322491500) };
    /// <summary>
    /// The same eight keys as s_keywordList022 with the sixth and seventh swapped. Code that
    /// depends on position rather than membership sees a difference between the two lists.
    /// </summary>
    private static readonly string[] s_keywordList023 = { StringResolver.GetString(-322492397), StringResolver.GetString(-322492415), StringResolver.GetString(-322492372), StringResolver.GetString(-322492336), StringResolver.GetString(-322492349), StringResolver.GetString(-322492309), StringResolver.GetString(-322465021), StringResolver.GetString(-322491500) };
    /// <summary>
    /// Six keys. Its first, second and fourth keys match s_keywordList022's first three. The third
    /// key, -322491518, also opens s_keywordList045 and 047.
    /// </summary>
    private static readonly string[] s_keywordList024 = { StringResolver.GetString(-322492397), StringResolver.GetString(-322492415), StringResolver.GetString(-322491518), StringResolver.GetString(-322492372), StringResolver.GetString(-322491472), StringResolver.GetString(-322491427) };
    /// <summary>
    /// Five keys. The second key, -322491445, is also second in s_keywordList030 and 150 and third
    /// in s_keywordList033.
    /// </summary>
    private static readonly string[] s_keywordList025 = { StringResolver.GetString(-322492397), StringResolver.GetString(-322491445), StringResolver.GetString(-322491400), StringResolver.GetString(-322491418), StringResolver.GetString(-322491625) };
    /// <summary>
    /// Ten keys, identical in order to s_keywordList036. s_keywordList034 is this list with two
    /// more keys appended.
    /// </summary>
    private static readonly string[] s_keywordList026 = { StringResolver.GetString(-322491585), StringResolver.GetString(-322491599), StringResolver.GetString(-322527940), StringResolver.GetString(-322491554), StringResolver.GetString(-322491572), StringResolver.GetString(-322491526), StringResolver.GetString(-322491541), StringResolver.GetString(-322491754), StringResolver.GetString(-322491771), StringResolver.GetString(-322491719) };
    /// <summary>
    /// Four keys: the shared opener -322492397 plus three further keys.
    /// </summary>
    private static readonly string[] s_keywordList027 = { StringResolver.GetString(-322492397), StringResolver.GetString(-322491736), StringResolver.GetString(-322491695), StringResolver.GetString(-322491712) };
    /// <summary>
    /// Six keys. The third key, -322491668, also opens a large share of later lists, such as
    /// s_keywordList040, 041 and 064.
    /// </summary>
    private static readonly string[] s_keywordList028 = { StringResolver.GetString(-322492397), StringResolver.GetString(-322527940), StringResolver.GetString(-322491668), StringResolver.GetString(-322491677), StringResolver.GetString(-322491883), StringResolver.GetString(-322491902) };
    /// <summary>
    /// Twelve keys starting with -322491849, which also opens s_keywordList084, 114, 118 and 124.
    /// Its third and fifth keys, -322491828 and -322491804, appear as an adjacent pair in many
    /// later lists.
    /// </summary>
    private static readonly string[] s_keywordList029 = { StringResolver.GetString(-322491849), StringResolver.GetString(-322491867), StringResolver.GetString(-322491828), StringResolver.GetString(-322491782), StringResolver.GetString(-322491804), StringResolver.GetString(-322490990), StringResolver.GetString(-322491003), StringResolver.GetString(-322490957), StringResolver.GetString(-322490913), StringResolver.GetString(-322490932), StringResolver.GetString(-322490893), StringResolver.GetString(-322491110) };
    /// <summary>
    /// Fourteen keys. s_keywordList150 repeats its last thirteen in the same order, but opens with
    /// -322638056 instead of -322492397 and adds -322637993 at the end.
    /// </summary>
    private static readonly string[] s_keywordList030 = { StringResolver.GetString(-322492397), StringResolver.GetString(-322491445), StringResolver.GetString(-322491124), StringResolver.GetString(-322491077), StringResolver.GetString(-322491102), StringResolver.GetString(-322491059), StringResolver.GetString(-322491019), StringResolver.GetString(-322491233), StringResolver.GetString(-322491254), StringResolver.GetString(-322491207), StringResolver.GetString(-322491170), StringResolver.GetString(-322491187), StringResolver.GetString(-322491139), StringResolver.GetString(-322491159) };
    /// <summary>
    /// Eight keys. The fourth key, -322491336, is also the second key of s_keywordList109, 110, 296
    /// and 297.
    /// </summary>
    private static readonly string[] s_keywordList031 = { StringResolver.GetString(-322492397), StringResolver.GetString(-322491368), StringResolver.GetString(-322491381), StringResolver.GetString(-322491336), StringResolver.GetString(-322491349), StringResolver.GetString(-322491304), StringResolver.GetString(-322491324), StringResolver.GetString(-322491280) };
    /// <summary>
    /// Six keys. -322491295 and -322490461 also appear together in s_keywordList178, and -322491295
    /// appears with -322490441 in s_keywordList353.
    /// </summary>
    private static readonly string[] s_keywordList032 = { StringResolver.GetString(-322492397), StringResolver.GetString(-322491295), StringResolver.GetString(-322490484), StringResolver.GetString(-322490441), StringResolver.GetString(-322490461), StringResolver.GetString(-322490417) };
    /// <summary>
    /// Ten keys. Five of them, -322492397, -322491445, -322491668, -322491719 and -322491771, also
    /// occur in s_keywordList022 to 030; the other five do not.
    /// </summary>
    private static readonly string[] s_keywordList033 = { StringResolver.GetString(-322492397), StringResolver.GetString(-322490378), StringResolver.GetString(-322491445), StringResolver.GetString(-322491668), StringResolver.GetString(-322491719), StringResolver.GetString(-322490394), StringResolver.GetString(-322491771), StringResolver.GetString(-322490601), StringResolver.GetString(-322490619), StringResolver.GetString(-322490592) };
    /// <summary>
    /// Twelve keys: all ten of s_keywordList026 in the same order, then -322490558 and -322490521.
    /// </summary>
    private static readonly string[] s_keywordList034 = { StringResolver.GetString(-322491585), StringResolver.GetString(-322491599), StringResolver.GetString(-322527940), StringResolver.GetString(-322491554), StringResolver.GetString(-322491572), StringResolver.GetString(-322491526), StringResolver.GetString(-322491541), StringResolver.GetString(-322491754), StringResolver.GetString(-322491771), StringResolver.GetString(-322491719), StringResolver.GetString(-322490558), StringResolver.GetString(-322490521) };
    /// <summary>
    /// Eight keys, none taken from s_keywordList022 to 034.
    /// </summary>
    private static readonly string[] s_keywordList035 = { StringResolver.GetString(-322490736), StringResolver.GetString(-322490691), StringResolver.GetString(-322490711), StringResolver.GetString(-322490669), StringResolver.GetString(-322490627), StringResolver.GetString(-322490648), StringResolver.GetString(-322490857), StringResolver.GetString(-322490880) };
    /// <summary>
    /// Ten keys, the same sequence as s_keywordList026. Editing one copy does not update the other.
    /// </summary>
    private static readonly string[] s_keywordList036 = { StringResolver.GetString(-322491585), StringResolver.GetString(-322491599), StringResolver.GetString(-322527940), StringResolver.GetString(-322491554), StringResolver.GetString(-322491572), StringResolver.GetString(-322491526), StringResolver.GetString(-322491541), StringResolver.GetString(-322491754), StringResolver.GetString(-322491771), StringResolver.GetString(-322491719) };
    /// <summary>
    /// Seven keys. The last key, -322494070, also occurs in s_keywordList172.
    /// </summary>
    private static readonly string[] s_keywordList037 = { StringResolver.GetString(-322492397), StringResolver.GetString(-322490838), StringResolver.GetString(-322490790), StringResolver.GetString(-322490810), StringResolver.GetString(-322490766), StringResolver.GetString(-322490784), StringResolver.GetString(-322494070) };
    /// <summary>
    /// Two keys. s_keywordList058 holds the same two in reverse order, followed by -322492397.
    /// </summary>
    private static readonly string[] s_keywordList038 = { StringResolver.GetString(-322494022), StringResolver.GetString(-322491849) };
    /// <summary>
    /// Two keys. The second key, -322493993, is also present in s_keywordList045 and 273.
    /// </summary>
    private static readonly string[] s_keywordList039 = { StringResolver.GetString(-322494042), StringResolver.GetString(-322493993) };
    /// <summary>
    /// Three keys. The last key, -322494013, also closes s_keywordList102 and is second in
    /// s_keywordList208.
    /// </summary>
    private static readonly string[] s_keywordList040 = { StringResolver.GetString(-322491668), StringResolver.GetString(-322528300), StringResolver.GetString(-322494013) };
    /// <summary>
    /// Six keys opening with -322491668. The fifth key, -322494146, recurs in many later lists
    /// shortly after -322491668.
    /// </summary>
    private static readonly string[] s_keywordList041 = { StringResolver.GetString(-322491668), StringResolver.GetString(-322493968), StringResolver.GetString(-322493981), StringResolver.GetString(-322494189), StringResolver.GetString(-322494146), StringResolver.GetString(-322491849) };
    /// <summary>
    /// Four keys. -322494163 and -322492397 recur, in the opposite order, as the closing pair of
    /// s_keywordList054, 135 and 141.
    /// </summary>
    private static readonly string[] s_keywordList042 = { StringResolver.GetString(-322494163), StringResolver.GetString(-322492397), StringResolver.GetString(-322491668), StringResolver.GetString(-322519161) };
    /// <summary>
    /// Ten keys. It opens with -322492336 and -322492415, the reverse of their relative order in
    /// s_keywordList022.
    /// </summary>
    private static readonly string[] s_keywordList043 = { StringResolver.GetString(-322492336), StringResolver.GetString(-322492415), StringResolver.GetString(-322494121), StringResolver.GetString(-322491771), StringResolver.GetString(-322494140), StringResolver.GetString(-322527940), StringResolver.GetString(-322494089), StringResolver.GetString(-322525042), StringResolver.GetString(-322494107), StringResolver.GetString(-322494314) };
    /// <summary>
    /// Two keys. The first, -322494336, also opens s_keywordList075, 077, 078 and 079.
    /// </summary>
    private static readonly string[] s_keywordList044 = { StringResolver.GetString(-322494336), StringResolver.GetString(-322494285) };
    /// <summary>
    /// Five keys. It shares -322491518 and -322492415 with s_keywordList024, -322493993 with
    /// s_keywordList039, and -322494022 with s_keywordList038.
    /// </summary>
    private static readonly string[] s_keywordList045 = { StringResolver.GetString(-322491518), StringResolver.GetString(-322492415), StringResolver.GetString(-322493993), StringResolver.GetString(-322494022), StringResolver.GetString(-322494304) };
    /// <summary>
    /// Three keys. The last key, -322494251, also opens s_keywordList361.
    /// </summary>
    private static readonly string[] s_keywordList046 = { StringResolver.GetString(-322492415), StringResolver.GetString(-322494336), StringResolver.GetString(-322494251) };
    /// <summary>
    /// Four keys. The first three match s_keywordList045's first, second and fourth keys.
    /// </summary>
    private static readonly string[] s_keywordList047 = { StringResolver.GetString(-322491518), StringResolver.GetString(-322492415), StringResolver.GetString(-322494022), StringResolver.GetString(-322494210) };
    /// <summary>
    /// Three keys: -322494227, which opens dozens of later lists, then -322494435 and -322494022.
    /// </summary>
    private static readonly string[] s_keywordList048 = { StringResolver.GetString(-322494227), StringResolver.GetString(-322494435), StringResolver.GetString(-322494022) };
    /// <summary>
    /// Seven keys opening with -322494452, which also opens s_keywordList050 and 051. Its fourth to
    /// sixth keys are the block -322490394, -322494463, -322491207, which recurs in many later
    /// lists.
    /// </summary>
    private static readonly string[] s_keywordList049 = { StringResolver.GetString(-322494452), StringResolver.GetString(-322492397), StringResolver.GetString(-322494107), StringResolver.GetString(-322490394), StringResolver.GetString(-322494463), StringResolver.GetString(-322491207), StringResolver.GetString(-322494416) };
    /// <summary>
    /// Nineteen keys. It shares the -322494452 opener and the -322490394, -322494463, -322491207
    /// block with s_keywordList049 and 051, and ends with -322493547, -322493561, -322493520 and
    /// -322493476.
    /// </summary>
    private static readonly string[] s_keywordList050 = { StringResolver.GetString(-322494452), StringResolver.GetString(-322491668), StringResolver.GetString(-322494429), StringResolver.GetString(-322490394), StringResolver.GetString(-322494463), StringResolver.GetString(-322491207), StringResolver.GetString(-322494383), StringResolver.GetString(-322526341), StringResolver.GetString(-322494342), StringResolver.GetString(-322523003), StringResolver.GetString(-322494362), StringResolver.GetString(-322491599), StringResolver.GetString(-322491526), StringResolver.GetString(-322494107), StringResolver.GetString(-322494416), StringResolver.GetString(-322493547), StringResolver.GetString(-322493561), StringResolver.GetString(-322493520), StringResolver.GetString(-322493476) };
    /// <summary>
    /// Seven keys. The last three are the same block as in s_keywordList049, in the same order.
    /// </summary>
    private static readonly string[] s_keywordList051 = { StringResolver.GetString(-322494452), StringResolver.GetString(-322493496), StringResolver.GetString(-322491526), StringResolver.GetString(-322494107), StringResolver.GetString(-322490394), StringResolver.GetString(-322494463), StringResolver.GetString(-322491207) };
    /// <summary>
    /// Twenty-six keys. The first twenty-five are the base sequence that also opens
    /// s_keywordList063, 090, 096, 227 and 360, and -322492397 is appended after them.
    /// </summary>
    private static readonly string[] s_keywordList052 = { StringResolver.GetString(-322494227), StringResolver.GetString(-322491668), StringResolver.GetString(-322493444), StringResolver.GetString(-322493460), StringResolver.GetString(-322493671), StringResolver.GetString(-322493692), StringResolver.GetString(-322526083), StringResolver.GetString(-322493643), StringResolver.GetString(-322493655), StringResolver.GetString(-322493614), StringResolver.GetString(-322493632), StringResolver.GetString(-322493587), StringResolver.GetString(-322493799), StringResolver.GetString(-322493817), StringResolver.GetString(-322493771), StringResolver.GetString(-322493791), StringResolver.GetString(-322493747), StringResolver.GetString(-322493711), StringResolver.GetString(-322493930), StringResolver.GetString(-322493890), StringResolver.GetString(-322493912), StringResolver.GetString(-322493872), StringResolver.GetString(-322493832), StringResolver.GetString(-322493851), StringResolver.GetString(-322493035), StringResolver.GetString(-322492397) };
    /// <summary>
    /// Ten keys. s_keywordList091 holds nine of them: it drops -322492397 and moves -322493055 from
    /// first to last.
    /// </summary>
    private static readonly string[] s_keywordList053 = { StringResolver.GetString(-322493055), StringResolver.GetString(-322493012), StringResolver.GetString(-322493444), StringResolver.GetString(-322492962), StringResolver.GetString(-322528240), StringResolver.GetString(-322527940), StringResolver.GetString(-322492982), StringResolver.GetString(-322492932), StringResolver.GetString(-322492950), StringResolver.GetString(-322492397) };
    /// <summary>
    /// Twelve keys ending with the -322492397, -322494163 pair. s_keywordList092 equals its first
    /// ten keys with the fifth and seventh replaced.
    /// </summary>
    private static readonly string[] s_keywordList054 = { StringResolver.GetString(-322494227), StringResolver.GetString(-322494435), StringResolver.GetString(-322493159), StringResolver.GetString(-322493184), StringResolver.GetString(-322493137), StringResolver.GetString(-322491771), StringResolver.GetString(-322493102), StringResolver.GetString(-322493061), StringResolver.GetString(-322493080), StringResolver.GetString(-322493289), StringResolver.GetString(-322492397), StringResolver.GetString(-322494163) };
    /// <summary>
    /// Seventeen keys. s_keywordList093 keeps the first ten and positions twelve to sixteen, uses a
    /// different eleventh key, drops the closing -322492397 and appends three keys.
    /// </summary>
    private static readonly string[] s_keywordList055 = { StringResolver.GetString(-322493055), StringResolver.GetString(-322493012), StringResolver.GetString(-322493444), StringResolver.GetString(-322493309), StringResolver.GetString(-322528240), StringResolver.GetString(-322493264), StringResolver.GetString(-322493220), StringResolver.GetString(-322493236), StringResolver.GetString(-322493188), StringResolver.GetString(-322493202), StringResolver.GetString(-322493410), StringResolver.GetString(-322493437), StringResolver.GetString(-322493403), StringResolver.GetString(-322493357), StringResolver.GetString(-322493375), StringResolver.GetString(-322492950), StringResolver.GetString(-322492397) };
    /// <summary>
    /// Nineteen keys. Its first eighteen also open s_keywordList229, so they also begin
    /// s_keywordList225, 318 and 387, which differ from this list only in what follows.
    /// </summary>
    private static readonly string[] s_keywordList056 = { StringResolver.GetString(-322494227), StringResolver.GetString(-322491668), StringResolver.GetString(-322494435), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322492514), StringResolver.GetString(-322492530), StringResolver.GetString(-322492486), StringResolver.GetString(-322492505), StringResolver.GetString(-322492464), StringResolver.GetString(-322492425), StringResolver.GetString(-322492443), StringResolver.GetString(-322492651), StringResolver.GetString(-322492669), StringResolver.GetString(-322492627), StringResolver.GetString(-322492585), StringResolver.GetString(-322492546), StringResolver.GetString(-322492561), StringResolver.GetString(-322492397) };
    /// <summary>
    /// Nine keys. s_keywordList256 has the same sequence except that it drops -322492397 and
    /// inserts -322648476 before -322492777.
    /// </summary>
    private static readonly string[] s_keywordList057 = { StringResolver.GetString(-322493055), StringResolver.GetString(-322494227), StringResolver.GetString(-322494435), StringResolver.GetString(-322493159), StringResolver.GetString(-322493012), StringResolver.GetString(-322529099), StringResolver.GetString(-322492777), StringResolver.GetString(-322492738), StringResolver.GetString(-322492397) };
    /// <summary>
    /// Three keys: s_keywordList038's two keys in reverse order, followed by -322492397.
    /// </summary>
    private static readonly string[] s_keywordList058 = { StringResolver.GetString(-322491849), StringResolver.GetString(-322494022), StringResolver.GetString(-322492397) };
    /// <summary>
    /// Forty-one keys. The first twenty-five are exactly s_keywordList351. Keys twenty-six to
    /// forty, from -322496055 to -322496507, also follow the twelve-key opener in s_keywordList368.
    /// -322492397 closes the list.
    /// </summary>
    private static readonly string[] s_keywordList059 = { StringResolver.GetString(-322491668), StringResolver.GetString(-322531264), StringResolver.GetString(-322492766), StringResolver.GetString(-322492714), StringResolver.GetString(-322492724), StringResolver.GetString(-322494107), StringResolver.GetString(-322492733), StringResolver.GetString(-322492691), StringResolver.GetString(-322492900), StringResolver.GetString(-322492915), StringResolver.GetString(-322492866), StringResolver.GetString(-322492880), StringResolver.GetString(-322492895), StringResolver.GetString(-322527940), StringResolver.GetString(-322492856), StringResolver.GetString(-322492805), StringResolver.GetString(-322492819), StringResolver.GetString(-322496100), StringResolver.GetString(-322528240), StringResolver.GetString(-322496114), StringResolver.GetString(-322496128), StringResolver.GetString(-322496078), StringResolver.GetString(-322496092), StringResolver.GetString(-322496042), StringResolver.GetString(-322524775), StringResolver.GetString(-322496055), StringResolver.GetString(-322496015), StringResolver.GetString(-322496240), StringResolver.GetString(-322496199), StringResolver.GetString(-322496223), StringResolver.GetString(-322493791), StringResolver.GetString(-322496181), StringResolver.GetString(-322493711), StringResolver.GetString(-322496148), StringResolver.GetString(-322496370), StringResolver.GetString(-322496340), StringResolver.GetString(-322496300), StringResolver.GetString(-322496269), StringResolver.GetString(-322496485), StringResolver.GetString(-322496507), StringResolver.GetString(-322492397) };
    /// <summary>
    /// Three keys. Like s_keywordList048 and 061, it includes -322494227, which opens many of the
    /// lists from here on.
    /// </summary>
    private static readonly string[] s_keywordList060 = { StringResolver.GetString(-322494227), StringResolver.GetString(-322496472), StringResolver.GetString(-322496434) };
    /// <summary>
    /// Two keys: -322494022 and -322494227, in the reverse of their relative order in
    /// s_keywordList048.
    /// </summary>
    private static readonly string[] s_keywordList061 = { StringResolver.GetString(-322494022), StringResolver.GetString(-322494227) };
    /// <summary>
    /// Three keys, all of which occur among the first four keys of s_keywordList064, where
    /// -322494146 comes before -322496399.
    /// </summary>
    private static readonly string[] s_keywordList062 = { StringResolver.GetString(-322491668), StringResolver.GetString(-322496399), StringResolver.GetString(-322494146) };
    /// <summary>
    /// Twenty-nine keys, the same sequence as s_keywordList360: the twenty-five-key base of
    /// s_keywordList052 followed by -322496415, -322495611, -322495582 and -322495548.
    /// </summary>
    private static readonly string[] s_keywordList063 = { StringResolver.GetString(-322494227), StringResolver.GetString(-322491668), StringResolver.GetString(-322493444), StringResolver.GetString(-322493460), StringResolver.GetString(-322493671), StringResolver.GetString(-322493692), StringResolver.GetString(-322526083), StringResolver.GetString(-322493643), StringResolver.GetString(-322493655), StringResolver.GetString(-322493614), StringResolver.GetString(-322493632), StringResolver.GetString(-322493587), StringResolver.GetString(-322493799), StringResolver.GetString(-322493817), StringResolver.GetString(-322493771), StringResolver.GetString(-322493791), StringResolver.GetString(-322493747), StringResolver.GetString(-322493711), StringResolver.GetString(-322493930), StringResolver.GetString(-322493890), StringResolver.GetString(-322493912), StringResolver.GetString(-322493872), StringResolver.GetString(-322493832), StringResolver.GetString(-322493851), StringResolver.GetString(-322493035), StringResolver.GetString(-322496415), StringResolver.GetString(-322495611), StringResolver.GetString(-322495582), StringResolver.GetString(-322495548) };
    /// <summary>
    /// Twelve keys forming the opener that s_keywordList068, 086, 130, 199, 206, 211, 232, 233,
    /// 260, 289, 314, 328, 365, 368 and 386 all share in this order. s_keywordList247 and 362 are
    /// exactly this sequence, as separate arrays.
    /// </summary>
    private static readonly string[] s_keywordList064 = { StringResolver.GetString(-322491668), StringResolver.GetString(-322494227), StringResolver.GetString(-322494146), StringResolver.GetString(-322496399), StringResolver.GetString(-322495517), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322495734), StringResolver.GetString(-322495690), StringResolver.GetString(-322495707) };
    /// <summary>
    /// Eight keys. The second and third, -322527940 and -322493330, also appear as an adjacent pair
    /// in many lists, for example as the sixth and seventh keys of s_keywordList064.
    /// </summary>
    private static readonly string[] s_keywordList065 = { StringResolver.GetString(-322495669), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322495632), StringResolver.GetString(-322492530), StringResolver.GetString(-322495841), StringResolver.GetString(-322495859), StringResolver.GetString(-322495814) };
    /// <summary>
    /// Twenty-one keys, identical in order to s_keywordList249 and 363. s_keywordList245 reuses its
    /// first ten with -322648344 inserted in second place.
    /// </summary>
    private static readonly string[] s_keywordList066 = { StringResolver.GetString(-322494227), StringResolver.GetString(-322491668), StringResolver.GetString(-322495829), StringResolver.GetString(-322493460), StringResolver.GetString(-322493671), StringResolver.GetString(-322493692), StringResolver.GetString(-322526083), StringResolver.GetString(-322493643), StringResolver.GetString(-322495786), StringResolver.GetString(-322495802), StringResolver.GetString(-322495758), StringResolver.GetString(-322493890), StringResolver.GetString(-322495974), StringResolver.GetString(-322493912), StringResolver.GetString(-322495994), StringResolver.GetString(-322493614), StringResolver.GetString(-322495948), StringResolver.GetString(-322495906), StringResolver.GetString(-322495931), StringResolver.GetString(-322495899), StringResolver.GetString(-322495100) };
    /// <summary>
    /// Ten keys. s_keywordList364 is its first nine; s_keywordList324 appends two keys;
    /// s_keywordList306 keeps only the first four and the ninth.
    /// </summary>
    private static readonly string[] s_keywordList067 = { StringResolver.GetString(-322494227), StringResolver.GetString(-322524600), StringResolver.GetString(-322496223), StringResolver.GetString(-322495014), StringResolver.GetString(-322494977), StringResolver.GetString(-322494999), StringResolver.GetString(-322495221), StringResolver.GetString(-322495177), StringResolver.GetString(-322495140), StringResolver.GetString(-322495106) };
    /// <summary>
    /// Eighteen keys, the same as s_keywordList365: the twelve-key opener of s_keywordList064
    /// followed by six keys. s_keywordList386 appends three more.
    /// </summary>
    private static readonly string[] s_keywordList068 = { StringResolver.GetString(-322491668), StringResolver.GetString(-322494227), StringResolver.GetString(-322494146), StringResolver.GetString(-322496399), StringResolver.GetString(-322495517), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322495734), StringResolver.GetString(-322495690), StringResolver.GetString(-322495707), StringResolver.GetString(-322493791), StringResolver.GetString(-322496181), StringResolver.GetString(-322495136), StringResolver.GetString(-322496370), StringResolver.GetString(-322495354), StringResolver.GetString(-322495314) };
    /// <summary>
    /// Ten keys. The third key, -322495279, also opens s_keywordList070, 072 and 073.
    /// </summary>
    private static readonly string[] s_keywordList069 = { StringResolver.GetString(-322491668), StringResolver.GetString(-322494146), StringResolver.GetString(-322495279), StringResolver.GetString(-322495233), StringResolver.GetString(-322495250), StringResolver.GetString(-322495461), StringResolver.GetString(-322495487), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322495442) };
    /// <summary>
    /// Four keys. The third key, -322495400, also opens s_keywordList113 and is second in
    /// s_keywordList135, 137 and 140.
    /// </summary>
    private static readonly string[] s_keywordList070 = { StringResolver.GetString(-322495279), StringResolver.GetString(-322491668), StringResolver.GetString(-322495400), StringResolver.GetString(-322495414) };
    /// <summary>
    /// Six keys. s_keywordList290 is this list without -322495177. The -322495177, -322495140 pair
    /// also appears near the end of s_keywordList067.
    /// </summary>
    private static readonly string[] s_keywordList071 = { StringResolver.GetString(-322494227), StringResolver.GetString(-322495279), StringResolver.GetString(-322495364), StringResolver.GetString(-322495383), StringResolver.GetString(-322495177), StringResolver.GetString(-322495140) };
    /// <summary>
    /// Two keys: -322495279 followed by -322494573.
    /// </summary>
    private static readonly string[] s_keywordList072 = { StringResolver.GetString(-322495279), StringResolver.GetString(-322494573) };
    /// <summary>
    /// Six keys. The first two match the second and third keys of s_keywordList071.
    /// </summary>
    private static readonly string[] s_keywordList073 = { StringResolver.GetString(-322495279), StringResolver.GetString(-322495364), StringResolver.GetString(-322494540), StringResolver.GetString(-322494500), StringResolver.GetString(-322494522), StringResolver.GetString(-322494472) };
    /// <summary>
    /// Sixteen keys. s_keywordList327 shares the opener -322491668, -322494146 and the last three
    /// keys -322494769, -322494725, -322494951.
    /// </summary>
    private static readonly string[] s_keywordList074 = { StringResolver.GetString(-322491668), StringResolver.GetString(-322494146), StringResolver.GetString(-322494694), StringResolver.GetString(-322494718), StringResolver.GetString(-322494684), StringResolver.GetString(-322494653), StringResolver.GetString(-322494608), StringResolver.GetString(-322494624), StringResolver.GetString(-322490913), StringResolver.GetString(-322494835), StringResolver.GetString(-322494845), StringResolver.GetString(-322494800), StringResolver.GetString(-322494815), StringResolver.GetString(-322494769), StringResolver.GetString(-322494725), StringResolver.GetString(-322494951) };
    /// <summary>
    /// Three keys. -322494924 also appears in s_keywordList126, directly after -322497568.
    /// </summary>
    private static readonly string[] s_keywordList075 = { StringResolver.GetString(-322494336), StringResolver.GetString(-322494924), StringResolver.GetString(-322494342) };
    /// <summary>
    /// Nine keys. The pair -322491771, -322498052 in positions eight and nine recurs together in
    /// many later lists, such as s_keywordList113 and 119.
    /// </summary>
    private static readonly string[] s_keywordList076 = { StringResolver.GetString(-322494884), StringResolver.GetString(-322494902), StringResolver.GetString(-322494853), StringResolver.GetString(-322494876), StringResolver.GetString(-322498154), StringResolver.GetString(-322498114), StringResolver.GetString(-322498083), StringResolver.GetString(-322491771), StringResolver.GetString(-322498052) };
    /// <summary>
    /// Seven keys. The second key, -322494884, also opens s_keywordList076.
    /// </summary>
    private static readonly string[] s_keywordList077 = { StringResolver.GetString(-322494336), StringResolver.GetString(-322494884), StringResolver.GetString(-322498067), StringResolver.GetString(-322498276), StringResolver.GetString(-322498285), StringResolver.GetString(-322498241), StringResolver.GetString(-322498222) };
    /// <summary>
    /// Eight keys. s_keywordList079 begins with exactly these eight and adds sixteen more.
    /// </summary>
    private static readonly string[] s_keywordList078 = { StringResolver.GetString(-322494336), StringResolver.GetString(-322491668), StringResolver.GetString(-322498192), StringResolver.GetString(-322498402), StringResolver.GetString(-322498426), StringResolver.GetString(-322498392), StringResolver.GetString(-322498353), StringResolver.GetString(-322498323) };
    /// <summary>
    /// Twenty-four keys: all of s_keywordList078, then sixteen further keys. Each is its own
    /// GetString call at type initialization.
    /// </summary>
    private static readonly string[] s_keywordList079 = { StringResolver.GetString(-322494336), StringResolver.GetString(-322491668), StringResolver.GetString(-322498192), StringResolver.GetString(-322498402), StringResolver.GetString(-322498426), StringResolver.GetString(-322498392), StringResolver.GetString(-322498353), StringResolver.GetString(-322498323), StringResolver.GetString(-322528240), StringResolver.GetString(-322498556), StringResolver.GetString(-322498511), StringResolver.GetString(-322498465), StringResolver.GetString(-322498483), StringResolver.GetString(-322498442), StringResolver.GetString(-322498459), StringResolver.GetString(-322497651), StringResolver.GetString(-322497573), StringResolver.GetString(-322497595), StringResolver.GetString(-322438046), StringResolver.GetString(-322539946), StringResolver.GetString(-322438929), StringResolver.GetString(-322439071), StringResolver.GetString(-322497552), StringResolver.GetString(-322497560) };
    /// <summary>
    /// Three keys. The opener, -322497568, also opens s_keywordList081.
    /// </summary>
    private static readonly string[] s_keywordList080 = { StringResolver.GetString(-322497568), StringResolver.GetString(-322497775), StringResolver.GetString(-322497736) };
    /// <summary>
    /// Twenty-two keys. The first key matches s_keywordList080's opener, and -322491828 and
    /// -322491804 appear together at positions sixteen and seventeen.
    /// </summary>
    private static readonly string[] s_keywordList081 = { StringResolver.GetString(-322497568), StringResolver.GetString(-322494336), StringResolver.GetString(-322497697), StringResolver.GetString(-322497723), StringResolver.GetString(-322497685), StringResolver.GetString(-322497893), StringResolver.GetString(-322497914), StringResolver.GetString(-322497874), StringResolver.GetString(-322497837), StringResolver.GetString(-322497793), StringResolver.GetString(-322497820), StringResolver.GetString(-322498034), StringResolver.GetString(-322498005), StringResolver.GetString(-322497983), StringResolver.GetString(-322497128), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322497108), StringResolver.GetString(-322497066), StringResolver.GetString(-322497030), StringResolver.GetString(-322497249), StringResolver.GetString(-322497270) };
    /// <summary>
    /// Four keys. -322527940 and -322493330 appear here as an adjacent pair after -322491668.
    /// </summary>
    private static readonly string[] s_keywordList082 = { StringResolver.GetString(-322491668), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322494022) };
    /// <summary>
    /// Seventeen keys. It shares -322494718, -322494684, -322494835, -322494845, -322494653,
    /// -322494815 and -322490913 with s_keywordList074, in a different order.
    /// </summary>
    private static readonly string[] s_keywordList083 = { StringResolver.GetString(-322491668), StringResolver.GetString(-322497230), StringResolver.GetString(-322494146), StringResolver.GetString(-322494718), StringResolver.GetString(-322494684), StringResolver.GetString(-322497185), StringResolver.GetString(-322497156), StringResolver.GetString(-322497174), StringResolver.GetString(-322494835), StringResolver.GetString(-322494845), StringResolver.GetString(-322497389), StringResolver.GetString(-322497403), StringResolver.GetString(-322497357), StringResolver.GetString(-322494653), StringResolver.GetString(-322494815), StringResolver.GetString(-322497376), StringResolver.GetString(-322490913) };
    /// <summary>
    /// Five keys opening with -322491849.
    /// </summary>
    private static readonly string[] s_keywordList084 = { StringResolver.GetString(-322491849), StringResolver.GetString(-322497341), StringResolver.GetString(-322497304), StringResolver.GetString(-322497517), StringResolver.GetString(-322497487) };
    /// <summary>
    /// Five keys opening with -322494227.
    /// </summary>
    private static readonly string[] s_keywordList085 = { StringResolver.GetString(-322494227), StringResolver.GetString(-322497454), StringResolver.GetString(-322497424), StringResolver.GetString(-322496612), StringResolver.GetString(-322496634) };
    /// <summary>
    /// Nineteen keys: the twelve-key opener of s_keywordList064, then seven keys. The last key,
    /// -322496537, also closes s_keywordList130, 211 and 233.
    /// </summary>
    private static readonly string[] s_keywordList086 = { StringResolver.GetString(-322491668), StringResolver.GetString(-322494227), StringResolver.GetString(-322494146), StringResolver.GetString(-322496399), StringResolver.GetString(-322495517), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322495734), StringResolver.GetString(-322495690), StringResolver.GetString(-322495707), StringResolver.GetString(-322492651), StringResolver.GetString(-322496594), StringResolver.GetString(-322496557), StringResolver.GetString(-322496516), StringResolver.GetString(-322524600), StringResolver.GetString(-322494999), StringResolver.GetString(-322496537) };
    /// <summary>
    /// Four keys. The second key, -322495899, also opens s_keywordList088.
    /// </summary>
    private static readonly string[] s_keywordList087 = { StringResolver.GetString(-322491668), StringResolver.GetString(-322495899), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804) };
    /// <summary>
    /// Four keys. -322496751 is also second in s_keywordList089, and -322495931 also follows
    /// -322495906 in s_keywordList066.
    /// </summary>
    private static readonly string[] s_keywordList088 = { StringResolver.GetString(-322495899), StringResolver.GetString(-322496751), StringResolver.GetString(-322496716), StringResolver.GetString(-322495931) };
    /// <summary>
    /// Eight keys. It keeps s_keywordList087's -322491668, -322491828 and -322491804 and places
    /// them around -322496751.
    /// </summary>
    private static readonly string[] s_keywordList089 = { StringResolver.GetString(-322491668), StringResolver.GetString(-322496751), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322496674), StringResolver.GetString(-322496704), StringResolver.GetString(-322496653), StringResolver.GetString(-322496880) };
    /// <summary>
    /// Forty keys: s_keywordList052's twenty-five-key base, then fifteen more. s_keywordList096 and
    /// 227 extend exactly this list, and s_keywordList239 holds all of it after a repeated
    /// three-key prefix.
    /// </summary>
    private static readonly string[] s_keywordList090 = { StringResolver.GetString(-322494227), StringResolver.GetString(-322491668), StringResolver.GetString(-322493444), StringResolver.GetString(-322493460), StringResolver.GetString(-322493671), StringResolver.GetString(-322493692), StringResolver.GetString(-322526083), StringResolver.GetString(-322493643), StringResolver.GetString(-322493655), StringResolver.GetString(-322493614), StringResolver.GetString(-322493632), StringResolver.GetString(-322493587), StringResolver.GetString(-322493799), StringResolver.GetString(-322493817), StringResolver.GetString(-322493771), StringResolver.GetString(-322493791), StringResolver.GetString(-322493747), StringResolver.GetString(-322493711), StringResolver.GetString(-322493930), StringResolver.GetString(-322493890), StringResolver.GetString(-322493912), StringResolver.GetString(-322493872), StringResolver.GetString(-322493832), StringResolver.GetString(-322493851), StringResolver.GetString(-322493035), StringResolver.GetString(-322496415), StringResolver.GetString(-322495611), StringResolver.GetString(-322495948), StringResolver.GetString(-322495906), StringResolver.GetString(-322495931), StringResolver.GetString(-322495899), StringResolver.GetString(-322495100), StringResolver.GetString(-322496896), StringResolver.GetString(-322496848), StringResolver.GetString(-322496864), StringResolver.GetString(-322496815), StringResolver.GetString(-322496773), StringResolver.GetString(-322495582), StringResolver.GetString(-322495548), StringResolver.GetString(-322497004) };
    /// <summary>
    /// Nine keys: the same keys as s_keywordList053 except -322492397, with -322493055 moved to the
    /// end.
    /// </summary>
    private static readonly string[] s_keywordList091 = { StringResolver.GetString(-322493012), StringResolver.GetString(-322493444), StringResolver.GetString(-322492962), StringResolver.GetString(-322528240), StringResolver.GetString(-322527940), StringResolver.GetString(-322492982), StringResolver.GetString(-322492932), StringResolver.GetString(-322492950), StringResolver.GetString(-322493055) };
    /// <summary>
    /// Ten keys: s_keywordList054's first ten, with the fifth and seventh keys replaced.
    /// </summary>
    private static readonly string[] s_keywordList092 = { StringResolver.GetString(-322494227), StringResolver.GetString(-322494435), StringResolver.GetString(-322493159), StringResolver.GetString(-322493184), StringResolver.GetString(-322496975), StringResolver.GetString(-322491771), StringResolver.GetString(-322496937), StringResolver.GetString(-322493061), StringResolver.GetString(-322493080), StringResolver.GetString(-322493289) };
    /// <summary>
    /// Nineteen keys. It shares sixteen positions with s_keywordList055, uses a different eleventh
    /// key, and appends three keys instead of -322492397.
    /// </summary>
    private static readonly string[] s_keywordList093 = { StringResolver.GetString(-322493055), StringResolver.GetString(-322493012), StringResolver.GetString(-322493444), StringResolver.GetString(-322493309), StringResolver.GetString(-322528240), StringResolver.GetString(-322493264), StringResolver.GetString(-322493220), StringResolver.GetString(-322493236), StringResolver.GetString(-322493188), StringResolver.GetString(-322493202), StringResolver.GetString(-322496897), StringResolver.GetString(-322493437), StringResolver.GetString(-322493403), StringResolver.GetString(-322493357), StringResolver.GetString(-322493375), StringResolver.GetString(-322492950), StringResolver.GetString(-322496925), StringResolver.GetString(-322500210), StringResolver.GetString(-322500166) };
    /// <summary>
    /// Three keys. s_keywordList095 has the same first two keys and differs only in the third:
    /// -322493912 instead of -322493671.
    /// </summary>
    private static readonly string[] s_keywordList094 = { StringResolver.GetString(-322494227), StringResolver.GetString(-322493444), StringResolver.GetString(-322493671) };
    /// <summary>
    /// Three keys. It pairs with s_keywordList094 the same way s_keywordList251 pairs with 250:
    /// equal first two keys, different third.
    /// </summary>
    private static readonly string[] s_keywordList095 = { StringResolver.GetString(-322494227), StringResolver.GetString(-322493444), StringResolver.GetString(-322493912) };
    /// <summary>
    /// Forty-three keys: all forty of s_keywordList090 in order, then -322524600, -322494999 and
    /// -322500186.
    /// </summary>
    private static readonly string[] s_keywordList096 = { StringResolver.GetString(-322494227), StringResolver.GetString(-322491668), StringResolver.GetString(-322493444), StringResolver.GetString(-322493460), StringResolver.GetString(-322493671), StringResolver.GetString(-322493692), StringResolver.GetString(-322526083), StringResolver.GetString(-322493643), StringResolver.GetString(-322493655), StringResolver.GetString(-322493614), StringResolver.GetString(-322493632), StringResolver.GetString(-322493587), StringResolver.GetString(-322493799), StringResolver.GetString(-322493817), StringResolver.GetString(-322493771), StringResolver.GetString(-322493791), StringResolver.GetString(-322493747), StringResolver.GetString(-322493711), StringResolver.GetString(-322493930), StringResolver.GetString(-322493890), StringResolver.GetString(-322493912), StringResolver.GetString(-322493872), StringResolver.GetString(-322493832), StringResolver.GetString(-322493851), StringResolver.GetString(-322493035), StringResolver.GetString(-322496415), StringResolver.GetString(-322495611), StringResolver.GetString(-322495948), StringResolver.GetString(-322495906), StringResolver.GetString(-322495931), StringResolver.GetString(-322495899), StringResolver.GetString(-322495100), StringResolver.GetString(-322496896), StringResolver.GetString(-322496848), StringResolver.GetString(-322496864), StringResolver.GetString(-322496815), StringResolver.GetString(-322496773), StringResolver.GetString(-322495582), StringResolver.GetString(-322495548), StringResolver.GetString(-322497004), StringResolver.GetString(-322524600), StringResolver.GetString(-322494999), StringResolver.GetString(-322500186) };
    /// <summary>
    /// Nine keys. s_keywordList127 shares its first three: -322500139, -322491668 and -322506442.
    /// </summary>
    private static readonly string[] s_keywordList097 = { StringResolver.GetString(-322500139), StringResolver.GetString(-322491668), StringResolver.GetString(-322506442), StringResolver.GetString(-322500100), StringResolver.GetString(-322500114), StringResolver.GetString(-322500128), StringResolver.GetString(-322494089), StringResolver.GetString(-322500337), StringResolver.GetString(-322500292) };
    /// <summary>
    /// Twenty-eight keys. All three keys of s_keywordList099 appear here, in positions five, six
    /// and twenty-seven.
    /// </summary>
    private static readonly string[] s_keywordList098 = { StringResolver.GetString(-322500310), StringResolver.GetString(-322500272), StringResolver.GetString(-322500230), StringResolver.GetString(-322500247), StringResolver.GetString(-322500465), StringResolver.GetString(-322500429), StringResolver.GetString(-322500448), StringResolver.GetString(-322491771), StringResolver.GetString(-322498052), StringResolver.GetString(-322500397), StringResolver.GetString(-322500415), StringResolver.GetString(-322494146), StringResolver.GetString(-322500377), StringResolver.GetString(-322500594), StringResolver.GetString(-322500568), StringResolver.GetString(-322500539), StringResolver.GetString(-322500502), StringResolver.GetString(-322499687), StringResolver.GetString(-322499707), StringResolver.GetString(-322499667), StringResolver.GetString(-322499629), StringResolver.GetString(-322499590), StringResolver.GetString(-322499810), StringResolver.GetString(-322499832), StringResolver.GetString(-322499802), StringResolver.GetString(-322499769), StringResolver.GetString(-322499736), StringResolver.GetString(-322491719) };
    /// <summary>
    /// Three keys, a subset of s_keywordList098 in the same relative order.
    /// </summary>
    private static readonly string[] s_keywordList099 = { StringResolver.GetString(-322500465), StringResolver.GetString(-322500429), StringResolver.GetString(-322499736) };
    /// <summary>
    /// Six keys. The third key, -322500247, also occurs in s_keywordList098, 310, 311 and 312.
    /// </summary>
    private static readonly string[] s_keywordList100 = { StringResolver.GetString(-322499944), StringResolver.GetString(-322491668), StringResolver.GetString(-322500247), StringResolver.GetString(-322499962), StringResolver.GetString(-322499919), StringResolver.GetString(-322491719) };
    /// <summary>
    /// Seven keys, identical to s_keywordList108. s_keywordList128 holds the same keys with the
    /// first two swapped and -322494146 inserted third.
    /// </summary>
    private static readonly string[] s_keywordList101 = { StringResolver.GetString(-322499881), StringResolver.GetString(-322491668), StringResolver.GetString(-322499901), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322499863), StringResolver.GetString(-322500073) };
    /// <summary>
    /// Six keys. The last key, -322494013, also ends s_keywordList040.
    /// </summary>
    private static readonly string[] s_keywordList102 = { StringResolver.GetString(-322500089), StringResolver.GetString(-322491668), StringResolver.GetString(-322500043), StringResolver.GetString(-322528240), StringResolver.GetString(-322500056), StringResolver.GetString(-322494013) };
    /// <summary>
    /// Seven keys. Its last four also close s_keywordList234, and its first two are
    /// s_keywordList284's two keys in reverse order.
    /// </summary>
    private static readonly string[] s_keywordList103 = { StringResolver.GetString(-322527719), StringResolver.GetString(-322500005), StringResolver.GetString(-322500024), StringResolver.GetString(-322494653), StringResolver.GetString(-322499973), StringResolver.GetString(-322499992), StringResolver.GetString(-322499182) };
    /// <summary>
    /// Ten keys. Its last four, -322499309 to -322499246, also close s_keywordList292, where its
    /// second and third keys follow -322654222.
    /// </summary>
    private static readonly string[] s_keywordList104 = { StringResolver.GetString(-322499137), StringResolver.GetString(-322499105), StringResolver.GetString(-322499127), StringResolver.GetString(-322499087), StringResolver.GetString(-322499099), StringResolver.GetString(-322500024), StringResolver.GetString(-322499309), StringResolver.GetString(-322499326), StringResolver.GetString(-322499287), StringResolver.GetString(-322499246) };
    /// <summary>
    /// Six keys. -322499208 and -322499223 also appear in s_keywordList291 and 301.
    /// </summary>
    private static readonly string[] s_keywordList105 = { StringResolver.GetString(-322499259), StringResolver.GetString(-322499137), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322499208), StringResolver.GetString(-322499223) };
    /// <summary>
    /// Four keys. They also fill positions two to five of s_keywordList107 and open
    /// s_keywordList123.
    /// </summary>
    private static readonly string[] s_keywordList106 = { StringResolver.GetString(-322499440), StringResolver.GetString(-322499396), StringResolver.GetString(-322499419), StringResolver.GetString(-322499376) };
    /// <summary>
    /// Seven keys: -322491668, the four keys of s_keywordList106, then -322499336 and -322499347.
    /// </summary>
    private static readonly string[] s_keywordList107 = { StringResolver.GetString(-322491668), StringResolver.GetString(-322499440), StringResolver.GetString(-322499396), StringResolver.GetString(-322499419), StringResolver.GetString(-322499376), StringResolver.GetString(-322499336), StringResolver.GetString(-322499347) };
    /// <summary>
    /// Seven keys, identical to s_keywordList101. The two are independent arrays.
    /// </summary>
    private static readonly string[] s_keywordList108 = { StringResolver.GetString(-322499881), StringResolver.GetString(-322491668), StringResolver.GetString(-322499901), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322499863), StringResolver.GetString(-322500073) };
    /// <summary>
    /// Five keys, identical to s_keywordList296. s_keywordList110 and 297 start with the same five.
    /// </summary>
    private static readonly string[] s_keywordList109 = { StringResolver.GetString(-322499557), StringResolver.GetString(-322491336), StringResolver.GetString(-322491668), StringResolver.GetString(-322526034), StringResolver.GetString(-322526367) };
    /// <summary>
    /// Nine keys: s_keywordList109's five, then -322499582, -322499534, -322499490 and -322499499.
    /// s_keywordList297 stops after the first seven.
    /// </summary>
    private static readonly string[] s_keywordList110 = { StringResolver.GetString(-322499557), StringResolver.GetString(-322491336), StringResolver.GetString(-322491668), StringResolver.GetString(-322526034), StringResolver.GetString(-322526367), StringResolver.GetString(-322499582), StringResolver.GetString(-322499534), StringResolver.GetString(-322499490), StringResolver.GetString(-322499499) };
    /// <summary>
    /// Four keys, identical to s_keywordList298.
    /// </summary>
    private static readonly string[] s_keywordList111 = { StringResolver.GetString(-322499557), StringResolver.GetString(-322494227), StringResolver.GetString(-322491668), StringResolver.GetString(-322506442) };
    /// <summary>
    /// Seven keys. s_keywordList300 is its first five. It differs from s_keywordList109 only in the
    /// second key and in its two-key tail.
    /// </summary>
    private static readonly string[] s_keywordList112 = { StringResolver.GetString(-322499557), StringResolver.GetString(-322500073), StringResolver.GetString(-322491668), StringResolver.GetString(-322526034), StringResolver.GetString(-322526367), StringResolver.GetString(-322499490), StringResolver.GetString(-322498662) };
    /// <summary>
    /// Twenty-nine keys. s_keywordList240 contains all of them in order, between -322491849 at the
    /// front and -322499881 at the back.
    /// </summary>
    private static readonly string[] s_keywordList113 = { StringResolver.GetString(-322495400), StringResolver.GetString(-322498656), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322492530), StringResolver.GetString(-322491668), StringResolver.GetString(-322494022), StringResolver.GetString(-322491771), StringResolver.GetString(-322498052), StringResolver.GetString(-322498608), StringResolver.GetString(-322498617), StringResolver.GetString(-322498570), StringResolver.GetString(-322498581), StringResolver.GetString(-322498800), StringResolver.GetString(-322493851), StringResolver.GetString(-322498753), StringResolver.GetString(-322498777), StringResolver.GetString(-322498738), StringResolver.GetString(-322498689), StringResolver.GetString(-322498706), StringResolver.GetString(-322498918), StringResolver.GetString(-322498937), StringResolver.GetString(-322498901), StringResolver.GetString(-322498868), StringResolver.GetString(-322498831), StringResolver.GetString(-322499046), StringResolver.GetString(-322499071), StringResolver.GetString(-322499029), StringResolver.GetString(-322498993) };
    /// <summary>
    /// Four keys. The second key, -322498948, is also third in s_keywordList208.
    /// </summary>
    private static readonly string[] s_keywordList114 = { StringResolver.GetString(-322491849), StringResolver.GetString(-322498948), StringResolver.GetString(-322498967), StringResolver.GetString(-322502259) };
    /// <summary>
    /// Four keys. The first key, -322502230, is also second in s_keywordList117.
    /// </summary>
    private static readonly string[] s_keywordList115 = { StringResolver.GetString(-322502230), StringResolver.GetString(-322502179), StringResolver.GetString(-322502146), StringResolver.GetString(-322502161) };
    /// <summary>
    /// Three keys. The first key, -322521988, also appears in s_keywordList212, 213 and 343.
    /// </summary>
    private static readonly string[] s_keywordList116 = { StringResolver.GetString(-322521988), StringResolver.GetString(-322502379), StringResolver.GetString(-322502344) };
    /// <summary>
    /// Six keys. -322502282 also appears in s_keywordList193, and the opener -322502359 appears in
    /// s_keywordList172, 235 and 236.
    /// </summary>
    private static readonly string[] s_keywordList117 = { StringResolver.GetString(-322502359), StringResolver.GetString(-322502230), StringResolver.GetString(-322502318), StringResolver.GetString(-322502282), StringResolver.GetString(-322502300), StringResolver.GetString(-322502511) };
    /// <summary>
    /// Twenty-one keys: -322491849 followed by twenty further keys.
    /// </summary>
    private static readonly string[] s_keywordList118 = { StringResolver.GetString(-322491849), StringResolver.GetString(-322502468), StringResolver.GetString(-322502487), StringResolver.GetString(-322502445), StringResolver.GetString(-322502410), StringResolver.GetString(-322502429), StringResolver.GetString(-322502647), StringResolver.GetString(-322502613), StringResolver.GetString(-322502580), StringResolver.GetString(-322502550), StringResolver.GetString(-322501750), StringResolver.GetString(-322501713), StringResolver.GetString(-322501684), StringResolver.GetString(-322501647), StringResolver.GetString(-322501869), StringResolver.GetString(-322501842), StringResolver.GetString(-322501805), StringResolver.GetString(-322501778), StringResolver.GetString(-322501995), StringResolver.GetString(-322501963), StringResolver.GetString(-322501932) };
    /// <summary>
    /// Eighteen keys. Its first ten also open s_keywordList194 (which is exactly those ten), 226,
    /// 309, 317 and 370. Its last five also close s_keywordList309.
    /// </summary>
    private static readonly string[] s_keywordList119 = { StringResolver.GetString(-322491668), StringResolver.GetString(-322501900), StringResolver.GetString(-322494146), StringResolver.GetString(-322501918), StringResolver.GetString(-322502123), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322491771), StringResolver.GetString(-322498052), StringResolver.GetString(-322502143), StringResolver.GetString(-322528805), StringResolver.GetString(-322502103), StringResolver.GetString(-322502055), StringResolver.GetString(-322502019), StringResolver.GetString(-322502041), StringResolver.GetString(-322497230), StringResolver.GetString(-322501238), StringResolver.GetString(-322501199) };
    /// <summary>
    /// Ten keys, identical to s_keywordList302. Its first three keys also open s_keywordList103 and
    /// 288, and its first two also open s_keywordList321.
    /// </summary>
    private static readonly string[] s_keywordList120 = { StringResolver.GetString(-322527719), StringResolver.GetString(-322500005), StringResolver.GetString(-322500024), StringResolver.GetString(-322499309), StringResolver.GetString(-322501167), StringResolver.GetString(-322501132), StringResolver.GetString(-322527940), StringResolver.GetString(-322501349), StringResolver.GetString(-322491771), StringResolver.GetString(-322498052) };
    /// <summary>
    /// Fifteen keys. -322501502 and -322501466, near the end, also appear together in
    /// s_keywordList126, in the opposite order.
    /// </summary>
    private static readonly string[] s_keywordList121 = { StringResolver.GetString(-322491668), StringResolver.GetString(-322494146), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322501371), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322501333), StringResolver.GetString(-322494835), StringResolver.GetString(-322501295), StringResolver.GetString(-322501251), StringResolver.GetString(-322501277), StringResolver.GetString(-322501502), StringResolver.GetString(-322501466), StringResolver.GetString(-322501430) };
    /// <summary>
    /// Two keys: -322501408 and -322501628.
    /// </summary>
    private static readonly string[] s_keywordList122 = { StringResolver.GetString(-322501408), StringResolver.GetString(-322501628) };
    /// <summary>
    /// Twenty-two keys: the four keys of s_keywordList106 first, then eighteen more.
    /// </summary>
    private static readonly string[] s_keywordList123 = { StringResolver.GetString(-322499440), StringResolver.GetString(-322499396), StringResolver.GetString(-322499419), StringResolver.GetString(-322499376), StringResolver.GetString(-322501593), StringResolver.GetString(-322501551), StringResolver.GetString(-322501517), StringResolver.GetString(-322500716), StringResolver.GetString(-322500682), StringResolver.GetString(-322500644), StringResolver.GetString(-322500611), StringResolver.GetString(-322500637), StringResolver.GetString(-322500856), StringResolver.GetString(-322500822), StringResolver.GetString(-322500793), StringResolver.GetString(-322500970), StringResolver.GetString(-322500953), StringResolver.GetString(-322500870), StringResolver.GetString(-322501092), StringResolver.GetString(-322501061), StringResolver.GetString(-322501027), StringResolver.GetString(-322501000) };
    /// <summary>
    /// Seven keys. The second key, -322635389, also closes s_keywordList241.
    /// </summary>
    private static readonly string[] s_keywordList124 = { StringResolver.GetString(-322491849), StringResolver.GetString(-322635369), StringResolver.GetString(-322635389), StringResolver.GetString(-322635343), StringResolver.GetString(-322635305), StringResolver.GetString(-322635268), StringResolver.GetString(-322635489) };
    /// <summary>
    /// Two keys, identical to s_keywordList304.
    /// </summary>
    private static readonly string[] s_keywordList125 = { StringResolver.GetString(-322635512), StringResolver.GetString(-322635472) };
    /// <summary>
    /// Eighty-seven keys, so this single initializer makes eighty-seven GetString calls when the
    /// type initializes. Entries sixty-two and sixty-three are s_keywordList121's -322501502,
    /// -322501466 pair in reverse order.
    /// </summary>
    private static readonly string[] s_keywordList126 = { StringResolver.GetString(-322491668), StringResolver.GetString(-322491849), StringResolver.GetString(-322635434), StringResolver.GetString(-322497685), StringResolver.GetString(-322491828), StringResolver.GetString(-322635393), StringResolver.GetString(-322493655), StringResolver.GetString(-322635419), StringResolver.GetString(-322635629), StringResolver.GetString(-322498800), StringResolver.GetString(-322635590), StringResolver.GetString(-322635611), StringResolver.GetString(-322491771), StringResolver.GetString(-322498052), StringResolver.GetString(-322635571), StringResolver.GetString(-322635527), StringResolver.GetString(-322635745), StringResolver.GetString(-322635719), StringResolver.GetString(-322635688), StringResolver.GetString(-322635660), StringResolver.GetString(-322634864), StringResolver.GetString(-322634819), StringResolver.GetString(-322634845), StringResolver.GetString(-322634808), StringResolver.GetString(-322634774), StringResolver.GetString(-322634996), StringResolver.GetString(-322634974), StringResolver.GetString(-322634940), StringResolver.GetString(-322634912), StringResolver.GetString(-322635134), StringResolver.GetString(-322635091), StringResolver.GetString(-322635054), StringResolver.GetString(-322635016), StringResolver.GetString(-322635037), StringResolver.GetString(-322635201), StringResolver.GetString(-322635170), StringResolver.GetString(-322635200), StringResolver.GetString(-322635165), StringResolver.GetString(-322634306), StringResolver.GetString(-322634336), StringResolver.GetString(-322634298), StringResolver.GetString(-322634258), StringResolver.GetString(-322634474), StringResolver.GetString(-322634441), StringResolver.GetString(-322634417), StringResolver.GetString(-322495690), StringResolver.GetString(-322634377), StringResolver.GetString(-322493711), StringResolver.GetString(-322634397), StringResolver.GetString(-322634612), StringResolver.GetString(-322634574), StringResolver.GetString(-322634536), StringResolver.GetString(-322634560), StringResolver.GetString(-322634515), StringResolver.GetString(-322634733), StringResolver.GetString(-322634700), StringResolver.GetString(-322634719), StringResolver.GetString(-322634676), StringResolver.GetString(-322497568), StringResolver.GetString(-322494924), StringResolver.GetString(-322634646), StringResolver.GetString(-322501466), StringResolver.GetString(-322501502), StringResolver.GetString(-322633835), StringResolver.GetString(-322633810), StringResolver.GetString(-322633781), StringResolver.GetString(-322633745), StringResolver.GetString(-322633971), StringResolver.GetString(-322633935), StringResolver.GetString(-322633889), StringResolver.GetString(-322633914), StringResolver.GetString(-322633888), StringResolver.GetString(-322634103), StringResolver.GetString(-322634069), StringResolver.GetString(-322633992), StringResolver.GetString(-322634209), StringResolver.GetString(-322634184), StringResolver.GetString(-322634154), StringResolver.GetString(-322634134), StringResolver.GetString(-322637425), StringResolver.GetString(-322637395), StringResolver.GetString(-322637362), StringResolver.GetString(-322637327), StringResolver.GetString(-322637561), StringResolver.GetString(-322637535), StringResolver.GetString(-322637442), StringResolver.GetString(-322637668) };
    /// <summary>
    /// Five keys. The first three are the same as in s_keywordList097.
    /// </summary>
    private static readonly string[] s_keywordList127 = { StringResolver.GetString(-322500139), StringResolver.GetString(-322491668), StringResolver.GetString(-322506442), StringResolver.GetString(-322637685), StringResolver.GetString(-322637647) };
    /// <summary>
    /// Eight keys: the keys of s_keywordList101 with the first two reordered and -322494146 added
    /// third.
    /// </summary>
    private static readonly string[] s_keywordList128 = { StringResolver.GetString(-322491668), StringResolver.GetString(-322499881), StringResolver.GetString(-322494146), StringResolver.GetString(-322499901), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322499863), StringResolver.GetString(-322500073) };
    /// <summary>
    /// Six keys. s_keywordList207 appends four keys to exactly this list, and s_keywordList255
    /// appends -322648523.
    /// </summary>
    private static readonly string[] s_keywordList129 = { StringResolver.GetString(-322491668), StringResolver.GetString(-322492530), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322637608), StringResolver.GetString(-322499736) };
    /// <summary>
    /// Fifteen keys: the twelve-key opener of s_keywordList064, then -322496516, -322524600 and
    /// -322496537.
    /// </summary>
    private static readonly string[] s_keywordList130 = { StringResolver.GetString(-322491668), StringResolver.GetString(-322494227), StringResolver.GetString(-322494146), StringResolver.GetString(-322496399), StringResolver.GetString(-322495517), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322495734), StringResolver.GetString(-322495690), StringResolver.GetString(-322495707), StringResolver.GetString(-322496516), StringResolver.GetString(-322524600), StringResolver.GetString(-322496537) };
    /// <summary>
    /// Three keys. The last key, -322492530, also appears in s_keywordList056 and 129.
    /// </summary>
    private static readonly string[] s_keywordList131 = { StringResolver.GetString(-322637623), StringResolver.GetString(-322637585), StringResolver.GetString(-322492530) };
    /// <summary>
    /// Two keys, the same pair that follows -322500139 in s_keywordList097 and 127.
    /// </summary>
    private static readonly string[] s_keywordList132 = { StringResolver.GetString(-322491668), StringResolver.GetString(-322506442) };
    /// <summary>
    /// Eight keys. The first key, -322637800, also appears in s_keywordList169 and 172.
    /// </summary>
    private static readonly string[] s_keywordList133 = { StringResolver.GetString(-322637800), StringResolver.GetString(-322637817), StringResolver.GetString(-322637778), StringResolver.GetString(-322491771), StringResolver.GetString(-322637738), StringResolver.GetString(-322527940), StringResolver.GetString(-322637756), StringResolver.GetString(-322637711) };
    /// <summary>
    /// Four keys. The last key, -322502123, is also the fifth key of s_keywordList119.
    /// </summary>
    private static readonly string[] s_keywordList134 = { StringResolver.GetString(-322491668), StringResolver.GetString(-322494089), StringResolver.GetString(-322636906), StringResolver.GetString(-322502123) };
    /// <summary>
    /// Thirteen keys ending with the -322492397, -322494163 pair, which also closes
    /// s_keywordList054 and 141.
    /// </summary>
    private static readonly string[] s_keywordList135 = { StringResolver.GetString(-322491849), StringResolver.GetString(-322495400), StringResolver.GetString(-322636919), StringResolver.GetString(-322636876), StringResolver.GetString(-322636833), StringResolver.GetString(-322636803), StringResolver.GetString(-322637031), StringResolver.GetString(-322637007), StringResolver.GetString(-322636981), StringResolver.GetString(-322636959), StringResolver.GetString(-322637181), StringResolver.GetString(-322492397), StringResolver.GetString(-322494163) };
    /// <summary>
    /// Four keys starting with -322494227.
    /// </summary>
    private static readonly string[] s_keywordList136 = { StringResolver.GetString(-322494227), StringResolver.GetString(-322637152), StringResolver.GetString(-322637120), StringResolver.GetString(-322637087) };
    /// <summary>
    /// Eleven keys. It shares the opening pair -322491849, -322495400 with s_keywordList135 and
    /// 140.
    /// </summary>
    private static readonly string[] s_keywordList137 = { StringResolver.GetString(-322491849), StringResolver.GetString(-322495400), StringResolver.GetString(-322637249), StringResolver.GetString(-322637274), StringResolver.GetString(-322637228), StringResolver.GetString(-322637190), StringResolver.GetString(-322637205), StringResolver.GetString(-322636392), StringResolver.GetString(-322636407), StringResolver.GetString(-322636363), StringResolver.GetString(-322636322) };
    /// <summary>
    /// Five keys opening with -322491849.
    /// </summary>
    private static readonly string[] s_keywordList138 = { StringResolver.GetString(-322491849), StringResolver.GetString(-322636351), StringResolver.GetString(-322636317), StringResolver.GetString(-322636539), StringResolver.GetString(-322636507) };
    /// <summary>
    /// Nineteen keys. The second key, -322634864, is also the twenty-first key of s_keywordList126.
    /// </summary>
    private static readonly string[] s_keywordList139 = { StringResolver.GetString(-322491849), StringResolver.GetString(-322634864), StringResolver.GetString(-322636424), StringResolver.GetString(-322636442), StringResolver.GetString(-322636652), StringResolver.GetString(-322636622), StringResolver.GetString(-322636584), StringResolver.GetString(-322636606), StringResolver.GetString(-322636566), StringResolver.GetString(-322636779), StringResolver.GetString(-322636742), StringResolver.GetString(-322636711), StringResolver.GetString(-322636733), StringResolver.GetString(-322636692), StringResolver.GetString(-322635893), StringResolver.GetString(-322635856), StringResolver.GetString(-322635825), StringResolver.GetString(-322635786), StringResolver.GetString(-322636003) };
    /// <summary>
    /// Fifty-two keys. It opens with -322491849 and -322495400, like s_keywordList135 and 137, and
    /// holds -322494227, -322494435 and -322493055 in positions thirteen to fifteen.
    /// </summary>
    private static readonly string[] s_keywordList140 = { StringResolver.GetString(-322491849), StringResolver.GetString(-322495400), StringResolver.GetString(-322636030), StringResolver.GetString(-322635980), StringResolver.GetString(-322635942), StringResolver.GetString(-322635958), StringResolver.GetString(-322635913), StringResolver.GetString(-322636131), StringResolver.GetString(-322636100), StringResolver.GetString(-322636119), StringResolver.GetString(-322636081), StringResolver.GetString(-322636034), StringResolver.GetString(-322494227), StringResolver.GetString(-322494435), StringResolver.GetString(-322493055), StringResolver.GetString(-322636049), StringResolver.GetString(-322634719), StringResolver.GetString(-322636261), StringResolver.GetString(-322636282), StringResolver.GetString(-322636231), StringResolver.GetString(-322636247), StringResolver.GetString(-322636204), StringResolver.GetString(-322636164), StringResolver.GetString(-322636190), StringResolver.GetString(-322639472), StringResolver.GetString(-322639429), StringResolver.GetString(-322639453), StringResolver.GetString(-322639408), StringResolver.GetString(-322639366), StringResolver.GetString(-322639384), StringResolver.GetString(-322639591), StringResolver.GetString(-322639613), StringResolver.GetString(-322639570), StringResolver.GetString(-322639524), StringResolver.GetString(-322639545), StringResolver.GetString(-322639506), StringResolver.GetString(-322639716), StringResolver.GetString(-322639737), StringResolver.GetString(-322639696), StringResolver.GetString(-322639712), StringResolver.GetString(-322639667), StringResolver.GetString(-322639627), StringResolver.GetString(-322639843), StringResolver.GetString(-322639867), StringResolver.GetString(-322639827), StringResolver.GetString(-322639784), StringResolver.GetString(-322639799), StringResolver.GetString(-322639757), StringResolver.GetString(-322639776), StringResolver.GetString(-322638965), StringResolver.GetString(-322638924), StringResolver.GetString(-322638892) };
    /// <summary>
    /// Sixteen keys. It opens with the same four keys as s_keywordList057 and 231 and ends with the
    /// -322492397, -322494163 pair.
    /// </summary>
    private static readonly string[] s_keywordList141 = { StringResolver.GetString(-322493055), StringResolver.GetString(-322494227), StringResolver.GetString(-322494435), StringResolver.GetString(-322493159), StringResolver.GetString(-322638906), StringResolver.GetString(-322638869), StringResolver.GetString(-322639092), StringResolver.GetString(-322639059), StringResolver.GetString(-322639021), StringResolver.GetString(-322638987), StringResolver.GetString(-322639216), StringResolver.GetString(-322639189), StringResolver.GetString(-322639147), StringResolver.GetString(-322493220), StringResolver.GetString(-322492397), StringResolver.GetString(-322494163) };
    /// <summary>
    /// Eight keys. Its third to sixth keys also sit fifth to eighth in s_keywordList143.
    /// </summary>
    private static readonly string[] s_keywordList142 = { StringResolver.GetString(-322491599), StringResolver.GetString(-322491849), StringResolver.GetString(-322639109), StringResolver.GetString(-322639337), StringResolver.GetString(-322639311), StringResolver.GetString(-322639287), StringResolver.GetString(-322638433), StringResolver.GetString(-322492397) };
    /// <summary>
    /// Nine keys. It holds every key of s_keywordList142 except -322638433, plus -322491526 and
    /// -322638418.
    /// </summary>
    private static readonly string[] s_keywordList143 = { StringResolver.GetString(-322491599), StringResolver.GetString(-322491526), StringResolver.GetString(-322638418), StringResolver.GetString(-322491849), StringResolver.GetString(-322639109), StringResolver.GetString(-322639337), StringResolver.GetString(-322639311), StringResolver.GetString(-322639287), StringResolver.GetString(-322492397) };
    /// <summary>
    /// Thirteen keys ending with -322491599 and -322492397.
    /// </summary>
    private static readonly string[] s_keywordList144 = { StringResolver.GetString(-322638376), StringResolver.GetString(-322638394), StringResolver.GetString(-322491849), StringResolver.GetString(-322638341), StringResolver.GetString(-322638360), StringResolver.GetString(-322638567), StringResolver.GetString(-322638586), StringResolver.GetString(-322638537), StringResolver.GetString(-322638556), StringResolver.GetString(-322638509), StringResolver.GetString(-322638527), StringResolver.GetString(-322491599), StringResolver.GetString(-322492397) };
    /// <summary>
    /// Twelve keys closing with -322492397.
    /// </summary>
    private static readonly string[] s_keywordList145 = { StringResolver.GetString(-322638481), StringResolver.GetString(-322638693), StringResolver.GetString(-322638716), StringResolver.GetString(-322638672), StringResolver.GetString(-322638626), StringResolver.GetString(-322638650), StringResolver.GetString(-322638609), StringResolver.GetString(-322638827), StringResolver.GetString(-322638795), StringResolver.GetString(-322638770), StringResolver.GetString(-322638725), StringResolver.GetString(-322492397) };
    /// <summary>
    /// Three keys, all present in s_keywordList147.
    /// </summary>
    private static readonly string[] s_keywordList146 = { StringResolver.GetString(-322638748), StringResolver.GetString(-322637932), StringResolver.GetString(-322637896) };
    /// <summary>
    /// Ten keys. It contains s_keywordList146's three keys at positions three, five and six.
    /// </summary>
    private static readonly string[] s_keywordList147 = { StringResolver.GetString(-322637913), StringResolver.GetString(-322637866), StringResolver.GetString(-322638748), StringResolver.GetString(-322493289), StringResolver.GetString(-322637932), StringResolver.GetString(-322637896), StringResolver.GetString(-322637882), StringResolver.GetString(-322637832), StringResolver.GetString(-322637850), StringResolver.GetString(-322492397) };
    /// <summary>
    /// Ten keys. s_keywordList184 shares its first four keys and the run -322638034, -322490378,
    /// -322638043, but none of its other keys.
    /// </summary>
    private static readonly string[] s_keywordList148 = { StringResolver.GetString(-322491159), StringResolver.GetString(-322528300), StringResolver.GetString(-322527940), StringResolver.GetString(-322491500), StringResolver.GetString(-322638056), StringResolver.GetString(-322638078), StringResolver.GetString(-322638034), StringResolver.GetString(-322490378), StringResolver.GetString(-322638043), StringResolver.GetString(-322637993) };
    /// <summary>
    /// Four keys. The first key, -322638056, also opens s_keywordList150.
    /// </summary>
    private static readonly string[] s_keywordList149 = { StringResolver.GetString(-322638056), StringResolver.GetString(-322527940), StringResolver.GetString(-322491668), StringResolver.GetString(-322491677) };
    /// <summary>
    /// Fifteen keys: the last thirteen of s_keywordList030, with -322638056 in front and -322637993
    /// behind.
    /// </summary>
    private static readonly string[] s_keywordList150 = { StringResolver.GetString(-322638056), StringResolver.GetString(-322491445), StringResolver.GetString(-322491124), StringResolver.GetString(-322491077), StringResolver.GetString(-322491102), StringResolver.GetString(-322491059), StringResolver.GetString(-322491019), StringResolver.GetString(-322491233), StringResolver.GetString(-322491254), StringResolver.GetString(-322491207), StringResolver.GetString(-322491170), StringResolver.GetString(-322491187), StringResolver.GetString(-322491139), StringResolver.GetString(-322491159), StringResolver.GetString(-322637993) };
    /// <summary>
    /// Three keys. -322637993 also closes s_keywordList148, 150, 158, 159 and 161.
    /// </summary>
    private static readonly string[] s_keywordList151 = { StringResolver.GetString(-322491668), StringResolver.GetString(-322637993), StringResolver.GetString(-322638015) };
    /// <summary>
    /// Twenty-three keys. -322638187, -322638141 and -322638100 also appear, in that order, in
    /// s_keywordList185.
    /// </summary>
    private static readonly string[] s_keywordList152 = { StringResolver.GetString(-322491599), StringResolver.GetString(-322637968), StringResolver.GetString(-322638187), StringResolver.GetString(-322638208), StringResolver.GetString(-322638164), StringResolver.GetString(-322638120), StringResolver.GetString(-322501900), StringResolver.GetString(-322638141), StringResolver.GetString(-322638100), StringResolver.GetString(-322638310), StringResolver.GetString(-322638330), StringResolver.GetString(-322638282), StringResolver.GetString(-322638297), StringResolver.GetString(-322638249), StringResolver.GetString(-322638268), StringResolver.GetString(-322638226), StringResolver.GetString(-322641513), StringResolver.GetString(-322641535), StringResolver.GetString(-322641495), StringResolver.GetString(-322641454), StringResolver.GetString(-322641410), StringResolver.GetString(-322641435), StringResolver.GetString(-322492397) };
    /// <summary>
    /// Forty-one keys, identical in content and order to s_keywordList154.
    /// </summary>
    private static readonly string[] s_keywordList153 = { StringResolver.GetString(-322496896), StringResolver.GetString(-322641658), StringResolver.GetString(-322491668), StringResolver.GetString(-322493614), StringResolver.GetString(-322493460), StringResolver.GetString(-322641613), StringResolver.GetString(-322493692), StringResolver.GetString(-322526083), StringResolver.GetString(-322493643), StringResolver.GetString(-322493655), StringResolver.GetString(-322493671), StringResolver.GetString(-322641574), StringResolver.GetString(-322641597), StringResolver.GetString(-322641558), StringResolver.GetString(-322641769), StringResolver.GetString(-322493912), StringResolver.GetString(-322641742), StringResolver.GetString(-322641708), StringResolver.GetString(-322641672), StringResolver.GetString(-322493890), StringResolver.GetString(-322641890), StringResolver.GetString(-322641914), StringResolver.GetString(-322641879), StringResolver.GetString(-322641835), StringResolver.GetString(-322641793), StringResolver.GetString(-322641813), StringResolver.GetString(-322641002), StringResolver.GetString(-322641022), StringResolver.GetString(-322640981), StringResolver.GetString(-322640945), StringResolver.GetString(-322640901), StringResolver.GetString(-322640928), StringResolver.GetString(-322641145), StringResolver.GetString(-322641114), StringResolver.GetString(-322641075), StringResolver.GetString(-322641042), StringResolver.GetString(-322641251), StringResolver.GetString(-322641274), StringResolver.GetString(-322641228), StringResolver.GetString(-322641248), StringResolver.GetString(-322641199) };
    /// <summary>
    /// Forty-one keys, the same sequence as s_keywordList153, built as a second array with its own
    /// forty-one GetString calls.
    /// </summary>
    private static readonly string[] s_keywordList154 = { StringResolver.GetString(-322496896), StringResolver.GetString(-322641658), StringResolver.GetString(-322491668), StringResolver.GetString(-322493614), StringResolver.GetString(-322493460), StringResolver.GetString(-322641613), StringResolver.GetString(-322493692), StringResolver.GetString(-322526083), StringResolver.GetString(-322493643), StringResolver.GetString(-322493655), StringResolver.GetString(-322493671), StringResolver.GetString(-322641574), StringResolver.GetString(-322641597), StringResolver.GetString(-322641558), StringResolver.GetString(-322641769), StringResolver.GetString(-322493912), StringResolver.GetString(-322641742), StringResolver.GetString(-322641708), StringResolver.GetString(-322641672), StringResolver.GetString(-322493890), StringResolver.GetString(-322641890), StringResolver.GetString(-322641914), StringResolver.GetString(-322641879), StringResolver.GetString(-322641835), StringResolver.GetString(-322641793), StringResolver.GetString(-322641813), StringResolver.GetString(-322641002), StringResolver.GetString(-322641022), StringResolver.GetString(-322640981), StringResolver.GetString(-322640945), StringResolver.GetString(-322640901), StringResolver.GetString(-322640928), StringResolver.GetString(-322641145), StringResolver.GetString(-322641114), StringResolver.GetString(-322641075), StringResolver.GetString(-322641042), StringResolver.GetString(-322641251), StringResolver.GetString(-322641274), StringResolver.GetString(-322641228), StringResolver.GetString(-322641248), StringResolver.GetString(-322641199) };
    /// <summary>
    /// Seven keys. -322641157 and -322641176 open it, and its last three are the block -322490394,
    /// -322494463, -322491207.
    /// </summary>
    private static readonly string[] s_keywordList155 = { StringResolver.GetString(-322641157), StringResolver.GetString(-322641176), StringResolver.GetString(-322494107), StringResolver.GetString(-322491159), StringResolver.GetString(-322490394), StringResolver.GetString(-322494463), StringResolver.GetString(-322491207) };
    /// <summary>
    /// Twelve keys. s_keywordList191 follows the same order, but opens with -322491526 instead of
    /// -322641176 and adds -322647215 and -322647172.
    /// </summary>
    private static readonly string[] s_keywordList156 = { StringResolver.GetString(-322641176), StringResolver.GetString(-322641385), StringResolver.GetString(-322494383), StringResolver.GetString(-322641404), StringResolver.GetString(-322641364), StringResolver.GetString(-322494107), StringResolver.GetString(-322491159), StringResolver.GetString(-322490394), StringResolver.GetString(-322494463), StringResolver.GetString(-322491207), StringResolver.GetString(-322493220), StringResolver.GetString(-322493547) };
    /// <summary>
    /// Twelve keys. s_keywordList192 matches it position for position, except that -322491526
    /// replaces the first key and -322492397 the third.
    /// </summary>
    private static readonly string[] s_keywordList157 = { StringResolver.GetString(-322641176), StringResolver.GetString(-322641385), StringResolver.GetString(-322638056), StringResolver.GetString(-322494163), StringResolver.GetString(-322494107), StringResolver.GetString(-322491159), StringResolver.GetString(-322490394), StringResolver.GetString(-322494463), StringResolver.GetString(-322491207), StringResolver.GetString(-322493220), StringResolver.GetString(-322638034), StringResolver.GetString(-322493547) };
    /// <summary>
    /// Four keys. The first key, -322641320, also opens s_keywordList181.
    /// </summary>
    private static readonly string[] s_keywordList158 = { StringResolver.GetString(-322641320), StringResolver.GetString(-322638056), StringResolver.GetString(-322494107), StringResolver.GetString(-322637993) };
    /// <summary>
    /// Twenty-three keys. s_keywordList183 matches its first twenty-one positions, except for the
    /// first and fourth keys and the swapped pair -322640431, -322640448, and it drops this list's
    /// last two keys.
    /// </summary>
    private static readonly string[] s_keywordList159 = { StringResolver.GetString(-322641176), StringResolver.GetString(-322641385), StringResolver.GetString(-322641338), StringResolver.GetString(-322638056), StringResolver.GetString(-322494163), StringResolver.GetString(-322527940), StringResolver.GetString(-322494107), StringResolver.GetString(-322641293), StringResolver.GetString(-322640481), StringResolver.GetString(-322493561), StringResolver.GetString(-322490394), StringResolver.GetString(-322494463), StringResolver.GetString(-322491207), StringResolver.GetString(-322640503), StringResolver.GetString(-322640456), StringResolver.GetString(-322640471), StringResolver.GetString(-322640431), StringResolver.GetString(-322640448), StringResolver.GetString(-322491159), StringResolver.GetString(-322640397), StringResolver.GetString(-322640415), StringResolver.GetString(-322493547), StringResolver.GetString(-322637993) };
    /// <summary>
    /// Five keys opening with -322641176 and -322641385, like s_keywordList156, 157, 159 and 161.
    /// </summary>
    private static readonly string[] s_keywordList160 = { StringResolver.GetString(-322641176), StringResolver.GetString(-322641385), StringResolver.GetString(-322640632), StringResolver.GetString(-322640590), StringResolver.GetString(-322640548) };
    /// <summary>
    /// Sixteen keys. s_keywordList182 follows it, but uses -322491526 first and -322492397 fourth
    /// and leaves out -322640745 and -322637993.
    /// </summary>
    private static readonly string[] s_keywordList161 = { StringResolver.GetString(-322641176), StringResolver.GetString(-322641385), StringResolver.GetString(-322641338), StringResolver.GetString(-322638056), StringResolver.GetString(-322527940), StringResolver.GetString(-322640568), StringResolver.GetString(-322640518), StringResolver.GetString(-322640533), StringResolver.GetString(-322640745), StringResolver.GetString(-322640481), StringResolver.GetString(-322530533), StringResolver.GetString(-322494107), StringResolver.GetString(-322490394), StringResolver.GetString(-322494463), StringResolver.GetString(-322491207), StringResolver.GetString(-322637993) };
    /// <summary>
    /// Thirty-three keys. s_keywordList164 repeats its first twenty-nine keys exactly, and
    /// s_keywordList176 does the same except for the fourth. All three lists end with -322640210,
    /// -322640176, -322640139 and -322640359.
    /// </summary>
    private static readonly string[] s_keywordList162 = { StringResolver.GetString(-322491849), StringResolver.GetString(-322494227), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322641157), StringResolver.GetString(-322637832), StringResolver.GetString(-322640766), StringResolver.GetString(-322640720), StringResolver.GetString(-322640682), StringResolver.GetString(-322640704), StringResolver.GetString(-322640664), StringResolver.GetString(-322640877), StringResolver.GetString(-322640835), StringResolver.GetString(-322640857), StringResolver.GetString(-322640822), StringResolver.GetString(-322640784), StringResolver.GetString(-322639975), StringResolver.GetString(-322639938), StringResolver.GetString(-322639963), StringResolver.GetString(-322639925), StringResolver.GetString(-322639888), StringResolver.GetString(-322640103), StringResolver.GetString(-322640065), StringResolver.GetString(-322640092), StringResolver.GetString(-322640052), StringResolver.GetString(-322491207), StringResolver.GetString(-322640012), StringResolver.GetString(-322640228), StringResolver.GetString(-322640249), StringResolver.GetString(-322640210), StringResolver.GetString(-322640176), StringResolver.GetString(-322640139), StringResolver.GetString(-322640359) };
    /// <summary>
    /// Three keys. The second key, -322506695, also appears in s_keywordList202 and 259.
    /// </summary>
    private static readonly string[] s_keywordList163 = { StringResolver.GetString(-322491349), StringResolver.GetString(-322506695), StringResolver.GetString(-322640323) };
    /// <summary>
    /// Thirty-eight keys: s_keywordList162's first twenty-nine, five keys ending with -322492397,
    /// then the same four-key tail as s_keywordList162.
    /// </summary>
    private static readonly string[] s_keywordList164 = { StringResolver.GetString(-322491849), StringResolver.GetString(-322494227), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322641157), StringResolver.GetString(-322637832), StringResolver.GetString(-322640766), StringResolver.GetString(-322640720), StringResolver.GetString(-322640682), StringResolver.GetString(-322640704), StringResolver.GetString(-322640664), StringResolver.GetString(-322640877), StringResolver.GetString(-322640835), StringResolver.GetString(-322640857), StringResolver.GetString(-322640822), StringResolver.GetString(-322640784), StringResolver.GetString(-322639975), StringResolver.GetString(-322639938), StringResolver.GetString(-322639963), StringResolver.GetString(-322639925), StringResolver.GetString(-322639888), StringResolver.GetString(-322640103), StringResolver.GetString(-322640065), StringResolver.GetString(-322640092), StringResolver.GetString(-322640052), StringResolver.GetString(-322491207), StringResolver.GetString(-322640012), StringResolver.GetString(-322640228), StringResolver.GetString(-322640249), StringResolver.GetString(-322640342), StringResolver.GetString(-322640295), StringResolver.GetString(-322640313), StringResolver.GetString(-322640268), StringResolver.GetString(-322492397), StringResolver.GetString(-322640210), StringResolver.GetString(-322640176), StringResolver.GetString(-322640139), StringResolver.GetString(-322640359) };
    /// <summary>
    /// Twenty-nine keys. It opens with -322491599, -322491526, the reverse of s_keywordList186's
    /// opening pair.
    /// </summary>
    private static readonly string[] s_keywordList165 = { StringResolver.GetString(-322491599), StringResolver.GetString(-322491526), StringResolver.GetString(-322640283), StringResolver.GetString(-322643568), StringResolver.GetString(-322491541), StringResolver.GetString(-322643578), StringResolver.GetString(-322643529), StringResolver.GetString(-322643491), StringResolver.GetString(-322643515), StringResolver.GetString(-322643478), StringResolver.GetString(-322643689), StringResolver.GetString(-322643652), StringResolver.GetString(-322643667), StringResolver.GetString(-322643621), StringResolver.GetString(-322643585), StringResolver.GetString(-322643602), StringResolver.GetString(-322643809), StringResolver.GetString(-322643833), StringResolver.GetString(-322637832), StringResolver.GetString(-322641157), StringResolver.GetString(-322494336), StringResolver.GetString(-322637850), StringResolver.GetString(-322643790), StringResolver.GetString(-322643803), StringResolver.GetString(-322492397), StringResolver.GetString(-322643761), StringResolver.GetString(-322643725), StringResolver.GetString(-322643941), StringResolver.GetString(-322643905) };
    /// <summary>
    /// Five keys. The first key, -322499259, also opens s_keywordList105 and 168.
    /// </summary>
    private static readonly string[] s_keywordList166 = { StringResolver.GetString(-322499259), StringResolver.GetString(-322643934), StringResolver.GetString(-322643884), StringResolver.GetString(-322506442), StringResolver.GetString(-322492397) };
    /// <summary>
    /// Eight keys. The first key, -322637850, also appears in s_keywordList147, 170, 281 and 282.
    /// </summary>
    private static readonly string[] s_keywordList167 = { StringResolver.GetString(-322637850), StringResolver.GetString(-322491668), StringResolver.GetString(-322643899), StringResolver.GetString(-322643851), StringResolver.GetString(-322643872), StringResolver.GetString(-322643057), StringResolver.GetString(-322529350), StringResolver.GetString(-322493981) };
    /// <summary>
    /// Seven keys. -322643761 and -322643725 also appear in s_keywordList165, in the same order.
    /// </summary>
    private static readonly string[] s_keywordList168 = { StringResolver.GetString(-322499259), StringResolver.GetString(-322491110), StringResolver.GetString(-322643018), StringResolver.GetString(-322643040), StringResolver.GetString(-322643761), StringResolver.GetString(-322642997), StringResolver.GetString(-322643725) };
    /// <summary>
    /// Thirty-six keys. Like s_keywordList165 and 172, it opens with -322491599 and -322491526.
    /// </summary>
    private static readonly string[] s_keywordList169 = { StringResolver.GetString(-322491599), StringResolver.GetString(-322491526), StringResolver.GetString(-322641157), StringResolver.GetString(-322637832), StringResolver.GetString(-322642957), StringResolver.GetString(-322491110), StringResolver.GetString(-322490378), StringResolver.GetString(-322637800), StringResolver.GetString(-322493220), StringResolver.GetString(-322643180), StringResolver.GetString(-322643197), StringResolver.GetString(-322643154), StringResolver.GetString(-322643114), StringResolver.GetString(-322643073), StringResolver.GetString(-322643097), StringResolver.GetString(-322643314), StringResolver.GetString(-322643266), StringResolver.GetString(-322643285), StringResolver.GetString(-322643241), StringResolver.GetString(-322643260), StringResolver.GetString(-322643218), StringResolver.GetString(-322491849), StringResolver.GetString(-322494227), StringResolver.GetString(-322494435), StringResolver.GetString(-322643428), StringResolver.GetString(-322643443), StringResolver.GetString(-322643406), StringResolver.GetString(-322643368), StringResolver.GetString(-322643389), StringResolver.GetString(-322643350), StringResolver.GetString(-322642545), StringResolver.GetString(-322642511), StringResolver.GetString(-322642476), StringResolver.GetString(-322642435), StringResolver.GetString(-322642462), StringResolver.GetString(-322642682) };
    /// <summary>
    /// Thirteen keys. -322643621, -322643491 and -322643478 also appear in s_keywordList165.
    /// </summary>
    private static readonly string[] s_keywordList170 = { StringResolver.GetString(-322643621), StringResolver.GetString(-322642647), StringResolver.GetString(-322642608), StringResolver.GetString(-322642569), StringResolver.GetString(-322642591), StringResolver.GetString(-322643491), StringResolver.GetString(-322643478), StringResolver.GetString(-322642809), StringResolver.GetString(-322643872), StringResolver.GetString(-322642765), StringResolver.GetString(-322642727), StringResolver.GetString(-322637850), StringResolver.GetString(-322492397) };
    /// <summary>
    /// Eighty-one keys. Its last nine match the last nine of s_keywordList164. It also carries a
    /// long run of keys from s_keywordList162, without that list's -322640766.
    /// </summary>
    private static readonly string[] s_keywordList171 = { StringResolver.GetString(-322641157), StringResolver.GetString(-322642690), StringResolver.GetString(-322642717), StringResolver.GetString(-322642938), StringResolver.GetString(-322637832), StringResolver.GetString(-322642900), StringResolver.GetString(-322640720), StringResolver.GetString(-322640682), StringResolver.GetString(-322640704), StringResolver.GetString(-322640664), StringResolver.GetString(-322640877), StringResolver.GetString(-322640835), StringResolver.GetString(-322640857), StringResolver.GetString(-322640822), StringResolver.GetString(-322640784), StringResolver.GetString(-322639975), StringResolver.GetString(-322639938), StringResolver.GetString(-322639963), StringResolver.GetString(-322639925), StringResolver.GetString(-322639888), StringResolver.GetString(-322640103), StringResolver.GetString(-322640065), StringResolver.GetString(-322640092), StringResolver.GetString(-322640052), StringResolver.GetString(-322642856), StringResolver.GetString(-322642875), StringResolver.GetString(-322642831), StringResolver.GetString(-322642020), StringResolver.GetString(-322491207), StringResolver.GetString(-322640012), StringResolver.GetString(-322640228), StringResolver.GetString(-322640249), StringResolver.GetString(-322642037), StringResolver.GetString(-322641992), StringResolver.GetString(-322493061), StringResolver.GetString(-322642014), StringResolver.GetString(-322641966), StringResolver.GetString(-322641979), StringResolver.GetString(-322641932), StringResolver.GetString(-322642149), StringResolver.GetString(-322642114), StringResolver.GetString(-322642130), StringResolver.GetString(-322642143), StringResolver.GetString(-322642093), StringResolver.GetString(-322642107), StringResolver.GetString(-322642066), StringResolver.GetString(-322642278), StringResolver.GetString(-322642295), StringResolver.GetString(-322642252), StringResolver.GetString(-322642214), StringResolver.GetString(-322642237), StringResolver.GetString(-322642197), StringResolver.GetString(-322642413), StringResolver.GetString(-322642378), StringResolver.GetString(-322642340), StringResolver.GetString(-322642363), StringResolver.GetString(-322642326), StringResolver.GetString(-322645617), StringResolver.GetString(-322645581), StringResolver.GetString(-322645546), StringResolver.GetString(-322645507), StringResolver.GetString(-322645534), StringResolver.GetString(-322645750), StringResolver.GetString(-322645707), StringResolver.GetString(-322645668), StringResolver.GetString(-322645642), StringResolver.GetString(-322645869), StringResolver.GetString(-322645841), StringResolver.GetString(-322645813), StringResolver.GetString(-322645787), StringResolver.GetString(-322645954), StringResolver.GetString(-322645926), StringResolver.GetString(-322640342), StringResolver.GetString(-322640295), StringResolver.GetString(-322640313), StringResolver.GetString(-322640268), StringResolver.GetString(-322492397), StringResolver.GetString(-322640210), StringResolver.GetString(-322640176), StringResolver.GetString(-322640139), StringResolver.GetString(-322640359) };
    /// <summary>
    /// Sixty-one keys. Its run from -322525389 to -322644578 reappears in s_keywordList173 with
    /// -322644895 inserted as the fourth key of the run.
    /// </summary>
    private static readonly string[] s_keywordList172 = { StringResolver.GetString(-322491599), StringResolver.GetString(-322491526), StringResolver.GetString(-322490394), StringResolver.GetString(-322494107), StringResolver.GetString(-322493547), StringResolver.GetString(-322641157), StringResolver.GetString(-322642690), StringResolver.GetString(-322642717), StringResolver.GetString(-322637832), StringResolver.GetString(-322491849), StringResolver.GetString(-322645898), StringResolver.GetString(-322641454), StringResolver.GetString(-322645912), StringResolver.GetString(-322645106), StringResolver.GetString(-322494070), StringResolver.GetString(-322645058), StringResolver.GetString(-322645077), StringResolver.GetString(-322645033), StringResolver.GetString(-322645000), StringResolver.GetString(-322502359), StringResolver.GetString(-322645217), StringResolver.GetString(-322490893), StringResolver.GetString(-322645238), StringResolver.GetString(-322640503), StringResolver.GetString(-322491207), StringResolver.GetString(-322640283), StringResolver.GetString(-322637800), StringResolver.GetString(-322525389), StringResolver.GetString(-322645206), StringResolver.GetString(-322645153), StringResolver.GetString(-322645173), StringResolver.GetString(-322527057), StringResolver.GetString(-322645125), StringResolver.GetString(-322645143), StringResolver.GetString(-322645354), StringResolver.GetString(-322645314), StringResolver.GetString(-322645329), StringResolver.GetString(-322645289), StringResolver.GetString(-322645309), StringResolver.GetString(-322645265), StringResolver.GetString(-322645478), StringResolver.GetString(-322645493), StringResolver.GetString(-322645459), StringResolver.GetString(-322645429), StringResolver.GetString(-322645386), StringResolver.GetString(-322493220), StringResolver.GetString(-322644578), StringResolver.GetString(-322644593), StringResolver.GetString(-322644548), StringResolver.GetString(-322644573), StringResolver.GetString(-322494336), StringResolver.GetString(-322642037), StringResolver.GetString(-322641992), StringResolver.GetString(-322641932), StringResolver.GetString(-322642149), StringResolver.GetString(-322643568), StringResolver.GetString(-322644540), StringResolver.GetString(-322644504), StringResolver.GetString(-322644727), StringResolver.GetString(-322644684), StringResolver.GetString(-322644704) };
    /// <summary>
    /// Fifty-two keys. Both this list and s_keywordList172 end with -322644704.
    /// </summary>
    private static readonly string[] s_keywordList173 = { StringResolver.GetString(-322491599), StringResolver.GetString(-322644664), StringResolver.GetString(-322644615), StringResolver.GetString(-322644631), StringResolver.GetString(-322644844), StringResolver.GetString(-322644802), StringResolver.GetString(-322644821), StringResolver.GetString(-322644785), StringResolver.GetString(-322644739), StringResolver.GetString(-322644758), StringResolver.GetString(-322644966), StringResolver.GetString(-322494107), StringResolver.GetString(-322645217), StringResolver.GetString(-322640503), StringResolver.GetString(-322644983), StringResolver.GetString(-322644940), StringResolver.GetString(-322491207), StringResolver.GetString(-322501900), StringResolver.GetString(-322644901), StringResolver.GetString(-322644867), StringResolver.GetString(-322525389), StringResolver.GetString(-322645206), StringResolver.GetString(-322645153), StringResolver.GetString(-322644895), StringResolver.GetString(-322645173), StringResolver.GetString(-322527057), StringResolver.GetString(-322645125), StringResolver.GetString(-322645143), StringResolver.GetString(-322645354), StringResolver.GetString(-322645314), StringResolver.GetString(-322645329), StringResolver.GetString(-322645289), StringResolver.GetString(-322645309), StringResolver.GetString(-322645265), StringResolver.GetString(-322645478), StringResolver.GetString(-322645493), StringResolver.GetString(-322645459), StringResolver.GetString(-322645429), StringResolver.GetString(-322645386), StringResolver.GetString(-322493220), StringResolver.GetString(-322644578), StringResolver.GetString(-322644085), StringResolver.GetString(-322644050), StringResolver.GetString(-322644012), StringResolver.GetString(-322643976), StringResolver.GetString(-322644198), StringResolver.GetString(-322494336), StringResolver.GetString(-322491849), StringResolver.GetString(-322644224), StringResolver.GetString(-322645033), StringResolver.GetString(-322492397), StringResolver.GetString(-322644704) };
    /// <summary>
    /// Five keys. s_keywordList175 shares the first four and ends with -322644120 instead of
    /// -322485784.
    /// </summary>
    private static readonly string[] s_keywordList174 = { StringResolver.GetString(-322644191), StringResolver.GetString(-322644140), StringResolver.GetString(-322644153), StringResolver.GetString(-322644104), StringResolver.GetString(-322485784) };
    /// <summary>
    /// Five keys, differing from s_keywordList174 only in the last.
    /// </summary>
    private static readonly string[] s_keywordList175 = { StringResolver.GetString(-322644191), StringResolver.GetString(-322644140), StringResolver.GetString(-322644153), StringResolver.GetString(-322644104), StringResolver.GetString(-322644120) };
    /// <summary>
    /// Thirty-seven keys: s_keywordList164 without -322492397, and with -322644327 in place of
    /// -322493330.
    /// </summary>
    private static readonly string[] s_keywordList176 = { StringResolver.GetString(-322491849), StringResolver.GetString(-322494227), StringResolver.GetString(-322527940), StringResolver.GetString(-322644327), StringResolver.GetString(-322641157), StringResolver.GetString(-322637832), StringResolver.GetString(-322640766), StringResolver.GetString(-322640720), StringResolver.GetString(-322640682), StringResolver.GetString(-322640704), StringResolver.GetString(-322640664), StringResolver.GetString(-322640877), StringResolver.GetString(-322640835), StringResolver.GetString(-322640857), StringResolver.GetString(-322640822), StringResolver.GetString(-322640784), StringResolver.GetString(-322639975), StringResolver.GetString(-322639938), StringResolver.GetString(-322639963), StringResolver.GetString(-322639925), StringResolver.GetString(-322639888), StringResolver.GetString(-322640103), StringResolver.GetString(-322640065), StringResolver.GetString(-322640092), StringResolver.GetString(-322640052), StringResolver.GetString(-322491207), StringResolver.GetString(-322640012), StringResolver.GetString(-322640228), StringResolver.GetString(-322640249), StringResolver.GetString(-322640342), StringResolver.GetString(-322640295), StringResolver.GetString(-322640313), StringResolver.GetString(-322640268), StringResolver.GetString(-322640210), StringResolver.GetString(-322640176), StringResolver.GetString(-322640139), StringResolver.GetString(-322640359) };
    /// <summary>
    /// Twelve keys. The fifth and sixth, -322642690 and -322642717, also sit together in
    /// s_keywordList171 and 172.
    /// </summary>
    private static readonly string[] s_keywordList177 = { StringResolver.GetString(-322491599), StringResolver.GetString(-322644343), StringResolver.GetString(-322644297), StringResolver.GetString(-322641157), StringResolver.GetString(-322642690), StringResolver.GetString(-322642717), StringResolver.GetString(-322642900), StringResolver.GetString(-322644261), StringResolver.GetString(-322644234), StringResolver.GetString(-322644469), StringResolver.GetString(-322493220), StringResolver.GetString(-322644429) };
    /// <summary>
    /// Three keys. The first key, -322527057, recurs in many later lists, for instance
    /// s_keywordList179 and 203.
    /// </summary>
    private static readonly string[] s_keywordList178 = { StringResolver.GetString(-322527057), StringResolver.GetString(-322491295), StringResolver.GetString(-322490461) };
    /// <summary>
    /// Four keys. The first key, -322644504, also appears in s_keywordList172.
    /// </summary>
    private static readonly string[] s_keywordList179 = { StringResolver.GetString(-322644504), StringResolver.GetString(-322527057), StringResolver.GetString(-322644391), StringResolver.GetString(-322644355) };
    /// <summary>
    /// Six keys opening with -322644382.
    /// </summary>
    private static readonly string[] s_keywordList180 = { StringResolver.GetString(-322644382), StringResolver.GetString(-322647664), StringResolver.GetString(-322647618), StringResolver.GetString(-322647639), StringResolver.GetString(-322647596), StringResolver.GetString(-322647556) };
    /// <summary>
    /// Three keys. Where s_keywordList158 has -322638056 this list has -322492397, and it has no
    /// -322637993.
    /// </summary>
    private static readonly string[] s_keywordList181 = { StringResolver.GetString(-322641320), StringResolver.GetString(-322492397), StringResolver.GetString(-322494107) };
    /// <summary>
    /// Fourteen keys. It follows s_keywordList161 with the -322491526 and -322492397 substitutions.
    /// </summary>
    private static readonly string[] s_keywordList182 = { StringResolver.GetString(-322491526), StringResolver.GetString(-322641385), StringResolver.GetString(-322641338), StringResolver.GetString(-322492397), StringResolver.GetString(-322527940), StringResolver.GetString(-322640568), StringResolver.GetString(-322640518), StringResolver.GetString(-322640533), StringResolver.GetString(-322640481), StringResolver.GetString(-322530533), StringResolver.GetString(-322494107), StringResolver.GetString(-322490394), StringResolver.GetString(-322494463), StringResolver.GetString(-322491207) };
    /// <summary>
    /// Twenty-one keys, the counterpart of s_keywordList159 that uses -322491526 and -322492397.
    /// </summary>
    private static readonly string[] s_keywordList183 = { StringResolver.GetString(-322491526), StringResolver.GetString(-322641385), StringResolver.GetString(-322641338), StringResolver.GetString(-322492397), StringResolver.GetString(-322494163), StringResolver.GetString(-322527940), StringResolver.GetString(-322494107), StringResolver.GetString(-322641293), StringResolver.GetString(-322640481), StringResolver.GetString(-322493561), StringResolver.GetString(-322490394), StringResolver.GetString(-322494463), StringResolver.GetString(-322491207), StringResolver.GetString(-322640503), StringResolver.GetString(-322640456), StringResolver.GetString(-322640471), StringResolver.GetString(-322640448), StringResolver.GetString(-322640431), StringResolver.GetString(-322491159), StringResolver.GetString(-322640397), StringResolver.GetString(-322640415) };
    /// <summary>
    /// Ten keys. It shares seven keys with s_keywordList148.
    /// </summary>
    private static readonly string[] s_keywordList184 = { StringResolver.GetString(-322491159), StringResolver.GetString(-322528300), StringResolver.GetString(-322527940), StringResolver.GetString(-322491500), StringResolver.GetString(-322647583), StringResolver.GetString(-322491599), StringResolver.GetString(-322491526), StringResolver.GetString(-322638034), StringResolver.GetString(-322490378), StringResolver.GetString(-322638043) };
    /// <summary>
    /// Eight keys. -322640448 also closes s_keywordList187.
    /// </summary>
    private static readonly string[] s_keywordList185 = { StringResolver.GetString(-322491599), StringResolver.GetString(-322638187), StringResolver.GetString(-322638141), StringResolver.GetString(-322638100), StringResolver.GetString(-322647793), StringResolver.GetString(-322640448), StringResolver.GetString(-322647745), StringResolver.GetString(-322647719) };
    /// <summary>
    /// Thirty-one keys. -322539946 at position twenty-one also appears in s_keywordList079.
    /// </summary>
    private static readonly string[] s_keywordList186 = { StringResolver.GetString(-322491526), StringResolver.GetString(-322491599), StringResolver.GetString(-322494107), StringResolver.GetString(-322494429), StringResolver.GetString(-322490394), StringResolver.GetString(-322647698), StringResolver.GetString(-322494463), StringResolver.GetString(-322491207), StringResolver.GetString(-322527045), StringResolver.GetString(-322491159), StringResolver.GetString(-322491849), StringResolver.GetString(-322493547), StringResolver.GetString(-322490521), StringResolver.GetString(-322647911), StringResolver.GetString(-322494285), StringResolver.GetString(-322647930), StringResolver.GetString(-322647888), StringResolver.GetString(-322647859), StringResolver.GetString(-322647820), StringResolver.GetString(-322648040), StringResolver.GetString(-322539946), StringResolver.GetString(-322648053), StringResolver.GetString(-322648002), StringResolver.GetString(-322648014), StringResolver.GetString(-322648026), StringResolver.GetString(-322647974), StringResolver.GetString(-322647986), StringResolver.GetString(-322647998), StringResolver.GetString(-322647946), StringResolver.GetString(-322647958), StringResolver.GetString(-322647138) };
    /// <summary>
    /// Eleven keys. -322644785, -322644739 and -322644664 also appear in s_keywordList173, where
    /// -322644664 comes first.
    /// </summary>
    private static readonly string[] s_keywordList187 = { StringResolver.GetString(-322491599), StringResolver.GetString(-322494107), StringResolver.GetString(-322491526), StringResolver.GetString(-322644785), StringResolver.GetString(-322644739), StringResolver.GetString(-322644664), StringResolver.GetString(-322647149), StringResolver.GetString(-322647167), StringResolver.GetString(-322647793), StringResolver.GetString(-322647128), StringResolver.GetString(-322640448) };
    /// <summary>
    /// Six keys. -322491526 and -322641385 also open s_keywordList182, 183, 191 and 192.
    /// </summary>
    private static readonly string[] s_keywordList188 = { StringResolver.GetString(-322491526), StringResolver.GetString(-322641385), StringResolver.GetString(-322494383), StringResolver.GetString(-322647077), StringResolver.GetString(-322647100), StringResolver.GetString(-322647053) };
    /// <summary>
    /// Eleven keys. s_keywordList190 shares its opener, -322647267, and its closer, -322492397.
    /// </summary>
    private static readonly string[] s_keywordList189 = { StringResolver.GetString(-322647267), StringResolver.GetString(-322491336), StringResolver.GetString(-322491500), StringResolver.GetString(-322491599), StringResolver.GetString(-322647279), StringResolver.GetString(-322525389), StringResolver.GetString(-322645206), StringResolver.GetString(-322647289), StringResolver.GetString(-322647242), StringResolver.GetString(-322647264), StringResolver.GetString(-322492397) };
    /// <summary>
    /// Three keys: -322647267, -322506484 and -322492397.
    /// </summary>
    private static readonly string[] s_keywordList190 = { StringResolver.GetString(-322647267), StringResolver.GetString(-322506484), StringResolver.GetString(-322492397) };
    /// <summary>
    /// Fourteen keys, the counterpart of s_keywordList156 that opens with -322491526, with
    /// -322647215 and -322647172 added.
    /// </summary>
    private static readonly string[] s_keywordList191 = { StringResolver.GetString(-322491526), StringResolver.GetString(-322641385), StringResolver.GetString(-322647215), StringResolver.GetString(-322494383), StringResolver.GetString(-322641404), StringResolver.GetString(-322641364), StringResolver.GetString(-322494107), StringResolver.GetString(-322491159), StringResolver.GetString(-322490394), StringResolver.GetString(-322494463), StringResolver.GetString(-322491207), StringResolver.GetString(-322493220), StringResolver.GetString(-322647172), StringResolver.GetString(-322493547) };
    /// <summary>
    /// Twelve keys, the counterpart of s_keywordList157 that uses -322491526 and -322492397.
    /// </summary>
    private static readonly string[] s_keywordList192 = { StringResolver.GetString(-322491526), StringResolver.GetString(-322641385), StringResolver.GetString(-322492397), StringResolver.GetString(-322494163), StringResolver.GetString(-322494107), StringResolver.GetString(-322491159), StringResolver.GetString(-322490394), StringResolver.GetString(-322494463), StringResolver.GetString(-322491207), StringResolver.GetString(-322493220), StringResolver.GetString(-322638034), StringResolver.GetString(-322493547) };
    /// <summary>
    /// Six keys. The second key, -322638892, also ends s_keywordList140.
    /// </summary>
    private static readonly string[] s_keywordList193 = { StringResolver.GetString(-322647191), StringResolver.GetString(-322638892), StringResolver.GetString(-322647399), StringResolver.GetString(-322647418), StringResolver.GetString(-322502282), StringResolver.GetString(-322492397) };
    /// <summary>
    /// Ten keys, exactly the first ten of s_keywordList119, 226, 309, 317 and 370.
    /// </summary>
    private static readonly string[] s_keywordList194 = { StringResolver.GetString(-322491668), StringResolver.GetString(-322501900), StringResolver.GetString(-322494146), StringResolver.GetString(-322501918), StringResolver.GetString(-322502123), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322491771), StringResolver.GetString(-322498052), StringResolver.GetString(-322502143) };
    /// <summary>
    /// Eight keys. The second key, -322647369, also follows -322654959 in s_keywordList397.
    /// </summary>
    private static readonly string[] s_keywordList195 = { StringResolver.GetString(-322501900), StringResolver.GetString(-322647369), StringResolver.GetString(-322647385), StringResolver.GetString(-322491572), StringResolver.GetString(-322647342), StringResolver.GetString(-322647298), StringResolver.GetString(-322647321), StringResolver.GetString(-322647533) };
    /// <summary>
    /// Three keys, identical to s_keywordList380.
    /// </summary>
    private static readonly string[] s_keywordList196 = { StringResolver.GetString(-322527940), StringResolver.GetString(-322522433), StringResolver.GetString(-322647496) };
    /// <summary>
    /// Eleven keys. s_keywordList294 holds the same keys with the last two swapped.
    /// </summary>
    private static readonly string[] s_keywordList197 = { StringResolver.GetString(-322491668), StringResolver.GetString(-322494227), StringResolver.GetString(-322647514), StringResolver.GetString(-322647467), StringResolver.GetString(-322647427), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322647443), StringResolver.GetString(-322646632), StringResolver.GetString(-322494146), StringResolver.GetString(-322646654) };
    /// <summary>
    /// Six keys. s_keywordList295 drops -322646608, s_keywordList307 appends two keys, and
    /// s_keywordList379 extends s_keywordList307 further.
    /// </summary>
    private static readonly string[] s_keywordList198 = { StringResolver.GetString(-322494227), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322646608), StringResolver.GetString(-322646565), StringResolver.GetString(-322646590) };
    /// <summary>
    /// Thirteen keys: the twelve-key opener of s_keywordList064 plus -322646554.
    /// </summary>
    private static readonly string[] s_keywordList199 = { StringResolver.GetString(-322491668), StringResolver.GetString(-322494227), StringResolver.GetString(-322494146), StringResolver.GetString(-322496399), StringResolver.GetString(-322495517), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322495734), StringResolver.GetString(-322495690), StringResolver.GetString(-322495707), StringResolver.GetString(-322646554) };
    /// <summary>
    /// Eleven keys. The first key, -322646759, also appears in s_keywordList206 and 275.
    /// </summary>
    private static readonly string[] s_keywordList200 = { StringResolver.GetString(-322646759), StringResolver.GetString(-322491668), StringResolver.GetString(-322638015), StringResolver.GetString(-322493330), StringResolver.GetString(-322527940), StringResolver.GetString(-322646782), StringResolver.GetString(-322499881), StringResolver.GetString(-322494342), StringResolver.GetString(-322646750), StringResolver.GetString(-322646705), StringResolver.GetString(-322646668) };
    /// <summary>
    /// Eleven keys. The first key, -322646681, also appears in s_keywordList206.
    /// </summary>
    private static readonly string[] s_keywordList201 = { StringResolver.GetString(-322646681), StringResolver.GetString(-322491668), StringResolver.GetString(-322646896), StringResolver.GetString(-322646850), StringResolver.GetString(-322646871), StringResolver.GetString(-322645125), StringResolver.GetString(-322646832), StringResolver.GetString(-322646789), StringResolver.GetString(-322646810), StringResolver.GetString(-322523971), StringResolver.GetString(-322492777) };
    /// <summary>
    /// Seven keys. s_keywordList205 shares -322495414, -322647002 and -322646951 with it.
    /// </summary>
    private static readonly string[] s_keywordList202 = { StringResolver.GetString(-322647021), StringResolver.GetString(-322495414), StringResolver.GetString(-322646986), StringResolver.GetString(-322647002), StringResolver.GetString(-322646951), StringResolver.GetString(-322506695), StringResolver.GetString(-322646971) };
    /// <summary>
    /// Four keys. The first key, -322647021, also opens s_keywordList202.
    /// </summary>
    private static readonly string[] s_keywordList203 = { StringResolver.GetString(-322647021), StringResolver.GetString(-322527057), StringResolver.GetString(-322491828), StringResolver.GetString(-322494146) };
    /// <summary>
    /// Six keys. The first key, -322646935, also opens s_keywordList205.
    /// </summary>
    private static readonly string[] s_keywordList204 = { StringResolver.GetString(-322646935), StringResolver.GetString(-322491668), StringResolver.GetString(-322494146), StringResolver.GetString(-322527057), StringResolver.GetString(-322529031), StringResolver.GetString(-322646129) };
    /// <summary>
    /// Four keys: -322646935 followed by three keys from s_keywordList202.
    /// </summary>
    private static readonly string[] s_keywordList205 = { StringResolver.GetString(-322646935), StringResolver.GetString(-322495414), StringResolver.GetString(-322647002), StringResolver.GetString(-322646951) };
    /// <summary>
    /// Twenty-five keys: the twelve-key opener, then thirteen keys that include the openers of
    /// s_keywordList200 and 201 and -322638015.
    /// </summary>
    private static readonly string[] s_keywordList206 = { StringResolver.GetString(-322491668), StringResolver.GetString(-322494227), StringResolver.GetString(-322494146), StringResolver.GetString(-322496399), StringResolver.GetString(-322495517), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322495734), StringResolver.GetString(-322495690), StringResolver.GetString(-322495707), StringResolver.GetString(-322496240), StringResolver.GetString(-322496223), StringResolver.GetString(-322646759), StringResolver.GetString(-322646681), StringResolver.GetString(-322638015), StringResolver.GetString(-322646084), StringResolver.GetString(-322646102), StringResolver.GetString(-322646055), StringResolver.GetString(-322641404), StringResolver.GetString(-322646017), StringResolver.GetString(-322646041), StringResolver.GetString(-322646260), StringResolver.GetString(-322646219) };
    /// <summary>
    /// Ten keys: s_keywordList129 followed by four more.
    /// </summary>
    private static readonly string[] s_keywordList207 = { StringResolver.GetString(-322491668), StringResolver.GetString(-322492530), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322637608), StringResolver.GetString(-322499736), StringResolver.GetString(-322646182), StringResolver.GetString(-322646201), StringResolver.GetString(-322498800), StringResolver.GetString(-322646162) };
    private static readonly string[] s_keywordList208 = { StringResolver.GetString(-322494227), StringResolver.GetString(-322494013), StringResolver.GetString(-322498948), StringResolver.GetString(-322646382), StringResolver.GetString(-322646346) };
    private static readonly string[] s_keywordList209 = { StringResolver.GetString(-322494227), StringResolver.GetString(-322495517) };
    private static readonly string[] s_keywordList210 = { StringResolver.GetString(-322646312), StringResolver.GetString(-322646273), StringResolver.GetString(-322495517), StringResolver.GetString(-322496516), StringResolver.GetString(-322646302), StringResolver.GetString(-322646519) };
    private static readonly string[] s_keywordList211 = { StringResolver.GetString(-322491668), StringResolver.GetString(-322494227), StringResolver.GetString(-322494146), StringResolver.GetString(-322496399), StringResolver.GetString(-322495517), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322495734), StringResolver.GetString(-322495690), StringResolver.GetString(-322495707), StringResolver.GetString(-322646302), StringResolver.GetString(-322646484), StringResolver.GetString(-322492651), StringResolver.GetString(-322496594), StringResolver.GetString(-322496557), StringResolver.GetString(-322646437), StringResolver.GetString(-322646405), StringResolver.GetString(-322649708), StringResolver.GetString(-322649676), StringResolver.GetString(-322496537) };
    private static readonly string[] s_keywordList212 = { StringResolver.GetString(-322649647), StringResolver.GetString(-322491668), StringResolver.GetString(-322521988), StringResolver.GetString(-322637608), StringResolver.GetString(-322649609), StringResolver.GetString(-322492530), StringResolver.GetString(-322495400), StringResolver.GetString(-322494146), StringResolver.GetString(-322649834) };
    private static readonly string[] s_keywordList213 = { StringResolver.GetString(-322649851), StringResolver.GetString(-322649807), StringResolver.GetString(-322521988), StringResolver.GetString(-322528240), StringResolver.GetString(-322649824) };
    private static readonly string[] s_keywordList214 = { StringResolver.GetString(-322494227), StringResolver.GetString(-322494435), StringResolver.GetString(-322649647) };
    private static readonly string[] s_keywordList215 = { StringResolver.GetString(-322494227), StringResolver.GetString(-322493444), StringResolver.GetString(-322649777), StringResolver.GetString(-322649736), StringResolver.GetString(-322649754) };
    private static readonly string[] s_keywordList216 = { StringResolver.GetString(-322494227), StringResolver.GetString(-322649974), StringResolver.GetString(-322649647), StringResolver.GetString(-322494013), StringResolver.GetString(-322649932), StringResolver.GetString(-322649896), StringResolver.GetString(-322649863), StringResolver.GetString(-322650081), StringResolver.GetString(-322650100), StringResolver.GetString(-322650058), StringResolver.GetString(-322650079), StringResolver.GetString(-322650038), StringResolver.GetString(-322650002), StringResolver.GetString(-322492530), StringResolver.GetString(-322649188) };
    private static readonly string[] s_keywordList217 = { StringResolver.GetString(-322649209), StringResolver.GetString(-322649162), StringResolver.GetString(-322649121), StringResolver.GetString(-322523056), StringResolver.GetString(-322649139), StringResolver.GetString(-322493220), StringResolver.GetString(-322494107) };
    private static readonly string[] s_keywordList218 = { StringResolver.GetString(-322649091), StringResolver.GetString(-322491668) };
    private static readonly string[] s_keywordList219 = { StringResolver.GetString(-322649091), StringResolver.GetString(-322491668) };
    private static readonly string[] s_keywordList220 = { StringResolver.GetString(-322491849), StringResolver.GetString(-322649104), StringResolver.GetString(-322649316), StringResolver.GetString(-322528240) };
    private static readonly string[] s_keywordList221 = { StringResolver.GetString(-322650002), StringResolver.GetString(-322491668), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322494362) };
    private static readonly string[] s_keywordList222 = { StringResolver.GetString(-322650002), StringResolver.GetString(-322649336), StringResolver.GetString(-322527057), StringResolver.GetString(-322649736) };
    private static readonly string[] s_keywordList223 = { StringResolver.GetString(-322649336), StringResolver.GetString(-322649736) };
    private static readonly string[] s_keywordList224 = { StringResolver.GetString(-322494227), StringResolver.GetString(-322649285), StringResolver.GetString(-322493444), StringResolver.GetString(-322649307) };
    private static readonly string[] s_keywordList225 = { StringResolver.GetString(-322494227), StringResolver.GetString(-322491668), StringResolver.GetString(-322494435), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322492514), StringResolver.GetString(-322492530), StringResolver.GetString(-322492486), StringResolver.GetString(-322492505), StringResolver.GetString(-322492464), StringResolver.GetString(-322492425), StringResolver.GetString(-322492443), StringResolver.GetString(-322492651), StringResolver.GetString(-322492669), StringResolver.GetString(-322492627), StringResolver.GetString(-322492585), StringResolver.GetString(-322492546), StringResolver.GetString(-322492561), StringResolver.GetString(-322649263), StringResolver.GetString(-322649223), StringResolver.GetString(-322649447), StringResolver.GetString(-322649468), StringResolver.GetString(-322649438) };
    private static readonly string[] s_keywordList226 = { StringResolver.GetString(-322491668), StringResolver.GetString(-322501900), StringResolver.GetString(-322494146), StringResolver.GetString(-322501918), StringResolver.GetString(-322502123), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322491771), StringResolver.GetString(-322498052), StringResolver.GetString(-322502143), StringResolver.GetString(-322649391), StringResolver.GetString(-322649404), StringResolver.GetString(-322649353), StringResolver.GetString(-322649573), StringResolver.GetString(-322649592), StringResolver.GetString(-322649554), StringResolver.GetString(-322649567), StringResolver.GetString(-322649532), StringResolver.GetString(-322649496), StringResolver.GetString(-322648691), StringResolver.GetString(-322648660), StringResolver.GetString(-322648621), StringResolver.GetString(-322648592), StringResolver.GetString(-322648810), StringResolver.GetString(-322648771) };
    private static readonly string[] s_keywordList227 = { StringResolver.GetString(-322494227), StringResolver.GetString(-322491668), StringResolver.GetString(-322493444), StringResolver.GetString(-322493460), StringResolver.GetString(-322493671), StringResolver.GetString(-322493692), StringResolver.GetString(-322526083), StringResolver.GetString(-322493643), StringResolver.GetString(-322493655), StringResolver.GetString(-322493614), StringResolver.GetString(-322493632), StringResolver.GetString(-322493587), StringResolver.GetString(-322493799), StringResolver.GetString(-322493817), StringResolver.GetString(-322493771), StringResolver.GetString(-322493791), StringResolver.GetString(-322493747), StringResolver.GetString(-322493711), StringResolver.GetString(-322493930), StringResolver.GetString(-322493890), StringResolver.GetString(-322493912), StringResolver.GetString(-322493872), StringResolver.GetString(-322493832), StringResolver.GetString(-322493851), StringResolver.GetString(-322493035), StringResolver.GetString(-322496415), StringResolver.GetString(-322495611), StringResolver.GetString(-322495948), StringResolver.GetString(-322495906), StringResolver.GetString(-322495931), StringResolver.GetString(-322495899), StringResolver.GetString(-322495100), StringResolver.GetString(-322496896), StringResolver.GetString(-322496848), StringResolver.GetString(-322496864), StringResolver.GetString(-322496815), StringResolver.GetString(-322496773), StringResolver.GetString(-322495582), StringResolver.GetString(-322495548), StringResolver.GetString(-322497004), StringResolver.GetString(-322648738), StringResolver.GetString(-322648753), StringResolver.GetString(-322437904), StringResolver.GetString(-322496594) };
    private static readonly string[] s_keywordList228 = { StringResolver.GetString(-322494227), StringResolver.GetString(-322494435), StringResolver.GetString(-322648711), StringResolver.GetString(-322493444), StringResolver.GetString(-322648733), StringResolver.GetString(-322648943), StringResolver.GetString(-322648903), StringResolver.GetString(-322648927), StringResolver.GetString(-322648890) };
    private static readonly string[] s_keywordList229 = { StringResolver.GetString(-322494227), StringResolver.GetString(-322491668), StringResolver.GetString(-322494435), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322492514), StringResolver.GetString(-322492530), StringResolver.GetString(-322492486), StringResolver.GetString(-322492505), StringResolver.GetString(-322492464), StringResolver.GetString(-322492425), StringResolver.GetString(-322492443), StringResolver.GetString(-322492651), StringResolver.GetString(-322492669), StringResolver.GetString(-322492627), StringResolver.GetString(-322492585), StringResolver.GetString(-322492546), StringResolver.GetString(-322492561), StringResolver.GetString(-322649263), StringResolver.GetString(-322649223), StringResolver.GetString(-322649447), StringResolver.GetString(-322649468) };
    private static readonly string[] s_keywordList230 = { StringResolver.GetString(-322494227), StringResolver.GetString(-322494435), StringResolver.GetString(-322491668), StringResolver.GetString(-322647289), StringResolver.GetString(-322648857), StringResolver.GetString(-322493159), StringResolver.GetString(-322491771), StringResolver.GetString(-322498052), StringResolver.GetString(-322490394), StringResolver.GetString(-322649070), StringResolver.GetString(-322649028), StringResolver.GetString(-322490893), StringResolver.GetString(-322649053) };
    private static readonly string[] s_keywordList231 = { StringResolver.GetString(-322493055), StringResolver.GetString(-322494227), StringResolver.GetString(-322494435), StringResolver.GetString(-322493159), StringResolver.GetString(-322649008), StringResolver.GetString(-322648969), StringResolver.GetString(-322648169), StringResolver.GetString(-322493012), StringResolver.GetString(-322529099), StringResolver.GetString(-322492777), StringResolver.GetString(-322492738), StringResolver.GetString(-322649468) };
    private static readonly string[] s_keywordList232 = { StringResolver.GetString(-322491668), StringResolver.GetString(-322494227), StringResolver.GetString(-322494146), StringResolver.GetString(-322496399), StringResolver.GetString(-322495517), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322495734), StringResolver.GetString(-322495690), StringResolver.GetString(-322495707), StringResolver.GetString(-322648190), StringResolver.GetString(-322648146), StringResolver.GetString(-322647427), StringResolver.GetString(-322648105), StringResolver.GetString(-322496055), StringResolver.GetString(-322496015) };
    private static readonly string[] s_keywordList233 = { StringResolver.GetString(-322491668), StringResolver.GetString(-322494227), StringResolver.GetString(-322494146), StringResolver.GetString(-322496399), StringResolver.GetString(-322495517), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322495734), StringResolver.GetString(-322495690), StringResolver.GetString(-322495707), StringResolver.GetString(-322649974), StringResolver.GetString(-322496537) };
    private static readonly string[] s_keywordList234 = { StringResolver.GetString(-322648127), StringResolver.GetString(-322494653), StringResolver.GetString(-322499973), StringResolver.GetString(-322499992), StringResolver.GetString(-322499182) };
    private static readonly string[] s_keywordList235 = { StringResolver.GetString(-322494227), StringResolver.GetString(-322493444), StringResolver.GetString(-322648078), StringResolver.GetString(-322494383), StringResolver.GetString(-322648096), StringResolver.GetString(-322502359), StringResolver.GetString(-322497573) };
    private static readonly string[] s_keywordList236 = { StringResolver.GetString(-322494227), StringResolver.GetString(-322648314), StringResolver.GetString(-322523003), StringResolver.GetString(-322648268), StringResolver.GetString(-322648234), StringResolver.GetString(-322494383), StringResolver.GetString(-322648096), StringResolver.GetString(-322502359), StringResolver.GetString(-322497573) };
    private static readonly string[] s_keywordList237 = { StringResolver.GetString(-322648255), StringResolver.GetString(-322648207), StringResolver.GetString(-322648426), StringResolver.GetString(-322648387), StringResolver.GetString(-322491804) };
    private static readonly string[] s_keywordList238 = { StringResolver.GetString(-322494146), StringResolver.GetString(-322494835), StringResolver.GetString(-322491668), StringResolver.GetString(-322527940), StringResolver.GetString(-322528104) };
    private static readonly string[] s_keywordList239 = { StringResolver.GetString(-322494227), StringResolver.GetString(-322491668), StringResolver.GetString(-322493444), StringResolver.GetString(-322494227), StringResolver.GetString(-322491668), StringResolver.GetString(-322493444), StringResolver.GetString(-322493460), StringResolver.GetString(-322493671), StringResolver.GetString(-322493692), StringResolver.GetString(-322526083), StringResolver.GetString(-322493643), StringResolver.GetString(-322493655), StringResolver.GetString(-322493614), StringResolver.GetString(-322493632), StringResolver.GetString(-322493587), StringResolver.GetString(-322493799), StringResolver.GetString(-322493817), StringResolver.GetString(-322493771), StringResolver.GetString(-322493791), StringResolver.GetString(-322493747), StringResolver.GetString(-322493711), StringResolver.GetString(-322493930), StringResolver.GetString(-322493890), StringResolver.GetString(-322493912), StringResolver.GetString(-322493872), StringResolver.GetString(-322493832), StringResolver.GetString(-322493851), StringResolver.GetString(-322493035), StringResolver.GetString(-322496415), StringResolver.GetString(-322495611), StringResolver.GetString(-322495948), StringResolver.GetString(-322495906), StringResolver.GetString(-322495931), StringResolver.GetString(-322495899), StringResolver.GetString(-322495100), StringResolver.GetString(-322496896), StringResolver.GetString(-322496848), StringResolver.GetString(-322496864), StringResolver.GetString(-322496815), StringResolver.GetString(-322496773), StringResolver.GetString(-322495582), StringResolver.GetString(-322495548), StringResolver.GetString(-322497004), StringResolver.GetString(-322496848), StringResolver.GetString(-322648405), StringResolver.GetString(-322496415) };
    private static readonly string[] s_keywordList240 = { StringResolver.GetString(-322491849), StringResolver.GetString(-322495400), StringResolver.GetString(-322498656), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322492530), StringResolver.GetString(-322491668), StringResolver.GetString(-322494022), StringResolver.GetString(-322491771), StringResolver.GetString(-322498052), StringResolver.GetString(-322498608), StringResolver.GetString(-322498617), StringResolver.GetString(-322498570), StringResolver.GetString(-322498581), StringResolver.GetString(-322498800), StringResolver.GetString(-322493851), StringResolver.GetString(-322498753), StringResolver.GetString(-322498777), StringResolver.GetString(-322498738), StringResolver.GetString(-322498689), StringResolver.GetString(-322498706), StringResolver.GetString(-322498918), StringResolver.GetString(-322498937), StringResolver.GetString(-322498901), StringResolver.GetString(-322498868), StringResolver.GetString(-322498831), StringResolver.GetString(-322499046), StringResolver.GetString(-322499071), StringResolver.GetString(-322499029), StringResolver.GetString(-322498993), StringResolver.GetString(-322499881) };
    private static readonly string[] s_keywordList241 = { StringResolver.GetString(-322499881), StringResolver.GetString(-322635389) };
    private static readonly string[] s_keywordList242 = { StringResolver.GetString(-322494227), StringResolver.GetString(-322648366), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322499309) };
    private static readonly string[] s_keywordList243 = { StringResolver.GetString(-322648322), StringResolver.GetString(-322493912) };
    private static readonly string[] s_keywordList244 = { StringResolver.GetString(-322494227), StringResolver.GetString(-322495279) };
    private static readonly string[] s_keywordList245 = { StringResolver.GetString(-322494227), StringResolver.GetString(-322648344), StringResolver.GetString(-322491668), StringResolver.GetString(-322495829), StringResolver.GetString(-322493460), StringResolver.GetString(-322493671), StringResolver.GetString(-322493692), StringResolver.GetString(-322526083), StringResolver.GetString(-322493643), StringResolver.GetString(-322495786), StringResolver.GetString(-322495802) };
    private static readonly string[] s_keywordList246 = { StringResolver.GetString(-322494227), StringResolver.GetString(-322648344), StringResolver.GetString(-322524600) };
    private static readonly string[] s_keywordList247 = { StringResolver.GetString(-322491668), StringResolver.GetString(-322494227), StringResolver.GetString(-322494146), StringResolver.GetString(-322496399), StringResolver.GetString(-322495517), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322495734), StringResolver.GetString(-322495690), StringResolver.GetString(-322495707) };
    private static readonly string[] s_keywordList248 = { StringResolver.GetString(-322491849), StringResolver.GetString(-322494342), StringResolver.GetString(-322648127), StringResolver.GetString(-322648557), StringResolver.GetString(-322648574), StringResolver.GetString(-322491003), StringResolver.GetString(-322494107) };
    private static readonly string[] s_keywordList249 = { StringResolver.GetString(-322494227), StringResolver.GetString(-322491668), StringResolver.GetString(-322495829), StringResolver.GetString(-322493460), StringResolver.GetString(-322493671), StringResolver.GetString(-322493692), StringResolver.GetString(-322526083), StringResolver.GetString(-322493643), StringResolver.GetString(-322495786), StringResolver.GetString(-322495802), StringResolver.GetString(-322495758), StringResolver.GetString(-322493890), StringResolver.GetString(-322495974), StringResolver.GetString(-322493912), StringResolver.GetString(-322495994), StringResolver.GetString(-322493614), StringResolver.GetString(-322495948), StringResolver.GetString(-322495906), StringResolver.GetString(-322495931), StringResolver.GetString(-322495899), StringResolver.GetString(-322495100) };
    private static readonly string[] s_keywordList250 = { StringResolver.GetString(-322494227), StringResolver.GetString(-322495829), StringResolver.GetString(-322493671) };
    private static readonly string[] s_keywordList251 = { StringResolver.GetString(-322494227), StringResolver.GetString(-322495829), StringResolver.GetString(-322493912) };
    private static readonly string[] s_keywordList252 = { StringResolver.GetString(-322491668), StringResolver.GetString(-322648523), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322648541), StringResolver.GetString(-322648492), StringResolver.GetString(-322499736), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804) };
    private static readonly string[] s_keywordList253 = { StringResolver.GetString(-322648523), StringResolver.GetString(-322495829), StringResolver.GetString(-322493460), StringResolver.GetString(-322493692), StringResolver.GetString(-322526083), StringResolver.GetString(-322493643), StringResolver.GetString(-322493655), StringResolver.GetString(-322493671) };
    private static readonly string[] s_keywordList254 = { StringResolver.GetString(-322648523), StringResolver.GetString(-322648458), StringResolver.GetString(-322495829), StringResolver.GetString(-322506442) };
    private static readonly string[] s_keywordList255 = { StringResolver.GetString(-322491668), StringResolver.GetString(-322492530), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322637608), StringResolver.GetString(-322499736), StringResolver.GetString(-322648523) };
    private static readonly string[] s_keywordList256 = { StringResolver.GetString(-322493055), StringResolver.GetString(-322494227), StringResolver.GetString(-322494435), StringResolver.GetString(-322493159), StringResolver.GetString(-322493012), StringResolver.GetString(-322529099), StringResolver.GetString(-322648476), StringResolver.GetString(-322492777), StringResolver.GetString(-322492738) };
    private static readonly string[] s_keywordList257 = { StringResolver.GetString(-322494227), StringResolver.GetString(-322493444), StringResolver.GetString(-322651770) };
    private static readonly string[] s_keywordList258 = { StringResolver.GetString(-322491668), StringResolver.GetString(-322651731), StringResolver.GetString(-322651685), StringResolver.GetString(-322494227), StringResolver.GetString(-322651710), StringResolver.GetString(-322651668) };
    private static readonly string[] s_keywordList259 = { StringResolver.GetString(-322651880), StringResolver.GetString(-322491668), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322492651), StringResolver.GetString(-322651900), StringResolver.GetString(-322651851), StringResolver.GetString(-322651870), StringResolver.GetString(-322651828), StringResolver.GetString(-322651786), StringResolver.GetString(-322506695), StringResolver.GetString(-322651804) };
    private static readonly string[] s_keywordList260 = { StringResolver.GetString(-322491668), StringResolver.GetString(-322494227), StringResolver.GetString(-322494146), StringResolver.GetString(-322496399), StringResolver.GetString(-322495517), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322495734), StringResolver.GetString(-322495690), StringResolver.GetString(-322495707), StringResolver.GetString(-322652008), StringResolver.GetString(-322652029), StringResolver.GetString(-322651995), StringResolver.GetString(-322651963) };
    private static readonly string[] s_keywordList261 = { StringResolver.GetString(-322651930), StringResolver.GetString(-322652148), StringResolver.GetString(-322649736), StringResolver.GetString(-322645125), StringResolver.GetString(-322645143), StringResolver.GetString(-322494107), StringResolver.GetString(-322652102), StringResolver.GetString(-322652068), StringResolver.GetString(-322652036), StringResolver.GetString(-322652060), StringResolver.GetString(-322651252), StringResolver.GetString(-322497595) };
    private static readonly string[] s_keywordList262 = { StringResolver.GetString(-322651218), StringResolver.GetString(-322651232), StringResolver.GetString(-322651181), StringResolver.GetString(-322651137), StringResolver.GetString(-322635393), StringResolver.GetString(-322641992), StringResolver.GetString(-322644120), StringResolver.GetString(-322651160), StringResolver.GetString(-322651377), StringResolver.GetString(-322651335), StringResolver.GetString(-322651360), StringResolver.GetString(-322651315), StringResolver.GetString(-322651280), StringResolver.GetString(-322651498), StringResolver.GetString(-322651466), StringResolver.GetString(-322651437), StringResolver.GetString(-322651396), StringResolver.GetString(-322651619), StringResolver.GetString(-322640720), StringResolver.GetString(-322651585), StringResolver.GetString(-322651614), StringResolver.GetString(-322651578), StringResolver.GetString(-322651538), StringResolver.GetString(-322650733), StringResolver.GetString(-322650701), StringResolver.GetString(-322650680), StringResolver.GetString(-322650632) };
    private static readonly string[] s_keywordList263 = { StringResolver.GetString(-322650651), StringResolver.GetString(-322651218), StringResolver.GetString(-322650868), StringResolver.GetString(-322650819), StringResolver.GetString(-322650840), StringResolver.GetString(-322491771), StringResolver.GetString(-322498052), StringResolver.GetString(-322491500), StringResolver.GetString(-322650796) };
    private static readonly string[] s_keywordList264 = { StringResolver.GetString(-322650756), StringResolver.GetString(-322651232), StringResolver.GetString(-322651218), StringResolver.GetString(-322650977) };
    private static readonly string[] s_keywordList265 = { StringResolver.GetString(-322651232), StringResolver.GetString(-322651002), StringResolver.GetString(-322651930), StringResolver.GetString(-322494227), StringResolver.GetString(-322650958), StringResolver.GetString(-322642037), StringResolver.GetString(-322650915), StringResolver.GetString(-322650939), StringResolver.GetString(-322650909), StringResolver.GetString(-322651396), StringResolver.GetString(-322651619), StringResolver.GetString(-322640720), StringResolver.GetString(-322651078), StringResolver.GetString(-322651050), StringResolver.GetString(-322651024), StringResolver.GetString(-322651437), StringResolver.GetString(-322651585), StringResolver.GetString(-322651614), StringResolver.GetString(-322650228), StringResolver.GetString(-322650188), StringResolver.GetString(-322650147), StringResolver.GetString(-322650171), StringResolver.GetString(-322650134), StringResolver.GetString(-322650354), StringResolver.GetString(-322650317), StringResolver.GetString(-322650281), StringResolver.GetString(-322650248), StringResolver.GetString(-322650468), StringResolver.GetString(-322650495), StringResolver.GetString(-322650459) };
    private static readonly string[] s_keywordList266 = { StringResolver.GetString(-322650427), StringResolver.GetString(-322651232), StringResolver.GetString(-322650383), StringResolver.GetString(-322650597), StringResolver.GetString(-322650572), StringResolver.GetString(-322650550), StringResolver.GetString(-322528300), StringResolver.GetString(-322650515), StringResolver.GetString(-322524821), StringResolver.GetString(-322653797) };
    private static readonly string[] s_keywordList267 = { StringResolver.GetString(-322651002), StringResolver.GetString(-322653822), StringResolver.GetString(-322641932), StringResolver.GetString(-322653777), StringResolver.GetString(-322653747) };
    private static readonly string[] s_keywordList268 = { StringResolver.GetString(-322653709), StringResolver.GetString(-322653932), StringResolver.GetString(-322653890) };
    private static readonly string[] s_keywordList269 = { StringResolver.GetString(-322650977), StringResolver.GetString(-322653913), StringResolver.GetString(-322653863) };
    private static readonly string[] s_keywordList270 = { StringResolver.GetString(-322653884), StringResolver.GetString(-322651218), StringResolver.GetString(-322653841), StringResolver.GetString(-322654065), StringResolver.GetString(-322654024), StringResolver.GetString(-322653986), StringResolver.GetString(-322640720), StringResolver.GetString(-322654011), StringResolver.GetString(-322653972), StringResolver.GetString(-322654181), StringResolver.GetString(-322654201), StringResolver.GetString(-322654158), StringResolver.GetString(-322654175), StringResolver.GetString(-322654134), StringResolver.GetString(-322654087), StringResolver.GetString(-322654107), StringResolver.GetString(-322653296), StringResolver.GetString(-322653249), StringResolver.GetString(-322653272), StringResolver.GetString(-322653233), StringResolver.GetString(-322653197), StringResolver.GetString(-322653418), StringResolver.GetString(-322653379), StringResolver.GetString(-322653346), StringResolver.GetString(-322653374), StringResolver.GetString(-322653337), StringResolver.GetString(-322653557), StringResolver.GetString(-322653521), StringResolver.GetString(-322653487), StringResolver.GetString(-322653451), StringResolver.GetString(-322653674), StringResolver.GetString(-322653638), StringResolver.GetString(-322653602), StringResolver.GetString(-322653632), StringResolver.GetString(-322642875), StringResolver.GetString(-322642831), StringResolver.GetString(-322642020), StringResolver.GetString(-322653585), StringResolver.GetString(-322652776), StringResolver.GetString(-322642130), StringResolver.GetString(-322642143), StringResolver.GetString(-322642093), StringResolver.GetString(-322652790), StringResolver.GetString(-322652742), StringResolver.GetString(-322652710), StringResolver.GetString(-322652677), StringResolver.GetString(-322652901), StringResolver.GetString(-322652869), StringResolver.GetString(-322652839), StringResolver.GetString(-322652860), StringResolver.GetString(-322652816), StringResolver.GetString(-322653025), StringResolver.GetString(-322653046), StringResolver.GetString(-322653001), StringResolver.GetString(-322652969), StringResolver.GetString(-322652940), StringResolver.GetString(-322653164), StringResolver.GetString(-322653132), StringResolver.GetString(-322653091), StringResolver.GetString(-322653117), StringResolver.GetString(-322653080), StringResolver.GetString(-322652271), StringResolver.GetString(-322652236), StringResolver.GetString(-322652200), StringResolver.GetString(-322652163), StringResolver.GetString(-322652191), StringResolver.GetString(-322652411), StringResolver.GetString(-322652377), StringResolver.GetString(-322652346), StringResolver.GetString(-322652314), StringResolver.GetString(-322652535), StringResolver.GetString(-322652504), StringResolver.GetString(-322650977) };
    private static readonly string[] s_keywordList271 = { StringResolver.GetString(-322653841), StringResolver.GetString(-322490394), StringResolver.GetString(-322494463), StringResolver.GetString(-322524821) };
    private static readonly string[] s_keywordList272 = { StringResolver.GetString(-322652471), StringResolver.GetString(-322651218), StringResolver.GetString(-322653841), StringResolver.GetString(-322652427), StringResolver.GetString(-322652447), StringResolver.GetString(-322654065), StringResolver.GetString(-322654024), StringResolver.GetString(-322652666), StringResolver.GetString(-322652631), StringResolver.GetString(-322652598), StringResolver.GetString(-322652564), StringResolver.GetString(-322655855), StringResolver.GetString(-322655822), StringResolver.GetString(-322650977) };
    private static readonly string[] s_keywordList273 = { StringResolver.GetString(-322649188), StringResolver.GetString(-322655787), StringResolver.GetString(-322655747), StringResolver.GetString(-322493993), StringResolver.GetString(-322655769), StringResolver.GetString(-322491518) };
    private static readonly string[] s_keywordList274 = { StringResolver.GetString(-322649188), StringResolver.GetString(-322491668), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322494146) };
    private static readonly string[] s_keywordList275 = { StringResolver.GetString(-322655990), StringResolver.GetString(-322655949), StringResolver.GetString(-322646759) };
    private static readonly string[] s_keywordList276 = { StringResolver.GetString(-322494227), StringResolver.GetString(-322655990), StringResolver.GetString(-322655914), StringResolver.GetString(-322655874), StringResolver.GetString(-322655895), StringResolver.GetString(-322656113), StringResolver.GetString(-322656082), StringResolver.GetString(-322656044) };
    private static readonly string[] s_keywordList277 = { StringResolver.GetString(-322648255), StringResolver.GetString(-322648387), StringResolver.GetString(-322648207), StringResolver.GetString(-322491804) };
    private static readonly string[] s_keywordList278 = { StringResolver.GetString(-322491668), StringResolver.GetString(-322656064), StringResolver.GetString(-322494146), StringResolver.GetString(-322499919), StringResolver.GetString(-322500247), StringResolver.GetString(-322656032), StringResolver.GetString(-322656250) };
    private static readonly string[] s_keywordList279 = { StringResolver.GetString(-322656208), StringResolver.GetString(-322494013), StringResolver.GetString(-322656171) };
    private static readonly string[] s_keywordList280 = { StringResolver.GetString(-322656143), StringResolver.GetString(-322491668), StringResolver.GetString(-322655336), StringResolver.GetString(-322655358), StringResolver.GetString(-322655317), StringResolver.GetString(-322528240) };
    private static readonly string[] s_keywordList281 = { StringResolver.GetString(-322637850), StringResolver.GetString(-322491668), StringResolver.GetString(-322655273), StringResolver.GetString(-322655336), StringResolver.GetString(-322655295), StringResolver.GetString(-322655358), StringResolver.GetString(-322655258), StringResolver.GetString(-322655472), StringResolver.GetString(-322655434) };
    private static readonly string[] s_keywordList282 = { StringResolver.GetString(-322494336), StringResolver.GetString(-322491668), StringResolver.GetString(-322647911), StringResolver.GetString(-322655396), StringResolver.GetString(-322655369), StringResolver.GetString(-322655594), StringResolver.GetString(-322642093), StringResolver.GetString(-322655567), StringResolver.GetString(-322637850), StringResolver.GetString(-322656143), StringResolver.GetString(-322655530) };
    private static readonly string[] s_keywordList283 = { StringResolver.GetString(-322491668), StringResolver.GetString(-322655511), StringResolver.GetString(-322494146), StringResolver.GetString(-322499919), StringResolver.GetString(-322646632), StringResolver.GetString(-322500448), StringResolver.GetString(-322491677), StringResolver.GetString(-322655720) };
    private static readonly string[] s_keywordList284 = { StringResolver.GetString(-322500005), StringResolver.GetString(-322527719) };
    private static readonly string[] s_keywordList285 = { StringResolver.GetString(-322491668), StringResolver.GetString(-322494227), StringResolver.GetString(-322494146), StringResolver.GetString(-322496399), StringResolver.GetString(-322495517), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322495734), StringResolver.GetString(-322494013), StringResolver.GetString(-322496594), StringResolver.GetString(-322494999), StringResolver.GetString(-322655739) };
    private static readonly string[] s_keywordList286 = { StringResolver.GetString(-322494227), StringResolver.GetString(-322655708), StringResolver.GetString(-322655672), StringResolver.GetString(-322655629), StringResolver.GetString(-322654826), StringResolver.GetString(-322654845), StringResolver.GetString(-322654807), StringResolver.GetString(-322654759) };
    private static readonly string[] s_keywordList287 = { StringResolver.GetString(-322494227), StringResolver.GetString(-322494435), StringResolver.GetString(-322654782), StringResolver.GetString(-322521988), StringResolver.GetString(-322491668), StringResolver.GetString(-322654732), StringResolver.GetString(-322654748), StringResolver.GetString(-322654959), StringResolver.GetString(-322654920), StringResolver.GetString(-322654886), StringResolver.GetString(-322654852), StringResolver.GetString(-322654876), StringResolver.GetString(-322655104), StringResolver.GetString(-322493460), StringResolver.GetString(-322493671), StringResolver.GetString(-322493692), StringResolver.GetString(-322526083), StringResolver.GetString(-322493643), StringResolver.GetString(-322493655), StringResolver.GetString(-322655054) };
    private static readonly string[] s_keywordList288 = { StringResolver.GetString(-322527719), StringResolver.GetString(-322500005), StringResolver.GetString(-322500024), StringResolver.GetString(-322499309), StringResolver.GetString(-322527045), StringResolver.GetString(-322655071), StringResolver.GetString(-322655024), StringResolver.GetString(-322654981), StringResolver.GetString(-322525431), StringResolver.GetString(-322655007) };
    private static readonly string[] s_keywordList289 = { StringResolver.GetString(-322491668), StringResolver.GetString(-322494227), StringResolver.GetString(-322494146), StringResolver.GetString(-322496399), StringResolver.GetString(-322495517), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322495734), StringResolver.GetString(-322495690), StringResolver.GetString(-322495707), StringResolver.GetString(-322655215), StringResolver.GetString(-322523523), StringResolver.GetString(-322655169), StringResolver.GetString(-322655189), StringResolver.GetString(-322655145), StringResolver.GetString(-322655164), StringResolver.GetString(-322655116), StringResolver.GetString(-322493460), StringResolver.GetString(-322493671), StringResolver.GetString(-322526083), StringResolver.GetString(-322493643), StringResolver.GetString(-322465021), StringResolver.GetString(-322655131), StringResolver.GetString(-322654320) };
    private static readonly string[] s_keywordList290 = { StringResolver.GetString(-322494227), StringResolver.GetString(-322495279), StringResolver.GetString(-322495364), StringResolver.GetString(-322495383), StringResolver.GetString(-322495140) };
    private static readonly string[] s_keywordList291 = { StringResolver.GetString(-322654278), StringResolver.GetString(-322491668), StringResolver.GetString(-322499208), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322494146), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322654291), StringResolver.GetString(-322654246), StringResolver.GetString(-322499223), StringResolver.GetString(-322654268), StringResolver.GetString(-322499582) };
    private static readonly string[] s_keywordList292 = { StringResolver.GetString(-322654222), StringResolver.GetString(-322499105), StringResolver.GetString(-322499127), StringResolver.GetString(-322527719), StringResolver.GetString(-322500005), StringResolver.GetString(-322500024), StringResolver.GetString(-322499309), StringResolver.GetString(-322499326), StringResolver.GetString(-322499287), StringResolver.GetString(-322499246) };
    private static readonly string[] s_keywordList293 = { StringResolver.GetString(-322491668), StringResolver.GetString(-322654222), StringResolver.GetString(-322491828), StringResolver.GetString(-322654444), StringResolver.GetString(-322499223), StringResolver.GetString(-322654464) };
    private static readonly string[] s_keywordList294 = { StringResolver.GetString(-322491668), StringResolver.GetString(-322494227), StringResolver.GetString(-322647514), StringResolver.GetString(-322647467), StringResolver.GetString(-322647427), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322647443), StringResolver.GetString(-322646632), StringResolver.GetString(-322646654), StringResolver.GetString(-322494146) };
    private static readonly string[] s_keywordList295 = { StringResolver.GetString(-322494227), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322646565), StringResolver.GetString(-322646590) };
    private static readonly string[] s_keywordList296 = { StringResolver.GetString(-322499557), StringResolver.GetString(-322491336), StringResolver.GetString(-322491668), StringResolver.GetString(-322526034), StringResolver.GetString(-322526367) };
    private static readonly string[] s_keywordList297 = { StringResolver.GetString(-322499557), StringResolver.GetString(-322491336), StringResolver.GetString(-322491668), StringResolver.GetString(-322526034), StringResolver.GetString(-322526367), StringResolver.GetString(-322499582), StringResolver.GetString(-322499534) };
    private static readonly string[] s_keywordList298 = { StringResolver.GetString(-322499557), StringResolver.GetString(-322494227), StringResolver.GetString(-322491668), StringResolver.GetString(-322506442) };
    private static readonly string[] s_keywordList299 = { StringResolver.GetString(-322499557), StringResolver.GetString(-322491668), StringResolver.GetString(-322654415), StringResolver.GetString(-322654380), StringResolver.GetString(-322654348), StringResolver.GetString(-322654565), StringResolver.GetString(-322654584), StringResolver.GetString(-322654539), StringResolver.GetString(-322654503), StringResolver.GetString(-322654474), StringResolver.GetString(-322654496) };
    private static readonly string[] s_keywordList300 = { StringResolver.GetString(-322499557), StringResolver.GetString(-322500073), StringResolver.GetString(-322491668), StringResolver.GetString(-322526034), StringResolver.GetString(-322526367) };
    private static readonly string[] s_keywordList301 = { StringResolver.GetString(-322654278), StringResolver.GetString(-322491668), StringResolver.GetString(-322499208), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322494146), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322654291), StringResolver.GetString(-322654246), StringResolver.GetString(-322499223), StringResolver.GetString(-322654268), StringResolver.GetString(-322499582), StringResolver.GetString(-322654708), StringResolver.GetString(-322654664), StringResolver.GetString(-322654687), StringResolver.GetString(-322654639), StringResolver.GetString(-322654601), StringResolver.GetString(-322654621) };
    private static readonly string[] s_keywordList302 = { StringResolver.GetString(-322527719), StringResolver.GetString(-322500005), StringResolver.GetString(-322500024), StringResolver.GetString(-322499309), StringResolver.GetString(-322501167), StringResolver.GetString(-322501132), StringResolver.GetString(-322527940), StringResolver.GetString(-322501349), StringResolver.GetString(-322491771), StringResolver.GetString(-322498052) };
    private static readonly string[] s_keywordList303 = { StringResolver.GetString(-322491668), StringResolver.GetString(-322494146), StringResolver.GetString(-322494835), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322492651), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322657905), StringResolver.GetString(-322501502), StringResolver.GetString(-322499881), StringResolver.GetString(-322501333), StringResolver.GetString(-322501295) };
    private static readonly string[] s_keywordList304 = { StringResolver.GetString(-322635512), StringResolver.GetString(-322635472) };
    private static readonly string[] s_keywordList305 = { StringResolver.GetString(-322648255), StringResolver.GetString(-322491668), StringResolver.GetString(-322657869), StringResolver.GetString(-322657883), StringResolver.GetString(-322657836), StringResolver.GetString(-322638015), StringResolver.GetString(-322657854), StringResolver.GetString(-322657812), StringResolver.GetString(-322658018), StringResolver.GetString(-322658040), StringResolver.GetString(-322657996), StringResolver.GetString(-322658012), StringResolver.GetString(-322657978), StringResolver.GetString(-322657937), StringResolver.GetString(-322658160), StringResolver.GetString(-322658126), StringResolver.GetString(-322493655), StringResolver.GetString(-322658090), StringResolver.GetString(-322499736), StringResolver.GetString(-322658053), StringResolver.GetString(-322658074), StringResolver.GetString(-322634397), StringResolver.GetString(-322658286), StringResolver.GetString(-322658247), StringResolver.GetString(-322491804), StringResolver.GetString(-322658236) };
    private static readonly string[] s_keywordList306 = { StringResolver.GetString(-322494227), StringResolver.GetString(-322524600), StringResolver.GetString(-322496223), StringResolver.GetString(-322495014), StringResolver.GetString(-322495140) };
    private static readonly string[] s_keywordList307 = { StringResolver.GetString(-322494227), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322646608), StringResolver.GetString(-322646565), StringResolver.GetString(-322646590), StringResolver.GetString(-322658192), StringResolver.GetString(-322658205) };
    private static readonly string[] s_keywordList308 = { StringResolver.GetString(-322491668), StringResolver.GetString(-322494227), StringResolver.GetString(-322647514), StringResolver.GetString(-322647467), StringResolver.GetString(-322647427), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322495734), StringResolver.GetString(-322492651) };
    private static readonly string[] s_keywordList309 = { StringResolver.GetString(-322491668), StringResolver.GetString(-322501900), StringResolver.GetString(-322494146), StringResolver.GetString(-322501918), StringResolver.GetString(-322502123), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322491771), StringResolver.GetString(-322498052), StringResolver.GetString(-322502143), StringResolver.GetString(-322657387), StringResolver.GetString(-322657359), StringResolver.GetString(-322502019), StringResolver.GetString(-322502041), StringResolver.GetString(-322497230), StringResolver.GetString(-322501238), StringResolver.GetString(-322501199) };
    private static readonly string[] s_keywordList310 = { StringResolver.GetString(-322500247), StringResolver.GetString(-322648322), StringResolver.GetString(-322657325), StringResolver.GetString(-322657290) };
    private static readonly string[] s_keywordList311 = { StringResolver.GetString(-322491668), StringResolver.GetString(-322500247), StringResolver.GetString(-322494146) };
    private static readonly string[] s_keywordList312 = { StringResolver.GetString(-322500429), StringResolver.GetString(-322500247) };
    private static readonly string[] s_keywordList313 = { StringResolver.GetString(-322491668), StringResolver.GetString(-322648322), StringResolver.GetString(-322494146), StringResolver.GetString(-322657506), StringResolver.GetString(-322657521), StringResolver.GetString(-322493912) };
    private static readonly string[] s_keywordList314 = { StringResolver.GetString(-322491668), StringResolver.GetString(-322494227), StringResolver.GetString(-322494146), StringResolver.GetString(-322496399), StringResolver.GetString(-322495517), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322495734), StringResolver.GetString(-322495690), StringResolver.GetString(-322495707), StringResolver.GetString(-322657479), StringResolver.GetString(-322657497), StringResolver.GetString(-322495140), StringResolver.GetString(-322657462), StringResolver.GetString(-322657426), StringResolver.GetString(-322657641), StringResolver.GetString(-322657604), StringResolver.GetString(-322657629) };
    private static readonly string[] s_keywordList315 = { StringResolver.GetString(-322500429), StringResolver.GetString(-322657544) };
    private static readonly string[] s_keywordList316 = { StringResolver.GetString(-322491668), StringResolver.GetString(-322500429), StringResolver.GetString(-322494146), StringResolver.GetString(-322657544) };
    private static readonly string[] s_keywordList317 = { StringResolver.GetString(-322491668), StringResolver.GetString(-322501900), StringResolver.GetString(-322494146), StringResolver.GetString(-322501918), StringResolver.GetString(-322502123), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322491771), StringResolver.GetString(-322498052), StringResolver.GetString(-322502143), StringResolver.GetString(-322657565), StringResolver.GetString(-322657787), StringResolver.GetString(-322657756), StringResolver.GetString(-322657713), StringResolver.GetString(-322657673), StringResolver.GetString(-322656869), StringResolver.GetString(-322656840), StringResolver.GetString(-322656806), StringResolver.GetString(-322497820), StringResolver.GetString(-322656829), StringResolver.GetString(-322656784) };
    private static readonly string[] s_keywordList318 = { StringResolver.GetString(-322494227), StringResolver.GetString(-322491668), StringResolver.GetString(-322494435), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322492514), StringResolver.GetString(-322492530), StringResolver.GetString(-322492486), StringResolver.GetString(-322492505), StringResolver.GetString(-322492464), StringResolver.GetString(-322492425), StringResolver.GetString(-322492443), StringResolver.GetString(-322492651), StringResolver.GetString(-322492669), StringResolver.GetString(-322492627), StringResolver.GetString(-322492585), StringResolver.GetString(-322492546), StringResolver.GetString(-322492561), StringResolver.GetString(-322649263), StringResolver.GetString(-322649223), StringResolver.GetString(-322649447), StringResolver.GetString(-322649468), StringResolver.GetString(-322656993), StringResolver.GetString(-322657020), StringResolver.GetString(-322656986) };
    private static readonly string[] s_keywordList319 = { StringResolver.GetString(-322494227), StringResolver.GetString(-322494435), StringResolver.GetString(-322656986), StringResolver.GetString(-322656948), StringResolver.GetString(-322656908), StringResolver.GetString(-322657124), StringResolver.GetString(-322657148), StringResolver.GetString(-322657108), StringResolver.GetString(-322657061), StringResolver.GetString(-322657085), StringResolver.GetString(-322657042), StringResolver.GetString(-322657258), StringResolver.GetString(-322657275), StringResolver.GetString(-322657235), StringResolver.GetString(-322657192), StringResolver.GetString(-322657216) };
    private static readonly string[] s_keywordList320 = { StringResolver.GetString(-322657173), StringResolver.GetString(-322656370), StringResolver.GetString(-322656325), StringResolver.GetString(-322656299), StringResolver.GetString(-322656257), StringResolver.GetString(-322656279) };
    private static readonly string[] s_keywordList321 = { StringResolver.GetString(-322527719), StringResolver.GetString(-322500005), StringResolver.GetString(-322494227), StringResolver.GetString(-322493444), StringResolver.GetString(-322656502), StringResolver.GetString(-322656464), StringResolver.GetString(-322656426), StringResolver.GetString(-322656444), StringResolver.GetString(-322656395) };
    private static readonly string[] s_keywordList322 = { StringResolver.GetString(-322656415), StringResolver.GetString(-322656630), StringResolver.GetString(-322656591), StringResolver.GetString(-322656551), StringResolver.GetString(-322656518), StringResolver.GetString(-322656742), StringResolver.GetString(-322656763), StringResolver.GetString(-322656727), StringResolver.GetString(-322656694), StringResolver.GetString(-322656659), StringResolver.GetString(-322659954), StringResolver.GetString(-322659917), StringResolver.GetString(-322656464), StringResolver.GetString(-322659873), StringResolver.GetString(-322659899), StringResolver.GetString(-322659856), StringResolver.GetString(-322508067), StringResolver.GetString(-322508079), StringResolver.GetString(-322659867), StringResolver.GetString(-322659867), StringResolver.GetString(-322660076), StringResolver.GetString(-322660089), StringResolver.GetString(-322660076), StringResolver.GetString(-322660089), StringResolver.GetString(-322660089), StringResolver.GetString(-322660076), StringResolver.GetString(-322660076), StringResolver.GetString(-322660076), StringResolver.GetString(-322660035), StringResolver.GetString(-322660052), StringResolver.GetString(-322508263), StringResolver.GetString(-322507368), StringResolver.GetString(-322534370), StringResolver.GetString(-322660064) };
    private static readonly string[] s_keywordList323 = { StringResolver.GetString(-322491668), StringResolver.GetString(-322494146), StringResolver.GetString(-322494835), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322492651), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322657905), StringResolver.GetString(-322501502), StringResolver.GetString(-322499881), StringResolver.GetString(-322501333), StringResolver.GetString(-322501295), StringResolver.GetString(-322660016), StringResolver.GetString(-322659976), StringResolver.GetString(-322660196) };
    private static readonly string[] s_keywordList324 = { StringResolver.GetString(-322494227), StringResolver.GetString(-322524600), StringResolver.GetString(-322496223), StringResolver.GetString(-322495014), StringResolver.GetString(-322494977), StringResolver.GetString(-322494999), StringResolver.GetString(-322495221), StringResolver.GetString(-322495177), StringResolver.GetString(-322495140), StringResolver.GetString(-322495106), StringResolver.GetString(-322660216), StringResolver.GetString(-322660172) };
    private static readonly string[] s_keywordList325 = { StringResolver.GetString(-322494227), StringResolver.GetString(-322491668), StringResolver.GetString(-322660190), StringResolver.GetString(-322649447), StringResolver.GetString(-322660139), StringResolver.GetString(-322660160), StringResolver.GetString(-322492546), StringResolver.GetString(-322492561), StringResolver.GetString(-322660113), StringResolver.GetString(-322660326), StringResolver.GetString(-322660345), StringResolver.GetString(-322660310), StringResolver.GetString(-322660276), StringResolver.GetString(-322660245) };
    private static readonly string[] s_keywordList326 = { StringResolver.GetString(-322494227), StringResolver.GetString(-322660190), StringResolver.GetString(-322659429), StringResolver.GetString(-322493444) };
    private static readonly string[] s_keywordList327 = { StringResolver.GetString(-322491668), StringResolver.GetString(-322494146), StringResolver.GetString(-322659451), StringResolver.GetString(-322490913), StringResolver.GetString(-322490957), StringResolver.GetString(-322494624), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322648574), StringResolver.GetString(-322659412), StringResolver.GetString(-322494769), StringResolver.GetString(-322494725), StringResolver.GetString(-322494951) };
    private static readonly string[] s_keywordList328 = { StringResolver.GetString(-322491668), StringResolver.GetString(-322494227), StringResolver.GetString(-322494146), StringResolver.GetString(-322496399), StringResolver.GetString(-322495517), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322495734), StringResolver.GetString(-322495690), StringResolver.GetString(-322495707), StringResolver.GetString(-322659367) };
    private static readonly string[] s_keywordList329 = { StringResolver.GetString(-322659392), StringResolver.GetString(-322659339), StringResolver.GetString(-322498608), StringResolver.GetString(-322659353), StringResolver.GetString(-322498570), StringResolver.GetString(-322494107), StringResolver.GetString(-322659559), StringResolver.GetString(-322644191), StringResolver.GetString(-322491668), StringResolver.GetString(-322659572) };
    private static readonly string[] s_keywordList330 = { StringResolver.GetString(-322637913), StringResolver.GetString(-322637896), StringResolver.GetString(-322637882), StringResolver.GetString(-322659521), StringResolver.GetString(-322644191), StringResolver.GetString(-322659533), StringResolver.GetString(-322492714), StringResolver.GetString(-322637866), StringResolver.GetString(-322638748), StringResolver.GetString(-322659550), StringResolver.GetString(-322659502), StringResolver.GetString(-322659516), StringResolver.GetString(-322659463), StringResolver.GetString(-322494107), StringResolver.GetString(-322659482), StringResolver.GetString(-322659687), StringResolver.GetString(-322659705), StringResolver.GetString(-322659659), StringResolver.GetString(-322659675), StringResolver.GetString(-322659630), StringResolver.GetString(-322528281) };
    private static readonly string[] s_keywordList331 = { StringResolver.GetString(-322527940), StringResolver.GetString(-322531264), StringResolver.GetString(-322659643), StringResolver.GetString(-322494107), StringResolver.GetString(-322491668), StringResolver.GetString(-322494089), StringResolver.GetString(-322659592), StringResolver.GetString(-322524600) };
    private static readonly string[] s_keywordList332 = { StringResolver.GetString(-322491668), StringResolver.GetString(-322531264), StringResolver.GetString(-322492766), StringResolver.GetString(-322659613), StringResolver.GetString(-322659822), StringResolver.GetString(-322530533), StringResolver.GetString(-322659838), StringResolver.GetString(-322659786), StringResolver.GetString(-322659797), StringResolver.GetString(-322659745), StringResolver.GetString(-322659759), StringResolver.GetString(-322659774), StringResolver.GetString(-322659723), StringResolver.GetString(-322659737), StringResolver.GetString(-322658922), StringResolver.GetString(-322644153), StringResolver.GetString(-322658933), StringResolver.GetString(-322658886), StringResolver.GetString(-322525701), StringResolver.GetString(-322658900), StringResolver.GetString(-322494107), StringResolver.GetString(-322527940), StringResolver.GetString(-322658854), StringResolver.GetString(-322658867), StringResolver.GetString(-322658820), StringResolver.GetString(-322493643), StringResolver.GetString(-322658829), StringResolver.GetString(-322658848), StringResolver.GetString(-322659055), StringResolver.GetString(-322659010) };
    private static readonly string[] s_keywordList333 = { StringResolver.GetString(-322531264), StringResolver.GetString(-322644153), StringResolver.GetString(-322659797), StringResolver.GetString(-322494107), StringResolver.GetString(-322659026), StringResolver.GetString(-322659038), StringResolver.GetString(-322527057), StringResolver.GetString(-322644104), StringResolver.GetString(-322658987), StringResolver.GetString(-322485784) };
    private static readonly string[] s_keywordList334 = { StringResolver.GetString(-322506442), StringResolver.GetString(-322659006), StringResolver.GetString(-322524821), StringResolver.GetString(-322494107) };
    private static readonly string[] s_keywordList335 = { StringResolver.GetString(-322658953), StringResolver.GetString(-322531264), StringResolver.GetString(-322659797), StringResolver.GetString(-322658967), StringResolver.GetString(-322494107), StringResolver.GetString(-322659174), StringResolver.GetString(-322659188) };
    private static readonly string[] s_keywordList336 = { StringResolver.GetString(-322506442), StringResolver.GetString(-322659006), StringResolver.GetString(-322524821), StringResolver.GetString(-322494107) };
    private static readonly string[] s_keywordList337 = { StringResolver.GetString(-322491668), StringResolver.GetString(-322644191), StringResolver.GetString(-322494835), StringResolver.GetString(-322526341), StringResolver.GetString(-322494107), StringResolver.GetString(-322659200), StringResolver.GetString(-322492915), StringResolver.GetString(-322659774), StringResolver.GetString(-322496042), StringResolver.GetString(-322659150), StringResolver.GetString(-322659572), StringResolver.GetString(-322528240) };
    private static readonly string[] s_keywordList338 = { StringResolver.GetString(-322531264), StringResolver.GetString(-322659166), StringResolver.GetString(-322644153), StringResolver.GetString(-322659114), StringResolver.GetString(-322494107), StringResolver.GetString(-322659130), StringResolver.GetString(-322659080), StringResolver.GetString(-322659094), StringResolver.GetString(-322659302), StringResolver.GetString(-322659313), StringResolver.GetString(-322659265) };
    private static readonly string[] s_keywordList339 = { StringResolver.GetString(-322491668), StringResolver.GetString(-322498608), StringResolver.GetString(-322530660), StringResolver.GetString(-322531285), StringResolver.GetString(-322494107), StringResolver.GetString(-322659279), StringResolver.GetString(-322659295) };
    private static readonly string[] s_keywordList340 = { StringResolver.GetString(-322659339), StringResolver.GetString(-322659245), StringResolver.GetString(-322494107), StringResolver.GetString(-322659263) };
    private static readonly string[] s_keywordList341 = { StringResolver.GetString(-322659392), StringResolver.GetString(-322659339), StringResolver.GetString(-322498608), StringResolver.GetString(-322659353), StringResolver.GetString(-322498570), StringResolver.GetString(-322494107), StringResolver.GetString(-322659559), StringResolver.GetString(-322491668), StringResolver.GetString(-322659572) };
    private static readonly string[] s_keywordList342 = { StringResolver.GetString(-322658953), StringResolver.GetString(-322659215), StringResolver.GetString(-322659230), StringResolver.GetString(-322658409), StringResolver.GetString(-322658422), StringResolver.GetString(-322658431) };
    private static readonly string[] s_keywordList343 = { StringResolver.GetString(-322492866), StringResolver.GetString(-322491668), StringResolver.GetString(-322494107), StringResolver.GetString(-322521988) };
    private static readonly string[] s_keywordList344 = { StringResolver.GetString(-322531264), StringResolver.GetString(-322494107), StringResolver.GetString(-322531297), StringResolver.GetString(-322658379), StringResolver.GetString(-322658391), StringResolver.GetString(-322658340), StringResolver.GetString(-322658351), StringResolver.GetString(-322659339), StringResolver.GetString(-322658366), StringResolver.GetString(-322659774), StringResolver.GetString(-322658313), StringResolver.GetString(-322658326), StringResolver.GetString(-322658529), StringResolver.GetString(-322658545), StringResolver.GetString(-322658497), StringResolver.GetString(-322658513), StringResolver.GetString(-322658527), StringResolver.GetString(-322658477), StringResolver.GetString(-322658436), StringResolver.GetString(-322658454), StringResolver.GetString(-322658662), StringResolver.GetString(-322658675), StringResolver.GetString(-322658687), StringResolver.GetString(-322658639), StringResolver.GetString(-322530332), StringResolver.GetString(-322491668), StringResolver.GetString(-322658656), StringResolver.GetString(-322658605), StringResolver.GetString(-322529099) };
    private static readonly string[] s_keywordList345 = { StringResolver.GetString(-322531264), StringResolver.GetString(-322658379), StringResolver.GetString(-322659797), StringResolver.GetString(-322658431) };
    private static readonly string[] s_keywordList346 = { StringResolver.GetString(-322659516), StringResolver.GetString(-322659463), StringResolver.GetString(-322658620), StringResolver.GetString(-322658572), StringResolver.GetString(-322491668), StringResolver.GetString(-322521302), StringResolver.GetString(-322526574), StringResolver.GetString(-322658586), StringResolver.GetString(-322520627), StringResolver.GetString(-322649091), StringResolver.GetString(-322658796) };
    private static readonly string[] s_keywordList347 = { StringResolver.GetString(-322658812), StringResolver.GetString(-322658761), StringResolver.GetString(-322658775), StringResolver.GetString(-322658730), StringResolver.GetString(-322658743), StringResolver.GetString(-322658695), StringResolver.GetString(-322658711), StringResolver.GetString(-322661992), StringResolver.GetString(-322662005), StringResolver.GetString(-322661958), StringResolver.GetString(-322661973), StringResolver.GetString(-322661928), StringResolver.GetString(-322661948), StringResolver.GetString(-322661901), StringResolver.GetString(-322661918), StringResolver.GetString(-322662123), StringResolver.GetString(-322662143), StringResolver.GetString(-322662103) };
    private static readonly string[] s_keywordList348 = { StringResolver.GetString(-322494835), StringResolver.GetString(-322494107), StringResolver.GetString(-322662066), StringResolver.GetString(-322662017), StringResolver.GetString(-322662036), StringResolver.GetString(-322662242), StringResolver.GetString(-322662253), StringResolver.GetString(-322662265), StringResolver.GetString(-322662220), StringResolver.GetString(-322662236), StringResolver.GetString(-322491668), StringResolver.GetString(-322662190), StringResolver.GetString(-322526155), StringResolver.GetString(-322527057), StringResolver.GetString(-322662201), StringResolver.GetString(-322662153), StringResolver.GetString(-322662169), StringResolver.GetString(-322662378), StringResolver.GetString(-322662394), StringResolver.GetString(-322662343), StringResolver.GetString(-322662360), StringResolver.GetString(-322662316), StringResolver.GetString(-322662334), StringResolver.GetString(-322662285), StringResolver.GetString(-322661474), StringResolver.GetString(-322661490), StringResolver.GetString(-322661442), StringResolver.GetString(-322661458) };
    private static readonly string[] s_keywordList349 = { StringResolver.GetString(-322661410), StringResolver.GetString(-322661426) };
    private static readonly string[] s_keywordList350 = { StringResolver.GetString(-322659188), StringResolver.GetString(-322494140), StringResolver.GetString(-322661439), StringResolver.GetString(-322494089), StringResolver.GetString(-322658796) };
    private static readonly string[] s_keywordList351 = { StringResolver.GetString(-322491668), StringResolver.GetString(-322531264), StringResolver.GetString(-322492766), StringResolver.GetString(-322492714), StringResolver.GetString(-322492724), StringResolver.GetString(-322494107), StringResolver.GetString(-322492733), StringResolver.GetString(-322492691), StringResolver.GetString(-322492900), StringResolver.GetString(-322492915), StringResolver.GetString(-322492866), StringResolver.GetString(-322492880), StringResolver.GetString(-322492895), StringResolver.GetString(-322527940), StringResolver.GetString(-322492856), StringResolver.GetString(-322492805), StringResolver.GetString(-322492819), StringResolver.GetString(-322496100), StringResolver.GetString(-322528240), StringResolver.GetString(-322496114), StringResolver.GetString(-322496128), StringResolver.GetString(-322496078), StringResolver.GetString(-322496092), StringResolver.GetString(-322496042), StringResolver.GetString(-322524775) };
    private static readonly string[] s_keywordList352 = { StringResolver.GetString(-322661390), StringResolver.GetString(-322661403), StringResolver.GetString(-322661613), StringResolver.GetString(-322661631), StringResolver.GetString(-322494107), StringResolver.GetString(-322661584) };
    private static readonly string[] s_keywordList353 = { StringResolver.GetString(-322491572), StringResolver.GetString(-322491295), StringResolver.GetString(-322490441), StringResolver.GetString(-322661599), StringResolver.GetString(-322661554) };
    private static readonly string[] s_keywordList354 = { StringResolver.GetString(-322531264), StringResolver.GetString(-322661506), StringResolver.GetString(-322661520), StringResolver.GetString(-322661534), StringResolver.GetString(-322661737), StringResolver.GetString(-322661752), StringResolver.GetString(-322661699), StringResolver.GetString(-322661714), StringResolver.GetString(-322661725), StringResolver.GetString(-322661676), StringResolver.GetString(-322661687) };
    private static readonly string[] s_keywordList355 = { StringResolver.GetString(-322638034), StringResolver.GetString(-322661638), StringResolver.GetString(-322661647), StringResolver.GetString(-322661661), StringResolver.GetString(-322661870), StringResolver.GetString(-322661883), StringResolver.GetString(-322661840), StringResolver.GetString(-322644191), StringResolver.GetString(-322492714), StringResolver.GetString(-322647279), StringResolver.GetString(-322661793), StringResolver.GetString(-322661811), StringResolver.GetString(-322644664), StringResolver.GetString(-322661764), StringResolver.GetString(-322661779), StringResolver.GetString(-322661792), StringResolver.GetString(-322494107), StringResolver.GetString(-322494835), StringResolver.GetString(-322660976), StringResolver.GetString(-322644631), StringResolver.GetString(-322660989), StringResolver.GetString(-322660943), StringResolver.GetString(-322644758), StringResolver.GetString(-322660953), StringResolver.GetString(-322660907), StringResolver.GetString(-322660925), StringResolver.GetString(-322660879), StringResolver.GetString(-322645217), StringResolver.GetString(-322641157), StringResolver.GetString(-322660896), StringResolver.GetString(-322661103), StringResolver.GetString(-322491526), StringResolver.GetString(-322644684) };
    private static readonly string[] s_keywordList356 = { StringResolver.GetString(-322531264), StringResolver.GetString(-322492714), StringResolver.GetString(-322527262), StringResolver.GetString(-322661120), StringResolver.GetString(-322527676), StringResolver.GetString(-322661520) };
    private static readonly string[] s_keywordList357 = { StringResolver.GetString(-322658953), StringResolver.GetString(-322659215), StringResolver.GetString(-322659230), StringResolver.GetString(-322661074), StringResolver.GetString(-322658351), StringResolver.GetString(-322661026), StringResolver.GetString(-322661040), StringResolver.GetString(-322661054), StringResolver.GetString(-322661003), StringResolver.GetString(-322661020), StringResolver.GetString(-322661224), StringResolver.GetString(-322661236), StringResolver.GetString(-322661248), StringResolver.GetString(-322661196), StringResolver.GetString(-322661208), StringResolver.GetString(-322661156), StringResolver.GetString(-322661168), StringResolver.GetString(-322661180), StringResolver.GetString(-322661128), StringResolver.GetString(-322661139), StringResolver.GetString(-322661346), StringResolver.GetString(-322661357), StringResolver.GetString(-322661372), StringResolver.GetString(-322661319), StringResolver.GetString(-322661334), StringResolver.GetString(-322661281), StringResolver.GetString(-322661293), StringResolver.GetString(-322661305), StringResolver.GetString(-322661253), StringResolver.GetString(-322661265), StringResolver.GetString(-322661277), StringResolver.GetString(-322660457), StringResolver.GetString(-322660469), StringResolver.GetString(-322660417), StringResolver.GetString(-322660429), StringResolver.GetString(-322660444), StringResolver.GetString(-322660391), StringResolver.GetString(-322660406), StringResolver.GetString(-322660353), StringResolver.GetString(-322660368), StringResolver.GetString(-322660379) };
    private static readonly string[] s_keywordList358 = { StringResolver.GetString(-322660586), StringResolver.GetString(-322660605), StringResolver.GetString(-322494107), StringResolver.GetString(-322494835), StringResolver.GetString(-322661584) };
    private static readonly string[] s_keywordList359 = { StringResolver.GetString(-322660564), StringResolver.GetString(-322660576), StringResolver.GetString(-322660528), StringResolver.GetString(-322660542), StringResolver.GetString(-322660493), StringResolver.GetString(-322660706), StringResolver.GetString(-322638015), StringResolver.GetString(-322660721), StringResolver.GetString(-322660680), StringResolver.GetString(-322660695), StringResolver.GetString(-322660647), StringResolver.GetString(-322657812), StringResolver.GetString(-322660663), StringResolver.GetString(-322660620), StringResolver.GetString(-322660639), StringResolver.GetString(-322660852), StringResolver.GetString(-322660803), StringResolver.GetString(-322660820), StringResolver.GetString(-322660830), StringResolver.GetString(-322530234), StringResolver.GetString(-322660776), StringResolver.GetString(-322660785), StringResolver.GetString(-322660798), StringResolver.GetString(-322660745), StringResolver.GetString(-322660764), StringResolver.GetString(-322528690), StringResolver.GetString(-322664054), StringResolver.GetString(-322664013), StringResolver.GetString(-322659010), StringResolver.GetString(-322663978) };
    private static readonly string[] s_keywordList360 = { StringResolver.GetString(-322494227), StringResolver.GetString(-322491668), StringResolver.GetString(-322493444), StringResolver.GetString(-322493460), StringResolver.GetString(-322493671), StringResolver.GetString(-322493692), StringResolver.GetString(-322526083), StringResolver.GetString(-322493643), StringResolver.GetString(-322493655), StringResolver.GetString(-322493614), StringResolver.GetString(-322493632), StringResolver.GetString(-322493587), StringResolver.GetString(-322493799), StringResolver.GetString(-322493817), StringResolver.GetString(-322493771), StringResolver.GetString(-322493791), StringResolver.GetString(-322493747), StringResolver.GetString(-322493711), StringResolver.GetString(-322493930), StringResolver.GetString(-322493890), StringResolver.GetString(-322493912), StringResolver.GetString(-322493872), StringResolver.GetString(-322493832), StringResolver.GetString(-322493851), StringResolver.GetString(-322493035), StringResolver.GetString(-322496415), StringResolver.GetString(-322495611), StringResolver.GetString(-322495582), StringResolver.GetString(-322495548) };
    private static readonly string[] s_keywordList361 = { StringResolver.GetString(-322494251), StringResolver.GetString(-322494342), StringResolver.GetString(-322648314), StringResolver.GetString(-322491572), StringResolver.GetString(-322491771), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330) };
    private static readonly string[] s_keywordList362 = { StringResolver.GetString(-322491668), StringResolver.GetString(-322494227), StringResolver.GetString(-322494146), StringResolver.GetString(-322496399), StringResolver.GetString(-322495517), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322495734), StringResolver.GetString(-322495690), StringResolver.GetString(-322495707) };
    private static readonly string[] s_keywordList363 = { StringResolver.GetString(-322494227), StringResolver.GetString(-322491668), StringResolver.GetString(-322495829), StringResolver.GetString(-322493460), StringResolver.GetString(-322493671), StringResolver.GetString(-322493692), StringResolver.GetString(-322526083), StringResolver.GetString(-322493643), StringResolver.GetString(-322495786), StringResolver.GetString(-322495802), StringResolver.GetString(-322495758), StringResolver.GetString(-322493890), StringResolver.GetString(-322495974), StringResolver.GetString(-322493912), StringResolver.GetString(-322495994), StringResolver.GetString(-322493614), StringResolver.GetString(-322495948), StringResolver.GetString(-322495906), StringResolver.GetString(-322495931), StringResolver.GetString(-322495899), StringResolver.GetString(-322495100) };
    private static readonly string[] s_keywordList364 = { StringResolver.GetString(-322494227), StringResolver.GetString(-322524600), StringResolver.GetString(-322496223), StringResolver.GetString(-322495014), StringResolver.GetString(-322494977), StringResolver.GetString(-322494999), StringResolver.GetString(-322495221), StringResolver.GetString(-322495177), StringResolver.GetString(-322495140) };
    private static readonly string[] s_keywordList365 = { StringResolver.GetString(-322491668), StringResolver.GetString(-322494227), StringResolver.GetString(-322494146), StringResolver.GetString(-322496399), StringResolver.GetString(-322495517), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322495734), StringResolver.GetString(-322495690), StringResolver.GetString(-322495707), StringResolver.GetString(-322493791), StringResolver.GetString(-322496181), StringResolver.GetString(-322495136), StringResolver.GetString(-322496370), StringResolver.GetString(-322495354), StringResolver.GetString(-322495314) };
    private static readonly string[] s_keywordList366 = { StringResolver.GetString(-322491668), StringResolver.GetString(-322492766), StringResolver.GetString(-322494107), StringResolver.GetString(-322659822), StringResolver.GetString(-322530533), StringResolver.GetString(-322659838), StringResolver.GetString(-322659786), StringResolver.GetString(-322663994), StringResolver.GetString(-322658922), StringResolver.GetString(-322492714), StringResolver.GetString(-322659774), StringResolver.GetString(-322658900), StringResolver.GetString(-322658854), StringResolver.GetString(-322528058), StringResolver.GetString(-322663943), StringResolver.GetString(-322527940), StringResolver.GetString(-322658867), StringResolver.GetString(-322658820), StringResolver.GetString(-322493643), StringResolver.GetString(-322659010) };
    private static readonly string[] s_keywordList367 = { StringResolver.GetString(-322492714), StringResolver.GetString(-322494107), StringResolver.GetString(-322491668), StringResolver.GetString(-322494835), StringResolver.GetString(-322663962), StringResolver.GetString(-322662066), StringResolver.GetString(-322662017), StringResolver.GetString(-322664166), StringResolver.GetString(-322526155), StringResolver.GetString(-322664177), StringResolver.GetString(-322664187), StringResolver.GetString(-322664137), StringResolver.GetString(-322664155), StringResolver.GetString(-322662169), StringResolver.GetString(-322662378), StringResolver.GetString(-322662394), StringResolver.GetString(-322664105), StringResolver.GetString(-322664121), StringResolver.GetString(-322664073), StringResolver.GetString(-322664089) };
    private static readonly string[] s_keywordList368 = { StringResolver.GetString(-322491668), StringResolver.GetString(-322494227), StringResolver.GetString(-322494146), StringResolver.GetString(-322496399), StringResolver.GetString(-322495517), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322495734), StringResolver.GetString(-322495690), StringResolver.GetString(-322495707), StringResolver.GetString(-322496055), StringResolver.GetString(-322496015), StringResolver.GetString(-322496240), StringResolver.GetString(-322496199), StringResolver.GetString(-322496223), StringResolver.GetString(-322493791), StringResolver.GetString(-322496181), StringResolver.GetString(-322493711), StringResolver.GetString(-322496148), StringResolver.GetString(-322496370), StringResolver.GetString(-322496340), StringResolver.GetString(-322496300), StringResolver.GetString(-322496269), StringResolver.GetString(-322496485), StringResolver.GetString(-322496507), StringResolver.GetString(-322664297), StringResolver.GetString(-322664318), StringResolver.GetString(-322664269), StringResolver.GetString(-322664227), StringResolver.GetString(-322664253), StringResolver.GetString(-322664209), StringResolver.GetString(-322664428), StringResolver.GetString(-322634209), StringResolver.GetString(-322664385), StringResolver.GetString(-322664403), StringResolver.GetString(-322664372), StringResolver.GetString(-322664344), StringResolver.GetString(-322655104), StringResolver.GetString(-322663551), StringResolver.GetString(-322663501), StringResolver.GetString(-322663519), StringResolver.GetString(-322663480), StringResolver.GetString(-322663435) };
    private static readonly string[] s_keywordList369 = { StringResolver.GetString(-322491668), StringResolver.GetString(-322493460), StringResolver.GetString(-322493671), StringResolver.GetString(-322496399), StringResolver.GetString(-322494146), StringResolver.GetString(-322493692), StringResolver.GetString(-322526083), StringResolver.GetString(-322493643), StringResolver.GetString(-322493655), StringResolver.GetString(-322493614), StringResolver.GetString(-322495442), StringResolver.GetString(-322663657), StringResolver.GetString(-322493872), StringResolver.GetString(-322493832), StringResolver.GetString(-322663618), StringResolver.GetString(-322663638), StringResolver.GetString(-322664227) };
    private static readonly string[] s_keywordList370 = { StringResolver.GetString(-322491668), StringResolver.GetString(-322501900), StringResolver.GetString(-322494146), StringResolver.GetString(-322501918), StringResolver.GetString(-322502123), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322491771), StringResolver.GetString(-322498052), StringResolver.GetString(-322502143), StringResolver.GetString(-322498276), StringResolver.GetString(-322663599), StringResolver.GetString(-322494902) };
    private static readonly string[] s_keywordList371 = { StringResolver.GetString(-322491668), StringResolver.GetString(-322663557), StringResolver.GetString(-322663584) };
    private static readonly string[] s_keywordList372 = { StringResolver.GetString(-322663797), StringResolver.GetString(-322491668), StringResolver.GetString(-322527940) };
    private static readonly string[] s_keywordList373 = { StringResolver.GetString(-322663751), StringResolver.GetString(-322491668), StringResolver.GetString(-322522433), StringResolver.GetString(-322498617), StringResolver.GetString(-322663773), StringResolver.GetString(-322663729), StringResolver.GetString(-322663685) };
    private static readonly string[] s_keywordList374 = { StringResolver.GetString(-322663710), StringResolver.GetString(-322663751) };
    private static readonly string[] s_keywordList375 = { StringResolver.GetString(-322663710), StringResolver.GetString(-322663797), StringResolver.GetString(-322491668) };
    private static readonly string[] s_keywordList376 = { StringResolver.GetString(-322531264), StringResolver.GetString(-322494107), StringResolver.GetString(-322521988), StringResolver.GetString(-322498617), StringResolver.GetString(-322663921), StringResolver.GetString(-322654687), StringResolver.GetString(-322663873), StringResolver.GetString(-322663889), StringResolver.GetString(-322663843), StringResolver.GetString(-322637608), StringResolver.GetString(-322663861), StringResolver.GetString(-322663818), StringResolver.GetString(-322663836), StringResolver.GetString(-322663024), StringResolver.GetString(-322490394), StringResolver.GetString(-322662978), StringResolver.GetString(-322663000), StringResolver.GetString(-322662954) };
    private static readonly string[] s_keywordList377 = { StringResolver.GetString(-322663710), StringResolver.GetString(-322663751), StringResolver.GetString(-322662916), StringResolver.GetString(-322662936) };
    private static readonly string[] s_keywordList378 = { StringResolver.GetString(-322500310), StringResolver.GetString(-322663147), StringResolver.GetString(-322663105), StringResolver.GetString(-322663132), StringResolver.GetString(-322663092), StringResolver.GetString(-322663056), StringResolver.GetString(-322663265), StringResolver.GetString(-322663295), StringResolver.GetString(-322663255), StringResolver.GetString(-322663219), StringResolver.GetString(-322663180), StringResolver.GetString(-322663197), StringResolver.GetString(-322491719) };
    private static readonly string[] s_keywordList379 = { StringResolver.GetString(-322494227), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322646608), StringResolver.GetString(-322646565), StringResolver.GetString(-322646590), StringResolver.GetString(-322658192), StringResolver.GetString(-322658205), StringResolver.GetString(-322646565), StringResolver.GetString(-322646590) };
    private static readonly string[] s_keywordList380 = { StringResolver.GetString(-322527940), StringResolver.GetString(-322522433), StringResolver.GetString(-322647496) };
    private static readonly string[] s_keywordList381 = { StringResolver.GetString(-322491668), StringResolver.GetString(-322494227), StringResolver.GetString(-322647514), StringResolver.GetString(-322647467), StringResolver.GetString(-322647427), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322495734), StringResolver.GetString(-322492651), StringResolver.GetString(-322496594), StringResolver.GetString(-322663415) };
    private static readonly string[] s_keywordList382 = { StringResolver.GetString(-322520173), StringResolver.GetString(-322494089), StringResolver.GetString(-322491828), StringResolver.GetString(-322663379) };
    private static readonly string[] s_keywordList383 = { StringResolver.GetString(-322493671), StringResolver.GetString(-322495279) };
    private static readonly string[] s_keywordList384 = { StringResolver.GetString(-322491668), StringResolver.GetString(-322493460), StringResolver.GetString(-322493671), StringResolver.GetString(-322496399), StringResolver.GetString(-322494146), StringResolver.GetString(-322493692), StringResolver.GetString(-322526083), StringResolver.GetString(-322493643), StringResolver.GetString(-322493655), StringResolver.GetString(-322493614), StringResolver.GetString(-322495442), StringResolver.GetString(-322663657), StringResolver.GetString(-322493872), StringResolver.GetString(-322493832), StringResolver.GetString(-322663618) };
    private static readonly string[] s_keywordList385 = { StringResolver.GetString(-322494146), StringResolver.GetString(-322494835), StringResolver.GetString(-322491668), StringResolver.GetString(-322527940), StringResolver.GetString(-322528104) };
    private static readonly string[] s_keywordList386 = { StringResolver.GetString(-322491668), StringResolver.GetString(-322494227), StringResolver.GetString(-322494146), StringResolver.GetString(-322496399), StringResolver.GetString(-322495517), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322495734), StringResolver.GetString(-322495690), StringResolver.GetString(-322495707), StringResolver.GetString(-322493791), StringResolver.GetString(-322496181), StringResolver.GetString(-322495136), StringResolver.GetString(-322496370), StringResolver.GetString(-322495354), StringResolver.GetString(-322495314), StringResolver.GetString(-322663334), StringResolver.GetString(-322663355), StringResolver.GetString(-322663319) };
    private static readonly string[] s_keywordList387 = { StringResolver.GetString(-322494227), StringResolver.GetString(-322491668), StringResolver.GetString(-322494435), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322492514), StringResolver.GetString(-322492530), StringResolver.GetString(-322492486), StringResolver.GetString(-322492505), StringResolver.GetString(-322492464), StringResolver.GetString(-322492425), StringResolver.GetString(-322492443), StringResolver.GetString(-322492651), StringResolver.GetString(-322492669), StringResolver.GetString(-322492627), StringResolver.GetString(-322492585), StringResolver.GetString(-322492546), StringResolver.GetString(-322492561), StringResolver.GetString(-322649263), StringResolver.GetString(-322649223), StringResolver.GetString(-322649447), StringResolver.GetString(-322649468), StringResolver.GetString(-322662518), StringResolver.GetString(-322662477), StringResolver.GetString(-322662436), StringResolver.GetString(-322662462), StringResolver.GetString(-322662417), StringResolver.GetString(-322654782) };
    private static readonly string[] s_keywordList388 = { StringResolver.GetString(-322654959), StringResolver.GetString(-322493912), StringResolver.GetString(-322662644), StringResolver.GetString(-322662601), StringResolver.GetString(-322491668), StringResolver.GetString(-322662622), StringResolver.GetString(-322662575), StringResolver.GetString(-322662535), StringResolver.GetString(-322662548), StringResolver.GetString(-322662756), StringResolver.GetString(-322662771), StringResolver.GetString(-322662729), StringResolver.GetString(-322662693), StringResolver.GetString(-322662662), StringResolver.GetString(-322662683), StringResolver.GetString(-322495974) };
    private static readonly string[] s_keywordList389 = { StringResolver.GetString(-322493912), StringResolver.GetString(-322496399), StringResolver.GetString(-322494146), StringResolver.GetString(-322491668), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804) };
    private static readonly string[] s_keywordList390 = { StringResolver.GetString(-322654959), StringResolver.GetString(-322662899), StringResolver.GetString(-322662856), StringResolver.GetString(-322662662), StringResolver.GetString(-322662822), StringResolver.GetString(-322662844), StringResolver.GetString(-322495974) };
    private static readonly string[] s_keywordList391 = { StringResolver.GetString(-322654959), StringResolver.GetString(-322493912), StringResolver.GetString(-322662644), StringResolver.GetString(-322662601), StringResolver.GetString(-322491668), StringResolver.GetString(-322662622), StringResolver.GetString(-322662575), StringResolver.GetString(-322662535), StringResolver.GetString(-322662548), StringResolver.GetString(-322662756), StringResolver.GetString(-322662771), StringResolver.GetString(-322662729), StringResolver.GetString(-322662693) };
    private static readonly string[] s_keywordList392 = { StringResolver.GetString(-322654959), StringResolver.GetString(-322493912), StringResolver.GetString(-322662644), StringResolver.GetString(-322662601), StringResolver.GetString(-322491668), StringResolver.GetString(-322662622), StringResolver.GetString(-322662575), StringResolver.GetString(-322662535), StringResolver.GetString(-322662548), StringResolver.GetString(-322662756), StringResolver.GetString(-322662771), StringResolver.GetString(-322662729), StringResolver.GetString(-322662693), StringResolver.GetString(-322662662), StringResolver.GetString(-322662802), StringResolver.GetString(-322666084), StringResolver.GetString(-322662683), StringResolver.GetString(-322666102), StringResolver.GetString(-322666063), StringResolver.GetString(-322666030), StringResolver.GetString(-322665996), StringResolver.GetString(-322666211), StringResolver.GetString(-322495974) };
    private static readonly string[] s_keywordList393 = { StringResolver.GetString(-322654959), StringResolver.GetString(-322666240), StringResolver.GetString(-322662535), StringResolver.GetString(-322662548), StringResolver.GetString(-322666189), StringResolver.GetString(-322506442) };
    private static readonly string[] s_keywordList394 = { StringResolver.GetString(-322654959), StringResolver.GetString(-322493912), StringResolver.GetString(-322662644), StringResolver.GetString(-322662601), StringResolver.GetString(-322491668), StringResolver.GetString(-322662622), StringResolver.GetString(-322662575), StringResolver.GetString(-322662535), StringResolver.GetString(-322662548), StringResolver.GetString(-322662756), StringResolver.GetString(-322662771), StringResolver.GetString(-322662729), StringResolver.GetString(-322662693), StringResolver.GetString(-322666206), StringResolver.GetString(-322666157) };
    private static readonly string[] s_keywordList395 = { StringResolver.GetString(-322493912), StringResolver.GetString(-322491668), StringResolver.GetString(-322662644) };
    private static readonly string[] s_keywordList396 = { StringResolver.GetString(-322654959), StringResolver.GetString(-322493912), StringResolver.GetString(-322662644), StringResolver.GetString(-322662601), StringResolver.GetString(-322491668), StringResolver.GetString(-322662622), StringResolver.GetString(-322662575), StringResolver.GetString(-322662535), StringResolver.GetString(-322662548), StringResolver.GetString(-322662756), StringResolver.GetString(-322662771), StringResolver.GetString(-322662729), StringResolver.GetString(-322662693), StringResolver.GetString(-322662802), StringResolver.GetString(-322666115), StringResolver.GetString(-322666102), StringResolver.GetString(-322666063), StringResolver.GetString(-322665996), StringResolver.GetString(-322666211), StringResolver.GetString(-322666144), StringResolver.GetString(-322666361) };
    private static readonly string[] s_keywordList397 = { StringResolver.GetString(-322654959), StringResolver.GetString(-322647369) };
    private static readonly string[] s_keywordList398 = { StringResolver.GetString(-322654959), StringResolver.GetString(-322493912), StringResolver.GetString(-322662644), StringResolver.GetString(-322662601), StringResolver.GetString(-322491668), StringResolver.GetString(-322662622), StringResolver.GetString(-322662575), StringResolver.GetString(-322662535), StringResolver.GetString(-322662548), StringResolver.GetString(-322662756), StringResolver.GetString(-322662771), StringResolver.GetString(-322662729), StringResolver.GetString(-322662693), StringResolver.GetString(-322666325), StringResolver.GetString(-322666283), StringResolver.GetString(-322666248) };

    private static readonly Lazy<IReadOnlyCollection<ContextInfo>> ContextInfosLazy =
        new(LambdaCache.Shared.GetFrozenContexts, LazyThreadSafetyMode.ExecutionAndPublication);

    // Microsoft Fabric Data Warehouse supported data types
    internal static readonly IReadOnlySet<DataType> SupportedDataTypes = new HashSet<DataType>
    {
        DataType.DateTime2,
        DataType.Date,
        DataType.Time,
        DataType.Float,
        DataType.Real,
        DataType.Decimal,
        DataType.Numeric,
        DataType.BigInt,
        DataType.Int,
        DataType.SmallInt,
        DataType.Bit,
        DataType.Varchar,
        DataType.VarcharMax,
        DataType.Char,
        DataType.VarBinary,
        DataType.VarBinaryMax,
        DataType.UniqueIdentifier
    };

    private static readonly IReadOnlyList<string> s_leftoverStatements = new[]
    {
        StringResolver.GetString(-322532375), StringResolver.GetString(-322532235), StringResolver.GetString(-322542026), StringResolver.GetString(-322563010), StringResolver.GetString(-322532583),
        StringResolver.GetString(-322514438), StringResolver.GetString(-322535118), StringResolver.GetString(-322534641), StringResolver.GetString(-322536482), StringResolver.GetString(-322537452),
        StringResolver.GetString(-322537388), StringResolver.GetString(-322514607), StringResolver.GetString(-322514734), StringResolver.GetString(-322533373), StringResolver.GetString(-322536575),
        StringResolver.GetString(-322536967), StringResolver.GetString(-322536679), StringResolver.GetString(-322514649), StringResolver.GetString(-322533164), StringResolver.GetString(-322552053),
        StringResolver.GetString(-322562739), StringResolver.GetString(-322666466), StringResolver.GetString(-322543231), StringResolver.GetString(-322558947), StringResolver.GetString(-322533542),
        StringResolver.GetString(-322532061), StringResolver.GetString(-322556463), StringResolver.GetString(-322546803), StringResolver.GetString(-322535720), StringResolver.GetString(-322542307),
        StringResolver.GetString(-322542577), StringResolver.GetString(-322543654), StringResolver.GetString(-322541655), StringResolver.GetString(-322532092), StringResolver.GetString(-322546789)
    };

    private static readonly IReadOnlyList<string> ReservedWordTexts = new[]
    {
        StringResolver.GetString(-322535036), StringResolver.GetString(-322533039), StringResolver.GetString(-322535281), StringResolver.GetString(-322555348), StringResolver.GetString(-322488287),
        StringResolver.GetString(-322550409), StringResolver.GetString(-322559672), StringResolver.GetString(-322559023), StringResolver.GetString(-322552168), StringResolver.GetString(-322551945)
    };

    private static readonly HashSet<string> s_unsupportedStatementKinds = new(UnsupportedStatementKinds);
    private static readonly HashSet<string> SynapseLeftoverStatementKindSet = new(SynapseLeftoverStatementKinds);

    private static readonly Dictionary<string, string> ObjectNameRewrites = new()
    {
        [StringResolver.GetString(-322514649)] = StringResolver.GetString(-322666493),
        [StringResolver.GetString(-322514734)] = StringResolver.GetString(-322666377),
        [StringResolver.GetString(-322514438)] = StringResolver.GetString(-322665547),
        [StringResolver.GetString(-322534641)] = StringResolver.GetString(-322665473),
        [StringResolver.GetString(-322535118)] = StringResolver.GetString(-322665473),
        [StringResolver.GetString(-322542577)] = StringResolver.GetString(-322665624),
        [StringResolver.GetString(-322542307)] = StringResolver.GetString(-322665770),
        [StringResolver.GetString(-322546789)] = StringResolver.GetString(-322665957),
        [StringResolver.GetString(-322535720)] = StringResolver.GetString(-322665915),
        [StringResolver.GetString(-322532375)] = StringResolver.GetString(-322665192),
        [StringResolver.GetString(-322533542)] = StringResolver.GetString(-322665102),
        [StringResolver.GetString(-322535036)] = StringResolver.GetString(-322665221),
        [StringResolver.GetString(-322535281)] = StringResolver.GetString(-322665435),
        [StringResolver.GetString(-322555348)] = StringResolver.GetString(-322665369),
        [StringResolver.GetString(-322488287)] = StringResolver.GetString(-322664486),
    };

    private static readonly Dictionary<DataType, string> s_unsupportedDataTypeMessages = new()
    {
        [DataType.NVarchar] = StringResolver.GetString(-322664603),
        [DataType.NVarcharMax] = StringResolver.GetString(-322664739),
        [DataType.NChar] = StringResolver.GetString(-322664948),
        [DataType.NText] = StringResolver.GetString(-322664886),
        [DataType.Text] = StringResolver.GetString(-322668155),
        [DataType.Image] = StringResolver.GetString(-322668076),
        [DataType.Money] = StringResolver.GetString(-322668062),
        [DataType.SmallMoney] = StringResolver.GetString(-322668237),
        [DataType.DateTime] = StringResolver.GetString(-322668163),
        [DataType.SmallDateTime] = StringResolver.GetString(-322668408),
        [DataType.DateTimeOffset] = StringResolver.GetString(-322668336),
        [DataType.TinyInt] = StringResolver.GetString(-322668533),
        [DataType.SqlVariant] = StringResolver.GetString(-322668451),
        [DataType.Xml] = StringResolver.GetString(-322668443),
        [DataType.HierarchyId] = StringResolver.GetString(-322667613),
        [DataType.Geography] = StringResolver.GetString(-322667548),
        [DataType.Geometry] = StringResolver.GetString(-322667692),
        [DataType.RowVersion] = StringResolver.GetString(-322667898),
    };

    private static readonly HashSet<string> s_supportedDataTypeNames =
        new(SupportedDataTypes.Select(a => a.ToString()), StringComparer.OrdinalIgnoreCase);

    private static readonly Dictionary<string, DataType> DataTypeByName = Enum.GetValues<DataType>()
        .GroupBy(a => a.ToString(), StringComparer.OrdinalIgnoreCase)
        .ToDictionary(a => a.Key, a => a.First(), StringComparer.OrdinalIgnoreCase);
}
