/*
 * Carries one progress report for metadata reading: the database and stage, the object being read,
 * how many items of a total are complete, and whether the work has finished. Every constructor
 * except the empty one chains into the five-argument one, which always starts Done as false. The
 * shorter forms fill in a 0-of-100 scale or a fixed Table stage. StrStage turns a stage into the
 * label shown to users, and Description holds optional free text set after construction.
 */
#nullable enable

namespace Meta.Interfaces;

public class MetadataFetchStatus {
    public MetadataFetchStatus() {
    }

    public MetadataFetchStatus(
        IDatabase? db,
        MetadataFetchStage type,
        QualifiedName? objectName,
        int completed,
        int total
    ) {
        Database = db;
        Type = type;
        ObjectName = objectName;
        Completed = completed;
        Total = total;
        Done = false;
    }

    /// <summary>
    /// Starts a stage with no object name at Completed 0 of Total 100.
    /// </summary>
    public MetadataFetchStatus(IDatabase? db, MetadataFetchStage type) : this(db, type, null, 0, 100) {
    }

    /// <summary>
    /// Stage is fixed to Table and Total to 100, with Completed chosen from isDone.
    /// </summary>
    public MetadataFetchStatus(IDatabase db, bool isDone) : this(
        db,
        MetadataFetchStage.Table,
        null,
        isDone ? 100 : 0,
        100
    ) {
        // Must follow the chained constructor, which sets Done to false.
        this.Done = isDone;
    }

    public IDatabase? Database {
        get;
    }

    public MetadataFetchStage Type {
        get;
    }

    public QualifiedName? ObjectName {
        get;
    }

    public int Completed {
        get;
    }

    public int Total {
        get;
    }

    public bool Done {
        get;
        set;
    } = false;

    public string StrType => StrStage(this.Type);

    /// <summary>
    /// Returns a fixed English label for each stage, mostly plural. A value outside the listed
    /// members, such as an integer cast to the enum, throws SwitchExpressionException.
    /// </summary>
    public static string StrStage(MetadataFetchStage stage) {
        return stage switch {
            MetadataFetchStage.Connecting => ("Connecting"),
            MetadataFetchStage.Disconnecting => ("Disconnecting"),
            MetadataFetchStage.Schema => ("Schemata"),
            MetadataFetchStage.Table => ("Tables"),
            MetadataFetchStage.Column => ("Columns"),
            MetadataFetchStage.Index => ("Indexes"),
            MetadataFetchStage.Trigger => ("Trigger"),
            MetadataFetchStage.Constraint => ("Constraints"),
            MetadataFetchStage.Procedure => ("Procedures"),
            MetadataFetchStage.Function => ("Functions"),
            MetadataFetchStage.View => ("Views"),
            MetadataFetchStage.Generator => ("Generators"),
            MetadataFetchStage.Domain => ("Domains"),
            MetadataFetchStage.Exception => ("Exceptions"),
            MetadataFetchStage.UserDataType => ("User Data Types"),
            MetadataFetchStage.Sequence => ("Sequences"),
            MetadataFetchStage.Ddl => ("DDL"),
            MetadataFetchStage.Rule => ("Rules"),
            MetadataFetchStage.Role => ("Roles"),
            MetadataFetchStage.Synonym => ("Synonyms"),
            MetadataFetchStage.Assembly => ("Assemblies"),
            MetadataFetchStage.Parameter => ("Parameters"),
            MetadataFetchStage.Tablespace => ("Tablespaces"),
            MetadataFetchStage.DatabaseInfo => ("Database Info"),
            _ => throw new System.Runtime.CompilerServices.SwitchExpressionException(stage)
        };
    }

    public string? Description {
        get;
        set;
    }
}
