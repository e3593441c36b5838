/*
 * Carries a view's name, create and modify dates, source and definition between the core
 * Meta.Model.View and this model through implicit conversions both ways; a null input converts to
 * null.
 */
using System;
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;
using View = Meta.Model.View;

namespace MetaAdapter.Base.Model;

[DebuggerDisplay("{DebuggerDisplay,nq}")]
public record ViewModel
{
	/// <summary>
	/// Used by with-expressions to copy all five properties.
	/// </summary>
	protected ViewModel(ViewModel original)
	{
		Name = original.Name;
		CreateDate = original.CreateDate;
		ModifyDate = original.ModifyDate;
		Source = original.Source;
		Definition = original.Definition;
	}

	public ViewModel() { }

	public QualifiedNameModel Name { get; init; } = null!;

	public DateTime CreateDate { get; init; }

	public DateTime ModifyDate { get; init; }

	public string? Source { get; init; }

	/// <summary>
	/// Unlike the other properties, Definition can still be changed after construction.
	/// </summary>
	public string? Definition { get; set; }

	[return: NotNullIfNotNull("item")]
	public static implicit operator ViewModel(View item)
	{
		if (item == null) return null!;

		return new ViewModel
		{
			Name = item.Name,
			CreateDate = item.CreateDate,
			ModifyDate = item.ModifyDate,
			Source = item.Source,
			Definition = item.Definition
		};
	}


	[return: NotNullIfNotNull("model")]
	public static implicit operator View(ViewModel model)
	{
		if (model == null!) return null!;

		// The name goes through the View constructor, and the other four values are copied in the
		// initializer.
		return new View(model.Name)
		{
			CreateDate = model.CreateDate,
			ModifyDate = model.ModifyDate,
			Source = model.Source,
			Definition = model.Definition
		};
	}


	string DebuggerDisplay => $@"{nameof(ViewModel)}| {Name.DatabaseAlias}.{Name}";
}
