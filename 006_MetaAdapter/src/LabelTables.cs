/// <summary>
/// Holds fourteen string arrays and one table of string and number pairs, 563
/// StringResolver.GetString calls in all, each with a fixed numeric argument. There is no static
/// constructor, so the runtime may run the field initializers at any point before a field is first
/// read. When they run, they run in textual order, from LabelSetOne down to LabelLengths. Each
/// entry is whatever GetString returns for its argument at that moment. If any call throws, type
/// initialization fails, and every later access to the class throws TypeInitializationException.
/// Nothing here sorts or removes duplicates, so each entry keeps the position where it is written.
/// </summary>
internal static class LabelTables
{
    /// <summary>
    /// Holds 56 entries at indices 0 to 55, written as fourteen rows of four. The argument at index
    /// 9 (1332258455) is used again at index 15 of LabelSetThree. The argument at index 31
    /// (1332258746) is used again at index 35 of LabelSetThree. Editing one of these entries leaves
    /// its twin unchanged. readonly only stops the field from being reassigned: every reader gets
    /// the same array instance, and a write to an element through any reader is seen by all of
    /// them.
    /// </summary>
    public static readonly string[] LabelSetOne = new string[]
    {
        StringResolver.GetString(1332258346), StringResolver.GetString(1332258366), StringResolver.GetString(1332258353), StringResolver.GetString(1332258502),
        StringResolver.GetString(1332258516), StringResolver.GetString(1332258538), StringResolver.GetString(1332258558), StringResolver.GetString(1332258444),
        StringResolver.GetString(1332258434), StringResolver.GetString(1332258455), StringResolver.GetString(1332258468), StringResolver.GetString(1332258486),
        StringResolver.GetString(1332258635), StringResolver.GetString(1332258654), StringResolver.GetString(1332258641), StringResolver.GetString(1332258662),
        StringResolver.GetString(1332258683), StringResolver.GetString(1332258569), StringResolver.GetString(1332258590), StringResolver.GetString(1332258579),
        StringResolver.GetString(1332258599), StringResolver.GetString(1332258612), StringResolver.GetString(1332258762), StringResolver.GetString(1332258782),
        StringResolver.GetString(1332258770), StringResolver.GetString(1332258784), StringResolver.GetString(1332258811), StringResolver.GetString(1332258697),
        StringResolver.GetString(1332258716), StringResolver.GetString(1332258704), StringResolver.GetString(1332258726), StringResolver.GetString(1332258746),
        StringResolver.GetString(1332257870), StringResolver.GetString(1332257857), StringResolver.GetString(1332257879), StringResolver.GetString(1332257892),
        StringResolver.GetString(1332257914), StringResolver.GetString(1332257800), StringResolver.GetString(1332257821), StringResolver.GetString(1332257809),
        StringResolver.GetString(1332257830), StringResolver.GetString(1332257851), StringResolver.GetString(1332257993), StringResolver.GetString(1332258013),
        StringResolver.GetString(1332258002), StringResolver.GetString(1332258016), StringResolver.GetString(1332258036), StringResolver.GetString(1332257935),
        StringResolver.GetString(1332257948), StringResolver.GetString(1332257943), StringResolver.GetString(1332257963), StringResolver.GetString(1332257982),
        StringResolver.GetString(1332257969), StringResolver.GetString(1332258117), StringResolver.GetString(1332258137), StringResolver.GetString(1332258157)
    };

