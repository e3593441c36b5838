/*
 * Tracks a primary key's name and column type against a database, and renders its value as a SQL
 * parameter through that database.
 */
namespace Meta;

public class PkValueTracker
{
   private readonly ColumnType _kind;
   private readonly Database _db;
   private object val;

   public PkValueTracker(QualifiedName keyName, ColumnType keyType, Database db)
   {
      KeyName = keyName;
      _kind = keyType;
      _db = db;
      val = null;
   }

   public QualifiedName KeyName { get; }

   /// <summary>
   /// The key's value, which ParamValue renders; null until it is set.
   /// </summary>
   public object Value { get => val; set => val = value; }

   /// <summary>
   /// For GUID keys held as a byte array, the bytes are first parsed into a Guid passed by ref. Any
   /// other value goes to SqlParameter unchanged.
   /// </summary>
   public string ParamValue
   {
      get
      {
         Guid guid = default;
         if (_kind == ColumnType.GUID && val is byte[] bytes)
         {
            Util.Helper.GuidTryParse(bytes, ref guid);
            return _db.SqlParameter(_kind, guid);
         }

         return _db.SqlParameter(_kind, val);
      }
   }

   public ColumnType ParamDataType => _kind;
}
