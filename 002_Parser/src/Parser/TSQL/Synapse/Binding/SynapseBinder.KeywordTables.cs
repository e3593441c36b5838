/*
 * Builds a fixed set of string arrays by calling StringResolver.GetString once for each element,
 * and holds two lazily created values: a context manager produced by CreateMasterContext and a
 * context collection produced by CachedDelegates.TableItemPredicates.GetAllContexts. The arrays
 * are filled during the class's static initialization, in the order they appear in this file, so
 * all resolver calls have run before code outside the initializer can read any table. Many tables
 * repeat whole runs of another table's arguments, and several are element-for-element copies.
 * Editing a shared run therefore means editing every table that repeats it. Neither Lazy factory
 * runs until its Value is first read, and each runs at most once per process.
 */
#nullable enable
using System;
using System.Collections.Generic;
using System.Threading;
using Parser.Base.Binding;

namespace Parser.TSQL.Synapse.Binding;

public partial class SynapseBinder : BaseBinder
{
    /// <summary>
    /// Holds the one SynapseContextManager for the process; because the field is static, every
    /// SynapseBinder instance shares it. With ExecutionAndPublication, if several threads read
    /// Value at the same time, only one of them runs CreateMasterContext. The others block until it
    /// returns, and then all of them see the same object. Creating this Lazy does not call
    /// CreateMasterContext, so placing it ahead of the keyword tables is harmless unless Value is
    /// read while static initialization is still running. If CreateMasterContext throws, the Lazy
    /// keeps that exception and throws it again on every later read of Value, so the factory is
    /// never retried.
    /// </summary>
    private static readonly Lazy<SynapseContextManager> contextManagerLazy =
        new(
            CreateMasterContext,
            LazyThreadSafetyMode.ExecutionAndPublication);

    /// <summary>
    /// Four resolved strings. The first three arguments (-322489938, -322489897, -322489857) recur
    /// as a group in keywordTable005, 006, 007, 009, 011 and 016. Like every table here, this array
    /// is filled once and shared by all binder instances through a static field, so a write to any
    /// element would be seen by every binder in the process.
    /// </summary>
    private static readonly string[] keywordTable001 = [StringResolver.GetString(-322489938), StringResolver.GetString(-322489897), StringResolver.GetString(-322489857), StringResolver.GetString(-322489879)];

    /// <summary>
    /// Seven entries: a lead run of three (-322490092, -322490111, -322490067) and then a run of
    /// four (-322490021, -322490041, -322489998, -322490013). The run of four also appears in
    /// keywordTable003, 004, 005, 009, 012 and 019. Within this file, static initializers run in
    /// textual order. Their order relative to static fields declared in other partial parts of
    /// SynapseBinder is not fixed by the language.
    /// </summary>
    private static readonly string[] keywordTable002 = [StringResolver.GetString(-322490092), StringResolver.GetString(-322490111), StringResolver.GetString(-322490067), StringResolver.GetString(-322490021), StringResolver.GetString(-322490041), StringResolver.GetString(-322489998), StringResolver.GetString(-322490013)];

    /// <summary>
    /// Eight entries: two leading arguments, the run of four shared with keywordTable002, and two
    /// more. keywordTable017 is this array with -322490013 removed. If any GetString call in these
    /// initializers throws, the runtime reports a TypeInitializationException, and every later use
    /// of SynapseBinder in the process fails the same way.
    /// </summary>
    private static readonly string[] keywordTable003 = [StringResolver.GetString(-322490223), StringResolver.GetString(-322490237), StringResolver.GetString(-322490021), StringResolver.GetString(-322490041), StringResolver.GetString(-322489998), StringResolver.GetString(-322490013), StringResolver.GetString(-322490187), StringResolver.GetString(-322490146)];

    /// <summary>
    /// 23 entries: the run of four, -322490163, a long middle block, and, at the end, the lead
    /// triple of keywordTable002. Each collection expression creates a new array of exactly the
    /// listed length, so inserting an argument shifts the position of every later element.
    /// </summary>
    private static readonly string[] keywordTable004 = [StringResolver.GetString(-322490021), StringResolver.GetString(-322490041), StringResolver.GetString(-322489998), StringResolver.GetString(-322490013), StringResolver.GetString(-322490163), StringResolver.GetString(-322490124), StringResolver.GetString(-322490143), StringResolver.GetString(-322490353), StringResolver.GetString(-322490305), StringResolver.GetString(-322490274), StringResolver.GetString(-322490301), StringResolver.GetString(-322490261), StringResolver.GetString(-322489459), StringResolver.GetString(-322489415), StringResolver.GetString(-322489378), StringResolver.GetString(-322489406), StringResolver.GetString(-322489367), StringResolver.GetString(-322489586), StringResolver.GetString(-322489546), StringResolver.GetString(-322489567), StringResolver.GetString(-322490092), StringResolver.GetString(-322490111), StringResolver.GetString(-322490067)];

    /// <summary>
    /// Seven entries: the run of four from keywordTable002 followed by the first three arguments of
    /// keywordTable001. keywordTable006 is the same list without -322490013.
    /// </summary>
    private static readonly string[] keywordTable005 = [StringResolver.GetString(-322490021), StringResolver.GetString(-322490041), StringResolver.GetString(-322489998), StringResolver.GetString(-322490013), StringResolver.GetString(-322489938), StringResolver.GetString(-322489897), StringResolver.GetString(-322489857)];

    /// <summary>
    /// Six entries, the variant of keywordTable005 that drops -322490013. The three-argument form
    /// -322490021, -322490041, -322489998 also occurs in keywordTable016, 018, 020 and 021.
    /// </summary>
    private static readonly string[] keywordTable006 = [StringResolver.GetString(-322490021), StringResolver.GetString(-322490041), StringResolver.GetString(-322489998), StringResolver.GetString(-322489938), StringResolver.GetString(-322489897), StringResolver.GetString(-322489857)];

    /// <summary>
    /// Eight entries: the lead triple of keywordTable001, the lead triple of keywordTable002, then
    /// -322489526 and -322489482. That closing pair also ends keywordTable016.
    /// </summary>
    private static readonly string[] keywordTable007 = [StringResolver.GetString(-322489938), StringResolver.GetString(-322489897), StringResolver.GetString(-322489857), StringResolver.GetString(-322490092), StringResolver.GetString(-322490111), StringResolver.GetString(-322490067), StringResolver.GetString(-322489526), StringResolver.GetString(-322489482)];

    /// <summary>
    /// 17 entries: the lead triple of keywordTable002, then a thirteen-argument block that
    /// keywordTable010 and keywordTable013 use in the same order, ending with -322489697.
    /// keywordTable004 and keywordTable012 hold the same thirteen arguments in a different order.
    /// </summary>
    private static readonly string[] keywordTable008 = [StringResolver.GetString(-322490092), StringResolver.GetString(-322490111), StringResolver.GetString(-322490067), StringResolver.GetString(-322490353), StringResolver.GetString(-322490305), StringResolver.GetString(-322490274), StringResolver.GetString(-322489586), StringResolver.GetString(-322489546), StringResolver.GetString(-322489567), StringResolver.GetString(-322489378), StringResolver.GetString(-322489406), StringResolver.GetString(-322489367), StringResolver.GetString(-322490301), StringResolver.GetString(-322490261), StringResolver.GetString(-322489459), StringResolver.GetString(-322489415), StringResolver.GetString(-322489697)];

    /// <summary>
    /// Eight entries: the lead triple of keywordTable001, the run of four from keywordTable002, and
    /// -322490163. That last argument also follows the run in keywordTable004 and keywordTable012,
    /// and appears in keywordTable010.
    /// </summary>
    private static readonly string[] keywordTable009 = [StringResolver.GetString(-322489938), StringResolver.GetString(-322489897), StringResolver.GetString(-322489857), StringResolver.GetString(-322490021), StringResolver.GetString(-322490041), StringResolver.GetString(-322489998), StringResolver.GetString(-322490013), StringResolver.GetString(-322490163)];

    /// <summary>
    /// 29 entries opening with -322489720, -322489677, -322489635, a start it shares with
    /// keywordTable013. After -322490163 and four more, it carries the thirteen-argument block also
    /// used by keywordTable008, and it closes with two groups of four.
    /// </summary>
    private static readonly string[] keywordTable010 = [StringResolver.GetString(-322489720), StringResolver.GetString(-322489677), StringResolver.GetString(-322489635), StringResolver.GetString(-322490163), StringResolver.GetString(-322489655), StringResolver.GetString(-322489614), StringResolver.GetString(-322489630), StringResolver.GetString(-322489837), StringResolver.GetString(-322490353), StringResolver.GetString(-322490305), StringResolver.GetString(-322490274), StringResolver.GetString(-322489586), StringResolver.GetString(-322489546), StringResolver.GetString(-322489567), StringResolver.GetString(-322489378), StringResolver.GetString(-322489406), StringResolver.GetString(-322489367), StringResolver.GetString(-322490301), StringResolver.GetString(-322490261), StringResolver.GetString(-322489459), StringResolver.GetString(-322489415), StringResolver.GetString(-322489796), StringResolver.GetString(-322489816), StringResolver.GetString(-322489775), StringResolver.GetString(-322489743), StringResolver.GetString(-322488944), StringResolver.GetString(-322488907), StringResolver.GetString(-322488927), StringResolver.GetString(-322488884)];

    /// <summary>
    /// Nine entries: the lead triple of keywordTable001 followed by six further arguments.
    /// </summary>
    private static readonly string[] keywordTable011 = [StringResolver.GetString(-322489938), StringResolver.GetString(-322489897), StringResolver.GetString(-322489857), StringResolver.GetString(-322488835), StringResolver.GetString(-322489059), StringResolver.GetString(-322489028), StringResolver.GetString(-322489055), StringResolver.GetString(-322489012), StringResolver.GetString(-322488966)];

    /// <summary>
    /// The same 23 arguments as keywordTable004, in the same order. The two are separate arrays, so
    /// changing the argument list of one leaves the other unchanged.
    /// </summary>
    private static readonly string[] keywordTable012 = [StringResolver.GetString(-322490021), StringResolver.GetString(-322490041), StringResolver.GetString(-322489998), StringResolver.GetString(-322490013), StringResolver.GetString(-322490163), StringResolver.GetString(-322490124), StringResolver.GetString(-322490143), StringResolver.GetString(-322490353), StringResolver.GetString(-322490305), StringResolver.GetString(-322490274), StringResolver.GetString(-322490301), StringResolver.GetString(-322490261), StringResolver.GetString(-322489459), StringResolver.GetString(-322489415), StringResolver.GetString(-322489378), StringResolver.GetString(-322489406), StringResolver.GetString(-322489367), StringResolver.GetString(-322489586), StringResolver.GetString(-322489546), StringResolver.GetString(-322489567), StringResolver.GetString(-322490092), StringResolver.GetString(-322490111), StringResolver.GetString(-322490067)];

    /// <summary>
    /// 51 entries. It starts like keywordTable010 and repeats the thirteen-argument block of
    /// keywordTable008 in the same order. The entries from -322489237 onward are a run that none of
    /// the earlier tables uses.
    /// </summary>
    private static readonly string[] keywordTable013 = [StringResolver.GetString(-322489720), StringResolver.GetString(-322489677), StringResolver.GetString(-322489635), StringResolver.GetString(-322488984), StringResolver.GetString(-322489198), StringResolver.GetString(-322489153), StringResolver.GetString(-322489174), StringResolver.GetString(-322489127), StringResolver.GetString(-322489150), StringResolver.GetString(-322489106), StringResolver.GetString(-322489316), StringResolver.GetString(-322489334), StringResolver.GetString(-322489285), StringResolver.GetString(-322490353), StringResolver.GetString(-322490305), StringResolver.GetString(-322490274), StringResolver.GetString(-322489586), StringResolver.GetString(-322489546), StringResolver.GetString(-322489567), StringResolver.GetString(-322489378), StringResolver.GetString(-322489406), StringResolver.GetString(-322489367), StringResolver.GetString(-322490301), StringResolver.GetString(-322490261), StringResolver.GetString(-322489459), StringResolver.GetString(-322489415), StringResolver.GetString(-322489796), StringResolver.GetString(-322489816), StringResolver.GetString(-322489302), StringResolver.GetString(-322489259), StringResolver.GetString(-322489217), StringResolver.GetString(-322488907), StringResolver.GetString(-322488927), StringResolver.GetString(-322488884), StringResolver.GetString(-322489237), StringResolver.GetString(-322488431), StringResolver.GetString(-322488390), StringResolver.GetString(-322488407), StringResolver.GetString(-322488370), StringResolver.GetString(-322488326), StringResolver.GetString(-322488350), StringResolver.GetString(-322488564), StringResolver.GetString(-322488521), StringResolver.GetString(-322488543), StringResolver.GetString(-322488500), StringResolver.GetString(-322488449), StringResolver.GetString(-322488478), StringResolver.GetString(-322488700), StringResolver.GetString(-322488661), StringResolver.GetString(-322488627), StringResolver.GetString(-322488577)];

    /// <summary>
    /// Six entries. None of its arguments occur in keywordTable001 through keywordTable013.
    /// </summary>
    private static readonly string[] keywordTable014 = [StringResolver.GetString(-322488598), StringResolver.GetString(-322443587), StringResolver.GetString(-322488807), StringResolver.GetString(-322488828), StringResolver.GetString(-322488800), StringResolver.GetString(-322488705)];

    /// <summary>
    /// 15 entries: three leading arguments, then -322490353, -322490301, -322490261, -322489459
    /// (four members of the shared middle block), and two runs of four.
    /// </summary>
    private static readonly string[] keywordTable015 = [StringResolver.GetString(-322492004), StringResolver.GetString(-322492025), StringResolver.GetString(-322491983), StringResolver.GetString(-322490353), StringResolver.GetString(-322490301), StringResolver.GetString(-322490261), StringResolver.GetString(-322489459), StringResolver.GetString(-322491939), StringResolver.GetString(-322491957), StringResolver.GetString(-322491913), StringResolver.GetString(-322491933), StringResolver.GetString(-322492141), StringResolver.GetString(-322492098), StringResolver.GetString(-322492121), StringResolver.GetString(-322492087)];

    /// <summary>
    /// Nine entries: the lead triple of keywordTable001, the three-argument form of
    /// keywordTable002's run, -322492053, and the closing pair that also ends keywordTable007.
    /// </summary>
    private static readonly string[] keywordTable016 = [StringResolver.GetString(-322489938), StringResolver.GetString(-322489897), StringResolver.GetString(-322489857), StringResolver.GetString(-322490021), StringResolver.GetString(-322490041), StringResolver.GetString(-322489998), StringResolver.GetString(-322492053), StringResolver.GetString(-322489526), StringResolver.GetString(-322489482)];

    /// <summary>
    /// Seven entries: keywordTable003 with -322490013 dropped and the rest kept in the same order.
    /// </summary>
    private static readonly string[] keywordTable017 = [StringResolver.GetString(-322490223), StringResolver.GetString(-322490237), StringResolver.GetString(-322490021), StringResolver.GetString(-322490041), StringResolver.GetString(-322489998), StringResolver.GetString(-322490187), StringResolver.GetString(-322490146)];

    /// <summary>
    /// Four entries: the three-argument run -322490021, -322490041, -322489998 followed by
    /// -322492267.
    /// </summary>
    private static readonly string[] keywordTable018 = [StringResolver.GetString(-322490021), StringResolver.GetString(-322490041), StringResolver.GetString(-322489998), StringResolver.GetString(-322492267)];

    /// <summary>
    /// Seven entries: a lead triple (-322492286, -322492239, -322492193) then the full run of four.
    /// keywordTable020 is the same list without -322490013.
    /// </summary>
    private static readonly string[] keywordTable019 = [StringResolver.GetString(-322492286), StringResolver.GetString(-322492239), StringResolver.GetString(-322492193), StringResolver.GetString(-322490021), StringResolver.GetString(-322490041), StringResolver.GetString(-322489998), StringResolver.GetString(-322490013)];

    /// <summary>
    /// Six entries, the short form of keywordTable019 without -322490013.
    /// </summary>
    private static readonly string[] keywordTable020 = [StringResolver.GetString(-322492286), StringResolver.GetString(-322492239), StringResolver.GetString(-322492193), StringResolver.GetString(-322490021), StringResolver.GetString(-322490041), StringResolver.GetString(-322489998)];

    /// <summary>
    /// Six entries: the three-argument run first, then -322492209, -322492167, -322492188.
    /// </summary>
    private static readonly string[] keywordTable021 = [StringResolver.GetString(-322490021), StringResolver.GetString(-322490041), StringResolver.GetString(-322489998), StringResolver.GetString(-322492209), StringResolver.GetString(-322492167), StringResolver.GetString(-322492188)];

    /// <summary>
    /// Eight entries opening with -322492397. keywordTable023 holds the same eight arguments with
    /// the sixth and seventh swapped, so the two arrays hold the same resolved strings at different
    /// indexes.
    /// </summary>
    private static readonly string[] keywordTable022 = [StringResolver.GetString(-322492397), StringResolver.GetString(-322492415), StringResolver.GetString(-322492372), StringResolver.GetString(-322492336), StringResolver.GetString(-322492349), StringResolver.GetString(-322465021), StringResolver.GetString(-322492309), StringResolver.GetString(-322491500)];

    /// <summary>
    /// Eight entries, the reordering of keywordTable022 in which -322492309 comes before
    /// -322465021.
    /// </summary>
    private static readonly string[] keywordTable023 = [StringResolver.GetString(-322492397), StringResolver.GetString(-322492415), StringResolver.GetString(-322492372), StringResolver.GetString(-322492336), StringResolver.GetString(-322492349), StringResolver.GetString(-322492309), StringResolver.GetString(-322465021), StringResolver.GetString(-322491500)];

    /// <summary>
    /// Six entries that share the opening pair -322492397, -322492415 with keywordTable022 and 023.
    /// Its -322491518 also heads keywordTable045 and keywordTable047.
    /// </summary>
    private static readonly string[] keywordTable024 = [StringResolver.GetString(-322492397), StringResolver.GetString(-322492415), StringResolver.GetString(-322491518), StringResolver.GetString(-322492372), StringResolver.GetString(-322491472), StringResolver.GetString(-322491427)];

    /// <summary>
    /// Five entries: -322492397, then -322491445 (which also follows -322492397 in
    /// keywordTable030), then three more.
    /// </summary>
    private static readonly string[] keywordTable025 = [StringResolver.GetString(-322492397), StringResolver.GetString(-322491445), StringResolver.GetString(-322491400), StringResolver.GetString(-322491418), StringResolver.GetString(-322491625)];

    /// <summary>
    /// Ten entries. keywordTable034 and keywordTable036 begin with the same ten arguments in the
    /// same order; 036 is an exact copy and 034 adds two more.
    /// </summary>
    private static readonly string[] keywordTable026 = [StringResolver.GetString(-322491585), StringResolver.GetString(-322491599), StringResolver.GetString(-322527940), StringResolver.GetString(-322491554), StringResolver.GetString(-322491572), StringResolver.GetString(-322491526), StringResolver.GetString(-322491541), StringResolver.GetString(-322491754), StringResolver.GetString(-322491771), StringResolver.GetString(-322491719)];

    /// <summary>
    /// Four entries: -322492397 followed by three more.
    /// </summary>
    private static readonly string[] keywordTable027 = [StringResolver.GetString(-322492397), StringResolver.GetString(-322491736), StringResolver.GetString(-322491695), StringResolver.GetString(-322491712)];

    /// <summary>
    /// Six entries. Its third argument, -322491668, starts or appears in a large share of the later
    /// tables.
    /// </summary>
    private static readonly string[] keywordTable028 = [StringResolver.GetString(-322492397), StringResolver.GetString(-322527940), StringResolver.GetString(-322491668), StringResolver.GetString(-322491677), StringResolver.GetString(-322491883), StringResolver.GetString(-322491902)];

    /// <summary>
    /// Twelve entries opening with -322491849, which also heads keywordTable084, 114, 118, 124 and
    /// 135.
    /// </summary>
    private static readonly string[] keywordTable029 = [StringResolver.GetString(-322491849), StringResolver.GetString(-322491867), StringResolver.GetString(-322491828), StringResolver.GetString(-322491782), StringResolver.GetString(-322491804), StringResolver.GetString(-322490990), StringResolver.GetString(-322491003), StringResolver.GetString(-322490957), StringResolver.GetString(-322490913), StringResolver.GetString(-322490932), StringResolver.GetString(-322490893), StringResolver.GetString(-322491110)];

    /// <summary>
    /// 14 entries: -322492397, -322491445, then twelve more. keywordTable150 repeats -322491445 and
    /// those twelve in order, between its own first and last entries.
    /// </summary>
    private static readonly string[] keywordTable030 = [StringResolver.GetString(-322492397), StringResolver.GetString(-322491445), StringResolver.GetString(-322491124), StringResolver.GetString(-322491077), StringResolver.GetString(-322491102), StringResolver.GetString(-322491059), StringResolver.GetString(-322491019), StringResolver.GetString(-322491233), StringResolver.GetString(-322491254), StringResolver.GetString(-322491207), StringResolver.GetString(-322491170), StringResolver.GetString(-322491187), StringResolver.GetString(-322491139), StringResolver.GetString(-322491159)];

    /// <summary>
    /// Eight entries: -322492397 followed by seven more. -322491336 from this list is also second
    /// in keywordTable109, 110 and 296.
    /// </summary>
    private static readonly string[] keywordTable031 = [StringResolver.GetString(-322492397), StringResolver.GetString(-322491368), StringResolver.GetString(-322491381), StringResolver.GetString(-322491336), StringResolver.GetString(-322491349), StringResolver.GetString(-322491304), StringResolver.GetString(-322491324), StringResolver.GetString(-322491280)];

    /// <summary>
    /// Six entries: -322492397, -322491295, -322490484, -322490441, -322490461, -322490417.
    /// -322491295 appears with -322490461 again in keywordTable178, and with -322490441 in
    /// keywordTable353.
    /// </summary>
    private static readonly string[] keywordTable032 = [StringResolver.GetString(-322492397), StringResolver.GetString(-322491295), StringResolver.GetString(-322490484), StringResolver.GetString(-322490441), StringResolver.GetString(-322490461), StringResolver.GetString(-322490417)];

    /// <summary>
    /// Ten entries: -322492397, -322490378, -322491445, -322491668, -322491719, -322490394,
    /// -322491771 and three more. -322491719 and -322491771 also appear in keywordTable026.
    /// </summary>
    private static readonly string[] keywordTable033 = [StringResolver.GetString(-322492397), StringResolver.GetString(-322490378), StringResolver.GetString(-322491445), StringResolver.GetString(-322491668), StringResolver.GetString(-322491719), StringResolver.GetString(-322490394), StringResolver.GetString(-322491771), StringResolver.GetString(-322490601), StringResolver.GetString(-322490619), StringResolver.GetString(-322490592)];

    /// <summary>
    /// Twelve entries: the ten of keywordTable026 in order, then -322490558 and -322490521.
    /// </summary>
    private static readonly string[] keywordTable034 = [StringResolver.GetString(-322491585), StringResolver.GetString(-322491599), StringResolver.GetString(-322527940), StringResolver.GetString(-322491554), StringResolver.GetString(-322491572), StringResolver.GetString(-322491526), StringResolver.GetString(-322491541), StringResolver.GetString(-322491754), StringResolver.GetString(-322491771), StringResolver.GetString(-322491719), StringResolver.GetString(-322490558), StringResolver.GetString(-322490521)];

    /// <summary>
    /// Eight entries, none shared with the neighbouring keywordTable034 or keywordTable036.
    /// </summary>
    private static readonly string[] keywordTable035 = [StringResolver.GetString(-322490736), StringResolver.GetString(-322490691), StringResolver.GetString(-322490711), StringResolver.GetString(-322490669), StringResolver.GetString(-322490627), StringResolver.GetString(-322490648), StringResolver.GetString(-322490857), StringResolver.GetString(-322490880)];

    /// <summary>
    /// An exact copy of keywordTable026's ten arguments, held as a separate array.
    /// </summary>
    private static readonly string[] keywordTable036 = [StringResolver.GetString(-322491585), StringResolver.GetString(-322491599), StringResolver.GetString(-322527940), StringResolver.GetString(-322491554), StringResolver.GetString(-322491572), StringResolver.GetString(-322491526), StringResolver.GetString(-322491541), StringResolver.GetString(-322491754), StringResolver.GetString(-322491771), StringResolver.GetString(-322491719)];

    /// <summary>
    /// Seven entries: -322492397, five more, and -322494070, which appears again in
    /// keywordTable172.
    /// </summary>
    private static readonly string[] keywordTable037 = [StringResolver.GetString(-322492397), StringResolver.GetString(-322490838), StringResolver.GetString(-322490790), StringResolver.GetString(-322490810), StringResolver.GetString(-322490766), StringResolver.GetString(-322490784), StringResolver.GetString(-322494070)];

    /// <summary>
    /// Two entries, -322494022 then -322491849. The same pair opens keywordTable058 in reverse
    /// order.
    /// </summary>
    private static readonly string[] keywordTable038 = [StringResolver.GetString(-322494022), StringResolver.GetString(-322491849)];

    /// <summary>
    /// Two entries, -322494042 and -322493993. The second also appears in keywordTable045 and
    /// keywordTable273.
    /// </summary>
    private static readonly string[] keywordTable039 = [StringResolver.GetString(-322494042), StringResolver.GetString(-322493993)];

    /// <summary>
    /// Three entries: -322491668, -322528300, -322494013. -322528300 recurs in keywordTable148, 184
    /// and 266.
    /// </summary>
    private static readonly string[] keywordTable040 = [StringResolver.GetString(-322491668), StringResolver.GetString(-322528300), StringResolver.GetString(-322494013)];

    /// <summary>
    /// Six entries, opening with -322491668 and closing with -322491849. The fifth, -322494146, is
    /// one of the arguments most often repeated in later tables.
    /// </summary>
    private static readonly string[] keywordTable041 = [StringResolver.GetString(-322491668), StringResolver.GetString(-322493968), StringResolver.GetString(-322493981), StringResolver.GetString(-322494189), StringResolver.GetString(-322494146), StringResolver.GetString(-322491849)];

    /// <summary>
    /// Four entries: -322494163, -322492397, -322491668, -322519161. The first pair appears
    /// reversed at the end of keywordTable054, 135 and 141.
    /// </summary>
    private static readonly string[] keywordTable042 = [StringResolver.GetString(-322494163), StringResolver.GetString(-322492397), StringResolver.GetString(-322491668), StringResolver.GetString(-322519161)];

    /// <summary>
    /// Ten entries with no lead run shared with earlier tables. Its seventh and ninth arguments,
    /// -322494089 and -322494107, each recur in many later tables.
    /// </summary>
    private static readonly string[] keywordTable043 = [StringResolver.GetString(-322492336), StringResolver.GetString(-322492415), StringResolver.GetString(-322494121), StringResolver.GetString(-322491771), StringResolver.GetString(-322494140), StringResolver.GetString(-322527940), StringResolver.GetString(-322494089), StringResolver.GetString(-322525042), StringResolver.GetString(-322494107), StringResolver.GetString(-322494314)];

    /// <summary>
    /// Two entries, -322494336 and -322494285. -322494336 also opens keywordTable077, 078, 079 and
    /// 282.
    /// </summary>
    private static readonly string[] keywordTable044 = [StringResolver.GetString(-322494336), StringResolver.GetString(-322494285)];

    /// <summary>
    /// Five entries. It reuses -322491518 and -322492415 from keywordTable024, -322493993 from
    /// keywordTable039, and -322494022, and adds -322494304.
    /// </summary>
    private static readonly string[] keywordTable045 = [StringResolver.GetString(-322491518), StringResolver.GetString(-322492415), StringResolver.GetString(-322493993), StringResolver.GetString(-322494022), StringResolver.GetString(-322494304)];

    /// <summary>
    /// Three entries: -322492415, -322494336, -322494251. -322494251 also starts keywordTable361.
    /// </summary>
    private static readonly string[] keywordTable046 = [StringResolver.GetString(-322492415), StringResolver.GetString(-322494336), StringResolver.GetString(-322494251)];

    /// <summary>
    /// Four entries: -322491518, -322492415, -322494022 (keywordTable045 without -322493993), then
    /// -322494210.
    /// </summary>
    private static readonly string[] keywordTable047 = [StringResolver.GetString(-322491518), StringResolver.GetString(-322492415), StringResolver.GetString(-322494022), StringResolver.GetString(-322494210)];

    /// <summary>
    /// Three entries: -322494227, which heads dozens of later tables, followed by -322494435 and
    /// -322494022.
    /// </summary>
    private static readonly string[] keywordTable048 = [StringResolver.GetString(-322494227), StringResolver.GetString(-322494435), StringResolver.GetString(-322494022)];

    /// <summary>
    /// Seven entries. -322494452 also leads keywordTable050 and keywordTable051, and the run
    /// -322490394, -322494463, -322491207 appears in all three.
    /// </summary>
    private static readonly string[] keywordTable049 = [StringResolver.GetString(-322494452), StringResolver.GetString(-322492397), StringResolver.GetString(-322494107), StringResolver.GetString(-322490394), StringResolver.GetString(-322494463), StringResolver.GetString(-322491207), StringResolver.GetString(-322494416)];

    /// <summary>
    /// 19 entries, the longest of the three tables led by -322494452. It adds -322491599 and
    /// -322491526 and ends with a run of four beginning at -322493547.
    /// </summary>
    private static readonly string[] keywordTable050 = [StringResolver.GetString(-322494452), StringResolver.GetString(-322491668), StringResolver.GetString(-322494429), StringResolver.GetString(-322490394), StringResolver.GetString(-322494463), StringResolver.GetString(-322491207), StringResolver.GetString(-322494383), StringResolver.GetString(-322526341), StringResolver.GetString(-322494342), StringResolver.GetString(-322523003), StringResolver.GetString(-322494362), StringResolver.GetString(-322491599), StringResolver.GetString(-322491526), StringResolver.GetString(-322494107), StringResolver.GetString(-322494416), StringResolver.GetString(-322493547), StringResolver.GetString(-322493561), StringResolver.GetString(-322493520), StringResolver.GetString(-322493476)];

