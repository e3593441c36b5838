/*
 * Immutable record pairing a qualified table name with a segment index and length.
 */
using Meta;

public sealed record KeyRange(QualifiedName QualifiedName, int SegmentIndex, long SegmentLength);
