/*
 * Reads one table of an XML project (ReplicationProject.OpenProjectAsync / ParseProjectFormat / LoadUpdGa): the
 * replication layout (names and flags as attributes, columns as attributes) and the conversion layout (name and
 * selection as attributes, the rest as child elements). Written from 004's twin (ReplicationTable.ParseTableFromXml
 * and ParseTableFromXmlNode, ColumnDefinition.FromXmlAttributes/FromXmlChildren), with the same hidden names.
 */
#nullable disable

using System;
using System.Linq;
using System.Xml;

using Meta;

using ReplicationEngine;
using ReplicationEngine.Options;

using Util;
using Util.Extensions;

public sealed partial class TableReplicationConfig
{
    public static TableReplicationConfig ParseTableConfig(ReplicationProjectType projectType, XmlNode node)
    {
        // A node without an attribute collection throws here instead of giving a null table.
        // XmlNode.Attributes is null for any node that is not an element.
        XmlAttributeCollection attributes = node.Attributes ?? throw new Exception(ResourceStrings.GetString(-1948806477));
        // The collection's indexer returns null for a missing attribute, so every Find can yield
        // null. The ?. reads and the null checks below rely on that.
        XmlAttribute Find(int key) => attributes[ResourceStrings.GetString(key)];

        TableReplicationConfig table = new(projectType, QualifiedName.SqlServerParse(Find(-1948796041)?.InnerText));
        // Convert.ToBoolean returns false for a null string, so a missing attribute leaves the
        // table unselected. Text other than True or False (case and surrounding spaces ignored)
        // throws FormatException.
        table.SetIsSelected(Convert.ToBoolean(Find(-1948780037)?.InnerText));
        // This always overwrites the target name the constructor copied from the source name. A
        // missing attribute passes null to SqlServerParse rather than keeping the source name.
        table.TargetName = QualifiedName.SqlServerParse(Find(-1948796139)?.InnerText);
        if (Find(-1948780054) != null)
        {
            table.Name = table.Name.WithDatabaseAlias(Find(-1948780054).InnerText);
        }
        table.ManuallyMapped = Convert.ToBoolean(Find(-1948780138)?.InnerText);
        if (Find(-1948794226) != null)
        {
            table.TableCreation = Find(-1948794226).InnerText.ToEnum(TableCreation.Recreate);
        }
        // An unreadable copying value does not stop the load. The table falls back to copying
        // nothing and is deselected, and the exception is logged. Only ArgumentOutOfRangeException
        // is caught; any other exception from ToEnum propagates.
        if (Find(-1948792546) != null)
        {
            try
            {
                table.DataCopying = Find(-1948792546).InnerText.ToEnum(DataCopying.None);
            }
            catch (ArgumentOutOfRangeException ex)
            {
                table.DataCopying = DataCopying.None;
                table.SetIsSelected(false);
                Util.Helper.DebugLog(ex, null, ResourceStrings.GetString(-1948780157));
            }
        }
        // Each of these flags is assigned only when its attribute exists, so the property
        // initializers stay in force otherwise, for example CreateIndexes stays true.
        if (Find(-1948792568) != null)
        {
            table.CreateIndexes = Convert.ToBoolean(Find(-1948792568).InnerText);
        }
        if (Find(-1948792524) != null)
        {
            table.CreateForeignKeys = Convert.ToBoolean(Find(-1948792524).InnerText);
        }
        if (Find(-1948780111) != null)
        {
            table.UsingCustomComparisonKey = Convert.ToBoolean(Find(-1948780111).InnerText);
        }

        // Children are matched by element name and unmatched names are skipped. A repeated scalar
        // element overwrites the earlier value, while a repeated columns element appends more
        // columns.
        foreach (XmlNode child in node.ChildNodes)
        {
            string value = child.InnerText;
            string name = child.Name;
            if (name == ResourceStrings.GetString(-1948780208)) table.SourceWhereClause = value;
            else if (name == ResourceStrings.GetString(-1948788655)) table.TargetWhereClause = value;
            else if (name == ResourceStrings.GetString(-1948780220)) table.CustomTableOptions = value;
            else if (name == ResourceStrings.GetString(-1948780179)) table.CutOffColumnName = value;
            else if (name == ResourceStrings.GetString(-1948780268)) table.CutOffWarmValue = value;
            else if (name == ResourceStrings.GetString(-1948780286)) table.CutOffHotValue = value;
            else if (name == ResourceStrings.GetString(-1948780241))
            {
                foreach (XmlNode columnNode in child.ChildNodes)
                {
                    // Every child of the columns element goes through ParseColumnAttributes, so a
                    // comment or text node there throws.
                    table.AddColumn(ParseColumnAttributes(columnNode));
                }
            }
            else if (name == ResourceStrings.GetString(-1948778787))
            {
                // The key keeps each child's text in document order, with no duplicate removal.
                // Children with texts Id and Region give the key [Id, Region].
                table.SetComparisonKey(child.ChildNodes.Cast<XmlNode>().Select(static key => key.InnerText).ToArray());
            }
        }

        // This runs after all children are read, so the key taken from the file, or the empty
        // default when there is none, is copied into the statistics' Keys. A custom key leaves
        // Keys as it was.
        if (!table.UsingCustomComparisonKey)
        {
            table.GetTableOptions().Keys = table.GetComparisonKey();
        }
        return table;
    }

