/*
 * Writes the script text for one trigger event kind. The method reads the kind from the
 * TriggerEvent2 with GetEventType, and a switch maps each TriggerEventType member to a fixed
 * integer id. It resolves that id through StringResolver.GetString and passes the resulting text
 * to Out. The method is a private part of the partial StringOutput class and keeps no state of its
 * own, so every call is independent of earlier calls. Each call either produces exactly one Out
 * call or, when the kind has no case, throws before anything is written.
 */
using System;
using System.Text;

using Parser.Base;
using Parser.TSQL;
using Parser.TSQL.Base;
using System.Diagnostics.CodeAnalysis;
namespace Parser.TSQL.FabricWarehouse
{
    public partial class StringOutput : BaseStringOutput
    {
        /// <summary>
        /// Has no return value. Its only effects are one Out call with the resolved text, or an
        /// ArgumentOutOfRangeException. Group kinds and single-statement kinds are handled the same
        /// way: a group kind such as DdlTableEvents is written as its own single text and is never
        /// expanded into its member kinds. Adding a member to TriggerEventType therefore needs a
        /// matching case here. Without one, writing that kind reaches the default branch and
        /// throws.
        /// </summary>
        private void WriteEventTypeText(TriggerEvent2 triggerEvent)
        {
            // The kind is read once for matching. C# matches switch cases by value, so the order
            // in which cases are listed has no effect on which case runs. Each constant may appear
            // only once, so every kind maps to exactly one id. The ids do not follow enum order
            // and cannot be computed from neighbouring cases. When a case is moved or copied, its
            // exact id has to move with it.
            switch (triggerEvent.GetEventType())
            {
                // Stands alone at the head of the switch, with no group case next to it. Like
                // every other case, it does exactly one lookup and one Out call and then leaves
                // the switch.
                case TriggerEventType.AlterServerConfiguration:
                    Out(StringResolver.GetString(-322471101));
                    break;
                // The broadest DDL group kind is written as one text of its own. A trigger on this
                // kind emits only this text, and nothing here lists the narrower kinds that
                // follow.
                case TriggerEventType.DdlEvents:
                    Out(StringResolver.GetString(-322471072));
                    break;
                // Every section ends in break. C# forbids falling through from a non-empty section
                // into the next one, so a missing break is a compile error rather than a silent
                // second Out call.
                case TriggerEventType.DdlDatabaseLevelEvents:
                    Out(StringResolver.GetString(-322471279));
                    break;
                // Worked trace: when GetEventType returns DdlAssemblyEvents, this case resolves id
                // -322471247, passes the text to Out and exits. AlterAssembly, CreateAssembly and
                // DropAssembly each get their own id below, so the group and its members never
                // share text.
                case TriggerEventType.DdlAssemblyEvents:
                    Out(StringResolver.GetString(-322471247));
                    break;
                case TriggerEventType.AlterAssembly:
                    Out(StringResolver.GetString(-322471209));
                    break;
                case TriggerEventType.CreateAssembly:
                    Out(StringResolver.GetString(-322471232));
                    break;
                case TriggerEventType.DropAssembly:
                    Out(StringResolver.GetString(-322471190));
                    break;
                // The database-security kinds start here. The group and each of its subgroups
                // (application role, asymmetric key, authorization, certificate, signature, audit
                // specification, encryption key, permissions, master key, role, schema, symmetric
                // key and user) are flat cases in this switch. Nesting of groups plays no part in
                // how text is chosen.
                case TriggerEventType.DdlDatabaseSecurityEvents:
                    Out(StringResolver.GetString(-322471402));
                    break;
                // The subgroup case is separate from its three statement kinds, so a subgroup kind
                // and a statement kind always resolve different ids.
                case TriggerEventType.DdlApplicationRoleEvents:
                    Out(StringResolver.GetString(-322471371));
                    break;
                case TriggerEventType.AlterApplicationRole:
                    Out(StringResolver.GetString(-322471341));
                    break;
                case TriggerEventType.CreateApplicationRole:
                    Out(StringResolver.GetString(-322471308));
                    break;
                case TriggerEventType.DropApplicationRole:
                    Out(StringResolver.GetString(-322470506));
                    break;
                // The asymmetric key kinds follow the same pattern of one group case and three
                // statement cases, each with a distinct id.
                case TriggerEventType.DdlAsymmetricKeyEvents:
                    Out(StringResolver.GetString(-322470470));
                    break;
                case TriggerEventType.AlterAsymmetricKey:
                    Out(StringResolver.GetString(-322470438));
                    break;
                case TriggerEventType.CreateAsymmetricKey:
                    Out(StringResolver.GetString(-322470463));
                    break;
                case TriggerEventType.DropAsymmetricKey:
                    Out(StringResolver.GetString(-322470427));
                    break;
                // Only one statement kind, AlterAuthorizationDatabase, is listed with this group.
                // This differs from the generic AlterAuthorization kind and the server-side
                // AlterAuthorizationServer kind further down, which use their own ids.
                case TriggerEventType.DdlAuthorizationDatabaseEvents:
                    Out(StringResolver.GetString(-322470645));
                    break;
                case TriggerEventType.AlterAuthorizationDatabase:
                    Out(StringResolver.GetString(-322470621));
                    break;
                // The certificate group uses the same shape: the group case plus Alter, Create and
                // Drop cases.
                case TriggerEventType.DdlCertificateEvents:
                    Out(StringResolver.GetString(-322470530));
                    break;
                case TriggerEventType.AlterCertificate:
                    Out(StringResolver.GetString(-322470557));
                    break;
                case TriggerEventType.CreateCertificate:
                    Out(StringResolver.GetString(-322470773));
                    break;
                case TriggerEventType.DropCertificate:
                    Out(StringResolver.GetString(-322470736));
                    break;
                // AddSignature and AddSignatureSchemaObject are different members with different
                // ids, as are the two drop kinds below. Merging them into one case would change
                // the text written for one of them.
                case TriggerEventType.DdlCryptoSignatureEvents:
                    Out(StringResolver.GetString(-322470693));
                    break;
                case TriggerEventType.AddSignature:
                    Out(StringResolver.GetString(-322470663));
                    break;
                case TriggerEventType.AddSignatureSchemaObject:
                    Out(StringResolver.GetString(-322470683));
                    break;
                case TriggerEventType.DropSignature:
                    Out(StringResolver.GetString(-322470909));
                    break;
                case TriggerEventType.DropSignatureSchemaObject:
                    Out(StringResolver.GetString(-322470868));
                    break;
                // The database audit specification kinds have three statement cases under one
                // group case. Server audit specifications further down use separate members and
                // separate ids.
                case TriggerEventType.DdlDatabaseAuditSpecificationEvents:
                    Out(StringResolver.GetString(-322470837));
                    break;
                case TriggerEventType.AlterDatabaseAuditSpecification:
                    Out(StringResolver.GetString(-322469987));
                    break;
                case TriggerEventType.CreateDatabaseAuditSpecification:
                    Out(StringResolver.GetString(-322469966));
                    break;
                case TriggerEventType.DropDatabaseAuditSpecification:
                    Out(StringResolver.GetString(-322469944));
                    break;
                // The group for database encryption key kinds is handled the same way as the
                // master key and symmetric key groups.
                case TriggerEventType.DdlDatabaseEncryptionKeyEvents:
                    Out(StringResolver.GetString(-322469920));
                    break;
                case TriggerEventType.AlterDatabaseEncryptionKey:
                    Out(StringResolver.GetString(-322470087));
                    break;
                case TriggerEventType.CreateDatabaseEncryptionKey:
                    Out(StringResolver.GetString(-322470059));
                    break;
                case TriggerEventType.DropDatabaseEncryptionKey:
                    Out(StringResolver.GetString(-322470034));
                    break;
                // The permission group lists Deny, Grant and Revoke for database scope. The
                // server-scope DenyServer, GrantServer and RevokeServer appear later with their
                // own ids.
                case TriggerEventType.DdlGdrDatabaseEvents:
                    Out(StringResolver.GetString(-322470259));
                    break;
                case TriggerEventType.DenyDatabase:
                    Out(StringResolver.GetString(-322470225));
                    break;
                case TriggerEventType.GrantDatabase:
                    Out(StringResolver.GetString(-322470181));
                    break;
                case TriggerEventType.RevokeDatabase:
                    Out(StringResolver.GetString(-322470204));
                    break;
                // The master key group is the database-level one. AlterServiceMasterKey,
                // BackupServiceMasterKey and RestoreServiceMasterKey are distinct members handled
                // further down.
                case TriggerEventType.DdlMasterKeyEvents:
                    Out(StringResolver.GetString(-322470162));
                    break;
                case TriggerEventType.AlterMasterKey:
                    Out(StringResolver.GetString(-322470382));
                    break;
                case TriggerEventType.CreateMasterKey:
                    Out(StringResolver.GetString(-322470339));
                    break;
                case TriggerEventType.DropMasterKey:
                    Out(StringResolver.GetString(-322470363));
                    break;
                // Besides Alter, Create and Drop, the role group includes AddRoleMember and
                // DropRoleMember. Each of the five statement kinds resolves its own id.
                case TriggerEventType.DdlRoleEvents:
                    Out(StringResolver.GetString(-322470321));
                    break;
                // AddRoleMember and DropRoleMember are not listed side by side. Because matching
                // is by value, their positions only affect readability.
                case TriggerEventType.AddRoleMember:
                    Out(StringResolver.GetString(-322470279));
                    break;
                case TriggerEventType.AlterRole:
                    Out(StringResolver.GetString(-322470301));
                    break;
                case TriggerEventType.CreateRole:
                    Out(StringResolver.GetString(-322473584));
                    break;
                case TriggerEventType.DropRole:
                    Out(StringResolver.GetString(-322473538));
                    break;
                case TriggerEventType.DropRoleMember:
                    Out(StringResolver.GetString(-322473554));
                    break;
                // The schema kinds close the database-security block. Schema and user groups each
                // have three statement cases.
                case TriggerEventType.DdlSchemaEvents:
                    Out(StringResolver.GetString(-322473511));
                    break;
                case TriggerEventType.AlterSchema:
                    Out(StringResolver.GetString(-322473535));
                    break;
                case TriggerEventType.CreateSchema:
                    Out(StringResolver.GetString(-322473492));
                    break;
                case TriggerEventType.DropSchema:
                    Out(StringResolver.GetString(-322473704));
                    break;
                case TriggerEventType.DdlSymmetricKeyEvents:
                    Out(StringResolver.GetString(-322473722));
                    break;
                case TriggerEventType.AlterSymmetricKey:
                    Out(StringResolver.GetString(-322473687));
                    break;
                case TriggerEventType.CreateSymmetricKey:
                    Out(StringResolver.GetString(-322473649));
                    break;
                case TriggerEventType.DropSymmetricKey:
                    Out(StringResolver.GetString(-322473614));
                    break;
                // User kinds resolve ids that are separate from the login kinds in the
                // server-security block, so a database user trigger and a server login trigger
                // never share text.
                case TriggerEventType.DdlUserEvents:
                    Out(StringResolver.GetString(-322473829));
                    break;
                case TriggerEventType.AlterUser:
                    Out(StringResolver.GetString(-322473851));
                    break;
                case TriggerEventType.CreateUser:
                    Out(StringResolver.GetString(-322473806));
                    break;
                case TriggerEventType.DropUser:
                    Out(StringResolver.GetString(-322473824));
                    break;
                // The default-object group has four statement kinds: Bind and Unbind alongside
                // Create and Drop. No Alter kind is listed for it, so any other member would reach
                // the default branch.
                case TriggerEventType.DdlDefaultEvents:
                    Out(StringResolver.GetString(-322473776));
                    break;
                case TriggerEventType.BindDefault:
                    Out(StringResolver.GetString(-322473735));
                    break;
                case TriggerEventType.CreateDefault:
                    Out(StringResolver.GetString(-322473756));
                    break;
                case TriggerEventType.DropDefault:
                    Out(StringResolver.GetString(-322473967));
                    break;
                case TriggerEventType.UnbindDefault:
                    Out(StringResolver.GetString(-322473924));
                    break;
                // Only Create and Drop are listed for event notifications. Any further member for
                // this object type would throw at the default branch until it is given a case.
                case TriggerEventType.DdlEventNotificationEvents:
                    Out(StringResolver.GetString(-322473943));
                    break;
                case TriggerEventType.CreateEventNotification:
                    Out(StringResolver.GetString(-322473915));
                    break;
                case TriggerEventType.DropEventNotification:
                    Out(StringResolver.GetString(-322473883));
                    break;
                // The extended property kinds have three statement cases, mapped one to one like
                // the other object groups.
                case TriggerEventType.DdlExtendedPropertyEvents:
                    Out(StringResolver.GetString(-322473081));
                    break;
                case TriggerEventType.AlterExtendedProperty:
                    Out(StringResolver.GetString(-322473054));
                    break;
                case TriggerEventType.CreateExtendedProperty:
                    Out(StringResolver.GetString(-322473020));
                    break;
                case TriggerEventType.DropExtendedProperty:
                    Out(StringResolver.GetString(-322472985));
                    break;
                // The full-text catalog and stoplist groups are listed next to each other, but
                // they are separate members with separate ids. Full-text index kinds are listed
                // later under the index group.
                case TriggerEventType.DdlFulltextCatalogEvents:
                    Out(StringResolver.GetString(-322473208));
                    break;
                case TriggerEventType.AlterFulltextCatalog:
                    Out(StringResolver.GetString(-322473178));
                    break;
                case TriggerEventType.CreateFulltextCatalog:
                    Out(StringResolver.GetString(-322473141));
                    break;
                case TriggerEventType.DropFulltextCatalog:
                    Out(StringResolver.GetString(-322473107));
                    break;
                case TriggerEventType.DdlFulltextStoplistEvents:
                    Out(StringResolver.GetString(-322473327));
                    break;
                case TriggerEventType.AlterFulltextStoplist:
                    Out(StringResolver.GetString(-322473300));
                    break;
                case TriggerEventType.CreateFulltextStoplist:
                    Out(StringResolver.GetString(-322473266));
                    break;
                case TriggerEventType.DropFulltextStoplist:
                    Out(StringResolver.GetString(-322473231));
                    break;
                // The function kinds have the standard Alter, Create and Drop cases.
                case TriggerEventType.DdlFunctionEvents:
                    Out(StringResolver.GetString(-322473454));
                    break;
                case TriggerEventType.AlterFunction:
                    Out(StringResolver.GetString(-322473416));
                    break;
                case TriggerEventType.CreateFunction:
                    Out(StringResolver.GetString(-322473435));
                    break;
                case TriggerEventType.DropFunction:
                    Out(StringResolver.GetString(-322473393));
                    break;
                // DdlPartitionEvents is a group whose two subgroups, partition function and
                // partition scheme, follow it. Writing the outer group emits only its own text,
                // not the texts of the subgroups.
                case TriggerEventType.DdlPartitionEvents:
                    Out(StringResolver.GetString(-322473349));
                    break;
                // The partition function subgroup and its three statement kinds each get their own
                // id.
                case TriggerEventType.DdlPartitionFunctionEvents:
                    Out(StringResolver.GetString(-322472546));
                    break;
                case TriggerEventType.AlterPartitionFunction:
                    Out(StringResolver.GetString(-322472518));
                    break;
                case TriggerEventType.CreatePartitionFunction:
                    Out(StringResolver.GetString(-322472483));
                    break;
                case TriggerEventType.DropPartitionFunction:
                    Out(StringResolver.GetString(-322472451));
                    break;
                // The partition scheme subgroup mirrors the partition function subgroup, with its
                // own ids.
                case TriggerEventType.DdlPartitionSchemeEvents:
                    Out(StringResolver.GetString(-322472673));
                    break;
                case TriggerEventType.AlterPartitionScheme:
                    Out(StringResolver.GetString(-322472643));
                    break;
                case TriggerEventType.CreatePartitionScheme:
                    Out(StringResolver.GetString(-322472610));
                    break;
                case TriggerEventType.DropPartitionScheme:
                    Out(StringResolver.GetString(-322472640));
                    break;
                // The plan guide kinds follow the usual three-statement shape under one group
                // case.
                case TriggerEventType.DdlPlanGuideEvents:
                    Out(StringResolver.GetString(-322472604));
                    break;
                case TriggerEventType.AlterPlanGuide:
                    Out(StringResolver.GetString(-322472824));
                    break;
                case TriggerEventType.CreatePlanGuide:
                    Out(StringResolver.GetString(-322472781));
                    break;
                case TriggerEventType.DropPlanGuide:
                    Out(StringResolver.GetString(-322472741));
                    break;
                // The procedure kinds are separate from CreateExtendedProcedure and
                // DropExtendedProcedure, which sit in the server-level block.
                case TriggerEventType.DdlProcedureEvents:
                    Out(StringResolver.GetString(-322472763));
                    break;
                case TriggerEventType.AlterProcedure:
                    Out(StringResolver.GetString(-322472728));
                    break;
                case TriggerEventType.CreateProcedure:
                    Out(StringResolver.GetString(-322472942));
                    break;
                case TriggerEventType.DropProcedure:
                    Out(StringResolver.GetString(-322472899));
                    break;
                // Like the default-object group, the rule group carries Bind and Unbind as well as
                // Create and Drop, for four statement cases.
                case TriggerEventType.DdlRuleEvents:
                    Out(StringResolver.GetString(-322472922));
                    break;
                case TriggerEventType.BindRule:
                    Out(StringResolver.GetString(-322472880));
                    break;
                case TriggerEventType.CreateRule:
                    Out(StringResolver.GetString(-322472896));
                    break;
                case TriggerEventType.DropRule:
                    Out(StringResolver.GetString(-322472850));
                    break;
                case TriggerEventType.UnbindRule:
                    Out(StringResolver.GetString(-322472034));
                    break;
                // The search property list kinds have three statement cases under one group case.
                case TriggerEventType.DdlSearchPropertyListEvents:
                    Out(StringResolver.GetString(-322472052));
                    break;
                case TriggerEventType.AlterSearchPropertyList:
                    Out(StringResolver.GetString(-322472026));
                    break;
                case TriggerEventType.CreateSearchPropertyList:
                    Out(StringResolver.GetString(-322471993));
                    break;
                case TriggerEventType.DropSearchPropertyList:
                    Out(StringResolver.GetString(-322471963));
                    break;
                // DdlSequenceEvents is a different member from CreateSequenceEvents near the end
                // of the switch. The two resolve different ids.
                case TriggerEventType.DdlSequenceEvents:
                    Out(StringResolver.GetString(-322472187));
                    break;
                case TriggerEventType.AlterSequence:
                    Out(StringResolver.GetString(-322472149));
                    break;
                case TriggerEventType.CreateSequence:
                    Out(StringResolver.GetString(-322472108));
                    break;
                case TriggerEventType.DropSequence:
                    Out(StringResolver.GetString(-322472066));
                    break;
                // DdlSsbEvents is the outer group. The broker priority, contract, message type,
                // queue, remote service binding, route and service subgroups follow it as flat
                // cases.
                case TriggerEventType.DdlSsbEvents:
                    Out(StringResolver.GetString(-322472086));
                    break;
                // Worked trace: when GetEventType returns CreateBrokerPriority, the case below
                // this group resolves id -322472232, passes the text to Out and breaks.
                case TriggerEventType.DdlBrokerPriorityEvents:
                    Out(StringResolver.GetString(-322472297));
                    break;
                case TriggerEventType.AlterBrokerPriority:
                    Out(StringResolver.GetString(-322472268));
                    break;
                case TriggerEventType.CreateBrokerPriority:
                    Out(StringResolver.GetString(-322472232));
                    break;
                case TriggerEventType.DropBrokerPriority:
                    Out(StringResolver.GetString(-322472195));
                    break;
                // Only Create and Drop are listed for contracts. Any other contract member would
                // fall to the default branch.
                case TriggerEventType.DdlContractEvents:
                    Out(StringResolver.GetString(-322472224));
                    break;
                case TriggerEventType.CreateContract:
                    Out(StringResolver.GetString(-322472442));
                    break;
                case TriggerEventType.DropContract:
                    Out(StringResolver.GetString(-322472400));
                    break;
                // The message type kinds are distinct from AlterMessage, CreateMessage and
                // DropMessage in the server-level block, and each resolves its own id.
                case TriggerEventType.DdlMessageTypeEvents:
                    Out(StringResolver.GetString(-322472356));
                    break;
                case TriggerEventType.AlterMessageType:
                    Out(StringResolver.GetString(-322472322));
                    break;
                case TriggerEventType.CreateMessageType:
                    Out(StringResolver.GetString(-322472345));
                    break;
                case TriggerEventType.DropMessageType:
                    Out(StringResolver.GetString(-322475635));
                    break;
                // The queue kinds use the standard three statement cases.
                case TriggerEventType.DdlQueueEvents:
                    Out(StringResolver.GetString(-322475595));
                    break;
                case TriggerEventType.AlterQueue:
                    Out(StringResolver.GetString(-322475556));
                    break;
                case TriggerEventType.CreateQueue:
                    Out(StringResolver.GetString(-322475574));
                    break;
                case TriggerEventType.DropQueue:
                    Out(StringResolver.GetString(-322475527));
                    break;
                // The remote service binding kinds differ from the remote server kinds handled
                // later in the server-level block.
                case TriggerEventType.DdlRemoteServiceBindingEvents:
                    Out(StringResolver.GetString(-322475546));
                    break;
                case TriggerEventType.AlterRemoteServiceBinding:
                    Out(StringResolver.GetString(-322475714));
                    break;
                case TriggerEventType.CreateRemoteServiceBinding:
                    Out(StringResolver.GetString(-322475683));
                    break;
                case TriggerEventType.DropRemoteServiceBinding:
                    Out(StringResolver.GetString(-322475655));
                    break;
                // The route kinds have the standard three statement cases.
                case TriggerEventType.DdlRouteEvents:
                    Out(StringResolver.GetString(-322475881));
                    break;
                case TriggerEventType.AlterRoute:
                    Out(StringResolver.GetString(-322475842));
                    break;
                case TriggerEventType.CreateRoute:
                    Out(StringResolver.GetString(-322475860));
                    break;
                case TriggerEventType.DropRoute:
                    Out(StringResolver.GetString(-322475813));
                    break;
                // The service kinds are the last subgroup of DdlSsbEvents listed here.
                case TriggerEventType.DdlServiceEvents:
                    Out(StringResolver.GetString(-322475832));
                    break;
                case TriggerEventType.AlterService:
                    Out(StringResolver.GetString(-322475791));
                    break;
                case TriggerEventType.CreateService:
                    Out(StringResolver.GetString(-322476003));
                    break;
                case TriggerEventType.DropService:
                    Out(StringResolver.GetString(-322476026));
                    break;
                // The synonym group lists only Create and Drop.
                case TriggerEventType.DdlSynonymEvents:
                    Out(StringResolver.GetString(-322475979));
                    break;
                case TriggerEventType.CreateSynonym:
                    Out(StringResolver.GetString(-322475942));
                    break;
                case TriggerEventType.DropSynonym:
                    Out(StringResolver.GetString(-322475961));
                    break;
                // DdlTableViewEvents is the outer group for the index, statistics, table and view
                // subgroups that follow. Like every group case, it writes only its own text.
                case TriggerEventType.DdlTableViewEvents:
                    Out(StringResolver.GetString(-322475918));
                    break;
                // The index group mixes plain, full-text, spatial and XML index kinds. AlterIndex
                // and AlterFulltextIndex, and likewise the create and drop pairs, are separate
                // members with separate ids.
                case TriggerEventType.DdlIndexEvents:
                    Out(StringResolver.GetString(-322475114));
                    break;
                case TriggerEventType.AlterFulltextIndex:
                    Out(StringResolver.GetString(-322475135));
                    break;
                case TriggerEventType.AlterIndex:
                    Out(StringResolver.GetString(-322475100));
                    break;
                case TriggerEventType.CreateFulltextIndex:
                    Out(StringResolver.GetString(-322475054));
                    break;
                case TriggerEventType.CreateIndex:
                    Out(StringResolver.GetString(-322475018));
                    break;
                // CreateSpatialIndex and CreateXmlIndex have only create cases here. No alter or
                // drop variants of them are listed.
                case TriggerEventType.CreateSpatialIndex:
                    Out(StringResolver.GetString(-322475035));
                    break;
                case TriggerEventType.CreateXmlIndex:
                    Out(StringResolver.GetString(-322475256));
                    break;
                case TriggerEventType.DropFulltextIndex:
                    Out(StringResolver.GetString(-322475213));
                    break;
                case TriggerEventType.DropIndex:
                    Out(StringResolver.GetString(-322475175));
                    break;
                // UpdateStatistics is a different member from the data-change Update kind near the
                // end of the switch, and it resolves a different id.
                case TriggerEventType.DdlStatisticsEvents:
                    Out(StringResolver.GetString(-322475194));
                    break;
                case TriggerEventType.CreateStatistics:
                    Out(StringResolver.GetString(-322475158));
                    break;
                case TriggerEventType.DropStatistics:
                    Out(StringResolver.GetString(-322475374));
                    break;
                case TriggerEventType.UpdateStatistics:
                    Out(StringResolver.GetString(-322475332));
                    break;
                // The table kinds have three statement cases. Worked trace: CreateTable resolves
                // id -322475267 and writes that text once.
                case TriggerEventType.DdlTableEvents:
                    Out(StringResolver.GetString(-322475356));
                    break;
                case TriggerEventType.AlterTable:
                    Out(StringResolver.GetString(-322475313));
                    break;
                case TriggerEventType.CreateTable:
                    Out(StringResolver.GetString(-322475267));
                    break;
                case TriggerEventType.DropTable:
                    Out(StringResolver.GetString(-322475288));
                    break;
                // The view kinds have the standard three statement cases.
                case TriggerEventType.DdlViewEvents:
                    Out(StringResolver.GetString(-322475495));
                    break;
                case TriggerEventType.AlterView:
                    Out(StringResolver.GetString(-322475517));
                    break;
                case TriggerEventType.CreateView:
                    Out(StringResolver.GetString(-322475472));
                    break;
                case TriggerEventType.DropView:
                    Out(StringResolver.GetString(-322475426));
                    break;
                // The trigger kinds cover trigger DDL, which is separate from the Logon and
                // data-change kinds at the end of the switch.
                case TriggerEventType.DdlTriggerEvents:
                    Out(StringResolver.GetString(-322475442));
                    break;
                case TriggerEventType.AlterTrigger:
                    Out(StringResolver.GetString(-322475401));
                    break;
                case TriggerEventType.CreateTrigger:
                    Out(StringResolver.GetString(-322475421));
                    break;
                case TriggerEventType.DropTrigger:
                    Out(StringResolver.GetString(-322474612));
                    break;
                // The type group lists only Create and Drop.
                case TriggerEventType.DdlTypeEvents:
                    Out(StringResolver.GetString(-322474565));
                    break;
                case TriggerEventType.CreateType:
                    Out(StringResolver.GetString(-322474587));
                    break;
                case TriggerEventType.DropType:
                    Out(StringResolver.GetString(-322474541));
                    break;
                // The XML schema collection kinds have three statement cases under one group case.
                case TriggerEventType.DdlXmlSchemaCollectionEvents:
                    Out(StringResolver.GetString(-322474557));
                    break;
                case TriggerEventType.AlterXmlSchemaCollection:
                    Out(StringResolver.GetString(-322474726));
                    break;
                case TriggerEventType.CreateXmlSchemaCollection:
                    Out(StringResolver.GetString(-322474696));
                    break;
                case TriggerEventType.DropXmlSchemaCollection:
                    Out(StringResolver.GetString(-322474665));
                    break;
                // Rename is listed alone, with no group case, and maps straight to one id.
                case TriggerEventType.Rename:
                    Out(StringResolver.GetString(-322474636));
                    break;
                // The server-level kinds start here. The switch treats them no differently from
                // database kinds, and the scope only shows in which member GetEventType returns.
                case TriggerEventType.DdlServerLevelEvents:
                    Out(StringResolver.GetString(-322474647));
                    break;
                // AlterInstance is a single statement kind listed directly after the server-level
                // group case.
                case TriggerEventType.AlterInstance:
                    Out(StringResolver.GetString(-322474869));
                    break;
                // The availability group kinds have three statement cases under one group case.
                case TriggerEventType.DdlAvailabilityGroupEvents:
                    Out(StringResolver.GetString(-322474828));
                    break;
                case TriggerEventType.AlterAvailabilityGroup:
                    Out(StringResolver.GetString(-322474800));
                    break;
                case TriggerEventType.CreateAvailabilityGroup:
                    Out(StringResolver.GetString(-322474765));
                    break;
                case TriggerEventType.DropAvailabilityGroup:
                    Out(StringResolver.GetString(-322474989));
                    break;
                // DdlDatabaseEvents covers database create, alter and drop. It is a different
                // member from DdlDatabaseLevelEvents near the top of the switch, and the two
                // resolve different ids.
                case TriggerEventType.DdlDatabaseEvents:
                    Out(StringResolver.GetString(-322474955));
                    break;
                case TriggerEventType.AlterDatabase:
                    Out(StringResolver.GetString(-322474917));
                    break;
                case TriggerEventType.CreateDatabase:
                    Out(StringResolver.GetString(-322474940));
                    break;
                case TriggerEventType.DropDatabase:
                    Out(StringResolver.GetString(-322474898));
                    break;
                // The endpoint kinds use the standard three statement cases.
                case TriggerEventType.DdlEndpointEvents:
                    Out(StringResolver.GetString(-322474086));
                    break;
                case TriggerEventType.AlterEndpoint:
                    Out(StringResolver.GetString(-322474112));
                    break;
                case TriggerEventType.CreateEndpoint:
                    Out(StringResolver.GetString(-322474067));
                    break;
                case TriggerEventType.DropEndpoint:
                    Out(StringResolver.GetString(-322474025));
                    break;
                // The event session kinds are separate from the event notification kinds handled
                // earlier.
                case TriggerEventType.DdlEventSessionEvents:
                    Out(StringResolver.GetString(-322474045));
                    break;
                case TriggerEventType.AlterEventSession:
                    Out(StringResolver.GetString(-322474014));
                    break;
                case TriggerEventType.CreateEventSession:
                    Out(StringResolver.GetString(-322474232));
                    break;
                case TriggerEventType.DropEventSession:
                    Out(StringResolver.GetString(-322474193));
                    break;
                // Only Create and Drop are listed for extended procedures.
                case TriggerEventType.DdlExtendedProcedureEvents:
                    Out(StringResolver.GetString(-322474156));
                    break;
                case TriggerEventType.CreateExtendedProcedure:
                    Out(StringResolver.GetString(-322474128));
                    break;
                case TriggerEventType.DropExtendedProcedure:
                    Out(StringResolver.GetString(-322474352));
                    break;
                // The linked server kinds are split around the login subgroup: CreateLinkedServer
                // comes before it and DropLinkedServer after it. Matching is by value, so this
                // split has no effect on the output.
                case TriggerEventType.DdlLinkedServerEvents:
                    Out(StringResolver.GetString(-322474318));
                    break;
                case TriggerEventType.AlterLinkedServer:
                    Out(StringResolver.GetString(-322474283));
                    break;
                case TriggerEventType.CreateLinkedServer:
                    Out(StringResolver.GetString(-322474245));
                    break;
                // The linked server login subgroup has only Create and Drop cases.
                case TriggerEventType.DdlLinkedServerLoginEvents:
                    Out(StringResolver.GetString(-322474466));
                    break;
                case TriggerEventType.CreateLinkedServerLogin:
                    Out(StringResolver.GetString(-322474437));
                    break;
                case TriggerEventType.DropLinkedServerLogin:
                    Out(StringResolver.GetString(-322474408));
                    break;
                case TriggerEventType.DropLinkedServer:
                    Out(StringResolver.GetString(-322474373));
                    break;
                // The message kinds here are server-level and distinct from the message type kinds
                // under DdlSsbEvents.
                case TriggerEventType.DdlMessageEvents:
                    Out(StringResolver.GetString(-322474400));
                    break;
                case TriggerEventType.AlterMessage:
                    Out(StringResolver.GetString(-322477687));
                    break;
                case TriggerEventType.CreateMessage:
                    Out(StringResolver.GetString(-322477643));
                    break;
                case TriggerEventType.DropMessage:
                    Out(StringResolver.GetString(-322477602));
                    break;
                // The remote server kinds use the standard three statement cases.
                case TriggerEventType.DdlRemoteServerEvents:
                    Out(StringResolver.GetString(-322477619));
                    break;
                case TriggerEventType.AlterRemoteServer:
                    Out(StringResolver.GetString(-322477588));
                    break;
                case TriggerEventType.CreateRemoteServer:
                    Out(StringResolver.GetString(-322477806));
                    break;
                case TriggerEventType.DropRemoteServer:
                    Out(StringResolver.GetString(-322477767));
                    break;
                // Under the resource governor group, AlterResourceGovernorConfig is its only
                // direct statement kind. The pool and workload group subgroups follow it.
                case TriggerEventType.DdlResourceGovernorEvents:
                    Out(StringResolver.GetString(-322477730));
                    break;
                case TriggerEventType.AlterResourceGovernorConfig:
                    Out(StringResolver.GetString(-322477699));
                    break;
                // DdlResourcePool and DdlWorkloadGroup are subgroup members whose names differ in
                // form from the other group kinds. They are handled exactly like the other group
                // cases.
                case TriggerEventType.DdlResourcePool:
                    Out(StringResolver.GetString(-322477930));
                    break;
                case TriggerEventType.AlterResourcePool:
                    Out(StringResolver.GetString(-322477890));
                    break;
                case TriggerEventType.CreateResourcePool:
                    Out(StringResolver.GetString(-322477916));
                    break;
                case TriggerEventType.DropResourcePool:
                    Out(StringResolver.GetString(-322477877));
                    break;
                case TriggerEventType.DdlWorkloadGroup:
                    Out(StringResolver.GetString(-322477840));
                    break;
                case TriggerEventType.AlterWorkloadGroup:
                    Out(StringResolver.GetString(-322478055));
                    break;
                case TriggerEventType.CreateWorkloadGroup:
                    Out(StringResolver.GetString(-322478020));
                    break;
                case TriggerEventType.DropWorkloadGroup:
                    Out(StringResolver.GetString(-322478048));
                    break;
                // The server-security kinds start here. The server role kinds are split:
                // AddServerRoleMember, AlterServerRole and CreateServerRole appear here, while
                // DropServerRole and DropServerRoleMember appear further down.
                case TriggerEventType.DdlServerSecurityEvents:
                    Out(StringResolver.GetString(-322478010));
                    break;
                case TriggerEventType.AddServerRoleMember:
                    Out(StringResolver.GetString(-322477977));
                    break;
                case TriggerEventType.AlterServerRole:
                    Out(StringResolver.GetString(-322477176));
                    break;
                case TriggerEventType.CreateServerRole:
                    Out(StringResolver.GetString(-322477136));
                    break;
                // AlterAuthorizationServer is the only statement kind listed under this group.
                case TriggerEventType.DdlAuthorizationServerEvents:
                    Out(StringResolver.GetString(-322477095));
                    break;
                case TriggerEventType.AlterAuthorizationServer:
                    Out(StringResolver.GetString(-322477069));
                    break;
                // The credential kinds have three statement cases under one group case.
                case TriggerEventType.DdlCredentialEvents:
                    Out(StringResolver.GetString(-322477296));
                    break;
                case TriggerEventType.AlterCredential:
                    Out(StringResolver.GetString(-322477260));
                    break;
                case TriggerEventType.CreateCredential:
                    Out(StringResolver.GetString(-322477217));
                    break;
                case TriggerEventType.DropCredential:
                    Out(StringResolver.GetString(-322477241));
                    break;
                // The cryptographic provider kinds use the standard three statement cases.
                case TriggerEventType.DdlCryptographicProviderEvents:
                    Out(StringResolver.GetString(-322477199));
                    break;
                case TriggerEventType.AlterCryptographicProvider:
                    Out(StringResolver.GetString(-322477431));
                    break;
                case TriggerEventType.CreateCryptographicProvider:
                    Out(StringResolver.GetString(-322477404));
                    break;
                case TriggerEventType.DropCryptographicProvider:
                    Out(StringResolver.GetString(-322477376));
                    break;
                // The server permission kinds are Deny, Grant and Revoke. They are separate from
                // the database-scope permission kinds listed earlier.
                case TriggerEventType.DdlGdrServerEvents:
                    Out(StringResolver.GetString(-322477538));
                    break;
                case TriggerEventType.DenyServer:
                    Out(StringResolver.GetString(-322477566));
                    break;
                case TriggerEventType.GrantServer:
                    Out(StringResolver.GetString(-322477520));
                    break;
                case TriggerEventType.RevokeServer:
                    Out(StringResolver.GetString(-322477473));
                    break;
                // The login kinds use the standard three statement cases.
                case TriggerEventType.DdlLoginEvents:
                    Out(StringResolver.GetString(-322477493));
                    break;
                case TriggerEventType.AlterLogin:
                    Out(StringResolver.GetString(-322477454));
                    break;
                case TriggerEventType.CreateLogin:
                    Out(StringResolver.GetString(-322477472));
                    break;
                case TriggerEventType.DropLogin:
                    Out(StringResolver.GetString(-322476657));
                    break;
                // The server audit kinds are distinct from the server audit specification kinds
                // that follow.
                case TriggerEventType.DdlServerAuditEvents:
                    Out(StringResolver.GetString(-322476612));
                    break;
                case TriggerEventType.AlterServerAudit:
                    Out(StringResolver.GetString(-322476578));
                    break;
                case TriggerEventType.CreateServerAudit:
                    Out(StringResolver.GetString(-322476601));
                    break;
                case TriggerEventType.DropServerAudit:
                    Out(StringResolver.GetString(-322476563));
                    break;
                // The server audit specification kinds have three statement cases under one group
                // case.
                case TriggerEventType.DdlServerAuditSpecificationEvents:
                    Out(StringResolver.GetString(-322476779));
                    break;
                case TriggerEventType.AlterServerAuditSpecification:
                    Out(StringResolver.GetString(-322476759));
                    break;
                case TriggerEventType.CreateServerAuditSpecification:
                    Out(StringResolver.GetString(-322476736));
                    break;
                case TriggerEventType.DropServerAuditSpecification:
                    Out(StringResolver.GetString(-322476904));
                    break;
                // AlterServiceMasterKey is the only statement case listed right after this group
                // case. The backup and restore kinds appear separately below.
                case TriggerEventType.DdlServiceMasterKeyEvents:
                    Out(StringResolver.GetString(-322476878));
                    break;
                case TriggerEventType.AlterServiceMasterKey:
                    Out(StringResolver.GetString(-322476850));
                    break;
                // These drop kinds complete the server role kinds started in the server-security
                // block. Their position has no effect on matching.
                case TriggerEventType.DropServerRole:
                    Out(StringResolver.GetString(-322476815));
                    break;
                case TriggerEventType.DropServerRoleMember:
                    Out(StringResolver.GetString(-322477032));
                    break;
                // AlterAuthorization is separate from both AlterAuthorizationDatabase and
                // AlterAuthorizationServer, and it resolves its own id.
                case TriggerEventType.AlterAuthorization:
                    Out(StringResolver.GetString(-322476998));
                    break;
                // BackupServiceMasterKey and, further down, RestoreServiceMasterKey are single
                // kinds with no group case of their own here.
                case TriggerEventType.BackupServiceMasterKey:
                    Out(StringResolver.GetString(-322477024));
                    break;
                // CreateSequenceEvents is a member distinct from DdlSequenceEvents and
                // CreateSequence, and it resolves yet another id.
                case TriggerEventType.CreateSequenceEvents:
                    Out(StringResolver.GetString(-322476992));
                    break;
                // Delete, Insert and Update are the data-change kinds. They go through the same
                // lookup-and-Out path as the DDL kinds, with no special handling.
                case TriggerEventType.Delete:
                    Out(StringResolver.GetString(-322466860));
                    break;
                case TriggerEventType.Insert:
                    Out(StringResolver.GetString(-322466924));
                    break;
                case TriggerEventType.RestoreServiceMasterKey:
                    Out(StringResolver.GetString(-322476955));
                    break;
                // The data-change Update resolves a different id from UpdateStatistics, so the two
                // kinds never write the same text.
                case TriggerEventType.Update:
                    Out(StringResolver.GetString(-322447140));
                    break;
                // Logon is the last mapped kind. Any member not named in a case reaches the
                // default branch below.
                case TriggerEventType.Logon:
                    Out(StringResolver.GetString(-322476158));
                    break;
                // Out is never called for an unmapped kind, so the output stays untouched and the
                // caller receives the exception.
                default:
                    // The exception's parameter name comes from a resolved id, and its actual
                    // value is the kind from a second call to GetEventType. No message text is
                    // supplied.
                    throw new ArgumentOutOfRangeException(StringResolver.GetString(-322507368), triggerEvent.GetEventType(), null);
            }
        }
    }
}
