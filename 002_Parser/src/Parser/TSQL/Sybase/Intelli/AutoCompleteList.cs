/*
 * Collects auto-completion items in the order they are added.
 */
namespace Parser.TSQL.Sybase.Intelli
{
  using System.Collections.Generic;

  public class AutoCompleteList
  {
    private readonly List<AutoCompleteItem> autoCompleteItems = new();

    /// <summary>
    /// Returns a new array on each read, so changing the returned array does not change the list.
    /// </summary>
    public AutoCompleteItem[] Items
    {
      get
      {
        return this.autoCompleteItems.ToArray();
      }
    }

    public void Clear()
    {
      this.autoCompleteItems.Clear();
    }

    public int AddItem(AutoCompleteItem item)
    {
      this.autoCompleteItems.Add(item);
      // Returns the count after adding, so the first item added yields 1.
      return this.autoCompleteItems.Count;
    }
  }
}
