/*
 * One restriction that FabricWarehouseBinder.DetectRestrictions reports for a statement (written
 * from that caller): its category, a short title, the source range it applies to, a detail text
 * and, where one exists, a suggested rewrite.
 */
using Parser.Base;

namespace Parser.TSQL.FabricWarehouse.Binding;

public sealed record FabricWarehouseRestriction(RestrictionKind Kind, string Title, TextRange Range, string Detail, string? Suggestion);