    /// <summary>
    /// The conversion layout always produces a CsvToDb table. Only the name and selection are
    /// attributes, and everything else is a child element. Its columns carry just a name, a
    /// selection and an optional target name.
    /// </summary>
    public static TableReplicationConfig ParseConversionTableConfig(XmlNode node)
    {
        XmlAttributeCollection attributes = node.Attributes ?? throw new Exception(ResourceStrings.GetString(-1948806477));

        TableReplicationConfig table = new(ReplicationProjectType.CsvToDb, QualifiedName.SqlServerParse(attributes[ResourceStrings.GetString(-1948804622)]?.InnerText));
        table.SetIsSelected(Convert.ToBoolean(attributes[ResourceStrings.GetString(-1948799804)]?.InnerText));
        foreach (XmlNode child in node.ChildNodes)
        {
            string name = child.Name;
            // Unlike the attribute layout, the target name changes only when this element is
            // present. Otherwise it keeps the source name set by the constructor.
            if (name == ResourceStrings.GetString(-1948806626)) table.TargetName = QualifiedName.SqlServerParse(child.InnerText);
            else if (name == ResourceStrings.GetString(-1948806197)) table.UsingCustomComparisonKey = Convert.ToBoolean(child.InnerText);
            else if (name == ResourceStrings.GetString(-1948778809)) table.ManuallyMapped = Convert.ToBoolean(child.InnerText);
            else if (name == ResourceStrings.GetString(-1948778771)) table.SourceWhereClause = child.InnerText;
            else if (name == ResourceStrings.GetString(-1948778856)) table.TargetWhereClause = child.InnerText;
            else if (name == ResourceStrings.GetString(-1948780241))
            {
                foreach (XmlNode columnNode in child.ChildNodes)
                {
                    // The column's name and selection attributes are read without null checks, so
                    // a column lacking either one throws NullReferenceException.
                    CustomizedColumn column = new(columnNode.Attributes[ResourceStrings.GetString(-1948804622)].InnerText)
                    {
                        Selected = Convert.ToBoolean(columnNode.Attributes[ResourceStrings.GetString(-1948799804)].InnerText),
                    };
                    // Only the target-name child of a column is read; any other child element is
                    // ignored.
                    foreach (XmlNode columnChild in columnNode.ChildNodes)
                    {
                        if (columnChild.Name == ResourceStrings.GetString(-1948806626)) column.TargetName = columnChild.InnerText;
                    }
                    table.AddColumn(column);
                }
            }
            else if (name == ResourceStrings.GetString(-1948806156))
            {
                table.SetComparisonKey(child.ChildNodes.Cast<XmlNode>().Select(static key => key.InnerText).ToArray());
            }
        }

        if (!table.UsingCustomComparisonKey)
        {
            table.GetTableOptions().Keys = table.GetComparisonKey();
        }
        return table;
    }

    // A column in the attribute layout: its name and selection are required, the target figures optional.
    private static CustomizedColumn ParseColumnAttributes(XmlNode node)
    {
        XmlAttributeCollection attributes = node.Attributes ?? throw new Exception(ResourceStrings.GetString(-1948806477));
        XmlAttribute Find(int key) => attributes[ResourceStrings.GetString(key)];

        // A missing name or selection attribute makes Find return null, so .InnerText throws here.
        // The optional attributes below are only read when present.
        CustomizedColumn column = new(Find(-1948804622).InnerText)
        {
            Selected = Convert.ToBoolean(Find(-1948799804).InnerText),
        };
        if (Find(-1948804677) is { } targetName) column.TargetName = targetName.InnerText;
        if (Find(-1948799749) is { } typeName) column.TargetDataTypeName = typeName.InnerText;
        if (Find(-1948799842) is { } elementType) column.TargetArrayDataTypeName = elementType.InnerText;
        // Convert.ToInt32 parses the text, so "10" gives 10. Non-numeric text throws
        // FormatException and a value outside the int range throws OverflowException, and either
        // one aborts the whole table.
        if (Find(-1948799809) is { } precision) column.TargetPrecision = Convert.ToInt32(precision.InnerText);
        if (Find(-1948803119) is { } scale) column.TargetScale = Convert.ToInt32(scale.InnerText);
        // Absent optional attributes leave the CustomizedColumn's own defaults for these target
        // settings.
        if (Find(-1948803511) is { } notNull) column.TargetNotNull = Convert.ToBoolean(notNull.InnerText);
        if (Find(-1948803466) is { } defaultValue) column.TargetDefault = defaultValue.InnerText;
        if (Find(-1948799834) is { } incrementing) column.TargetIncrementing = Convert.ToBoolean(incrementing.InnerText);
        return column;
    }
}
