/*
 * Builds a new list of ContextInfo records on every call. Each record pairs a two-part
 * FullyQualifiedName with a string array read from one of the class's keyword arrays, such as
 * s_keywordList329. Both parts of every name come from StringResolver.GetString, called with integer keys. A
 * local helper appends each finished pair to one list, in the exact order the calls are written.
 * Three distinct first-part keys split the 431 entries into consecutive runs of 33, 21 and 377.
 * The method reads no other state and returns the list it filled, typed as a read-only collection.
 */
using Meta;
using Parser.Base.Binding;
using System.Collections.Generic;

namespace Parser.TSQL.FabricWarehouse.Binding
{
    public partial class FabricWarehouseBinder : BaseBinder
    {
        /// <summary>
        /// Takes no input and touches no instance state, so its result depends only on what the
        /// resolver returns for each key and on what each array member holds at call time. Every
        /// call allocates a new list and makes 862 resolver calls, two for each of the 431 entries.
        /// Nothing is cached between calls, so calling it twice does the whole job twice and yields
        /// two separate lists.
        /// </summary>
        private static IReadOnlyCollection<ContextInfo> BuildContextList()
        {
            // Created with the default capacity, so the list grows as entries arrive. Its capacity
            // steps through 4, 8, 16, 32, 64, 128, 256 and 512, which means the 431 entries end up
            // in a 512-slot backing array after eight allocations. The list is reachable only
            // through this local and the helper that captures it. If any resolver call or
            // constructor throws partway through, the exception leaves the method and the partly
            // filled list is dropped, with nothing returned.
            var data = new List<ContextInfo>();

            // A local function that closes over data, so every call below appends to the same list
            // without passing it along. It checks nothing. An empty array, or a name equal to one
            // already added, goes in exactly as given, so this method neither validates nor
            // deduplicates the table. As in the Synapse binder, each name becomes a Database-kind
            // entry with one Undefined Schema child per string of its array, in array order.
            void AddItemsToContext(FullyQualifiedName name, string[] fn)
            {
                // Appends only at the end, so each entry's index equals the position of its call.
                // The first call below gives index 0, the first entry with the -322666746 first
                // part lands at index 33, the first with -322507886 at index 54, and the last call
                // at index 430. Inserting or deleting a call anywhere shifts the index of every
                // later entry by one.
                ContextInfo item = new ContextInfo(name, ResolvedKind.Database, ContextType.Database, null);
                foreach (string text in fn)
                {
                    item.AddItem(new ContextInfo(new FullyQualifiedName(text, false), ResolvedKind.Undefined, ContextType.Schema, null));
                }
                data.Add(item);
            }

            // Opens the first run: 33 entries that all use key -322566374 for the first part,
            // while the second-part key and the array member change from call to call. The shared
            // key is resolved afresh on every call rather than once, so this run alone makes 33
            // resolver calls that all ask for the same first part.
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322566374), StringResolver.GetString(-322667044)), s_keywordList329);
            // The argument order is fixed throughout: the key shared across a run always goes
            // first and the varying key second. Swapping them in a single call would give that
            // entry a name whose parts are reversed, and nothing in this method would detect it.
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322566374), StringResolver.GetString(-322667062)), s_keywordList330);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322566374), StringResolver.GetString(-322667020)), s_keywordList331);
            // Within this run the members follow name order, s_keywordList329, s_keywordList330, s_keywordList331, s_keywordList332 and so on up
            // to s_keywordList359, while the second-part keys neither rise nor fall with them. Nothing here
            // depends on the numeric order of the keys; each key is simply passed through to the
            // resolver as written.
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322566374), StringResolver.GetString(-322667038)), s_keywordList332);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322566374), StringResolver.GetString(-322667245)), s_keywordList333);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322566374), StringResolver.GetString(-322667263)), s_keywordList334);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322566374), StringResolver.GetString(-322667219)), s_keywordList335);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322566374), StringResolver.GetString(-322667178)), s_keywordList336);
            // Every pair in this run, from s_keywordList329 through s_keywordList367, is repeated later in the third run
            // with the same second-part key and the same member, but under the -322507886 first
            // part. Editing the key or the member on one of these lines without also editing its
            // twin leaves the two runs describing different arrays for what is otherwise the same
            // second part.
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322566374), StringResolver.GetString(-322667198)), s_keywordList337);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322566374), StringResolver.GetString(-322667151)), s_keywordList338);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322566374), StringResolver.GetString(-322667362)), s_keywordList339);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322566374), StringResolver.GetString(-322667377)), s_keywordList340);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322566374), StringResolver.GetString(-322667333)), s_keywordList341);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322566374), StringResolver.GetString(-322667350)), s_keywordList342);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322566374), StringResolver.GetString(-322667305)), s_keywordList343);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322566374), StringResolver.GetString(-322667267)), s_keywordList344);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322566374), StringResolver.GetString(-322667286)), s_keywordList345);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322566374), StringResolver.GetString(-322667495)), s_keywordList346);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322566374), StringResolver.GetString(-322667516)), s_keywordList347);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322566374), StringResolver.GetString(-322667470)), s_keywordList348);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322566374), StringResolver.GetString(-322667486)), s_keywordList349);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322566374), StringResolver.GetString(-322667437)), s_keywordList350);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322566374), StringResolver.GetString(-322464285)), s_keywordList351);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322566374), StringResolver.GetString(-322667455)), s_keywordList352);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322566374), StringResolver.GetString(-322667411)), s_keywordList353);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322566374), StringResolver.GetString(-322666597)), s_keywordList354);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322566374), StringResolver.GetString(-322666620)), s_keywordList355);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322566374), StringResolver.GetString(-322666573)), s_keywordList356);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322566374), StringResolver.GetString(-322666591)), s_keywordList357);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322566374), StringResolver.GetString(-322666547)), s_keywordList358);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322566374), StringResolver.GetString(-322666505)), s_keywordList359);
            // After s_keywordList359 the run jumps straight to s_keywordList366 and s_keywordList367, skipping s_keywordList360 through s_keywordList365.
            // Those six members appear only in the third run, so they have no counterpart under
            // this first part. These two calls close the first run at indexes 31 and 32.
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322566374), StringResolver.GetString(-322666524)), s_keywordList366);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322566374), StringResolver.GetString(-322666729)), s_keywordList367);
            // Starts the second run: 21 entries whose first part comes from key -322666746, with
            // members s_keywordList001 through s_keywordList021 in name order, at indexes 33 to 53. Six of this run's
            // second-part keys come back later under the -322507886 first part, each paired there
            // with a different member. For those pairs, the first part is the only piece of the
            // name that tells the two entries apart. This call's key, -322666705, is the first of
            // them; it returns with s_keywordList086 at index 77.
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322666746), StringResolver.GetString(-322666705)), s_keywordList001);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322666746), StringResolver.GetString(-322666665)), s_keywordList002);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322666746), StringResolver.GetString(-322666627)), s_keywordList003);
            // Second-part key -322527676 carries s_keywordList004 here, at index 36, and turns up again in the
            // third run carrying s_keywordList090, at index 86. The two names share their second part and
            // differ only in their first, so a lookup that ignored the first part could not tell
            // which of the two arrays applies.
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322666746), StringResolver.GetString(-322527676)), s_keywordList004);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322666746), StringResolver.GetString(-322666651)), s_keywordList005);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322666746), StringResolver.GetString(-322666873)), s_keywordList006);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322666746), StringResolver.GetString(-322666840)), s_keywordList007);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322666746), StringResolver.GetString(-322666799)), s_keywordList008);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322666746), StringResolver.GetString(-322666813)), s_keywordList009);
            // Key -322506695 brings s_keywordList010 here at index 42; in the third run the same key brings
            // s_keywordList249 at index 242. Again, the two entries are separated only by the first part
            // passed to FullyQualifiedName.
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322666746), StringResolver.GetString(-322506695)), s_keywordList010);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322666746), StringResolver.GetString(-322666774)), s_keywordList011);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322666746), StringResolver.GetString(-322666996)), s_keywordList012);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322666746), StringResolver.GetString(-322666954)), s_keywordList013);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322666746), StringResolver.GetString(-322666967)), s_keywordList014);
            // s_keywordList015, at index 47, shares second-part key -322666920 with the third run's s_keywordList289 at
            // index 321. Changing the key on one of these lines does not affect the other entry,
            // because each call resolves its own keys independently.
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322666746), StringResolver.GetString(-322666920)), s_keywordList015);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322666746), StringResolver.GetString(-322666936)), s_keywordList016);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322666746), StringResolver.GetString(-322666896)), s_keywordList017);
            // s_keywordList018 sits at index 50. Its second-part key, -322670181, also heads the third run's
            // s_keywordList368 at index 401, the fifth of the six keys that this run shares with the third.
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322666746), StringResolver.GetString(-322670181)), s_keywordList018);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322666746), StringResolver.GetString(-322670196)), s_keywordList019);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322666746), StringResolver.GetString(-322670156)), s_keywordList020);
            // Closes the second run at index 53 with s_keywordList021. Its key, -322670113, comes back with
            // s_keywordList386 at index 418, completing the six second-part keys the two runs have in common.
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322666746), StringResolver.GetString(-322670113)), s_keywordList021);
            // Opens the third and longest run, 377 entries at indexes 54 to 430, all using key
            // -322507886 for the first part; it continues to the last call. Among its own entries
            // it reuses all six second-part keys shared with the second run, each with a different
            // member. It also repeats every pair of the first run, so most of the table's size
            // lies here.
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670125)), s_keywordList063);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670143)), s_keywordList064);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670097)), s_keywordList066);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670312)), s_keywordList067);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670334)), s_keywordList068);
            // s_keywordList065 is listed after s_keywordList068 and before s_keywordList069, so member names are not kept in
            // alphabetical order in this run. Nothing depends on that ordering, because the list's
            // order is the order of the calls alone. A new call belongs where its index should be,
            // not where its member's name would sort.
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670286)), s_keywordList065);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670243)), s_keywordList069);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670262)), s_keywordList070);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670217)), s_keywordList071);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670434)), s_keywordList072);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670460)), s_keywordList073);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670415)), s_keywordList074);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670373)), s_keywordList075);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670348)), s_keywordList076);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670585)), s_keywordList077);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670558)), s_keywordList078);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670528)), s_keywordList079);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670490)), s_keywordList080);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322669635)), s_keywordList081);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322669663)), s_keywordList082);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322669622)), s_keywordList083);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322669575)), s_keywordList084);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322669799)), s_keywordList085);
            // Key -322666705 pairs here with s_keywordList086 at index 77, whereas in the second run it pairs
            // with s_keywordList001 at index 33. One second-part key therefore yields two distinct names once
            // the first part is included.
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322666705)), s_keywordList086);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322669766)), s_keywordList088);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322669735)), s_keywordList087);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322669702)), s_keywordList089);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322669725)), s_keywordList091);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322669949)), s_keywordList092);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322669915)), s_keywordList093);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322669879)), s_keywordList094);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322669842)), s_keywordList095);
            // s_keywordList090, at index 86, reuses key -322527676 from the second run's s_keywordList004. As with the
            // other shared keys, only the first part passed to FullyQualifiedName keeps this pair
            // from naming the same object twice.
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322527676)), s_keywordList090);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670076)), s_keywordList096);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670033)), s_keywordList097);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322669992)), s_keywordList098);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322669955)), s_keywordList099);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322669981)), s_keywordList100);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322669179)), s_keywordList101);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322669133)), s_keywordList103);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322669094)), s_keywordList102);
            // s_keywordList129 sits between s_keywordList102 and s_keywordList104, far from the other s_keywordList1xx members that follow later.
            // Its index, 95, comes from where this call stands in the sequence, not from the
            // member's name.
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322669060)), s_keywordList129);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322669078)), s_keywordList104);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322669311)), s_keywordList105);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322669219)), s_keywordList106);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322669194)), s_keywordList107);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322669426)), s_keywordList108);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322669387)), s_keywordList109);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322669362)), s_keywordList110);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322669334)), s_keywordList111);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322669562)), s_keywordList112);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322669533)), s_keywordList113);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322669492)), s_keywordList114);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322669462)), s_keywordList115);
            // Every call has the same shape. Adding a pair means writing one more call with a
            // resolver key for each name part and a string-array member of the class; the helper
            // accepts it unchanged. The new entry takes the index of its position and pushes each
            // later entry up by one.
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322668657)), s_keywordList116);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322668634)), s_keywordList117);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322668603)), s_keywordList119);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322668576)), s_keywordList118);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322668791)), s_keywordList120);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322668756)), s_keywordList121);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322668718)), s_keywordList122);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322668696)), s_keywordList123);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322668921)), s_keywordList124);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322668890)), s_keywordList125);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322668854)), s_keywordList127);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322668825)), s_keywordList128);
            // s_keywordList126 comes after s_keywordList127 and s_keywordList128 here: another case where call order and name order
            // differ. The entry built by this call has index 120.
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322669051)), s_keywordList126);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322669003)), s_keywordList130);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322668965)), s_keywordList131);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322668931)), s_keywordList132);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322668955)), s_keywordList133);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322672240)), s_keywordList134);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322672201)), s_keywordList135);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322672168)), s_keywordList136);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322672139)), s_keywordList137);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322672354)), s_keywordList138);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322672382)), s_keywordList139);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322672340)), s_keywordList140);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322672298)), s_keywordList141);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322672262)), s_keywordList142);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322672486)), s_keywordList143);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322672449)), s_keywordList145);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322672428)), s_keywordList144);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322672397)), s_keywordList146);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322672633)), s_keywordList147);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322672598)), s_keywordList148);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322672568)), s_keywordList150);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322672538)), s_keywordList149);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322671734)), s_keywordList151);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322671698)), s_keywordList152);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322671660)), s_keywordList154);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322671645)), s_keywordList153);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322671813)), s_keywordList156);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322671789)), s_keywordList155);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322671762)), s_keywordList157);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322671991)), s_keywordList158);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322671956)), s_keywordList159);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322671918)), s_keywordList160);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322671888)), s_keywordList161);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322672108)), s_keywordList162);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322672071)), s_keywordList163);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322672036)), s_keywordList164);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322672002)), s_keywordList165);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322671204)), s_keywordList166);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322671173)), s_keywordList167);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322671155)), s_keywordList168);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322671130)), s_keywordList169);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322671349)), s_keywordList170);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322671325)), s_keywordList171);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322671287)), s_keywordList172);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322671248)), s_keywordList173);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322671461)), s_keywordList174);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322671486)), s_keywordList175);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322671452)), s_keywordList176);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322671416)), s_keywordList177);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322671378)), s_keywordList178);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322671609)), s_keywordList179);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322671579)), s_keywordList180);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322671545)), s_keywordList181);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322671506)), s_keywordList182);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670703)), s_keywordList183);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670666)), s_keywordList184);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670686)), s_keywordList185);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670652)), s_keywordList186);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670613)), s_keywordList187);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670834)), s_keywordList188);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670799)), s_keywordList190);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670770)), s_keywordList189);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670734)), s_keywordList191);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670951)), s_keywordList192);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670913)), s_keywordList193);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670942)), s_keywordList195);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670904)), s_keywordList194);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670856)), s_keywordList196);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322671083)), s_keywordList197);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322671045)), s_keywordList198);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322671060)), s_keywordList199);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322671022)), s_keywordList200);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670986)), s_keywordList201);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674278)), s_keywordList202);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674244)), s_keywordList203);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674267)), s_keywordList204);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674230)), s_keywordList205);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674193)), s_keywordList206);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674407)), s_keywordList207);
            // Adjacent members such as s_keywordList209 and s_keywordList208, and later s_keywordList217 and s_keywordList216, and s_keywordList220 and s_keywordList219,
            // appear with their names swapped. Swapping such lines back would change two indexes
            // but leave the set of pairs in the table the same.
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674426)), s_keywordList209);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674399)), s_keywordList208);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674354)), s_keywordList210);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674316)), s_keywordList211);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674333)), s_keywordList212);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674549)), s_keywordList213);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674515)), s_keywordList214);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674487)), s_keywordList215);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674454)), s_keywordList217);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674675)), s_keywordList216);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674636)), s_keywordList218);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674595)), s_keywordList220);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674586)), s_keywordList219);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322673788)), s_keywordList221);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322673747)), s_keywordList222);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322673710)), s_keywordList223);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322673678)), s_keywordList224);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322673897)), s_keywordList225);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322673918)), s_keywordList226);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322673873)), s_keywordList227);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322673834)), s_keywordList228);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322673854)), s_keywordList230);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322673821)), s_keywordList229);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674027)), s_keywordList231);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322673989)), s_keywordList232);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674011)), s_keywordList233);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322673969)), s_keywordList234);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322673927)), s_keywordList235);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674147)), s_keywordList236);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674176)), s_keywordList237);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674132)), s_keywordList238);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674086)), s_keywordList239);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674105)), s_keywordList240);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674062)), s_keywordList241);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322673255)), s_keywordList242);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322673241)), s_keywordList243);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322673161)), s_keywordList244);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322673384)), s_keywordList245);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322673356)), s_keywordList246);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322673318)), s_keywordList247);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322673332)), s_keywordList248);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322673281)), s_keywordList250);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322673309)), s_keywordList251);
            // s_keywordList249, at index 242, is the third-run partner of s_keywordList010 and shares key -322506695 with
            // it. It falls between s_keywordList251 and s_keywordList252 in the listing, so its index does not follow its
            // name either.
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322506695)), s_keywordList249);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322673484)), s_keywordList252);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322673446)), s_keywordList253);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322673471)), s_keywordList254);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322673438)), s_keywordList255);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322526204)), s_keywordList256);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322673654)), s_keywordList257);
            // From s_keywordList038 through s_keywordList061 the members run in near name order for 24 entries, indexes
            // 249 to 272, even though the lines on either side use aox names. The aoo and aop
            // names are split between this stretch and a later one that begins at s_keywordList062, so
            // searching by name prefix does not find one contiguous block.
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322673629)), s_keywordList038);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322673593)), s_keywordList039);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322673561)), s_keywordList040);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322672751)), s_keywordList041);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322672711)), s_keywordList042);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322672735)), s_keywordList043);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322672695)), s_keywordList044);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322672665)), s_keywordList045);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322672895)), s_keywordList047);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322672812)), s_keywordList046);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322672776)), s_keywordList048);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322672799)), s_keywordList049);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322672963)), s_keywordList050);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322672930)), s_keywordList051);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322672958)), s_keywordList053);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322673128)), s_keywordList054);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322673104)), s_keywordList055);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322673078)), s_keywordList052);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322673038)), s_keywordList056);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322676326)), s_keywordList057);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322676351)), s_keywordList058);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322676264)), s_keywordList059);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322676285)), s_keywordList060);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322676453)), s_keywordList061);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322676480)), s_keywordList258);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322676430)), s_keywordList259);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322676448)), s_keywordList260);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322676399)), s_keywordList261);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322676366)), s_keywordList263);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322676590)), s_keywordList264);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322676565)), s_keywordList262);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322676526)), s_keywordList266);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322676492)), s_keywordList267);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322676711)), s_keywordList268);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322676679)), s_keywordList265);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322676703)), s_keywordList269);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322676668)), s_keywordList271);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322675811)), s_keywordList270);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322675779)), s_keywordList272);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322675746)), s_keywordList273);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322675715)), s_keywordList274);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322675948)), s_keywordList275);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322675920)), s_keywordList276);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322675887)), s_keywordList277);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322675843)), s_keywordList278);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322676065)), s_keywordList279);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322676039)), s_keywordList280);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322676023)), s_keywordList281);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322676000)), s_keywordList282);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322676168)), s_keywordList283);
            // s_keywordList062, at index 299, is the one aop name outside the earlier stretch. The s_keywordList022
            // through s_keywordList036 members follow it directly, again in near but not exact name order,
            // with s_keywordList030 placed before s_keywordList028 and s_keywordList037 before s_keywordList036.
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322676179)), s_keywordList062);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322676129)), s_keywordList022);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322676109)), s_keywordList023);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322675316)), s_keywordList024);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322675287)), s_keywordList025);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322675260)), s_keywordList026);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322675220)), s_keywordList027);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322675443)), s_keywordList030);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322675406)), s_keywordList028);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322675423)), s_keywordList029);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322675339)), s_keywordList031);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322675560)), s_keywordList032);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322675531)), s_keywordList033);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322675491)), s_keywordList034);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322675519)), s_keywordList035);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322675477)), s_keywordList037);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322675693)), s_keywordList036);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322675650)), s_keywordList284);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322675674)), s_keywordList285);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322675634)), s_keywordList286);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322675596)), s_keywordList287);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674796)), s_keywordList288);
            // s_keywordList289, at index 321, shares key -322666920 with the second run's s_keywordList015. Like s_keywordList292,
            // s_keywordList293 and s_keywordList291 around it, it is placed by call order rather than by name.
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322666920)), s_keywordList289);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674766)), s_keywordList290);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674732)), s_keywordList292);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674707)), s_keywordList293);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674933)), s_keywordList291);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674889)), s_keywordList294);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674860)), s_keywordList296);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674829)), s_keywordList297);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322675055)), s_keywordList298);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322675025)), s_keywordList300);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674998)), s_keywordList299);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674962)), s_keywordList295);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322675174)), s_keywordList301);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322675197)), s_keywordList302);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322675160)), s_keywordList303);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322675120)), s_keywordList304);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322675082)), s_keywordList306);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322678369)), s_keywordList307);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322678397)), s_keywordList308);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322678355)), s_keywordList305);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322678305)), s_keywordList309);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322678274)), s_keywordList310);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322678504)), s_keywordList312);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322678470)), s_keywordList311);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322678494)), s_keywordList313);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322678458)), s_keywordList315);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322678419)), s_keywordList314);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322678634)), s_keywordList316);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322678647)), s_keywordList317);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322678606)), s_keywordList319);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322678576)), s_keywordList318);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322678534)), s_keywordList320);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322678758)), s_keywordList321);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322678779)), s_keywordList322);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322678749)), s_keywordList323);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322678704)), s_keywordList324);
            // s_keywordList326 is listed before s_keywordList325, and the next two calls, s_keywordList327 and s_keywordList328, lead straight
            // into the stretch that mirrors the first run.
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322678658)), s_keywordList326);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322678678)), s_keywordList325);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322677858)), s_keywordList327);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322677877)), s_keywordList328);
            // Starts a stretch of 31 calls that repeat, key for key and member for member, the
            // first 31 calls of the first run; only the first part changes, to -322507886. s_keywordList329 is
            // therefore read twice, once for index 0 and once for index 361. Each entry receives
            // whatever the member holds at the moment its own call runs.
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322667044)), s_keywordList329);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322667062)), s_keywordList330);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322667020)), s_keywordList331);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322667038)), s_keywordList332);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322667245)), s_keywordList333);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322667263)), s_keywordList334);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322667219)), s_keywordList335);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322667178)), s_keywordList336);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322667198)), s_keywordList337);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322667151)), s_keywordList338);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322667362)), s_keywordList339);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322667377)), s_keywordList340);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322667333)), s_keywordList341);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322667350)), s_keywordList342);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322667305)), s_keywordList343);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322667267)), s_keywordList344);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322667286)), s_keywordList345);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322667495)), s_keywordList346);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322667516)), s_keywordList347);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322667470)), s_keywordList348);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322667486)), s_keywordList349);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322667437)), s_keywordList350);
            // s_keywordList351, with key -322464285, mirrors its first-run use at index 22. This stretch keeps
            // the first run's relative order, so each entry in it lies exactly 361 positions after
            // its counterpart: here index 383 against 22.
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322464285)), s_keywordList351);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322667455)), s_keywordList352);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322667411)), s_keywordList353);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322666597)), s_keywordList354);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322666620)), s_keywordList355);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322666573)), s_keywordList356);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322666591)), s_keywordList357);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322666547)), s_keywordList358);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322666505)), s_keywordList359);
            // The six members s_keywordList360 through s_keywordList365 have no entry under the first run's key; they
            // appear only here, at indexes 392 to 397. That is why the first run jumps from s_keywordList359
            // to s_keywordList366.
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322677830)), s_keywordList360);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322677849)), s_keywordList361);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322677774)), s_keywordList362);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322677985)), s_keywordList363);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322678009)), s_keywordList364);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322677972)), s_keywordList365);
            // s_keywordList366 and s_keywordList367 resume the mirror at indexes 398 and 399, which is 367 positions after
            // their first-run twins rather than 361, because of the six extra entries just above.
            // With them, all 33 first-run pairs have a copy under -322507886.
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322666524)), s_keywordList366);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322666729)), s_keywordList367);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322677925)), s_keywordList369);
            // s_keywordList368, listed after s_keywordList369, uses key -322670181. That key is already paired with s_keywordList018
            // in the second run, which makes this the fifth of the six shared keys.
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670181)), s_keywordList368);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322677943)), s_keywordList370);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322677899)), s_keywordList371);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322678114)), s_keywordList372);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322678135)), s_keywordList373);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322678091)), s_keywordList374);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322678056)), s_keywordList375);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322678073)), s_keywordList377);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322678037)), s_keywordList376);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322678244)), s_keywordList378);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322678267)), s_keywordList380);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322678229)), s_keywordList379);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322529328)), s_keywordList381);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322678188)), s_keywordList382);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322678147)), s_keywordList383);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322678176)), s_keywordList384);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322677356)), s_keywordList385);
            // s_keywordList386, at index 418, carries key -322670113, also used by the second run's s_keywordList021. It
            // is the last of the six second-part keys that appear under both -322666746 and
            // -322507886.
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670113)), s_keywordList386);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322677371)), s_keywordList387);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322677325)), s_keywordList388);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322677289)), s_keywordList389);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322677256)), s_keywordList390);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322677486)), s_keywordList391);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322677450)), s_keywordList392);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322677412)), s_keywordList393);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322677436)), s_keywordList394);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322677402)), s_keywordList395);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322677622)), s_keywordList396);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322677579)), s_keywordList397);
            // This is the final call, at index 430. After it, the list holds 431 entries: 33 under
            // -322566374, 21 under -322666746 and 377 under -322507886.
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322677554)), s_keywordList398);

            // Returns the List<T> object itself through the read-only interface; no copy or
            // wrapper is made. The caller holds the same instance, with Count 431 and, following
            // the growth traced where the list was created, a capacity of 512.
            return data;
        }
    }
}
