/*
 * Builds a new list of ContextInfo records on every call. Each record pairs a two-part
 * FullyQualifiedName with a string array read from one of the class's four-letter members, such as
 * apae. Both parts of every name come from StringResolver.GetString, called with integer keys. A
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
            // without passing it along. It checks nothing. A null or empty array, or a name equal
            // to one already added, goes in exactly as given, so this method neither validates nor
            // deduplicates the table.
            void AddItemsToContext(FullyQualifiedName name, string[] fn)
            {
                // Appends only at the end, so each entry's index equals the position of its call.
                // The first call below gives index 0, the first entry with the -322666746 first
                // part lands at index 33, the first with -322507886 at index 54, and the last call
                // at index 430. Inserting or deleting a call anywhere shifts the index of every
                // later entry by one.
                data.Add(new ContextInfo(name, fn));
            }

            // Opens the first run: 33 entries that all use key -322566374 for the first part,
            // while the second-part key and the array member change from call to call. The shared
            // key is resolved afresh on every call rather than once, so this run alone makes 33
            // resolver calls that all ask for the same first part.
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322566374), StringResolver.GetString(-322667044)), apae);
            // The argument order is fixed throughout: the key shared across a run always goes
            // first and the varying key second. Swapping them in a single call would give that
            // entry a name whose parts are reversed, and nothing in this method would detect it.
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322566374), StringResolver.GetString(-322667062)), apaf);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322566374), StringResolver.GetString(-322667020)), apag);
            // Within this run the members follow name order, apae, apaf, apag, apah and so on up
            // to apbi, while the second-part keys neither rise nor fall with them. Nothing here
            // depends on the numeric order of the keys; each key is simply passed through to the
            // resolver as written.
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322566374), StringResolver.GetString(-322667038)), apah);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322566374), StringResolver.GetString(-322667245)), apai);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322566374), StringResolver.GetString(-322667263)), apaj);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322566374), StringResolver.GetString(-322667219)), apak);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322566374), StringResolver.GetString(-322667178)), apal);
            // Every pair in this run, from apae through apbq, is repeated later in the third run
            // with the same second-part key and the same member, but under the -322507886 first
            // part. Editing the key or the member on one of these lines without also editing its
            // twin leaves the two runs describing different arrays for what is otherwise the same
            // second part.
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322566374), StringResolver.GetString(-322667198)), apam);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322566374), StringResolver.GetString(-322667151)), apan);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322566374), StringResolver.GetString(-322667362)), apao);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322566374), StringResolver.GetString(-322667377)), apap);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322566374), StringResolver.GetString(-322667333)), apaq);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322566374), StringResolver.GetString(-322667350)), apar);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322566374), StringResolver.GetString(-322667305)), apas);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322566374), StringResolver.GetString(-322667267)), apat);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322566374), StringResolver.GetString(-322667286)), apau);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322566374), StringResolver.GetString(-322667495)), apav);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322566374), StringResolver.GetString(-322667516)), apaw);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322566374), StringResolver.GetString(-322667470)), apax);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322566374), StringResolver.GetString(-322667486)), apay);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322566374), StringResolver.GetString(-322667437)), apaz);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322566374), StringResolver.GetString(-322464285)), apba);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322566374), StringResolver.GetString(-322667455)), apbb);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322566374), StringResolver.GetString(-322667411)), apbc);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322566374), StringResolver.GetString(-322666597)), apbd);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322566374), StringResolver.GetString(-322666620)), apbe);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322566374), StringResolver.GetString(-322666573)), apbf);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322566374), StringResolver.GetString(-322666591)), apbg);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322566374), StringResolver.GetString(-322666547)), apbh);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322566374), StringResolver.GetString(-322666505)), apbi);
            // After apbi the run jumps straight to apbp and apbq, skipping apbj through apbo.
            // Those six members appear only in the third run, so they have no counterpart under
            // this first part. These two calls close the first run at indexes 31 and 32.
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322566374), StringResolver.GetString(-322666524)), apbp);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322566374), StringResolver.GetString(-322666729)), apbq);
            // Starts the second run: 21 entries whose first part comes from key -322666746, with
            // members aono through aooi in name order, at indexes 33 to 53. Six of this run's
            // second-part keys come back later under the -322507886 first part, each paired there
            // with a different member. For those pairs, the first part is the only piece of the
            // name that tells the two entries apart. This call's key, -322666705, is the first of
            // them; it returns with aoqv at index 77.
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322666746), StringResolver.GetString(-322666705)), aono);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322666746), StringResolver.GetString(-322666665)), aonp);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322666746), StringResolver.GetString(-322666627)), aonq);
            // Second-part key -322527676 carries aonr here, at index 36, and turns up again in the
            // third run carrying aoqz, at index 86. The two names share their second part and
            // differ only in their first, so a lookup that ignored the first part could not tell
            // which of the two arrays applies.
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322666746), StringResolver.GetString(-322527676)), aonr);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322666746), StringResolver.GetString(-322666651)), aons);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322666746), StringResolver.GetString(-322666873)), aont);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322666746), StringResolver.GetString(-322666840)), aonu);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322666746), StringResolver.GetString(-322666799)), aonv);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322666746), StringResolver.GetString(-322666813)), aonw);
            // Key -322506695 brings aonx here at index 42; in the third run the same key brings
            // aoxc at index 242. Again, the two entries are separated only by the first part
            // passed to FullyQualifiedName.
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322666746), StringResolver.GetString(-322506695)), aonx);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322666746), StringResolver.GetString(-322666774)), aony);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322666746), StringResolver.GetString(-322666996)), aonz);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322666746), StringResolver.GetString(-322666954)), aooa);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322666746), StringResolver.GetString(-322666967)), aoob);
            // aooc, at index 47, shares second-part key -322666920 with the third run's aoyq at
            // index 321. Changing the key on one of these lines does not affect the other entry,
            // because each call resolves its own keys independently.
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322666746), StringResolver.GetString(-322666920)), aooc);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322666746), StringResolver.GetString(-322666936)), aood);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322666746), StringResolver.GetString(-322666896)), aooe);
            // aoof sits at index 50. Its second-part key, -322670181, also heads the third run's
            // apbr at index 401, the fifth of the six keys that this run shares with the third.
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322666746), StringResolver.GetString(-322670181)), aoof);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322666746), StringResolver.GetString(-322670196)), aoog);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322666746), StringResolver.GetString(-322670156)), aooh);
            // Closes the second run at index 53 with aooi. Its key, -322670113, comes back with
            // apcj at index 418, completing the six second-part keys the two runs have in common.
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322666746), StringResolver.GetString(-322670113)), aooi);
            // Opens the third and longest run, 377 entries at indexes 54 to 430, all using key
            // -322507886 for the first part; it continues to the last call. Among its own entries
            // it reuses all six second-part keys shared with the second run, each with a different
            // member. It also repeats every pair of the first run, so most of the table's size
            // lies here.
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670125)), aopy);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670143)), aopz);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670097)), aoqb);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670312)), aoqc);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670334)), aoqd);
            // aoqa is listed after aoqd and before aoqe, so member names are not kept in
            // alphabetical order in this run. Nothing depends on that ordering, because the list's
            // order is the order of the calls alone. A new call belongs where its index should be,
            // not where its member's name would sort.
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670286)), aoqa);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670243)), aoqe);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670262)), aoqf);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670217)), aoqg);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670434)), aoqh);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670460)), aoqi);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670415)), aoqj);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670373)), aoqk);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670348)), aoql);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670585)), aoqm);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670558)), aoqn);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670528)), aoqo);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670490)), aoqp);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322669635)), aoqq);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322669663)), aoqr);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322669622)), aoqs);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322669575)), aoqt);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322669799)), aoqu);
            // Key -322666705 pairs here with aoqv at index 77, whereas in the second run it pairs
            // with aono at index 33. One second-part key therefore yields two distinct names once
            // the first part is included.
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322666705)), aoqv);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322669766)), aoqx);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322669735)), aoqw);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322669702)), aoqy);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322669725)), aora);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322669949)), aorb);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322669915)), aorc);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322669879)), aord);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322669842)), aore);
            // aoqz, at index 86, reuses key -322527676 from the second run's aonr. As with the
            // other shared keys, only the first part passed to FullyQualifiedName keeps this pair
            // from naming the same object twice.
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322527676)), aoqz);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670076)), aorf);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670033)), aorg);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322669992)), aorh);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322669955)), aori);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322669981)), aorj);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322669179)), aork);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322669133)), aorm);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322669094)), aorl);
            // aosm sits between aorl and aorn, far from the other aos members that follow later.
            // Its index, 95, comes from where this call stands in the sequence, not from the
            // member's name.
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322669060)), aosm);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322669078)), aorn);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322669311)), aoro);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322669219)), aorp);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322669194)), aorq);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322669426)), aorr);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322669387)), aors);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322669362)), aort);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322669334)), aoru);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322669562)), aorv);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322669533)), aorw);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322669492)), aorx);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322669462)), aory);
            // Every call has the same shape. Adding a pair means writing one more call with a
            // resolver key for each name part and a string-array member of the class; the helper
            // accepts it unchanged. The new entry takes the index of its position and pushes each
            // later entry up by one.
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322668657)), aorz);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322668634)), aosa);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322668603)), aosc);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322668576)), aosb);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322668791)), aosd);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322668756)), aose);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322668718)), aosf);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322668696)), aosg);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322668921)), aosh);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322668890)), aosi);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322668854)), aosk);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322668825)), aosl);
            // aosj comes after aosk and aosl here: another case where call order and name order
            // differ. The entry built by this call has index 120.
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322669051)), aosj);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322669003)), aosn);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322668965)), aoso);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322668931)), aosp);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322668955)), aosq);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322672240)), aosr);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322672201)), aoss);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322672168)), aost);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322672139)), aosu);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322672354)), aosv);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322672382)), aosw);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322672340)), aosx);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322672298)), aosy);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322672262)), aosz);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322672486)), aota);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322672449)), aotc);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322672428)), aotb);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322672397)), aotd);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322672633)), aote);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322672598)), aotf);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322672568)), aoth);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322672538)), aotg);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322671734)), aoti);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322671698)), aotj);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322671660)), aotl);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322671645)), aotk);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322671813)), aotn);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322671789)), aotm);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322671762)), aoto);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322671991)), aotp);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322671956)), aotq);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322671918)), aotr);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322671888)), aots);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322672108)), aott);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322672071)), aotu);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322672036)), aotv);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322672002)), aotw);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322671204)), aotx);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322671173)), aoty);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322671155)), aotz);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322671130)), aoua);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322671349)), aoub);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322671325)), aouc);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322671287)), aoud);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322671248)), aoue);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322671461)), aouf);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322671486)), aoug);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322671452)), aouh);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322671416)), aoui);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322671378)), aouj);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322671609)), aouk);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322671579)), aoul);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322671545)), aoum);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322671506)), aoun);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670703)), aouo);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670666)), aoup);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670686)), aouq);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670652)), aour);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670613)), aous);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670834)), aout);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670799)), aouv);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670770)), aouu);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670734)), aouw);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670951)), aoux);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670913)), aouy);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670942)), aova);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670904)), aouz);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670856)), aovb);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322671083)), aovc);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322671045)), aovd);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322671060)), aove);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322671022)), aovf);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670986)), aovg);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674278)), aovh);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674244)), aovi);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674267)), aovj);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674230)), aovk);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674193)), aovl);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674407)), aovm);
            // Adjacent members such as aovo and aovn, and later aovw and aovv, and aovz and aovy,
            // appear with their names swapped. Swapping such lines back would change two indexes
            // but leave the set of pairs in the table the same.
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674426)), aovo);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674399)), aovn);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674354)), aovp);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674316)), aovq);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674333)), aovr);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674549)), aovs);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674515)), aovt);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674487)), aovu);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674454)), aovw);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674675)), aovv);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674636)), aovx);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674595)), aovz);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674586)), aovy);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322673788)), aowa);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322673747)), aowb);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322673710)), aowc);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322673678)), aowd);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322673897)), aowe);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322673918)), aowf);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322673873)), aowg);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322673834)), aowh);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322673854)), aowj);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322673821)), aowi);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674027)), aowk);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322673989)), aowl);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674011)), aowm);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322673969)), aown);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322673927)), aowo);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674147)), aowp);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674176)), aowq);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674132)), aowr);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674086)), aows);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674105)), aowt);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674062)), aowu);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322673255)), aowv);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322673241)), aoww);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322673161)), aowx);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322673384)), aowy);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322673356)), aowz);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322673318)), aoxa);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322673332)), aoxb);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322673281)), aoxd);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322673309)), aoxe);
            // aoxc, at index 242, is the third-run partner of aonx and shares key -322506695 with
            // it. It falls between aoxe and aoxf in the listing, so its index does not follow its
            // name either.
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322506695)), aoxc);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322673484)), aoxf);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322673446)), aoxg);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322673471)), aoxh);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322673438)), aoxi);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322526204)), aoxj);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322673654)), aoxk);
            // From aooz through aopw the members run in near name order for 24 entries, indexes
            // 249 to 272, even though the lines on either side use aox names. The aoo and aop
            // names are split between this stretch and a later one that begins at aopx, so
            // searching by name prefix does not find one contiguous block.
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322673629)), aooz);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322673593)), aopa);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322673561)), aopb);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322672751)), aopc);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322672711)), aopd);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322672735)), aope);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322672695)), aopf);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322672665)), aopg);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322672895)), aopi);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322672812)), aoph);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322672776)), aopj);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322672799)), aopk);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322672963)), aopl);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322672930)), aopm);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322672958)), aopo);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322673128)), aopp);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322673104)), aopq);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322673078)), aopn);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322673038)), aopr);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322676326)), aops);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322676351)), aopt);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322676264)), aopu);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322676285)), aopv);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322676453)), aopw);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322676480)), aoxl);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322676430)), aoxm);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322676448)), aoxn);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322676399)), aoxo);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322676366)), aoxq);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322676590)), aoxr);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322676565)), aoxp);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322676526)), aoxt);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322676492)), aoxu);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322676711)), aoxv);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322676679)), aoxs);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322676703)), aoxw);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322676668)), aoxy);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322675811)), aoxx);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322675779)), aoxz);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322675746)), aoya);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322675715)), aoyb);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322675948)), aoyc);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322675920)), aoyd);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322675887)), aoye);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322675843)), aoyf);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322676065)), aoyg);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322676039)), aoyh);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322676023)), aoyi);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322676000)), aoyj);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322676168)), aoyk);
            // aopx, at index 299, is the one aop name outside the earlier stretch. The aooj
            // through aoox members follow it directly, again in near but not exact name order,
            // with aoor placed before aoop and aooy before aoox.
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322676179)), aopx);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322676129)), aooj);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322676109)), aook);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322675316)), aool);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322675287)), aoom);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322675260)), aoon);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322675220)), aooo);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322675443)), aoor);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322675406)), aoop);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322675423)), aooq);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322675339)), aoos);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322675560)), aoot);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322675531)), aoou);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322675491)), aoov);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322675519)), aoow);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322675477)), aooy);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322675693)), aoox);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322675650)), aoyl);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322675674)), aoym);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322675634)), aoyn);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322675596)), aoyo);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674796)), aoyp);
            // aoyq, at index 321, shares key -322666920 with the second run's aooc. Like aoyt,
            // aoyu and aoys around it, it is placed by call order rather than by name.
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322666920)), aoyq);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674766)), aoyr);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674732)), aoyt);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674707)), aoyu);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674933)), aoys);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674889)), aoyv);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674860)), aoyx);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674829)), aoyy);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322675055)), aoyz);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322675025)), aozb);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674998)), aoza);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322674962)), aoyw);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322675174)), aozc);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322675197)), aozd);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322675160)), aoze);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322675120)), aozf);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322675082)), aozh);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322678369)), aozi);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322678397)), aozj);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322678355)), aozg);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322678305)), aozk);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322678274)), aozl);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322678504)), aozn);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322678470)), aozm);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322678494)), aozo);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322678458)), aozq);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322678419)), aozp);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322678634)), aozr);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322678647)), aozs);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322678606)), aozu);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322678576)), aozt);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322678534)), aozv);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322678758)), aozw);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322678779)), aozx);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322678749)), aozy);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322678704)), aozz);
            // apab is listed before apaa, and the next two calls, apac and apad, lead straight
            // into the stretch that mirrors the first run.
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322678658)), apab);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322678678)), apaa);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322677858)), apac);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322677877)), apad);
            // Starts a stretch of 31 calls that repeat, key for key and member for member, the
            // first 31 calls of the first run; only the first part changes, to -322507886. apae is
            // therefore read twice, once for index 0 and once for index 361. Each entry receives
            // whatever the member holds at the moment its own call runs.
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322667044)), apae);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322667062)), apaf);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322667020)), apag);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322667038)), apah);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322667245)), apai);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322667263)), apaj);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322667219)), apak);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322667178)), apal);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322667198)), apam);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322667151)), apan);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322667362)), apao);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322667377)), apap);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322667333)), apaq);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322667350)), apar);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322667305)), apas);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322667267)), apat);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322667286)), apau);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322667495)), apav);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322667516)), apaw);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322667470)), apax);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322667486)), apay);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322667437)), apaz);
            // apba, with key -322464285, mirrors its first-run use at index 22. This stretch keeps
            // the first run's relative order, so each entry in it lies exactly 361 positions after
            // its counterpart: here index 383 against 22.
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322464285)), apba);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322667455)), apbb);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322667411)), apbc);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322666597)), apbd);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322666620)), apbe);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322666573)), apbf);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322666591)), apbg);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322666547)), apbh);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322666505)), apbi);
            // The six members apbj through apbo have no entry under the first run's key; they
            // appear only here, at indexes 392 to 397. That is why the first run jumps from apbi
            // to apbp.
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322677830)), apbj);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322677849)), apbk);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322677774)), apbl);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322677985)), apbm);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322678009)), apbn);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322677972)), apbo);
            // apbp and apbq resume the mirror at indexes 398 and 399, which is 367 positions after
            // their first-run twins rather than 361, because of the six extra entries just above.
            // With them, all 33 first-run pairs have a copy under -322507886.
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322666524)), apbp);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322666729)), apbq);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322677925)), apbs);
            // apbr, listed after apbs, uses key -322670181. That key is already paired with aoof
            // in the second run, which makes this the fifth of the six shared keys.
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670181)), apbr);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322677943)), apbt);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322677899)), apbu);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322678114)), apbv);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322678135)), apbw);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322678091)), apbx);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322678056)), apby);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322678073)), apca);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322678037)), apbz);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322678244)), apcb);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322678267)), apcd);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322678229)), apcc);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322529328)), apce);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322678188)), apcf);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322678147)), apcg);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322678176)), apch);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322677356)), apci);
            // apcj, at index 418, carries key -322670113, also used by the second run's aooi. It
            // is the last of the six second-part keys that appear under both -322666746 and
            // -322507886.
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322670113)), apcj);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322677371)), apck);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322677325)), apcl);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322677289)), apcm);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322677256)), apcn);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322677486)), apco);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322677450)), apcp);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322677412)), apcq);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322677436)), apcr);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322677402)), apcs);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322677622)), apct);
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322677579)), apcu);
            // This is the final call, at index 430. After it, the list holds 431 entries: 33 under
            // -322566374, 21 under -322666746 and 377 under -322507886.
            AddItemsToContext(new FullyQualifiedName(StringResolver.GetString(-322507886), StringResolver.GetString(-322677554)), apcv);

            // Returns the List<T> object itself through the read-only interface; no copy or
            // wrapper is made. The caller holds the same instance, with Count 431 and, following
            // the growth traced where the list was created, a capacity of 512.
            return data;
        }
    }
}
