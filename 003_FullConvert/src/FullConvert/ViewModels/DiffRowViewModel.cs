/*
 * Holds one compared row's cell view models, in column order, for binding.
 */
using DynamicData;
using System.Collections.ObjectModel;

namespace FullConvert.ViewModels;

public class DiffRowViewModel : NotifyingModel
{
	public ObservableCollection<DiffRowValueViewModel> Values { get; } = [];

    public void AddValue(DiffRowValueViewModel item)
	{
		Values.Add(item);
	}
}
