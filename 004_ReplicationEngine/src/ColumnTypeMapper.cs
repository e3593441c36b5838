/*
 * Holds one type-mapping rule: a source column type, optionally narrowed by precision and scale,
 * mapped to a target type on a target engine. Convert checks the rule with Matches. On a match it
 * builds a new column definition of the target type, and otherwise it clones the column for the
 * target engine.
 */
using System;
using Meta;
using Meta.Interfaces;

internal sealed class ColumnTypeMapper
{
	IEngine _targetEngine;
	ColumnType _sourceType;
	ColumnType _targetType;
	readonly int _sourcePrec = -1;
	readonly int _targetPrec = -1;
	readonly int _sourceScale = -1;
	readonly int _targetScale = -1;
	
	readonly bool _sourceAnyPrec;
	readonly bool _targetAnyScale;
	
	public ColumnTypeMapper(IEngine targetEngine, ColumnType sourceType, ColumnType targetType)
	{
		_targetEngine = targetEngine;
		_sourceType = sourceType;
		_targetType = targetType;
	}

	public ColumnTypeMapper(IEngine targetEngine, ColumnType sourceType, ColumnType targetType, int sourcePrec, int targetPrec)
		: this(targetEngine, sourceType, targetType)
	{
		_sourcePrec = sourcePrec;
		_targetPrec = targetPrec;
		// A negative source precision makes any precision match.
		_sourceAnyPrec = sourcePrec < 0;
	}

	public ColumnTypeMapper(IEngine targetEngine, ColumnType sourceType, ColumnType targetType, int sourcePrec, int targetPrec, int sourceScale, int targetScale)
		:this (targetEngine, sourceType, targetType, sourcePrec, targetPrec)
	{
		_sourceScale = sourceScale;
		_targetScale = targetScale;
		
		// A negative sourceScale makes any scale match.
		_targetAnyScale = sourceScale < 0;
	}

	internal bool Matches(ColumnDataType column)
	{
		if (_sourceType == column.ColumnType)
		{
			// With the three-argument constructor no wildcard is set and precision and scale stay
			// -1, so a column matches only when both equal -1.
			if ((_sourceAnyPrec) || _sourcePrec == column.Precision)
			{
				if ((_targetAnyScale) || _sourceScale == column.Scale)
				{
					return true;
				}
			}
		}

		return false;
	}

	public ColumnDataType Convert(ColumnDataType column)
	{
		if (Matches(column) == false)
		{
			return column.CloneAs(_targetEngine.Type);
		}
		
		var newDef = MetaAdapter.Creator.NewColumn(_targetEngine, "").DataType;
		newDef.ColumnType = _targetType;

		// A negative target value keeps the column's own value. For example, target precision 10
		// applied to a column of precision 18 gives 10.
		newDef.Precision = (_targetPrec >= 0) ? _targetPrec : column.Precision;
		newDef.Scale = (_targetScale >= 0) ? _targetScale : column.Scale;
		
		return newDef;
	}
}