    /// <summary>
    /// Holds 55 entries at indices 0 to 54: thirteen full rows of four and a last row of three.
    /// That makes it one entry shorter than LabelSetOne and LabelSetThree, so index 55 does not
    /// exist here. The argument at index 52 (1332259734) is used again at index 14 of LabelSetSix.
    /// The arguments are not in numeric order, so an entry's position comes only from where it is
    /// written.
    /// </summary>
    public static readonly string[] LabelSetTwo = new string[]
    {
        StringResolver.GetString(1332258145), StringResolver.GetString(1332258164), StringResolver.GetString(1332258059), StringResolver.GetString(1332258074),
        StringResolver.GetString(1332258094), StringResolver.GetString(1332258110), StringResolver.GetString(1332258252), StringResolver.GetString(1332258240),
        StringResolver.GetString(1332258262), StringResolver.GetString(1332258282), StringResolver.GetString(1332258302), StringResolver.GetString(1332258289),
        StringResolver.GetString(1332258181), StringResolver.GetString(1332258201), StringResolver.GetString(1332258216), StringResolver.GetString(1332258237),
        StringResolver.GetString(1332258226), StringResolver.GetString(1332259393), StringResolver.GetString(1332259413), StringResolver.GetString(1332259433),
        StringResolver.GetString(1332259448), StringResolver.GetString(1332259340), StringResolver.GetString(1332259329), StringResolver.GetString(1332259351),
        StringResolver.GetString(1332259365), StringResolver.GetString(1332259381), StringResolver.GetString(1332259531), StringResolver.GetString(1332259551),
        StringResolver.GetString(1332259564), StringResolver.GetString(1332259554), StringResolver.GetString(1332259569), StringResolver.GetString(1332259467),
        StringResolver.GetString(1332259481), StringResolver.GetString(1332259502), StringResolver.GetString(1332259490), StringResolver.GetString(1332259509),
        StringResolver.GetString(1332259658), StringResolver.GetString(1332259679), StringResolver.GetString(1332259692), StringResolver.GetString(1332259687),
        StringResolver.GetString(1332259702), StringResolver.GetString(1332259590), StringResolver.GetString(1332259606), StringResolver.GetString(1332259626),
        StringResolver.GetString(1332259647), StringResolver.GetString(1332259791), StringResolver.GetString(1332259805), StringResolver.GetString(1332259793),
        StringResolver.GetString(1332259814), StringResolver.GetString(1332259832), StringResolver.GetString(1332259727), StringResolver.GetString(1332259740),
        StringResolver.GetString(1332259734), StringResolver.GetString(1332259750), StringResolver.GetString(1332259771)
    };

    /// <summary>
    /// Holds 56 entries at indices 0 to 55, the same length as LabelSetOne. It shares two arguments
    /// with LabelSetOne: index 15 here matches index 9 there, and index 35 here matches index 31
    /// there. Its argument at index 38 (1332259217) is also used at index 8 of LabelSetFour. Moving
    /// an entry within this array changes only this array's position for it.
    /// </summary>
    public static readonly string[] LabelSetThree = new string[]
    {
        StringResolver.GetString(1332258888), StringResolver.GetString(1332258908), StringResolver.GetString(1332258898), StringResolver.GetString(1332258913),
        StringResolver.GetString(1332258933), StringResolver.GetString(1332258825), StringResolver.GetString(1332258846), StringResolver.GetString(1332258835),
        StringResolver.GetString(1332258855), StringResolver.GetString(1332258871), StringResolver.GetString(1332259014), StringResolver.GetString(1332259030),
        StringResolver.GetString(1332259050), StringResolver.GetString(1332259065), StringResolver.GetString(1332258958), StringResolver.GetString(1332258455),
        StringResolver.GetString(1332258973), StringResolver.GetString(1332258962), StringResolver.GetString(1332258982), StringResolver.GetString(1332258996),
        StringResolver.GetString(1332259145), StringResolver.GetString(1332259139), StringResolver.GetString(1332259159), StringResolver.GetString(1332259174),
        StringResolver.GetString(1332259194), StringResolver.GetString(1332259087), StringResolver.GetString(1332259101), StringResolver.GetString(1332259089),
        StringResolver.GetString(1332259111), StringResolver.GetString(1332259131), StringResolver.GetString(1332259274), StringResolver.GetString(1332259295),
        StringResolver.GetString(1332259283), StringResolver.GetString(1332259303), StringResolver.GetString(1332259322), StringResolver.GetString(1332258746),
        StringResolver.GetString(1332259215), StringResolver.GetString(1332259228), StringResolver.GetString(1332259217), StringResolver.GetString(1332259236),
        StringResolver.GetString(1332259257), StringResolver.GetString(1332260429), StringResolver.GetString(1332260417), StringResolver.GetString(1332260438),
        StringResolver.GetString(1332260458), StringResolver.GetString(1332260477), StringResolver.GetString(1332260466), StringResolver.GetString(1332260353),
        StringResolver.GetString(1332260368), StringResolver.GetString(1332260389), StringResolver.GetString(1332260411), StringResolver.GetString(1332260559),
        StringResolver.GetString(1332260574), StringResolver.GetString(1332260562), StringResolver.GetString(1332260583), StringResolver.GetString(1332260602)
    };

