/*
 * Node for a server-configuration change statement. It holds two enum settings, eight
 * quoted-string option slots, a size specification, two on/off options, three size-related
 * expressions, a file path and two lists of pair nodes. The parser fills whichever slots the
 * statement uses and leaves the rest null. Each child setter makes this node the parent of a
 * non-null value, and the two lists are created and owned by this node on first read. The enum
 * settings are plain values, not children, so traversals never reach them.
 */
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

internal sealed class AlterServerConfigurationStatement : Statement
{
  /// <summary>
  /// Read and written only through GetServerConfigType and SetServerConfigType. It holds the enum
  /// default until set.
  /// </summary>
  private AlterServerConfigurationType _serverConfigType;
  /// <summary>
  /// Kept alongside the main configuration type; nothing in this node ties its value to that type.
  /// </summary>
  private AlterServerConfigurationMemoryOptimizedType _memoryOptimizedType;
  /// <summary>
  /// Both lists hold the same node type, so the list an entry lands in is the only thing that
  /// separates setting items from toggle items here.
  /// </summary>
  private OwnedList<PairNode11> _settingItems;
  private OwnedList<PairNode11> _toggleItems;
  /// <summary>
  /// Eight independent slots. A later assignment to a slot replaces the earlier value without any
  /// check.
  /// </summary>
  private QuotedStringLiteral _optionOne;
  private QuotedStringLiteral _optionTwo;
  private QuotedStringLiteral _optionThree;
  private QuotedStringLiteral _optionFour;
  private QuotedStringLiteral _optionFive;
  private QuotedStringLiteral _optionSix;
  private QuotedStringLiteral _optionSeven;
  private QuotedStringLiteral _optionEight;
  private SizeSpecNode _scope3;
  private OnOffOptionNode _fileSpec;
  private OnOffOptionNode _logSpec;
  /// <summary>
  /// Size, MaxSize and Growth accept any expression. SqlExpression.AsDecimalValue reads them only
  /// when the stored node is a NumericLiteral and throws otherwise.
  /// </summary>
  private SqlExpression _size;
  private SqlExpression _maxSize;
  private SqlExpression _growth;
  private QuotedStringLiteral _filePath;

  public AlterServerConfigurationStatement(TextRange range) : base(range)
  {
  }

  internal AlterServerConfigurationType GetServerConfigType()
    => _serverConfigType;

  internal void SetServerConfigType(AlterServerConfigurationType value)
    => _serverConfigType = value;

  internal AlterServerConfigurationMemoryOptimizedType GetMemoryOptimizedType()
    => _memoryOptimizedType;

  internal void SetMemoryOptimizedType(AlterServerConfigurationMemoryOptimizedType value)
    => _memoryOptimizedType = value;

  [Child]
  internal QuotedStringLiteral OptionOne
  {
    get => _optionOne;
    set
    {
      _optionOne = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal QuotedStringLiteral OptionTwo
  {
    get => _optionTwo;
    set
    {
      _optionTwo = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal QuotedStringLiteral OptionThree
  {
    get => _optionThree;
    set
    {
      _optionThree = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal QuotedStringLiteral OptionFour
  {
    get => _optionFour;
    set
    {
      _optionFour = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal QuotedStringLiteral OptionFive
  {
    get => _optionFive;
    set
    {
      _optionFive = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal QuotedStringLiteral OptionSix
  {
    get => _optionSix;
    set
    {
      _optionSix = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal QuotedStringLiteral OptionSeven
  {
    get => _optionSeven;
    set
    {
      _optionSeven = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal QuotedStringLiteral OptionEight
  {
    get => _optionEight;
    set
    {
      _optionEight = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal SizeSpecNode Scope3
  {
    get => _scope3;
    set
    {
      _scope3 = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal OnOffOptionNode FileSpec
  {
    get => _fileSpec;
    set
    {
      _fileSpec = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal OnOffOptionNode LogSpec
  {
    get => _logSpec;
    set
    {
      _logSpec = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal SqlExpression Size
  {
    get => _size;
    set
    {
      _size = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal SqlExpression MaxSize
  {
    get => _maxSize;
    set
    {
      _maxSize = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal SqlExpression Growth
  {
    get => _growth;
    set
    {
      _growth = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal QuotedStringLiteral FilePath
  {
    get => _filePath;
    set
    {
      _filePath = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal OwnedList<PairNode11> SettingItems
  {
    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    get => _settingItems ??= new OwnedList<PairNode11>(this);
  }

  [Child]
  internal OwnedList<PairNode11> ToggleItems
  {
    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    get => _toggleItems ??= new OwnedList<PairNode11>(this);
  }

  public override string NodeName => nameof(AlterServerConfigurationStatement);

  /// <summary>
  /// Fixed order: the eight option strings, Scope3, FileSpec, LogSpec, Size, MaxSize, Growth and
  /// FilePath. Then come each non-null entry of SettingItems and of ToggleItems, and last the base
  /// children. Null slots and null list entries are skipped.
  /// </summary>
  public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
  {
    if (OptionOne != null)
    {
      visitor.Visit(OptionOne);
    }

    if (OptionTwo != null)
    {
      visitor.Visit(OptionTwo);
    }

    if (OptionThree != null)
    {
      visitor.Visit(OptionThree);
    }

    if (OptionFour != null)
    {
      visitor.Visit(OptionFour);
    }

    if (OptionFive != null)
    {
      visitor.Visit(OptionFive);
    }

    if (OptionSix != null)
    {
      visitor.Visit(OptionSix);
    }

    if (OptionSeven != null)
    {
      visitor.Visit(OptionSeven);
    }

    if (OptionEight != null)
    {
      visitor.Visit(OptionEight);
    }

    if (Scope3 != null)
    {
      visitor.Visit(Scope3);
    }

    if (FileSpec != null)
    {
      visitor.Visit(FileSpec);
    }

    if (LogSpec != null)
    {
      visitor.Visit(LogSpec);
    }

    if (Size != null)
    {
      visitor.Visit(Size);
    }

    if (MaxSize != null)
    {
      visitor.Visit(MaxSize);
    }

    if (Growth != null)
    {
      visitor.Visit(Growth);
    }

    if (FilePath != null)
    {
      visitor.Visit(FilePath);
    }

    // The getter creates the list if it is absent, so this walk leaves an empty list on a
    // statement that had no setting items.
    if (SettingItems != null)
    {
      foreach (PairNode11 child in SettingItems)
      {
        if (child != null)
        {
          visitor.Visit(child);
        }
      }
    }

    if (ToggleItems != null)
    {
      foreach (PairNode11 child in ToggleItems)
      {
        if (child != null)
        {
          visitor.Visit(child);
        }
      }
    }

    base.AcceptChildren(ref visitor);
  }
}