    /// <summary>
    /// Seven entries led by -322494452, with the same closing run -322490394, -322494463,
    /// -322491207 as keywordTable049.
    /// </summary>
    private static readonly string[] keywordTable051 = [StringResolver.GetString(-322494452), StringResolver.GetString(-322493496), StringResolver.GetString(-322491526), StringResolver.GetString(-322494107), StringResolver.GetString(-322490394), StringResolver.GetString(-322494463), StringResolver.GetString(-322491207)];

    /// <summary>
    /// 26 entries: -322494227 and -322491668, then a 23-argument block from -322493444 through
    /// -322493035, then -322492397. keywordTable063, 090, 096, 227, 239 and 360 repeat that block
    /// in the same order.
    /// </summary>
    private static readonly string[] keywordTable052 = [StringResolver.GetString(-322494227), StringResolver.GetString(-322491668), StringResolver.GetString(-322493444), StringResolver.GetString(-322493460), StringResolver.GetString(-322493671), StringResolver.GetString(-322493692), StringResolver.GetString(-322526083), StringResolver.GetString(-322493643), StringResolver.GetString(-322493655), StringResolver.GetString(-322493614), StringResolver.GetString(-322493632), StringResolver.GetString(-322493587), StringResolver.GetString(-322493799), StringResolver.GetString(-322493817), StringResolver.GetString(-322493771), StringResolver.GetString(-322493791), StringResolver.GetString(-322493747), StringResolver.GetString(-322493711), StringResolver.GetString(-322493930), StringResolver.GetString(-322493890), StringResolver.GetString(-322493912), StringResolver.GetString(-322493872), StringResolver.GetString(-322493832), StringResolver.GetString(-322493851), StringResolver.GetString(-322493035), StringResolver.GetString(-322492397)];

    /// <summary>
    /// Ten entries opening with -322493055, -322493012, -322493444. keywordTable091 holds the same
    /// arguments except -322492397, with -322493055 moved from first place to last.
    /// </summary>
    private static readonly string[] keywordTable053 = [StringResolver.GetString(-322493055), StringResolver.GetString(-322493012), StringResolver.GetString(-322493444), StringResolver.GetString(-322492962), StringResolver.GetString(-322528240), StringResolver.GetString(-322527940), StringResolver.GetString(-322492982), StringResolver.GetString(-322492932), StringResolver.GetString(-322492950), StringResolver.GetString(-322492397)];

    /// <summary>
    /// Twelve entries: -322494227, -322494435, eight more, and the closing pair -322492397,
    /// -322494163. keywordTable092 is its first ten with the fifth and seventh arguments replaced.
    /// </summary>
    private static readonly string[] keywordTable054 = [StringResolver.GetString(-322494227), StringResolver.GetString(-322494435), StringResolver.GetString(-322493159), StringResolver.GetString(-322493184), StringResolver.GetString(-322493137), StringResolver.GetString(-322491771), StringResolver.GetString(-322493102), StringResolver.GetString(-322493061), StringResolver.GetString(-322493080), StringResolver.GetString(-322493289), StringResolver.GetString(-322492397), StringResolver.GetString(-322494163)];

    /// <summary>
    /// 17 entries. keywordTable093 keeps its first ten arguments, replaces the eleventh, keeps the
    /// next five, drops -322492397 and appends three more.
    /// </summary>
    private static readonly string[] keywordTable055 = [StringResolver.GetString(-322493055), StringResolver.GetString(-322493012), StringResolver.GetString(-322493444), StringResolver.GetString(-322493309), StringResolver.GetString(-322528240), StringResolver.GetString(-322493264), StringResolver.GetString(-322493220), StringResolver.GetString(-322493236), StringResolver.GetString(-322493188), StringResolver.GetString(-322493202), StringResolver.GetString(-322493410), StringResolver.GetString(-322493437), StringResolver.GetString(-322493403), StringResolver.GetString(-322493357), StringResolver.GetString(-322493375), StringResolver.GetString(-322492950), StringResolver.GetString(-322492397)];