    /// <summary>
    /// Holds 39 entries at indices 0 to 38: nine rows of four and a last row of three. The argument
    /// at index 6 (1332260681) is used again at index 19 of LabelSetSix. The argument at index 8 is
    /// the one LabelSetThree uses at index 38. Each array makes its own GetString call for a shared
    /// argument, and nothing ties the two elements together afterwards.
    /// </summary>
    public static readonly string[] LabelSetFour = new string[]
    {
        StringResolver.GetString(1332260495), StringResolver.GetString(1332260482), StringResolver.GetString(1332260500), StringResolver.GetString(1332260520),
        StringResolver.GetString(1332260540), StringResolver.GetString(1332260534), StringResolver.GetString(1332260681), StringResolver.GetString(1332260698),
        StringResolver.GetString(1332259217), StringResolver.GetString(1332260717), StringResolver.GetString(1332260704), StringResolver.GetString(1332260725),
        StringResolver.GetString(1332260619), StringResolver.GetString(1332260632), StringResolver.GetString(1332260652), StringResolver.GetString(1332260641),
        StringResolver.GetString(1332260662), StringResolver.GetString(1332260810), StringResolver.GetString(1332260830), StringResolver.GetString(1332260817),
        StringResolver.GetString(1332260836), StringResolver.GetString(1332260857), StringResolver.GetString(1332260751), StringResolver.GetString(1332260767),
        StringResolver.GetString(1332260782), StringResolver.GetString(1332260771), StringResolver.GetString(1332260790), StringResolver.GetString(1332259914),
        StringResolver.GetString(1332259934), StringResolver.GetString(1332259923), StringResolver.GetString(1332259938), StringResolver.GetString(1332259959),
        StringResolver.GetString(1332259844), StringResolver.GetString(1332259865), StringResolver.GetString(1332259886), StringResolver.GetString(1332259875),
        StringResolver.GetString(1332259895), StringResolver.GetString(1332260037), StringResolver.GetString(1332260052)
    };

    /// <summary>
    /// Holds 11 entries at indices 0 to 10: two rows of four and a row of three. Only LabelSetNine
    /// (9 entries) and LabelSetTen (10 entries) are shorter.
    /// </summary>
    public static readonly string[] LabelSetFive = new string[]
    {
        StringResolver.GetString(1332260073), StringResolver.GetString(1332260066), StringResolver.GetString(1332260084), StringResolver.GetString(1332259981),
        StringResolver.GetString(1332259968), StringResolver.GetString(1332259993), StringResolver.GetString(1332259986), StringResolver.GetString(1332260004),
        StringResolver.GetString(1332260029), StringResolver.GetString(1332260022), StringResolver.GetString(1332260168)
    };

