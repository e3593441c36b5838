/*
 * Turns a fixed script of integer key pairs into the binder's list of built-in contexts. Each
 * entry resolves a schema key and a name key to strings through StringResolver, wraps them in a
 * Meta.FullyQualifiedName, and passes that name with one keyword string array to
 * AddContextWithItems from the base binder. All calls share one ContextAccumulator, whose Contexts
 * list is created before the first registration and read after the last one. The calls fall under
 * three schema keys, and one run of names is registered under two of them.
 */
using System.Collections.Generic;

namespace Parser.TSQL.Synapse.Binding {
    /// <summary>
    /// Microsoft Azure Synapse Analytics-specific binder.
    /// </summary>
    public partial class SynapseBinder : Parser.Base.Binding.BaseBinder {
        /// <summary>
        /// Builds a fresh result on every call. A new accumulator and list are made each time and
        /// every key is resolved again, so nothing is shared between two calls of this method. The
        /// result is whatever collection the accumulator holds once all the Add calls below have
        /// run, exposed only through the read-only interface.
        /// </summary>
        private static IReadOnlyCollection<Parser.Base.Binding.ContextInfo> BuildContexts() {
            // Contexts must hold a list before the first Add, because every registration goes
            // through this accumulator. Starting from an empty list means the result has no
            // entries until the calls below register them.
            var accumulator = new ContextAccumulator { Contexts = new List<Parser.Base.Binding.ContextInfo>() };

            // Local helper that keeps each registration to one line: the schema key comes first,
            // then the name key, then the keyword array. Both keys are resolved with
            // StringResolver.GetString on every call and are not cached here, and the array is
            // passed on unchanged. The helper captures accumulator as a variable, so passing it by
            // ref gives AddContextWithItems the one shared instance. Any change it writes back
            // therefore carries into the next call and into the return, even if the accumulator is
            // a value type.
            void Add(int schemaKey, int nameKey, string[] items) =>
                AddContextWithItems(new Meta.FullyQualifiedName(StringResolver.GetString(schemaKey), StringResolver.GetString(nameKey)), items, ref accumulator);

            // Worked example: this call resolves -322566374 as the schema and -322667044 as the
            // name, builds FullyQualifiedName(schema, name), and registers keywordTable329 as its
            // items. This first run of 33 calls, through the one using keywordTable367, all use
            // this schema key. The same 33 name keys and tables are registered again under schema
            // key -322507886 further down.
            Add(-322566374, -322667044, keywordTable329);
            Add(-322566374, -322667062, keywordTable330);
            Add(-322566374, -322667020, keywordTable331);
            Add(-322566374, -322667038, keywordTable332);
            Add(-322566374, -322667245, keywordTable333);
            Add(-322566374, -322667263, keywordTable334);
            Add(-322566374, -322667219, keywordTable335);
            Add(-322566374, -322667178, keywordTable336);
            Add(-322566374, -322667198, keywordTable337);
            Add(-322566374, -322667151, keywordTable338);
            Add(-322566374, -322667362, keywordTable339);
            Add(-322566374, -322667377, keywordTable340);
            Add(-322566374, -322667333, keywordTable341);
            Add(-322566374, -322667350, keywordTable342);
            Add(-322566374, -322667305, keywordTable343);
            Add(-322566374, -322667267, keywordTable344);
            Add(-322566374, -322667286, keywordTable345);
            Add(-322566374, -322667495, keywordTable346);
            Add(-322566374, -322667516, keywordTable347);
            Add(-322566374, -322667470, keywordTable348);
            Add(-322566374, -322667486, keywordTable349);
            Add(-322566374, -322667437, keywordTable350);
            // Name key -322464285 differs in range from its neighbours but goes through the same
            // helper. It is used twice, here and at the matching spot in the repeated run under
            // schema -322507886, both times with keywordTable351.
            Add(-322566374, -322464285, keywordTable351);
            Add(-322566374, -322667455, keywordTable352);
            Add(-322566374, -322667411, keywordTable353);
            Add(-322566374, -322666597, keywordTable354);
            Add(-322566374, -322666620, keywordTable355);
            Add(-322566374, -322666573, keywordTable356);
            Add(-322566374, -322666591, keywordTable357);
            Add(-322566374, -322666547, keywordTable358);
            Add(-322566374, -322666505, keywordTable359);
            // The table numbers jump from 359 to 366 here. keywordTable360 through keywordTable365
            // are registered only under schema key -322507886, where they sit between the repeats
            // of these two calls.
            Add(-322566374, -322666524, keywordTable366);
            Add(-322566374, -322666729, keywordTable367);
            // The second schema key, -322666746, covers 21 calls using keywordTable001 through
            // keywordTable021 in order. Several of its name keys, such as -322666705 here,
            // -322527676, -322506695, -322666920, -322670181 and -322670113, reappear under schema
            // key -322507886 with other tables. The same name under two schemas therefore becomes
            // two separate entries with different keyword lists.
            Add(-322666746, -322666705, keywordTable001);
            Add(-322666746, -322666665, keywordTable002);
            Add(-322666746, -322666627, keywordTable003);
            Add(-322666746, -322527676, keywordTable004);
            Add(-322666746, -322666651, keywordTable005);
            Add(-322666746, -322666873, keywordTable006);
            Add(-322666746, -322666840, keywordTable007);
            Add(-322666746, -322666799, keywordTable008);
            Add(-322666746, -322666813, keywordTable009);
            // -322506695 is also registered under schema -322507886, paired there with
            // keywordTable249 instead of keywordTable010.
            Add(-322666746, -322506695, keywordTable010);
            Add(-322666746, -322666774, keywordTable011);
            Add(-322666746, -322666996, keywordTable012);
            Add(-322666746, -322666954, keywordTable013);
            Add(-322666746, -322666967, keywordTable014);
            Add(-322666746, -322666920, keywordTable015);
            Add(-322666746, -322666936, keywordTable016);
            Add(-322666746, -322666896, keywordTable017);
            Add(-322666746, -322670181, keywordTable018);
            Add(-322666746, -322670196, keywordTable019);
            Add(-322666746, -322670156, keywordTable020);
            Add(-322666746, -322670113, keywordTable021);
            // This is the third and largest group: every remaining call up to the return uses
            // schema key -322507886, 377 calls in all. Table numbers here do not follow call
            // order; for example, keywordTable065 comes after keywordTable068, and keywordTable129
            // sits among the 100s. When editing, match each name key to its table rather than
            // relying on the numbering.
            Add(-322507886, -322670125, keywordTable063);
            Add(-322507886, -322670143, keywordTable064);
            Add(-322507886, -322670097, keywordTable066);
            Add(-322507886, -322670312, keywordTable067);
            Add(-322507886, -322670334, keywordTable068);
            Add(-322507886, -322670286, keywordTable065);
            Add(-322507886, -322670243, keywordTable069);
            Add(-322507886, -322670262, keywordTable070);
            Add(-322507886, -322670217, keywordTable071);
            Add(-322507886, -322670434, keywordTable072);
            Add(-322507886, -322670460, keywordTable073);
            Add(-322507886, -322670415, keywordTable074);
            Add(-322507886, -322670373, keywordTable075);
            Add(-322507886, -322670348, keywordTable076);
            Add(-322507886, -322670585, keywordTable077);
            Add(-322507886, -322670558, keywordTable078);
            Add(-322507886, -322670528, keywordTable079);
            Add(-322507886, -322670490, keywordTable080);
            Add(-322507886, -322669635, keywordTable081);
            Add(-322507886, -322669663, keywordTable082);
            Add(-322507886, -322669622, keywordTable083);
            Add(-322507886, -322669575, keywordTable084);
            Add(-322507886, -322669799, keywordTable085);
            // Same name key as the first call under schema -322666746, but paired here with
            // keywordTable086. The two schemas therefore resolve this name to different keyword
            // lists.
            Add(-322507886, -322666705, keywordTable086);
            Add(-322507886, -322669766, keywordTable088);
            Add(-322507886, -322669735, keywordTable087);
            Add(-322507886, -322669702, keywordTable089);
            Add(-322507886, -322669725, keywordTable091);
            Add(-322507886, -322669949, keywordTable092);
            Add(-322507886, -322669915, keywordTable093);
            Add(-322507886, -322669879, keywordTable094);
            Add(-322507886, -322669842, keywordTable095);
            // Name key -322527676 also appears under schema -322666746 with keywordTable004. The
            // fully qualified names differ by schema, so the two registrations are distinct
            // entries.
            Add(-322507886, -322527676, keywordTable090);
            Add(-322507886, -322670076, keywordTable096);
            Add(-322507886, -322670033, keywordTable097);
            Add(-322507886, -322669992, keywordTable098);
            Add(-322507886, -322669955, keywordTable099);
            Add(-322507886, -322669981, keywordTable100);
            Add(-322507886, -322669179, keywordTable101);
            Add(-322507886, -322669133, keywordTable103);
            Add(-322507886, -322669094, keywordTable102);
            // keywordTable129 is registered between keywordTable102 and keywordTable104. What ties
            // it to an entry is the name key -322669060 on this call, not its number.
            Add(-322507886, -322669060, keywordTable129);
            Add(-322507886, -322669078, keywordTable104);
            Add(-322507886, -322669311, keywordTable105);
            Add(-322507886, -322669219, keywordTable106);
            Add(-322507886, -322669194, keywordTable107);
            Add(-322507886, -322669426, keywordTable108);
            Add(-322507886, -322669387, keywordTable109);
            Add(-322507886, -322669362, keywordTable110);
            Add(-322507886, -322669334, keywordTable111);
            Add(-322507886, -322669562, keywordTable112);
            Add(-322507886, -322669533, keywordTable113);
            Add(-322507886, -322669492, keywordTable114);
            Add(-322507886, -322669462, keywordTable115);
            Add(-322507886, -322668657, keywordTable116);
            Add(-322507886, -322668634, keywordTable117);
            Add(-322507886, -322668603, keywordTable119);
            Add(-322507886, -322668576, keywordTable118);
            Add(-322507886, -322668791, keywordTable120);
            Add(-322507886, -322668756, keywordTable121);
            Add(-322507886, -322668718, keywordTable122);
            Add(-322507886, -322668696, keywordTable123);
            Add(-322507886, -322668921, keywordTable124);
            Add(-322507886, -322668890, keywordTable125);
            Add(-322507886, -322668854, keywordTable127);
            Add(-322507886, -322668825, keywordTable128);
            Add(-322507886, -322669051, keywordTable126);
            Add(-322507886, -322669003, keywordTable130);
            Add(-322507886, -322668965, keywordTable131);
            Add(-322507886, -322668931, keywordTable132);
            Add(-322507886, -322668955, keywordTable133);
            Add(-322507886, -322672240, keywordTable134);
            Add(-322507886, -322672201, keywordTable135);
            Add(-322507886, -322672168, keywordTable136);
            Add(-322507886, -322672139, keywordTable137);
            Add(-322507886, -322672354, keywordTable138);
            Add(-322507886, -322672382, keywordTable139);
            Add(-322507886, -322672340, keywordTable140);
            Add(-322507886, -322672298, keywordTable141);
            Add(-322507886, -322672262, keywordTable142);
            Add(-322507886, -322672486, keywordTable143);
            Add(-322507886, -322672449, keywordTable145);
            Add(-322507886, -322672428, keywordTable144);
            Add(-322507886, -322672397, keywordTable146);
            Add(-322507886, -322672633, keywordTable147);
            Add(-322507886, -322672598, keywordTable148);
            Add(-322507886, -322672568, keywordTable150);
            Add(-322507886, -322672538, keywordTable149);
            Add(-322507886, -322671734, keywordTable151);
            Add(-322507886, -322671698, keywordTable152);
            Add(-322507886, -322671660, keywordTable154);
            Add(-322507886, -322671645, keywordTable153);
            Add(-322507886, -322671813, keywordTable156);
            Add(-322507886, -322671789, keywordTable155);
            Add(-322507886, -322671762, keywordTable157);
            Add(-322507886, -322671991, keywordTable158);
            Add(-322507886, -322671956, keywordTable159);
            Add(-322507886, -322671918, keywordTable160);
            Add(-322507886, -322671888, keywordTable161);
            Add(-322507886, -322672108, keywordTable162);
            Add(-322507886, -322672071, keywordTable163);
            Add(-322507886, -322672036, keywordTable164);
            Add(-322507886, -322672002, keywordTable165);
            Add(-322507886, -322671204, keywordTable166);
            Add(-322507886, -322671173, keywordTable167);
            Add(-322507886, -322671155, keywordTable168);
            Add(-322507886, -322671130, keywordTable169);
            Add(-322507886, -322671349, keywordTable170);
            Add(-322507886, -322671325, keywordTable171);
            Add(-322507886, -322671287, keywordTable172);
            Add(-322507886, -322671248, keywordTable173);
            Add(-322507886, -322671461, keywordTable174);
            Add(-322507886, -322671486, keywordTable175);
            Add(-322507886, -322671452, keywordTable176);
            Add(-322507886, -322671416, keywordTable177);
            Add(-322507886, -322671378, keywordTable178);
            Add(-322507886, -322671609, keywordTable179);
            Add(-322507886, -322671579, keywordTable180);
            Add(-322507886, -322671545, keywordTable181);
            Add(-322507886, -322671506, keywordTable182);
            Add(-322507886, -322670703, keywordTable183);
            Add(-322507886, -322670666, keywordTable184);
            Add(-322507886, -322670686, keywordTable185);
            Add(-322507886, -322670652, keywordTable186);
            Add(-322507886, -322670613, keywordTable187);
            Add(-322507886, -322670834, keywordTable188);
            Add(-322507886, -322670799, keywordTable190);
            Add(-322507886, -322670770, keywordTable189);
            Add(-322507886, -322670734, keywordTable191);
            Add(-322507886, -322670951, keywordTable192);
            Add(-322507886, -322670913, keywordTable193);
            Add(-322507886, -322670942, keywordTable195);
            Add(-322507886, -322670904, keywordTable194);
            Add(-322507886, -322670856, keywordTable196);
            Add(-322507886, -322671083, keywordTable197);
            Add(-322507886, -322671045, keywordTable198);
            Add(-322507886, -322671060, keywordTable199);
            Add(-322507886, -322671022, keywordTable200);
            Add(-322507886, -322670986, keywordTable201);
            Add(-322507886, -322674278, keywordTable202);
            Add(-322507886, -322674244, keywordTable203);
            Add(-322507886, -322674267, keywordTable204);
            Add(-322507886, -322674230, keywordTable205);
            Add(-322507886, -322674193, keywordTable206);
            Add(-322507886, -322674407, keywordTable207);
            Add(-322507886, -322674426, keywordTable209);
            Add(-322507886, -322674399, keywordTable208);
            Add(-322507886, -322674354, keywordTable210);
            Add(-322507886, -322674316, keywordTable211);
            Add(-322507886, -322674333, keywordTable212);
            Add(-322507886, -322674549, keywordTable213);
            Add(-322507886, -322674515, keywordTable214);
            Add(-322507886, -322674487, keywordTable215);
            Add(-322507886, -322674454, keywordTable217);
            Add(-322507886, -322674675, keywordTable216);
            Add(-322507886, -322674636, keywordTable218);
            Add(-322507886, -322674595, keywordTable220);
            Add(-322507886, -322674586, keywordTable219);
            Add(-322507886, -322673788, keywordTable221);
            Add(-322507886, -322673747, keywordTable222);
            Add(-322507886, -322673710, keywordTable223);
            Add(-322507886, -322673678, keywordTable224);
            Add(-322507886, -322673897, keywordTable225);
            Add(-322507886, -322673918, keywordTable226);
            Add(-322507886, -322673873, keywordTable227);
            Add(-322507886, -322673834, keywordTable228);
            Add(-322507886, -322673854, keywordTable230);
            Add(-322507886, -322673821, keywordTable229);
            Add(-322507886, -322674027, keywordTable231);
            Add(-322507886, -322673989, keywordTable232);
            Add(-322507886, -322674011, keywordTable233);
            Add(-322507886, -322673969, keywordTable234);
            Add(-322507886, -322673927, keywordTable235);
            Add(-322507886, -322674147, keywordTable236);
            Add(-322507886, -322674176, keywordTable237);
            Add(-322507886, -322674132, keywordTable238);
            Add(-322507886, -322674086, keywordTable239);
            Add(-322507886, -322674105, keywordTable240);
            Add(-322507886, -322674062, keywordTable241);
            Add(-322507886, -322673255, keywordTable242);
            Add(-322507886, -322673241, keywordTable243);
            Add(-322507886, -322673161, keywordTable244);
            Add(-322507886, -322673384, keywordTable245);
            Add(-322507886, -322673356, keywordTable246);
            Add(-322507886, -322673318, keywordTable247);
            Add(-322507886, -322673332, keywordTable248);
            Add(-322507886, -322673281, keywordTable250);
            Add(-322507886, -322673309, keywordTable251);
            // Shared name key with schema -322666746, which pairs it with keywordTable010; here it
            // carries keywordTable249.
            Add(-322507886, -322506695, keywordTable249);
            Add(-322507886, -322673484, keywordTable252);
            Add(-322507886, -322673446, keywordTable253);
            Add(-322507886, -322673471, keywordTable254);
            Add(-322507886, -322673438, keywordTable255);
            Add(-322507886, -322526204, keywordTable256);
            Add(-322507886, -322673654, keywordTable257);
            // keywordTable038 through keywordTable061 follow here, and then the run picks up at
            // keywordTable258. keywordTable062 and keywordTable022 to keywordTable037 come later,
            // after keywordTable283. All of them belong to this schema key, while schema
            // -322666746 only uses tables up to keywordTable021.
            Add(-322507886, -322673629, keywordTable038);
            Add(-322507886, -322673593, keywordTable039);
            Add(-322507886, -322673561, keywordTable040);
            Add(-322507886, -322672751, keywordTable041);
            Add(-322507886, -322672711, keywordTable042);
            Add(-322507886, -322672735, keywordTable043);
            Add(-322507886, -322672695, keywordTable044);
            Add(-322507886, -322672665, keywordTable045);
            Add(-322507886, -322672895, keywordTable047);
            Add(-322507886, -322672812, keywordTable046);
            Add(-322507886, -322672776, keywordTable048);
            Add(-322507886, -322672799, keywordTable049);
            Add(-322507886, -322672963, keywordTable050);
            Add(-322507886, -322672930, keywordTable051);
            Add(-322507886, -322672958, keywordTable053);
            Add(-322507886, -322673128, keywordTable054);
            Add(-322507886, -322673104, keywordTable055);
            Add(-322507886, -322673078, keywordTable052);
            Add(-322507886, -322673038, keywordTable056);
            Add(-322507886, -322676326, keywordTable057);
            Add(-322507886, -322676351, keywordTable058);
            Add(-322507886, -322676264, keywordTable059);
            Add(-322507886, -322676285, keywordTable060);
            Add(-322507886, -322676453, keywordTable061);
            Add(-322507886, -322676480, keywordTable258);
            Add(-322507886, -322676430, keywordTable259);
            Add(-322507886, -322676448, keywordTable260);
            Add(-322507886, -322676399, keywordTable261);
            Add(-322507886, -322676366, keywordTable263);
            Add(-322507886, -322676590, keywordTable264);
            Add(-322507886, -322676565, keywordTable262);
            Add(-322507886, -322676526, keywordTable266);
            Add(-322507886, -322676492, keywordTable267);
            Add(-322507886, -322676711, keywordTable268);
            Add(-322507886, -322676679, keywordTable265);
            Add(-322507886, -322676703, keywordTable269);
            Add(-322507886, -322676668, keywordTable271);
            Add(-322507886, -322675811, keywordTable270);
            Add(-322507886, -322675779, keywordTable272);
            Add(-322507886, -322675746, keywordTable273);
            Add(-322507886, -322675715, keywordTable274);
            Add(-322507886, -322675948, keywordTable275);
            Add(-322507886, -322675920, keywordTable276);
            Add(-322507886, -322675887, keywordTable277);
            Add(-322507886, -322675843, keywordTable278);
            Add(-322507886, -322676065, keywordTable279);
            Add(-322507886, -322676039, keywordTable280);
            Add(-322507886, -322676023, keywordTable281);
            Add(-322507886, -322676000, keywordTable282);
            Add(-322507886, -322676168, keywordTable283);
            Add(-322507886, -322676179, keywordTable062);
            // keywordTable022 through keywordTable037 are registered here, after tables numbered
            // in the 250s and 280s. This is another place where the table number says nothing
            // about when an entry is registered.
            Add(-322507886, -322676129, keywordTable022);
            Add(-322507886, -322676109, keywordTable023);
            Add(-322507886, -322675316, keywordTable024);
            Add(-322507886, -322675287, keywordTable025);
            Add(-322507886, -322675260, keywordTable026);
            Add(-322507886, -322675220, keywordTable027);
            Add(-322507886, -322675443, keywordTable030);
            Add(-322507886, -322675406, keywordTable028);
            Add(-322507886, -322675423, keywordTable029);
            Add(-322507886, -322675339, keywordTable031);
            Add(-322507886, -322675560, keywordTable032);
            Add(-322507886, -322675531, keywordTable033);
            Add(-322507886, -322675491, keywordTable034);
            Add(-322507886, -322675519, keywordTable035);
            Add(-322507886, -322675477, keywordTable037);
            Add(-322507886, -322675693, keywordTable036);
            Add(-322507886, -322675650, keywordTable284);
            Add(-322507886, -322675674, keywordTable285);
            Add(-322507886, -322675634, keywordTable286);
            Add(-322507886, -322675596, keywordTable287);
            Add(-322507886, -322674796, keywordTable288);
            // -322666920 is shared with schema -322666746, which pairs it with keywordTable015;
            // here it maps to keywordTable289.
            Add(-322507886, -322666920, keywordTable289);
            Add(-322507886, -322674766, keywordTable290);
            Add(-322507886, -322674732, keywordTable292);
            Add(-322507886, -322674707, keywordTable293);
            Add(-322507886, -322674933, keywordTable291);
            Add(-322507886, -322674889, keywordTable294);
            Add(-322507886, -322674860, keywordTable296);
            Add(-322507886, -322674829, keywordTable297);
            Add(-322507886, -322675055, keywordTable298);
            Add(-322507886, -322675025, keywordTable300);
            Add(-322507886, -322674998, keywordTable299);
            Add(-322507886, -322674962, keywordTable295);
            Add(-322507886, -322675174, keywordTable301);
            Add(-322507886, -322675197, keywordTable302);
            Add(-322507886, -322675160, keywordTable303);
            Add(-322507886, -322675120, keywordTable304);
            Add(-322507886, -322675082, keywordTable306);
            Add(-322507886, -322678369, keywordTable307);
            Add(-322507886, -322678397, keywordTable308);
            Add(-322507886, -322678355, keywordTable305);
            Add(-322507886, -322678305, keywordTable309);
            Add(-322507886, -322678274, keywordTable310);
            Add(-322507886, -322678504, keywordTable312);
            Add(-322507886, -322678470, keywordTable311);
            Add(-322507886, -322678494, keywordTable313);
            Add(-322507886, -322678458, keywordTable315);
            Add(-322507886, -322678419, keywordTable314);
            Add(-322507886, -322678634, keywordTable316);
            Add(-322507886, -322678647, keywordTable317);
            Add(-322507886, -322678606, keywordTable319);
            Add(-322507886, -322678576, keywordTable318);
            Add(-322507886, -322678534, keywordTable320);
            Add(-322507886, -322678758, keywordTable321);
            Add(-322507886, -322678779, keywordTable322);
            Add(-322507886, -322678749, keywordTable323);
            Add(-322507886, -322678704, keywordTable324);
            Add(-322507886, -322678658, keywordTable326);
            Add(-322507886, -322678678, keywordTable325);
            Add(-322507886, -322677858, keywordTable327);
            Add(-322507886, -322677877, keywordTable328);
            // From here to the call with keywordTable359, the calls repeat the first 31 calls of
            // schema -322566374 key for key and table for table. Those names therefore get the
            // same keyword lists under both schemas. Editing one of those tables changes both
            // entries, since both calls pass the same field. Keep the two runs in step when adding
            // or removing a name.
            Add(-322507886, -322667044, keywordTable329);
            Add(-322507886, -322667062, keywordTable330);
            Add(-322507886, -322667020, keywordTable331);
            Add(-322507886, -322667038, keywordTable332);
            Add(-322507886, -322667245, keywordTable333);
            Add(-322507886, -322667263, keywordTable334);
            Add(-322507886, -322667219, keywordTable335);
            Add(-322507886, -322667178, keywordTable336);
            Add(-322507886, -322667198, keywordTable337);
            Add(-322507886, -322667151, keywordTable338);
            Add(-322507886, -322667362, keywordTable339);
            Add(-322507886, -322667377, keywordTable340);
            Add(-322507886, -322667333, keywordTable341);
            Add(-322507886, -322667350, keywordTable342);
            Add(-322507886, -322667305, keywordTable343);
            Add(-322507886, -322667267, keywordTable344);
            Add(-322507886, -322667286, keywordTable345);
            Add(-322507886, -322667495, keywordTable346);
            Add(-322507886, -322667516, keywordTable347);
            Add(-322507886, -322667470, keywordTable348);
            Add(-322507886, -322667486, keywordTable349);
            Add(-322507886, -322667437, keywordTable350);
            Add(-322507886, -322464285, keywordTable351);
            Add(-322507886, -322667455, keywordTable352);
            Add(-322507886, -322667411, keywordTable353);
            Add(-322507886, -322666597, keywordTable354);
            Add(-322507886, -322666620, keywordTable355);
            Add(-322507886, -322666573, keywordTable356);
            Add(-322507886, -322666591, keywordTable357);
            Add(-322507886, -322666547, keywordTable358);
            Add(-322507886, -322666505, keywordTable359);
            // keywordTable360 to keywordTable365 appear only under this schema. Schema -322566374
            // skips straight from keywordTable359 to keywordTable366.
            Add(-322507886, -322677830, keywordTable360);
            Add(-322507886, -322677849, keywordTable361);
            Add(-322507886, -322677774, keywordTable362);
            Add(-322507886, -322677985, keywordTable363);
            Add(-322507886, -322678009, keywordTable364);
            Add(-322507886, -322677972, keywordTable365);
            // These two calls repeat the last two calls of schema -322566374, which closes the
            // shared run.
            Add(-322507886, -322666524, keywordTable366);
            Add(-322507886, -322666729, keywordTable367);
            Add(-322507886, -322677925, keywordTable369);
            // -322670181 is also a name key under schema -322666746, with keywordTable018 there;
            // here it gets keywordTable368. keywordTable369 is registered just before it, one more
            // place where table numbers and call order diverge.
            Add(-322507886, -322670181, keywordTable368);
            Add(-322507886, -322677943, keywordTable370);
            Add(-322507886, -322677899, keywordTable371);
            Add(-322507886, -322678114, keywordTable372);
            Add(-322507886, -322678135, keywordTable373);
            Add(-322507886, -322678091, keywordTable374);
            Add(-322507886, -322678056, keywordTable375);
            Add(-322507886, -322678073, keywordTable377);
            Add(-322507886, -322678037, keywordTable376);
            Add(-322507886, -322678244, keywordTable378);
            Add(-322507886, -322678267, keywordTable380);
            Add(-322507886, -322678229, keywordTable379);
            Add(-322507886, -322529328, keywordTable381);
            Add(-322507886, -322678188, keywordTable382);
            Add(-322507886, -322678147, keywordTable383);
            Add(-322507886, -322678176, keywordTable384);
            Add(-322507886, -322677356, keywordTable385);
            // -322670113 repeats a name key from schema -322666746, where it carries
            // keywordTable021; here it carries keywordTable386.
            Add(-322507886, -322670113, keywordTable386);
            Add(-322507886, -322677371, keywordTable387);
            Add(-322507886, -322677325, keywordTable388);
            Add(-322507886, -322677289, keywordTable389);
            Add(-322507886, -322677256, keywordTable390);
            Add(-322507886, -322677486, keywordTable391);
            Add(-322507886, -322677450, keywordTable392);
            Add(-322507886, -322677412, keywordTable393);
            Add(-322507886, -322677436, keywordTable394);
            Add(-322507886, -322677402, keywordTable395);
            Add(-322507886, -322677622, keywordTable396);
            Add(-322507886, -322677579, keywordTable397);
            // This is the last registration, and keywordTable398 is the highest table number used.
            // A new entry must be added above the return to be part of the result.
            Add(-322507886, -322677554, keywordTable398);

            // Reads Contexts from the same local variable that every Add call passed by ref.
            // Whatever AddContextWithItems did to the accumulator across all 431 registrations is
            // therefore reflected in what is returned.
            return accumulator.Contexts;
        }
    }
}