    /// <summary>
    /// 19 entries: -322494227, -322491668, -322494435, -322527940, -322493330, a run of thirteen
    /// from -322492514 to -322492561, and -322492397. keywordTable225, 229, 318 and 387 begin with
    /// its first 18 arguments.
    /// </summary>
    private static readonly string[] keywordTable056 = [StringResolver.GetString(-322494227), StringResolver.GetString(-322491668), StringResolver.GetString(-322494435), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322492514), StringResolver.GetString(-322492530), StringResolver.GetString(-322492486), StringResolver.GetString(-322492505), StringResolver.GetString(-322492464), StringResolver.GetString(-322492425), StringResolver.GetString(-322492443), StringResolver.GetString(-322492651), StringResolver.GetString(-322492669), StringResolver.GetString(-322492627), StringResolver.GetString(-322492585), StringResolver.GetString(-322492546), StringResolver.GetString(-322492561), StringResolver.GetString(-322492397)];

    /// <summary>
    /// Nine entries. keywordTable256 has the same first six and the closing pair -322492777,
    /// -322492738, with -322648476 inserted before that pair and without -322492397.
    /// </summary>
    private static readonly string[] keywordTable057 = [StringResolver.GetString(-322493055), StringResolver.GetString(-322494227), StringResolver.GetString(-322494435), StringResolver.GetString(-322493159), StringResolver.GetString(-322493012), StringResolver.GetString(-322529099), StringResolver.GetString(-322492777), StringResolver.GetString(-322492738), StringResolver.GetString(-322492397)];

    /// <summary>
    /// Three entries: -322491849, -322494022, -322492397.
    /// </summary>
    private static readonly string[] keywordTable058 = [StringResolver.GetString(-322491849), StringResolver.GetString(-322494022), StringResolver.GetString(-322492397)];

    /// <summary>
    /// 41 entries beginning with -322491668, -322531264. keywordTable351 is exactly its first 25
    /// arguments, and the fifteen from -322496055 to -322496507 also appear, in order, inside
    /// keywordTable368.
    /// </summary>
    private static readonly string[] keywordTable059 = [StringResolver.GetString(-322491668), StringResolver.GetString(-322531264), StringResolver.GetString(-322492766), StringResolver.GetString(-322492714), StringResolver.GetString(-322492724), StringResolver.GetString(-322494107), StringResolver.GetString(-322492733), StringResolver.GetString(-322492691), StringResolver.GetString(-322492900), StringResolver.GetString(-322492915), StringResolver.GetString(-322492866), StringResolver.GetString(-322492880), StringResolver.GetString(-322492895), StringResolver.GetString(-322527940), StringResolver.GetString(-322492856), StringResolver.GetString(-322492805), StringResolver.GetString(-322492819), StringResolver.GetString(-322496100), StringResolver.GetString(-322528240), StringResolver.GetString(-322496114), StringResolver.GetString(-322496128), StringResolver.GetString(-322496078), StringResolver.GetString(-322496092), StringResolver.GetString(-322496042), StringResolver.GetString(-322524775), StringResolver.GetString(-322496055), StringResolver.GetString(-322496015), StringResolver.GetString(-322496240), StringResolver.GetString(-322496199), StringResolver.GetString(-322496223), StringResolver.GetString(-322493791), StringResolver.GetString(-322496181), StringResolver.GetString(-322493711), StringResolver.GetString(-322496148), StringResolver.GetString(-322496370), StringResolver.GetString(-322496340), StringResolver.GetString(-322496300), StringResolver.GetString(-322496269), StringResolver.GetString(-322496485), StringResolver.GetString(-322496507), StringResolver.GetString(-322492397)];

    /// <summary>
    /// Three entries: -322494227 then -322496472, -322496434.
    /// </summary>
    private static readonly string[] keywordTable060 = [StringResolver.GetString(-322494227), StringResolver.GetString(-322496472), StringResolver.GetString(-322496434)];

    /// <summary>
    /// Two entries, -322494022 and -322494227.
    /// </summary>
    private static readonly string[] keywordTable061 = [StringResolver.GetString(-322494022), StringResolver.GetString(-322494227)];

    /// <summary>
    /// Three entries: -322491668, -322496399, -322494146. The last two appear in the opposite order
    /// in the twelve-argument run that opens keywordTable064.
    /// </summary>
    private static readonly string[] keywordTable062 = [StringResolver.GetString(-322491668), StringResolver.GetString(-322496399), StringResolver.GetString(-322494146)];

    /// <summary>
    /// 29 entries: the first 25 of keywordTable052 followed by -322496415, -322495611, -322495582,
    /// -322495548. keywordTable360 is an exact copy.
    /// </summary>
    private static readonly string[] keywordTable063 = [StringResolver.GetString(-322494227), StringResolver.GetString(-322491668), StringResolver.GetString(-322493444), StringResolver.GetString(-322493460), StringResolver.GetString(-322493671), StringResolver.GetString(-322493692), StringResolver.GetString(-322526083), StringResolver.GetString(-322493643), StringResolver.GetString(-322493655), StringResolver.GetString(-322493614), StringResolver.GetString(-322493632), StringResolver.GetString(-322493587), StringResolver.GetString(-322493799), StringResolver.GetString(-322493817), StringResolver.GetString(-322493771), StringResolver.GetString(-322493791), StringResolver.GetString(-322493747), StringResolver.GetString(-322493711), StringResolver.GetString(-322493930), StringResolver.GetString(-322493890), StringResolver.GetString(-322493912), StringResolver.GetString(-322493872), StringResolver.GetString(-322493832), StringResolver.GetString(-322493851), StringResolver.GetString(-322493035), StringResolver.GetString(-322496415), StringResolver.GetString(-322495611), StringResolver.GetString(-322495582), StringResolver.GetString(-322495548)];

    /// <summary>
    /// Twelve entries: -322491668, -322494227, -322494146, -322496399, -322495517, -322527940,
    /// -322493330, -322491828, -322491804, -322495734, -322495690, -322495707. This sequence opens
    /// keywordTable068, 086, 130, 199, 206, 211, 232, 233, 260, 289, 314, 328, 365, 368 and 386.
    /// keywordTable247 and 362 are exact copies. A change here is not reflected in any of them.
    /// </summary>
    private static readonly string[] keywordTable064 = [StringResolver.GetString(-322491668), StringResolver.GetString(-322494227), StringResolver.GetString(-322494146), StringResolver.GetString(-322496399), StringResolver.GetString(-322495517), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322495734), StringResolver.GetString(-322495690), StringResolver.GetString(-322495707)];

    /// <summary>
    /// Eight entries opening with -322495669, -322527940, -322493330. The pair -322527940,
    /// -322493330 appears together in a large number of tables in this file.
    /// </summary>
    private static readonly string[] keywordTable065 = [StringResolver.GetString(-322495669), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322495632), StringResolver.GetString(-322492530), StringResolver.GetString(-322495841), StringResolver.GetString(-322495859), StringResolver.GetString(-322495814)];

    /// <summary>
    /// 21 entries beginning with -322494227, -322491668, -322495829. keywordTable249 and
    /// keywordTable363 repeat it exactly, and keywordTable245 uses its first ten arguments with
    /// -322648344 inserted second.
    /// </summary>
    private static readonly string[] keywordTable066 = [StringResolver.GetString(-322494227), StringResolver.GetString(-322491668), StringResolver.GetString(-322495829), StringResolver.GetString(-322493460), StringResolver.GetString(-322493671), StringResolver.GetString(-322493692), StringResolver.GetString(-322526083), StringResolver.GetString(-322493643), StringResolver.GetString(-322495786), StringResolver.GetString(-322495802), StringResolver.GetString(-322495758), StringResolver.GetString(-322493890), StringResolver.GetString(-322495974), StringResolver.GetString(-322493912), StringResolver.GetString(-322495994), StringResolver.GetString(-322493614), StringResolver.GetString(-322495948), StringResolver.GetString(-322495906), StringResolver.GetString(-322495931), StringResolver.GetString(-322495899), StringResolver.GetString(-322495100)];

    /// <summary>
    /// Ten entries led by -322494227, -322524600. keywordTable324 extends it by two,
    /// keywordTable364 is its first nine, and keywordTable306 keeps only the first four plus
    /// -322495140.
    /// </summary>
    private static readonly string[] keywordTable067 = [StringResolver.GetString(-322494227), StringResolver.GetString(-322524600), StringResolver.GetString(-322496223), StringResolver.GetString(-322495014), StringResolver.GetString(-322494977), StringResolver.GetString(-322494999), StringResolver.GetString(-322495221), StringResolver.GetString(-322495177), StringResolver.GetString(-322495140), StringResolver.GetString(-322495106)];

    /// <summary>
    /// 18 entries: the twelve-argument run of keywordTable064 plus -322493791, -322496181,
    /// -322495136, -322496370, -322495354, -322495314. keywordTable365 is an exact copy, and
    /// keywordTable386 adds three more.
    /// </summary>
    private static readonly string[] keywordTable068 = [StringResolver.GetString(-322491668), StringResolver.GetString(-322494227), StringResolver.GetString(-322494146), StringResolver.GetString(-322496399), StringResolver.GetString(-322495517), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322495734), StringResolver.GetString(-322495690), StringResolver.GetString(-322495707), StringResolver.GetString(-322493791), StringResolver.GetString(-322496181), StringResolver.GetString(-322495136), StringResolver.GetString(-322496370), StringResolver.GetString(-322495354), StringResolver.GetString(-322495314)];

    /// <summary>
    /// Ten entries beginning with -322491668, -322494146, -322495279. -322495279 also leads
    /// keywordTable070, 072 and 073.
    /// </summary>
    private static readonly string[] keywordTable069 = [StringResolver.GetString(-322491668), StringResolver.GetString(-322494146), StringResolver.GetString(-322495279), StringResolver.GetString(-322495233), StringResolver.GetString(-322495250), StringResolver.GetString(-322495461), StringResolver.GetString(-322495487), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322495442)];

    /// <summary>
    /// Four entries: -322495279, -322491668, -322495400, -322495414.
    /// </summary>
    private static readonly string[] keywordTable070 = [StringResolver.GetString(-322495279), StringResolver.GetString(-322491668), StringResolver.GetString(-322495400), StringResolver.GetString(-322495414)];

    /// <summary>
    /// Six entries: -322494227, -322495279, -322495364, -322495383, -322495177, -322495140.
    /// keywordTable290 is the same without -322495177.
    /// </summary>
    private static readonly string[] keywordTable071 = [StringResolver.GetString(-322494227), StringResolver.GetString(-322495279), StringResolver.GetString(-322495364), StringResolver.GetString(-322495383), StringResolver.GetString(-322495177), StringResolver.GetString(-322495140)];

    /// <summary>
    /// Two entries, -322495279 and -322494573.
    /// </summary>
    private static readonly string[] keywordTable072 = [StringResolver.GetString(-322495279), StringResolver.GetString(-322494573)];

    /// <summary>
    /// Six entries: -322495279, -322495364 and four more.
    /// </summary>
    private static readonly string[] keywordTable073 = [StringResolver.GetString(-322495279), StringResolver.GetString(-322495364), StringResolver.GetString(-322494540), StringResolver.GetString(-322494500), StringResolver.GetString(-322494522), StringResolver.GetString(-322494472)];

    /// <summary>
    /// 16 entries. keywordTable327 shares its opening -322491668, -322494146 and its closing run
    /// -322494769, -322494725, -322494951.
    /// </summary>
    private static readonly string[] keywordTable074 = [StringResolver.GetString(-322491668), StringResolver.GetString(-322494146), StringResolver.GetString(-322494694), StringResolver.GetString(-322494718), StringResolver.GetString(-322494684), StringResolver.GetString(-322494653), StringResolver.GetString(-322494608), StringResolver.GetString(-322494624), StringResolver.GetString(-322490913), StringResolver.GetString(-322494835), StringResolver.GetString(-322494845), StringResolver.GetString(-322494800), StringResolver.GetString(-322494815), StringResolver.GetString(-322494769), StringResolver.GetString(-322494725), StringResolver.GetString(-322494951)];

    /// <summary>
    /// Three entries: -322494336, -322494924, -322494342.
    /// </summary>
    private static readonly string[] keywordTable075 = [StringResolver.GetString(-322494336), StringResolver.GetString(-322494924), StringResolver.GetString(-322494342)];

    /// <summary>
    /// Nine entries ending with -322491771, -322498052. That pair recurs side by side in many later
    /// tables, such as keywordTable113, 119 and 126.
    /// </summary>
    private static readonly string[] keywordTable076 = [StringResolver.GetString(-322494884), StringResolver.GetString(-322494902), StringResolver.GetString(-322494853), StringResolver.GetString(-322494876), StringResolver.GetString(-322498154), StringResolver.GetString(-322498114), StringResolver.GetString(-322498083), StringResolver.GetString(-322491771), StringResolver.GetString(-322498052)];

    /// <summary>
    /// Seven entries: -322494336, -322494884 (which also opens keywordTable076), and five more.
    /// </summary>
    private static readonly string[] keywordTable077 = [StringResolver.GetString(-322494336), StringResolver.GetString(-322494884), StringResolver.GetString(-322498067), StringResolver.GetString(-322498276), StringResolver.GetString(-322498285), StringResolver.GetString(-322498241), StringResolver.GetString(-322498222)];

    /// <summary>
    /// Eight entries. keywordTable079 opens with these same eight in order and continues with
    /// sixteen more.
    /// </summary>
    private static readonly string[] keywordTable078 = [StringResolver.GetString(-322494336), StringResolver.GetString(-322491668), StringResolver.GetString(-322498192), StringResolver.GetString(-322498402), StringResolver.GetString(-322498426), StringResolver.GetString(-322498392), StringResolver.GetString(-322498353), StringResolver.GetString(-322498323)];

    /// <summary>
    /// 24 entries: the eight of keywordTable078 followed by -322528240 and fifteen further
    /// arguments.
    /// </summary>
    private static readonly string[] keywordTable079 = [StringResolver.GetString(-322494336), StringResolver.GetString(-322491668), StringResolver.GetString(-322498192), StringResolver.GetString(-322498402), StringResolver.GetString(-322498426), StringResolver.GetString(-322498392), StringResolver.GetString(-322498353), StringResolver.GetString(-322498323), StringResolver.GetString(-322528240), StringResolver.GetString(-322498556), StringResolver.GetString(-322498511), StringResolver.GetString(-322498465), StringResolver.GetString(-322498483), StringResolver.GetString(-322498442), StringResolver.GetString(-322498459), StringResolver.GetString(-322497651), StringResolver.GetString(-322497573), StringResolver.GetString(-322497595), StringResolver.GetString(-322438046), StringResolver.GetString(-322539946), StringResolver.GetString(-322438929), StringResolver.GetString(-322439071), StringResolver.GetString(-322497552), StringResolver.GetString(-322497560)];

    /// <summary>
    /// Three entries led by -322497568, which also opens keywordTable081.
    /// </summary>
    private static readonly string[] keywordTable080 = [StringResolver.GetString(-322497568), StringResolver.GetString(-322497775), StringResolver.GetString(-322497736)];

    /// <summary>
    /// 22 entries: -322497568, -322494336, then twenty more, including the recurring pair
    /// -322491828, -322491804.
    /// </summary>
    private static readonly string[] keywordTable081 = [StringResolver.GetString(-322497568), StringResolver.GetString(-322494336), StringResolver.GetString(-322497697), StringResolver.GetString(-322497723), StringResolver.GetString(-322497685), StringResolver.GetString(-322497893), StringResolver.GetString(-322497914), StringResolver.GetString(-322497874), StringResolver.GetString(-322497837), StringResolver.GetString(-322497793), StringResolver.GetString(-322497820), StringResolver.GetString(-322498034), StringResolver.GetString(-322498005), StringResolver.GetString(-322497983), StringResolver.GetString(-322497128), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322497108), StringResolver.GetString(-322497066), StringResolver.GetString(-322497030), StringResolver.GetString(-322497249), StringResolver.GetString(-322497270)];

    /// <summary>
    /// Four entries: -322491668, -322527940, -322493330, -322494022.
    /// </summary>
    private static readonly string[] keywordTable082 = [StringResolver.GetString(-322491668), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322494022)];

    /// <summary>
    /// 17 entries. It shares -322494718, -322494684, -322494653, -322494835, -322494845, -322494815
    /// and -322490913 with keywordTable074, in a different order.
    /// </summary>
    private static readonly string[] keywordTable083 = [StringResolver.GetString(-322491668), StringResolver.GetString(-322497230), StringResolver.GetString(-322494146), StringResolver.GetString(-322494718), StringResolver.GetString(-322494684), StringResolver.GetString(-322497185), StringResolver.GetString(-322497156), StringResolver.GetString(-322497174), StringResolver.GetString(-322494835), StringResolver.GetString(-322494845), StringResolver.GetString(-322497389), StringResolver.GetString(-322497403), StringResolver.GetString(-322497357), StringResolver.GetString(-322494653), StringResolver.GetString(-322494815), StringResolver.GetString(-322497376), StringResolver.GetString(-322490913)];

    /// <summary>
    /// Five entries: -322491849 and four more.
    /// </summary>
    private static readonly string[] keywordTable084 = [StringResolver.GetString(-322491849), StringResolver.GetString(-322497341), StringResolver.GetString(-322497304), StringResolver.GetString(-322497517), StringResolver.GetString(-322497487)];

    /// <summary>
    /// Five entries: -322494227 and four more.
    /// </summary>
    private static readonly string[] keywordTable085 = [StringResolver.GetString(-322494227), StringResolver.GetString(-322497454), StringResolver.GetString(-322497424), StringResolver.GetString(-322496612), StringResolver.GetString(-322496634)];

    /// <summary>
    /// 19 entries: keywordTable064's twelve-argument run, then -322492651, -322496594, -322496557,
    /// -322496516, -322524600, -322494999, -322496537.
    /// </summary>
    private static readonly string[] keywordTable086 = [StringResolver.GetString(-322491668), StringResolver.GetString(-322494227), StringResolver.GetString(-322494146), StringResolver.GetString(-322496399), StringResolver.GetString(-322495517), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322495734), StringResolver.GetString(-322495690), StringResolver.GetString(-322495707), StringResolver.GetString(-322492651), StringResolver.GetString(-322496594), StringResolver.GetString(-322496557), StringResolver.GetString(-322496516), StringResolver.GetString(-322524600), StringResolver.GetString(-322494999), StringResolver.GetString(-322496537)];

    /// <summary>
    /// Four entries: -322491668, -322495899, -322491828, -322491804.
    /// </summary>
    private static readonly string[] keywordTable087 = [StringResolver.GetString(-322491668), StringResolver.GetString(-322495899), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804)];

    /// <summary>
    /// Four entries: -322495899, -322496751, -322496716, -322495931.
    /// </summary>
    private static readonly string[] keywordTable088 = [StringResolver.GetString(-322495899), StringResolver.GetString(-322496751), StringResolver.GetString(-322496716), StringResolver.GetString(-322495931)];

    /// <summary>
    /// Eight entries: -322491668, -322496751, the recurring pair -322491828, -322491804, and four
    /// more.
    /// </summary>
    private static readonly string[] keywordTable089 = [StringResolver.GetString(-322491668), StringResolver.GetString(-322496751), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322496674), StringResolver.GetString(-322496704), StringResolver.GetString(-322496653), StringResolver.GetString(-322496880)];

    /// <summary>
    /// 40 entries: the first 25 of keywordTable052, then fifteen more ending with -322497004.
    /// keywordTable096 extends it by three, keywordTable227 by four, and keywordTable239 contains
    /// all of it after a three-argument lead.
    /// </summary>
    private static readonly string[] keywordTable090 = [StringResolver.GetString(-322494227), StringResolver.GetString(-322491668), StringResolver.GetString(-322493444), StringResolver.GetString(-322493460), StringResolver.GetString(-322493671), StringResolver.GetString(-322493692), StringResolver.GetString(-322526083), StringResolver.GetString(-322493643), StringResolver.GetString(-322493655), StringResolver.GetString(-322493614), StringResolver.GetString(-322493632), StringResolver.GetString(-322493587), StringResolver.GetString(-322493799), StringResolver.GetString(-322493817), StringResolver.GetString(-322493771), StringResolver.GetString(-322493791), StringResolver.GetString(-322493747), StringResolver.GetString(-322493711), StringResolver.GetString(-322493930), StringResolver.GetString(-322493890), StringResolver.GetString(-322493912), StringResolver.GetString(-322493872), StringResolver.GetString(-322493832), StringResolver.GetString(-322493851), StringResolver.GetString(-322493035), StringResolver.GetString(-322496415), StringResolver.GetString(-322495611), StringResolver.GetString(-322495948), StringResolver.GetString(-322495906), StringResolver.GetString(-322495931), StringResolver.GetString(-322495899), StringResolver.GetString(-322495100), StringResolver.GetString(-322496896), StringResolver.GetString(-322496848), StringResolver.GetString(-322496864), StringResolver.GetString(-322496815), StringResolver.GetString(-322496773), StringResolver.GetString(-322495582), StringResolver.GetString(-322495548), StringResolver.GetString(-322497004)];

    /// <summary>
    /// Nine entries: keywordTable053 without -322492397, with -322493055 moved from first place to
    /// last.
    /// </summary>
    private static readonly string[] keywordTable091 = [StringResolver.GetString(-322493012), StringResolver.GetString(-322493444), StringResolver.GetString(-322492962), StringResolver.GetString(-322528240), StringResolver.GetString(-322527940), StringResolver.GetString(-322492982), StringResolver.GetString(-322492932), StringResolver.GetString(-322492950), StringResolver.GetString(-322493055)];

    /// <summary>
    /// Ten entries: keywordTable054's first ten, with -322496975 and -322496937 in the fifth and
    /// seventh places.
    /// </summary>
    private static readonly string[] keywordTable092 = [StringResolver.GetString(-322494227), StringResolver.GetString(-322494435), StringResolver.GetString(-322493159), StringResolver.GetString(-322493184), StringResolver.GetString(-322496975), StringResolver.GetString(-322491771), StringResolver.GetString(-322496937), StringResolver.GetString(-322493061), StringResolver.GetString(-322493080), StringResolver.GetString(-322493289)];

    /// <summary>
    /// 19 entries, the variant of keywordTable055 described there, ending with -322496925,
    /// -322500210, -322500166.
    /// </summary>
    private static readonly string[] keywordTable093 = [StringResolver.GetString(-322493055), StringResolver.GetString(-322493012), StringResolver.GetString(-322493444), StringResolver.GetString(-322493309), StringResolver.GetString(-322528240), StringResolver.GetString(-322493264), StringResolver.GetString(-322493220), StringResolver.GetString(-322493236), StringResolver.GetString(-322493188), StringResolver.GetString(-322493202), StringResolver.GetString(-322496897), StringResolver.GetString(-322493437), StringResolver.GetString(-322493403), StringResolver.GetString(-322493357), StringResolver.GetString(-322493375), StringResolver.GetString(-322492950), StringResolver.GetString(-322496925), StringResolver.GetString(-322500210), StringResolver.GetString(-322500166)];

    /// <summary>
    /// Three entries: -322494227, -322493444, -322493671. keywordTable095 differs only in its last
    /// entry, and keywordTable250 and 251 form the same pair with -322495829 in place of
    /// -322493444.
    /// </summary>
    private static readonly string[] keywordTable094 = [StringResolver.GetString(-322494227), StringResolver.GetString(-322493444), StringResolver.GetString(-322493671)];

    /// <summary>
    /// Three entries: keywordTable094 with -322493912 as the last entry.
    /// </summary>
    private static readonly string[] keywordTable095 = [StringResolver.GetString(-322494227), StringResolver.GetString(-322493444), StringResolver.GetString(-322493912)];

    /// <summary>
    /// 43 entries: the 40 of keywordTable090 followed by -322524600, -322494999, -322500186.
    /// </summary>
    private static readonly string[] keywordTable096 = [StringResolver.GetString(-322494227), StringResolver.GetString(-322491668), StringResolver.GetString(-322493444), StringResolver.GetString(-322493460), StringResolver.GetString(-322493671), StringResolver.GetString(-322493692), StringResolver.GetString(-322526083), StringResolver.GetString(-322493643), StringResolver.GetString(-322493655), StringResolver.GetString(-322493614), StringResolver.GetString(-322493632), StringResolver.GetString(-322493587), StringResolver.GetString(-322493799), StringResolver.GetString(-322493817), StringResolver.GetString(-322493771), StringResolver.GetString(-322493791), StringResolver.GetString(-322493747), StringResolver.GetString(-322493711), StringResolver.GetString(-322493930), StringResolver.GetString(-322493890), StringResolver.GetString(-322493912), StringResolver.GetString(-322493872), StringResolver.GetString(-322493832), StringResolver.GetString(-322493851), StringResolver.GetString(-322493035), StringResolver.GetString(-322496415), StringResolver.GetString(-322495611), StringResolver.GetString(-322495948), StringResolver.GetString(-322495906), StringResolver.GetString(-322495931), StringResolver.GetString(-322495899), StringResolver.GetString(-322495100), StringResolver.GetString(-322496896), StringResolver.GetString(-322496848), StringResolver.GetString(-322496864), StringResolver.GetString(-322496815), StringResolver.GetString(-322496773), StringResolver.GetString(-322495582), StringResolver.GetString(-322495548), StringResolver.GetString(-322497004), StringResolver.GetString(-322524600), StringResolver.GetString(-322494999), StringResolver.GetString(-322500186)];

    /// <summary>
    /// Nine entries opening with -322500139, -322491668, -322506442, the same three that open
    /// keywordTable127.
    /// </summary>
    private static readonly string[] keywordTable097 = [StringResolver.GetString(-322500139), StringResolver.GetString(-322491668), StringResolver.GetString(-322506442), StringResolver.GetString(-322500100), StringResolver.GetString(-322500114), StringResolver.GetString(-322500128), StringResolver.GetString(-322494089), StringResolver.GetString(-322500337), StringResolver.GetString(-322500292)];

    /// <summary>
    /// 28 entries opening with -322500310, which also leads keywordTable378. Both tables end with
    /// -322491719.
    /// </summary>
    private static readonly string[] keywordTable098 = [StringResolver.GetString(-322500310), StringResolver.GetString(-322500272), StringResolver.GetString(-322500230), StringResolver.GetString(-322500247), StringResolver.GetString(-322500465), StringResolver.GetString(-322500429), StringResolver.GetString(-322500448), StringResolver.GetString(-322491771), StringResolver.GetString(-322498052), StringResolver.GetString(-322500397), StringResolver.GetString(-322500415), StringResolver.GetString(-322494146), StringResolver.GetString(-322500377), StringResolver.GetString(-322500594), StringResolver.GetString(-322500568), StringResolver.GetString(-322500539), StringResolver.GetString(-322500502), StringResolver.GetString(-322499687), StringResolver.GetString(-322499707), StringResolver.GetString(-322499667), StringResolver.GetString(-322499629), StringResolver.GetString(-322499590), StringResolver.GetString(-322499810), StringResolver.GetString(-322499832), StringResolver.GetString(-322499802), StringResolver.GetString(-322499769), StringResolver.GetString(-322499736), StringResolver.GetString(-322491719)];

    /// <summary>
    /// Three entries, -322500465, -322500429, -322499736, all of which also appear in
    /// keywordTable098.
    /// </summary>
    private static readonly string[] keywordTable099 = [StringResolver.GetString(-322500465), StringResolver.GetString(-322500429), StringResolver.GetString(-322499736)];

    /// <summary>
    /// Six entries: -322499944, -322491668, -322500247, -322499962, -322499919, -322491719.
    /// </summary>
    private static readonly string[] keywordTable100 = [StringResolver.GetString(-322499944), StringResolver.GetString(-322491668), StringResolver.GetString(-322500247), StringResolver.GetString(-322499962), StringResolver.GetString(-322499919), StringResolver.GetString(-322491719)];

    /// <summary>
    /// Seven entries. keywordTable108 is an exact copy, and keywordTable128 holds the same
    /// arguments with -322491668 moved to the front and -322494146 added.
    /// </summary>
    private static readonly string[] keywordTable101 = [StringResolver.GetString(-322499881), StringResolver.GetString(-322491668), StringResolver.GetString(-322499901), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322499863), StringResolver.GetString(-322500073)];

    /// <summary>
    /// Six entries led by -322500089, ending with -322494013 as keywordTable040 does.
    /// </summary>
    private static readonly string[] keywordTable102 = [StringResolver.GetString(-322500089), StringResolver.GetString(-322491668), StringResolver.GetString(-322500043), StringResolver.GetString(-322528240), StringResolver.GetString(-322500056), StringResolver.GetString(-322494013)];

    /// <summary>
    /// Seven entries: -322527719, -322500005, -322500024, then -322494653, -322499973, -322499992,
    /// -322499182. keywordTable234 ends with the same last four.
    /// </summary>
    private static readonly string[] keywordTable103 = [StringResolver.GetString(-322527719), StringResolver.GetString(-322500005), StringResolver.GetString(-322500024), StringResolver.GetString(-322494653), StringResolver.GetString(-322499973), StringResolver.GetString(-322499992), StringResolver.GetString(-322499182)];

    /// <summary>
    /// Ten entries. keywordTable292 replaces its first, fourth and fifth arguments with -322654222,
    /// -322527719, -322500005 and keeps the rest in order.
    /// </summary>
    private static readonly string[] keywordTable104 = [StringResolver.GetString(-322499137), StringResolver.GetString(-322499105), StringResolver.GetString(-322499127), StringResolver.GetString(-322499087), StringResolver.GetString(-322499099), StringResolver.GetString(-322500024), StringResolver.GetString(-322499309), StringResolver.GetString(-322499326), StringResolver.GetString(-322499287), StringResolver.GetString(-322499246)];

    /// <summary>
    /// Six entries: -322499259, -322499137, the recurring pair -322491828, -322491804, then
    /// -322499208, -322499223.
    /// </summary>
    private static readonly string[] keywordTable105 = [StringResolver.GetString(-322499259), StringResolver.GetString(-322499137), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322499208), StringResolver.GetString(-322499223)];

    /// <summary>
    /// Four entries: -322499440, -322499396, -322499419, -322499376. keywordTable107 places them
    /// between -322491668 and two more, and keywordTable123 opens with them.
    /// </summary>
    private static readonly string[] keywordTable106 = [StringResolver.GetString(-322499440), StringResolver.GetString(-322499396), StringResolver.GetString(-322499419), StringResolver.GetString(-322499376)];

    /// <summary>
    /// Seven entries: -322491668, the four of keywordTable106, -322499336, -322499347.
    /// </summary>
    private static readonly string[] keywordTable107 = [StringResolver.GetString(-322491668), StringResolver.GetString(-322499440), StringResolver.GetString(-322499396), StringResolver.GetString(-322499419), StringResolver.GetString(-322499376), StringResolver.GetString(-322499336), StringResolver.GetString(-322499347)];

    /// <summary>
    /// An exact copy of keywordTable101, held as a separate array.
    /// </summary>
    private static readonly string[] keywordTable108 = [StringResolver.GetString(-322499881), StringResolver.GetString(-322491668), StringResolver.GetString(-322499901), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322499863), StringResolver.GetString(-322500073)];

    /// <summary>
    /// Five entries: -322499557, -322491336, -322491668, -322526034, -322526367. keywordTable296 is
    /// an exact copy, and keywordTable110 and 297 start with these five.
    /// </summary>
    private static readonly string[] keywordTable109 = [StringResolver.GetString(-322499557), StringResolver.GetString(-322491336), StringResolver.GetString(-322491668), StringResolver.GetString(-322526034), StringResolver.GetString(-322526367)];

    /// <summary>
    /// Nine entries: keywordTable109's five plus -322499582, -322499534, -322499490, -322499499.
    /// keywordTable297 stops after the first two of those four.
    /// </summary>
    private static readonly string[] keywordTable110 = [StringResolver.GetString(-322499557), StringResolver.GetString(-322491336), StringResolver.GetString(-322491668), StringResolver.GetString(-322526034), StringResolver.GetString(-322526367), StringResolver.GetString(-322499582), StringResolver.GetString(-322499534), StringResolver.GetString(-322499490), StringResolver.GetString(-322499499)];

    /// <summary>
    /// Four entries: -322499557, -322494227, -322491668, -322506442. keywordTable298 is an exact
    /// copy.
    /// </summary>
    private static readonly string[] keywordTable111 = [StringResolver.GetString(-322499557), StringResolver.GetString(-322494227), StringResolver.GetString(-322491668), StringResolver.GetString(-322506442)];

    /// <summary>
    /// Seven entries led by -322499557, -322500073. keywordTable300 is its first five.
    /// </summary>
    private static readonly string[] keywordTable112 = [StringResolver.GetString(-322499557), StringResolver.GetString(-322500073), StringResolver.GetString(-322491668), StringResolver.GetString(-322526034), StringResolver.GetString(-322526367), StringResolver.GetString(-322499490), StringResolver.GetString(-322498662)];

    /// <summary>
    /// 29 entries beginning with -322495400, -322498656. keywordTable240 contains all 29 in order,
    /// between -322491849 and -322499881.
    /// </summary>
    private static readonly string[] keywordTable113 = [StringResolver.GetString(-322495400), StringResolver.GetString(-322498656), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322492530), StringResolver.GetString(-322491668), StringResolver.GetString(-322494022), StringResolver.GetString(-322491771), StringResolver.GetString(-322498052), StringResolver.GetString(-322498608), StringResolver.GetString(-322498617), StringResolver.GetString(-322498570), StringResolver.GetString(-322498581), StringResolver.GetString(-322498800), StringResolver.GetString(-322493851), StringResolver.GetString(-322498753), StringResolver.GetString(-322498777), StringResolver.GetString(-322498738), StringResolver.GetString(-322498689), StringResolver.GetString(-322498706), StringResolver.GetString(-322498918), StringResolver.GetString(-322498937), StringResolver.GetString(-322498901), StringResolver.GetString(-322498868), StringResolver.GetString(-322498831), StringResolver.GetString(-322499046), StringResolver.GetString(-322499071), StringResolver.GetString(-322499029), StringResolver.GetString(-322498993)];

    /// <summary>
    /// Four entries: -322491849, -322498948, -322498967, -322502259.
    /// </summary>
    private static readonly string[] keywordTable114 = [StringResolver.GetString(-322491849), StringResolver.GetString(-322498948), StringResolver.GetString(-322498967), StringResolver.GetString(-322502259)];

    /// <summary>
    /// Four entries led by -322502230, which is also second in keywordTable117.
    /// </summary>
    private static readonly string[] keywordTable115 = [StringResolver.GetString(-322502230), StringResolver.GetString(-322502179), StringResolver.GetString(-322502146), StringResolver.GetString(-322502161)];

    /// <summary>
    /// Three entries: -322521988, -322502379, -322502344.
    /// </summary>
    private static readonly string[] keywordTable116 = [StringResolver.GetString(-322521988), StringResolver.GetString(-322502379), StringResolver.GetString(-322502344)];

    /// <summary>
    /// Six entries: -322502359, -322502230 and four more.
    /// </summary>
    private static readonly string[] keywordTable117 = [StringResolver.GetString(-322502359), StringResolver.GetString(-322502230), StringResolver.GetString(-322502318), StringResolver.GetString(-322502282), StringResolver.GetString(-322502300), StringResolver.GetString(-322502511)];

    /// <summary>
    /// 21 entries: -322491849 followed by twenty more.
    /// </summary>
    private static readonly string[] keywordTable118 = [StringResolver.GetString(-322491849), StringResolver.GetString(-322502468), StringResolver.GetString(-322502487), StringResolver.GetString(-322502445), StringResolver.GetString(-322502410), StringResolver.GetString(-322502429), StringResolver.GetString(-322502647), StringResolver.GetString(-322502613), StringResolver.GetString(-322502580), StringResolver.GetString(-322502550), StringResolver.GetString(-322501750), StringResolver.GetString(-322501713), StringResolver.GetString(-322501684), StringResolver.GetString(-322501647), StringResolver.GetString(-322501869), StringResolver.GetString(-322501842), StringResolver.GetString(-322501805), StringResolver.GetString(-322501778), StringResolver.GetString(-322501995), StringResolver.GetString(-322501963), StringResolver.GetString(-322501932)];

    /// <summary>
    /// 18 entries: a ten-argument run from -322491668 through -322502143, then eight more.
    /// keywordTable194 holds that run alone, and keywordTable226, 309, 317 and 370 open with it.
    /// keywordTable309 also ends with the same last five arguments.
    /// </summary>
    private static readonly string[] keywordTable119 = [StringResolver.GetString(-322491668), StringResolver.GetString(-322501900), StringResolver.GetString(-322494146), StringResolver.GetString(-322501918), StringResolver.GetString(-322502123), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322491771), StringResolver.GetString(-322498052), StringResolver.GetString(-322502143), StringResolver.GetString(-322528805), StringResolver.GetString(-322502103), StringResolver.GetString(-322502055), StringResolver.GetString(-322502019), StringResolver.GetString(-322502041), StringResolver.GetString(-322497230), StringResolver.GetString(-322501238), StringResolver.GetString(-322501199)];

    /// <summary>
    /// Ten entries. keywordTable302 is an exact copy.
    /// </summary>
    private static readonly string[] keywordTable120 = [StringResolver.GetString(-322527719), StringResolver.GetString(-322500005), StringResolver.GetString(-322500024), StringResolver.GetString(-322499309), StringResolver.GetString(-322501167), StringResolver.GetString(-322501132), StringResolver.GetString(-322527940), StringResolver.GetString(-322501349), StringResolver.GetString(-322491771), StringResolver.GetString(-322498052)];

    /// <summary>
    /// 15 entries beginning with -322491668, -322494146, -322527940, -322493330 and ending with
    /// -322501502, -322501466, -322501430.
    /// </summary>
    private static readonly string[] keywordTable121 = [StringResolver.GetString(-322491668), StringResolver.GetString(-322494146), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322501371), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322501333), StringResolver.GetString(-322494835), StringResolver.GetString(-322501295), StringResolver.GetString(-322501251), StringResolver.GetString(-322501277), StringResolver.GetString(-322501502), StringResolver.GetString(-322501466), StringResolver.GetString(-322501430)];

    /// <summary>
    /// Two entries, -322501408 and -322501628.
    /// </summary>
    private static readonly string[] keywordTable122 = [StringResolver.GetString(-322501408), StringResolver.GetString(-322501628)];

    /// <summary>
    /// 22 entries: the four of keywordTable106 followed by eighteen more.
    /// </summary>
    private static readonly string[] keywordTable123 = [StringResolver.GetString(-322499440), StringResolver.GetString(-322499396), StringResolver.GetString(-322499419), StringResolver.GetString(-322499376), StringResolver.GetString(-322501593), StringResolver.GetString(-322501551), StringResolver.GetString(-322501517), StringResolver.GetString(-322500716), StringResolver.GetString(-322500682), StringResolver.GetString(-322500644), StringResolver.GetString(-322500611), StringResolver.GetString(-322500637), StringResolver.GetString(-322500856), StringResolver.GetString(-322500822), StringResolver.GetString(-322500793), StringResolver.GetString(-322500970), StringResolver.GetString(-322500953), StringResolver.GetString(-322500870), StringResolver.GetString(-322501092), StringResolver.GetString(-322501061), StringResolver.GetString(-322501027), StringResolver.GetString(-322501000)];

    /// <summary>
    /// Seven entries: -322491849, -322635369, -322635389 and four more. -322635389 pairs with
    /// -322499881 in keywordTable241.
    /// </summary>
    private static readonly string[] keywordTable124 = [StringResolver.GetString(-322491849), StringResolver.GetString(-322635369), StringResolver.GetString(-322635389), StringResolver.GetString(-322635343), StringResolver.GetString(-322635305), StringResolver.GetString(-322635268), StringResolver.GetString(-322635489)];

    /// <summary>
    /// Two entries, -322635512 and -322635472. keywordTable304 is an exact copy.
    /// </summary>
    private static readonly string[] keywordTable125 = [StringResolver.GetString(-322635512), StringResolver.GetString(-322635472)];

    /// <summary>
    /// The longest table in this file, with 87 entries, opening with -322491668, -322491849 and
    /// ending with -322637668. It takes scattered arguments from other tables, such as -322491771
    /// followed by -322498052, rather than whole shared runs.
    /// </summary>
    private static readonly string[] keywordTable126 = [StringResolver.GetString(-322491668), StringResolver.GetString(-322491849), StringResolver.GetString(-322635434), StringResolver.GetString(-322497685), StringResolver.GetString(-322491828), StringResolver.GetString(-322635393), StringResolver.GetString(-322493655), StringResolver.GetString(-322635419), StringResolver.GetString(-322635629), StringResolver.GetString(-322498800), StringResolver.GetString(-322635590), StringResolver.GetString(-322635611), StringResolver.GetString(-322491771), StringResolver.GetString(-322498052), StringResolver.GetString(-322635571), StringResolver.GetString(-322635527), StringResolver.GetString(-322635745), StringResolver.GetString(-322635719), StringResolver.GetString(-322635688), StringResolver.GetString(-322635660), StringResolver.GetString(-322634864), StringResolver.GetString(-322634819), StringResolver.GetString(-322634845), StringResolver.GetString(-322634808), StringResolver.GetString(-322634774), StringResolver.GetString(-322634996), StringResolver.GetString(-322634974), StringResolver.GetString(-322634940), StringResolver.GetString(-322634912), StringResolver.GetString(-322635134), StringResolver.GetString(-322635091), StringResolver.GetString(-322635054), StringResolver.GetString(-322635016), StringResolver.GetString(-322635037), StringResolver.GetString(-322635201), StringResolver.GetString(-322635170), StringResolver.GetString(-322635200), StringResolver.GetString(-322635165), StringResolver.GetString(-322634306), StringResolver.GetString(-322634336), StringResolver.GetString(-322634298), StringResolver.GetString(-322634258), StringResolver.GetString(-322634474), StringResolver.GetString(-322634441), StringResolver.GetString(-322634417), StringResolver.GetString(-322495690), StringResolver.GetString(-322634377), StringResolver.GetString(-322493711), StringResolver.GetString(-322634397), StringResolver.GetString(-322634612), StringResolver.GetString(-322634574), StringResolver.GetString(-322634536), StringResolver.GetString(-322634560), StringResolver.GetString(-322634515), StringResolver.GetString(-322634733), StringResolver.GetString(-322634700), StringResolver.GetString(-322634719), StringResolver.GetString(-322634676), StringResolver.GetString(-322497568), StringResolver.GetString(-322494924), StringResolver.GetString(-322634646), StringResolver.GetString(-322501466), StringResolver.GetString(-322501502), StringResolver.GetString(-322633835), StringResolver.GetString(-322633810), StringResolver.GetString(-322633781), StringResolver.GetString(-322633745), StringResolver.GetString(-322633971), StringResolver.GetString(-322633935), StringResolver.GetString(-322633889), StringResolver.GetString(-322633914), StringResolver.GetString(-322633888), StringResolver.GetString(-322634103), StringResolver.GetString(-322634069), StringResolver.GetString(-322633992), StringResolver.GetString(-322634209), StringResolver.GetString(-322634184), StringResolver.GetString(-322634154), StringResolver.GetString(-322634134), StringResolver.GetString(-322637425), StringResolver.GetString(-322637395), StringResolver.GetString(-322637362), StringResolver.GetString(-322637327), StringResolver.GetString(-322637561), StringResolver.GetString(-322637535), StringResolver.GetString(-322637442), StringResolver.GetString(-322637668)];

    /// <summary>
    /// Five entries: the same first three as keywordTable097, then -322637685, -322637647.
    /// </summary>
    private static readonly string[] keywordTable127 = [StringResolver.GetString(-322500139), StringResolver.GetString(-322491668), StringResolver.GetString(-322506442), StringResolver.GetString(-322637685), StringResolver.GetString(-322637647)];

    /// <summary>
    /// Eight entries: keywordTable101's seven arguments with -322491668 moved to the front and
    /// -322494146 added third.
    /// </summary>
    private static readonly string[] keywordTable128 = [StringResolver.GetString(-322491668), StringResolver.GetString(-322499881), StringResolver.GetString(-322494146), StringResolver.GetString(-322499901), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322499863), StringResolver.GetString(-322500073)];

    /// <summary>
    /// Six entries: -322491668, -322492530, -322527940, -322493330, -322637608, -322499736.
    /// keywordTable207 extends it by four, and keywordTable255 adds -322648523.
    /// </summary>
    private static readonly string[] keywordTable129 = [StringResolver.GetString(-322491668), StringResolver.GetString(-322492530), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322637608), StringResolver.GetString(-322499736)];

    /// <summary>
    /// 15 entries: keywordTable064's twelve-argument run plus -322496516, -322524600, -322496537.
    /// </summary>
    private static readonly string[] keywordTable130 = [StringResolver.GetString(-322491668), StringResolver.GetString(-322494227), StringResolver.GetString(-322494146), StringResolver.GetString(-322496399), StringResolver.GetString(-322495517), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322495734), StringResolver.GetString(-322495690), StringResolver.GetString(-322495707), StringResolver.GetString(-322496516), StringResolver.GetString(-322524600), StringResolver.GetString(-322496537)];

    /// <summary>
    /// Three entries: -322637623, -322637585, -322492530.
    /// </summary>
    private static readonly string[] keywordTable131 = [StringResolver.GetString(-322637623), StringResolver.GetString(-322637585), StringResolver.GetString(-322492530)];

    /// <summary>
    /// Two entries, -322491668 and -322506442.
    /// </summary>
    private static readonly string[] keywordTable132 = [StringResolver.GetString(-322491668), StringResolver.GetString(-322506442)];

    /// <summary>
    /// Eight entries led by -322637800, with -322491771 fourth and -322527940 sixth.
    /// </summary>
    private static readonly string[] keywordTable133 = [StringResolver.GetString(-322637800), StringResolver.GetString(-322637817), StringResolver.GetString(-322637778), StringResolver.GetString(-322491771), StringResolver.GetString(-322637738), StringResolver.GetString(-322527940), StringResolver.GetString(-322637756), StringResolver.GetString(-322637711)];

    /// <summary>
    /// Four entries: -322491668, -322494089, -322636906, -322502123.
    /// </summary>
    private static readonly string[] keywordTable134 = [StringResolver.GetString(-322491668), StringResolver.GetString(-322494089), StringResolver.GetString(-322636906), StringResolver.GetString(-322502123)];

    /// <summary>
    /// 13 entries opening with -322491849, -322495400, as keywordTable137 and 140 also do, and
    /// ending with the pair -322492397, -322494163.
    /// </summary>
    private static readonly string[] keywordTable135 = [StringResolver.GetString(-322491849), StringResolver.GetString(-322495400), StringResolver.GetString(-322636919), StringResolver.GetString(-322636876), StringResolver.GetString(-322636833), StringResolver.GetString(-322636803), StringResolver.GetString(-322637031), StringResolver.GetString(-322637007), StringResolver.GetString(-322636981), StringResolver.GetString(-322636959), StringResolver.GetString(-322637181), StringResolver.GetString(-322492397), StringResolver.GetString(-322494163)];

    /// <summary>
    /// Four entries: -322494227, -322637152, -322637120, -322637087.
    /// </summary>
    private static readonly string[] keywordTable136 = [StringResolver.GetString(-322494227), StringResolver.GetString(-322637152), StringResolver.GetString(-322637120), StringResolver.GetString(-322637087)];

    /// <summary>
    /// Eleven entries opening with -322491849, -322495400, followed by nine more.
    /// </summary>
    private static readonly string[] keywordTable137 = [StringResolver.GetString(-322491849), StringResolver.GetString(-322495400), StringResolver.GetString(-322637249), StringResolver.GetString(-322637274), StringResolver.GetString(-322637228), StringResolver.GetString(-322637190), StringResolver.GetString(-322637205), StringResolver.GetString(-322636392), StringResolver.GetString(-322636407), StringResolver.GetString(-322636363), StringResolver.GetString(-322636322)];

    /// <summary>
    /// Five entries: -322491849 and four more.
    /// </summary>
    private static readonly string[] keywordTable138 = [StringResolver.GetString(-322491849), StringResolver.GetString(-322636351), StringResolver.GetString(-322636317), StringResolver.GetString(-322636539), StringResolver.GetString(-322636507)];

    /// <summary>
    /// 19 entries: -322491849, -322634864 (also in keywordTable126), then seventeen more.
    /// </summary>
    private static readonly string[] keywordTable139 = [StringResolver.GetString(-322491849), StringResolver.GetString(-322634864), StringResolver.GetString(-322636424), StringResolver.GetString(-322636442), StringResolver.GetString(-322636652), StringResolver.GetString(-322636622), StringResolver.GetString(-322636584), StringResolver.GetString(-322636606), StringResolver.GetString(-322636566), StringResolver.GetString(-322636779), StringResolver.GetString(-322636742), StringResolver.GetString(-322636711), StringResolver.GetString(-322636733), StringResolver.GetString(-322636692), StringResolver.GetString(-322635893), StringResolver.GetString(-322635856), StringResolver.GetString(-322635825), StringResolver.GetString(-322635786), StringResolver.GetString(-322636003)];

    /// <summary>
    /// A long table opening with -322491849, -322495400. Partway through it contains -322494227,
    /// -322494435, -322493055. It ends with -322638965, -322638924, -322638892, and the last of
    /// these is also the second entry of keywordTable193.
    /// </summary>
    private static readonly string[] keywordTable140 = [StringResolver.GetString(-322491849), StringResolver.GetString(-322495400), StringResolver.GetString(-322636030), StringResolver.GetString(-322635980), StringResolver.GetString(-322635942), StringResolver.GetString(-322635958), StringResolver.GetString(-322635913), StringResolver.GetString(-322636131), StringResolver.GetString(-322636100), StringResolver.GetString(-322636119), StringResolver.GetString(-322636081), StringResolver.GetString(-322636034), StringResolver.GetString(-322494227), StringResolver.GetString(-322494435), StringResolver.GetString(-322493055), StringResolver.GetString(-322636049), StringResolver.GetString(-322634719), StringResolver.GetString(-322636261), StringResolver.GetString(-322636282), StringResolver.GetString(-322636231), StringResolver.GetString(-322636247), StringResolver.GetString(-322636204), StringResolver.GetString(-322636164), StringResolver.GetString(-322636190), StringResolver.GetString(-322639472), StringResolver.GetString(-322639429), StringResolver.GetString(-322639453), StringResolver.GetString(-322639408), StringResolver.GetString(-322639366), StringResolver.GetString(-322639384), StringResolver.GetString(-322639591), StringResolver.GetString(-322639613), StringResolver.GetString(-322639570), StringResolver.GetString(-322639524), StringResolver.GetString(-322639545), StringResolver.GetString(-322639506), StringResolver.GetString(-322639716), StringResolver.GetString(-322639737), StringResolver.GetString(-322639696), StringResolver.GetString(-322639712), StringResolver.GetString(-322639667), StringResolver.GetString(-322639627), StringResolver.GetString(-322639843), StringResolver.GetString(-322639867), StringResolver.GetString(-322639827), StringResolver.GetString(-322639784), StringResolver.GetString(-322639799), StringResolver.GetString(-322639757), StringResolver.GetString(-322639776), StringResolver.GetString(-322638965), StringResolver.GetString(-322638924), StringResolver.GetString(-322638892)];

    /// <summary>
    /// 16 entries opening with -322493055, -322494227, -322494435, -322493159, as keywordTable057,
    /// 231 and 256 do, and ending with -322492397, -322494163.
    /// </summary>
    private static readonly string[] keywordTable141 = [StringResolver.GetString(-322493055), StringResolver.GetString(-322494227), StringResolver.GetString(-322494435), StringResolver.GetString(-322493159), StringResolver.GetString(-322638906), StringResolver.GetString(-322638869), StringResolver.GetString(-322639092), StringResolver.GetString(-322639059), StringResolver.GetString(-322639021), StringResolver.GetString(-322638987), StringResolver.GetString(-322639216), StringResolver.GetString(-322639189), StringResolver.GetString(-322639147), StringResolver.GetString(-322493220), StringResolver.GetString(-322492397), StringResolver.GetString(-322494163)];

    /// <summary>
    /// Eight entries. keywordTable143 has the same arguments except -322638433, with -322491526 and
    /// -322638418 added after the first.
    /// </summary>
    private static readonly string[] keywordTable142 = [StringResolver.GetString(-322491599), StringResolver.GetString(-322491849), StringResolver.GetString(-322639109), StringResolver.GetString(-322639337), StringResolver.GetString(-322639311), StringResolver.GetString(-322639287), StringResolver.GetString(-322638433), StringResolver.GetString(-322492397)];

    /// <summary>
    /// Nine entries, the variant of keywordTable142 described there.
    /// </summary>
    private static readonly string[] keywordTable143 = [StringResolver.GetString(-322491599), StringResolver.GetString(-322491526), StringResolver.GetString(-322638418), StringResolver.GetString(-322491849), StringResolver.GetString(-322639109), StringResolver.GetString(-322639337), StringResolver.GetString(-322639311), StringResolver.GetString(-322639287), StringResolver.GetString(-322492397)];

    /// <summary>
    /// 13 entries opening with -322638376, -322638394, -322491849, with -322491599 and -322492397
    /// at the end.
    /// </summary>
    private static readonly string[] keywordTable144 = [StringResolver.GetString(-322638376), StringResolver.GetString(-322638394), StringResolver.GetString(-322491849), StringResolver.GetString(-322638341), StringResolver.GetString(-322638360), StringResolver.GetString(-322638567), StringResolver.GetString(-322638586), StringResolver.GetString(-322638537), StringResolver.GetString(-322638556), StringResolver.GetString(-322638509), StringResolver.GetString(-322638527), StringResolver.GetString(-322491599), StringResolver.GetString(-322492397)];

    /// <summary>
    /// Twelve entries, the last of which is -322492397.
    /// </summary>
    private static readonly string[] keywordTable145 = [StringResolver.GetString(-322638481), StringResolver.GetString(-322638693), StringResolver.GetString(-322638716), StringResolver.GetString(-322638672), StringResolver.GetString(-322638626), StringResolver.GetString(-322638650), StringResolver.GetString(-322638609), StringResolver.GetString(-322638827), StringResolver.GetString(-322638795), StringResolver.GetString(-322638770), StringResolver.GetString(-322638725), StringResolver.GetString(-322492397)];

    /// <summary>
    /// Three entries, -322638748, -322637932, -322637896. All three also appear in keywordTable147.
    /// </summary>
    private static readonly string[] keywordTable146 = [StringResolver.GetString(-322638748), StringResolver.GetString(-322637932), StringResolver.GetString(-322637896)];

    /// <summary>
    /// Ten entries containing keywordTable146's three arguments and ending with -322637832,
    /// -322637850, -322492397. Its first argument, -322637913, also leads keywordTable330, which
    /// shares several of these.
    /// </summary>
    private static readonly string[] keywordTable147 = [StringResolver.GetString(-322637913), StringResolver.GetString(-322637866), StringResolver.GetString(-322638748), StringResolver.GetString(-322493289), StringResolver.GetString(-322637932), StringResolver.GetString(-322637896), StringResolver.GetString(-322637882), StringResolver.GetString(-322637832), StringResolver.GetString(-322637850), StringResolver.GetString(-322492397)];

    /// <summary>
    /// Ten entries: -322491159, -322528300, -322527940, -322491500, then -322638056 and five more.
    /// keywordTable184 shares its first four and three of the rest.
    /// </summary>
    private static readonly string[] keywordTable148 = [StringResolver.GetString(-322491159), StringResolver.GetString(-322528300), StringResolver.GetString(-322527940), StringResolver.GetString(-322491500), StringResolver.GetString(-322638056), StringResolver.GetString(-322638078), StringResolver.GetString(-322638034), StringResolver.GetString(-322490378), StringResolver.GetString(-322638043), StringResolver.GetString(-322637993)];

    /// <summary>
    /// Four entries: -322638056, -322527940, -322491668, -322491677.
    /// </summary>
    private static readonly string[] keywordTable149 = [StringResolver.GetString(-322638056), StringResolver.GetString(-322527940), StringResolver.GetString(-322491668), StringResolver.GetString(-322491677)];

    /// <summary>
    /// 15 entries: -322638056, the last thirteen of keywordTable030 in order, and -322637993.
    /// </summary>
    private static readonly string[] keywordTable150 = [StringResolver.GetString(-322638056), StringResolver.GetString(-322491445), StringResolver.GetString(-322491124), StringResolver.GetString(-322491077), StringResolver.GetString(-322491102), StringResolver.GetString(-322491059), StringResolver.GetString(-322491019), StringResolver.GetString(-322491233), StringResolver.GetString(-322491254), StringResolver.GetString(-322491207), StringResolver.GetString(-322491170), StringResolver.GetString(-322491187), StringResolver.GetString(-322491139), StringResolver.GetString(-322491159), StringResolver.GetString(-322637993)];

    /// <summary>
    /// Three entries: -322491668, -322637993, -322638015.
    /// </summary>
    private static readonly string[] keywordTable151 = [StringResolver.GetString(-322491668), StringResolver.GetString(-322637993), StringResolver.GetString(-322638015)];

    /// <summary>
    /// 23 entries from -322491599 to -322492397. keywordTable185 shares -322491599, -322638187,
    /// -322638141, -322638100.
    /// </summary>
    private static readonly string[] keywordTable152 = [StringResolver.GetString(-322491599), StringResolver.GetString(-322637968), StringResolver.GetString(-322638187), StringResolver.GetString(-322638208), StringResolver.GetString(-322638164), StringResolver.GetString(-322638120), StringResolver.GetString(-322501900), StringResolver.GetString(-322638141), StringResolver.GetString(-322638100), StringResolver.GetString(-322638310), StringResolver.GetString(-322638330), StringResolver.GetString(-322638282), StringResolver.GetString(-322638297), StringResolver.GetString(-322638249), StringResolver.GetString(-322638268), StringResolver.GetString(-322638226), StringResolver.GetString(-322641513), StringResolver.GetString(-322641535), StringResolver.GetString(-322641495), StringResolver.GetString(-322641454), StringResolver.GetString(-322641410), StringResolver.GetString(-322641435), StringResolver.GetString(-322492397)];

    /// <summary>
    /// 41 entries led by -322496896, -322641658. keywordTable154 holds exactly the same arguments
    /// in the same order.
    /// </summary>
    private static readonly string[] keywordTable153 = [StringResolver.GetString(-322496896), StringResolver.GetString(-322641658), StringResolver.GetString(-322491668), StringResolver.GetString(-322493614), StringResolver.GetString(-322493460), StringResolver.GetString(-322641613), StringResolver.GetString(-322493692), StringResolver.GetString(-322526083), StringResolver.GetString(-322493643), StringResolver.GetString(-322493655), StringResolver.GetString(-322493671), StringResolver.GetString(-322641574), StringResolver.GetString(-322641597), StringResolver.GetString(-322641558), StringResolver.GetString(-322641769), StringResolver.GetString(-322493912), StringResolver.GetString(-322641742), StringResolver.GetString(-322641708), StringResolver.GetString(-322641672), StringResolver.GetString(-322493890), StringResolver.GetString(-322641890), StringResolver.GetString(-322641914), StringResolver.GetString(-322641879), StringResolver.GetString(-322641835), StringResolver.GetString(-322641793), StringResolver.GetString(-322641813), StringResolver.GetString(-322641002), StringResolver.GetString(-322641022), StringResolver.GetString(-322640981), StringResolver.GetString(-322640945), StringResolver.GetString(-322640901), StringResolver.GetString(-322640928), StringResolver.GetString(-322641145), StringResolver.GetString(-322641114), StringResolver.GetString(-322641075), StringResolver.GetString(-322641042), StringResolver.GetString(-322641251), StringResolver.GetString(-322641274), StringResolver.GetString(-322641228), StringResolver.GetString(-322641248), StringResolver.GetString(-322641199)];

    /// <summary>
    /// An exact copy of keywordTable153, held as a separate array.
    /// </summary>
    private static readonly string[] keywordTable154 = [StringResolver.GetString(-322496896), StringResolver.GetString(-322641658), StringResolver.GetString(-322491668), StringResolver.GetString(-322493614), StringResolver.GetString(-322493460), StringResolver.GetString(-322641613), StringResolver.GetString(-322493692), StringResolver.GetString(-322526083), StringResolver.GetString(-322493643), StringResolver.GetString(-322493655), StringResolver.GetString(-322493671), StringResolver.GetString(-322641574), StringResolver.GetString(-322641597), StringResolver.GetString(-322641558), StringResolver.GetString(-322641769), StringResolver.GetString(-322493912), StringResolver.GetString(-322641742), StringResolver.GetString(-322641708), StringResolver.GetString(-322641672), StringResolver.GetString(-322493890), StringResolver.GetString(-322641890), StringResolver.GetString(-322641914), StringResolver.GetString(-322641879), StringResolver.GetString(-322641835), StringResolver.GetString(-322641793), StringResolver.GetString(-322641813), StringResolver.GetString(-322641002), StringResolver.GetString(-322641022), StringResolver.GetString(-322640981), StringResolver.GetString(-322640945), StringResolver.GetString(-322640901), StringResolver.GetString(-322640928), StringResolver.GetString(-322641145), StringResolver.GetString(-322641114), StringResolver.GetString(-322641075), StringResolver.GetString(-322641042), StringResolver.GetString(-322641251), StringResolver.GetString(-322641274), StringResolver.GetString(-322641228), StringResolver.GetString(-322641248), StringResolver.GetString(-322641199)];

    /// <summary>
    /// Seven entries. Its last five (-322494107, -322491159, -322490394, -322494463, -322491207)
    /// recur in the same order in keywordTable156, 157 and 191.
    /// </summary>
    private static readonly string[] keywordTable155 = [StringResolver.GetString(-322641157), StringResolver.GetString(-322641176), StringResolver.GetString(-322494107), StringResolver.GetString(-322491159), StringResolver.GetString(-322490394), StringResolver.GetString(-322494463), StringResolver.GetString(-322491207)];

    /// <summary>
    /// Twelve entries. keywordTable191 replaces -322641176 with -322491526, inserts -322647215
    /// third, and adds -322647172 before the last entry.
    /// </summary>
    private static readonly string[] keywordTable156 = [StringResolver.GetString(-322641176), StringResolver.GetString(-322641385), StringResolver.GetString(-322494383), StringResolver.GetString(-322641404), StringResolver.GetString(-322641364), StringResolver.GetString(-322494107), StringResolver.GetString(-322491159), StringResolver.GetString(-322490394), StringResolver.GetString(-322494463), StringResolver.GetString(-322491207), StringResolver.GetString(-322493220), StringResolver.GetString(-322493547)];

    /// <summary>
    /// Twelve entries. keywordTable192 replaces -322641176 with -322491526 and -322638056 with
    /// -322492397, keeping the rest in order.
    /// </summary>
    private static readonly string[] keywordTable157 = [StringResolver.GetString(-322641176), StringResolver.GetString(-322641385), StringResolver.GetString(-322638056), StringResolver.GetString(-322494163), StringResolver.GetString(-322494107), StringResolver.GetString(-322491159), StringResolver.GetString(-322490394), StringResolver.GetString(-322494463), StringResolver.GetString(-322491207), StringResolver.GetString(-322493220), StringResolver.GetString(-322638034), StringResolver.GetString(-322493547)];

    /// <summary>
    /// Four entries: -322641320, -322638056, -322494107, -322637993. keywordTable181 has the same
    /// first and third, with -322492397 between them.
    /// </summary>
    private static readonly string[] keywordTable158 = [StringResolver.GetString(-322641320), StringResolver.GetString(-322638056), StringResolver.GetString(-322494107), StringResolver.GetString(-322637993)];

    /// <summary>
    /// 23 entries. keywordTable183 follows it closely: it uses -322491526 for -322641176 and
    /// -322492397 for -322638056, reverses -322640431 and -322640448, and stops before -322493547.
    /// </summary>
    private static readonly string[] keywordTable159 = [StringResolver.GetString(-322641176), StringResolver.GetString(-322641385), StringResolver.GetString(-322641338), StringResolver.GetString(-322638056), StringResolver.GetString(-322494163), StringResolver.GetString(-322527940), StringResolver.GetString(-322494107), StringResolver.GetString(-322641293), StringResolver.GetString(-322640481), StringResolver.GetString(-322493561), StringResolver.GetString(-322490394), StringResolver.GetString(-322494463), StringResolver.GetString(-322491207), StringResolver.GetString(-322640503), StringResolver.GetString(-322640456), StringResolver.GetString(-322640471), StringResolver.GetString(-322640431), StringResolver.GetString(-322640448), StringResolver.GetString(-322491159), StringResolver.GetString(-322640397), StringResolver.GetString(-322640415), StringResolver.GetString(-322493547), StringResolver.GetString(-322637993)];

    /// <summary>
    /// Five entries: -322641176, -322641385 and three more.
    /// </summary>
    private static readonly string[] keywordTable160 = [StringResolver.GetString(-322641176), StringResolver.GetString(-322641385), StringResolver.GetString(-322640632), StringResolver.GetString(-322640590), StringResolver.GetString(-322640548)];

    /// <summary>
    /// 16 entries. keywordTable182 follows it with -322491526 and -322492397 in place of -322641176
    /// and -322638056, and without -322640745 and the final -322637993.
    /// </summary>
    private static readonly string[] keywordTable161 = [StringResolver.GetString(-322641176), StringResolver.GetString(-322641385), StringResolver.GetString(-322641338), StringResolver.GetString(-322638056), StringResolver.GetString(-322527940), StringResolver.GetString(-322640568), StringResolver.GetString(-322640518), StringResolver.GetString(-322640533), StringResolver.GetString(-322640745), StringResolver.GetString(-322640481), StringResolver.GetString(-322530533), StringResolver.GetString(-322494107), StringResolver.GetString(-322490394), StringResolver.GetString(-322494463), StringResolver.GetString(-322491207), StringResolver.GetString(-322637993)];

    /// <summary>
    /// 33 entries. keywordTable164 and 176 open with its first 29 arguments, with 176 putting
    /// -322644327 in place of -322493330. All three tables end with -322640210, -322640176,
    /// -322640139, -322640359.
    /// </summary>
    private static readonly string[] keywordTable162 = [StringResolver.GetString(-322491849), StringResolver.GetString(-322494227), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322641157), StringResolver.GetString(-322637832), StringResolver.GetString(-322640766), StringResolver.GetString(-322640720), StringResolver.GetString(-322640682), StringResolver.GetString(-322640704), StringResolver.GetString(-322640664), StringResolver.GetString(-322640877), StringResolver.GetString(-322640835), StringResolver.GetString(-322640857), StringResolver.GetString(-322640822), StringResolver.GetString(-322640784), StringResolver.GetString(-322639975), StringResolver.GetString(-322639938), StringResolver.GetString(-322639963), StringResolver.GetString(-322639925), StringResolver.GetString(-322639888), StringResolver.GetString(-322640103), StringResolver.GetString(-322640065), StringResolver.GetString(-322640092), StringResolver.GetString(-322640052), StringResolver.GetString(-322491207), StringResolver.GetString(-322640012), StringResolver.GetString(-322640228), StringResolver.GetString(-322640249), StringResolver.GetString(-322640210), StringResolver.GetString(-322640176), StringResolver.GetString(-322640139), StringResolver.GetString(-322640359)];

    /// <summary>
    /// Three entries: -322491349, -322506695, -322640323.
    /// </summary>
    private static readonly string[] keywordTable163 = [StringResolver.GetString(-322491349), StringResolver.GetString(-322506695), StringResolver.GetString(-322640323)];

    /// <summary>
    /// 38 entries: keywordTable162's first 29, then -322640342, -322640295, -322640313, -322640268,
    /// -322492397, and the four closing arguments shared with keywordTable162.
    /// </summary>
    private static readonly string[] keywordTable164 = [StringResolver.GetString(-322491849), StringResolver.GetString(-322494227), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322641157), StringResolver.GetString(-322637832), StringResolver.GetString(-322640766), StringResolver.GetString(-322640720), StringResolver.GetString(-322640682), StringResolver.GetString(-322640704), StringResolver.GetString(-322640664), StringResolver.GetString(-322640877), StringResolver.GetString(-322640835), StringResolver.GetString(-322640857), StringResolver.GetString(-322640822), StringResolver.GetString(-322640784), StringResolver.GetString(-322639975), StringResolver.GetString(-322639938), StringResolver.GetString(-322639963), StringResolver.GetString(-322639925), StringResolver.GetString(-322639888), StringResolver.GetString(-322640103), StringResolver.GetString(-322640065), StringResolver.GetString(-322640092), StringResolver.GetString(-322640052), StringResolver.GetString(-322491207), StringResolver.GetString(-322640012), StringResolver.GetString(-322640228), StringResolver.GetString(-322640249), StringResolver.GetString(-322640342), StringResolver.GetString(-322640295), StringResolver.GetString(-322640313), StringResolver.GetString(-322640268), StringResolver.GetString(-322492397), StringResolver.GetString(-322640210), StringResolver.GetString(-322640176), StringResolver.GetString(-322640139), StringResolver.GetString(-322640359)];

    /// <summary>
    /// 29 entries from -322491599, -322491526 to -322643905, including -322637832, -322641157 and
    /// -322494336.
    /// </summary>
    private static readonly string[] keywordTable165 = [StringResolver.GetString(-322491599), StringResolver.GetString(-322491526), StringResolver.GetString(-322640283), StringResolver.GetString(-322643568), StringResolver.GetString(-322491541), StringResolver.GetString(-322643578), StringResolver.GetString(-322643529), StringResolver.GetString(-322643491), StringResolver.GetString(-322643515), StringResolver.GetString(-322643478), StringResolver.GetString(-322643689), StringResolver.GetString(-322643652), StringResolver.GetString(-322643667), StringResolver.GetString(-322643621), StringResolver.GetString(-322643585), StringResolver.GetString(-322643602), StringResolver.GetString(-322643809), StringResolver.GetString(-322643833), StringResolver.GetString(-322637832), StringResolver.GetString(-322641157), StringResolver.GetString(-322494336), StringResolver.GetString(-322637850), StringResolver.GetString(-322643790), StringResolver.GetString(-322643803), StringResolver.GetString(-322492397), StringResolver.GetString(-322643761), StringResolver.GetString(-322643725), StringResolver.GetString(-322643941), StringResolver.GetString(-322643905)];

    /// <summary>
    /// Five entries: -322499259, -322643934, -322643884, -322506442, -322492397.
    /// </summary>
    private static readonly string[] keywordTable166 = [StringResolver.GetString(-322499259), StringResolver.GetString(-322643934), StringResolver.GetString(-322643884), StringResolver.GetString(-322506442), StringResolver.GetString(-322492397)];

    /// <summary>
    /// Eight entries opening with -322637850, -322491668.
    /// </summary>
    private static readonly string[] keywordTable167 = [StringResolver.GetString(-322637850), StringResolver.GetString(-322491668), StringResolver.GetString(-322643899), StringResolver.GetString(-322643851), StringResolver.GetString(-322643872), StringResolver.GetString(-322643057), StringResolver.GetString(-322529350), StringResolver.GetString(-322493981)];

    /// <summary>
    /// Seven entries: -322499259, -322491110 and five more. Two of those, -322643761 and
    /// -322643725, also appear in keywordTable165.
    /// </summary>
    private static readonly string[] keywordTable168 = [StringResolver.GetString(-322499259), StringResolver.GetString(-322491110), StringResolver.GetString(-322643018), StringResolver.GetString(-322643040), StringResolver.GetString(-322643761), StringResolver.GetString(-322642997), StringResolver.GetString(-322643725)];

    /// <summary>
    /// 36 entries starting with -322491599, -322491526, -322641157, -322637832, with -322491849,
    /// -322494227, -322494435 from the twenty-second entry on.
    /// </summary>
    private static readonly string[] keywordTable169 = [StringResolver.GetString(-322491599), StringResolver.GetString(-322491526), StringResolver.GetString(-322641157), StringResolver.GetString(-322637832), StringResolver.GetString(-322642957), StringResolver.GetString(-322491110), StringResolver.GetString(-322490378), StringResolver.GetString(-322637800), StringResolver.GetString(-322493220), StringResolver.GetString(-322643180), StringResolver.GetString(-322643197), StringResolver.GetString(-322643154), StringResolver.GetString(-322643114), StringResolver.GetString(-322643073), StringResolver.GetString(-322643097), StringResolver.GetString(-322643314), StringResolver.GetString(-322643266), StringResolver.GetString(-322643285), StringResolver.GetString(-322643241), StringResolver.GetString(-322643260), StringResolver.GetString(-322643218), StringResolver.GetString(-322491849), StringResolver.GetString(-322494227), StringResolver.GetString(-322494435), StringResolver.GetString(-322643428), StringResolver.GetString(-322643443), StringResolver.GetString(-322643406), StringResolver.GetString(-322643368), StringResolver.GetString(-322643389), StringResolver.GetString(-322643350), StringResolver.GetString(-322642545), StringResolver.GetString(-322642511), StringResolver.GetString(-322642476), StringResolver.GetString(-322642435), StringResolver.GetString(-322642462), StringResolver.GetString(-322642682)];

    /// <summary>
    /// 13 entries ending with -322637850, -322492397.
    /// </summary>
    private static readonly string[] keywordTable170 = [StringResolver.GetString(-322643621), StringResolver.GetString(-322642647), StringResolver.GetString(-322642608), StringResolver.GetString(-322642569), StringResolver.GetString(-322642591), StringResolver.GetString(-322643491), StringResolver.GetString(-322643478), StringResolver.GetString(-322642809), StringResolver.GetString(-322643872), StringResolver.GetString(-322642765), StringResolver.GetString(-322642727), StringResolver.GetString(-322637850), StringResolver.GetString(-322492397)];

    /// <summary>
    /// 81 entries. It repeats the run from -322640720 through -322640052 used by keywordTable162,
    /// 164 and 176, and ends with the same nine arguments as keywordTable164.
    /// </summary>
    private static readonly string[] keywordTable171 = [StringResolver.GetString(-322641157), StringResolver.GetString(-322642690), StringResolver.GetString(-322642717), StringResolver.GetString(-322642938), StringResolver.GetString(-322637832), StringResolver.GetString(-322642900), StringResolver.GetString(-322640720), StringResolver.GetString(-322640682), StringResolver.GetString(-322640704), StringResolver.GetString(-322640664), StringResolver.GetString(-322640877), StringResolver.GetString(-322640835), StringResolver.GetString(-322640857), StringResolver.GetString(-322640822), StringResolver.GetString(-322640784), StringResolver.GetString(-322639975), StringResolver.GetString(-322639938), StringResolver.GetString(-322639963), StringResolver.GetString(-322639925), StringResolver.GetString(-322639888), StringResolver.GetString(-322640103), StringResolver.GetString(-322640065), StringResolver.GetString(-322640092), StringResolver.GetString(-322640052), StringResolver.GetString(-322642856), StringResolver.GetString(-322642875), StringResolver.GetString(-322642831), StringResolver.GetString(-322642020), StringResolver.GetString(-322491207), StringResolver.GetString(-322640012), StringResolver.GetString(-322640228), StringResolver.GetString(-322640249), StringResolver.GetString(-322642037), StringResolver.GetString(-322641992), StringResolver.GetString(-322493061), StringResolver.GetString(-322642014), StringResolver.GetString(-322641966), StringResolver.GetString(-322641979), StringResolver.GetString(-322641932), StringResolver.GetString(-322642149), StringResolver.GetString(-322642114), StringResolver.GetString(-322642130), StringResolver.GetString(-322642143), StringResolver.GetString(-322642093), StringResolver.GetString(-322642107), StringResolver.GetString(-322642066), StringResolver.GetString(-322642278), StringResolver.GetString(-322642295), StringResolver.GetString(-322642252), StringResolver.GetString(-322642214), StringResolver.GetString(-322642237), StringResolver.GetString(-322642197), StringResolver.GetString(-322642413), StringResolver.GetString(-322642378), StringResolver.GetString(-322642340), StringResolver.GetString(-322642363), StringResolver.GetString(-322642326), StringResolver.GetString(-322645617), StringResolver.GetString(-322645581), StringResolver.GetString(-322645546), StringResolver.GetString(-322645507), StringResolver.GetString(-322645534), StringResolver.GetString(-322645750), StringResolver.GetString(-322645707), StringResolver.GetString(-322645668), StringResolver.GetString(-322645642), StringResolver.GetString(-322645869), StringResolver.GetString(-322645841), StringResolver.GetString(-322645813), StringResolver.GetString(-322645787), StringResolver.GetString(-322645954), StringResolver.GetString(-322645926), StringResolver.GetString(-322640342), StringResolver.GetString(-322640295), StringResolver.GetString(-322640313), StringResolver.GetString(-322640268), StringResolver.GetString(-322492397), StringResolver.GetString(-322640210), StringResolver.GetString(-322640176), StringResolver.GetString(-322640139), StringResolver.GetString(-322640359)];

    /// <summary>
    /// 61 entries opening with -322491599, -322491526, -322490394, -322494107, -322493547. The run
    /// from -322525389 to -322644578 also appears in keywordTable173, which inserts -322644895
    /// inside it.
    /// </summary>
    private static readonly string[] keywordTable172 = [StringResolver.GetString(-322491599), StringResolver.GetString(-322491526), StringResolver.GetString(-322490394), StringResolver.GetString(-322494107), StringResolver.GetString(-322493547), StringResolver.GetString(-322641157), StringResolver.GetString(-322642690), StringResolver.GetString(-322642717), StringResolver.GetString(-322637832), StringResolver.GetString(-322491849), StringResolver.GetString(-322645898), StringResolver.GetString(-322641454), StringResolver.GetString(-322645912), StringResolver.GetString(-322645106), StringResolver.GetString(-322494070), StringResolver.GetString(-322645058), StringResolver.GetString(-322645077), StringResolver.GetString(-322645033), StringResolver.GetString(-322645000), StringResolver.GetString(-322502359), StringResolver.GetString(-322645217), StringResolver.GetString(-322490893), StringResolver.GetString(-322645238), StringResolver.GetString(-322640503), StringResolver.GetString(-322491207), StringResolver.GetString(-322640283), StringResolver.GetString(-322637800), StringResolver.GetString(-322525389), StringResolver.GetString(-322645206), StringResolver.GetString(-322645153), StringResolver.GetString(-322645173), StringResolver.GetString(-322527057), StringResolver.GetString(-322645125), StringResolver.GetString(-322645143), StringResolver.GetString(-322645354), StringResolver.GetString(-322645314), StringResolver.GetString(-322645329), StringResolver.GetString(-322645289), StringResolver.GetString(-322645309), StringResolver.GetString(-322645265), StringResolver.GetString(-322645478), StringResolver.GetString(-322645493), StringResolver.GetString(-322645459), StringResolver.GetString(-322645429), StringResolver.GetString(-322645386), StringResolver.GetString(-322493220), StringResolver.GetString(-322644578), StringResolver.GetString(-322644593), StringResolver.GetString(-322644548), StringResolver.GetString(-322644573), StringResolver.GetString(-322494336), StringResolver.GetString(-322642037), StringResolver.GetString(-322641992), StringResolver.GetString(-322641932), StringResolver.GetString(-322642149), StringResolver.GetString(-322643568), StringResolver.GetString(-322644540), StringResolver.GetString(-322644504), StringResolver.GetString(-322644727), StringResolver.GetString(-322644684), StringResolver.GetString(-322644704)];

    /// <summary>
    /// 52 entries. It shares with keywordTable172 the long run noted there and the final
    /// -322644704.
    /// </summary>
    private static readonly string[] keywordTable173 = [StringResolver.GetString(-322491599), StringResolver.GetString(-322644664), StringResolver.GetString(-322644615), StringResolver.GetString(-322644631), StringResolver.GetString(-322644844), StringResolver.GetString(-322644802), StringResolver.GetString(-322644821), StringResolver.GetString(-322644785), StringResolver.GetString(-322644739), StringResolver.GetString(-322644758), StringResolver.GetString(-322644966), StringResolver.GetString(-322494107), StringResolver.GetString(-322645217), StringResolver.GetString(-322640503), StringResolver.GetString(-322644983), StringResolver.GetString(-322644940), StringResolver.GetString(-322491207), StringResolver.GetString(-322501900), StringResolver.GetString(-322644901), StringResolver.GetString(-322644867), StringResolver.GetString(-322525389), StringResolver.GetString(-322645206), StringResolver.GetString(-322645153), StringResolver.GetString(-322644895), StringResolver.GetString(-322645173), StringResolver.GetString(-322527057), StringResolver.GetString(-322645125), StringResolver.GetString(-322645143), StringResolver.GetString(-322645354), StringResolver.GetString(-322645314), StringResolver.GetString(-322645329), StringResolver.GetString(-322645289), StringResolver.GetString(-322645309), StringResolver.GetString(-322645265), StringResolver.GetString(-322645478), StringResolver.GetString(-322645493), StringResolver.GetString(-322645459), StringResolver.GetString(-322645429), StringResolver.GetString(-322645386), StringResolver.GetString(-322493220), StringResolver.GetString(-322644578), StringResolver.GetString(-322644085), StringResolver.GetString(-322644050), StringResolver.GetString(-322644012), StringResolver.GetString(-322643976), StringResolver.GetString(-322644198), StringResolver.GetString(-322494336), StringResolver.GetString(-322491849), StringResolver.GetString(-322644224), StringResolver.GetString(-322645033), StringResolver.GetString(-322492397), StringResolver.GetString(-322644704)];

    /// <summary>
    /// Five entries. keywordTable175 matches its first four and ends with -322644120 instead of
    /// -322485784.
    /// </summary>
    private static readonly string[] keywordTable174 = [StringResolver.GetString(-322644191), StringResolver.GetString(-322644140), StringResolver.GetString(-322644153), StringResolver.GetString(-322644104), StringResolver.GetString(-322485784)];

    /// <summary>
    /// Five entries: keywordTable174 with a different last argument.
    /// </summary>
    private static readonly string[] keywordTable175 = [StringResolver.GetString(-322644191), StringResolver.GetString(-322644140), StringResolver.GetString(-322644153), StringResolver.GetString(-322644104), StringResolver.GetString(-322644120)];

    /// <summary>
    /// 37 entries, the variant of keywordTable164 that uses -322644327 in fourth place and omits
    /// -322492397.
    /// </summary>
    private static readonly string[] keywordTable176 = [StringResolver.GetString(-322491849), StringResolver.GetString(-322494227), StringResolver.GetString(-322527940), StringResolver.GetString(-322644327), StringResolver.GetString(-322641157), StringResolver.GetString(-322637832), StringResolver.GetString(-322640766), StringResolver.GetString(-322640720), StringResolver.GetString(-322640682), StringResolver.GetString(-322640704), StringResolver.GetString(-322640664), StringResolver.GetString(-322640877), StringResolver.GetString(-322640835), StringResolver.GetString(-322640857), StringResolver.GetString(-322640822), StringResolver.GetString(-322640784), StringResolver.GetString(-322639975), StringResolver.GetString(-322639938), StringResolver.GetString(-322639963), StringResolver.GetString(-322639925), StringResolver.GetString(-322639888), StringResolver.GetString(-322640103), StringResolver.GetString(-322640065), StringResolver.GetString(-322640092), StringResolver.GetString(-322640052), StringResolver.GetString(-322491207), StringResolver.GetString(-322640012), StringResolver.GetString(-322640228), StringResolver.GetString(-322640249), StringResolver.GetString(-322640342), StringResolver.GetString(-322640295), StringResolver.GetString(-322640313), StringResolver.GetString(-322640268), StringResolver.GetString(-322640210), StringResolver.GetString(-322640176), StringResolver.GetString(-322640139), StringResolver.GetString(-322640359)];

    /// <summary>
    /// Twelve entries opening with -322491599, with -322641157, -322642690, -322642717 and
    /// -322642900, all of which also appear in keywordTable171.
    /// </summary>
    private static readonly string[] keywordTable177 = [StringResolver.GetString(-322491599), StringResolver.GetString(-322644343), StringResolver.GetString(-322644297), StringResolver.GetString(-322641157), StringResolver.GetString(-322642690), StringResolver.GetString(-322642717), StringResolver.GetString(-322642900), StringResolver.GetString(-322644261), StringResolver.GetString(-322644234), StringResolver.GetString(-322644469), StringResolver.GetString(-322493220), StringResolver.GetString(-322644429)];

    /// <summary>
    /// Three entries: -322527057, -322491295, -322490461.
    /// </summary>
    private static readonly string[] keywordTable178 = [StringResolver.GetString(-322527057), StringResolver.GetString(-322491295), StringResolver.GetString(-322490461)];

    /// <summary>
    /// Four entries: -322644504, -322527057, -322644391, -322644355.
    /// </summary>
    private static readonly string[] keywordTable179 = [StringResolver.GetString(-322644504), StringResolver.GetString(-322527057), StringResolver.GetString(-322644391), StringResolver.GetString(-322644355)];

    /// <summary>
    /// Six entries led by -322644382.
    /// </summary>
    private static readonly string[] keywordTable180 = [StringResolver.GetString(-322644382), StringResolver.GetString(-322647664), StringResolver.GetString(-322647618), StringResolver.GetString(-322647639), StringResolver.GetString(-322647596), StringResolver.GetString(-322647556)];

    /// <summary>
    /// Three entries: -322641320, -322492397, -322494107.
    /// </summary>
    private static readonly string[] keywordTable181 = [StringResolver.GetString(-322641320), StringResolver.GetString(-322492397), StringResolver.GetString(-322494107)];

    /// <summary>
    /// 14 entries, the variant of keywordTable161 described there.
    /// </summary>
    private static readonly string[] keywordTable182 = [StringResolver.GetString(-322491526), StringResolver.GetString(-322641385), StringResolver.GetString(-322641338), StringResolver.GetString(-322492397), StringResolver.GetString(-322527940), StringResolver.GetString(-322640568), StringResolver.GetString(-322640518), StringResolver.GetString(-322640533), StringResolver.GetString(-322640481), StringResolver.GetString(-322530533), StringResolver.GetString(-322494107), StringResolver.GetString(-322490394), StringResolver.GetString(-322494463), StringResolver.GetString(-322491207)];

    /// <summary>
    /// 21 entries, the variant of keywordTable159 described there.
    /// </summary>
    private static readonly string[] keywordTable183 = [StringResolver.GetString(-322491526), StringResolver.GetString(-322641385), StringResolver.GetString(-322641338), StringResolver.GetString(-322492397), StringResolver.GetString(-322494163), StringResolver.GetString(-322527940), StringResolver.GetString(-322494107), StringResolver.GetString(-322641293), StringResolver.GetString(-322640481), StringResolver.GetString(-322493561), StringResolver.GetString(-322490394), StringResolver.GetString(-322494463), StringResolver.GetString(-322491207), StringResolver.GetString(-322640503), StringResolver.GetString(-322640456), StringResolver.GetString(-322640471), StringResolver.GetString(-322640448), StringResolver.GetString(-322640431), StringResolver.GetString(-322491159), StringResolver.GetString(-322640397), StringResolver.GetString(-322640415)];

    /// <summary>
    /// Ten entries. It shares -322491159, -322528300, -322527940, -322491500 and the later
    /// -322638034, -322490378, -322638043 with keywordTable148, and adds -322647583, -322491599,
    /// -322491526.
    /// </summary>
    private static readonly string[] keywordTable184 = [StringResolver.GetString(-322491159), StringResolver.GetString(-322528300), StringResolver.GetString(-322527940), StringResolver.GetString(-322491500), StringResolver.GetString(-322647583), StringResolver.GetString(-322491599), StringResolver.GetString(-322491526), StringResolver.GetString(-322638034), StringResolver.GetString(-322490378), StringResolver.GetString(-322638043)];

    /// <summary>
    /// Eight entries: -322491599, -322638187, -322638141, -322638100, then four more, including
    /// -322640448.
    /// </summary>
    private static readonly string[] keywordTable185 = [StringResolver.GetString(-322491599), StringResolver.GetString(-322638187), StringResolver.GetString(-322638141), StringResolver.GetString(-322638100), StringResolver.GetString(-322647793), StringResolver.GetString(-322640448), StringResolver.GetString(-322647745), StringResolver.GetString(-322647719)];

    /// <summary>
    /// 31 entries opening with -322491526, -322491599, -322494107, -322494429 and ending with
    /// -322647138.
    /// </summary>
    private static readonly string[] keywordTable186 = [StringResolver.GetString(-322491526), StringResolver.GetString(-322491599), StringResolver.GetString(-322494107), StringResolver.GetString(-322494429), StringResolver.GetString(-322490394), StringResolver.GetString(-322647698), StringResolver.GetString(-322494463), StringResolver.GetString(-322491207), StringResolver.GetString(-322527045), StringResolver.GetString(-322491159), StringResolver.GetString(-322491849), StringResolver.GetString(-322493547), StringResolver.GetString(-322490521), StringResolver.GetString(-322647911), StringResolver.GetString(-322494285), StringResolver.GetString(-322647930), StringResolver.GetString(-322647888), StringResolver.GetString(-322647859), StringResolver.GetString(-322647820), StringResolver.GetString(-322648040), StringResolver.GetString(-322539946), StringResolver.GetString(-322648053), StringResolver.GetString(-322648002), StringResolver.GetString(-322648014), StringResolver.GetString(-322648026), StringResolver.GetString(-322647974), StringResolver.GetString(-322647986), StringResolver.GetString(-322647998), StringResolver.GetString(-322647946), StringResolver.GetString(-322647958), StringResolver.GetString(-322647138)];

    /// <summary>
    /// Eleven entries. -322644785, -322644739, -322644664 in its middle also appear in
    /// keywordTable173.
    /// </summary>
    private static readonly string[] keywordTable187 = [StringResolver.GetString(-322491599), StringResolver.GetString(-322494107), StringResolver.GetString(-322491526), StringResolver.GetString(-322644785), StringResolver.GetString(-322644739), StringResolver.GetString(-322644664), StringResolver.GetString(-322647149), StringResolver.GetString(-322647167), StringResolver.GetString(-322647793), StringResolver.GetString(-322647128), StringResolver.GetString(-322640448)];

    /// <summary>
    /// Six entries: -322491526, -322641385, -322494383 and three more.
    /// </summary>
    private static readonly string[] keywordTable188 = [StringResolver.GetString(-322491526), StringResolver.GetString(-322641385), StringResolver.GetString(-322494383), StringResolver.GetString(-322647077), StringResolver.GetString(-322647100), StringResolver.GetString(-322647053)];

    /// <summary>
    /// Eleven entries led by -322647267, which also opens keywordTable190.
    /// </summary>
    private static readonly string[] keywordTable189 = [StringResolver.GetString(-322647267), StringResolver.GetString(-322491336), StringResolver.GetString(-322491500), StringResolver.GetString(-322491599), StringResolver.GetString(-322647279), StringResolver.GetString(-322525389), StringResolver.GetString(-322645206), StringResolver.GetString(-322647289), StringResolver.GetString(-322647242), StringResolver.GetString(-322647264), StringResolver.GetString(-322492397)];

    /// <summary>
    /// Three entries: -322647267, -322506484, -322492397.
    /// </summary>
    private static readonly string[] keywordTable190 = [StringResolver.GetString(-322647267), StringResolver.GetString(-322506484), StringResolver.GetString(-322492397)];

    /// <summary>
    /// 14 entries, the variant of keywordTable156 described there.
    /// </summary>
    private static readonly string[] keywordTable191 = [StringResolver.GetString(-322491526), StringResolver.GetString(-322641385), StringResolver.GetString(-322647215), StringResolver.GetString(-322494383), StringResolver.GetString(-322641404), StringResolver.GetString(-322641364), StringResolver.GetString(-322494107), StringResolver.GetString(-322491159), StringResolver.GetString(-322490394), StringResolver.GetString(-322494463), StringResolver.GetString(-322491207), StringResolver.GetString(-322493220), StringResolver.GetString(-322647172), StringResolver.GetString(-322493547)];

    /// <summary>
    /// Twelve entries, the variant of keywordTable157 described there.
    /// </summary>
    private static readonly string[] keywordTable192 = [StringResolver.GetString(-322491526), StringResolver.GetString(-322641385), StringResolver.GetString(-322492397), StringResolver.GetString(-322494163), StringResolver.GetString(-322494107), StringResolver.GetString(-322491159), StringResolver.GetString(-322490394), StringResolver.GetString(-322494463), StringResolver.GetString(-322491207), StringResolver.GetString(-322493220), StringResolver.GetString(-322638034), StringResolver.GetString(-322493547)];

    /// <summary>
    /// Six entries, the last of which is -322492397.
    /// </summary>
    private static readonly string[] keywordTable193 = [StringResolver.GetString(-322647191), StringResolver.GetString(-322638892), StringResolver.GetString(-322647399), StringResolver.GetString(-322647418), StringResolver.GetString(-322502282), StringResolver.GetString(-322492397)];

    /// <summary>
    /// Ten entries: the shared run that opens keywordTable119, 226, 309, 317 and 370, held here on
    /// its own.
    /// </summary>
    private static readonly string[] keywordTable194 = [StringResolver.GetString(-322491668), StringResolver.GetString(-322501900), StringResolver.GetString(-322494146), StringResolver.GetString(-322501918), StringResolver.GetString(-322502123), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322491771), StringResolver.GetString(-322498052), StringResolver.GetString(-322502143)];

    /// <summary>
    /// Eight entries led by -322501900.
    /// </summary>
    private static readonly string[] keywordTable195 = [StringResolver.GetString(-322501900), StringResolver.GetString(-322647369), StringResolver.GetString(-322647385), StringResolver.GetString(-322491572), StringResolver.GetString(-322647342), StringResolver.GetString(-322647298), StringResolver.GetString(-322647321), StringResolver.GetString(-322647533)];

    /// <summary>
    /// Three entries: -322527940, -322522433, -322647496. keywordTable380 is an exact copy.
    /// </summary>
    private static readonly string[] keywordTable196 = [StringResolver.GetString(-322527940), StringResolver.GetString(-322522433), StringResolver.GetString(-322647496)];

    /// <summary>
    /// Eleven entries. keywordTable294 holds the same arguments with the last two, -322494146 and
    /// -322646654, in reverse order.
    /// </summary>
    private static readonly string[] keywordTable197 = [StringResolver.GetString(-322491668), StringResolver.GetString(-322494227), StringResolver.GetString(-322647514), StringResolver.GetString(-322647467), StringResolver.GetString(-322647427), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322647443), StringResolver.GetString(-322646632), StringResolver.GetString(-322494146), StringResolver.GetString(-322646654)];

    /// <summary>
    /// Six entries. keywordTable295 is the same without -322646608, and keywordTable307 appends
    /// -322658192, -322658205.
    /// </summary>
    private static readonly string[] keywordTable198 = [StringResolver.GetString(-322494227), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322646608), StringResolver.GetString(-322646565), StringResolver.GetString(-322646590)];

    /// <summary>
    /// 13 entries: keywordTable064's twelve-argument run and -322646554.
    /// </summary>
    private static readonly string[] keywordTable199 = [StringResolver.GetString(-322491668), StringResolver.GetString(-322494227), StringResolver.GetString(-322494146), StringResolver.GetString(-322496399), StringResolver.GetString(-322495517), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322495734), StringResolver.GetString(-322495690), StringResolver.GetString(-322495707), StringResolver.GetString(-322646554)];

    /// <summary>
    /// Eleven entries led by -322646759, which also appears in keywordTable206 and keywordTable275.
    /// </summary>
    private static readonly string[] keywordTable200 = [StringResolver.GetString(-322646759), StringResolver.GetString(-322491668), StringResolver.GetString(-322638015), StringResolver.GetString(-322493330), StringResolver.GetString(-322527940), StringResolver.GetString(-322646782), StringResolver.GetString(-322499881), StringResolver.GetString(-322494342), StringResolver.GetString(-322646750), StringResolver.GetString(-322646705), StringResolver.GetString(-322646668)];

    /// <summary>
    /// Eleven entries led by -322646681, which is also present in keywordTable206.
    /// </summary>
    private static readonly string[] keywordTable201 = [StringResolver.GetString(-322646681), StringResolver.GetString(-322491668), StringResolver.GetString(-322646896), StringResolver.GetString(-322646850), StringResolver.GetString(-322646871), StringResolver.GetString(-322645125), StringResolver.GetString(-322646832), StringResolver.GetString(-322646789), StringResolver.GetString(-322646810), StringResolver.GetString(-322523971), StringResolver.GetString(-322492777)];

    /// <summary>
    /// Seven entries led by -322647021, which also opens keywordTable203. keywordTable205 shares
    /// -322495414, -322647002, -322646951.
    /// </summary>
    private static readonly string[] keywordTable202 = [StringResolver.GetString(-322647021), StringResolver.GetString(-322495414), StringResolver.GetString(-322646986), StringResolver.GetString(-322647002), StringResolver.GetString(-322646951), StringResolver.GetString(-322506695), StringResolver.GetString(-322646971)];

    /// <summary>
    /// Four entries: -322647021, -322527057, -322491828, -322494146.
    /// </summary>
    private static readonly string[] keywordTable203 = [StringResolver.GetString(-322647021), StringResolver.GetString(-322527057), StringResolver.GetString(-322491828), StringResolver.GetString(-322494146)];

    /// <summary>
    /// Six entries led by -322646935, which also opens keywordTable205.
    /// </summary>
    private static readonly string[] keywordTable204 = [StringResolver.GetString(-322646935), StringResolver.GetString(-322491668), StringResolver.GetString(-322494146), StringResolver.GetString(-322527057), StringResolver.GetString(-322529031), StringResolver.GetString(-322646129)];

    /// <summary>
    /// Four entries: -322646935, -322495414, -322647002, -322646951.
    /// </summary>
    private static readonly string[] keywordTable205 = [StringResolver.GetString(-322646935), StringResolver.GetString(-322495414), StringResolver.GetString(-322647002), StringResolver.GetString(-322646951)];

    /// <summary>
    /// 25 entries: keywordTable064's run, then -322496240, -322496223, -322646759, -322646681,
    /// -322638015 and eight more.
    /// </summary>
    private static readonly string[] keywordTable206 = [StringResolver.GetString(-322491668), StringResolver.GetString(-322494227), StringResolver.GetString(-322494146), StringResolver.GetString(-322496399), StringResolver.GetString(-322495517), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322495734), StringResolver.GetString(-322495690), StringResolver.GetString(-322495707), StringResolver.GetString(-322496240), StringResolver.GetString(-322496223), StringResolver.GetString(-322646759), StringResolver.GetString(-322646681), StringResolver.GetString(-322638015), StringResolver.GetString(-322646084), StringResolver.GetString(-322646102), StringResolver.GetString(-322646055), StringResolver.GetString(-322641404), StringResolver.GetString(-322646017), StringResolver.GetString(-322646041), StringResolver.GetString(-322646260), StringResolver.GetString(-322646219)];

    /// <summary>
    /// Ten entries: keywordTable129's six, then -322646182, -322646201, -322498800, -322646162.
    /// </summary>
    private static readonly string[] keywordTable207 = [StringResolver.GetString(-322491668), StringResolver.GetString(-322492530), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322637608), StringResolver.GetString(-322499736), StringResolver.GetString(-322646182), StringResolver.GetString(-322646201), StringResolver.GetString(-322498800), StringResolver.GetString(-322646162)];

    /// <summary>
    /// Five entries: -322494227, -322494013, -322498948, -322646382, -322646346.
    /// </summary>
    private static readonly string[] keywordTable208 = [StringResolver.GetString(-322494227), StringResolver.GetString(-322494013), StringResolver.GetString(-322498948), StringResolver.GetString(-322646382), StringResolver.GetString(-322646346)];

    /// <summary>
    /// Two entries, -322494227 and -322495517.
    /// </summary>
    private static readonly string[] keywordTable209 = [StringResolver.GetString(-322494227), StringResolver.GetString(-322495517)];

    /// <summary>
    /// Six entries, including -322495517 and -322496516, which also occur in the longer shared
    /// runs.
    /// </summary>
    private static readonly string[] keywordTable210 = [StringResolver.GetString(-322646312), StringResolver.GetString(-322646273), StringResolver.GetString(-322495517), StringResolver.GetString(-322496516), StringResolver.GetString(-322646302), StringResolver.GetString(-322646519)];

    /// <summary>
    /// 22 entries: keywordTable064's run followed by ten more. Like keywordTable086, 130 and 233,
    /// it ends with -322496537.
    /// </summary>
    private static readonly string[] keywordTable211 = [StringResolver.GetString(-322491668), StringResolver.GetString(-322494227), StringResolver.GetString(-322494146), StringResolver.GetString(-322496399), StringResolver.GetString(-322495517), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322495734), StringResolver.GetString(-322495690), StringResolver.GetString(-322495707), StringResolver.GetString(-322646302), StringResolver.GetString(-322646484), StringResolver.GetString(-322492651), StringResolver.GetString(-322496594), StringResolver.GetString(-322496557), StringResolver.GetString(-322646437), StringResolver.GetString(-322646405), StringResolver.GetString(-322649708), StringResolver.GetString(-322649676), StringResolver.GetString(-322496537)];

    /// <summary>
    /// Nine entries led by -322649647, which also ends keywordTable214 and is third in
    /// keywordTable216.
    /// </summary>
    private static readonly string[] keywordTable212 = [StringResolver.GetString(-322649647), StringResolver.GetString(-322491668), StringResolver.GetString(-322521988), StringResolver.GetString(-322637608), StringResolver.GetString(-322649609), StringResolver.GetString(-322492530), StringResolver.GetString(-322495400), StringResolver.GetString(-322494146), StringResolver.GetString(-322649834)];

    /// <summary>
    /// Five entries: -322649851, -322649807, -322521988, -322528240, -322649824.
    /// </summary>
    private static readonly string[] keywordTable213 = [StringResolver.GetString(-322649851), StringResolver.GetString(-322649807), StringResolver.GetString(-322521988), StringResolver.GetString(-322528240), StringResolver.GetString(-322649824)];

    /// <summary>
    /// Three entries: -322494227, -322494435, -322649647.
    /// </summary>
    private static readonly string[] keywordTable214 = [StringResolver.GetString(-322494227), StringResolver.GetString(-322494435), StringResolver.GetString(-322649647)];

    /// <summary>
    /// Five entries: -322494227, -322493444, -322649777, -322649736, -322649754.
    /// </summary>
    private static readonly string[] keywordTable215 = [StringResolver.GetString(-322494227), StringResolver.GetString(-322493444), StringResolver.GetString(-322649777), StringResolver.GetString(-322649736), StringResolver.GetString(-322649754)];

    /// <summary>
    /// 15 entries opening with -322494227, -322649974, -322649647 and ending with -322649188, which
    /// leads keywordTable273 and 274.
    /// </summary>
    private static readonly string[] keywordTable216 = [StringResolver.GetString(-322494227), StringResolver.GetString(-322649974), StringResolver.GetString(-322649647), StringResolver.GetString(-322494013), StringResolver.GetString(-322649932), StringResolver.GetString(-322649896), StringResolver.GetString(-322649863), StringResolver.GetString(-322650081), StringResolver.GetString(-322650100), StringResolver.GetString(-322650058), StringResolver.GetString(-322650079), StringResolver.GetString(-322650038), StringResolver.GetString(-322650002), StringResolver.GetString(-322492530), StringResolver.GetString(-322649188)];

    /// <summary>
    /// Seven entries led by -322649209.
    /// </summary>
    private static readonly string[] keywordTable217 = [StringResolver.GetString(-322649209), StringResolver.GetString(-322649162), StringResolver.GetString(-322649121), StringResolver.GetString(-322523056), StringResolver.GetString(-322649139), StringResolver.GetString(-322493220), StringResolver.GetString(-322494107)];

    /// <summary>
    /// Two entries, -322649091 and -322491668. keywordTable219 is an exact copy.
    /// </summary>
    private static readonly string[] keywordTable218 = [StringResolver.GetString(-322649091), StringResolver.GetString(-322491668)];

    /// <summary>
    /// The same two arguments as keywordTable218, in a separate array.
    /// </summary>
    private static readonly string[] keywordTable219 = [StringResolver.GetString(-322649091), StringResolver.GetString(-322491668)];

    /// <summary>
    /// Four entries: -322491849, -322649104, -322649316, -322528240.
    /// </summary>
    private static readonly string[] keywordTable220 = [StringResolver.GetString(-322491849), StringResolver.GetString(-322649104), StringResolver.GetString(-322649316), StringResolver.GetString(-322528240)];

    /// <summary>
    /// Five entries: -322650002, -322491668, the recurring pair -322491828, -322491804, and
    /// -322494362.
    /// </summary>
    private static readonly string[] keywordTable221 = [StringResolver.GetString(-322650002), StringResolver.GetString(-322491668), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322494362)];

    /// <summary>
    /// Four entries: -322650002, -322649336, -322527057, -322649736. keywordTable223 keeps just the
    /// second and fourth.
    /// </summary>
    private static readonly string[] keywordTable222 = [StringResolver.GetString(-322650002), StringResolver.GetString(-322649336), StringResolver.GetString(-322527057), StringResolver.GetString(-322649736)];

    /// <summary>
    /// Two entries, -322649336 and -322649736.
    /// </summary>
    private static readonly string[] keywordTable223 = [StringResolver.GetString(-322649336), StringResolver.GetString(-322649736)];

    /// <summary>
    /// Four entries: -322494227, -322649285, -322493444, -322649307.
    /// </summary>
    private static readonly string[] keywordTable224 = [StringResolver.GetString(-322494227), StringResolver.GetString(-322649285), StringResolver.GetString(-322493444), StringResolver.GetString(-322649307)];

    /// <summary>
    /// 23 entries: the first 18 of keywordTable056, then five more ending with -322649438.
    /// keywordTable229 stops one entry short of it, and keywordTable318 and 387 extend
    /// keywordTable229.
    /// </summary>
    private static readonly string[] keywordTable225 = [StringResolver.GetString(-322494227), StringResolver.GetString(-322491668), StringResolver.GetString(-322494435), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322492514), StringResolver.GetString(-322492530), StringResolver.GetString(-322492486), StringResolver.GetString(-322492505), StringResolver.GetString(-322492464), StringResolver.GetString(-322492425), StringResolver.GetString(-322492443), StringResolver.GetString(-322492651), StringResolver.GetString(-322492669), StringResolver.GetString(-322492627), StringResolver.GetString(-322492585), StringResolver.GetString(-322492546), StringResolver.GetString(-322492561), StringResolver.GetString(-322649263), StringResolver.GetString(-322649223), StringResolver.GetString(-322649447), StringResolver.GetString(-322649468), StringResolver.GetString(-322649438)];

    /// <summary>
    /// 25 entries: the ten-argument run of keywordTable194 followed by fifteen more.
    /// </summary>
    private static readonly string[] keywordTable226 = [StringResolver.GetString(-322491668), StringResolver.GetString(-322501900), StringResolver.GetString(-322494146), StringResolver.GetString(-322501918), StringResolver.GetString(-322502123), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322491771), StringResolver.GetString(-322498052), StringResolver.GetString(-322502143), StringResolver.GetString(-322649391), StringResolver.GetString(-322649404), StringResolver.GetString(-322649353), StringResolver.GetString(-322649573), StringResolver.GetString(-322649592), StringResolver.GetString(-322649554), StringResolver.GetString(-322649567), StringResolver.GetString(-322649532), StringResolver.GetString(-322649496), StringResolver.GetString(-322648691), StringResolver.GetString(-322648660), StringResolver.GetString(-322648621), StringResolver.GetString(-322648592), StringResolver.GetString(-322648810), StringResolver.GetString(-322648771)];

    /// <summary>
    /// 44 entries: the 40 of keywordTable090 followed by -322648738, -322648753, -322437904,
    /// -322496594.
    /// </summary>
    private static readonly string[] keywordTable227 = [StringResolver.GetString(-322494227), StringResolver.GetString(-322491668), StringResolver.GetString(-322493444), StringResolver.GetString(-322493460), StringResolver.GetString(-322493671), StringResolver.GetString(-322493692), StringResolver.GetString(-322526083), StringResolver.GetString(-322493643), StringResolver.GetString(-322493655), StringResolver.GetString(-322493614), StringResolver.GetString(-322493632), StringResolver.GetString(-322493587), StringResolver.GetString(-322493799), StringResolver.GetString(-322493817), StringResolver.GetString(-322493771), StringResolver.GetString(-322493791), StringResolver.GetString(-322493747), StringResolver.GetString(-322493711), StringResolver.GetString(-322493930), StringResolver.GetString(-322493890), StringResolver.GetString(-322493912), StringResolver.GetString(-322493872), StringResolver.GetString(-322493832), StringResolver.GetString(-322493851), StringResolver.GetString(-322493035), StringResolver.GetString(-322496415), StringResolver.GetString(-322495611), StringResolver.GetString(-322495948), StringResolver.GetString(-322495906), StringResolver.GetString(-322495931), StringResolver.GetString(-322495899), StringResolver.GetString(-322495100), StringResolver.GetString(-322496896), StringResolver.GetString(-322496848), StringResolver.GetString(-322496864), StringResolver.GetString(-322496815), StringResolver.GetString(-322496773), StringResolver.GetString(-322495582), StringResolver.GetString(-322495548), StringResolver.GetString(-322497004), StringResolver.GetString(-322648738), StringResolver.GetString(-322648753), StringResolver.GetString(-322437904), StringResolver.GetString(-322496594)];

    /// <summary>
    /// Nine entries: -322494227, -322494435, -322648711, -322493444 and five more.
    /// </summary>
    private static readonly string[] keywordTable228 = [StringResolver.GetString(-322494227), StringResolver.GetString(-322494435), StringResolver.GetString(-322648711), StringResolver.GetString(-322493444), StringResolver.GetString(-322648733), StringResolver.GetString(-322648943), StringResolver.GetString(-322648903), StringResolver.GetString(-322648927), StringResolver.GetString(-322648890)];

    /// <summary>
    /// 22 entries: keywordTable225 without its last argument.
    /// </summary>
    private static readonly string[] keywordTable229 = [StringResolver.GetString(-322494227), StringResolver.GetString(-322491668), StringResolver.GetString(-322494435), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322492514), StringResolver.GetString(-322492530), StringResolver.GetString(-322492486), StringResolver.GetString(-322492505), StringResolver.GetString(-322492464), StringResolver.GetString(-322492425), StringResolver.GetString(-322492443), StringResolver.GetString(-322492651), StringResolver.GetString(-322492669), StringResolver.GetString(-322492627), StringResolver.GetString(-322492585), StringResolver.GetString(-322492546), StringResolver.GetString(-322492561), StringResolver.GetString(-322649263), StringResolver.GetString(-322649223), StringResolver.GetString(-322649447), StringResolver.GetString(-322649468)];

    /// <summary>
    /// 13 entries opening with -322494227, -322494435, -322491668, with -322491771, -322498052 in
    /// the middle.
    /// </summary>
    private static readonly string[] keywordTable230 = [StringResolver.GetString(-322494227), StringResolver.GetString(-322494435), StringResolver.GetString(-322491668), StringResolver.GetString(-322647289), StringResolver.GetString(-322648857), StringResolver.GetString(-322493159), StringResolver.GetString(-322491771), StringResolver.GetString(-322498052), StringResolver.GetString(-322490394), StringResolver.GetString(-322649070), StringResolver.GetString(-322649028), StringResolver.GetString(-322490893), StringResolver.GetString(-322649053)];

    /// <summary>
    /// Twelve entries. It shares its first four with keywordTable057, along with the run
    /// -322493012, -322529099, -322492777, -322492738. It adds three arguments before that run and
    /// -322649468 at the end.
    /// </summary>
    private static readonly string[] keywordTable231 = [StringResolver.GetString(-322493055), StringResolver.GetString(-322494227), StringResolver.GetString(-322494435), StringResolver.GetString(-322493159), StringResolver.GetString(-322649008), StringResolver.GetString(-322648969), StringResolver.GetString(-322648169), StringResolver.GetString(-322493012), StringResolver.GetString(-322529099), StringResolver.GetString(-322492777), StringResolver.GetString(-322492738), StringResolver.GetString(-322649468)];

    /// <summary>
    /// 18 entries: keywordTable064's run and six more, ending with -322496055, -322496015.
    /// </summary>
    private static readonly string[] keywordTable232 = [StringResolver.GetString(-322491668), StringResolver.GetString(-322494227), StringResolver.GetString(-322494146), StringResolver.GetString(-322496399), StringResolver.GetString(-322495517), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322495734), StringResolver.GetString(-322495690), StringResolver.GetString(-322495707), StringResolver.GetString(-322648190), StringResolver.GetString(-322648146), StringResolver.GetString(-322647427), StringResolver.GetString(-322648105), StringResolver.GetString(-322496055), StringResolver.GetString(-322496015)];

    /// <summary>
    /// 14 entries: keywordTable064's run, -322649974 and -322496537.
    /// </summary>
    private static readonly string[] keywordTable233 = [StringResolver.GetString(-322491668), StringResolver.GetString(-322494227), StringResolver.GetString(-322494146), StringResolver.GetString(-322496399), StringResolver.GetString(-322495517), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322495734), StringResolver.GetString(-322495690), StringResolver.GetString(-322495707), StringResolver.GetString(-322649974), StringResolver.GetString(-322496537)];

    /// <summary>
    /// Five entries: -322648127, then the last four of keywordTable103.
    /// </summary>
    private static readonly string[] keywordTable234 = [StringResolver.GetString(-322648127), StringResolver.GetString(-322494653), StringResolver.GetString(-322499973), StringResolver.GetString(-322499992), StringResolver.GetString(-322499182)];

    /// <summary>
    /// Seven entries. The closing four (-322494383, -322648096, -322502359, -322497573) also end
    /// keywordTable236.
    /// </summary>
    private static readonly string[] keywordTable235 = [StringResolver.GetString(-322494227), StringResolver.GetString(-322493444), StringResolver.GetString(-322648078), StringResolver.GetString(-322494383), StringResolver.GetString(-322648096), StringResolver.GetString(-322502359), StringResolver.GetString(-322497573)];

    /// <summary>
    /// Nine entries led by -322494227, -322648314.
    /// </summary>
    private static readonly string[] keywordTable236 = [StringResolver.GetString(-322494227), StringResolver.GetString(-322648314), StringResolver.GetString(-322523003), StringResolver.GetString(-322648268), StringResolver.GetString(-322648234), StringResolver.GetString(-322494383), StringResolver.GetString(-322648096), StringResolver.GetString(-322502359), StringResolver.GetString(-322497573)];

    /// <summary>
    /// Five entries. keywordTable277 holds four of them (-322648255, -322648387, -322648207,
    /// -322491804) in a different order and without -322648426.
    /// </summary>
    private static readonly string[] keywordTable237 = [StringResolver.GetString(-322648255), StringResolver.GetString(-322648207), StringResolver.GetString(-322648426), StringResolver.GetString(-322648387), StringResolver.GetString(-322491804)];

    /// <summary>
    /// Five entries: -322494146, -322494835, -322491668, -322527940, -322528104. keywordTable385 is
    /// an exact copy.
    /// </summary>
    private static readonly string[] keywordTable238 = [StringResolver.GetString(-322494146), StringResolver.GetString(-322494835), StringResolver.GetString(-322491668), StringResolver.GetString(-322527940), StringResolver.GetString(-322528104)];

    /// <summary>
    /// 46 entries: -322494227, -322491668, -322493444, then all of keywordTable090 in order, then
    /// -322496848, -322648405, -322496415. Every listed call adds one element, so the length is 46
    /// regardless of which arguments are passed more than once.
    /// </summary>
    private static readonly string[] keywordTable239 = [StringResolver.GetString(-322494227), StringResolver.GetString(-322491668), StringResolver.GetString(-322493444), StringResolver.GetString(-322494227), StringResolver.GetString(-322491668), StringResolver.GetString(-322493444), StringResolver.GetString(-322493460), StringResolver.GetString(-322493671), StringResolver.GetString(-322493692), StringResolver.GetString(-322526083), StringResolver.GetString(-322493643), StringResolver.GetString(-322493655), StringResolver.GetString(-322493614), StringResolver.GetString(-322493632), StringResolver.GetString(-322493587), StringResolver.GetString(-322493799), StringResolver.GetString(-322493817), StringResolver.GetString(-322493771), StringResolver.GetString(-322493791), StringResolver.GetString(-322493747), StringResolver.GetString(-322493711), StringResolver.GetString(-322493930), StringResolver.GetString(-322493890), StringResolver.GetString(-322493912), StringResolver.GetString(-322493872), StringResolver.GetString(-322493832), StringResolver.GetString(-322493851), StringResolver.GetString(-322493035), StringResolver.GetString(-322496415), StringResolver.GetString(-322495611), StringResolver.GetString(-322495948), StringResolver.GetString(-322495906), StringResolver.GetString(-322495931), StringResolver.GetString(-322495899), StringResolver.GetString(-322495100), StringResolver.GetString(-322496896), StringResolver.GetString(-322496848), StringResolver.GetString(-322496864), StringResolver.GetString(-322496815), StringResolver.GetString(-322496773), StringResolver.GetString(-322495582), StringResolver.GetString(-322495548), StringResolver.GetString(-322497004), StringResolver.GetString(-322496848), StringResolver.GetString(-322648405), StringResolver.GetString(-322496415)];

    /// <summary>
    /// 31 entries: -322491849, the 29 of keywordTable113 in order, and -322499881.
    /// </summary>
    private static readonly string[] keywordTable240 = [StringResolver.GetString(-322491849), StringResolver.GetString(-322495400), StringResolver.GetString(-322498656), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322492530), StringResolver.GetString(-322491668), StringResolver.GetString(-322494022), StringResolver.GetString(-322491771), StringResolver.GetString(-322498052), StringResolver.GetString(-322498608), StringResolver.GetString(-322498617), StringResolver.GetString(-322498570), StringResolver.GetString(-322498581), StringResolver.GetString(-322498800), StringResolver.GetString(-322493851), StringResolver.GetString(-322498753), StringResolver.GetString(-322498777), StringResolver.GetString(-322498738), StringResolver.GetString(-322498689), StringResolver.GetString(-322498706), StringResolver.GetString(-322498918), StringResolver.GetString(-322498937), StringResolver.GetString(-322498901), StringResolver.GetString(-322498868), StringResolver.GetString(-322498831), StringResolver.GetString(-322499046), StringResolver.GetString(-322499071), StringResolver.GetString(-322499029), StringResolver.GetString(-322498993), StringResolver.GetString(-322499881)];

    /// <summary>
    /// Two entries, -322499881 and -322635389.
    /// </summary>
    private static readonly string[] keywordTable241 = [StringResolver.GetString(-322499881), StringResolver.GetString(-322635389)];

    /// <summary>
    /// Five entries: -322494227, -322648366, -322527940, -322493330, -322499309.
    /// </summary>
    private static readonly string[] keywordTable242 = [StringResolver.GetString(-322494227), StringResolver.GetString(-322648366), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322499309)];

    /// <summary>
    /// Two entries, -322648322 and -322493912.
    /// </summary>
    private static readonly string[] keywordTable243 = [StringResolver.GetString(-322648322), StringResolver.GetString(-322493912)];

    /// <summary>
    /// Two entries, -322494227 and -322495279.
    /// </summary>
    private static readonly string[] keywordTable244 = [StringResolver.GetString(-322494227), StringResolver.GetString(-322495279)];

    /// <summary>
    /// Eleven entries: keywordTable066's first ten with -322648344 inserted second.
    /// </summary>
    private static readonly string[] keywordTable245 = [StringResolver.GetString(-322494227), StringResolver.GetString(-322648344), StringResolver.GetString(-322491668), StringResolver.GetString(-322495829), StringResolver.GetString(-322493460), StringResolver.GetString(-322493671), StringResolver.GetString(-322493692), StringResolver.GetString(-322526083), StringResolver.GetString(-322493643), StringResolver.GetString(-322495786), StringResolver.GetString(-322495802)];

    /// <summary>
    /// Three entries: -322494227, -322648344, -322524600.
    /// </summary>
    private static readonly string[] keywordTable246 = [StringResolver.GetString(-322494227), StringResolver.GetString(-322648344), StringResolver.GetString(-322524600)];

    /// <summary>
    /// An exact copy of keywordTable064's twelve-argument run. As a separate array it is never the
    /// same reference as keywordTable064, so identity checks between the two fail.
    /// </summary>
    private static readonly string[] keywordTable247 = [StringResolver.GetString(-322491668), StringResolver.GetString(-322494227), StringResolver.GetString(-322494146), StringResolver.GetString(-322496399), StringResolver.GetString(-322495517), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322495734), StringResolver.GetString(-322495690), StringResolver.GetString(-322495707)];

    /// <summary>
    /// Seven entries: -322491849, -322494342, -322648127 and four more.
    /// </summary>
    private static readonly string[] keywordTable248 = [StringResolver.GetString(-322491849), StringResolver.GetString(-322494342), StringResolver.GetString(-322648127), StringResolver.GetString(-322648557), StringResolver.GetString(-322648574), StringResolver.GetString(-322491003), StringResolver.GetString(-322494107)];

    /// <summary>
    /// An exact copy of keywordTable066.
    /// </summary>
    private static readonly string[] keywordTable249 = [StringResolver.GetString(-322494227), StringResolver.GetString(-322491668), StringResolver.GetString(-322495829), StringResolver.GetString(-322493460), StringResolver.GetString(-322493671), StringResolver.GetString(-322493692), StringResolver.GetString(-322526083), StringResolver.GetString(-322493643), StringResolver.GetString(-322495786), StringResolver.GetString(-322495802), StringResolver.GetString(-322495758), StringResolver.GetString(-322493890), StringResolver.GetString(-322495974), StringResolver.GetString(-322493912), StringResolver.GetString(-322495994), StringResolver.GetString(-322493614), StringResolver.GetString(-322495948), StringResolver.GetString(-322495906), StringResolver.GetString(-322495931), StringResolver.GetString(-322495899), StringResolver.GetString(-322495100)];

    /// <summary>
    /// Three entries: -322494227, -322495829, -322493671, matching keywordTable094 with -322495829
    /// as the middle entry.
    /// </summary>
    private static readonly string[] keywordTable250 = [StringResolver.GetString(-322494227), StringResolver.GetString(-322495829), StringResolver.GetString(-322493671)];

    /// <summary>
    /// Three entries: -322494227, -322495829, -322493912, matching keywordTable095 in the same way.
    /// </summary>
    private static readonly string[] keywordTable251 = [StringResolver.GetString(-322494227), StringResolver.GetString(-322495829), StringResolver.GetString(-322493912)];

    /// <summary>
    /// Nine entries, including -322648523, which also leads keywordTable253 and 254 and ends
    /// keywordTable255.
    /// </summary>
    private static readonly string[] keywordTable252 = [StringResolver.GetString(-322491668), StringResolver.GetString(-322648523), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322648541), StringResolver.GetString(-322648492), StringResolver.GetString(-322499736), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804)];

    /// <summary>
    /// Eight entries: -322648523, -322495829, and six arguments that also occur in the opening
    /// block of keywordTable052.
    /// </summary>
    private static readonly string[] keywordTable253 = [StringResolver.GetString(-322648523), StringResolver.GetString(-322495829), StringResolver.GetString(-322493460), StringResolver.GetString(-322493692), StringResolver.GetString(-322526083), StringResolver.GetString(-322493643), StringResolver.GetString(-322493655), StringResolver.GetString(-322493671)];

    /// <summary>
    /// Four entries: -322648523, -322648458, -322495829, -322506442.
    /// </summary>
    private static readonly string[] keywordTable254 = [StringResolver.GetString(-322648523), StringResolver.GetString(-322648458), StringResolver.GetString(-322495829), StringResolver.GetString(-322506442)];

    /// <summary>
    /// Seven entries: keywordTable129's six followed by -322648523.
    /// </summary>
    private static readonly string[] keywordTable255 = [StringResolver.GetString(-322491668), StringResolver.GetString(-322492530), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322637608), StringResolver.GetString(-322499736), StringResolver.GetString(-322648523)];

    /// <summary>
    /// Nine entries, the variant of keywordTable057 described there.
    /// </summary>
    private static readonly string[] keywordTable256 = [StringResolver.GetString(-322493055), StringResolver.GetString(-322494227), StringResolver.GetString(-322494435), StringResolver.GetString(-322493159), StringResolver.GetString(-322493012), StringResolver.GetString(-322529099), StringResolver.GetString(-322648476), StringResolver.GetString(-322492777), StringResolver.GetString(-322492738)];

    /// <summary>
    /// Three entries: -322494227, -322493444, -322651770.
    /// </summary>
    private static readonly string[] keywordTable257 = [StringResolver.GetString(-322494227), StringResolver.GetString(-322493444), StringResolver.GetString(-322651770)];

    /// <summary>
    /// Six entries: -322491668, -322651731, -322651685, -322494227, -322651710, -322651668.
    /// </summary>
    private static readonly string[] keywordTable258 = [StringResolver.GetString(-322491668), StringResolver.GetString(-322651731), StringResolver.GetString(-322651685), StringResolver.GetString(-322494227), StringResolver.GetString(-322651710), StringResolver.GetString(-322651668)];

    /// <summary>
    /// Twelve entries led by -322651880, with the recurring pair -322491828, -322491804 third and
    /// fourth.
    /// </summary>
    private static readonly string[] keywordTable259 = [StringResolver.GetString(-322651880), StringResolver.GetString(-322491668), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322492651), StringResolver.GetString(-322651900), StringResolver.GetString(-322651851), StringResolver.GetString(-322651870), StringResolver.GetString(-322651828), StringResolver.GetString(-322651786), StringResolver.GetString(-322506695), StringResolver.GetString(-322651804)];

    /// <summary>
    /// 16 entries: keywordTable064's run and four more.
    /// </summary>
    private static readonly string[] keywordTable260 = [StringResolver.GetString(-322491668), StringResolver.GetString(-322494227), StringResolver.GetString(-322494146), StringResolver.GetString(-322496399), StringResolver.GetString(-322495517), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322495734), StringResolver.GetString(-322495690), StringResolver.GetString(-322495707), StringResolver.GetString(-322652008), StringResolver.GetString(-322652029), StringResolver.GetString(-322651995), StringResolver.GetString(-322651963)];

    /// <summary>
    /// Twelve entries led by -322651930, which also appears in keywordTable265.
    /// </summary>
    private static readonly string[] keywordTable261 = [StringResolver.GetString(-322651930), StringResolver.GetString(-322652148), StringResolver.GetString(-322649736), StringResolver.GetString(-322645125), StringResolver.GetString(-322645143), StringResolver.GetString(-322494107), StringResolver.GetString(-322652102), StringResolver.GetString(-322652068), StringResolver.GetString(-322652036), StringResolver.GetString(-322652060), StringResolver.GetString(-322651252), StringResolver.GetString(-322497595)];

    /// <summary>
    /// 27 entries led by -322651218, -322651232. These two arguments recur across keywordTable263
    /// to 266, and 270 and 272.
    /// </summary>
    private static readonly string[] keywordTable262 = [StringResolver.GetString(-322651218), StringResolver.GetString(-322651232), StringResolver.GetString(-322651181), StringResolver.GetString(-322651137), StringResolver.GetString(-322635393), StringResolver.GetString(-322641992), StringResolver.GetString(-322644120), StringResolver.GetString(-322651160), StringResolver.GetString(-322651377), StringResolver.GetString(-322651335), StringResolver.GetString(-322651360), StringResolver.GetString(-322651315), StringResolver.GetString(-322651280), StringResolver.GetString(-322651498), StringResolver.GetString(-322651466), StringResolver.GetString(-322651437), StringResolver.GetString(-322651396), StringResolver.GetString(-322651619), StringResolver.GetString(-322640720), StringResolver.GetString(-322651585), StringResolver.GetString(-322651614), StringResolver.GetString(-322651578), StringResolver.GetString(-322651538), StringResolver.GetString(-322650733), StringResolver.GetString(-322650701), StringResolver.GetString(-322650680), StringResolver.GetString(-322650632)];

    /// <summary>
    /// Nine entries: -322650651, -322651218, three more, -322491771, -322498052, -322491500,
    /// -322650796.
    /// </summary>
    private static readonly string[] keywordTable263 = [StringResolver.GetString(-322650651), StringResolver.GetString(-322651218), StringResolver.GetString(-322650868), StringResolver.GetString(-322650819), StringResolver.GetString(-322650840), StringResolver.GetString(-322491771), StringResolver.GetString(-322498052), StringResolver.GetString(-322491500), StringResolver.GetString(-322650796)];

    /// <summary>
    /// Four entries: -322650756, -322651232, -322651218, -322650977. -322650977 also ends
    /// keywordTable270 and 272 and opens keywordTable269.
    /// </summary>
    private static readonly string[] keywordTable264 = [StringResolver.GetString(-322650756), StringResolver.GetString(-322651232), StringResolver.GetString(-322651218), StringResolver.GetString(-322650977)];

    /// <summary>
    /// 30 entries opening with -322651232, -322651002, -322651930, -322494227.
    /// </summary>
    private static readonly string[] keywordTable265 = [StringResolver.GetString(-322651232), StringResolver.GetString(-322651002), StringResolver.GetString(-322651930), StringResolver.GetString(-322494227), StringResolver.GetString(-322650958), StringResolver.GetString(-322642037), StringResolver.GetString(-322650915), StringResolver.GetString(-322650939), StringResolver.GetString(-322650909), StringResolver.GetString(-322651396), StringResolver.GetString(-322651619), StringResolver.GetString(-322640720), StringResolver.GetString(-322651078), StringResolver.GetString(-322651050), StringResolver.GetString(-322651024), StringResolver.GetString(-322651437), StringResolver.GetString(-322651585), StringResolver.GetString(-322651614), StringResolver.GetString(-322650228), StringResolver.GetString(-322650188), StringResolver.GetString(-322650147), StringResolver.GetString(-322650171), StringResolver.GetString(-322650134), StringResolver.GetString(-322650354), StringResolver.GetString(-322650317), StringResolver.GetString(-322650281), StringResolver.GetString(-322650248), StringResolver.GetString(-322650468), StringResolver.GetString(-322650495), StringResolver.GetString(-322650459)];

    /// <summary>
    /// Ten entries led by -322650427, including -322528300 and -322524821.
    /// </summary>
    private static readonly string[] keywordTable266 = [StringResolver.GetString(-322650427), StringResolver.GetString(-322651232), StringResolver.GetString(-322650383), StringResolver.GetString(-322650597), StringResolver.GetString(-322650572), StringResolver.GetString(-322650550), StringResolver.GetString(-322528300), StringResolver.GetString(-322650515), StringResolver.GetString(-322524821), StringResolver.GetString(-322653797)];

    /// <summary>
    /// Five entries led by -322651002.
    /// </summary>
    private static readonly string[] keywordTable267 = [StringResolver.GetString(-322651002), StringResolver.GetString(-322653822), StringResolver.GetString(-322641932), StringResolver.GetString(-322653777), StringResolver.GetString(-322653747)];

    /// <summary>
    /// Three entries: -322653709, -322653932, -322653890.
    /// </summary>
    private static readonly string[] keywordTable268 = [StringResolver.GetString(-322653709), StringResolver.GetString(-322653932), StringResolver.GetString(-322653890)];

    /// <summary>
    /// Three entries: -322650977, -322653913, -322653863.
    /// </summary>
    private static readonly string[] keywordTable269 = [StringResolver.GetString(-322650977), StringResolver.GetString(-322653913), StringResolver.GetString(-322653863)];

    /// <summary>
    /// 73 entries from -322653884, -322651218 to -322650977. It includes -322642875, -322642831,
    /// -322642020 and -322642130, -322642143, -322642093, each group in the same order as in
    /// keywordTable171.
    /// </summary>
    private static readonly string[] keywordTable270 = [StringResolver.GetString(-322653884), StringResolver.GetString(-322651218), StringResolver.GetString(-322653841), StringResolver.GetString(-322654065), StringResolver.GetString(-322654024), StringResolver.GetString(-322653986), StringResolver.GetString(-322640720), StringResolver.GetString(-322654011), StringResolver.GetString(-322653972), StringResolver.GetString(-322654181), StringResolver.GetString(-322654201), StringResolver.GetString(-322654158), StringResolver.GetString(-322654175), StringResolver.GetString(-322654134), StringResolver.GetString(-322654087), StringResolver.GetString(-322654107), StringResolver.GetString(-322653296), StringResolver.GetString(-322653249), StringResolver.GetString(-322653272), StringResolver.GetString(-322653233), StringResolver.GetString(-322653197), StringResolver.GetString(-322653418), StringResolver.GetString(-322653379), StringResolver.GetString(-322653346), StringResolver.GetString(-322653374), StringResolver.GetString(-322653337), StringResolver.GetString(-322653557), StringResolver.GetString(-322653521), StringResolver.GetString(-322653487), StringResolver.GetString(-322653451), StringResolver.GetString(-322653674), StringResolver.GetString(-322653638), StringResolver.GetString(-322653602), StringResolver.GetString(-322653632), StringResolver.GetString(-322642875), StringResolver.GetString(-322642831), StringResolver.GetString(-322642020), StringResolver.GetString(-322653585), StringResolver.GetString(-322652776), StringResolver.GetString(-322642130), StringResolver.GetString(-322642143), StringResolver.GetString(-322642093), StringResolver.GetString(-322652790), StringResolver.GetString(-322652742), StringResolver.GetString(-322652710), StringResolver.GetString(-322652677), StringResolver.GetString(-322652901), StringResolver.GetString(-322652869), StringResolver.GetString(-322652839), StringResolver.GetString(-322652860), StringResolver.GetString(-322652816), StringResolver.GetString(-322653025), StringResolver.GetString(-322653046), StringResolver.GetString(-322653001), StringResolver.GetString(-322652969), StringResolver.GetString(-322652940), StringResolver.GetString(-322653164), StringResolver.GetString(-322653132), StringResolver.GetString(-322653091), StringResolver.GetString(-322653117), StringResolver.GetString(-322653080), StringResolver.GetString(-322652271), StringResolver.GetString(-322652236), StringResolver.GetString(-322652200), StringResolver.GetString(-322652163), StringResolver.GetString(-322652191), StringResolver.GetString(-322652411), StringResolver.GetString(-322652377), StringResolver.GetString(-322652346), StringResolver.GetString(-322652314), StringResolver.GetString(-322652535), StringResolver.GetString(-322652504), StringResolver.GetString(-322650977)];

    /// <summary>
    /// Four entries: -322653841, -322490394, -322494463, -322524821.
    /// </summary>
    private static readonly string[] keywordTable271 = [StringResolver.GetString(-322653841), StringResolver.GetString(-322490394), StringResolver.GetString(-322494463), StringResolver.GetString(-322524821)];

    /// <summary>
    /// 14 entries: -322652471, -322651218, -322653841 and eleven more, ending with -322650977.
    /// </summary>
    private static readonly string[] keywordTable272 = [StringResolver.GetString(-322652471), StringResolver.GetString(-322651218), StringResolver.GetString(-322653841), StringResolver.GetString(-322652427), StringResolver.GetString(-322652447), StringResolver.GetString(-322654065), StringResolver.GetString(-322654024), StringResolver.GetString(-322652666), StringResolver.GetString(-322652631), StringResolver.GetString(-322652598), StringResolver.GetString(-322652564), StringResolver.GetString(-322655855), StringResolver.GetString(-322655822), StringResolver.GetString(-322650977)];

    /// <summary>
    /// Six entries: -322649188, -322655787, -322655747, -322493993, -322655769, -322491518.
    /// </summary>
    private static readonly string[] keywordTable273 = [StringResolver.GetString(-322649188), StringResolver.GetString(-322655787), StringResolver.GetString(-322655747), StringResolver.GetString(-322493993), StringResolver.GetString(-322655769), StringResolver.GetString(-322491518)];

    /// <summary>
    /// Five entries: -322649188, -322491668, -322491828, -322491804, -322494146.
    /// </summary>
    private static readonly string[] keywordTable274 = [StringResolver.GetString(-322649188), StringResolver.GetString(-322491668), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322494146)];

    /// <summary>
    /// Three entries: -322655990, -322655949, -322646759.
    /// </summary>
    private static readonly string[] keywordTable275 = [StringResolver.GetString(-322655990), StringResolver.GetString(-322655949), StringResolver.GetString(-322646759)];

    /// <summary>
    /// Eight entries: -322494227, -322655990 and six more.
    /// </summary>
    private static readonly string[] keywordTable276 = [StringResolver.GetString(-322494227), StringResolver.GetString(-322655990), StringResolver.GetString(-322655914), StringResolver.GetString(-322655874), StringResolver.GetString(-322655895), StringResolver.GetString(-322656113), StringResolver.GetString(-322656082), StringResolver.GetString(-322656044)];

    /// <summary>
    /// Four entries: the reordered subset of keywordTable237 noted there.
    /// </summary>
    private static readonly string[] keywordTable277 = [StringResolver.GetString(-322648255), StringResolver.GetString(-322648387), StringResolver.GetString(-322648207), StringResolver.GetString(-322491804)];

    /// <summary>
    /// Seven entries: -322491668, -322656064, -322494146, -322499919, -322500247, -322656032,
    /// -322656250.
    /// </summary>
    private static readonly string[] keywordTable278 = [StringResolver.GetString(-322491668), StringResolver.GetString(-322656064), StringResolver.GetString(-322494146), StringResolver.GetString(-322499919), StringResolver.GetString(-322500247), StringResolver.GetString(-322656032), StringResolver.GetString(-322656250)];

    /// <summary>
    /// Three entries: -322656208, -322494013, -322656171.
    /// </summary>
    private static readonly string[] keywordTable279 = [StringResolver.GetString(-322656208), StringResolver.GetString(-322494013), StringResolver.GetString(-322656171)];

    /// <summary>
    /// Six entries led by -322656143, which also appears in keywordTable282.
    /// </summary>
    private static readonly string[] keywordTable280 = [StringResolver.GetString(-322656143), StringResolver.GetString(-322491668), StringResolver.GetString(-322655336), StringResolver.GetString(-322655358), StringResolver.GetString(-322655317), StringResolver.GetString(-322528240)];

    /// <summary>
    /// Nine entries led by -322637850, -322491668, as keywordTable167 is.
    /// </summary>
    private static readonly string[] keywordTable281 = [StringResolver.GetString(-322637850), StringResolver.GetString(-322491668), StringResolver.GetString(-322655273), StringResolver.GetString(-322655336), StringResolver.GetString(-322655295), StringResolver.GetString(-322655358), StringResolver.GetString(-322655258), StringResolver.GetString(-322655472), StringResolver.GetString(-322655434)];

    /// <summary>
    /// Eleven entries led by -322494336, -322491668.
    /// </summary>
    private static readonly string[] keywordTable282 = [StringResolver.GetString(-322494336), StringResolver.GetString(-322491668), StringResolver.GetString(-322647911), StringResolver.GetString(-322655396), StringResolver.GetString(-322655369), StringResolver.GetString(-322655594), StringResolver.GetString(-322642093), StringResolver.GetString(-322655567), StringResolver.GetString(-322637850), StringResolver.GetString(-322656143), StringResolver.GetString(-322655530)];

    /// <summary>
    /// Eight entries: -322491668, -322655511, -322494146, -322499919 and four more.
    /// </summary>
    private static readonly string[] keywordTable283 = [StringResolver.GetString(-322491668), StringResolver.GetString(-322655511), StringResolver.GetString(-322494146), StringResolver.GetString(-322499919), StringResolver.GetString(-322646632), StringResolver.GetString(-322500448), StringResolver.GetString(-322491677), StringResolver.GetString(-322655720)];

    /// <summary>
    /// Two entries, -322500005 then -322527719, the reverse of the pair that opens keywordTable103,
    /// 120 and 288.
    /// </summary>
    private static readonly string[] keywordTable284 = [StringResolver.GetString(-322500005), StringResolver.GetString(-322527719)];

    /// <summary>
    /// 14 entries: the first ten of keywordTable064's run, then -322494013, -322496594, -322494999,
    /// -322655739.
    /// </summary>
    private static readonly string[] keywordTable285 = [StringResolver.GetString(-322491668), StringResolver.GetString(-322494227), StringResolver.GetString(-322494146), StringResolver.GetString(-322496399), StringResolver.GetString(-322495517), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322495734), StringResolver.GetString(-322494013), StringResolver.GetString(-322496594), StringResolver.GetString(-322494999), StringResolver.GetString(-322655739)];

    /// <summary>
    /// Eight entries: -322494227 and seven more.
    /// </summary>
    private static readonly string[] keywordTable286 = [StringResolver.GetString(-322494227), StringResolver.GetString(-322655708), StringResolver.GetString(-322655672), StringResolver.GetString(-322655629), StringResolver.GetString(-322654826), StringResolver.GetString(-322654845), StringResolver.GetString(-322654807), StringResolver.GetString(-322654759)];

    /// <summary>
    /// 20 entries: -322494227, -322494435, -322654782, -322521988, -322491668, then fifteen more,
    /// six of which also occur in keywordTable052's block.
    /// </summary>
    private static readonly string[] keywordTable287 = [StringResolver.GetString(-322494227), StringResolver.GetString(-322494435), StringResolver.GetString(-322654782), StringResolver.GetString(-322521988), StringResolver.GetString(-322491668), StringResolver.GetString(-322654732), StringResolver.GetString(-322654748), StringResolver.GetString(-322654959), StringResolver.GetString(-322654920), StringResolver.GetString(-322654886), StringResolver.GetString(-322654852), StringResolver.GetString(-322654876), StringResolver.GetString(-322655104), StringResolver.GetString(-322493460), StringResolver.GetString(-322493671), StringResolver.GetString(-322493692), StringResolver.GetString(-322526083), StringResolver.GetString(-322493643), StringResolver.GetString(-322493655), StringResolver.GetString(-322655054)];

    /// <summary>
    /// Ten entries opening with -322527719, -322500005, -322500024, -322499309, as keywordTable120
    /// and 302 do.
    /// </summary>
    private static readonly string[] keywordTable288 = [StringResolver.GetString(-322527719), StringResolver.GetString(-322500005), StringResolver.GetString(-322500024), StringResolver.GetString(-322499309), StringResolver.GetString(-322527045), StringResolver.GetString(-322655071), StringResolver.GetString(-322655024), StringResolver.GetString(-322654981), StringResolver.GetString(-322525431), StringResolver.GetString(-322655007)];

    /// <summary>
    /// 26 entries: keywordTable064's run and fourteen more.
    /// </summary>
    private static readonly string[] keywordTable289 = [StringResolver.GetString(-322491668), StringResolver.GetString(-322494227), StringResolver.GetString(-322494146), StringResolver.GetString(-322496399), StringResolver.GetString(-322495517), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322495734), StringResolver.GetString(-322495690), StringResolver.GetString(-322495707), StringResolver.GetString(-322655215), StringResolver.GetString(-322523523), StringResolver.GetString(-322655169), StringResolver.GetString(-322655189), StringResolver.GetString(-322655145), StringResolver.GetString(-322655164), StringResolver.GetString(-322655116), StringResolver.GetString(-322493460), StringResolver.GetString(-322493671), StringResolver.GetString(-322526083), StringResolver.GetString(-322493643), StringResolver.GetString(-322465021), StringResolver.GetString(-322655131), StringResolver.GetString(-322654320)];

    /// <summary>
    /// Five entries: keywordTable071 without -322495177.
    /// </summary>
    private static readonly string[] keywordTable290 = [StringResolver.GetString(-322494227), StringResolver.GetString(-322495279), StringResolver.GetString(-322495364), StringResolver.GetString(-322495383), StringResolver.GetString(-322495140)];

    /// <summary>
    /// 13 entries led by -322654278. keywordTable301 is the same thirteen followed by six more.
    /// </summary>
    private static readonly string[] keywordTable291 = [StringResolver.GetString(-322654278), StringResolver.GetString(-322491668), StringResolver.GetString(-322499208), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322494146), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322654291), StringResolver.GetString(-322654246), StringResolver.GetString(-322499223), StringResolver.GetString(-322654268), StringResolver.GetString(-322499582)];

    /// <summary>
    /// Ten entries, the variant of keywordTable104 described there.
    /// </summary>
    private static readonly string[] keywordTable292 = [StringResolver.GetString(-322654222), StringResolver.GetString(-322499105), StringResolver.GetString(-322499127), StringResolver.GetString(-322527719), StringResolver.GetString(-322500005), StringResolver.GetString(-322500024), StringResolver.GetString(-322499309), StringResolver.GetString(-322499326), StringResolver.GetString(-322499287), StringResolver.GetString(-322499246)];

    /// <summary>
    /// Six entries: -322491668, -322654222, -322491828, -322654444, -322499223, -322654464.
    /// </summary>
    private static readonly string[] keywordTable293 = [StringResolver.GetString(-322491668), StringResolver.GetString(-322654222), StringResolver.GetString(-322491828), StringResolver.GetString(-322654444), StringResolver.GetString(-322499223), StringResolver.GetString(-322654464)];

    /// <summary>
    /// Eleven entries, the reordering of keywordTable197 noted there.
    /// </summary>
    private static readonly string[] keywordTable294 = [StringResolver.GetString(-322491668), StringResolver.GetString(-322494227), StringResolver.GetString(-322647514), StringResolver.GetString(-322647467), StringResolver.GetString(-322647427), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322647443), StringResolver.GetString(-322646632), StringResolver.GetString(-322646654), StringResolver.GetString(-322494146)];

    /// <summary>
    /// Five entries: keywordTable198 without -322646608.
    /// </summary>
    private static readonly string[] keywordTable295 = [StringResolver.GetString(-322494227), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322646565), StringResolver.GetString(-322646590)];

    /// <summary>
    /// An exact copy of keywordTable109.
    /// </summary>
    private static readonly string[] keywordTable296 = [StringResolver.GetString(-322499557), StringResolver.GetString(-322491336), StringResolver.GetString(-322491668), StringResolver.GetString(-322526034), StringResolver.GetString(-322526367)];

    /// <summary>
    /// Seven entries: keywordTable109's five plus -322499582, -322499534.
    /// </summary>
    private static readonly string[] keywordTable297 = [StringResolver.GetString(-322499557), StringResolver.GetString(-322491336), StringResolver.GetString(-322491668), StringResolver.GetString(-322526034), StringResolver.GetString(-322526367), StringResolver.GetString(-322499582), StringResolver.GetString(-322499534)];

    /// <summary>
    /// An exact copy of keywordTable111.
    /// </summary>
    private static readonly string[] keywordTable298 = [StringResolver.GetString(-322499557), StringResolver.GetString(-322494227), StringResolver.GetString(-322491668), StringResolver.GetString(-322506442)];

    /// <summary>
    /// Eleven entries: -322499557, -322491668 and nine more.
    /// </summary>
    private static readonly string[] keywordTable299 = [StringResolver.GetString(-322499557), StringResolver.GetString(-322491668), StringResolver.GetString(-322654415), StringResolver.GetString(-322654380), StringResolver.GetString(-322654348), StringResolver.GetString(-322654565), StringResolver.GetString(-322654584), StringResolver.GetString(-322654539), StringResolver.GetString(-322654503), StringResolver.GetString(-322654474), StringResolver.GetString(-322654496)];

    /// <summary>
    /// Five entries: the first five of keywordTable112.
    /// </summary>
    private static readonly string[] keywordTable300 = [StringResolver.GetString(-322499557), StringResolver.GetString(-322500073), StringResolver.GetString(-322491668), StringResolver.GetString(-322526034), StringResolver.GetString(-322526367)];

    /// <summary>
    /// 19 entries: keywordTable291's thirteen followed by -322654708, -322654664, -322654687,
    /// -322654639, -322654601, -322654621.
    /// </summary>
    private static readonly string[] keywordTable301 = [StringResolver.GetString(-322654278), StringResolver.GetString(-322491668), StringResolver.GetString(-322499208), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322494146), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322654291), StringResolver.GetString(-322654246), StringResolver.GetString(-322499223), StringResolver.GetString(-322654268), StringResolver.GetString(-322499582), StringResolver.GetString(-322654708), StringResolver.GetString(-322654664), StringResolver.GetString(-322654687), StringResolver.GetString(-322654639), StringResolver.GetString(-322654601), StringResolver.GetString(-322654621)];

    /// <summary>
    /// An exact copy of keywordTable120.
    /// </summary>
    private static readonly string[] keywordTable302 = [StringResolver.GetString(-322527719), StringResolver.GetString(-322500005), StringResolver.GetString(-322500024), StringResolver.GetString(-322499309), StringResolver.GetString(-322501167), StringResolver.GetString(-322501132), StringResolver.GetString(-322527940), StringResolver.GetString(-322501349), StringResolver.GetString(-322491771), StringResolver.GetString(-322498052)];

    /// <summary>
    /// 13 entries. keywordTable323 is the same thirteen followed by -322660016, -322659976,
    /// -322660196.
    /// </summary>
    private static readonly string[] keywordTable303 = [StringResolver.GetString(-322491668), StringResolver.GetString(-322494146), StringResolver.GetString(-322494835), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322492651), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322657905), StringResolver.GetString(-322501502), StringResolver.GetString(-322499881), StringResolver.GetString(-322501333), StringResolver.GetString(-322501295)];

    /// <summary>
    /// An exact copy of keywordTable125.
    /// </summary>
    private static readonly string[] keywordTable304 = [StringResolver.GetString(-322635512), StringResolver.GetString(-322635472)];

    /// <summary>
    /// 26 entries led by -322648255, -322491668.
    /// </summary>
    private static readonly string[] keywordTable305 = [StringResolver.GetString(-322648255), StringResolver.GetString(-322491668), StringResolver.GetString(-322657869), StringResolver.GetString(-322657883), StringResolver.GetString(-322657836), StringResolver.GetString(-322638015), StringResolver.GetString(-322657854), StringResolver.GetString(-322657812), StringResolver.GetString(-322658018), StringResolver.GetString(-322658040), StringResolver.GetString(-322657996), StringResolver.GetString(-322658012), StringResolver.GetString(-322657978), StringResolver.GetString(-322657937), StringResolver.GetString(-322658160), StringResolver.GetString(-322658126), StringResolver.GetString(-322493655), StringResolver.GetString(-322658090), StringResolver.GetString(-322499736), StringResolver.GetString(-322658053), StringResolver.GetString(-322658074), StringResolver.GetString(-322634397), StringResolver.GetString(-322658286), StringResolver.GetString(-322658247), StringResolver.GetString(-322491804), StringResolver.GetString(-322658236)];

    /// <summary>
    /// Five entries: -322494227, -322524600, -322496223, -322495014, -322495140.
    /// </summary>
    private static readonly string[] keywordTable306 = [StringResolver.GetString(-322494227), StringResolver.GetString(-322524600), StringResolver.GetString(-322496223), StringResolver.GetString(-322495014), StringResolver.GetString(-322495140)];

    /// <summary>
    /// Eight entries: keywordTable198's six, then -322658192, -322658205.
    /// </summary>
    private static readonly string[] keywordTable307 = [StringResolver.GetString(-322494227), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322646608), StringResolver.GetString(-322646565), StringResolver.GetString(-322646590), StringResolver.GetString(-322658192), StringResolver.GetString(-322658205)];

    /// <summary>
    /// Eleven entries. The first five are shared with keywordTable197 and 294; then come
    /// -322527940, -322493330, the recurring pair -322491828, -322491804, -322495734 and
    /// -322492651.
    /// </summary>
    private static readonly string[] keywordTable308 = [StringResolver.GetString(-322491668), StringResolver.GetString(-322494227), StringResolver.GetString(-322647514), StringResolver.GetString(-322647467), StringResolver.GetString(-322647427), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322495734), StringResolver.GetString(-322492651)];

    /// <summary>
    /// 17 entries: keywordTable194's ten-argument run and seven more, the last five shared with
    /// keywordTable119.
    /// </summary>
    private static readonly string[] keywordTable309 = [StringResolver.GetString(-322491668), StringResolver.GetString(-322501900), StringResolver.GetString(-322494146), StringResolver.GetString(-322501918), StringResolver.GetString(-322502123), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322491771), StringResolver.GetString(-322498052), StringResolver.GetString(-322502143), StringResolver.GetString(-322657387), StringResolver.GetString(-322657359), StringResolver.GetString(-322502019), StringResolver.GetString(-322502041), StringResolver.GetString(-322497230), StringResolver.GetString(-322501238), StringResolver.GetString(-322501199)];

    /// <summary>
    /// Four entries: -322500247, -322648322, -322657325, -322657290.
    /// </summary>
    private static readonly string[] keywordTable310 = [StringResolver.GetString(-322500247), StringResolver.GetString(-322648322), StringResolver.GetString(-322657325), StringResolver.GetString(-322657290)];

    /// <summary>
    /// Three entries: -322491668, -322500247, -322494146.
    /// </summary>
    private static readonly string[] keywordTable311 = [StringResolver.GetString(-322491668), StringResolver.GetString(-322500247), StringResolver.GetString(-322494146)];

    /// <summary>
    /// Two entries, -322500429 and -322500247.
    /// </summary>
    private static readonly string[] keywordTable312 = [StringResolver.GetString(-322500429), StringResolver.GetString(-322500247)];

    /// <summary>
    /// Six entries: -322491668, -322648322, -322494146, -322657506, -322657521, -322493912.
    /// </summary>
    private static readonly string[] keywordTable313 = [StringResolver.GetString(-322491668), StringResolver.GetString(-322648322), StringResolver.GetString(-322494146), StringResolver.GetString(-322657506), StringResolver.GetString(-322657521), StringResolver.GetString(-322493912)];

    /// <summary>
    /// 20 entries: keywordTable064's run and eight more.
    /// </summary>
    private static readonly string[] keywordTable314 = [StringResolver.GetString(-322491668), StringResolver.GetString(-322494227), StringResolver.GetString(-322494146), StringResolver.GetString(-322496399), StringResolver.GetString(-322495517), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322495734), StringResolver.GetString(-322495690), StringResolver.GetString(-322495707), StringResolver.GetString(-322657479), StringResolver.GetString(-322657497), StringResolver.GetString(-322495140), StringResolver.GetString(-322657462), StringResolver.GetString(-322657426), StringResolver.GetString(-322657641), StringResolver.GetString(-322657604), StringResolver.GetString(-322657629)];

    /// <summary>
    /// Two entries, -322500429 and -322657544. keywordTable316 contains both.
    /// </summary>
    private static readonly string[] keywordTable315 = [StringResolver.GetString(-322500429), StringResolver.GetString(-322657544)];

    /// <summary>
    /// Four entries: -322491668, -322500429, -322494146, -322657544.
    /// </summary>
    private static readonly string[] keywordTable316 = [StringResolver.GetString(-322491668), StringResolver.GetString(-322500429), StringResolver.GetString(-322494146), StringResolver.GetString(-322657544)];

    /// <summary>
    /// 21 entries: keywordTable194's ten-argument run and eleven more.
    /// </summary>
    private static readonly string[] keywordTable317 = [StringResolver.GetString(-322491668), StringResolver.GetString(-322501900), StringResolver.GetString(-322494146), StringResolver.GetString(-322501918), StringResolver.GetString(-322502123), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322491771), StringResolver.GetString(-322498052), StringResolver.GetString(-322502143), StringResolver.GetString(-322657565), StringResolver.GetString(-322657787), StringResolver.GetString(-322657756), StringResolver.GetString(-322657713), StringResolver.GetString(-322657673), StringResolver.GetString(-322656869), StringResolver.GetString(-322656840), StringResolver.GetString(-322656806), StringResolver.GetString(-322497820), StringResolver.GetString(-322656829), StringResolver.GetString(-322656784)];

    /// <summary>
    /// 25 entries: keywordTable229's 22 followed by -322656993, -322657020, -322656986.
    /// </summary>
    private static readonly string[] keywordTable318 = [StringResolver.GetString(-322494227), StringResolver.GetString(-322491668), StringResolver.GetString(-322494435), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322492514), StringResolver.GetString(-322492530), StringResolver.GetString(-322492486), StringResolver.GetString(-322492505), StringResolver.GetString(-322492464), StringResolver.GetString(-322492425), StringResolver.GetString(-322492443), StringResolver.GetString(-322492651), StringResolver.GetString(-322492669), StringResolver.GetString(-322492627), StringResolver.GetString(-322492585), StringResolver.GetString(-322492546), StringResolver.GetString(-322492561), StringResolver.GetString(-322649263), StringResolver.GetString(-322649223), StringResolver.GetString(-322649447), StringResolver.GetString(-322649468), StringResolver.GetString(-322656993), StringResolver.GetString(-322657020), StringResolver.GetString(-322656986)];

    /// <summary>
    /// 16 entries: -322494227, -322494435, then -322656986 (which also ends keywordTable318), then
    /// thirteen more.
    /// </summary>
    private static readonly string[] keywordTable319 = [StringResolver.GetString(-322494227), StringResolver.GetString(-322494435), StringResolver.GetString(-322656986), StringResolver.GetString(-322656948), StringResolver.GetString(-322656908), StringResolver.GetString(-322657124), StringResolver.GetString(-322657148), StringResolver.GetString(-322657108), StringResolver.GetString(-322657061), StringResolver.GetString(-322657085), StringResolver.GetString(-322657042), StringResolver.GetString(-322657258), StringResolver.GetString(-322657275), StringResolver.GetString(-322657235), StringResolver.GetString(-322657192), StringResolver.GetString(-322657216)];

    /// <summary>
    /// Six entries led by -322657173.
    /// </summary>
    private static readonly string[] keywordTable320 = [StringResolver.GetString(-322657173), StringResolver.GetString(-322656370), StringResolver.GetString(-322656325), StringResolver.GetString(-322656299), StringResolver.GetString(-322656257), StringResolver.GetString(-322656279)];

    /// <summary>
    /// Nine entries: -322527719, -322500005, -322494227, -322493444 and five more.
    /// </summary>
    private static readonly string[] keywordTable321 = [StringResolver.GetString(-322527719), StringResolver.GetString(-322500005), StringResolver.GetString(-322494227), StringResolver.GetString(-322493444), StringResolver.GetString(-322656502), StringResolver.GetString(-322656464), StringResolver.GetString(-322656426), StringResolver.GetString(-322656444), StringResolver.GetString(-322656395)];

    /// <summary>
    /// 34 entries starting with -322656415. Some arguments are passed more than once, and each call
    /// adds its own element to the array.
    /// </summary>
    private static readonly string[] keywordTable322 = [StringResolver.GetString(-322656415), StringResolver.GetString(-322656630), StringResolver.GetString(-322656591), StringResolver.GetString(-322656551), StringResolver.GetString(-322656518), StringResolver.GetString(-322656742), StringResolver.GetString(-322656763), StringResolver.GetString(-322656727), StringResolver.GetString(-322656694), StringResolver.GetString(-322656659), StringResolver.GetString(-322659954), StringResolver.GetString(-322659917), StringResolver.GetString(-322656464), StringResolver.GetString(-322659873), StringResolver.GetString(-322659899), StringResolver.GetString(-322659856), StringResolver.GetString(-322508067), StringResolver.GetString(-322508079), StringResolver.GetString(-322659867), StringResolver.GetString(-322659867), StringResolver.GetString(-322660076), StringResolver.GetString(-322660089), StringResolver.GetString(-322660076), StringResolver.GetString(-322660089), StringResolver.GetString(-322660089), StringResolver.GetString(-322660076), StringResolver.GetString(-322660076), StringResolver.GetString(-322660076), StringResolver.GetString(-322660035), StringResolver.GetString(-322660052), StringResolver.GetString(-322508263), StringResolver.GetString(-322507368), StringResolver.GetString(-322534370), StringResolver.GetString(-322660064)];

    /// <summary>
    /// 16 entries: keywordTable303's thirteen plus three more.
    /// </summary>
    private static readonly string[] keywordTable323 = [StringResolver.GetString(-322491668), StringResolver.GetString(-322494146), StringResolver.GetString(-322494835), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322492651), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322657905), StringResolver.GetString(-322501502), StringResolver.GetString(-322499881), StringResolver.GetString(-322501333), StringResolver.GetString(-322501295), StringResolver.GetString(-322660016), StringResolver.GetString(-322659976), StringResolver.GetString(-322660196)];

    /// <summary>
    /// Twelve entries: keywordTable067's ten plus -322660216, -322660172.
    /// </summary>
    private static readonly string[] keywordTable324 = [StringResolver.GetString(-322494227), StringResolver.GetString(-322524600), StringResolver.GetString(-322496223), StringResolver.GetString(-322495014), StringResolver.GetString(-322494977), StringResolver.GetString(-322494999), StringResolver.GetString(-322495221), StringResolver.GetString(-322495177), StringResolver.GetString(-322495140), StringResolver.GetString(-322495106), StringResolver.GetString(-322660216), StringResolver.GetString(-322660172)];

    /// <summary>
    /// 14 entries: -322494227, -322491668, -322660190, -322649447 and ten more.
    /// </summary>
    private static readonly string[] keywordTable325 = [StringResolver.GetString(-322494227), StringResolver.GetString(-322491668), StringResolver.GetString(-322660190), StringResolver.GetString(-322649447), StringResolver.GetString(-322660139), StringResolver.GetString(-322660160), StringResolver.GetString(-322492546), StringResolver.GetString(-322492561), StringResolver.GetString(-322660113), StringResolver.GetString(-322660326), StringResolver.GetString(-322660345), StringResolver.GetString(-322660310), StringResolver.GetString(-322660276), StringResolver.GetString(-322660245)];

    /// <summary>
    /// Four entries: -322494227, -322660190, -322659429, -322493444.
    /// </summary>
    private static readonly string[] keywordTable326 = [StringResolver.GetString(-322494227), StringResolver.GetString(-322660190), StringResolver.GetString(-322659429), StringResolver.GetString(-322493444)];

    /// <summary>
    /// 13 entries, with the same opening and closing arguments noted at keywordTable074.
    /// </summary>
    private static readonly string[] keywordTable327 = [StringResolver.GetString(-322491668), StringResolver.GetString(-322494146), StringResolver.GetString(-322659451), StringResolver.GetString(-322490913), StringResolver.GetString(-322490957), StringResolver.GetString(-322494624), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322648574), StringResolver.GetString(-322659412), StringResolver.GetString(-322494769), StringResolver.GetString(-322494725), StringResolver.GetString(-322494951)];

    /// <summary>
    /// 13 entries: keywordTable064's run and -322659367.
    /// </summary>
    private static readonly string[] keywordTable328 = [StringResolver.GetString(-322491668), StringResolver.GetString(-322494227), StringResolver.GetString(-322494146), StringResolver.GetString(-322496399), StringResolver.GetString(-322495517), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322495734), StringResolver.GetString(-322495690), StringResolver.GetString(-322495707), StringResolver.GetString(-322659367)];

    /// <summary>
    /// Ten entries. keywordTable341 is the same list without -322644191.
    /// </summary>
    private static readonly string[] keywordTable329 = [StringResolver.GetString(-322659392), StringResolver.GetString(-322659339), StringResolver.GetString(-322498608), StringResolver.GetString(-322659353), StringResolver.GetString(-322498570), StringResolver.GetString(-322494107), StringResolver.GetString(-322659559), StringResolver.GetString(-322644191), StringResolver.GetString(-322491668), StringResolver.GetString(-322659572)];

    /// <summary>
    /// 21 entries opening with -322637913, -322637896, -322637882 and ending with -322528281.
    /// </summary>
    private static readonly string[] keywordTable330 = [StringResolver.GetString(-322637913), StringResolver.GetString(-322637896), StringResolver.GetString(-322637882), StringResolver.GetString(-322659521), StringResolver.GetString(-322644191), StringResolver.GetString(-322659533), StringResolver.GetString(-322492714), StringResolver.GetString(-322637866), StringResolver.GetString(-322638748), StringResolver.GetString(-322659550), StringResolver.GetString(-322659502), StringResolver.GetString(-322659516), StringResolver.GetString(-322659463), StringResolver.GetString(-322494107), StringResolver.GetString(-322659482), StringResolver.GetString(-322659687), StringResolver.GetString(-322659705), StringResolver.GetString(-322659659), StringResolver.GetString(-322659675), StringResolver.GetString(-322659630), StringResolver.GetString(-322528281)];

    /// <summary>
    /// Eight entries: -322527940, -322531264, -322659643, -322494107, -322491668, -322494089,
    /// -322659592, -322524600.
    /// </summary>
    private static readonly string[] keywordTable331 = [StringResolver.GetString(-322527940), StringResolver.GetString(-322531264), StringResolver.GetString(-322659643), StringResolver.GetString(-322494107), StringResolver.GetString(-322491668), StringResolver.GetString(-322494089), StringResolver.GetString(-322659592), StringResolver.GetString(-322524600)];

    /// <summary>
    /// 30 entries opening with -322491668, -322531264, -322492766, like keywordTable059 and 351.
    /// keywordTable366 shares many of its later arguments in a similar order.
    /// </summary>
    private static readonly string[] keywordTable332 = [StringResolver.GetString(-322491668), StringResolver.GetString(-322531264), StringResolver.GetString(-322492766), StringResolver.GetString(-322659613), StringResolver.GetString(-322659822), StringResolver.GetString(-322530533), StringResolver.GetString(-322659838), StringResolver.GetString(-322659786), StringResolver.GetString(-322659797), StringResolver.GetString(-322659745), StringResolver.GetString(-322659759), StringResolver.GetString(-322659774), StringResolver.GetString(-322659723), StringResolver.GetString(-322659737), StringResolver.GetString(-322658922), StringResolver.GetString(-322644153), StringResolver.GetString(-322658933), StringResolver.GetString(-322658886), StringResolver.GetString(-322525701), StringResolver.GetString(-322658900), StringResolver.GetString(-322494107), StringResolver.GetString(-322527940), StringResolver.GetString(-322658854), StringResolver.GetString(-322658867), StringResolver.GetString(-322658820), StringResolver.GetString(-322493643), StringResolver.GetString(-322658829), StringResolver.GetString(-322658848), StringResolver.GetString(-322659055), StringResolver.GetString(-322659010)];

    /// <summary>
    /// Ten entries: -322531264, -322644153 and eight more, ending with -322644104, -322658987,
    /// -322485784.
    /// </summary>
    private static readonly string[] keywordTable333 = [StringResolver.GetString(-322531264), StringResolver.GetString(-322644153), StringResolver.GetString(-322659797), StringResolver.GetString(-322494107), StringResolver.GetString(-322659026), StringResolver.GetString(-322659038), StringResolver.GetString(-322527057), StringResolver.GetString(-322644104), StringResolver.GetString(-322658987), StringResolver.GetString(-322485784)];

    /// <summary>
    /// Four entries: -322506442, -322659006, -322524821, -322494107. keywordTable336 is an exact
    /// copy.
    /// </summary>
    private static readonly string[] keywordTable334 = [StringResolver.GetString(-322506442), StringResolver.GetString(-322659006), StringResolver.GetString(-322524821), StringResolver.GetString(-322494107)];

    /// <summary>
    /// Seven entries led by -322658953, which also opens keywordTable342 and 357.
    /// </summary>
    private static readonly string[] keywordTable335 = [StringResolver.GetString(-322658953), StringResolver.GetString(-322531264), StringResolver.GetString(-322659797), StringResolver.GetString(-322658967), StringResolver.GetString(-322494107), StringResolver.GetString(-322659174), StringResolver.GetString(-322659188)];

    /// <summary>
    /// An exact copy of keywordTable334.
    /// </summary>
    private static readonly string[] keywordTable336 = [StringResolver.GetString(-322506442), StringResolver.GetString(-322659006), StringResolver.GetString(-322524821), StringResolver.GetString(-322494107)];

    /// <summary>
    /// Twelve entries: -322491668, -322644191, -322494835, -322526341, -322494107 and seven more.
    /// </summary>
    private static readonly string[] keywordTable337 = [StringResolver.GetString(-322491668), StringResolver.GetString(-322644191), StringResolver.GetString(-322494835), StringResolver.GetString(-322526341), StringResolver.GetString(-322494107), StringResolver.GetString(-322659200), StringResolver.GetString(-322492915), StringResolver.GetString(-322659774), StringResolver.GetString(-322496042), StringResolver.GetString(-322659150), StringResolver.GetString(-322659572), StringResolver.GetString(-322528240)];

    /// <summary>
    /// Eleven entries led by -322531264.
    /// </summary>
    private static readonly string[] keywordTable338 = [StringResolver.GetString(-322531264), StringResolver.GetString(-322659166), StringResolver.GetString(-322644153), StringResolver.GetString(-322659114), StringResolver.GetString(-322494107), StringResolver.GetString(-322659130), StringResolver.GetString(-322659080), StringResolver.GetString(-322659094), StringResolver.GetString(-322659302), StringResolver.GetString(-322659313), StringResolver.GetString(-322659265)];

    /// <summary>
    /// Seven entries: -322491668, -322498608, -322530660, -322531285, -322494107, -322659279,
    /// -322659295.
    /// </summary>
    private static readonly string[] keywordTable339 = [StringResolver.GetString(-322491668), StringResolver.GetString(-322498608), StringResolver.GetString(-322530660), StringResolver.GetString(-322531285), StringResolver.GetString(-322494107), StringResolver.GetString(-322659279), StringResolver.GetString(-322659295)];

    /// <summary>
    /// Four entries: -322659339, -322659245, -322494107, -322659263.
    /// </summary>
    private static readonly string[] keywordTable340 = [StringResolver.GetString(-322659339), StringResolver.GetString(-322659245), StringResolver.GetString(-322494107), StringResolver.GetString(-322659263)];

    /// <summary>
    /// Nine entries: keywordTable329 without -322644191.
    /// </summary>
    private static readonly string[] keywordTable341 = [StringResolver.GetString(-322659392), StringResolver.GetString(-322659339), StringResolver.GetString(-322498608), StringResolver.GetString(-322659353), StringResolver.GetString(-322498570), StringResolver.GetString(-322494107), StringResolver.GetString(-322659559), StringResolver.GetString(-322491668), StringResolver.GetString(-322659572)];

    /// <summary>
    /// Six entries. keywordTable357 opens with its first three.
    /// </summary>
    private static readonly string[] keywordTable342 = [StringResolver.GetString(-322658953), StringResolver.GetString(-322659215), StringResolver.GetString(-322659230), StringResolver.GetString(-322658409), StringResolver.GetString(-322658422), StringResolver.GetString(-322658431)];

    /// <summary>
    /// Four entries: -322492866, -322491668, -322494107, -322521988.
    /// </summary>
    private static readonly string[] keywordTable343 = [StringResolver.GetString(-322492866), StringResolver.GetString(-322491668), StringResolver.GetString(-322494107), StringResolver.GetString(-322521988)];

    /// <summary>
    /// 29 entries opening with -322531264, -322494107, -322531297 and ending with -322529099.
    /// </summary>
    private static readonly string[] keywordTable344 = [StringResolver.GetString(-322531264), StringResolver.GetString(-322494107), StringResolver.GetString(-322531297), StringResolver.GetString(-322658379), StringResolver.GetString(-322658391), StringResolver.GetString(-322658340), StringResolver.GetString(-322658351), StringResolver.GetString(-322659339), StringResolver.GetString(-322658366), StringResolver.GetString(-322659774), StringResolver.GetString(-322658313), StringResolver.GetString(-322658326), StringResolver.GetString(-322658529), StringResolver.GetString(-322658545), StringResolver.GetString(-322658497), StringResolver.GetString(-322658513), StringResolver.GetString(-322658527), StringResolver.GetString(-322658477), StringResolver.GetString(-322658436), StringResolver.GetString(-322658454), StringResolver.GetString(-322658662), StringResolver.GetString(-322658675), StringResolver.GetString(-322658687), StringResolver.GetString(-322658639), StringResolver.GetString(-322530332), StringResolver.GetString(-322491668), StringResolver.GetString(-322658656), StringResolver.GetString(-322658605), StringResolver.GetString(-322529099)];

    /// <summary>
    /// Four entries: -322531264, -322658379, -322659797, -322658431.
    /// </summary>
    private static readonly string[] keywordTable345 = [StringResolver.GetString(-322531264), StringResolver.GetString(-322658379), StringResolver.GetString(-322659797), StringResolver.GetString(-322658431)];

    /// <summary>
    /// Eleven entries opening with -322659516, -322659463, which also sit side by side in
    /// keywordTable330.
    /// </summary>
    private static readonly string[] keywordTable346 = [StringResolver.GetString(-322659516), StringResolver.GetString(-322659463), StringResolver.GetString(-322658620), StringResolver.GetString(-322658572), StringResolver.GetString(-322491668), StringResolver.GetString(-322521302), StringResolver.GetString(-322526574), StringResolver.GetString(-322658586), StringResolver.GetString(-322520627), StringResolver.GetString(-322649091), StringResolver.GetString(-322658796)];

    /// <summary>
    /// 18 entries led by -322658812.
    /// </summary>
    private static readonly string[] keywordTable347 = [StringResolver.GetString(-322658812), StringResolver.GetString(-322658761), StringResolver.GetString(-322658775), StringResolver.GetString(-322658730), StringResolver.GetString(-322658743), StringResolver.GetString(-322658695), StringResolver.GetString(-322658711), StringResolver.GetString(-322661992), StringResolver.GetString(-322662005), StringResolver.GetString(-322661958), StringResolver.GetString(-322661973), StringResolver.GetString(-322661928), StringResolver.GetString(-322661948), StringResolver.GetString(-322661901), StringResolver.GetString(-322661918), StringResolver.GetString(-322662123), StringResolver.GetString(-322662143), StringResolver.GetString(-322662103)];

    /// <summary>
    /// 28 entries opening with -322494835, -322494107. Its -322662066, -322662017 also appear
    /// consecutively in keywordTable367.
    /// </summary>
    private static readonly string[] keywordTable348 = [StringResolver.GetString(-322494835), StringResolver.GetString(-322494107), StringResolver.GetString(-322662066), StringResolver.GetString(-322662017), StringResolver.GetString(-322662036), StringResolver.GetString(-322662242), StringResolver.GetString(-322662253), StringResolver.GetString(-322662265), StringResolver.GetString(-322662220), StringResolver.GetString(-322662236), StringResolver.GetString(-322491668), StringResolver.GetString(-322662190), StringResolver.GetString(-322526155), StringResolver.GetString(-322527057), StringResolver.GetString(-322662201), StringResolver.GetString(-322662153), StringResolver.GetString(-322662169), StringResolver.GetString(-322662378), StringResolver.GetString(-322662394), StringResolver.GetString(-322662343), StringResolver.GetString(-322662360), StringResolver.GetString(-322662316), StringResolver.GetString(-322662334), StringResolver.GetString(-322662285), StringResolver.GetString(-322661474), StringResolver.GetString(-322661490), StringResolver.GetString(-322661442), StringResolver.GetString(-322661458)];

    /// <summary>
    /// Two entries, -322661410 and -322661426.
    /// </summary>
    private static readonly string[] keywordTable349 = [StringResolver.GetString(-322661410), StringResolver.GetString(-322661426)];

    /// <summary>
    /// Five entries: -322659188, -322494140, -322661439, -322494089, -322658796.
    /// </summary>
    private static readonly string[] keywordTable350 = [StringResolver.GetString(-322659188), StringResolver.GetString(-322494140), StringResolver.GetString(-322661439), StringResolver.GetString(-322494089), StringResolver.GetString(-322658796)];

    /// <summary>
    /// 25 entries: exactly the first 25 of keywordTable059.
    /// </summary>
    private static readonly string[] keywordTable351 = [StringResolver.GetString(-322491668), StringResolver.GetString(-322531264), StringResolver.GetString(-322492766), StringResolver.GetString(-322492714), StringResolver.GetString(-322492724), StringResolver.GetString(-322494107), StringResolver.GetString(-322492733), StringResolver.GetString(-322492691), StringResolver.GetString(-322492900), StringResolver.GetString(-322492915), StringResolver.GetString(-322492866), StringResolver.GetString(-322492880), StringResolver.GetString(-322492895), StringResolver.GetString(-322527940), StringResolver.GetString(-322492856), StringResolver.GetString(-322492805), StringResolver.GetString(-322492819), StringResolver.GetString(-322496100), StringResolver.GetString(-322528240), StringResolver.GetString(-322496114), StringResolver.GetString(-322496128), StringResolver.GetString(-322496078), StringResolver.GetString(-322496092), StringResolver.GetString(-322496042), StringResolver.GetString(-322524775)];

    /// <summary>
    /// Six entries ending with -322494107, -322661584.
    /// </summary>
    private static readonly string[] keywordTable352 = [StringResolver.GetString(-322661390), StringResolver.GetString(-322661403), StringResolver.GetString(-322661613), StringResolver.GetString(-322661631), StringResolver.GetString(-322494107), StringResolver.GetString(-322661584)];

    /// <summary>
    /// Five entries: -322491572, -322491295, -322490441, -322661599, -322661554.
    /// </summary>
    private static readonly string[] keywordTable353 = [StringResolver.GetString(-322491572), StringResolver.GetString(-322491295), StringResolver.GetString(-322490441), StringResolver.GetString(-322661599), StringResolver.GetString(-322661554)];

    /// <summary>
    /// Eleven entries led by -322531264.
    /// </summary>
    private static readonly string[] keywordTable354 = [StringResolver.GetString(-322531264), StringResolver.GetString(-322661506), StringResolver.GetString(-322661520), StringResolver.GetString(-322661534), StringResolver.GetString(-322661737), StringResolver.GetString(-322661752), StringResolver.GetString(-322661699), StringResolver.GetString(-322661714), StringResolver.GetString(-322661725), StringResolver.GetString(-322661676), StringResolver.GetString(-322661687)];

    /// <summary>
    /// 33 entries opening with -322638034 and ending with -322491526, -322644684.
    /// </summary>
    private static readonly string[] keywordTable355 = [StringResolver.GetString(-322638034), StringResolver.GetString(-322661638), StringResolver.GetString(-322661647), StringResolver.GetString(-322661661), StringResolver.GetString(-322661870), StringResolver.GetString(-322661883), StringResolver.GetString(-322661840), StringResolver.GetString(-322644191), StringResolver.GetString(-322492714), StringResolver.GetString(-322647279), StringResolver.GetString(-322661793), StringResolver.GetString(-322661811), StringResolver.GetString(-322644664), StringResolver.GetString(-322661764), StringResolver.GetString(-322661779), StringResolver.GetString(-322661792), StringResolver.GetString(-322494107), StringResolver.GetString(-322494835), StringResolver.GetString(-322660976), StringResolver.GetString(-322644631), StringResolver.GetString(-322660989), StringResolver.GetString(-322660943), StringResolver.GetString(-322644758), StringResolver.GetString(-322660953), StringResolver.GetString(-322660907), StringResolver.GetString(-322660925), StringResolver.GetString(-322660879), StringResolver.GetString(-322645217), StringResolver.GetString(-322641157), StringResolver.GetString(-322660896), StringResolver.GetString(-322661103), StringResolver.GetString(-322491526), StringResolver.GetString(-322644684)];

    /// <summary>
    /// Six entries: -322531264, -322492714, -322527262, -322661120, -322527676, -322661520.
    /// </summary>
    private static readonly string[] keywordTable356 = [StringResolver.GetString(-322531264), StringResolver.GetString(-322492714), StringResolver.GetString(-322527262), StringResolver.GetString(-322661120), StringResolver.GetString(-322527676), StringResolver.GetString(-322661520)];

    /// <summary>
    /// 41 entries: keywordTable342's first three, then thirty-eight more.
    /// </summary>
    private static readonly string[] keywordTable357 = [StringResolver.GetString(-322658953), StringResolver.GetString(-322659215), StringResolver.GetString(-322659230), StringResolver.GetString(-322661074), StringResolver.GetString(-322658351), StringResolver.GetString(-322661026), StringResolver.GetString(-322661040), StringResolver.GetString(-322661054), StringResolver.GetString(-322661003), StringResolver.GetString(-322661020), StringResolver.GetString(-322661224), StringResolver.GetString(-322661236), StringResolver.GetString(-322661248), StringResolver.GetString(-322661196), StringResolver.GetString(-322661208), StringResolver.GetString(-322661156), StringResolver.GetString(-322661168), StringResolver.GetString(-322661180), StringResolver.GetString(-322661128), StringResolver.GetString(-322661139), StringResolver.GetString(-322661346), StringResolver.GetString(-322661357), StringResolver.GetString(-322661372), StringResolver.GetString(-322661319), StringResolver.GetString(-322661334), StringResolver.GetString(-322661281), StringResolver.GetString(-322661293), StringResolver.GetString(-322661305), StringResolver.GetString(-322661253), StringResolver.GetString(-322661265), StringResolver.GetString(-322661277), StringResolver.GetString(-322660457), StringResolver.GetString(-322660469), StringResolver.GetString(-322660417), StringResolver.GetString(-322660429), StringResolver.GetString(-322660444), StringResolver.GetString(-322660391), StringResolver.GetString(-322660406), StringResolver.GetString(-322660353), StringResolver.GetString(-322660368), StringResolver.GetString(-322660379)];

    /// <summary>
    /// Five entries: -322660586, -322660605, -322494107, -322494835, -322661584.
    /// </summary>
    private static readonly string[] keywordTable358 = [StringResolver.GetString(-322660586), StringResolver.GetString(-322660605), StringResolver.GetString(-322494107), StringResolver.GetString(-322494835), StringResolver.GetString(-322661584)];

    /// <summary>
    /// 30 entries led by -322660564.
    /// </summary>
    private static readonly string[] keywordTable359 = [StringResolver.GetString(-322660564), StringResolver.GetString(-322660576), StringResolver.GetString(-322660528), StringResolver.GetString(-322660542), StringResolver.GetString(-322660493), StringResolver.GetString(-322660706), StringResolver.GetString(-322638015), StringResolver.GetString(-322660721), StringResolver.GetString(-322660680), StringResolver.GetString(-322660695), StringResolver.GetString(-322660647), StringResolver.GetString(-322657812), StringResolver.GetString(-322660663), StringResolver.GetString(-322660620), StringResolver.GetString(-322660639), StringResolver.GetString(-322660852), StringResolver.GetString(-322660803), StringResolver.GetString(-322660820), StringResolver.GetString(-322660830), StringResolver.GetString(-322530234), StringResolver.GetString(-322660776), StringResolver.GetString(-322660785), StringResolver.GetString(-322660798), StringResolver.GetString(-322660745), StringResolver.GetString(-322660764), StringResolver.GetString(-322528690), StringResolver.GetString(-322664054), StringResolver.GetString(-322664013), StringResolver.GetString(-322659010), StringResolver.GetString(-322663978)];

    /// <summary>
    /// An exact copy of keywordTable063.
    /// </summary>
    private static readonly string[] keywordTable360 = [StringResolver.GetString(-322494227), StringResolver.GetString(-322491668), StringResolver.GetString(-322493444), StringResolver.GetString(-322493460), StringResolver.GetString(-322493671), StringResolver.GetString(-322493692), StringResolver.GetString(-322526083), StringResolver.GetString(-322493643), StringResolver.GetString(-322493655), StringResolver.GetString(-322493614), StringResolver.GetString(-322493632), StringResolver.GetString(-322493587), StringResolver.GetString(-322493799), StringResolver.GetString(-322493817), StringResolver.GetString(-322493771), StringResolver.GetString(-322493791), StringResolver.GetString(-322493747), StringResolver.GetString(-322493711), StringResolver.GetString(-322493930), StringResolver.GetString(-322493890), StringResolver.GetString(-322493912), StringResolver.GetString(-322493872), StringResolver.GetString(-322493832), StringResolver.GetString(-322493851), StringResolver.GetString(-322493035), StringResolver.GetString(-322496415), StringResolver.GetString(-322495611), StringResolver.GetString(-322495582), StringResolver.GetString(-322495548)];

    /// <summary>
    /// Seven entries: -322494251, -322494342, -322648314, -322491572, -322491771, -322527940,
    /// -322493330.
    /// </summary>
    private static readonly string[] keywordTable361 = [StringResolver.GetString(-322494251), StringResolver.GetString(-322494342), StringResolver.GetString(-322648314), StringResolver.GetString(-322491572), StringResolver.GetString(-322491771), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330)];

    /// <summary>
    /// Another exact copy of keywordTable064's twelve-argument run.
    /// </summary>
    private static readonly string[] keywordTable362 = [StringResolver.GetString(-322491668), StringResolver.GetString(-322494227), StringResolver.GetString(-322494146), StringResolver.GetString(-322496399), StringResolver.GetString(-322495517), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322495734), StringResolver.GetString(-322495690), StringResolver.GetString(-322495707)];

    /// <summary>
    /// Another exact copy of keywordTable066.
    /// </summary>
    private static readonly string[] keywordTable363 = [StringResolver.GetString(-322494227), StringResolver.GetString(-322491668), StringResolver.GetString(-322495829), StringResolver.GetString(-322493460), StringResolver.GetString(-322493671), StringResolver.GetString(-322493692), StringResolver.GetString(-322526083), StringResolver.GetString(-322493643), StringResolver.GetString(-322495786), StringResolver.GetString(-322495802), StringResolver.GetString(-322495758), StringResolver.GetString(-322493890), StringResolver.GetString(-322495974), StringResolver.GetString(-322493912), StringResolver.GetString(-322495994), StringResolver.GetString(-322493614), StringResolver.GetString(-322495948), StringResolver.GetString(-322495906), StringResolver.GetString(-322495931), StringResolver.GetString(-322495899), StringResolver.GetString(-322495100)];

    /// <summary>
    /// Nine entries: the first nine of keywordTable067.
    /// </summary>
    private static readonly string[] keywordTable364 = [StringResolver.GetString(-322494227), StringResolver.GetString(-322524600), StringResolver.GetString(-322496223), StringResolver.GetString(-322495014), StringResolver.GetString(-322494977), StringResolver.GetString(-322494999), StringResolver.GetString(-322495221), StringResolver.GetString(-322495177), StringResolver.GetString(-322495140)];

    /// <summary>
    /// An exact copy of keywordTable068.
    /// </summary>
    private static readonly string[] keywordTable365 = [StringResolver.GetString(-322491668), StringResolver.GetString(-322494227), StringResolver.GetString(-322494146), StringResolver.GetString(-322496399), StringResolver.GetString(-322495517), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322495734), StringResolver.GetString(-322495690), StringResolver.GetString(-322495707), StringResolver.GetString(-322493791), StringResolver.GetString(-322496181), StringResolver.GetString(-322495136), StringResolver.GetString(-322496370), StringResolver.GetString(-322495354), StringResolver.GetString(-322495314)];

    /// <summary>
    /// 20 entries opening with -322491668, -322492766, -322494107.
    /// </summary>
    private static readonly string[] keywordTable366 = [StringResolver.GetString(-322491668), StringResolver.GetString(-322492766), StringResolver.GetString(-322494107), StringResolver.GetString(-322659822), StringResolver.GetString(-322530533), StringResolver.GetString(-322659838), StringResolver.GetString(-322659786), StringResolver.GetString(-322663994), StringResolver.GetString(-322658922), StringResolver.GetString(-322492714), StringResolver.GetString(-322659774), StringResolver.GetString(-322658900), StringResolver.GetString(-322658854), StringResolver.GetString(-322528058), StringResolver.GetString(-322663943), StringResolver.GetString(-322527940), StringResolver.GetString(-322658867), StringResolver.GetString(-322658820), StringResolver.GetString(-322493643), StringResolver.GetString(-322659010)];

    /// <summary>
    /// 20 entries opening with -322492714, -322494107, -322491668, -322494835.
    /// </summary>
    private static readonly string[] keywordTable367 = [StringResolver.GetString(-322492714), StringResolver.GetString(-322494107), StringResolver.GetString(-322491668), StringResolver.GetString(-322494835), StringResolver.GetString(-322663962), StringResolver.GetString(-322662066), StringResolver.GetString(-322662017), StringResolver.GetString(-322664166), StringResolver.GetString(-322526155), StringResolver.GetString(-322664177), StringResolver.GetString(-322664187), StringResolver.GetString(-322664137), StringResolver.GetString(-322664155), StringResolver.GetString(-322662169), StringResolver.GetString(-322662378), StringResolver.GetString(-322662394), StringResolver.GetString(-322664105), StringResolver.GetString(-322664121), StringResolver.GetString(-322664073), StringResolver.GetString(-322664089)];

    /// <summary>
    /// 45 entries: keywordTable064's run, the fifteen arguments from -322496055 to -322496507 found
    /// in keywordTable059, and eighteen more.
    /// </summary>
    private static readonly string[] keywordTable368 = [StringResolver.GetString(-322491668), StringResolver.GetString(-322494227), StringResolver.GetString(-322494146), StringResolver.GetString(-322496399), StringResolver.GetString(-322495517), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322495734), StringResolver.GetString(-322495690), StringResolver.GetString(-322495707), StringResolver.GetString(-322496055), StringResolver.GetString(-322496015), StringResolver.GetString(-322496240), StringResolver.GetString(-322496199), StringResolver.GetString(-322496223), StringResolver.GetString(-322493791), StringResolver.GetString(-322496181), StringResolver.GetString(-322493711), StringResolver.GetString(-322496148), StringResolver.GetString(-322496370), StringResolver.GetString(-322496340), StringResolver.GetString(-322496300), StringResolver.GetString(-322496269), StringResolver.GetString(-322496485), StringResolver.GetString(-322496507), StringResolver.GetString(-322664297), StringResolver.GetString(-322664318), StringResolver.GetString(-322664269), StringResolver.GetString(-322664227), StringResolver.GetString(-322664253), StringResolver.GetString(-322664209), StringResolver.GetString(-322664428), StringResolver.GetString(-322634209), StringResolver.GetString(-322664385), StringResolver.GetString(-322664403), StringResolver.GetString(-322664372), StringResolver.GetString(-322664344), StringResolver.GetString(-322655104), StringResolver.GetString(-322663551), StringResolver.GetString(-322663501), StringResolver.GetString(-322663519), StringResolver.GetString(-322663480), StringResolver.GetString(-322663435)];

    /// <summary>
    /// 17 entries. keywordTable384 is its first fifteen.
    /// </summary>
    private static readonly string[] keywordTable369 = [StringResolver.GetString(-322491668), StringResolver.GetString(-322493460), StringResolver.GetString(-322493671), StringResolver.GetString(-322496399), StringResolver.GetString(-322494146), StringResolver.GetString(-322493692), StringResolver.GetString(-322526083), StringResolver.GetString(-322493643), StringResolver.GetString(-322493655), StringResolver.GetString(-322493614), StringResolver.GetString(-322495442), StringResolver.GetString(-322663657), StringResolver.GetString(-322493872), StringResolver.GetString(-322493832), StringResolver.GetString(-322663618), StringResolver.GetString(-322663638), StringResolver.GetString(-322664227)];

    /// <summary>
    /// 13 entries: keywordTable194's ten-argument run and -322498276, -322663599, -322494902.
    /// </summary>
    private static readonly string[] keywordTable370 = [StringResolver.GetString(-322491668), StringResolver.GetString(-322501900), StringResolver.GetString(-322494146), StringResolver.GetString(-322501918), StringResolver.GetString(-322502123), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322491771), StringResolver.GetString(-322498052), StringResolver.GetString(-322502143), StringResolver.GetString(-322498276), StringResolver.GetString(-322663599), StringResolver.GetString(-322494902)];

    /// <summary>
    /// Three entries: -322491668, -322663557, -322663584.
    /// </summary>
    private static readonly string[] keywordTable371 = [StringResolver.GetString(-322491668), StringResolver.GetString(-322663557), StringResolver.GetString(-322663584)];

    /// <summary>
    /// Three entries: -322663797, -322491668, -322527940.
    /// </summary>
    private static readonly string[] keywordTable372 = [StringResolver.GetString(-322663797), StringResolver.GetString(-322491668), StringResolver.GetString(-322527940)];

    /// <summary>
    /// Seven entries led by -322663751.
    /// </summary>
    private static readonly string[] keywordTable373 = [StringResolver.GetString(-322663751), StringResolver.GetString(-322491668), StringResolver.GetString(-322522433), StringResolver.GetString(-322498617), StringResolver.GetString(-322663773), StringResolver.GetString(-322663729), StringResolver.GetString(-322663685)];

    /// <summary>
    /// Two entries, -322663710 and -322663751. keywordTable377 starts with them.
    /// </summary>
    private static readonly string[] keywordTable374 = [StringResolver.GetString(-322663710), StringResolver.GetString(-322663751)];

    /// <summary>
    /// Three entries: -322663710, -322663797, -322491668.
    /// </summary>
    private static readonly string[] keywordTable375 = [StringResolver.GetString(-322663710), StringResolver.GetString(-322663797), StringResolver.GetString(-322491668)];

    /// <summary>
    /// 18 entries opening with -322531264, -322494107, -322521988.
    /// </summary>
    private static readonly string[] keywordTable376 = [StringResolver.GetString(-322531264), StringResolver.GetString(-322494107), StringResolver.GetString(-322521988), StringResolver.GetString(-322498617), StringResolver.GetString(-322663921), StringResolver.GetString(-322654687), StringResolver.GetString(-322663873), StringResolver.GetString(-322663889), StringResolver.GetString(-322663843), StringResolver.GetString(-322637608), StringResolver.GetString(-322663861), StringResolver.GetString(-322663818), StringResolver.GetString(-322663836), StringResolver.GetString(-322663024), StringResolver.GetString(-322490394), StringResolver.GetString(-322662978), StringResolver.GetString(-322663000), StringResolver.GetString(-322662954)];

    /// <summary>
    /// Four entries: keywordTable374's two plus -322662916, -322662936.
    /// </summary>
    private static readonly string[] keywordTable377 = [StringResolver.GetString(-322663710), StringResolver.GetString(-322663751), StringResolver.GetString(-322662916), StringResolver.GetString(-322662936)];

    /// <summary>
    /// 13 entries led by -322500310 and ending with -322491719, like keywordTable098.
    /// </summary>
    private static readonly string[] keywordTable378 = [StringResolver.GetString(-322500310), StringResolver.GetString(-322663147), StringResolver.GetString(-322663105), StringResolver.GetString(-322663132), StringResolver.GetString(-322663092), StringResolver.GetString(-322663056), StringResolver.GetString(-322663265), StringResolver.GetString(-322663295), StringResolver.GetString(-322663255), StringResolver.GetString(-322663219), StringResolver.GetString(-322663180), StringResolver.GetString(-322663197), StringResolver.GetString(-322491719)];

    /// <summary>
    /// Ten entries: keywordTable307's eight, then -322646565 and -322646590 again.
    /// </summary>
    private static readonly string[] keywordTable379 = [StringResolver.GetString(-322494227), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322646608), StringResolver.GetString(-322646565), StringResolver.GetString(-322646590), StringResolver.GetString(-322658192), StringResolver.GetString(-322658205), StringResolver.GetString(-322646565), StringResolver.GetString(-322646590)];

    /// <summary>
    /// An exact copy of keywordTable196.
    /// </summary>
    private static readonly string[] keywordTable380 = [StringResolver.GetString(-322527940), StringResolver.GetString(-322522433), StringResolver.GetString(-322647496)];

    /// <summary>
    /// 13 entries: keywordTable308's eleven plus -322496594, -322663415.
    /// </summary>
    private static readonly string[] keywordTable381 = [StringResolver.GetString(-322491668), StringResolver.GetString(-322494227), StringResolver.GetString(-322647514), StringResolver.GetString(-322647467), StringResolver.GetString(-322647427), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322495734), StringResolver.GetString(-322492651), StringResolver.GetString(-322496594), StringResolver.GetString(-322663415)];

    /// <summary>
    /// Four entries: -322520173, -322494089, -322491828, -322663379.
    /// </summary>
    private static readonly string[] keywordTable382 = [StringResolver.GetString(-322520173), StringResolver.GetString(-322494089), StringResolver.GetString(-322491828), StringResolver.GetString(-322663379)];

    /// <summary>
    /// Two entries, -322493671 and -322495279.
    /// </summary>
    private static readonly string[] keywordTable383 = [StringResolver.GetString(-322493671), StringResolver.GetString(-322495279)];

    /// <summary>
    /// 15 entries: the first fifteen of keywordTable369.
    /// </summary>
    private static readonly string[] keywordTable384 = [StringResolver.GetString(-322491668), StringResolver.GetString(-322493460), StringResolver.GetString(-322493671), StringResolver.GetString(-322496399), StringResolver.GetString(-322494146), StringResolver.GetString(-322493692), StringResolver.GetString(-322526083), StringResolver.GetString(-322493643), StringResolver.GetString(-322493655), StringResolver.GetString(-322493614), StringResolver.GetString(-322495442), StringResolver.GetString(-322663657), StringResolver.GetString(-322493872), StringResolver.GetString(-322493832), StringResolver.GetString(-322663618)];

    /// <summary>
    /// An exact copy of keywordTable238.
    /// </summary>
    private static readonly string[] keywordTable385 = [StringResolver.GetString(-322494146), StringResolver.GetString(-322494835), StringResolver.GetString(-322491668), StringResolver.GetString(-322527940), StringResolver.GetString(-322528104)];

    /// <summary>
    /// 21 entries: keywordTable068's eighteen plus -322663334, -322663355, -322663319.
    /// </summary>
    private static readonly string[] keywordTable386 = [StringResolver.GetString(-322491668), StringResolver.GetString(-322494227), StringResolver.GetString(-322494146), StringResolver.GetString(-322496399), StringResolver.GetString(-322495517), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804), StringResolver.GetString(-322495734), StringResolver.GetString(-322495690), StringResolver.GetString(-322495707), StringResolver.GetString(-322493791), StringResolver.GetString(-322496181), StringResolver.GetString(-322495136), StringResolver.GetString(-322496370), StringResolver.GetString(-322495354), StringResolver.GetString(-322495314), StringResolver.GetString(-322663334), StringResolver.GetString(-322663355), StringResolver.GetString(-322663319)];

    /// <summary>
    /// 28 entries: keywordTable229's 22 followed by six more, ending with -322654782.
    /// </summary>
    private static readonly string[] keywordTable387 = [StringResolver.GetString(-322494227), StringResolver.GetString(-322491668), StringResolver.GetString(-322494435), StringResolver.GetString(-322527940), StringResolver.GetString(-322493330), StringResolver.GetString(-322492514), StringResolver.GetString(-322492530), StringResolver.GetString(-322492486), StringResolver.GetString(-322492505), StringResolver.GetString(-322492464), StringResolver.GetString(-322492425), StringResolver.GetString(-322492443), StringResolver.GetString(-322492651), StringResolver.GetString(-322492669), StringResolver.GetString(-322492627), StringResolver.GetString(-322492585), StringResolver.GetString(-322492546), StringResolver.GetString(-322492561), StringResolver.GetString(-322649263), StringResolver.GetString(-322649223), StringResolver.GetString(-322649447), StringResolver.GetString(-322649468), StringResolver.GetString(-322662518), StringResolver.GetString(-322662477), StringResolver.GetString(-322662436), StringResolver.GetString(-322662462), StringResolver.GetString(-322662417), StringResolver.GetString(-322654782)];

    /// <summary>
    /// 16 entries: the thirteen of keywordTable391, then -322662662, -322662683, -322495974.
    /// </summary>
    private static readonly string[] keywordTable388 = [StringResolver.GetString(-322654959), StringResolver.GetString(-322493912), StringResolver.GetString(-322662644), StringResolver.GetString(-322662601), StringResolver.GetString(-322491668), StringResolver.GetString(-322662622), StringResolver.GetString(-322662575), StringResolver.GetString(-322662535), StringResolver.GetString(-322662548), StringResolver.GetString(-322662756), StringResolver.GetString(-322662771), StringResolver.GetString(-322662729), StringResolver.GetString(-322662693), StringResolver.GetString(-322662662), StringResolver.GetString(-322662683), StringResolver.GetString(-322495974)];

    /// <summary>
    /// Six entries: -322493912, -322496399, -322494146, -322491668, -322491828, -322491804.
    /// </summary>
    private static readonly string[] keywordTable389 = [StringResolver.GetString(-322493912), StringResolver.GetString(-322496399), StringResolver.GetString(-322494146), StringResolver.GetString(-322491668), StringResolver.GetString(-322491828), StringResolver.GetString(-322491804)];

    /// <summary>
    /// Seven entries: -322654959, -322662899, -322662856, -322662662, two more, and -322495974.
    /// </summary>
    private static readonly string[] keywordTable390 = [StringResolver.GetString(-322654959), StringResolver.GetString(-322662899), StringResolver.GetString(-322662856), StringResolver.GetString(-322662662), StringResolver.GetString(-322662822), StringResolver.GetString(-322662844), StringResolver.GetString(-322495974)];

    /// <summary>
    /// 13 entries led by -322654959. keywordTable388, 392, 394, 396 and 398 all open with these
    /// thirteen in order, so editing this list does not change theirs.
    /// </summary>
    private static readonly string[] keywordTable391 = [StringResolver.GetString(-322654959), StringResolver.GetString(-322493912), StringResolver.GetString(-322662644), StringResolver.GetString(-322662601), StringResolver.GetString(-322491668), StringResolver.GetString(-322662622), StringResolver.GetString(-322662575), StringResolver.GetString(-322662535), StringResolver.GetString(-322662548), StringResolver.GetString(-322662756), StringResolver.GetString(-322662771), StringResolver.GetString(-322662729), StringResolver.GetString(-322662693)];

    /// <summary>
    /// 23 entries: keywordTable391's thirteen and ten more, ending with -322495974.
    /// </summary>
    private static readonly string[] keywordTable392 = [StringResolver.GetString(-322654959), StringResolver.GetString(-322493912), StringResolver.GetString(-322662644), StringResolver.GetString(-322662601), StringResolver.GetString(-322491668), StringResolver.GetString(-322662622), StringResolver.GetString(-322662575), StringResolver.GetString(-322662535), StringResolver.GetString(-322662548), StringResolver.GetString(-322662756), StringResolver.GetString(-322662771), StringResolver.GetString(-322662729), StringResolver.GetString(-322662693), StringResolver.GetString(-322662662), StringResolver.GetString(-322662802), StringResolver.GetString(-322666084), StringResolver.GetString(-322662683), StringResolver.GetString(-322666102), StringResolver.GetString(-322666063), StringResolver.GetString(-322666030), StringResolver.GetString(-322665996), StringResolver.GetString(-322666211), StringResolver.GetString(-322495974)];

    /// <summary>
    /// Six entries: -322654959, -322666240, -322662535, -322662548, -322666189, -322506442.
    /// </summary>
    private static readonly string[] keywordTable393 = [StringResolver.GetString(-322654959), StringResolver.GetString(-322666240), StringResolver.GetString(-322662535), StringResolver.GetString(-322662548), StringResolver.GetString(-322666189), StringResolver.GetString(-322506442)];

    /// <summary>
    /// 15 entries: keywordTable391's thirteen plus -322666206, -322666157.
    /// </summary>
    private static readonly string[] keywordTable394 = [StringResolver.GetString(-322654959), StringResolver.GetString(-322493912), StringResolver.GetString(-322662644), StringResolver.GetString(-322662601), StringResolver.GetString(-322491668), StringResolver.GetString(-322662622), StringResolver.GetString(-322662575), StringResolver.GetString(-322662535), StringResolver.GetString(-322662548), StringResolver.GetString(-322662756), StringResolver.GetString(-322662771), StringResolver.GetString(-322662729), StringResolver.GetString(-322662693), StringResolver.GetString(-322666206), StringResolver.GetString(-322666157)];

    /// <summary>
    /// Three entries: -322493912, -322491668, -322662644.
    /// </summary>
    private static readonly string[] keywordTable395 = [StringResolver.GetString(-322493912), StringResolver.GetString(-322491668), StringResolver.GetString(-322662644)];

    /// <summary>
    /// 21 entries: keywordTable391's thirteen and eight more, ending with -322666361.
    /// </summary>
    private static readonly string[] keywordTable396 = [StringResolver.GetString(-322654959), StringResolver.GetString(-322493912), StringResolver.GetString(-322662644), StringResolver.GetString(-322662601), StringResolver.GetString(-322491668), StringResolver.GetString(-322662622), StringResolver.GetString(-322662575), StringResolver.GetString(-322662535), StringResolver.GetString(-322662548), StringResolver.GetString(-322662756), StringResolver.GetString(-322662771), StringResolver.GetString(-322662729), StringResolver.GetString(-322662693), StringResolver.GetString(-322662802), StringResolver.GetString(-322666115), StringResolver.GetString(-322666102), StringResolver.GetString(-322666063), StringResolver.GetString(-322665996), StringResolver.GetString(-322666211), StringResolver.GetString(-322666144), StringResolver.GetString(-322666361)];

    /// <summary>
    /// Two entries, -322654959 and -322647369.
    /// </summary>
    private static readonly string[] keywordTable397 = [StringResolver.GetString(-322654959), StringResolver.GetString(-322647369)];

    /// <summary>
    /// 16 entries: keywordTable391's thirteen plus -322666325, -322666283, -322666248.
    /// </summary>
    private static readonly string[] keywordTable398 = [StringResolver.GetString(-322654959), StringResolver.GetString(-322493912), StringResolver.GetString(-322662644), StringResolver.GetString(-322662601), StringResolver.GetString(-322491668), StringResolver.GetString(-322662622), StringResolver.GetString(-322662575), StringResolver.GetString(-322662535), StringResolver.GetString(-322662548), StringResolver.GetString(-322662756), StringResolver.GetString(-322662771), StringResolver.GetString(-322662729), StringResolver.GetString(-322662693), StringResolver.GetString(-322666325), StringResolver.GetString(-322666283), StringResolver.GetString(-322666248)];

    /// <summary>
    /// Caches the result of CachedDelegates.TableItemPredicates.GetAllContexts, which is passed as
    /// a method group and so must match Func&lt;IReadOnlyCollection&lt;ContextInfo&gt;&gt;. The
    /// thread-safety rules are the same as for contextManagerLazy: one call, concurrent readers
    /// block, and a thrown exception is cached and rethrown on every access. Because this field
    /// comes last, its Lazy wrapper is created after every keyword table exists, though the factory
    /// itself runs only on the first read of Value. Every reader gets the same collection object.
    /// Its read-only interface offers no way to add or remove items.
    /// </summary>
    private static readonly Lazy<IReadOnlyCollection<ContextInfo>> contextInfosLazy =
        new(
            CachedDelegates.TableItemPredicates.GetAllContexts,
            LazyThreadSafetyMode.ExecutionAndPublication);
}