    /// <summary>
    /// Holds 47 entries at indices 0 to 46: eleven rows of four and a last row of three. It shares
    /// the argument at index 14 with index 52 of LabelSetTwo. It shares the argument at index 19
    /// with index 6 of LabelSetFour. Index 47 does not exist, so code that walks this array next to
    /// a 50-entry set such as LabelSetSeven has to bound the loop by the shorter length.
    /// </summary>
    public static readonly string[] LabelSetSix = new string[]
    {
        StringResolver.GetString(1332260163), StringResolver.GetString(1332260178), StringResolver.GetString(1332260220), StringResolver.GetString(1332260210),
        StringResolver.GetString(1332260096), StringResolver.GetString(1332260118), StringResolver.GetString(1332260129), StringResolver.GetString(1332260147),
        StringResolver.GetString(1332260291), StringResolver.GetString(1332260304), StringResolver.GetString(1332260327), StringResolver.GetString(1332260340),
        StringResolver.GetString(1332260231), StringResolver.GetString(1332260240), StringResolver.GetString(1332259734), StringResolver.GetString(1332260263),
        StringResolver.GetString(1332260274), StringResolver.GetString(1332261470), StringResolver.GetString(1332261484), StringResolver.GetString(1332260681),
        StringResolver.GetString(1332261473), StringResolver.GetString(1332261494), StringResolver.GetString(1332261382), StringResolver.GetString(1332261398),
        StringResolver.GetString(1332261410), StringResolver.GetString(1332261425), StringResolver.GetString(1332261569), StringResolver.GetString(1332261585),
        StringResolver.GetString(1332261603), StringResolver.GetString(1332261616), StringResolver.GetString(1332261505), StringResolver.GetString(1332261523),
        StringResolver.GetString(1332261542), StringResolver.GetString(1332261556), StringResolver.GetString(1332261704), StringResolver.GetString(1332261726),
        StringResolver.GetString(1332261714), StringResolver.GetString(1332261731), StringResolver.GetString(1332261640), StringResolver.GetString(1332261662),
        StringResolver.GetString(1332261672), StringResolver.GetString(1332261692), StringResolver.GetString(1332261680), StringResolver.GetString(1332261824),
        StringResolver.GetString(1332261842), StringResolver.GetString(1332261856), StringResolver.GetString(1332261872)
    };

    /// <summary>
    /// Holds 50 entries at indices 0 to 49: twelve rows of four and a last row of two. Four of its
    /// arguments are also used in LabelSetEight. Index 3 (1332261797) appears at index 27 there.
    /// Index 4 (1332261822) appears at index 1. Index 7 (1332260936) appears at index 5. Index 13
    /// (1332315539) appears at index 23. The shared arguments sit at different positions in the two
    /// arrays, so a position in one says nothing about a position in the other.
    /// </summary>
    public static readonly string[] LabelSetSeven = new string[]
    {
        StringResolver.GetString(1332261762), StringResolver.GetString(1332261787), StringResolver.GetString(1332261804), StringResolver.GetString(1332261797),
        StringResolver.GetString(1332261822), StringResolver.GetString(1332261815), StringResolver.GetString(1332283986), StringResolver.GetString(1332260936),
        StringResolver.GetString(1332260929), StringResolver.GetString(1332260954), StringResolver.GetString(1332260947), StringResolver.GetString(1332260964),
        StringResolver.GetString(1332260989), StringResolver.GetString(1332315539), StringResolver.GetString(1332260982), StringResolver.GetString(1332260879),
        StringResolver.GetString(1332260864), StringResolver.GetString(1332260889), StringResolver.GetString(1332260882), StringResolver.GetString(1332260907),
        StringResolver.GetString(1332260924), StringResolver.GetString(1332260917), StringResolver.GetString(1332261070), StringResolver.GetString(1332261063),
        StringResolver.GetString(1332261080), StringResolver.GetString(1332261073), StringResolver.GetString(1332285535), StringResolver.GetString(1332261098),
        StringResolver.GetString(1332261091), StringResolver.GetString(1332261108), StringResolver.GetString(1332261005), StringResolver.GetString(1332260998),
        StringResolver.GetString(1332261023), StringResolver.GetString(1332261008), StringResolver.GetString(1332261033), StringResolver.GetString(1332261026),
        StringResolver.GetString(1332316896), StringResolver.GetString(1332261051), StringResolver.GetString(1332261196), StringResolver.GetString(1332261189),
        StringResolver.GetString(1332261214), StringResolver.GetString(1332261207), StringResolver.GetString(1332293572), StringResolver.GetString(1332261224),
        StringResolver.GetString(1332261217), StringResolver.GetString(1332261242), StringResolver.GetString(1332261235), StringResolver.GetString(1332261124),
        StringResolver.GetString(1332261149), StringResolver.GetString(1332261142)
    };

