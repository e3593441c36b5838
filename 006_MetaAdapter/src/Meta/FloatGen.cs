/*
 * Produces random test values from the NextDouble of the shared Util.Helper.RandomGenerator,
 * reporting the generator name "float".
 */
using Meta.Model;
using Util;

namespace Meta;

public class FloatGen : DataGenerator
{
  public override string Name()
  {
    return "float";
  }

  public override object GetValue()
  {
    return Util.Helper.RandomGenerator.NextDouble();
  }

  public override TableColumn Column { get; set; }
}
