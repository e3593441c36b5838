/*
 * Maps one lookahead token to the event named in a trigger definition and builds a TriggerEvent2
 * describing it. It records the event's start from the lookahead token's range and its end from
 * the consumed token. The method is one switch: every recognised token kind consumes exactly one
 * token and stores the matching TriggerEventType value. Any other kind returns false without
 * consuming input. It is a private member of the partial AlterStatementParser2, so it shares the
 * token position (LookAheadToken, Token, Advance) with the other parts of that class.
 */
using Parser.TSQL.Base;

internal sealed partial class AlterStatementParser2 : TSqlSemanticLookahead
{
    /// <summary>
    /// Returns true and a filled-in event when the current lookahead token names a known trigger
    /// event. Otherwise it returns false and leaves the token stream where it was. For example,
    /// when the lookahead kind is TokenId.Delete, the method consumes that one token, sets
    /// TriggerEventType.Delete, copies Token.EndOffset into EndOffset and returns true. When the
    /// lookahead is a comma or an identifier with no case below, it returns false at once.
    /// triggerEvent is assigned on both paths, so it is non-null even when the result is false.
    /// </summary>
    private bool TryParseTriggerEvent(out TriggerEvent2? triggerEvent)
    {
        // The object is built before any Advance call, so its range comes from the event name
        // while it is still the lookahead token. Building it later would record the position of
        // whatever follows the name. The same instance is handed back on success and on failure.
        var result = new TriggerEvent2(LookAheadToken.TextRange);
        // Only one token kind is examined and at most one token is consumed. A multiword event
        // name can therefore match only if it reaches this switch as a single token kind such as
        // Update_Statistics or Create_Xml_Schema_Collection. C# rejects duplicate case labels, so
        // each TokenId can map to only one TriggerEventType. The order of the cases does not
        // change which one is chosen.
        switch (GetLookAheadTokenKind())
        {
            // These first three cases are the single data change events. Each one, like every case
            // below, calls Advance first and then SetEventType. The Advance call is what makes the
            // later Token.EndOffset read refer to the event name. If a case left it out, the name
            // would stay unconsumed and the recorded end offset would not match it.
            case TokenId.Insert:
                // This is the one token consumed for this event name. No case calls Advance more
                // than once, so a matched event always spans exactly one token.
                Advance();
                result.SetEventType(TriggerEventType.Insert);
                break;
            // Update and Update_Statistics are separate token kinds with separate cases. A plain
            // Update lookahead always yields TriggerEventType.Update here, and the statistics form
            // is matched only at its own case further down.
            case TokenId.Update:
                Advance();
                result.SetEventType(TriggerEventType.Update);
                break;
            // Delete is the last of the plain data change kinds. Every case from here on maps a
            // schema change or event group token instead.
            case TokenId.Delete:
                Advance();
                result.SetEventType(TriggerEventType.Delete);
                break;
            // The schema change events start here, each mapping one underscore-joined token kind
            // to the enum member of the same words. Role membership is handled in pairs across the
            // switch: Add_Role_Member and Add_Server_Role_Member here, and Drop_Role_Member and
            // Drop_Server_Role_Member in the Drop group.
            case TokenId.Add_Role_Member:
                Advance();
                result.SetEventType(TriggerEventType.AddRoleMember);
                break;
            case TokenId.Add_Server_Role_Member:
                Advance();
                result.SetEventType(TriggerEventType.AddServerRoleMember);
                break;
            // Add_Signature and Add_Signature_Schema_Object are separate token kinds with separate
            // enum values. Whole-token matching is what keeps the shorter name from swallowing the
            // longer one.
            case TokenId.Add_Signature:
                Advance();
                result.SetEventType(TriggerEventType.AddSignature);
                break;
            case TokenId.Add_Signature_Schema_Object:
                Advance();
                result.SetEventType(TriggerEventType.AddSignatureSchemaObject);
                break;
            // The Alter_ cases run alphabetically from Alter_Application_Role to
            // Alter_Xml_Schema_Collection. A few Alter_ kinds (Alter_Sequence,
            // Alter_Broker_Priority, Alter_Resource_Governor_Config) appear later among the group
            // names instead. The position of a case has no effect on matching, so a new Alter_
            // kind may go anywhere in the switch.
            case TokenId.Alter_Application_Role:
                Advance();
                result.SetEventType(TriggerEventType.AlterApplicationRole);
                break;
            case TokenId.Alter_Assembly:
                Advance();
                result.SetEventType(TriggerEventType.AlterAssembly);
                break;
            case TokenId.Alter_Asymmetric_Key:
                Advance();
                result.SetEventType(TriggerEventType.AlterAsymmetricKey);
                break;
            case TokenId.Alter_Authorization:
                Advance();
                result.SetEventType(TriggerEventType.AlterAuthorization);
                break;
            // Alter_Authorization, Alter_Authorization_Database and Alter_Authorization_Server are
            // three distinct token kinds. A source name matches only the case whose kind the token
            // already carries. None of the three falls back to another.
            case TokenId.Alter_Authorization_Database:
                Advance();
                result.SetEventType(TriggerEventType.AlterAuthorizationDatabase);
                break;
            case TokenId.Alter_Authorization_Server:
                Advance();
                result.SetEventType(TriggerEventType.AlterAuthorizationServer);
                break;
            case TokenId.Alter_Availability_Group:
                Advance();
                result.SetEventType(TriggerEventType.AlterAvailabilityGroup);
                break;
            case TokenId.Alter_Certificate:
                Advance();
                result.SetEventType(TriggerEventType.AlterCertificate);
                break;
            case TokenId.Alter_Credential:
                Advance();
                result.SetEventType(TriggerEventType.AlterCredential);
                break;
            case TokenId.Alter_Cryptographic_Provider:
                Advance();
                result.SetEventType(TriggerEventType.AlterCryptographicProvider);
                break;
            // Alter_Database and the two longer Alter_Database_ names map to three separate enum
            // members. No prefix matching takes place inside this method.
            case TokenId.Alter_Database:
                Advance();
                result.SetEventType(TriggerEventType.AlterDatabase);
                break;
            case TokenId.Alter_Database_Audit_Specification:
                Advance();
                result.SetEventType(TriggerEventType.AlterDatabaseAuditSpecification);
                break;
            case TokenId.Alter_Database_Encryption_Key:
                Advance();
                result.SetEventType(TriggerEventType.AlterDatabaseEncryptionKey);
                break;
            case TokenId.Alter_Endpoint:
                Advance();
                result.SetEventType(TriggerEventType.AlterEndpoint);
                break;
            case TokenId.Alter_Event_Session:
                Advance();
                result.SetEventType(TriggerEventType.AlterEventSession);
                break;
            case TokenId.Alter_Extended_Property:
                Advance();
                result.SetEventType(TriggerEventType.AlterExtendedProperty);
                break;
            case TokenId.Alter_Fulltext_Catalog:
                Advance();
                result.SetEventType(TriggerEventType.AlterFulltextCatalog);
                break;
            case TokenId.Alter_Fulltext_Index:
                Advance();
                result.SetEventType(TriggerEventType.AlterFulltextIndex);
                break;
            case TokenId.Alter_Fulltext_Stoplist:
                Advance();
                result.SetEventType(TriggerEventType.AlterFulltextStoplist);
                break;
            case TokenId.Alter_Function:
                Advance();
                result.SetEventType(TriggerEventType.AlterFunction);
                break;
            case TokenId.Alter_Index:
                Advance();
                result.SetEventType(TriggerEventType.AlterIndex);
                break;
            case TokenId.Alter_Instance:
                Advance();
                result.SetEventType(TriggerEventType.AlterInstance);
                break;
            case TokenId.Alter_Linked_Server:
                Advance();
                result.SetEventType(TriggerEventType.AlterLinkedServer);
                break;
            case TokenId.Alter_Login:
                Advance();
                result.SetEventType(TriggerEventType.AlterLogin);
                break;
            case TokenId.Alter_Master_Key:
                Advance();
                result.SetEventType(TriggerEventType.AlterMasterKey);
                break;
            // Alter_Message and Alter_Message_Type are separate cases, just as Create_Message and
            // Create_Message_Type and their Drop_ counterparts are. Each pair yields two different
            // TriggerEventType values.
            case TokenId.Alter_Message:
                Advance();
                result.SetEventType(TriggerEventType.AlterMessage);
                break;
            case TokenId.Alter_Message_Type:
                Advance();
                result.SetEventType(TriggerEventType.AlterMessageType);
                break;
            case TokenId.Alter_Partition_Function:
                Advance();
                result.SetEventType(TriggerEventType.AlterPartitionFunction);
                break;
            case TokenId.Alter_Partition_Scheme:
                Advance();
                result.SetEventType(TriggerEventType.AlterPartitionScheme);
                break;
            case TokenId.Alter_Plan_Guide:
                Advance();
                result.SetEventType(TriggerEventType.AlterPlanGuide);
                break;
            case TokenId.Alter_Procedure:
                Advance();
                result.SetEventType(TriggerEventType.AlterProcedure);
                break;
            case TokenId.Alter_Queue:
                Advance();
                result.SetEventType(TriggerEventType.AlterQueue);
                break;
            case TokenId.Alter_Remote_Server:
                Advance();
                result.SetEventType(TriggerEventType.AlterRemoteServer);
                break;
            case TokenId.Alter_Remote_Service_Binding:
                Advance();
                result.SetEventType(TriggerEventType.AlterRemoteServiceBinding);
                break;
            case TokenId.Alter_Resource_Pool:
                Advance();
                result.SetEventType(TriggerEventType.AlterResourcePool);
                break;
            case TokenId.Alter_Role:
                Advance();
                result.SetEventType(TriggerEventType.AlterRole);
                break;
            case TokenId.Alter_Route:
                Advance();
                result.SetEventType(TriggerEventType.AlterRoute);
                break;
            case TokenId.Alter_Schema:
                Advance();
                result.SetEventType(TriggerEventType.AlterSchema);
                break;
            case TokenId.Alter_Search_Property_List:
                Advance();
                result.SetEventType(TriggerEventType.AlterSearchPropertyList);
                break;
            case TokenId.Alter_Server_Audit:
                Advance();
                result.SetEventType(TriggerEventType.AlterServerAudit);
                break;
            case TokenId.Alter_Server_Audit_Specification:
                Advance();
                result.SetEventType(TriggerEventType.AlterServerAuditSpecification);
                break;
            case TokenId.Alter_Server_Configuration:
                Advance();
                result.SetEventType(TriggerEventType.AlterServerConfiguration);
                break;
            case TokenId.Alter_Server_Role:
                Advance();
                result.SetEventType(TriggerEventType.AlterServerRole);
                break;
            case TokenId.Alter_Service:
                Advance();
                result.SetEventType(TriggerEventType.AlterService);
                break;
            case TokenId.Alter_Service_Master_Key:
                Advance();
                result.SetEventType(TriggerEventType.AlterServiceMasterKey);
                break;
            case TokenId.Alter_Symmetric_Key:
                Advance();
                result.SetEventType(TriggerEventType.AlterSymmetricKey);
                break;
            // Alter_Table, Alter_Trigger, Alter_User and Alter_View follow the same three-step
            // shape as every other case. These steps are consume, set the event type and break.
            // With no break, C# rejects the case because a non-empty section may not fall through,
            // which protects the switch from silently merging two events.
            case TokenId.Alter_Table:
                Advance();
                result.SetEventType(TriggerEventType.AlterTable);
                break;
            case TokenId.Alter_Trigger:
                Advance();
                result.SetEventType(TriggerEventType.AlterTrigger);
                break;
            case TokenId.Alter_User:
                Advance();
                result.SetEventType(TriggerEventType.AlterUser);
                break;
            case TokenId.Alter_View:
                Advance();
                result.SetEventType(TriggerEventType.AlterView);
                break;
            case TokenId.Alter_Workload_Group:
                Advance();
                result.SetEventType(TriggerEventType.AlterWorkloadGroup);
                break;
            case TokenId.Alter_Xml_Schema_Collection:
                Advance();
                result.SetEventType(TriggerEventType.AlterXmlSchemaCollection);
                break;
            // Backup_Service_Master_Key and Restore_Service_Master_Key are matched in separate
            // cases far apart in the switch. Only the token kind decides which one is recorded.
            case TokenId.Backup_Service_Master_Key:
                Advance();
                result.SetEventType(TriggerEventType.BackupServiceMasterKey);
                break;
            // Bind_Default and Bind_Rule have Unbind_Default and Unbind_Rule counterparts further
            // down, each set as its own event type.
            case TokenId.Bind_Default:
                Advance();
                result.SetEventType(TriggerEventType.BindDefault);
                break;
            case TokenId.Bind_Rule:
                Advance();
                result.SetEventType(TriggerEventType.BindRule);
                break;
            // The Create_ cases begin here and, with a few exceptions, mirror the Alter_ and Drop_
            // lists object for object. Object kinds that appear under Create_ and Drop_ but not
            // under Alter_, such as Contract, Default, Rule, Synonym, Type and Statistics, are
            // matched only by the verbs listed for them. An ALTER form of such an object falls to
            // the default branch.
            case TokenId.Create_Application_Role:
                Advance();
                result.SetEventType(TriggerEventType.CreateApplicationRole);
                break;
            case TokenId.Create_Assembly:
                Advance();
                result.SetEventType(TriggerEventType.CreateAssembly);
                break;
            case TokenId.Create_Asymmetric_Key:
                Advance();
                result.SetEventType(TriggerEventType.CreateAsymmetricKey);
                break;
            case TokenId.Create_Availability_Group:
                Advance();
                result.SetEventType(TriggerEventType.CreateAvailabilityGroup);
                break;
            case TokenId.Create_Broker_Priority:
                Advance();
                result.SetEventType(TriggerEventType.CreateBrokerPriority);
                break;
            case TokenId.Create_Certificate:
                Advance();
                result.SetEventType(TriggerEventType.CreateCertificate);
                break;
            case TokenId.Create_Contract:
                Advance();
                result.SetEventType(TriggerEventType.CreateContract);
                break;
            case TokenId.Create_Credential:
                Advance();
                result.SetEventType(TriggerEventType.CreateCredential);
                break;
            // The cryptographic provider kinds appear under Create_, Alter_ and Drop_. Each has
            // its own enum member, and Ddl_Cryptographic_Provider_Events is listed separately with
            // the server-level groups.
            case TokenId.Create_Cryptographic_Provider:
                Advance();
                result.SetEventType(TriggerEventType.CreateCryptographicProvider);
                break;
            case TokenId.Create_Database:
                Advance();
                result.SetEventType(TriggerEventType.CreateDatabase);
                break;
            case TokenId.Create_Database_Audit_Specification:
                Advance();
                result.SetEventType(TriggerEventType.CreateDatabaseAuditSpecification);
                break;
            case TokenId.Create_Database_Encryption_Key:
                Advance();
                result.SetEventType(TriggerEventType.CreateDatabaseEncryptionKey);
                break;
            case TokenId.Create_Default:
                Advance();
                result.SetEventType(TriggerEventType.CreateDefault);
                break;
            case TokenId.Create_Endpoint:
                Advance();
                result.SetEventType(TriggerEventType.CreateEndpoint);
                break;
            case TokenId.Create_Event_Notification:
                Advance();
                result.SetEventType(TriggerEventType.CreateEventNotification);
                break;
            case TokenId.Create_Event_Session:
                Advance();
                result.SetEventType(TriggerEventType.CreateEventSession);
                break;
            case TokenId.Create_Extended_Procedure:
                Advance();
                result.SetEventType(TriggerEventType.CreateExtendedProcedure);
                break;
            case TokenId.Create_Extended_Property:
                Advance();
                result.SetEventType(TriggerEventType.CreateExtendedProperty);
                break;
            case TokenId.Create_Fulltext_Catalog:
                Advance();
                result.SetEventType(TriggerEventType.CreateFulltextCatalog);
                break;
            case TokenId.Create_Fulltext_Index:
                Advance();
                result.SetEventType(TriggerEventType.CreateFulltextIndex);
                break;
            case TokenId.Create_Fulltext_Stoplist:
                Advance();
                result.SetEventType(TriggerEventType.CreateFulltextStoplist);
                break;
            case TokenId.Create_Function:
                Advance();
                result.SetEventType(TriggerEventType.CreateFunction);
                break;
            case TokenId.Create_Index:
                Advance();
                result.SetEventType(TriggerEventType.CreateIndex);
                break;
            case TokenId.Create_Linked_Server:
                Advance();
                result.SetEventType(TriggerEventType.CreateLinkedServer);
                break;
            // Create_Linked_Server and Create_Linked_Server_Login are distinct kinds, and the
            // Drop_ list has the same pair. Only the Drop_ and Create_ forms exist for the login
            // variant; Alter_Linked_Server has no login counterpart in this switch.
            case TokenId.Create_Linked_Server_Login:
                Advance();
                result.SetEventType(TriggerEventType.CreateLinkedServerLogin);
                break;
            case TokenId.Create_Login:
                Advance();
                result.SetEventType(TriggerEventType.CreateLogin);
                break;
            case TokenId.Create_Master_Key:
                Advance();
                result.SetEventType(TriggerEventType.CreateMasterKey);
                break;
            case TokenId.Create_Message:
                Advance();
                result.SetEventType(TriggerEventType.CreateMessage);
                break;
            case TokenId.Create_Message_Type:
                Advance();
                result.SetEventType(TriggerEventType.CreateMessageType);
                break;
            case TokenId.Create_Partition_Function:
                Advance();
                result.SetEventType(TriggerEventType.CreatePartitionFunction);
                break;
            case TokenId.Create_Partition_Scheme:
                Advance();
                result.SetEventType(TriggerEventType.CreatePartitionScheme);
                break;
            case TokenId.Create_Plan_Guide:
                Advance();
                result.SetEventType(TriggerEventType.CreatePlanGuide);
                break;
            case TokenId.Create_Procedure:
                Advance();
                result.SetEventType(TriggerEventType.CreateProcedure);
                break;
            case TokenId.Create_Queue:
                Advance();
                result.SetEventType(TriggerEventType.CreateQueue);
                break;
            case TokenId.Create_Remote_Server:
                Advance();
                result.SetEventType(TriggerEventType.CreateRemoteServer);
                break;
            case TokenId.Create_Remote_Service_Binding:
                Advance();
                result.SetEventType(TriggerEventType.CreateRemoteServiceBinding);
                break;
            case TokenId.Create_Resource_Pool:
                Advance();
                result.SetEventType(TriggerEventType.CreateResourcePool);
                break;
            case TokenId.Create_Role:
                Advance();
                result.SetEventType(TriggerEventType.CreateRole);
                break;
            case TokenId.Create_Route:
                Advance();
                result.SetEventType(TriggerEventType.CreateRoute);
                break;
            case TokenId.Create_Rule:
                Advance();
                result.SetEventType(TriggerEventType.CreateRule);
                break;
            case TokenId.Create_Schema:
                Advance();
                result.SetEventType(TriggerEventType.CreateSchema);
                break;
            case TokenId.Create_Search_Property_List:
                Advance();
                result.SetEventType(TriggerEventType.CreateSearchPropertyList);
                break;
            // Create_Sequence_Events maps to CreateSequenceEvents. It is a different token kind
            // and enum member from Create_Sequence, which is matched later alongside
            // Alter_Sequence and Drop_Sequence. Both cases are reachable, and each sets its own
            // value.
            case TokenId.Create_Sequence_Events:
                Advance();
                result.SetEventType(TriggerEventType.CreateSequenceEvents);
                break;
            case TokenId.Create_Server_Audit:
                Advance();
                result.SetEventType(TriggerEventType.CreateServerAudit);
                break;
            case TokenId.Create_Server_Audit_Specification:
                Advance();
                result.SetEventType(TriggerEventType.CreateServerAuditSpecification);
                break;
            case TokenId.Create_Server_Role:
                Advance();
                result.SetEventType(TriggerEventType.CreateServerRole);
                break;
            case TokenId.Create_Service:
                Advance();
                result.SetEventType(TriggerEventType.CreateService);
                break;
            // Create_Spatial_Index and Create_Xml_Index have no Alter_ or Drop_ counterparts in
            // this switch. Dropping either index form is only matched through Drop_Index.
            case TokenId.Create_Spatial_Index:
                Advance();
                result.SetEventType(TriggerEventType.CreateSpatialIndex);
                break;
            case TokenId.Create_Statistics:
                Advance();
                result.SetEventType(TriggerEventType.CreateStatistics);
                break;
            case TokenId.Create_Symmetric_Key:
                Advance();
                result.SetEventType(TriggerEventType.CreateSymmetricKey);
                break;
            case TokenId.Create_Synonym:
                Advance();
                result.SetEventType(TriggerEventType.CreateSynonym);
                break;
            case TokenId.Create_Table:
                Advance();
                result.SetEventType(TriggerEventType.CreateTable);
                break;
            case TokenId.Create_Trigger:
                Advance();
                result.SetEventType(TriggerEventType.CreateTrigger);
                break;
            // Create_Type is listed with the other Create_ kinds. Drop_Type is matched in the Drop
            // group, and Ddl_Type_Events appears later with the group names.
            case TokenId.Create_Type:
                Advance();
                result.SetEventType(TriggerEventType.CreateType);
                break;
            case TokenId.Create_User:
                Advance();
                result.SetEventType(TriggerEventType.CreateUser);
                break;
            case TokenId.Create_View:
                Advance();
                result.SetEventType(TriggerEventType.CreateView);
                break;
            case TokenId.Create_Workload_Group:
                Advance();
                result.SetEventType(TriggerEventType.CreateWorkloadGroup);
                break;
            case TokenId.Create_Xml_Index:
                Advance();
                result.SetEventType(TriggerEventType.CreateXmlIndex);
                break;
            case TokenId.Create_Xml_Schema_Collection:
                Advance();
                result.SetEventType(TriggerEventType.CreateXmlSchemaCollection);
                break;
            // Deny_Database and Deny_Server, together with the Grant_ and Revoke_ pairs below,
            // come in database and server forms. Each form has its own enum member, so the scope
            // is kept in the recorded event type rather than in any extra field.
            case TokenId.Deny_Database:
                Advance();
                result.SetEventType(TriggerEventType.DenyDatabase);
                break;
            case TokenId.Deny_Server:
                Advance();
                result.SetEventType(TriggerEventType.DenyServer);
                break;
            // The Drop_ cases begin here, again alphabetical and one token per event.
            // Drop_Sequence and Drop_Broker_Priority sit apart from this block, near the group
            // names.
            case TokenId.Drop_Application_Role:
                Advance();
                result.SetEventType(TriggerEventType.DropApplicationRole);
                break;
            case TokenId.Drop_Assembly:
                Advance();
                result.SetEventType(TriggerEventType.DropAssembly);
                break;
            case TokenId.Drop_Asymmetric_Key:
                Advance();
                result.SetEventType(TriggerEventType.DropAsymmetricKey);
                break;
            case TokenId.Drop_Availability_Group:
                Advance();
                result.SetEventType(TriggerEventType.DropAvailabilityGroup);
                break;
            case TokenId.Drop_Certificate:
                Advance();
                result.SetEventType(TriggerEventType.DropCertificate);
                break;
            case TokenId.Drop_Contract:
                Advance();
                result.SetEventType(TriggerEventType.DropContract);
                break;
            case TokenId.Drop_Credential:
                Advance();
                result.SetEventType(TriggerEventType.DropCredential);
                break;
            case TokenId.Drop_Cryptographic_Provider:
                Advance();
                result.SetEventType(TriggerEventType.DropCryptographicProvider);
                break;
            case TokenId.Drop_Database:
                Advance();
                result.SetEventType(TriggerEventType.DropDatabase);
                break;
            case TokenId.Drop_Database_Audit_Specification:
                Advance();
                result.SetEventType(TriggerEventType.DropDatabaseAuditSpecification);
                break;
            case TokenId.Drop_Database_Encryption_Key:
                Advance();
                result.SetEventType(TriggerEventType.DropDatabaseEncryptionKey);
                break;
            case TokenId.Drop_Default:
                Advance();
                result.SetEventType(TriggerEventType.DropDefault);
                break;
            case TokenId.Drop_Endpoint:
                Advance();
                result.SetEventType(TriggerEventType.DropEndpoint);
                break;
            case TokenId.Drop_Event_Notification:
                Advance();
                result.SetEventType(TriggerEventType.DropEventNotification);
                break;
            case TokenId.Drop_Event_Session:
                Advance();
                result.SetEventType(TriggerEventType.DropEventSession);
                break;
            case TokenId.Drop_Extended_Procedure:
                Advance();
                result.SetEventType(TriggerEventType.DropExtendedProcedure);
                break;
            case TokenId.Drop_Extended_Property:
                Advance();
                result.SetEventType(TriggerEventType.DropExtendedProperty);
                break;
            case TokenId.Drop_Fulltext_Catalog:
                Advance();
                result.SetEventType(TriggerEventType.DropFulltextCatalog);
                break;
            case TokenId.Drop_Fulltext_Index:
                Advance();
                result.SetEventType(TriggerEventType.DropFulltextIndex);
                break;
            case TokenId.Drop_Fulltext_Stoplist:
                Advance();
                result.SetEventType(TriggerEventType.DropFulltextStoplist);
                break;
            case TokenId.Drop_Function:
                Advance();
                result.SetEventType(TriggerEventType.DropFunction);
                break;
            case TokenId.Drop_Index:
                Advance();
                result.SetEventType(TriggerEventType.DropIndex);
                break;
            case TokenId.Drop_Linked_Server:
                Advance();
                result.SetEventType(TriggerEventType.DropLinkedServer);
                break;
            case TokenId.Drop_Linked_Server_Login:
                Advance();
                result.SetEventType(TriggerEventType.DropLinkedServerLogin);
                break;
            case TokenId.Drop_Login:
                Advance();
                result.SetEventType(TriggerEventType.DropLogin);
                break;
            case TokenId.Drop_Master_Key:
                Advance();
                result.SetEventType(TriggerEventType.DropMasterKey);
                break;
            case TokenId.Drop_Message:
                Advance();
                result.SetEventType(TriggerEventType.DropMessage);
                break;
            case TokenId.Drop_Message_Type:
                Advance();
                result.SetEventType(TriggerEventType.DropMessageType);
                break;
            case TokenId.Drop_Partition_Function:
                Advance();
                result.SetEventType(TriggerEventType.DropPartitionFunction);
                break;
            case TokenId.Drop_Partition_Scheme:
                Advance();
                result.SetEventType(TriggerEventType.DropPartitionScheme);
                break;
            case TokenId.Drop_Plan_Guide:
                Advance();
                result.SetEventType(TriggerEventType.DropPlanGuide);
                break;
            case TokenId.Drop_Procedure:
                Advance();
                result.SetEventType(TriggerEventType.DropProcedure);
                break;
            case TokenId.Drop_Queue:
                Advance();
                result.SetEventType(TriggerEventType.DropQueue);
                break;
            case TokenId.Drop_Remote_Server:
                Advance();
                result.SetEventType(TriggerEventType.DropRemoteServer);
                break;
            case TokenId.Drop_Remote_Service_Binding:
                Advance();
                result.SetEventType(TriggerEventType.DropRemoteServiceBinding);
                break;
            case TokenId.Drop_Resource_Pool:
                Advance();
                result.SetEventType(TriggerEventType.DropResourcePool);
                break;
            case TokenId.Drop_Role:
                Advance();
                result.SetEventType(TriggerEventType.DropRole);
                break;
            // Drop_Role_Member and Drop_Server_Role_Member pair with the Add_ membership cases at
            // the top of the switch.
            case TokenId.Drop_Role_Member:
                Advance();
                result.SetEventType(TriggerEventType.DropRoleMember);
                break;
            case TokenId.Drop_Route:
                Advance();
                result.SetEventType(TriggerEventType.DropRoute);
                break;
            case TokenId.Drop_Rule:
                Advance();
                result.SetEventType(TriggerEventType.DropRule);
                break;
            case TokenId.Drop_Schema:
                Advance();
                result.SetEventType(TriggerEventType.DropSchema);
                break;
            case TokenId.Drop_Search_Property_List:
                Advance();
                result.SetEventType(TriggerEventType.DropSearchPropertyList);
                break;
            case TokenId.Drop_Server_Audit:
                Advance();
                result.SetEventType(TriggerEventType.DropServerAudit);
                break;
            case TokenId.Drop_Server_Audit_Specification:
                Advance();
                result.SetEventType(TriggerEventType.DropServerAuditSpecification);
                break;
            case TokenId.Drop_Server_Role:
                Advance();
                result.SetEventType(TriggerEventType.DropServerRole);
                break;
            case TokenId.Drop_Server_Role_Member:
                Advance();
                result.SetEventType(TriggerEventType.DropServerRoleMember);
                break;
            case TokenId.Drop_Service:
                Advance();
                result.SetEventType(TriggerEventType.DropService);
                break;
            // Drop_Signature and Drop_Signature_Schema_Object pair with the two Add_Signature
            // cases. Like those, they are told apart by token kind alone.
            case TokenId.Drop_Signature:
                Advance();
                result.SetEventType(TriggerEventType.DropSignature);
                break;
            case TokenId.Drop_Signature_Schema_Object:
                Advance();
                result.SetEventType(TriggerEventType.DropSignatureSchemaObject);
                break;
            case TokenId.Drop_Statistics:
                Advance();
                result.SetEventType(TriggerEventType.DropStatistics);
                break;
            case TokenId.Drop_Symmetric_Key:
                Advance();
                result.SetEventType(TriggerEventType.DropSymmetricKey);
                break;
            case TokenId.Drop_Synonym:
                Advance();
                result.SetEventType(TriggerEventType.DropSynonym);
                break;
            case TokenId.Drop_Table:
                Advance();
                result.SetEventType(TriggerEventType.DropTable);
                break;
            case TokenId.Drop_Trigger:
                Advance();
                result.SetEventType(TriggerEventType.DropTrigger);
                break;
            case TokenId.Drop_Type:
                Advance();
                result.SetEventType(TriggerEventType.DropType);
                break;
            case TokenId.Drop_User:
                Advance();
                result.SetEventType(TriggerEventType.DropUser);
                break;
            case TokenId.Drop_View:
                Advance();
                result.SetEventType(TriggerEventType.DropView);
                break;
            case TokenId.Drop_Workload_Group:
                Advance();
                result.SetEventType(TriggerEventType.DropWorkloadGroup);
                break;
            case TokenId.Drop_Xml_Schema_Collection:
                Advance();
                result.SetEventType(TriggerEventType.DropXmlSchemaCollection);
                break;
            // Grant_Database and Grant_Server set separate values. The same holds for the Deny_
            // pair above and the Revoke_ pair below.
            case TokenId.Grant_Database:
                Advance();
                result.SetEventType(TriggerEventType.GrantDatabase);
                break;
            case TokenId.Grant_Server:
                Advance();
                result.SetEventType(TriggerEventType.GrantServer);
                break;
            // Rename is a single-word kind with no object part and maps straight to
            // TriggerEventType.Rename.
            case TokenId.Rename:
                Advance();
                result.SetEventType(TriggerEventType.Rename);
                break;
            case TokenId.Restore_Service_Master_Key:
                Advance();
                result.SetEventType(TriggerEventType.RestoreServiceMasterKey);
                break;
            // Revoke_Database and Revoke_Server complete the three permission verbs, each in two
            // scopes.
            case TokenId.Revoke_Database:
                Advance();
                result.SetEventType(TriggerEventType.RevokeDatabase);
                break;
            case TokenId.Revoke_Server:
                Advance();
                result.SetEventType(TriggerEventType.RevokeServer);
                break;
            // Unbind_Default and Unbind_Rule are the reverse pair of the Bind_ cases.
            case TokenId.Unbind_Default:
                Advance();
                result.SetEventType(TriggerEventType.UnbindDefault);
                break;
            case TokenId.Unbind_Rule:
                Advance();
                result.SetEventType(TriggerEventType.UnbindRule);
                break;
            // Update_Statistics is its own kind, apart from the plain Update data change case near
            // the top. It maps to UpdateStatistics, not to Update.
            case TokenId.Update_Statistics:
                Advance();
                result.SetEventType(TriggerEventType.UpdateStatistics);
                break;
            // From here most cases are the event group names, each kind ending in _Events. They
            // are stored through the same SetEventType call as single events. The returned
            // TriggerEvent2 therefore does not mark whether the name was a group or a single
            // event, and only the TriggerEventType value tells them apart.
            case TokenId.Ddl_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlEvents);
                break;
            // Ddl_Database_Level_Events and the database-scoped groups that follow are ordinary
            // cases. Nothing in this method expands a group into its member events or checks that
            // it fits the trigger's scope.
            case TokenId.Ddl_Database_Level_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlDatabaseLevelEvents);
                break;
            case TokenId.Ddl_Assembly_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlAssemblyEvents);
                break;
            case TokenId.Ddl_Database_Security_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlDatabaseSecurityEvents);
                break;
            case TokenId.Ddl_Application_Role_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlApplicationRoleEvents);
                break;
            case TokenId.Ddl_Asymmetric_Key_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlAsymmetricKeyEvents);
                break;
            case TokenId.Ddl_Authorization_Database_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlAuthorizationDatabaseEvents);
                break;
            case TokenId.Ddl_Certificate_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlCertificateEvents);
                break;
            case TokenId.Ddl_Crypto_Signature_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlCryptoSignatureEvents);
                break;
            case TokenId.Ddl_Database_Audit_Specification_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlDatabaseAuditSpecificationEvents);
                break;
            case TokenId.Ddl_Database_Encryption_Key_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlDatabaseEncryptionKeyEvents);
                break;
            // Ddl_Gdr_Database_Events is matched like every other group. Ddl_Gdr_Server_Events
            // appears among the server groups further down, and each has its own enum member.
            case TokenId.Ddl_Gdr_Database_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlGdrDatabaseEvents);
                break;
            case TokenId.Ddl_Master_Key_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlMasterKeyEvents);
                break;
            case TokenId.Ddl_Role_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlRoleEvents);
                break;
            case TokenId.Ddl_Schema_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlSchemaEvents);
                break;
            case TokenId.Ddl_Symmetric_Key_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlSymmetricKeyEvents);
                break;
            case TokenId.Ddl_User_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlUserEvents);
                break;
            case TokenId.Ddl_Default_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlDefaultEvents);
                break;
            case TokenId.Ddl_Event_Notification_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlEventNotificationEvents);
                break;
            case TokenId.Ddl_Extended_Property_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlExtendedPropertyEvents);
                break;
            case TokenId.Ddl_Fulltext_Catalog_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlFulltextCatalogEvents);
                break;
            case TokenId.Ddl_Fulltext_Stoplist_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlFulltextStoplistEvents);
                break;
            case TokenId.Ddl_Function_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlFunctionEvents);
                break;
            case TokenId.Ddl_Partition_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlPartitionEvents);
                break;
            case TokenId.Ddl_Partition_Function_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlPartitionFunctionEvents);
                break;
            case TokenId.Ddl_Partition_Scheme_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlPartitionSchemeEvents);
                break;
            case TokenId.Ddl_Plan_Guide_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlPlanGuideEvents);
                break;
            case TokenId.Ddl_Procedure_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlProcedureEvents);
                break;
            case TokenId.Ddl_Rule_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlRuleEvents);
                break;
            case TokenId.Ddl_Search_Property_List_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlSearchPropertyListEvents);
                break;
            // Ddl_Sequence_Events is listed here as a group. Create_Sequence_Events, matched
            // earlier, is a separate kind with a separate value.
            case TokenId.Ddl_Sequence_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlSequenceEvents);
                break;
            // Alter_Sequence, Create_Sequence and Drop_Sequence are single events placed among the
            // group names rather than in the alphabetical verb blocks. Their position has no
            // effect on matching.
            case TokenId.Alter_Sequence:
                Advance();
                result.SetEventType(TriggerEventType.AlterSequence);
                break;
            case TokenId.Create_Sequence:
                Advance();
                result.SetEventType(TriggerEventType.CreateSequence);
                break;
            case TokenId.Drop_Sequence:
                Advance();
                result.SetEventType(TriggerEventType.DropSequence);
                break;
            // Ddl_Ssb_Events is matched as it stands and maps to DdlSsbEvents. The broker
            // priority, contract, message type, queue, remote service binding, route and service
            // group cases follow directly after it.
            case TokenId.Ddl_Ssb_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlSsbEvents);
                break;
            case TokenId.Ddl_Broker_Priority_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlBrokerPriorityEvents);
                break;
            // Alter_Broker_Priority and Drop_Broker_Priority are placed here, next to
            // Ddl_Broker_Priority_Events. Create_Broker_Priority is in the Create_ block.
            case TokenId.Alter_Broker_Priority:
                Advance();
                result.SetEventType(TriggerEventType.AlterBrokerPriority);
                break;
            case TokenId.Drop_Broker_Priority:
                Advance();
                result.SetEventType(TriggerEventType.DropBrokerPriority);
                break;
            case TokenId.Ddl_Contract_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlContractEvents);
                break;
            case TokenId.Ddl_Message_Type_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlMessageTypeEvents);
                break;
            case TokenId.Ddl_Queue_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlQueueEvents);
                break;
            case TokenId.Ddl_Remote_Service_Binding_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlRemoteServiceBindingEvents);
                break;
            case TokenId.Ddl_Route_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlRouteEvents);
                break;
            case TokenId.Ddl_Service_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlServiceEvents);
                break;
            case TokenId.Ddl_Synonym_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlSynonymEvents);
                break;
            // Ddl_Table_View_Events, Ddl_Table_Events and Ddl_View_Events are three separate kinds
            // with three enum members. A broader group name does not also set the narrower ones.
            case TokenId.Ddl_Table_View_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlTableViewEvents);
                break;
            case TokenId.Ddl_Index_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlIndexEvents);
                break;
            case TokenId.Ddl_Statistics_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlStatisticsEvents);
                break;
            case TokenId.Ddl_Table_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlTableEvents);
                break;
            case TokenId.Ddl_View_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlViewEvents);
                break;
            case TokenId.Ddl_Trigger_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlTriggerEvents);
                break;
            case TokenId.Ddl_Type_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlTypeEvents);
                break;
            case TokenId.Ddl_Xml_Schema_Collection_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlXmlSchemaCollectionEvents);
                break;
            // Ddl_Server_Level_Events begins the server-scoped group names. They are handled
            // exactly like the database-scoped ones above, with no scope check here.
            case TokenId.Ddl_Server_Level_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlServerLevelEvents);
                break;
            case TokenId.Ddl_Availability_Group_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlAvailabilityGroupEvents);
                break;
            case TokenId.Ddl_Database_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlDatabaseEvents);
                break;
            case TokenId.Ddl_Endpoint_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlEndpointEvents);
                break;
            case TokenId.Ddl_Event_Session_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlEventSessionEvents);
                break;
            case TokenId.Ddl_Extended_Procedure_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlExtendedProcedureEvents);
                break;
            case TokenId.Ddl_Linked_Server_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlLinkedServerEvents);
                break;
            case TokenId.Ddl_Linked_Server_Login_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlLinkedServerLoginEvents);
                break;
            case TokenId.Ddl_Message_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlMessageEvents);
                break;
            case TokenId.Ddl_Remote_Server_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlRemoteServerEvents);
                break;
            case TokenId.Ddl_Resource_Governor_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlResourceGovernorEvents);
                break;
            // Alter_Resource_Governor_Config is a single event listed among the resource governor
            // groups.
            case TokenId.Alter_Resource_Governor_Config:
                Advance();
                result.SetEventType(TriggerEventType.AlterResourceGovernorConfig);
                break;
            // Ddl_Resource_Pool and Ddl_Workload_Group are the only group-area kinds without an
            // _Events suffix. They map to DdlResourcePool and DdlWorkloadGroup as they stand.
            case TokenId.Ddl_Resource_Pool:
                Advance();
                result.SetEventType(TriggerEventType.DdlResourcePool);
                break;
            case TokenId.Ddl_Workload_Group:
                Advance();
                result.SetEventType(TriggerEventType.DdlWorkloadGroup);
                break;
            // Ddl_Server_Security_Events and the security groups after it, through
            // Ddl_Service_Master_Key_Events, are the last of the group names.
            case TokenId.Ddl_Server_Security_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlServerSecurityEvents);
                break;
            case TokenId.Ddl_Authorization_Server_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlAuthorizationServerEvents);
                break;
            case TokenId.Ddl_Credential_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlCredentialEvents);
                break;
            case TokenId.Ddl_Cryptographic_Provider_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlCryptographicProviderEvents);
                break;
            case TokenId.Ddl_Gdr_Server_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlGdrServerEvents);
                break;
            case TokenId.Ddl_Login_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlLoginEvents);
                break;
            case TokenId.Ddl_Server_Audit_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlServerAuditEvents);
                break;
            case TokenId.Ddl_Server_Audit_Specification_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlServerAuditSpecificationEvents);
                break;
            case TokenId.Ddl_Service_Master_Key_Events:
                Advance();
                result.SetEventType(TriggerEventType.DdlServiceMasterKeyEvents);
                break;
            // Logon is the final recognised kind. It has no verb prefix and no _Events suffix, and
            // it is matched and recorded the same way as the rest.
            case TokenId.Logon:
                Advance();
                result.SetEventType(TriggerEventType.Logon);
                break;
            // Reached for every token kind without a case above, including any kind added to
            // TokenId but not listed here. Advance is not called, so the unrecognised token is
            // still the lookahead and the caller can try another rule or report it.
            default:
                // The partly built object is still handed out, so the out value is never null.
                // SetEventType has not been called and EndOffset is not assigned, so callers
                // should rely on the false return rather than on this object's contents.
                triggerEvent = result;
                return false;
        }

        // This line is only reached after one case has called Advance. Token.EndOffset is
        // therefore read once the event name has been consumed, and the object then spans from the
        // range captured at construction to this end offset.
        result.EndOffset = Token.EndOffset;
        // The out parameter is assigned only after both the event type and the end offset are set,
        // so a true result always comes with a completed object.
        triggerEvent = result;
        // True means exactly one token was consumed. The caller can continue parsing from the
        // token that follows the event name.
        return true;
    }
}