    /// <summary>
    /// Holds 38 entries at indices 0 to 37: nine rows of four and a last row of two. Its indices 1,
    /// 5, 23 and 27 reuse the arguments that LabelSetSeven has at indices 4, 7, 13 and 3, in that
    /// order. These initializers run after LabelSetSeven's, so the shared arguments are resolved
    /// twice, once for each array.
    /// </summary>
    public static readonly string[] LabelSetEight = new string[]
    {
        StringResolver.GetString(1332261167), StringResolver.GetString(1332261822), StringResolver.GetString(1332261152), StringResolver.GetString(1332310514),
        StringResolver.GetString(1332261177), StringResolver.GetString(1332260936), StringResolver.GetString(1332261170), StringResolver.GetString(1332261323),
        StringResolver.GetString(1332261340), StringResolver.GetString(1332261333), StringResolver.GetString(1332261358), StringResolver.GetString(1332261351),
        StringResolver.GetString(1332315240), StringResolver.GetString(1332261368), StringResolver.GetString(1332314843), StringResolver.GetString(1332261361),
        StringResolver.GetString(1332261258), StringResolver.GetString(1332261251), StringResolver.GetString(1332261268), StringResolver.GetString(1332261293),
        StringResolver.GetString(1332261286), StringResolver.GetString(1332261311), StringResolver.GetString(1332261296), StringResolver.GetString(1332315539),
        StringResolver.GetString(1332262473), StringResolver.GetString(1332262466), StringResolver.GetString(1332262491), StringResolver.GetString(1332261797),
        StringResolver.GetString(1332262508), StringResolver.GetString(1332262501), StringResolver.GetString(1332262526), StringResolver.GetString(1332262519),
        StringResolver.GetString(1332262408), StringResolver.GetString(1332262401), StringResolver.GetString(1332262426), StringResolver.GetString(1332262419),
        StringResolver.GetString(1332273773), StringResolver.GetString(1332262436)
    };

    /// <summary>
    /// Holds 9 entries at indices 0 to 8: two rows of four and a single final entry. It is the
    /// shortest array in the class.
    /// </summary>
    public static readonly string[] LabelSetNine = new string[]
    {
        StringResolver.GetString(1332262461), StringResolver.GetString(1332262607), StringResolver.GetString(1332262617), StringResolver.GetString(1332262635),
        StringResolver.GetString(1332262650), StringResolver.GetString(1332262536), StringResolver.GetString(1332262558), StringResolver.GetString(1332262568),
        StringResolver.GetString(1332262587)
    };

    /// <summary>
    /// Holds 10 entries at indices 0 to 9: two rows of four and a row of two. Its length equals
    /// that of LabelLengths, but nothing in this class links the two arrays.
    /// </summary>
    public static readonly string[] LabelSetTen = new string[]
    {
        StringResolver.GetString(1332262721), StringResolver.GetString(1332262747), StringResolver.GetString(1332262765), StringResolver.GetString(1332262759),
        StringResolver.GetString(1332262776), StringResolver.GetString(1332262769), StringResolver.GetString(1332262667), StringResolver.GetString(1332262685),
        StringResolver.GetString(1332262678), StringResolver.GetString(1332262697)
    };

    /// <summary>
    /// Holds 24 entries at indices 0 to 23, written as six full rows of four.
    /// </summary>
    public static readonly string[] LabelSetEleven = new string[]
    {
        StringResolver.GetString(1332262716), StringResolver.GetString(1332262711), StringResolver.GetString(1332262858), StringResolver.GetString(1332262879),
        StringResolver.GetString(1332262867), StringResolver.GetString(1332262881), StringResolver.GetString(1332262901), StringResolver.GetString(1332262793),
        StringResolver.GetString(1332262814), StringResolver.GetString(1332262802), StringResolver.GetString(1332262819), StringResolver.GetString(1332262834),
        StringResolver.GetString(1332261958), StringResolver.GetString(1332261973), StringResolver.GetString(1332261992), StringResolver.GetString(1332261987),
        StringResolver.GetString(1332262001), StringResolver.GetString(1332261895), StringResolver.GetString(1332261910), StringResolver.GetString(1332261924),
        StringResolver.GetString(1332261944), StringResolver.GetString(1332262092), StringResolver.GetString(1332262081), StringResolver.GetString(1332262103)
    };

