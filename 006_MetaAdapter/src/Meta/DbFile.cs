/*
 * Immutable record of one database file, holding its name, physical file, size, maximum size and
 * growth as the text it was given, plus its usage. All values are set once in the constructor and
 * are only read afterwards.
 */
namespace Meta
{
    public class DbFile
    {
        readonly string name, file, size, maxSize, growth;
        readonly DbFileUsage usage;
        
        public DbFile(string pName, string pFile, string pSize, string pMaxSize, string pGrowth, DbFileUsage pUsage)
        {
            name = pName;
            file = pFile;
            size = pSize;
            maxSize = pMaxSize;
            growth = pGrowth;
            usage = pUsage;
        }
        
        public string Name => name;
        public string File => file;
        public string Size => size;
        public string MaxSize => maxSize;
        public string Growth => growth;
        public DbFileUsage Usage => usage;
    }
}
