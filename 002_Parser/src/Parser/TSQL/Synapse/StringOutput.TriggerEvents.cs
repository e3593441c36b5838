/*
 * Writes the keyword for a trigger's firing event into the generated script. WriteTriggerEventType
 * reads the event type from the TriggerEvent2 it receives and selects exactly one case of a single
 * switch. That case fetches its text through StringResolver.GetString using a fixed integer key,
 * and the result goes to Out once. Group events and each of their member events have separate
 * keys, so a group and its members never share text. An event type with no case reaches the
 * default branch and throws before Out is called, so this method writes nothing for it.
 */
using System;
using Parser.Base;
using Parser.TSQL.Base;

namespace Parser.TSQL.Synapse
{
    public partial class StringOutput : BaseStringOutput
    {
        /// <summary>
        /// Private, so it is called only from other members of StringOutput. It writes only the
        /// event keyword; anything around it in the statement is left to the caller. Precondition:
        /// the event type must be one of the TriggerEventType values listed below, or the call
        /// throws instead of writing. The method keeps nothing of its own between calls, so two
        /// calls with the same event produce the same Out call twice.
        /// </summary>
        private void WriteTriggerEventType(TriggerEvent2 a)
        {
            // strx is declared without a value. C# definite assignment requires every path that
            // reaches Out to have set it. A new case that breaks without assigning strx therefore
            // fails to compile, rather than writing stale or empty text.
            string strx;
            // GetEventType is read once here to pick the branch. A C# switch on an enum compares
            // the value exactly against each label, labels must be distinct, and one case cannot
            // fall through into the next. So the order of the cases below never changes which one
            // matches, and listing a value twice is a compile error.
            switch (a.GetEventType())
            {
                // Every case follows the same two steps: assign strx from StringResolver.GetString
                // with that case's key, then break. For example, with AlterServerConfiguration
                // control lands here, strx becomes the string returned for key -322471101, break
                // leaves the switch, and Out receives that string.
                case TriggerEventType.AlterServerConfiguration:
                    strx = StringResolver.GetString(-322471101);
                    break;
                // Group labels such as DdlEvents and DdlDatabaseLevelEvents are each written as
                // one keyword. The switch never expands a group into the member cases listed after
                // it. If DdlEvents arrives, only the text for key -322471072 is written, not the
                // keywords of any member events.
                case TriggerEventType.DdlEvents:
                    strx = StringResolver.GetString(-322471072);
                    break;
                case TriggerEventType.DdlDatabaseLevelEvents:
                    strx = StringResolver.GetString(-322471279);
                    break;
                // Cases are laid out as a group label followed by its Alter, Create and Drop
                // members. The layout only aids reading. A new event can go anywhere in the
                // switch, as long as its label is not already used and it gets a key of its own.
                case TriggerEventType.DdlAssemblyEvents:
                    strx = StringResolver.GetString(-322471247);
                    break;
                case TriggerEventType.AlterAssembly:
                    strx = StringResolver.GetString(-322471209);
                    break;
                case TriggerEventType.CreateAssembly:
                    strx = StringResolver.GetString(-322471232);
                    break;
                case TriggerEventType.DropAssembly:
                    strx = StringResolver.GetString(-322471190);
                    break;
                // DdlDatabaseSecurityEvents is followed by the groups for application roles,
                // asymmetric keys, authorization, certificates, signatures, audit specifications,
                // encryption keys, Gdr, master keys, roles, schemas, symmetric keys and users.
                // Each is mapped exactly like any other case.
                case TriggerEventType.DdlDatabaseSecurityEvents:
                    strx = StringResolver.GetString(-322471402);
                    break;
                case TriggerEventType.DdlApplicationRoleEvents:
                    strx = StringResolver.GetString(-322471371);
                    break;
                case TriggerEventType.AlterApplicationRole:
                    strx = StringResolver.GetString(-322471341);
                    break;
                case TriggerEventType.CreateApplicationRole:
                    strx = StringResolver.GetString(-322471308);
                    break;
                case TriggerEventType.DropApplicationRole:
                    strx = StringResolver.GetString(-322470506);
                    break;
                case TriggerEventType.DdlAsymmetricKeyEvents:
                    strx = StringResolver.GetString(-322470470);
                    break;
                case TriggerEventType.AlterAsymmetricKey:
                    strx = StringResolver.GetString(-322470438);
                    break;
                case TriggerEventType.CreateAsymmetricKey:
                    strx = StringResolver.GetString(-322470463);
                    break;
                case TriggerEventType.DropAsymmetricKey:
                    strx = StringResolver.GetString(-322470427);
                    break;
                // DdlAuthorizationDatabaseEvents has only one member case,
                // AlterAuthorizationDatabase. A group can therefore have any number of member
                // cases, including a single one.
                case TriggerEventType.DdlAuthorizationDatabaseEvents:
                    strx = StringResolver.GetString(-322470645);
                    break;
                case TriggerEventType.AlterAuthorizationDatabase:
                    strx = StringResolver.GetString(-322470621);
                    break;
                case TriggerEventType.DdlCertificateEvents:
                    strx = StringResolver.GetString(-322470530);
                    break;
                case TriggerEventType.AlterCertificate:
                    strx = StringResolver.GetString(-322470557);
                    break;
                case TriggerEventType.CreateCertificate:
                    strx = StringResolver.GetString(-322470773);
                    break;
                case TriggerEventType.DropCertificate:
                    strx = StringResolver.GetString(-322470736);
                    break;
                case TriggerEventType.DdlCryptoSignatureEvents:
                    strx = StringResolver.GetString(-322470693);
                    break;
                // AddSignature, AddSignatureSchemaObject, DropSignature and
                // DropSignatureSchemaObject are four distinct enum values with four distinct keys.
                // When editing, none of them may take another's key. Nothing checks a key against
                // its case, so a swap would silently write the wrong keyword.
                case TriggerEventType.AddSignature:
                    strx = StringResolver.GetString(-322470663);
                    break;
                case TriggerEventType.AddSignatureSchemaObject:
                    strx = StringResolver.GetString(-322470683);
                    break;
                case TriggerEventType.DropSignature:
                    strx = StringResolver.GetString(-322470909);
                    break;
                case TriggerEventType.DropSignatureSchemaObject:
                    strx = StringResolver.GetString(-322470868);
                    break;
                // The database audit specification group and the server audit specification group
                // further down use entirely separate keys. An edit to one does not carry over to
                // the other; both have to be changed if both should change.
                case TriggerEventType.DdlDatabaseAuditSpecificationEvents:
                    strx = StringResolver.GetString(-322470837);
                    break;
                case TriggerEventType.AlterDatabaseAuditSpecification:
                    strx = StringResolver.GetString(-322469987);
                    break;
                case TriggerEventType.CreateDatabaseAuditSpecification:
                    strx = StringResolver.GetString(-322469966);
                    break;
                case TriggerEventType.DropDatabaseAuditSpecification:
                    strx = StringResolver.GetString(-322469944);
                    break;
                case TriggerEventType.DdlDatabaseEncryptionKeyEvents:
                    strx = StringResolver.GetString(-322469920);
                    break;
                case TriggerEventType.AlterDatabaseEncryptionKey:
                    strx = StringResolver.GetString(-322470087);
                    break;
                case TriggerEventType.CreateDatabaseEncryptionKey:
                    strx = StringResolver.GetString(-322470059);
                    break;
                case TriggerEventType.DropDatabaseEncryptionKey:
                    strx = StringResolver.GetString(-322470034);
                    break;
                // DdlGdrDatabaseEvents covers DenyDatabase, GrantDatabase and RevokeDatabase. The
                // server-level DdlGdrServerEvents further down has its own DenyServer, GrantServer
                // and RevokeServer cases with different keys. The database and server variants
                // never share text, even though their names differ only in the suffix.
                case TriggerEventType.DdlGdrDatabaseEvents:
                    strx = StringResolver.GetString(-322470259);
                    break;
                case TriggerEventType.DenyDatabase:
                    strx = StringResolver.GetString(-322470225);
                    break;
                case TriggerEventType.GrantDatabase:
                    strx = StringResolver.GetString(-322470181);
                    break;
                case TriggerEventType.RevokeDatabase:
                    strx = StringResolver.GetString(-322470204);
                    break;
                case TriggerEventType.DdlMasterKeyEvents:
                    strx = StringResolver.GetString(-322470162);
                    break;
                case TriggerEventType.AlterMasterKey:
                    strx = StringResolver.GetString(-322470382);
                    break;
                case TriggerEventType.CreateMasterKey:
                    strx = StringResolver.GetString(-322470339);
                    break;
                case TriggerEventType.DropMasterKey:
                    strx = StringResolver.GetString(-322470363);
                    break;
                // The role group has five members. AddRoleMember and DropRoleMember sit beside
                // AlterRole, CreateRole and DropRole. DropRole uses key -322473538 and
                // DropRoleMember uses -322473554. Exchanging them would compile and run, but each
                // event would then write the other's keyword.
                case TriggerEventType.DdlRoleEvents:
                    strx = StringResolver.GetString(-322470321);
                    break;
                case TriggerEventType.AddRoleMember:
                    strx = StringResolver.GetString(-322470279);
                    break;
                case TriggerEventType.AlterRole:
                    strx = StringResolver.GetString(-322470301);
                    break;
                case TriggerEventType.CreateRole:
                    strx = StringResolver.GetString(-322473584);
                    break;
                case TriggerEventType.DropRole:
                    strx = StringResolver.GetString(-322473538);
                    break;
                case TriggerEventType.DropRoleMember:
                    strx = StringResolver.GetString(-322473554);
                    break;
                // The schema group follows the usual pattern: DdlSchemaEvents, then AlterSchema,
                // CreateSchema and DropSchema, each with its own key.
                case TriggerEventType.DdlSchemaEvents:
                    strx = StringResolver.GetString(-322473511);
                    break;
                case TriggerEventType.AlterSchema:
                    strx = StringResolver.GetString(-322473535);
                    break;
                case TriggerEventType.CreateSchema:
                    strx = StringResolver.GetString(-322473492);
                    break;
                case TriggerEventType.DropSchema:
                    strx = StringResolver.GetString(-322473704);
                    break;
                case TriggerEventType.DdlSymmetricKeyEvents:
                    strx = StringResolver.GetString(-322473722);
                    break;
                case TriggerEventType.AlterSymmetricKey:
                    strx = StringResolver.GetString(-322473687);
                    break;
                case TriggerEventType.CreateSymmetricKey:
                    strx = StringResolver.GetString(-322473649);
                    break;
                case TriggerEventType.DropSymmetricKey:
                    strx = StringResolver.GetString(-322473614);
                    break;
                // The user group is the last of the database-security run. The cases after it move
                // on to the object groups: defaults, event notifications, extended properties,
                // fulltext, functions, partitions and so on.
                case TriggerEventType.DdlUserEvents:
                    strx = StringResolver.GetString(-322473829);
                    break;
                case TriggerEventType.AlterUser:
                    strx = StringResolver.GetString(-322473851);
                    break;
                case TriggerEventType.CreateUser:
                    strx = StringResolver.GetString(-322473806);
                    break;
                case TriggerEventType.DropUser:
                    strx = StringResolver.GetString(-322473824);
                    break;
                // DdlDefaultEvents has four members: BindDefault, CreateDefault, DropDefault and
                // UnbindDefault. DdlRuleEvents further down has the same shape with BindRule and
                // UnbindRule. Bind and Unbind are separate values with separate keys, not variants
                // of Create and Drop.
                case TriggerEventType.DdlDefaultEvents:
                    strx = StringResolver.GetString(-322473776);
                    break;
                case TriggerEventType.BindDefault:
                    strx = StringResolver.GetString(-322473735);
                    break;
                case TriggerEventType.CreateDefault:
                    strx = StringResolver.GetString(-322473756);
                    break;
                case TriggerEventType.DropDefault:
                    strx = StringResolver.GetString(-322473967);
                    break;
                case TriggerEventType.UnbindDefault:
                    strx = StringResolver.GetString(-322473924);
                    break;
                // The event notification group has no Alter member, only CreateEventNotification
                // and DropEventNotification. An AlterEventNotification value, if the enum had one,
                // would fall to the default branch and throw.
                case TriggerEventType.DdlEventNotificationEvents:
                    strx = StringResolver.GetString(-322473943);
                    break;
                case TriggerEventType.CreateEventNotification:
                    strx = StringResolver.GetString(-322473915);
                    break;
                case TriggerEventType.DropEventNotification:
                    strx = StringResolver.GetString(-322473883);
                    break;
                case TriggerEventType.DdlExtendedPropertyEvents:
                    strx = StringResolver.GetString(-322473081);
                    break;
                case TriggerEventType.AlterExtendedProperty:
                    strx = StringResolver.GetString(-322473054);
                    break;
                case TriggerEventType.CreateExtendedProperty:
                    strx = StringResolver.GetString(-322473020);
                    break;
                case TriggerEventType.DropExtendedProperty:
                    strx = StringResolver.GetString(-322472985);
                    break;
                // The fulltext catalog and fulltext stoplist groups are separate from the fulltext
                // index events. AlterFulltextIndex, CreateFulltextIndex and DropFulltextIndex are
                // handled under DdlIndexEvents further down.
                case TriggerEventType.DdlFulltextCatalogEvents:
                    strx = StringResolver.GetString(-322473208);
                    break;
                case TriggerEventType.AlterFulltextCatalog:
                    strx = StringResolver.GetString(-322473178);
                    break;
                case TriggerEventType.CreateFulltextCatalog:
                    strx = StringResolver.GetString(-322473141);
                    break;
                case TriggerEventType.DropFulltextCatalog:
                    strx = StringResolver.GetString(-322473107);
                    break;
                case TriggerEventType.DdlFulltextStoplistEvents:
                    strx = StringResolver.GetString(-322473327);
                    break;
                case TriggerEventType.AlterFulltextStoplist:
                    strx = StringResolver.GetString(-322473300);
                    break;
                case TriggerEventType.CreateFulltextStoplist:
                    strx = StringResolver.GetString(-322473266);
                    break;
                case TriggerEventType.DropFulltextStoplist:
                    strx = StringResolver.GetString(-322473231);
                    break;
                case TriggerEventType.DdlFunctionEvents:
                    strx = StringResolver.GetString(-322473454);
                    break;
                case TriggerEventType.AlterFunction:
                    strx = StringResolver.GetString(-322473416);
                    break;
                case TriggerEventType.CreateFunction:
                    strx = StringResolver.GetString(-322473435);
                    break;
                case TriggerEventType.DropFunction:
                    strx = StringResolver.GetString(-322473393);
                    break;
                // DdlPartitionEvents has its own case and key (-322473349) and is listed just
                // before DdlPartitionFunctionEvents and DdlPartitionSchemeEvents. All three group
                // labels are written as separate keywords; none is turned into another.
                case TriggerEventType.DdlPartitionEvents:
                    strx = StringResolver.GetString(-322473349);
                    break;
                case TriggerEventType.DdlPartitionFunctionEvents:
                    strx = StringResolver.GetString(-322472546);
                    break;
                case TriggerEventType.AlterPartitionFunction:
                    strx = StringResolver.GetString(-322472518);
                    break;
                case TriggerEventType.CreatePartitionFunction:
                    strx = StringResolver.GetString(-322472483);
                    break;
                case TriggerEventType.DropPartitionFunction:
                    strx = StringResolver.GetString(-322472451);
                    break;
                case TriggerEventType.DdlPartitionSchemeEvents:
                    strx = StringResolver.GetString(-322472673);
                    break;
                case TriggerEventType.AlterPartitionScheme:
                    strx = StringResolver.GetString(-322472643);
                    break;
                case TriggerEventType.CreatePartitionScheme:
                    strx = StringResolver.GetString(-322472610);
                    break;
                case TriggerEventType.DropPartitionScheme:
                    strx = StringResolver.GetString(-322472640);
                    break;
                // The plan guide, procedure and rule groups each keep the group-then-members
                // layout. Only the rule group adds Bind and Unbind members beyond Create and Drop.
                case TriggerEventType.DdlPlanGuideEvents:
                    strx = StringResolver.GetString(-322472604);
                    break;
                case TriggerEventType.AlterPlanGuide:
                    strx = StringResolver.GetString(-322472824);
                    break;
                case TriggerEventType.CreatePlanGuide:
                    strx = StringResolver.GetString(-322472781);
                    break;
                case TriggerEventType.DropPlanGuide:
                    strx = StringResolver.GetString(-322472741);
                    break;
                case TriggerEventType.DdlProcedureEvents:
                    strx = StringResolver.GetString(-322472763);
                    break;
                case TriggerEventType.AlterProcedure:
                    strx = StringResolver.GetString(-322472728);
                    break;
                case TriggerEventType.CreateProcedure:
                    strx = StringResolver.GetString(-322472942);
                    break;
                case TriggerEventType.DropProcedure:
                    strx = StringResolver.GetString(-322472899);
                    break;
                case TriggerEventType.DdlRuleEvents:
                    strx = StringResolver.GetString(-322472922);
                    break;
                case TriggerEventType.BindRule:
                    strx = StringResolver.GetString(-322472880);
                    break;
                case TriggerEventType.CreateRule:
                    strx = StringResolver.GetString(-322472896);
                    break;
                case TriggerEventType.DropRule:
                    strx = StringResolver.GetString(-322472850);
                    break;
                case TriggerEventType.UnbindRule:
                    strx = StringResolver.GetString(-322472034);
                    break;
                // The search property list group, like the other groups, has its own label and
                // Alter, Create and Drop members with four separate keys.
                case TriggerEventType.DdlSearchPropertyListEvents:
                    strx = StringResolver.GetString(-322472052);
                    break;
                case TriggerEventType.AlterSearchPropertyList:
                    strx = StringResolver.GetString(-322472026);
                    break;
                case TriggerEventType.CreateSearchPropertyList:
                    strx = StringResolver.GetString(-322471993);
                    break;
                case TriggerEventType.DropSearchPropertyList:
                    strx = StringResolver.GetString(-322471963);
                    break;
                // DdlSequenceEvents and its AlterSequence, CreateSequence and DropSequence members
                // are distinct from CreateSequenceEvents near the end of the switch. That later
                // case is its own enum value with its own key.
                case TriggerEventType.DdlSequenceEvents:
                    strx = StringResolver.GetString(-322472187);
                    break;
                case TriggerEventType.AlterSequence:
                    strx = StringResolver.GetString(-322472149);
                    break;
                case TriggerEventType.CreateSequence:
                    strx = StringResolver.GetString(-322472108);
                    break;
                case TriggerEventType.DropSequence:
                    strx = StringResolver.GetString(-322472066);
                    break;
                // DdlSsbEvents is followed by the broker priority, contract, message type, queue,
                // remote service binding, route and service groups. Each group's label and members
                // have their own keys.
                case TriggerEventType.DdlSsbEvents:
                    strx = StringResolver.GetString(-322472086);
                    break;
                case TriggerEventType.DdlBrokerPriorityEvents:
                    strx = StringResolver.GetString(-322472297);
                    break;
                case TriggerEventType.AlterBrokerPriority:
                    strx = StringResolver.GetString(-322472268);
                    break;
                case TriggerEventType.CreateBrokerPriority:
                    strx = StringResolver.GetString(-322472232);
                    break;
                case TriggerEventType.DropBrokerPriority:
                    strx = StringResolver.GetString(-322472195);
                    break;
                // The contract group has only CreateContract and DropContract. No alter case
                // exists here, so such a value would reach the default branch.
                case TriggerEventType.DdlContractEvents:
                    strx = StringResolver.GetString(-322472224);
                    break;
                case TriggerEventType.CreateContract:
                    strx = StringResolver.GetString(-322472442);
                    break;
                case TriggerEventType.DropContract:
                    strx = StringResolver.GetString(-322472400);
                    break;
                case TriggerEventType.DdlMessageTypeEvents:
                    strx = StringResolver.GetString(-322472356);
                    break;
                case TriggerEventType.AlterMessageType:
                    strx = StringResolver.GetString(-322472322);
                    break;
                case TriggerEventType.CreateMessageType:
                    strx = StringResolver.GetString(-322472345);
                    break;
                case TriggerEventType.DropMessageType:
                    strx = StringResolver.GetString(-322475635);
                    break;
                case TriggerEventType.DdlQueueEvents:
                    strx = StringResolver.GetString(-322475595);
                    break;
                case TriggerEventType.AlterQueue:
                    strx = StringResolver.GetString(-322475556);
                    break;
                case TriggerEventType.CreateQueue:
                    strx = StringResolver.GetString(-322475574);
                    break;
                case TriggerEventType.DropQueue:
                    strx = StringResolver.GetString(-322475527);
                    break;
                case TriggerEventType.DdlRemoteServiceBindingEvents:
                    strx = StringResolver.GetString(-322475546);
                    break;
                case TriggerEventType.AlterRemoteServiceBinding:
                    strx = StringResolver.GetString(-322475714);
                    break;
                case TriggerEventType.CreateRemoteServiceBinding:
                    strx = StringResolver.GetString(-322475683);
                    break;
                case TriggerEventType.DropRemoteServiceBinding:
                    strx = StringResolver.GetString(-322475655);
                    break;
                case TriggerEventType.DdlRouteEvents:
                    strx = StringResolver.GetString(-322475881);
                    break;
                case TriggerEventType.AlterRoute:
                    strx = StringResolver.GetString(-322475842);
                    break;
                case TriggerEventType.CreateRoute:
                    strx = StringResolver.GetString(-322475860);
                    break;
                case TriggerEventType.DropRoute:
                    strx = StringResolver.GetString(-322475813);
                    break;
                case TriggerEventType.DdlServiceEvents:
                    strx = StringResolver.GetString(-322475832);
                    break;
                case TriggerEventType.AlterService:
                    strx = StringResolver.GetString(-322475791);
                    break;
                case TriggerEventType.CreateService:
                    strx = StringResolver.GetString(-322476003);
                    break;
                case TriggerEventType.DropService:
                    strx = StringResolver.GetString(-322476026);
                    break;
                // The synonym group, like the contract group, has only Create and Drop members.
                case TriggerEventType.DdlSynonymEvents:
                    strx = StringResolver.GetString(-322475979);
                    break;
                case TriggerEventType.CreateSynonym:
                    strx = StringResolver.GetString(-322475942);
                    break;
                case TriggerEventType.DropSynonym:
                    strx = StringResolver.GetString(-322475961);
                    break;
                // DdlTableViewEvents is followed by the index, statistics, table and view groups.
                // The trigger and type groups come after those.
                case TriggerEventType.DdlTableViewEvents:
                    strx = StringResolver.GetString(-322475918);
                    break;
                // DdlIndexEvents covers the plain index cases as well as AlterFulltextIndex,
                // CreateFulltextIndex, DropFulltextIndex, CreateSpatialIndex and CreateXmlIndex.
                // Each of these has its own key, so the specialized index events never collapse
                // onto CreateIndex or DropIndex.
                case TriggerEventType.DdlIndexEvents:
                    strx = StringResolver.GetString(-322475114);
                    break;
                case TriggerEventType.AlterFulltextIndex:
                    strx = StringResolver.GetString(-322475135);
                    break;
                case TriggerEventType.AlterIndex:
                    strx = StringResolver.GetString(-322475100);
                    break;
                case TriggerEventType.CreateFulltextIndex:
                    strx = StringResolver.GetString(-322475054);
                    break;
                case TriggerEventType.CreateIndex:
                    strx = StringResolver.GetString(-322475018);
                    break;
                case TriggerEventType.CreateSpatialIndex:
                    strx = StringResolver.GetString(-322475035);
                    break;
                case TriggerEventType.CreateXmlIndex:
                    strx = StringResolver.GetString(-322475256);
                    break;
                case TriggerEventType.DropFulltextIndex:
                    strx = StringResolver.GetString(-322475213);
                    break;
                case TriggerEventType.DropIndex:
                    strx = StringResolver.GetString(-322475175);
                    break;
                // The statistics group has CreateStatistics, DropStatistics and UpdateStatistics.
                // UpdateStatistics takes the place an Alter member has in other groups.
                case TriggerEventType.DdlStatisticsEvents:
                    strx = StringResolver.GetString(-322475194);
                    break;
                case TriggerEventType.CreateStatistics:
                    strx = StringResolver.GetString(-322475158);
                    break;
                case TriggerEventType.DropStatistics:
                    strx = StringResolver.GetString(-322475374);
                    break;
                case TriggerEventType.UpdateStatistics:
                    strx = StringResolver.GetString(-322475332);
                    break;
                case TriggerEventType.DdlTableEvents:
                    strx = StringResolver.GetString(-322475356);
                    break;
                case TriggerEventType.AlterTable:
                    strx = StringResolver.GetString(-322475313);
                    break;
                case TriggerEventType.CreateTable:
                    strx = StringResolver.GetString(-322475267);
                    break;
                case TriggerEventType.DropTable:
                    strx = StringResolver.GetString(-322475288);
                    break;
                case TriggerEventType.DdlViewEvents:
                    strx = StringResolver.GetString(-322475495);
                    break;
                case TriggerEventType.AlterView:
                    strx = StringResolver.GetString(-322475517);
                    break;
                case TriggerEventType.CreateView:
                    strx = StringResolver.GetString(-322475472);
                    break;
                case TriggerEventType.DropView:
                    strx = StringResolver.GetString(-322475426);
                    break;
                // The trigger group is handled like any other object group. Its keywords come from
                // keys -322475442 (group), -322475401 (alter), -322475421 (create) and -322474612
                // (drop).
                case TriggerEventType.DdlTriggerEvents:
                    strx = StringResolver.GetString(-322475442);
                    break;
                case TriggerEventType.AlterTrigger:
                    strx = StringResolver.GetString(-322475401);
                    break;
                case TriggerEventType.CreateTrigger:
                    strx = StringResolver.GetString(-322475421);
                    break;
                case TriggerEventType.DropTrigger:
                    strx = StringResolver.GetString(-322474612);
                    break;
                // The type group has only CreateType and DropType.
                case TriggerEventType.DdlTypeEvents:
                    strx = StringResolver.GetString(-322474565);
                    break;
                case TriggerEventType.CreateType:
                    strx = StringResolver.GetString(-322474587);
                    break;
                case TriggerEventType.DropType:
                    strx = StringResolver.GetString(-322474541);
                    break;
                // The XML schema collection group ends the database object groups listed here. The
                // next entries are Rename and then the server-level groups.
                case TriggerEventType.DdlXmlSchemaCollectionEvents:
                    strx = StringResolver.GetString(-322474557);
                    break;
                case TriggerEventType.AlterXmlSchemaCollection:
                    strx = StringResolver.GetString(-322474726);
                    break;
                case TriggerEventType.CreateXmlSchemaCollection:
                    strx = StringResolver.GetString(-322474696);
                    break;
                case TriggerEventType.DropXmlSchemaCollection:
                    strx = StringResolver.GetString(-322474665);
                    break;
                // Rename stands alone, with no group label before it. It maps directly to key
                // -322474636.
                case TriggerEventType.Rename:
                    strx = StringResolver.GetString(-322474636);
                    break;
                // DdlServerLevelEvents begins the server-level part of the switch. AlterInstance
                // follows it directly as a member, before the availability group cases.
                case TriggerEventType.DdlServerLevelEvents:
                    strx = StringResolver.GetString(-322474647);
                    break;
                case TriggerEventType.AlterInstance:
                    strx = StringResolver.GetString(-322474869);
                    break;
                case TriggerEventType.DdlAvailabilityGroupEvents:
                    strx = StringResolver.GetString(-322474828);
                    break;
                case TriggerEventType.AlterAvailabilityGroup:
                    strx = StringResolver.GetString(-322474800);
                    break;
                case TriggerEventType.CreateAvailabilityGroup:
                    strx = StringResolver.GetString(-322474765);
                    break;
                case TriggerEventType.DropAvailabilityGroup:
                    strx = StringResolver.GetString(-322474989);
                    break;
                // DdlDatabaseEvents with AlterDatabase, CreateDatabase and DropDatabase sits in
                // the server-level part. It is a different value from DdlDatabaseLevelEvents near
                // the top, and each has its own key.
                case TriggerEventType.DdlDatabaseEvents:
                    strx = StringResolver.GetString(-322474955);
                    break;
                case TriggerEventType.AlterDatabase:
                    strx = StringResolver.GetString(-322474917);
                    break;
                case TriggerEventType.CreateDatabase:
                    strx = StringResolver.GetString(-322474940);
                    break;
                case TriggerEventType.DropDatabase:
                    strx = StringResolver.GetString(-322474898);
                    break;
                case TriggerEventType.DdlEndpointEvents:
                    strx = StringResolver.GetString(-322474086);
                    break;
                case TriggerEventType.AlterEndpoint:
                    strx = StringResolver.GetString(-322474112);
                    break;
                case TriggerEventType.CreateEndpoint:
                    strx = StringResolver.GetString(-322474067);
                    break;
                case TriggerEventType.DropEndpoint:
                    strx = StringResolver.GetString(-322474025);
                    break;
                case TriggerEventType.DdlEventSessionEvents:
                    strx = StringResolver.GetString(-322474045);
                    break;
                case TriggerEventType.AlterEventSession:
                    strx = StringResolver.GetString(-322474014);
                    break;
                case TriggerEventType.CreateEventSession:
                    strx = StringResolver.GetString(-322474232);
                    break;
                case TriggerEventType.DropEventSession:
                    strx = StringResolver.GetString(-322474193);
                    break;
                case TriggerEventType.DdlExtendedProcedureEvents:
                    strx = StringResolver.GetString(-322474156);
                    break;
                case TriggerEventType.CreateExtendedProcedure:
                    strx = StringResolver.GetString(-322474128);
                    break;
                case TriggerEventType.DropExtendedProcedure:
                    strx = StringResolver.GetString(-322474352);
                    break;
                // Within the linked server cases, the DdlLinkedServerLoginEvents group and its two
                // members sit between CreateLinkedServer and DropLinkedServer. Order has no effect
                // on matching, so DropLinkedServer still resolves to its own key, -322474373.
                case TriggerEventType.DdlLinkedServerEvents:
                    strx = StringResolver.GetString(-322474318);
                    break;
                case TriggerEventType.AlterLinkedServer:
                    strx = StringResolver.GetString(-322474283);
                    break;
                case TriggerEventType.CreateLinkedServer:
                    strx = StringResolver.GetString(-322474245);
                    break;
                case TriggerEventType.DdlLinkedServerLoginEvents:
                    strx = StringResolver.GetString(-322474466);
                    break;
                case TriggerEventType.CreateLinkedServerLogin:
                    strx = StringResolver.GetString(-322474437);
                    break;
                case TriggerEventType.DropLinkedServerLogin:
                    strx = StringResolver.GetString(-322474408);
                    break;
                case TriggerEventType.DropLinkedServer:
                    strx = StringResolver.GetString(-322474373);
                    break;
                case TriggerEventType.DdlMessageEvents:
                    strx = StringResolver.GetString(-322474400);
                    break;
                case TriggerEventType.AlterMessage:
                    strx = StringResolver.GetString(-322477687);
                    break;
                case TriggerEventType.CreateMessage:
                    strx = StringResolver.GetString(-322477643);
                    break;
                case TriggerEventType.DropMessage:
                    strx = StringResolver.GetString(-322477602);
                    break;
                case TriggerEventType.DdlRemoteServerEvents:
                    strx = StringResolver.GetString(-322477619);
                    break;
                case TriggerEventType.AlterRemoteServer:
                    strx = StringResolver.GetString(-322477588);
                    break;
                case TriggerEventType.CreateRemoteServer:
                    strx = StringResolver.GetString(-322477806);
                    break;
                case TriggerEventType.DropRemoteServer:
                    strx = StringResolver.GetString(-322477767);
                    break;
                // Under DdlResourceGovernorEvents are AlterResourceGovernorConfig and two
                // sub-groups, DdlResourcePool and DdlWorkloadGroup. The sub-groups lack the Events
                // suffix in their names but are written like any other group label.
                case TriggerEventType.DdlResourceGovernorEvents:
                    strx = StringResolver.GetString(-322477730);
                    break;
                case TriggerEventType.AlterResourceGovernorConfig:
                    strx = StringResolver.GetString(-322477699);
                    break;
                case TriggerEventType.DdlResourcePool:
                    strx = StringResolver.GetString(-322477930);
                    break;
                case TriggerEventType.AlterResourcePool:
                    strx = StringResolver.GetString(-322477890);
                    break;
                case TriggerEventType.CreateResourcePool:
                    strx = StringResolver.GetString(-322477916);
                    break;
                case TriggerEventType.DropResourcePool:
                    strx = StringResolver.GetString(-322477877);
                    break;
                case TriggerEventType.DdlWorkloadGroup:
                    strx = StringResolver.GetString(-322477840);
                    break;
                case TriggerEventType.AlterWorkloadGroup:
                    strx = StringResolver.GetString(-322478055);
                    break;
                case TriggerEventType.CreateWorkloadGroup:
                    strx = StringResolver.GetString(-322478020);
                    break;
                case TriggerEventType.DropWorkloadGroup:
                    strx = StringResolver.GetString(-322478048);
                    break;
                // DdlServerSecurityEvents starts the server security run. Its cases include
                // AddServerRoleMember, AlterServerRole and CreateServerRole, followed by the
                // authorization, credential, cryptographic provider, Gdr, login, audit and service
                // master key groups.
                case TriggerEventType.DdlServerSecurityEvents:
                    strx = StringResolver.GetString(-322478010);
                    break;
                case TriggerEventType.AddServerRoleMember:
                    strx = StringResolver.GetString(-322477977);
                    break;
                case TriggerEventType.AlterServerRole:
                    strx = StringResolver.GetString(-322477176);
                    break;
                case TriggerEventType.CreateServerRole:
                    strx = StringResolver.GetString(-322477136);
                    break;
                case TriggerEventType.DdlAuthorizationServerEvents:
                    strx = StringResolver.GetString(-322477095);
                    break;
                case TriggerEventType.AlterAuthorizationServer:
                    strx = StringResolver.GetString(-322477069);
                    break;
                // The credential and cryptographic provider groups each have Alter, Create and
                // Drop members. Every one of those values resolves to a key of its own.
                case TriggerEventType.DdlCredentialEvents:
                    strx = StringResolver.GetString(-322477296);
                    break;
                case TriggerEventType.AlterCredential:
                    strx = StringResolver.GetString(-322477260);
                    break;
                case TriggerEventType.CreateCredential:
                    strx = StringResolver.GetString(-322477217);
                    break;
                case TriggerEventType.DropCredential:
                    strx = StringResolver.GetString(-322477241);
                    break;
                case TriggerEventType.DdlCryptographicProviderEvents:
                    strx = StringResolver.GetString(-322477199);
                    break;
                case TriggerEventType.AlterCryptographicProvider:
                    strx = StringResolver.GetString(-322477431);
                    break;
                case TriggerEventType.CreateCryptographicProvider:
                    strx = StringResolver.GetString(-322477404);
                    break;
                case TriggerEventType.DropCryptographicProvider:
                    strx = StringResolver.GetString(-322477376);
                    break;
                case TriggerEventType.DdlGdrServerEvents:
                    strx = StringResolver.GetString(-322477538);
                    break;
                case TriggerEventType.DenyServer:
                    strx = StringResolver.GetString(-322477566);
                    break;
                case TriggerEventType.GrantServer:
                    strx = StringResolver.GetString(-322477520);
                    break;
                case TriggerEventType.RevokeServer:
                    strx = StringResolver.GetString(-322477473);
                    break;
                // The login group follows the usual pattern. AlterLogin, CreateLogin and DropLogin
                // each have a separate key under DdlLoginEvents.
                case TriggerEventType.DdlLoginEvents:
                    strx = StringResolver.GetString(-322477493);
                    break;
                case TriggerEventType.AlterLogin:
                    strx = StringResolver.GetString(-322477454);
                    break;
                case TriggerEventType.CreateLogin:
                    strx = StringResolver.GetString(-322477472);
                    break;
                case TriggerEventType.DropLogin:
                    strx = StringResolver.GetString(-322476657);
                    break;
                // The server audit group and the server audit specification group after it are
                // separate families. Their keys must not be exchanged with each other or with the
                // database audit specification cases above.
                case TriggerEventType.DdlServerAuditEvents:
                    strx = StringResolver.GetString(-322476612);
                    break;
                case TriggerEventType.AlterServerAudit:
                    strx = StringResolver.GetString(-322476578);
                    break;
                case TriggerEventType.CreateServerAudit:
                    strx = StringResolver.GetString(-322476601);
                    break;
                case TriggerEventType.DropServerAudit:
                    strx = StringResolver.GetString(-322476563);
                    break;
                case TriggerEventType.DdlServerAuditSpecificationEvents:
                    strx = StringResolver.GetString(-322476779);
                    break;
                case TriggerEventType.AlterServerAuditSpecification:
                    strx = StringResolver.GetString(-322476759);
                    break;
                case TriggerEventType.CreateServerAuditSpecification:
                    strx = StringResolver.GetString(-322476736);
                    break;
                case TriggerEventType.DropServerAuditSpecification:
                    strx = StringResolver.GetString(-322476904);
                    break;
                // DdlServiceMasterKeyEvents is followed by AlterServiceMasterKey only.
                // BackupServiceMasterKey and RestoreServiceMasterKey appear further down as
                // separate cases.
                case TriggerEventType.DdlServiceMasterKeyEvents:
                    strx = StringResolver.GetString(-322476878);
                    break;
                case TriggerEventType.AlterServiceMasterKey:
                    strx = StringResolver.GetString(-322476850);
                    break;
                // DropServerRole and DropServerRoleMember are listed away from AlterServerRole and
                // CreateServerRole. Because switch order does not matter, they still match and
                // write their own keywords.
                case TriggerEventType.DropServerRole:
                    strx = StringResolver.GetString(-322476815);
                    break;
                case TriggerEventType.DropServerRoleMember:
                    strx = StringResolver.GetString(-322477032);
                    break;
                // AlterAuthorization is a separate value from AlterAuthorizationDatabase and
                // AlterAuthorizationServer and has its own key, -322476998. All three can appear
                // and are never confused.
                case TriggerEventType.AlterAuthorization:
                    strx = StringResolver.GetString(-322476998);
                    break;
                case TriggerEventType.BackupServiceMasterKey:
                    strx = StringResolver.GetString(-322477024);
                    break;
                // CreateSequenceEvents is an enum value distinct from both DdlSequenceEvents and
                // CreateSequence. It is written with key -322476992.
                case TriggerEventType.CreateSequenceEvents:
                    strx = StringResolver.GetString(-322476992);
                    break;
                // Delete, Insert and Update are the data-change events, handled by the same lookup
                // as the schema events. For example, Insert sets strx from key -322466924 and Out
                // then writes that text.
                case TriggerEventType.Delete:
                    strx = StringResolver.GetString(-322466860);
                    break;
                case TriggerEventType.Insert:
                    strx = StringResolver.GetString(-322466924);
                    break;
                case TriggerEventType.RestoreServiceMasterKey:
                    strx = StringResolver.GetString(-322476955);
                    break;
                case TriggerEventType.Update:
                    strx = StringResolver.GetString(-322447140);
                    break;
                // Logon is the last named case. Its keyword comes from key -322476158, like every
                // other case.
                case TriggerEventType.Logon:
                    strx = StringResolver.GetString(-322476158);
                    break;
                // Any TriggerEventType value without a case lands here. That includes a value
                // outside the declared members, which an enum variable can still hold. The
                // exception takes its parameter name from key -322507368, reads the offending
                // value with a second GetEventType call, and gets null as its message. It is
                // thrown before Out, so nothing is written.
                default:
                    throw new ArgumentOutOfRangeException(StringResolver.GetString(-322507368), a.GetEventType(), null);
            }

            // Reached only after a case has assigned strx and broken out. This is the method's
            // single write, so each successful call emits exactly one keyword.
            Out(strx);
        }
    }
}