    /// <summary>
    /// Holds 14 entries at indices 0 to 13: three rows of four and a last row of two.
    /// </summary>
    public static readonly string[] LabelSetTwelve = new string[]
    {
        StringResolver.GetString(1332262116), StringResolver.GetString(1332262143), StringResolver.GetString(1332262129), StringResolver.GetString(1332262027),
        StringResolver.GetString(1332262045), StringResolver.GetString(1332262033), StringResolver.GetString(1332262048), StringResolver.GetString(1332262071),
        StringResolver.GetString(1332262215), StringResolver.GetString(1332262229), StringResolver.GetString(1332262246), StringResolver.GetString(1332262265),
        StringResolver.GetString(1332262157), StringResolver.GetString(1332262150)
    };

    /// <summary>
    /// Holds 28 entries at indices 0 to 27, written as seven full rows of four.
    /// </summary>
    public static readonly string[] LabelSetThirteen = new string[]
    {
        StringResolver.GetString(1332262160), StringResolver.GetString(1332262177), StringResolver.GetString(1332262199), StringResolver.GetString(1332262343),
        StringResolver.GetString(1332262359), StringResolver.GetString(1332262375), StringResolver.GetString(1332262389), StringResolver.GetString(1332262278),
        StringResolver.GetString(1332262288), StringResolver.GetString(1332262311), StringResolver.GetString(1332262327), StringResolver.GetString(1332263494),
        StringResolver.GetString(1332263509), StringResolver.GetString(1332263525), StringResolver.GetString(1332263547), StringResolver.GetString(1332263434),
        StringResolver.GetString(1332263454), StringResolver.GetString(1332263468), StringResolver.GetString(1332263458), StringResolver.GetString(1332263473),
        StringResolver.GetString(1332263618), StringResolver.GetString(1332263663), StringResolver.GetString(1332263672), StringResolver.GetString(1332263560),
        StringResolver.GetString(1332263577), StringResolver.GetString(1332263594), StringResolver.GetString(1332263611), StringResolver.GetString(1332263748)
    };

