/*
 * Recognises one trigger event keyword at the current lookahead position and turns it into a
 * TriggerEvent2 node. The single method peeks at the kind of the lookahead token. If that kind is
 * one of the listed data-change, DDL, DDL group or logon keywords, it consumes exactly that one
 * token, records the matching TriggerEventType and closes the node's span after the consumed
 * token. Any other kind leaves the token stream untouched and reports false, so the caller can try
 * another rule or report an error at the same position. The method keeps no state of its own; its
 * only side effect is moving the token position.
 */
using Parser.TSQL.Base;
internal sealed partial class AlterStatementParser3 : TSqlSemanticLookahead
{
	/// <summary>
	/// Returns true after consuming exactly one token and setting the event type, and returns false
	/// after consuming nothing. The out parameter is always a fresh, non-null TriggerEvent2 in both
	/// cases, so callers must check the return value rather than testing the node for null.
	/// Matching compares whole token kinds only and never looks past the current lookahead token.
	/// An event list such as INSERT, UPDATE therefore needs one call per keyword, with the
	/// separators handled outside this method.
	/// </summary>
	private bool TryParseTriggerEvent(out TriggerEvent2 triggerEvent)
	{
		// The node is created before the kind is known and takes the lookahead token's text range
		// as its starting span, so on success the start already points at the event keyword.
		// Because the out parameter is assigned here, the false path also returns this object. On
		// that path SetEventType is never called and EndOffset is not written by this method.
		triggerEvent = new TriggerEvent2(LookAheadToken.TextRange);
		// The kind is read once and the switch runs exactly one case label. C# requires the labels
		// to be distinct, so each TokenId maps to at most one event type, and reordering labels
		// does not change which case runs. Every case takes the same three steps: Advance,
		// SetEventType, break. For example, when the lookahead kind is Delete, its case consumes
		// the token, records TriggerEventType.Delete and breaks to the end-offset step.
		switch (GetLookAheadTokenKind())
		{
		// Insert, Update and Delete are the data-change events. They are the only cases here not
		// named after a DDL statement, a DDL group or logon, and each matches the bare keyword
		// kind only.
		case TokenId.Insert:
			// Every case calls Advance before SetEventType, so the event keyword has always been
			// consumed by the time control reaches the end-offset step after the switch. A case
			// without Advance would leave the keyword as the next lookahead, so the next parse
			// step would see it again, and the end offset would be read without it being consumed.
			Advance();
			// SetEventType is the only place the event's kind is recorded. Each case passes a
			// constant, so the type written depends only on which label matched.
			triggerEvent.SetEventType(TriggerEventType.Insert);
			// C# forbids falling through from one non-empty case to the next, so every case must
			// end in break or return. Here break leads to the shared end-offset step.
			break;
		// Update and Update_Statistics are separate token kinds with separate cases. Which event
		// is recorded depends only on the kind the token carries, never on any text that follows
		// it.
		case TokenId.Update:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.Update);
			break;
		case TokenId.Delete:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.Delete);
			break;
		// From here the cases map single-statement DDL event kinds. Joining a TokenId name without
		// its underscores gives the TriggerEventType name; for example, Add_Role_Member becomes
		// AddRoleMember. A new case added with the same pattern keeps the mapping one to one and
		// easy to scan.
		case TokenId.Add_Role_Member:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.AddRoleMember);
			break;
		// Add_Server_Role_Member is its own kind and is not treated as a form of Add_Role_Member.
		// Each of the two records its own event type.
		case TokenId.Add_Server_Role_Member:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.AddServerRoleMember);
			break;
		// Add_Signature and Add_Signature_Schema_Object, like their Drop_ counterparts further
		// down, are separate kinds. Because matching is on whole token kinds, the longer name is
		// never mistaken for the shorter one or matched by its prefix.
		case TokenId.Add_Signature:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.AddSignature);
			break;
		case TokenId.Add_Signature_Schema_Object:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.AddSignatureSchemaObject);
			break;
		// The Alter_ kinds run alphabetically through Alter_Xml_Schema_Collection. A few alter
		// events, namely Alter_Sequence, Alter_Broker_Priority and Alter_Resource_Governor_Config,
		// sit later in the switch, so a search limited to this block will miss them.
		case TokenId.Alter_Application_Role:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.AlterApplicationRole);
			break;
		case TokenId.Alter_Assembly:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.AlterAssembly);
			break;
		case TokenId.Alter_Asymmetric_Key:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.AlterAsymmetricKey);
			break;
		case TokenId.Alter_Authorization:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.AlterAuthorization);
			break;
		// Alter_Authorization, Alter_Authorization_Database and Alter_Authorization_Server are
		// three distinct kinds yielding three distinct event types. The scoped forms are never
		// folded into the plain one.
		case TokenId.Alter_Authorization_Database:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.AlterAuthorizationDatabase);
			break;
		case TokenId.Alter_Authorization_Server:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.AlterAuthorizationServer);
			break;
		case TokenId.Alter_Availability_Group:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.AlterAvailabilityGroup);
			break;
		case TokenId.Alter_Certificate:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.AlterCertificate);
			break;
		case TokenId.Alter_Credential:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.AlterCredential);
			break;
		case TokenId.Alter_Cryptographic_Provider:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.AlterCryptographicProvider);
			break;
		case TokenId.Alter_Database:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.AlterDatabase);
			break;
		case TokenId.Alter_Database_Audit_Specification:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.AlterDatabaseAuditSpecification);
			break;
		case TokenId.Alter_Database_Encryption_Key:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.AlterDatabaseEncryptionKey);
			break;
		case TokenId.Alter_Endpoint:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.AlterEndpoint);
			break;
		case TokenId.Alter_Event_Session:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.AlterEventSession);
			break;
		case TokenId.Alter_Extended_Property:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.AlterExtendedProperty);
			break;
		case TokenId.Alter_Fulltext_Catalog:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.AlterFulltextCatalog);
			break;
		case TokenId.Alter_Fulltext_Index:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.AlterFulltextIndex);
			break;
		case TokenId.Alter_Fulltext_Stoplist:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.AlterFulltextStoplist);
			break;
		case TokenId.Alter_Function:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.AlterFunction);
			break;
		case TokenId.Alter_Index:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.AlterIndex);
			break;
		case TokenId.Alter_Instance:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.AlterInstance);
			break;
		case TokenId.Alter_Linked_Server:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.AlterLinkedServer);
			break;
		case TokenId.Alter_Login:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.AlterLogin);
			break;
		case TokenId.Alter_Master_Key:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.AlterMasterKey);
			break;
		case TokenId.Alter_Message:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.AlterMessage);
			break;
		case TokenId.Alter_Message_Type:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.AlterMessageType);
			break;
		case TokenId.Alter_Partition_Function:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.AlterPartitionFunction);
			break;
		case TokenId.Alter_Partition_Scheme:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.AlterPartitionScheme);
			break;
		case TokenId.Alter_Plan_Guide:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.AlterPlanGuide);
			break;
		case TokenId.Alter_Procedure:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.AlterProcedure);
			break;
		case TokenId.Alter_Queue:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.AlterQueue);
			break;
		case TokenId.Alter_Remote_Server:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.AlterRemoteServer);
			break;
		case TokenId.Alter_Remote_Service_Binding:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.AlterRemoteServiceBinding);
			break;
		case TokenId.Alter_Resource_Pool:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.AlterResourcePool);
			break;
		case TokenId.Alter_Role:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.AlterRole);
			break;
		case TokenId.Alter_Route:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.AlterRoute);
			break;
		case TokenId.Alter_Schema:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.AlterSchema);
			break;
		case TokenId.Alter_Search_Property_List:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.AlterSearchPropertyList);
			break;
		case TokenId.Alter_Server_Audit:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.AlterServerAudit);
			break;
		case TokenId.Alter_Server_Audit_Specification:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.AlterServerAuditSpecification);
			break;
		case TokenId.Alter_Server_Configuration:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.AlterServerConfiguration);
			break;
		case TokenId.Alter_Server_Role:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.AlterServerRole);
			break;
		case TokenId.Alter_Service:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.AlterService);
			break;
		case TokenId.Alter_Service_Master_Key:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.AlterServiceMasterKey);
			break;
		case TokenId.Alter_Symmetric_Key:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.AlterSymmetricKey);
			break;
		case TokenId.Alter_Table:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.AlterTable);
			break;
		case TokenId.Alter_Trigger:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.AlterTrigger);
			break;
		case TokenId.Alter_User:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.AlterUser);
			break;
		case TokenId.Alter_View:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.AlterView);
			break;
		case TokenId.Alter_Workload_Group:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.AlterWorkloadGroup);
			break;
		case TokenId.Alter_Xml_Schema_Collection:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.AlterXmlSchemaCollection);
			break;
		// Not every single-statement event starts with Alter, Create or Drop.
		// Backup_Service_Master_Key, Bind_Default, Bind_Rule, Rename, Restore_Service_Master_Key,
		// the Unbind kinds and Update_Statistics are handled the same way, as one-token events.
		case TokenId.Backup_Service_Master_Key:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.BackupServiceMasterKey);
			break;
		case TokenId.Bind_Default:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.BindDefault);
			break;
		case TokenId.Bind_Rule:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.BindRule);
			break;
		// The Create_ kinds run alphabetically through Create_Xml_Schema_Collection.
		// Create_Sequence is placed later, beside its alter and drop counterparts.
		case TokenId.Create_Application_Role:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.CreateApplicationRole);
			break;
		case TokenId.Create_Assembly:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.CreateAssembly);
			break;
		case TokenId.Create_Asymmetric_Key:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.CreateAsymmetricKey);
			break;
		case TokenId.Create_Availability_Group:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.CreateAvailabilityGroup);
			break;
		case TokenId.Create_Broker_Priority:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.CreateBrokerPriority);
			break;
		case TokenId.Create_Certificate:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.CreateCertificate);
			break;
		case TokenId.Create_Contract:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.CreateContract);
			break;
		case TokenId.Create_Credential:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.CreateCredential);
			break;
		case TokenId.Create_Cryptographic_Provider:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.CreateCryptographicProvider);
			break;
		case TokenId.Create_Database:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.CreateDatabase);
			break;
		case TokenId.Create_Database_Audit_Specification:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.CreateDatabaseAuditSpecification);
			break;
		case TokenId.Create_Database_Encryption_Key:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.CreateDatabaseEncryptionKey);
			break;
		case TokenId.Create_Default:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.CreateDefault);
			break;
		case TokenId.Create_Endpoint:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.CreateEndpoint);
			break;
		case TokenId.Create_Event_Notification:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.CreateEventNotification);
			break;
		case TokenId.Create_Event_Session:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.CreateEventSession);
			break;
		case TokenId.Create_Extended_Procedure:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.CreateExtendedProcedure);
			break;
		case TokenId.Create_Extended_Property:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.CreateExtendedProperty);
			break;
		case TokenId.Create_Fulltext_Catalog:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.CreateFulltextCatalog);
			break;
		case TokenId.Create_Fulltext_Index:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.CreateFulltextIndex);
			break;
		case TokenId.Create_Fulltext_Stoplist:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.CreateFulltextStoplist);
			break;
		case TokenId.Create_Function:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.CreateFunction);
			break;
		case TokenId.Create_Index:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.CreateIndex);
			break;
		case TokenId.Create_Linked_Server:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.CreateLinkedServer);
			break;
		case TokenId.Create_Linked_Server_Login:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.CreateLinkedServerLogin);
			break;
		case TokenId.Create_Login:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.CreateLogin);
			break;
		case TokenId.Create_Master_Key:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.CreateMasterKey);
			break;
		case TokenId.Create_Message:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.CreateMessage);
			break;
		case TokenId.Create_Message_Type:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.CreateMessageType);
			break;
		case TokenId.Create_Partition_Function:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.CreatePartitionFunction);
			break;
		case TokenId.Create_Partition_Scheme:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.CreatePartitionScheme);
			break;
		case TokenId.Create_Plan_Guide:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.CreatePlanGuide);
			break;
		case TokenId.Create_Procedure:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.CreateProcedure);
			break;
		case TokenId.Create_Queue:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.CreateQueue);
			break;
		case TokenId.Create_Remote_Server:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.CreateRemoteServer);
			break;
		case TokenId.Create_Remote_Service_Binding:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.CreateRemoteServiceBinding);
			break;
		case TokenId.Create_Resource_Pool:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.CreateResourcePool);
			break;
		case TokenId.Create_Role:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.CreateRole);
			break;
		case TokenId.Create_Route:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.CreateRoute);
			break;
		case TokenId.Create_Rule:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.CreateRule);
			break;
		case TokenId.Create_Schema:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.CreateSchema);
			break;
		case TokenId.Create_Search_Property_List:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.CreateSearchPropertyList);
			break;
		case TokenId.Create_Sequence_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.CreateSequenceEvents);
			break;
		case TokenId.Create_Server_Audit:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.CreateServerAudit);
			break;
		case TokenId.Create_Server_Audit_Specification:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.CreateServerAuditSpecification);
			break;
		case TokenId.Create_Server_Role:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.CreateServerRole);
			break;
		case TokenId.Create_Service:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.CreateService);
			break;
		case TokenId.Create_Spatial_Index:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.CreateSpatialIndex);
			break;
		case TokenId.Create_Statistics:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.CreateStatistics);
			break;
		case TokenId.Create_Symmetric_Key:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.CreateSymmetricKey);
			break;
		case TokenId.Create_Synonym:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.CreateSynonym);
			break;
		case TokenId.Create_Table:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.CreateTable);
			break;
		case TokenId.Create_Trigger:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.CreateTrigger);
			break;
		case TokenId.Create_Type:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.CreateType);
			break;
		case TokenId.Create_User:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.CreateUser);
			break;
		case TokenId.Create_View:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.CreateView);
			break;
		case TokenId.Create_Workload_Group:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.CreateWorkloadGroup);
			break;
		case TokenId.Create_Xml_Index:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.CreateXmlIndex);
			break;
		case TokenId.Create_Xml_Schema_Collection:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.CreateXmlSchemaCollection);
			break;
		// Deny, Grant and Revoke each come as a database kind and a server kind. Each kind records
		// its own event type rather than one shared permission event, so code reading the node can
		// tell the scope from the type alone.
		case TokenId.Deny_Database:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DenyDatabase);
			break;
		case TokenId.Deny_Server:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DenyServer);
			break;
		// The Drop_ kinds run alphabetically through Drop_Xml_Schema_Collection. Drop_Sequence and
		// Drop_Broker_Priority appear later in the switch.
		case TokenId.Drop_Application_Role:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DropApplicationRole);
			break;
		case TokenId.Drop_Assembly:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DropAssembly);
			break;
		case TokenId.Drop_Asymmetric_Key:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DropAsymmetricKey);
			break;
		case TokenId.Drop_Availability_Group:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DropAvailabilityGroup);
			break;
		case TokenId.Drop_Certificate:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DropCertificate);
			break;
		case TokenId.Drop_Contract:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DropContract);
			break;
		case TokenId.Drop_Credential:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DropCredential);
			break;
		case TokenId.Drop_Cryptographic_Provider:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DropCryptographicProvider);
			break;
		case TokenId.Drop_Database:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DropDatabase);
			break;
		case TokenId.Drop_Database_Audit_Specification:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DropDatabaseAuditSpecification);
			break;
		case TokenId.Drop_Database_Encryption_Key:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DropDatabaseEncryptionKey);
			break;
		case TokenId.Drop_Default:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DropDefault);
			break;
		case TokenId.Drop_Endpoint:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DropEndpoint);
			break;
		case TokenId.Drop_Event_Notification:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DropEventNotification);
			break;
		case TokenId.Drop_Event_Session:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DropEventSession);
			break;
		case TokenId.Drop_Extended_Procedure:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DropExtendedProcedure);
			break;
		case TokenId.Drop_Extended_Property:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DropExtendedProperty);
			break;
		case TokenId.Drop_Fulltext_Catalog:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DropFulltextCatalog);
			break;
		case TokenId.Drop_Fulltext_Index:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DropFulltextIndex);
			break;
		case TokenId.Drop_Fulltext_Stoplist:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DropFulltextStoplist);
			break;
		case TokenId.Drop_Function:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DropFunction);
			break;
		case TokenId.Drop_Index:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DropIndex);
			break;
		case TokenId.Drop_Linked_Server:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DropLinkedServer);
			break;
		case TokenId.Drop_Linked_Server_Login:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DropLinkedServerLogin);
			break;
		case TokenId.Drop_Login:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DropLogin);
			break;
		case TokenId.Drop_Master_Key:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DropMasterKey);
			break;
		case TokenId.Drop_Message:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DropMessage);
			break;
		case TokenId.Drop_Message_Type:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DropMessageType);
			break;
		case TokenId.Drop_Partition_Function:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DropPartitionFunction);
			break;
		case TokenId.Drop_Partition_Scheme:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DropPartitionScheme);
			break;
		case TokenId.Drop_Plan_Guide:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DropPlanGuide);
			break;
		case TokenId.Drop_Procedure:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DropProcedure);
			break;
		case TokenId.Drop_Queue:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DropQueue);
			break;
		case TokenId.Drop_Remote_Server:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DropRemoteServer);
			break;
		case TokenId.Drop_Remote_Service_Binding:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DropRemoteServiceBinding);
			break;
		case TokenId.Drop_Resource_Pool:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DropResourcePool);
			break;
		case TokenId.Drop_Role:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DropRole);
			break;
		// Drop_Role_Member and Drop_Server_Role_Member sit in the drop block, while
		// Add_Role_Member and Add_Server_Role_Member open the single-statement events. Each of the
		// four is matched independently, so removing one case does not affect the others.
		case TokenId.Drop_Role_Member:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DropRoleMember);
			break;
		case TokenId.Drop_Route:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DropRoute);
			break;
		case TokenId.Drop_Rule:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DropRule);
			break;
		case TokenId.Drop_Schema:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DropSchema);
			break;
		case TokenId.Drop_Search_Property_List:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DropSearchPropertyList);
			break;
		case TokenId.Drop_Server_Audit:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DropServerAudit);
			break;
		case TokenId.Drop_Server_Audit_Specification:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DropServerAuditSpecification);
			break;
		case TokenId.Drop_Server_Role:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DropServerRole);
			break;
		case TokenId.Drop_Server_Role_Member:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DropServerRoleMember);
			break;
		case TokenId.Drop_Service:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DropService);
			break;
		case TokenId.Drop_Signature:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DropSignature);
			break;
		case TokenId.Drop_Signature_Schema_Object:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DropSignatureSchemaObject);
			break;
		case TokenId.Drop_Statistics:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DropStatistics);
			break;
		case TokenId.Drop_Symmetric_Key:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DropSymmetricKey);
			break;
		case TokenId.Drop_Synonym:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DropSynonym);
			break;
		case TokenId.Drop_Table:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DropTable);
			break;
		case TokenId.Drop_Trigger:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DropTrigger);
			break;
		case TokenId.Drop_Type:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DropType);
			break;
		case TokenId.Drop_User:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DropUser);
			break;
		case TokenId.Drop_View:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DropView);
			break;
		case TokenId.Drop_Workload_Group:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DropWorkloadGroup);
			break;
		case TokenId.Drop_Xml_Schema_Collection:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DropXmlSchemaCollection);
			break;
		case TokenId.Grant_Database:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.GrantDatabase);
			break;
		case TokenId.Grant_Server:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.GrantServer);
			break;
		// Rename is a one-word event with no object-type suffix, yet like every other case it
		// consumes exactly one token.
		case TokenId.Rename:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.Rename);
			break;
		case TokenId.Restore_Service_Master_Key:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.RestoreServiceMasterKey);
			break;
		case TokenId.Revoke_Database:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.RevokeDatabase);
			break;
		case TokenId.Revoke_Server:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.RevokeServer);
			break;
		case TokenId.Unbind_Default:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.UnbindDefault);
			break;
		case TokenId.Unbind_Rule:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.UnbindRule);
			break;
		case TokenId.Update_Statistics:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.UpdateStatistics);
			break;
		// From here the Ddl_ kinds name event groups. A group is recorded as a single
		// TriggerEventType, for example DdlEvents, and this method does not expand it into the
		// individual events it covers.
		case TokenId.Ddl_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlEvents);
			break;
		// Database-level groups follow, each mapped to its own type. No relation between groups is
		// represented here, so two groups that cover some of the same events are still recorded as
		// different, unrelated event types.
		case TokenId.Ddl_Database_Level_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlDatabaseLevelEvents);
			break;
		case TokenId.Ddl_Assembly_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlAssemblyEvents);
			break;
		case TokenId.Ddl_Database_Security_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlDatabaseSecurityEvents);
			break;
		case TokenId.Ddl_Application_Role_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlApplicationRoleEvents);
			break;
		case TokenId.Ddl_Asymmetric_Key_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlAsymmetricKeyEvents);
			break;
		case TokenId.Ddl_Authorization_Database_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlAuthorizationDatabaseEvents);
			break;
		case TokenId.Ddl_Certificate_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlCertificateEvents);
			break;
		case TokenId.Ddl_Crypto_Signature_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlCryptoSignatureEvents);
			break;
		// The database audit specification group here and the server audit specification group
		// further down are separate kinds. This keeps the two scopes apart even though their names
		// differ only in the scope word.
		case TokenId.Ddl_Database_Audit_Specification_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlDatabaseAuditSpecificationEvents);
			break;
		case TokenId.Ddl_Database_Encryption_Key_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlDatabaseEncryptionKeyEvents);
			break;
		// Ddl_Gdr_Database_Events has a server-scope partner, Ddl_Gdr_Server_Events, further down.
		// Each maps to its own type.
		case TokenId.Ddl_Gdr_Database_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlGdrDatabaseEvents);
			break;
		case TokenId.Ddl_Master_Key_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlMasterKeyEvents);
			break;
		case TokenId.Ddl_Role_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlRoleEvents);
			break;
		case TokenId.Ddl_Schema_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlSchemaEvents);
			break;
		case TokenId.Ddl_Symmetric_Key_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlSymmetricKeyEvents);
			break;
		case TokenId.Ddl_User_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlUserEvents);
			break;
		case TokenId.Ddl_Default_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlDefaultEvents);
			break;
		case TokenId.Ddl_Event_Notification_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlEventNotificationEvents);
			break;
		case TokenId.Ddl_Extended_Property_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlExtendedPropertyEvents);
			break;
		case TokenId.Ddl_Fulltext_Catalog_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlFulltextCatalogEvents);
			break;
		case TokenId.Ddl_Fulltext_Stoplist_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlFulltextStoplistEvents);
			break;
		case TokenId.Ddl_Function_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlFunctionEvents);
			break;
		case TokenId.Ddl_Partition_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlPartitionEvents);
			break;
		case TokenId.Ddl_Partition_Function_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlPartitionFunctionEvents);
			break;
		case TokenId.Ddl_Partition_Scheme_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlPartitionSchemeEvents);
			break;
		case TokenId.Ddl_Plan_Guide_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlPlanGuideEvents);
			break;
		case TokenId.Ddl_Procedure_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlProcedureEvents);
			break;
		case TokenId.Ddl_Rule_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlRuleEvents);
			break;
		case TokenId.Ddl_Search_Property_List_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlSearchPropertyListEvents);
			break;
		case TokenId.Ddl_Sequence_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlSequenceEvents);
			break;
		// Alter_Sequence, Create_Sequence and Drop_Sequence are listed next to Ddl_Sequence_Events
		// rather than in the alphabetical blocks above. Their position in the switch has no effect
		// on matching.
		case TokenId.Alter_Sequence:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.AlterSequence);
			break;
		case TokenId.Create_Sequence:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.CreateSequence);
			break;
		case TokenId.Drop_Sequence:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DropSequence);
			break;
		case TokenId.Ddl_Ssb_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlSsbEvents);
			break;
		case TokenId.Ddl_Broker_Priority_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlBrokerPriorityEvents);
			break;
		// Create_Broker_Priority is matched in the create block, while Alter_Broker_Priority and
		// Drop_Broker_Priority are matched here. Each of the three is still a separate one-token
		// case.
		case TokenId.Alter_Broker_Priority:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.AlterBrokerPriority);
			break;
		case TokenId.Drop_Broker_Priority:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DropBrokerPriority);
			break;
		case TokenId.Ddl_Contract_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlContractEvents);
			break;
		case TokenId.Ddl_Message_Type_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlMessageTypeEvents);
			break;
		case TokenId.Ddl_Queue_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlQueueEvents);
			break;
		case TokenId.Ddl_Remote_Service_Binding_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlRemoteServiceBindingEvents);
			break;
		case TokenId.Ddl_Route_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlRouteEvents);
			break;
		case TokenId.Ddl_Service_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlServiceEvents);
			break;
		case TokenId.Ddl_Synonym_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlSynonymEvents);
			break;
		case TokenId.Ddl_Table_View_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlTableViewEvents);
			break;
		case TokenId.Ddl_Index_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlIndexEvents);
			break;
		case TokenId.Ddl_Statistics_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlStatisticsEvents);
			break;
		case TokenId.Ddl_Table_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlTableEvents);
			break;
		case TokenId.Ddl_View_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlViewEvents);
			break;
		case TokenId.Ddl_Trigger_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlTriggerEvents);
			break;
		case TokenId.Ddl_Type_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlTypeEvents);
			break;
		case TokenId.Ddl_Xml_Schema_Collection_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlXmlSchemaCollectionEvents);
			break;
		// Server-level groups begin here. Database-level and server-level groups are accepted in
		// exactly the same way, so this method does not check whether an event or group fits the
		// scope the surrounding trigger declares.
		case TokenId.Ddl_Server_Level_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlServerLevelEvents);
			break;
		case TokenId.Ddl_Availability_Group_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlAvailabilityGroupEvents);
			break;
		case TokenId.Ddl_Database_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlDatabaseEvents);
			break;
		case TokenId.Ddl_Endpoint_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlEndpointEvents);
			break;
		case TokenId.Ddl_Event_Session_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlEventSessionEvents);
			break;
		case TokenId.Ddl_Extended_Procedure_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlExtendedProcedureEvents);
			break;
		case TokenId.Ddl_Linked_Server_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlLinkedServerEvents);
			break;
		case TokenId.Ddl_Linked_Server_Login_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlLinkedServerLoginEvents);
			break;
		case TokenId.Ddl_Message_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlMessageEvents);
			break;
		case TokenId.Ddl_Remote_Server_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlRemoteServerEvents);
			break;
		case TokenId.Ddl_Resource_Governor_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlResourceGovernorEvents);
			break;
		// Alter_Resource_Governor_Config is a single-statement event placed among the server-level
		// groups, beside Ddl_Resource_Governor_Events, Ddl_Resource_Pool and Ddl_Workload_Group.
		case TokenId.Alter_Resource_Governor_Config:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.AlterResourceGovernorConfig);
			break;
		case TokenId.Ddl_Resource_Pool:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlResourcePool);
			break;
		case TokenId.Ddl_Workload_Group:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlWorkloadGroup);
			break;
		case TokenId.Ddl_Server_Security_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlServerSecurityEvents);
			break;
		case TokenId.Ddl_Authorization_Server_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlAuthorizationServerEvents);
			break;
		case TokenId.Ddl_Credential_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlCredentialEvents);
			break;
		case TokenId.Ddl_Cryptographic_Provider_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlCryptographicProviderEvents);
			break;
		case TokenId.Ddl_Gdr_Server_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlGdrServerEvents);
			break;
		case TokenId.Ddl_Login_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlLoginEvents);
			break;
		case TokenId.Ddl_Server_Audit_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlServerAuditEvents);
			break;
		case TokenId.Ddl_Server_Audit_Specification_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlServerAuditSpecificationEvents);
			break;
		case TokenId.Ddl_Service_Master_Key_Events:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.DdlServiceMasterKeyEvents);
			break;
		// Logon is the last accepted kind and the only one that is neither a data-change nor a DDL
		// event. It is matched exactly like the others, with one Advance.
		case TokenId.Logon:
			Advance();
			triggerEvent.SetEventType(TriggerEventType.Logon);
			break;
		// Any kind not listed above lands here. No Advance is made, so nothing is consumed and the
		// lookahead token is left in place for the caller to inspect or report on without
		// rewinding.
		default:
			// Returning here skips the end-offset step, so on failure the node keeps only the span
			// set by the constructor.
			return false;
		}
		// Reached only after one case has consumed its keyword. The start comes from the lookahead
		// range captured at construction, and the end comes from Token read after that single
		// Advance. Since no case consumes more than one token, the recorded span never reaches
		// past the event keyword into what follows it.
		triggerEvent.EndOffset = Token.EndOffset;
		// True means exactly one token was consumed, the event type was set and the end offset was
		// written. Together with the false path, which changes nothing, this gives callers an
		// all-or-nothing result.
		return true;
	}
}