    /// <summary>
    /// Holds 116 entries at indices 0 to 115, written as twenty-nine full rows of four. It is the
    /// largest array here and makes up 116 of the 563 GetString calls that run when the class is
    /// initialized. Because it is initialized after every other set, an exception from one of its
    /// calls still leaves the whole class unusable, including the sets already built.
    /// </summary>
    public static readonly string[] LabelSetFourteen = new string[]
    {
        StringResolver.GetString(1332263769), StringResolver.GetString(1332263763), StringResolver.GetString(1332263781), StringResolver.GetString(1332263807),
        StringResolver.GetString(1332263793), StringResolver.GetString(1332263691), StringResolver.GetString(1332263709), StringResolver.GetString(1332263703),
        StringResolver.GetString(1332263721), StringResolver.GetString(1332263715), StringResolver.GetString(1332263733), StringResolver.GetString(1332263887),
        StringResolver.GetString(1332263873), StringResolver.GetString(1332263899), StringResolver.GetString(1332263917), StringResolver.GetString(1332263911),
        StringResolver.GetString(1332263929), StringResolver.GetString(1332263923), StringResolver.GetString(1332263813), StringResolver.GetString(1332263839),
        StringResolver.GetString(1332263825), StringResolver.GetString(1332263851), StringResolver.GetString(1332263869), StringResolver.GetString(1332263863),
        StringResolver.GetString(1332262985), StringResolver.GetString(1332262979), StringResolver.GetString(1332262997), StringResolver.GetString(1332263023),
        StringResolver.GetString(1332263009), StringResolver.GetString(1332263035), StringResolver.GetString(1332262925), StringResolver.GetString(1332262919),
        StringResolver.GetString(1332262937), StringResolver.GetString(1332262931), StringResolver.GetString(1332262949), StringResolver.GetString(1332262975),
        StringResolver.GetString(1332262961), StringResolver.GetString(1332263115), StringResolver.GetString(1332263133), StringResolver.GetString(1332263127),
        StringResolver.GetString(1332263145), StringResolver.GetString(1332263139), StringResolver.GetString(1332263157), StringResolver.GetString(1332263055),
        StringResolver.GetString(1332263041), StringResolver.GetString(1332263067), StringResolver.GetString(1332263085), StringResolver.GetString(1332263079),
        StringResolver.GetString(1332263097), StringResolver.GetString(1332263091), StringResolver.GetString(1332263237), StringResolver.GetString(1332263263),
        StringResolver.GetString(1332263249), StringResolver.GetString(1332263275), StringResolver.GetString(1332263293), StringResolver.GetString(1332263287),
        StringResolver.GetString(1332263177), StringResolver.GetString(1332263171), StringResolver.GetString(1332263189), StringResolver.GetString(1332263215),
        StringResolver.GetString(1332263201), StringResolver.GetString(1332263227), StringResolver.GetString(1332263373), StringResolver.GetString(1332263367),
        StringResolver.GetString(1332263385), StringResolver.GetString(1332263379), StringResolver.GetString(1332263397), StringResolver.GetString(1332263423),
        StringResolver.GetString(1332263409), StringResolver.GetString(1332263307), StringResolver.GetString(1332263325), StringResolver.GetString(1332263319),
        StringResolver.GetString(1332263337), StringResolver.GetString(1332263331), StringResolver.GetString(1332263349), StringResolver.GetString(1332264527),
        StringResolver.GetString(1332264513), StringResolver.GetString(1332264539), StringResolver.GetString(1332264557), StringResolver.GetString(1332264551),
        StringResolver.GetString(1332335108), StringResolver.GetString(1332264569), StringResolver.GetString(1332264563), StringResolver.GetString(1332264453),
        StringResolver.GetString(1332264479), StringResolver.GetString(1332264465), StringResolver.GetString(1332264491), StringResolver.GetString(1332264509),
        StringResolver.GetString(1332264503), StringResolver.GetString(1332264649), StringResolver.GetString(1332264643), StringResolver.GetString(1332264661),
        StringResolver.GetString(1332264687), StringResolver.GetString(1332264673), StringResolver.GetString(1332264699), StringResolver.GetString(1332264589),
        StringResolver.GetString(1332264583), StringResolver.GetString(1332264601), StringResolver.GetString(1332264595), StringResolver.GetString(1332264613),
        StringResolver.GetString(1332264639), StringResolver.GetString(1332264625), StringResolver.GetString(1332264779), StringResolver.GetString(1332264797),
        StringResolver.GetString(1332264791), StringResolver.GetString(1332264809), StringResolver.GetString(1332264803), StringResolver.GetString(1332264821),
        StringResolver.GetString(1332264719), StringResolver.GetString(1332264705), StringResolver.GetString(1332264731), StringResolver.GetString(1332264749),
        StringResolver.GetString(1332264743), StringResolver.GetString(1332264761), StringResolver.GetString(1332264755), StringResolver.GetString(1332333954),
        StringResolver.GetString(1332264901), StringResolver.GetString(1332264927), StringResolver.GetString(1332264913), StringResolver.GetString(1332264939)
    };

    /// <summary>
    /// Holds ten pairs at indices 0 to 9. The tuple elements have no names, so readers use Item1
    /// for the resolved string and Item2 for the number. Indices 0 to 5 and 8 to 9 carry 16, and
    /// indices 6 and 7 carry 15. Each number is a literal and is not computed from its string, so
    /// changing a GetString argument never changes the number paired with it. Finding a pair by its
    /// string means scanning the array, and a repeated string would not be rejected.
    /// </summary>
    public static readonly (string, int)[] LabelLengths = new (string, int)[]
    {
        (StringResolver.GetString(1332264957), 16),
        (StringResolver.GetString(1332264949), 16),
        (StringResolver.GetString(1332264846), 16),
        (StringResolver.GetString(1332264839), 16),
        (StringResolver.GetString(1332264856), 16),
        (StringResolver.GetString(1332264849), 16),
        (StringResolver.GetString(1332264874), 15),
        (StringResolver.GetString(1332264867), 15),
        (StringResolver.GetString(1332264884), 16),
        (StringResolver.GetString(1332264015), 16)
    };
}
